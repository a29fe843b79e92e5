' The service's cRestore with the GUI's XENImporter against the stand-in XenServer: due import jobs become VMs or failed jobs.
Public Class RestoreTests
    Implements IClassFixture(Of StandInServer), IDisposable

    Private ReadOnly Server As StandInServer
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "xbrestore-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Data As DataTool
    Private ReadOnly ServerID As Integer

    Public Sub New(Server As StandInServer)
        Me.Server = Server
        Directory.CreateDirectory(Folder)
        Data = New DataTool(String.Format("Data Source={0};Version=3;", Path.Combine(Folder, "database.db3")))
        Assert.True(Data.CheckUpdate())
        ' The service's and the program's shared database (both Friend modules).
        SetDataTool(Data)
        XENBackupSettings.LoggingError = True
        XENBackupSettings.LoggingInfo = True
        Assert.True(Data.SaveServers(New List(Of XENServer) From {New XENServer("127.0.0.1", Server.Port, StandInServer.User, StandInServer.Password) With {.DisplayName = "Pool"}}))
        ServerID = Data.LoadServers()(0).ID
    End Sub

    Private Shared Sub SetDataTool(Value As DataTool)
        GetType(cRestore).Assembly.GetType("Xen.Backup.MainServiceDebug").GetField("XenDataTool").SetValue(Nothing, Value)
        GetType(fMain).Assembly.GetType("MainApp").GetField("XenDataTool", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).SetValue(Nothing, Value)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SetDataTool(Nothing)
        Data.Dispose()
        SQLiteConnection.ClearAllPools()
        Directory.Delete(Folder, True)
    End Sub

    Private Function Login() As XENServer
        Dim Xen As New XENServer("127.0.0.1", Server.Port, StandInServer.User, StandInServer.Password)
        Assert.True(Xen.Login())
        Return Xen
    End Function

    ' A backup of the named VM made by 003's XENBackup; returns its file.
    Private Function Backup(Name As String) As String
        Dim Xen As XENServer = Login()
        Dim Machine As XENMachine = Xen.GetMachines(False).Cast(Of XENMachine).Single(Function(m) m.DisplayName = Name)
        Dim Job As New XENBackup(Xen, Machine, XENBackup.eXenBackupType.VMBackupComplete) With {.ExportPath = Folder}
        Job.StartBackup()
        Xen.Logout()
        Return Assert.Single(Directory.GetFiles(Folder, "*_" & Name & ".xva"))
    End Function

    ' A planned import job as fImportVM writes it; returns its ID.
    Private Function PlanImport(FileName As String, Parameters As String) As Integer
        Dim Values As Object() = {"TaskID", 0, "UUID", "", "ServerID", ServerID, "MachineID", 0, "StartDatum", Now.AddMinutes(-1), "JobType", 1, "JobStatus", DataTool.eJobStatus.Waiting,
                                  "FileName", FileName, "MachineName", "x", "ServerName", "Pool", "DisplayName", "x", "Parameters", Parameters}
        Return DataToolTests.Insert(Data, "Jobs", Values)
    End Function

    ' Runs the service's restore pass and waits until the job has left Planned/Running.
    Private Function RunRestore(JobID As Integer, Started As Boolean) As DataRow
        Assert.Equal(Started, New cRestore().Run())
        For i As Integer = 1 To 300
            Dim Row As DataRow = Data.GetDataRow("SELECT * FROM Jobs WHERE ID=" & JobID)
            If CInt(Row("JobStatus")) < DataTool.eJobStatus.Running Then Return Row
            Threading.Thread.Sleep(100)
        Next
        Throw New TimeoutException()
    End Function

    <Fact>
    Public Sub DueImportOfABackupBecomesANamedVM()
        Dim JobID As Integer = PlanImport(Backup("test01"), "NAME=zurück01||DESC=aus Sicherung||POWERON=1||CLONE=1||")
        Dim Row As DataRow = RunRestore(JobID, True)
        Assert.Equal(CInt(DataTool.eJobStatus.Abgeschlossen), CInt(Row("JobStatus")))
        Dim Xen As XENServer = Login()
        Dim VM = XenAPI.VM.get_all_records(Xen.Session).Single(Function(v) v.Value.name_label = "zurück01")
        Assert.Equal("aus Sicherung", VM.Value.name_description)
        ' Started asynchronously, after the job has finished.
        For i As Integer = 1 To 50
            If XenAPI.VM.get_record(Xen.Session, VM.Key.opaque_ref).power_state = XenAPI.vm_power_state.Running Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(XenAPI.vm_power_state.Running, XenAPI.VM.get_record(Xen.Session, VM.Key.opaque_ref).power_state)
        Assert.Equal("Xen", XenAPI.VM.get_bios_strings(Xen.Session, VM.Key.opaque_ref)("bios-vendor"))
        Assert.Empty(Errors())
    End Sub

    ' Log entries at ERR level, subject and message.
    Private Function Errors() As List(Of String)
        Dim Rows As DataRow = Data.GetDataRow("SELECT * FROM SchedulerLog WHERE ErrorLevel='ERR'")
        If Rows Is Nothing Then Return New List(Of String)
        Return (From r As DataRow In Rows.Table.Rows Select CStr(r("Subject")) & " " & CStr(r("Message"))).ToList()
    End Function

    <Theory>
    <InlineData("missing.xva", False)>
    <InlineData("noova.xva", True)>
    Public Sub ImportOfAMissingFileOrOneWithoutOvaXmlFails(Name As String, Exists As Boolean)
        Dim FileName As String = Path.Combine(Folder, Name)
        If Exists Then File.WriteAllBytes(FileName, New Byte(4095) {})
        Dim JobID As Integer = PlanImport(FileName, "NAME=kaputt||POWERON=1||")
        Dim Row As DataRow = RunRestore(JobID, False)
        Assert.Equal(CInt(DataTool.eJobStatus.Fehlerhaft), CInt(Row("JobStatus")))
        Assert.Contains(Errors(), Function(e) e.Contains(FileName))
    End Sub

    ' The server fails the import task (an unknown storage): the job ends failed instead of waiting for it.
    <Fact>
    Public Sub RefusedUploadFails()
        Dim JobID As Integer = PlanImport(Backup("test01"), "TARGET_SR=OpaqueRef:gibtsnicht||NAME=abgelehnt||POWERON=0||")
        Dim Row As DataRow = RunRestore(JobID, True)
        Assert.Equal(CInt(DataTool.eJobStatus.Fehlerhaft), CInt(Row("JobStatus")))
        Assert.NotEmpty(Errors())
        Assert.Empty(XenAPI.VM.get_all_records(Login().Session).Values.Where(Function(v) v.name_label = "abgelehnt"))
    End Sub

    ' A stored value that contains "=" is kept whole.
    <Fact>
    Public Sub DescriptionWithAnEqualsSignIsKeptWhole()
        Dim JobID As Integer = PlanImport(Backup("test01"), "NAME=zurück02||DESC=Stand = vor Update||POWERON=0||")
        Assert.Equal(CInt(DataTool.eJobStatus.Abgeschlossen), CInt(RunRestore(JobID, True)("JobStatus")))
        Dim VM = XenAPI.VM.get_all_records(Login().Session).Values.Single(Function(v) v.name_label = "zurück02")
        Assert.Equal("Stand = vor Update", VM.name_description)
    End Sub

    ' The upload target cannot be reached (nothing listens on port 1): the job ends failed, also after the importer's last event.
    <Fact>
    Public Sub UnreachableUploadTargetFails()
        Dim JobID As Integer = PlanImport(Backup("test01"), "IMPORTHOST=127.0.0.1:1||NAME=unerreichbar||POWERON=0||")
        RunRestore(JobID, True)
        ' The service logs one of these once it has handled the importer's JobCompleted.
        For i As Integer = 1 To 100
            If Data.GetDataRow("SELECT * FROM SchedulerLog WHERE Subject IN ('Restore fehlerhaft.', 'Auftrag abgeschlossen.')") IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(CInt(DataTool.eJobStatus.Fehlerhaft), CInt(Data.GetDataRow("SELECT * FROM Jobs WHERE ID=" & JobID)("JobStatus")))
        Assert.NotEmpty(Errors())
        Assert.Empty(XenAPI.VM.get_all_records(Login().Session).Values.Where(Function(v) v.name_label = "unerreichbar"))
    End Sub

    ' The program's task grid: a planned import whose job ID equals a plan's ID keeps its own row, and refreshes add no rows.
    <Fact>
    Public Sub TaskGridShowsAnImportBesideThePlanWithItsID()
        Dim PlanID As Integer = DataToolTests.Insert(Data, "Scheduler", "DisplayName", "Plan eins", "ServerID", ServerID, "UUID", "", "Enabled", 1, "StartDatum", Now, "ScheduleType", 0, "Pattern", "1")
        Assert.Equal(PlanID, PlanImport("web01.xva", "NAME=web01||"))
        Dim Grid As New DevComponents.DotNetBar.Controls.DataGridViewX With {.AllowUserToAddRows = False}
        For Each Name As String In {"IMG", "ACTIVE", "Bezeichnung", "Server", "Type", "TASKID", "RUNNING", "Intervall", "LastBackup", "NextBackup"}
            Grid.Columns.Add(Name, Name)
        Next
        Dim Updater As New TaskGridUpdater(Grid)
        For i As Integer = 1 To 3
            GetType(TaskGridUpdater).GetMethod("ThreadSafeRefreshGrid", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Updater, Nothing)
        Next
        Assert.Equal({"Import als 'web01'", "Plan eins"}, Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Bezeichnung").Value)).OrderBy(Function(t) t))
    End Sub
End Class
