''' <summary>
''' Mirrors Scheduler_Monat: the pattern is the integer input's text followed by a pipe, and any
''' change to that input raises DataChanged for listeners that re-read SchedulePattern.
''' </summary>
Public Class Scheduler_Taeglich
    Implements IScheduleMode
    Public Event DataChanged As IScheduleMode.DataChangedEventHandler Implements IScheduleMode.DataChanged

    Public Overloads Property SchedulePattern() As String Implements IScheduleMode.SchedulePattern
        Get
            Return Me.IntegerInput1.Text & "|"
        End Get
        Set(ByVal value As String)
            Dim splittedArray As String() = value.Split("|"c)
            If splittedArray.Length > 0 Then
                ' For "12|" the value becomes 12; segments after the first are ignored, and a
                ' non-numeric first segment makes CInt throw.
                Me.IntegerInput1.Value = CInt(splittedArray(0))
            End If
        End Set
    End Property

    Private Sub IntegerInput1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntegerInput1.ValueChanged
        RaiseEvent DataChanged()
    End Sub

    Private m_IsValid As Boolean

    Public Overloads Function IsValid() As Boolean Implements IScheduleMode.IsValid

        Return m_IsValid
    End Function
End Class
