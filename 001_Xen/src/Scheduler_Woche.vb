''' <summary>
''' Edits a weekly schedule as a text pattern made of the IntegerInput1 value and one weekday flag.
''' SchedulePattern builds that pattern from IntegerInput1 and the weekday list. Its setter pushes a
''' stored pattern back into those two controls. Changes to either control, including those the
''' setter makes, raise DataChanged so the host can read the pattern again. New must fill the
''' weekday list before SchedulePattern is used, because both directions rely on its index order.
''' </summary>
Public Class Scheduler_Woche
    Implements IScheduleMode


    Public Event DataChanged() Implements IScheduleMode.DataChanged


    Public Property SchedulePattern() As String Implements IScheduleMode.SchedulePattern
        Get
            Dim ret As String = String.Empty
            Dim FW As Xen.Backup.SchedulerItem.eWeeklyBits
            ' The pattern has the form value|weekday bits|, so an input of 2 with Wednesday
            ' selected gives "2|", then the Wednesday bit value, then a closing "|".
            ret = IntegerInput1.Text & "|"

            ' Index order must match the list filled in New, with Monday at 0 through Sunday at 6.
            ' With no selection (-1) no case matches, and FW keeps its default of 0.
            Select Case cmbWochentag.SelectedIndex
                Case 0 : FW = Xen.Backup.SchedulerItem.eWeeklyBits.Monday
                Case 1 : FW = Xen.Backup.SchedulerItem.eWeeklyBits.Tuesday
                Case 2 : FW = Xen.Backup.SchedulerItem.eWeeklyBits.Wednesday
                Case 3 : FW = Xen.Backup.SchedulerItem.eWeeklyBits.Thursday
                Case 4 : FW = Xen.Backup.SchedulerItem.eWeeklyBits.Friday
                Case 5 : FW = Xen.Backup.SchedulerItem.eWeeklyBits.Saturday
                Case 6 : FW = Xen.Backup.SchedulerItem.eWeeklyBits.Sunday
            End Select
            ret &= FW & "|"

            Return ret
        End Get
        Set(ByVal Value As String)
            ' Splitting the getter's own output, such as "2|<bits>|", gives three items, the last
            ' one empty. Any text with fewer than two items leaves both controls unchanged.
            Dim Items() As String = Value.Split("|")
            Dim FW As Xen.Backup.SchedulerItem.eWeeklyBits
            If Items.Length > 1 Then
                ' CInt throws on non-numeric text, so a malformed pattern stops the setter here
                ' before the weekday is touched.
                IntegerInput1.Value = CInt(Items(0))

                FW = CInt(Items(1))
                ' The checks run from Monday to Sunday and each match overwrites the selection, so
                ' when several bits are set, the latest day in that order wins. With no day bit
                ' set, the previous selection stays.
                If (FW And Xen.Backup.SchedulerItem.eWeeklyBits.Monday) = Xen.Backup.SchedulerItem.eWeeklyBits.Monday Then _
                    cmbWochentag.SelectedIndex = 0
                If (FW And Xen.Backup.SchedulerItem.eWeeklyBits.Tuesday) = Xen.Backup.SchedulerItem.eWeeklyBits.Tuesday Then _
                    cmbWochentag.SelectedIndex = 1
                If (FW And Xen.Backup.SchedulerItem.eWeeklyBits.Wednesday) = Xen.Backup.SchedulerItem.eWeeklyBits.Wednesday Then _
                    cmbWochentag.SelectedIndex = 2
                If (FW And Xen.Backup.SchedulerItem.eWeeklyBits.Thursday) = Xen.Backup.SchedulerItem.eWeeklyBits.Thursday Then _
                    cmbWochentag.SelectedIndex = 3
                If (FW And Xen.Backup.SchedulerItem.eWeeklyBits.Friday) = Xen.Backup.SchedulerItem.eWeeklyBits.Friday Then _
                    cmbWochentag.SelectedIndex = 4
                If (FW And Xen.Backup.SchedulerItem.eWeeklyBits.Saturday) = Xen.Backup.SchedulerItem.eWeeklyBits.Saturday Then _
                    cmbWochentag.SelectedIndex = 5
                If (FW And Xen.Backup.SchedulerItem.eWeeklyBits.Sunday) = Xen.Backup.SchedulerItem.eWeeklyBits.Sunday Then _
                    cmbWochentag.SelectedIndex = 6
            End If
        End Set
    End Property
    Public Sub New()
        InitializeComponent()
        ' The adding order defines the index-to-day mapping that SchedulePattern relies on in both
        ' directions.
        cmbWochentag.Items.Add("Montag")
        cmbWochentag.Items.Add("Dienstag")
        cmbWochentag.Items.Add("Mittwoch")
        cmbWochentag.Items.Add("Donnertag")
        cmbWochentag.Items.Add("Freitag")
        cmbWochentag.Items.Add("Samstag")
        cmbWochentag.Items.Add("Sonntag")
        ' This preselects Monday. Because cmbWochentag's handler is wired by Handles, this
        ' assignment already raises DataChanged during construction.
        cmbWochentag.SelectedIndex = 0
    End Sub

    Private Sub CheckBoxX1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent DataChanged()
    End Sub

    Private Sub CheckBoxX2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent DataChanged()
    End Sub

    Private Sub CheckBoxX3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent DataChanged()
    End Sub

    Private Sub CheckBoxX4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent DataChanged()
    End Sub

    Private Sub CheckBoxX5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent DataChanged()
    End Sub

    Private Sub CheckBoxX6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent DataChanged()
    End Sub

    Private Sub CheckBoxX7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent DataChanged()
    End Sub

    Dim m_IsValid As Boolean

    Public Function IsValid() As Boolean Implements IScheduleMode.IsValid
        Return m_IsValid
    End Function

    ''' <summary>
    ''' Together with the cmbWochentag handler below, every edit of the two controls notifies
    ''' listeners through DataChanged.
    ''' </summary>
    Private Sub IntegerInput1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntegerInput1.ValueChanged
        RaiseEvent DataChanged()
    End Sub

    Private Sub Scheduler_Woche_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub cmbWochentag_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbWochentag.SelectedIndexChanged
        RaiseEvent DataChanged()
    End Sub
End Class
