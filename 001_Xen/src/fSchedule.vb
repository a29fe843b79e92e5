' Edits one backup plan (a SchedulerItem) in a dialog: the backup type, the pool server and its
' VM, the recurrence pattern, the start date and time, and the target folder. It also keeps a
' preview of the output path and the computed next run date up to date. Selecting a pool logs into
' that server and loads its machines, and closing the form logs it out again. The selection
' handlers write the chosen VM's UUID and the server ID straight into the SchedulerItem as the
' user goes, before OK is pressed. Date, time and pattern changes all run through CheckNextDate
' once the form is visible, and btnClose_Click validates the fields in a fixed order, normalises
' the backup path and only then sets DialogResult to OK.
Option Explicit On 


Imports Xen.Backup
Imports Xen.Backup.SchedulerItem
Imports System.Runtime.InteropServices
Imports System.IO


Partial Public Class fSchedule
    ''' <summary>
    ''' The plan being edited. SetUUID and ServerID are changed on it directly by the selection
    ''' handlers and btnClose_Click, so it reflects the current choices even before the dialog is
    ''' confirmed.
    ''' </summary>
    Private SchedulerItem As SchedulerItem
    ''' <summary>
    ''' Set by both date inputs and cleared at the end of every CheckNextDate run, so it only marks
    ''' edits made since the last recalculation.
    ''' </summary>
    Private m_StartDateChanged As Boolean
    ''' <summary>
    ''' Friend field read by CheckNextDate as the default reference date and by btnClose_Click for
    ''' the run-once warning. A value with zero ticks is treated as "no last backup recorded".
    ''' </summary>
    Friend m_LastBackupDate As Date

    ''' <summary>Opens the dialog on the plan it edits; the pool list holds the plan's server.</summary>
    Public Sub New(ByVal Item As SchedulerItem)
        InitializeComponent()
        SchedulerItem = Item
        ' Each entry pairs a display text with the enum value as its ID. The BackupType property
        ' and ComboBoxEx1_SelectedIndexChanged both read that ID back.
        cboBackupType.Items.Add(New QuickSearchItem("Komplette VM (Snapshot)", XENBackup.eXenBackupType.HotSnapShot))
        cboBackupType.Items.Add(New QuickSearchItem("Metadaten der VM", XENBackup.eXenBackupType.XenServerSnapShot))
        cboBackupType.Items.Add(New QuickSearchItem("Pool-Konfiguration", XENBackup.eXenBackupType.XenServerPoolMetadata))
        cmbCompress.Items.AddRange(New Object() {"1 - Minimal", "2", "3 - Normal", "4", "5", "6", "7", "8", "9 - Maximal"})
        ' Index 0 is the "1 - Minimal" entry, so compression starts at the lowest level until the
        ' user picks another.
        cmbCompress.SelectedIndex = 0
        ' Selecting the matching entry fires ComboBoxEx1_SelectedIndexChanged, which enables the
        ' controls for this type. The handle does not exist yet, so the pool-metadata rename
        ' prompt there is not shown.
        BackupType = Item.BackupType
        Dim Server As XENServer = MainApp.XenDataTool.GetServerInfo(Item.ServerID)
        ' Adding and selecting the plan's server fires cboPool_SelectedIndexChanged, which logs
        ' in, fills cboMaschine and preselects the plan's VM. cboMaschine_SelectedIndexChanged
        ' ignores that selection because the handle is not created yet. If the server is unknown,
        ' the pool list stays empty and no machines load.
        If Server IsNot Nothing Then cboPool.SelectedIndex = cboPool.Items.Add(Server)
    End Sub

    Private Declare Auto Function PathIsUNC Lib "shlwapi.dll" Alias "PathIsUNCA" (ByVal pszPath As String) As Integer
    Private Declare Auto Function PathIsNetworkPath Lib "shlwapi.dll" Alias "PathIsNetworkPathA" (ByVal pszPath As String) As Long

    ''' <summary>
    ''' TryCast yields Nothing for any selected item that is not a XENServer, so callers only need
    ''' to check for Nothing.
    ''' </summary>
    Public ReadOnly Property ServerInfo() As XENServer
        Get
            If cboPool.SelectedItem IsNot Nothing Then
                Return TryCast(cboPool.SelectedItem, XENServer)
            Else
                Return Nothing
            End If
        End Get

    End Property

    ''' <summary>
    ''' Checks only the characters Path.GetInvalidPathChars forbids, so an empty string counts as
    ''' valid and separators such as "\" are allowed. A Nothing argument throws
    ''' NullReferenceException.
    ''' </summary>
    Public Overloads Function PathNameIsValid(ByVal Value As String) As Boolean
        Return Value.IndexOfAny(System.IO.Path.GetInvalidPathChars()) = -1
    End Function

    Public Property BackupType() As XENBackup.eXenBackupType
        Get
            If cboBackupType.SelectedItem IsNot Nothing Then
                ' SelectedItem is typed as Object, so .ID is resolved late-bound on the
                ' QuickSearchItem.
                Return CType(cboBackupType.SelectedItem.ID, XENBackup.eXenBackupType)
            Else
                ' With nothing selected the getter returns the enum's zero value, which the Select
                ' Case blocks in this class treat like any other type value.
                Return 0
            End If
        End Get
        Set(ByVal value As XENBackup.eXenBackupType)
            ' Looks up the entry by its ID. If no entry matches, the current selection is left
            ' unchanged.
            For Each tmp As QuickSearchItem In cboBackupType.Items
                If tmp.ID = value Then
                    cboBackupType.SelectedItem = tmp
                    Exit For
                End If
            Next
        End Set
    End Property

    Public Property ScheduleType() As eSchedulerType
        Get
            Dim Result As eSchedulerType
            ' Checked in a fixed order. If no button is checked, Result keeps the enum's default
            ' value.
            If btnEinmal.Checked = True Then
                Result = eSchedulerType.SchedulerOnce
            ElseIf btnTaeglich.Checked = True Then
                Result = eSchedulerType.SchedulerDaily
            ElseIf btnMonat.Checked = True Then
                Result = eSchedulerType.SchedulerMonthly
            ElseIf btnWoche.Checked Then
                Result = eSchedulerType.SchedulerWeekly
            End If
            Return Result
        End Get
        Set(ByVal value As eSchedulerType)
            ' Only the button for the given value is set. Unchecking the others is left to the
            ' CheckedChanged handlers of the daily, weekly and monthly buttons.
            Select Case value
                Case eSchedulerType.SchedulerDaily
                    btnTaeglich.Checked = True
                Case eSchedulerType.SchedulerMonthly
                    btnMonat.Checked = True
                Case eSchedulerType.SchedulerOnce
                    btnEinmal.Checked = True
                Case eSchedulerType.SchedulerWeekly
                    btnWoche.Checked = True
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Undoes the login made by cboPool_SelectedIndexChanged. Any exception from Logout is
    ''' swallowed, so closing the form cannot fail because of it.
    ''' </summary>
    Private Sub fSchedule_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If ServerInfo IsNot Nothing Then
                If ServerInfo.LoggedIn Then
                    ServerInfo.Logout()
                End If
            End If
        Catch Ex As Exception

        End Try

    End Sub

    Private Sub fSchedule_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing


    End Sub

    Private Sub fSchedule_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Icon = My.Resources.file_backup

    End Sub

    ''' <summary>
    ''' Validates in this order: display name, folder name, folder-name characters, backup path, and
    ''' that the path exists. The first failure shows a message, focuses the field and leaves the
    ''' dialog open. Only when every check below also passes is DialogResult set to OK.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        If Me.TxtDisplayname.Text = String.Empty Then
            MessageBox.Show("Die Bezeichnung für den Sicherungsplan wurde leer gelassen", "Bezeichnung", MessageBoxButtons.OK, MessageBoxIcon.Information)
            TxtDisplayname.Focus()

        ElseIf txtSubFolderName.Text = String.Empty Then
            MessageBox.Show("Der Ordnername für die Sicherung ist nicht gesetzt.", "Verzeichnisname", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtSubFolderName.Focus()
        ElseIf IsFileNameValid(txtSubFolderName.Text) = False Then
            MessageBox.Show("Ungültiger Verzeichnisname." & vbNewLine & vbNewLine & "Bitte überprüfen Sie die Eingabe.", "Verzeichnisname ungültig", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtSubFolderName.Focus()
        ElseIf Me.TxtBackupFilePath.Text = String.Empty Then
            MessageBox.Show("Das Sicherungsverzeichnis ist noch nicht festgelegt.", "Sicherungsverzeichnis", MessageBoxButtons.OK, MessageBoxIcon.Information)
            TxtBackupFilePath.Focus()
        ElseIf Directory.Exists(Me.TxtBackupFilePath.Text) = False Then
            MessageBox.Show("Das Sicherungsverzeichnis existiert nicht.", "Kein Sicherungsverzeichnis festgelegt", MessageBoxButtons.OK, MessageBoxIcon.Information)
            TxtBackupFilePath.Focus()
        Else

            Select Case BackupType
                ' Both VM types need a selected machine. The pool-metadata type instead clears the
                ' plan's UUID and name, because it backs up no single VM.
                Case XENBackup.eXenBackupType.HotSnapShot, XENBackup.eXenBackupType.XenServerSnapShot
                    'ok
                    If cboMaschine.SelectedItem Is Nothing Then
                        MessageBox.Show("Bitte wählen Sie zunächst eine virtuelle Maschine aus die gesichert werden soll!", "virtuelle Maschine", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        cboMaschine.Focus()
                        Exit Sub
                    End If
                Case XENBackup.eXenBackupType.XenServerPoolMetadata
                    SchedulerItem.SetUUID(String.Empty, String.Empty)
            End Select

            ' Applies only to a run-once plan that already exists (TaskID > 0) with CheckBoxX1
            ' checked. It warns when a future next date is set but a last backup earlier than now
            ' is already recorded.
            If btnEinmal.Checked = True AndAlso SchedulerItem.TaskID > 0 AndAlso CheckBoxX1.Checked = True Then
                If Not TaskNextBackupDate.ValueObject Is Nothing Then
                    If TaskNextBackupDate.Value > Now Then
                        If m_LastBackupDate.Ticks > 0 Then
                            If m_LastBackupDate < Now Then
                                Select Case MsgBox("Warnung:" & vbNewLine & "Diese Einmal-Sicherung ist bereits gelaufen am " & m_LastBackupDate & " und wird deshalb nicht starten." & vbNewLine & vbNewLine & "Soll das Datum für die letzte Sicherung jetzt zurückgesetzt werden?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation)
                                    Case MsgBoxResult.Yes
                                        Dim Result As Boolean
                                        ' Yes clears the stored last backup (DBNull, status
                                        ' NoInfo), and the main form's task list is reloaded only
                                        ' if that succeeds. No keeps the date and continues
                                        ' saving. Cancel leaves the dialog open without saving.
                                        Result = MainApp.XenDataTool.SetTaskLastBackup(SchedulerItem.TaskID, DBNull.Value, Xen.Backup.DataTool.eLastTaskStatus.NoInfo)
                                        If Result Then
                                            MainApp.MainForm.LoadTasks()
                                        End If
                                    Case MsgBoxResult.No
                                        'ok
                                    Case MsgBoxResult.Cancel
                                        Exit Sub

                                End Select
                            End If
                        End If

                    End If
                End If

            End If

            ' The optional extra subfolder must be non-empty, contain no backslash and have no
            ' invalid path characters. In other words, it must be one folder level.
            If chkCurrentSubFolder.Checked = True Then
                If txtCurrentSubFolder.Text = String.Empty Then
                    MessageBox.Show("Der Unterordner für das Sicherungsverzeichnis ist noch nicht festgelegt.", "Sicherungsverzeichnis", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    txtCurrentSubFolder.Focus()
                    Exit Sub
                ElseIf InStr(txtCurrentSubFolder.Text, "\", CompareMethod.Text) > 0 Or PathNameIsValid(txtCurrentSubFolder.Text) = False Then
                    ' An OK-only MessageBox never returns None, so after the warning the field is
                    ' always focused and the save is aborted.
                    If MessageBox.Show("Der Ordnername ist ungültig.", "Sicherungsverzeichnis", MessageBoxButtons.OK, MessageBoxIcon.Warning) <> Windows.Forms.DialogResult.None Then
                        txtCurrentSubFolder.Focus()
                        Return
                    End If
                End If
            End If


            If Not ServerInfo Is Nothing Then
                ' Stores the selected pool's server on the plan. For pool-metadata plans this is
                ' the only place the server ID is set, since no machine selection updates it.
                SchedulerItem.ServerID = ServerInfo.ID
            End If


            Select Case BackupType
                Case XENBackup.eXenBackupType.HotSnapShot
                    If Not ServerInfo Is Nothing Then
                        ' For full VM snapshots, a failed free-space check for the plan's VM
                        ' aborts the save and leaves the dialog open.
                        If DisplayTool.CheckFreeSpaceSnapshot(ServerInfo, SchedulerItem.UUID) = False Then
                            Return
                        End If
                    End If
            End Select

            'auf UNC-Pfade prüfen und ggf abändern:
            If cTools.IsLocalPath(TxtBackupFilePath.Text) = False Then
                'Pfad prüfen
                If TxtBackupFilePath.Text.Substring(1, 2) = ":\" Then
                    ' A non-local path of the form "X:\..." is a mapped drive. It is replaced by
                    ' its UNC form when cTools.GetUncFromMappedDrive returns one, and otherwise
                    ' kept unchanged.
                    Dim tmp As String
                    tmp = cTools.GetUncFromMappedDrive(TxtBackupFilePath.Text)
                    If tmp <> String.Empty Then
                        TxtBackupFilePath.Text = tmp
                    End If
                End If
            End If

            ' Strips one trailing backslash but keeps drive roots. For example, "D:\Backups\"
            ' becomes "D:\Backups", while "D:\" (length 3) is left as it is. Changing the text
            ' also refreshes the output preview.
            If TxtBackupFilePath.Text.Length > 3 Then
                If TxtBackupFilePath.Text.EndsWith("\") = True Then
                    TxtBackupFilePath.Text = Mid(TxtBackupFilePath.Text, 1, Len(TxtBackupFilePath.Text) - 1)
                End If
            End If

            DialogResult = DialogResult.OK

        End If
    End Sub

    Public Function IsFileNameValid(ByVal sFileName As String) As Boolean
        ' Path.GetInvalidFileNameChars includes "\" and "/", so any path separator makes the name
        ' invalid. An empty name passes.
        Dim IArray() As Char = Path.GetInvalidFileNameChars()
        Dim c As Char

        For Each c In IArray
            If sFileName.IndexOf(c) >= 0 Then
                Return False
            End If
        Next

        Return True

    End Function


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub TxtBackupFilePath_ButtonCustomClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtBackupFilePath.ButtonCustomClick
        Dim RetVal As DialogResult

        If Me.TxtBackupFilePath.Text <> String.Empty Then
            ' Starts the browser at the current path when one is entered, and writes back only on
            ' OK, so Cancel keeps the old text.
            Me.FolderBrowserDialog1.SelectedPath = Me.TxtBackupFilePath.Text
        End If
        RetVal = Me.FolderBrowserDialog1.ShowDialog
        If RetVal = Windows.Forms.DialogResult.OK Then
            Me.TxtBackupFilePath.Text = Me.FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub iVersionCount_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles iVersionCount.ValueChanged
        ' Keeps the checkbox in step with the spinner. A value of 0 unchecks it, and
        ' ChkVersionCount_CheckedChanged then disables the spinner, so re-enabling requires
        ' checking the box.
        If iVersionCount.Value > 0 Then
            ChkVersionCount.Checked = True
        Else
            ChkVersionCount.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the displayed next run date from the schedule type, the pattern of the matching
    ''' scheduler control and the start date and time. With Backwards set it asks for the previous
    ''' run instead.
    ''' </summary>
    Private Sub CheckNextDate(Optional ByVal RelativeDate As Object = Nothing, Optional ByVal Backwards As Boolean = False)
        Dim LastDate As Date = Now
        Dim Pattern As String = String.Empty
        Dim StartDate As Date

        ' Without an explicit reference date, the calculation is relative to m_LastBackupDate.
        If RelativeDate = Nothing Then RelativeDate = m_LastBackupDate


        If m_StartDateChanged Then
            StartDate = DateTimeInput1.Value
        End If

        ' Run-once plans use an empty pattern. Every other type takes the pattern string from its
        ' own scheduler control.
        Select Case ScheduleType
            Case eSchedulerType.SchedulerOnce
                Pattern = String.Empty
            Case eSchedulerType.SchedulerDaily
                Pattern = Scheduler_Taeglich1.SchedulePattern
            Case eSchedulerType.SchedulerWeekly
                Pattern = Scheduler_Woche1.SchedulePattern
            Case eSchedulerType.SchedulerMonthly
                Pattern = Scheduler_Monat1.SchedulePattern
        End Select

        ' Adds the time of day from DateTimeInput2 to DateTimeInput1's value. For example, a start
        ' day at 00:00 plus 14:30 gives 14:30 on that day. Any time part already in DateTimeInput1
        ' would be added on top.
        Dim CurrentScheduleTime As DateTime = New DateTime(DateTimeInput1.Value.Ticks + DateTimeInput2.Value.TimeOfDay.Ticks)

        Dim nbd As New cNextBackupDate(CurrentScheduleTime, CDate(RelativeDate), Pattern, ScheduleType)
        If Backwards = True Then
            LastDate = nbd.GetPrevBackupDate()
        Else
            LastDate = nbd.GetNextBackupDate()
        End If
        ' A default Date from cNextBackupDate means no date could be found, so the field is
        ' cleared instead of showing the minimum date.
        If LastDate = New Date() Then
            Me.TaskNextBackupDate.ValueObject = Nothing
        Else
            Me.TaskNextBackupDate.ValueObject = LastDate
        End If
        m_StartDateChanged = False

    End Sub

    Private Sub DateTimeInput1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimeInput1.ValueChanged
        m_StartDateChanged = True
        ' Recalculates only once the form is visible, so setting values while the form is being
        ' filled does not run CheckNextDate for every field.
        If Me.Visible Then
            CheckNextDate()
        End If
    End Sub

    Private Sub DateTimeInput2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimeInput2.ValueChanged
        m_StartDateChanged = True
        If Me.Visible Then
            CheckNextDate()
        End If
    End Sub

    Private Sub Scheduler_Woche1_DataChanged() Handles Scheduler_Woche1.DataChanged
        If Me.Visible Then
            CheckNextDate()
        End If
    End Sub


    Private Sub Scheduler_Taeglich1_DataChanged() Handles Scheduler_Taeglich1.DataChanged
        If Me.Visible Then
            CheckNextDate()
        End If
    End Sub

    Private Sub Scheduler_Monat1_DataChanged() Handles Scheduler_Monat1.DataChanged
        If Me.Visible Then
            CheckNextDate()
        End If
    End Sub

    ''' <summary>
    ''' Public entry point for the same recalculation. Unlike the event handlers, it runs regardless
    ''' of visibility.
    ''' </summary>
    Public Sub CheckDate()
        CheckNextDate()
    End Sub


    Private Sub ChkVersionCount_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkVersionCount.CheckedChanged
        iVersionCount.Enabled = ChkVersionCount.Checked
        LabelX2.Enabled = ChkVersionCount.Checked
        UpdateOutputName()

    End Sub

    Private Sub chkCompress_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCompress.CheckedChanged
        cmbCompress.Enabled = chkCompress.Checked
        UpdateOutputName()
    End Sub



    Private Sub TxtBackupFilePath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtBackupFilePath.TextChanged
        UpdateOutputName()
    End Sub

    Private Sub chkCurrentSubFolder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCurrentSubFolder.CheckedChanged
        txtCurrentSubFolder.Enabled = chkCurrentSubFolder.Checked
        UpdateOutputName()
    End Sub

    Private Sub txtSubFolderName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSubFolderName.TextChanged
        UpdateOutputName()
    End Sub
    ''' <summary>
    ''' Builds a preview of the target file: base path, folder name, optional extra subfolder, then
    ''' "{Timestamp}_{MachineName}.xva", with ".zip" appended when compression is on. It then
    ''' shortens the preview to fit lblOutputName.
    ''' </summary>
    Private Sub UpdateOutputName()
        Dim tmp As String
        Dim OutputSize As Size
        Dim rc As System.Drawing.Rectangle
        Dim tmp2 As String
        Dim tmp4 As String
        Dim MyCount As Integer


        ' If any of the three fields contains invalid path characters, the method exits before
        ' Path.Combine could throw, and the label keeps its previous text.
        If Not (PathNameIsValid(TxtBackupFilePath.Text) AndAlso PathNameIsValid(txtSubFolderName.Text) AndAlso PathNameIsValid(txtCurrentSubFolder.Text)) Then
            Exit Sub
        End If

        tmp = Path.Combine(TxtBackupFilePath.Text, txtSubFolderName.Text)

        If chkCurrentSubFolder.Checked = True Then
            tmp = Path.Combine(tmp, txtCurrentSubFolder.Text)
        End If

        tmp = Path.Combine(tmp, "{Timestamp}_{MachineName}.xva")

        If chkCompress.Checked = True Then
            tmp &= ".zip"
        End If

        rc = lblOutputName.ClientRectangle
        OutputSize = TextRenderer.MeasureText(tmp, lblOutputName.Font)


        'prüfen ob das label geshrinkt werden muss:
        tmp2 = tmp
        ' The root (for example "C:\") is always kept in front of the shortened text.
        tmp4 = Path.GetPathRoot(tmp2)
        MyCount = 0
        ' A zero-width label, before layout, is left untouched so the loop cannot run on a
        ' meaningless width.
        If (rc.Width > 0) Then
            If OutputSize.Width + 10 >= rc.Width Then
                OutputSize = TextRenderer.MeasureText(tmp2, lblOutputName.Font)
                ' Each pass measures the current text and then rebuilds it as root & "\..." & the
                ' rest of the full path, one character further in. With tmp4 = "C:\" (length 3),
                ' the first pass gives "C:\\..." plus the text from character 3 onward. The length
                ' bound stops the loop once the root plus the offset passes the full length.
                Do While OutputSize.Width + 10 > rc.Width AndAlso Len(tmp4) + MyCount <= Len(tmp)
                    OutputSize = TextRenderer.MeasureText(tmp2, lblOutputName.Font)
                    tmp2 = tmp4 & "\..." & Mid$(tmp, Math.Max(1, Len(tmp4) + MyCount))
                    MyCount = MyCount + 1
                Loop
            End If
        End If
        lblOutputName.Text = tmp2
    End Sub


    Private Sub txtCurrentSubFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCurrentSubFolder.TextChanged
        UpdateOutputName()
    End Sub

    Private Sub btnEinmal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEinmal.CheckedChanged
        ' Run-once needs no pattern editor, so all three are hidden along with LabelX4. This
        ' handler does not recompute the next date.
        If btnEinmal.Checked = True Then
            Scheduler_Monat1.Visible = False
            Scheduler_Taeglich1.Visible = False
            Scheduler_Woche1.Visible = False

            Me.Scheduler_Monat1.Visible = False
            Me.Scheduler_Taeglich1.Visible = False
            Me.Scheduler_Woche1.Visible = False

            LabelX4.Visible = False
        End If
    End Sub

    Private Sub btnTaeglich_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTaeglich.CheckedChanged
        If btnTaeglich.Checked = True Then
            ' The other buttons are unchecked explicitly. Their CheckedChanged handlers act only
            ' on Checked = True, so this causes no loops, and re-setting this button to True does
            ' not fire again.
            btnEinmal.Checked = False
            btnTaeglich.Checked = True
            btnWoche.Checked = False
            btnMonat.Checked = False

            Me.Scheduler_Monat1.Visible = False
            Me.Scheduler_Taeglich1.Visible = True
            Me.Scheduler_Woche1.Visible = False
            LabelX4.Visible = True

            ' Showing the daily editor changes which pattern CheckNextDate reads, so the date is
            ' recomputed once the form is visible.
            If Me.Visible = True Then
                CheckNextDate()
            End If
        End If
    End Sub

    Private Sub btnWoche_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWoche.CheckedChanged
        If btnWoche.Checked = True Then
            btnEinmal.Checked = False
            btnTaeglich.Checked = False
            btnWoche.Checked = True
            btnMonat.Checked = False

            Me.Scheduler_Monat1.Visible = False
            Me.Scheduler_Taeglich1.Visible = False
            Me.Scheduler_Woche1.Visible = True

            LabelX4.Visible = True
            ' The weekly pattern now applies, so the next date is refreshed once the form is
            ' visible.
            If Me.Visible = True Then
                CheckNextDate()
            End If
        End If
    End Sub

    Private Sub btnMonat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMonat.CheckedChanged
        If btnMonat.Checked = True Then
            btnEinmal.Checked = False
            btnTaeglich.Checked = False
            btnWoche.Checked = False
            btnMonat.Checked = True

            Me.Scheduler_Monat1.Visible = True
            Me.Scheduler_Taeglich1.Visible = False
            Me.Scheduler_Woche1.Visible = False

            LabelX4.Visible = True

            ' The monthly pattern now applies, so the next date is refreshed once the form is
            ' visible.
            If Me.Visible = True Then
                CheckNextDate()
            End If
        End If
    End Sub

    Private Sub DateTimeInput2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimeInput2.Click


    End Sub


    Private Sub TaskNextBackupDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TaskNextBackupDate.Click

    End Sub

    Private Sub TaskNextBackupDate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TaskNextBackupDate.ValueChanged
        If Me.TaskNextBackupDate.ValueObject Is Nothing Then
            TaskNextBackupDate.ValueObject = Nothing
        End If

    End Sub

    Private Sub ButtonX1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonX1.Click
        ' Clears the next backup date field.
        Me.TaskNextBackupDate.ValueObject = Nothing

    End Sub

    Private Sub cboMaschine_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMaschine.SelectedIndexChanged
        Dim tmpmachine As XENMachine

        ' Ignores selections made before the handle exists, such as the preselection during
        ' construction, so loading the plan does not trigger renames or prompts.
        If Me.IsHandleCreated = True Then
            If cboMaschine.SelectedItem IsNot Nothing Then
                tmpmachine = DirectCast(cboMaschine.SelectedItem, XENMachine)
                ' UUIDs are compared case-insensitively. Only a different VM triggers the rename
                ' and the UUID update, while reselecting the same VM just refreshes ServerID.
                If tmpmachine.UUID.ToLower <> SchedulerItem.UUID.ToLower Then
                    EnsureBackupDisplayName(tmpmachine)
                    SchedulerItem.SetUUID(tmpmachine.UUID, tmpmachine.DisplayName)

                End If
                SchedulerItem.ServerID = tmpmachine.Server.ID
            Else
                ' Clearing the selection, for example when switching to pool metadata, removes the
                ' VM from the plan.
                SchedulerItem.SetUUID(String.Empty, String.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Carries a VM change into the display name. The old machine is looked up by the plan's
    ''' current UUID, so this lookup has to run before SetUUID replaces that UUID.
    ''' </summary>
    Private Sub EnsureBackupDisplayName(ByVal Item As XENMachine)
        Dim OldMachine As XENMachine = Nothing
        For Each tmp As XENMachine In Me.cboMaschine.Items
            If tmp.UUID.ToLower = SchedulerItem.UUID.ToLower Then
                OldMachine = tmp
                Exit For
            End If
        Next
        If Not OldMachine Is Nothing Then
            ' Replaces the old VM's name inside the display name. For example, "Nightly web01"
            ' with old "web01" and new "db02" becomes "Nightly db02".
            Me.TxtDisplayname.Text = Replace(Me.TxtDisplayname.Text, OldMachine.DisplayName, Item.DisplayName)
        End If
        SchedulerItem.SetUUID(Item.UUID, Item.DisplayName)

        ' Yes overwrites the display name with the VM's name and the folder name with its
        ' GetFolderName result.
        If MessageBox.Show("Sie haben die zu sichernde VM geändert." & vbNewLine & "Soll das Sicherungsverzeichnis automatisch angepasst werden?", "VM geändert", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Me.TxtDisplayname.Text = Item.DisplayName
            Me.txtSubFolderName.Text = Item.GetFolderName
        End If
    End Sub

    Private Sub ComboBoxEx1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBackupType.SelectedIndexChanged
        Dim ID As Integer
        Dim SelectedMachine As XENMachine

        ' The IDs tested here are the enum values stored in the QuickSearchItem entries by the
        ' constructor.
        ID = CType(cboBackupType.SelectedItem, QuickSearchItem).ID
        If ID = 0 Then 'HotSnapShot
            LabelX6.Enabled = True
            cboMaschine.Enabled = True
            cmbCompress.Enabled = True
            chkCompress.Enabled = True

        ElseIf ID = 10 Then
            LabelX6.Enabled = True
            cboMaschine.Enabled = True
            cmbCompress.Enabled = False
            chkCompress.Enabled = False

        ElseIf ID = 50 Then 'Metadata.xml
            LabelX6.Enabled = False
            cboMaschine.Enabled = False
            cmbCompress.Enabled = False
            chkCompress.Enabled = False
            ' Clearing the machine selection fires cboMaschine_SelectedIndexChanged, which empties
            ' the plan's UUID once the handle exists.
            cboMaschine.SelectedIndex = -1
            ' The prompt is shown only after the handle exists and a pool is selected, so the
            ' BackupType assignment in the constructor does not trigger it.
            If Me.IsHandleCreated = True AndAlso ServerInfo IsNot Nothing Then
                SelectedMachine = DirectCast(cboMaschine.SelectedItem, XENMachine)
                If MessageBox.Show("Sie haben die Sicherungsart geändert." & vbNewLine & "Soll das Sicherungsverzeichnis automatisch angepasst werden?", "Sicherungsart geändert", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Me.TxtDisplayname.Text = "Pool: " & ServerInfo.DisplayName
                    Me.txtSubFolderName.Text = DisplayTool.MakeValidFolderName(ServerInfo.DisplayName)
                End If

            End If
        Else
            LabelX6.Enabled = False
            cboMaschine.Enabled = False
            cmbCompress.Enabled = False
            chkCompress.Enabled = False
        End If

        ' Final rule for the machine list, overriding the branch above: it is enabled only when
        ' machines are loaded and the type backs up a VM.
        cboMaschine.Enabled = If((cboMaschine.Items.Count > 0) AndAlso (MachineBackupType()), True, False)


    End Sub

    ''' <summary>
    ''' Has no declared return type, so it returns a boxed Boolean. It is True only for the two VM
    ''' snapshot types.
    ''' </summary>
    Private Function MachineBackupType()
        Select Case BackupType
            Case XENBackup.eXenBackupType.HotSnapShot, XENBackup.eXenBackupType.XenServerSnapShot
                Return True
            Case Else
                Return False
        End Select

    End Function

    Private Sub cboPool_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPool.SelectedIndexChanged
        ' Each pool change reloads the machine list from scratch.
        cboMaschine.Items.Clear()
        If cboPool.SelectedItem IsNot Nothing Then
            'ok
            If ServerInfo.LoggedIn = False Then
                Try
                    If ServerInfo.Login = True Then
                        Dim ServerMachines As New XENMachines(ServerInfo, False)
                        For Each tmp As XENMachine In ServerMachines
                            cboMaschine.Items.Add(tmp)
                            ' Reselects the plan's VM by case-insensitive UUID, but only for the
                            ' VM types. Because the UUID matches, cboMaschine_SelectedIndexChanged
                            ' changes only ServerID.
                            If tmp.UUID.ToLower = SchedulerItem.UUID.ToLower Then
                                Select Case BackupType
                                    Case XENBackup.eXenBackupType.HotSnapShot, XENBackup.eXenBackupType.XenServerSnapShot
                                        cboMaschine.SelectedItem = tmp
                                    Case Else
                                        cboMaschine.SelectedItem = Nothing
                                End Select
                            End If
                        Next
                        cboMaschine.Enabled = If((cboMaschine.Items.Count > 0 AndAlso MachineBackupType()), True, False)
                    Else
                        cboMaschine.Enabled = False

                    End If

                Catch ex As Exception
                    cboMaschine.Enabled = False
                End Try

            Else
                Try
                    ' Already logged in, so the machines are loaded directly. Any exception
                    ' disables the machine list.
                    Dim ServerMachines As New XENMachines(ServerInfo, False)
                    For Each tmp As XENMachine In ServerMachines
                        cboMaschine.Items.Add(tmp)
                        If tmp.UUID.ToLower = SchedulerItem.UUID.ToLower Then
                            Select Case BackupType
                                Case XENBackup.eXenBackupType.HotSnapShot, XENBackup.eXenBackupType.XenServerSnapShot
                                    cboMaschine.SelectedItem = tmp
                                Case Else
                                    cboMaschine.SelectedItem = Nothing
                            End Select
                        End If
                    Next
                    cboMaschine.Enabled = If((cboMaschine.Items.Count > 0 AndAlso MachineBackupType()), True, False)
                Catch ex As Exception
                    cboMaschine.Enabled = False
                End Try
            End If
        Else
            cboMaschine.Enabled = False
        End If
    End Sub
End Class
