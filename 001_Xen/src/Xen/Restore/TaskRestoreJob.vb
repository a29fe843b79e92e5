' Builds a restore job from one row of an SQLite reader by copying its fixed columns and then
' parsing the optional Parameters column. That column is a "||"-joined list of key=value entries
' that set the target storage, import host, new name, description and the power-on and clone
' flags.
Namespace Xen.Restore

    Public Class TaskRestoreJob
        Public ID As Integer
        Public TaskID As Integer
        Public ServerID As Integer
        Public VMUUID As String
        Public VMID As Integer
        Public Displayname As String
        Public ImportFile As String
        Public IsRunning As Boolean
        Public ServerName As String
        Public VMName As String
        Public Startdatum As DateTime
        Public Target_SR As String = String.Empty
        Public Target_SR_UUID As String = String.Empty
        Public TargetImportHost As String = String.Empty
        Public NewName As String
        Public AutoPowerOn As Boolean
        Public Description As String
        Public CloneVM As Boolean = False
        Public Sub New(ByVal DR As System.Data.SQLite.SQLiteDataReader)
            Me.Displayname = "Restore"
            Me.ImportFile = DR.Item("FileName")
            Me.VMID = DR.Item("MachineID")
            Me.VMName = DR.Item("MachineName")
            Me.ServerName = DR.Item("ServerName").ToString
            Me.VMUUID = DR.Item("UUID")
            Me.TaskID = DR.Item("TaskID")
            Me.ServerID = DR.Item("ServerID")
            Me.Startdatum = DR.Item("StartDatum")
            Me.ID = DR.Item("ID")

            ' A NULL Parameters column leaves Target_SR, Target_SR_UUID and TargetImportHost
            ' empty, AutoPowerOn and CloneVM False, and NewName and Description Nothing.
            If Not IsDBNull(DR.Item("Parameters")) Then
                Dim Splitted As String() = Split(DR.Item("Parameters"), "||")

                ' Every entry is tested against every key, and a later duplicate overwrites an
                ' earlier one; the "=" in each prefix stops "TARGET_SR_UUID=x" from matching the
                ' TARGET_SR test.
                For i As Integer = 0 To Splitted.Length - 1
                    If Splitted(i).StartsWith("TARGET_SR=") Then
                        Target_SR = Split(Splitted(i), "=", 2, CompareMethod.Text)(1)
                    End If
                    If Splitted(i).StartsWith("TARGET_SR_UUID=") Then
                        ' With no split limit, only the text up to the next equals sign is kept,
                        ' so "TARGET_SR_UUID=a=b" gives "a"; the two-part splits used for the
                        ' other keys would keep "a=b".
                        Target_SR_UUID = Split(Splitted(i), "=", -1, CompareMethod.Text)(1)
                    End If
                    If Splitted(i).StartsWith("NAME=") Then
                        NewName = Split(Splitted(i), "=", 2, CompareMethod.Text)(1)
                    End If
                    If Splitted(i).StartsWith("POWERON=") Then
                        ' Only the exact value "1" turns the flag on; "true" or "yes" leave it
                        ' False.
                        AutoPowerOn = (Split(Splitted(i), "=", -1, CompareMethod.Text)(1) = "1")
                    End If
                    If Splitted(i).StartsWith("CLONE=") Then
                        CloneVM = (Split(Splitted(i), "=", -1, CompareMethod.Text)(1) = "1")
                    End If
                    If Splitted(i).StartsWith("IMPORTHOST=") Then
                        TargetImportHost = Split(Splitted(i), "=", -1, CompareMethod.Text)(1)
                    End If
                    If Splitted(i).StartsWith("DESC=") Then
                        Description = Split(Splitted(i), "=", 2, CompareMethod.Text)(1)
                    End If
                Next
            End If
        End Sub
    End Class
End Namespace
