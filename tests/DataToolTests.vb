' DataTool (003) on a new SQLite file: the schema that CheckUpdate creates, servers, schedules and jobs.
Public Class DataToolTests
    Implements IDisposable

    ''' <summary>
    ''' The folder name ends in a GUID in "N" form (32 hex digits, no dashes), so each test instance
    ''' gets its own database file.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "xbtest-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Data As DataTool

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' CheckUpdate must succeed on the new, empty file before any test runs, because every test
        ' relies on the tables it creates.
        Data = New DataTool(String.Format("Data Source={0};Version=3;", Path.Combine(Folder, "database.db3")))
        Assert.True(Data.CheckUpdate())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Data.Dispose()
        ' ClearAllPools releases pooled connections that can still hold the file open; without it,
        ' Directory.Delete may fail on the database file.
        SQLiteConnection.ClearAllPools()
        Directory.Delete(Folder, True)
    End Sub

    ' Inserts a row as the program's own code does, through Build_SQL_INSERT_Command; returns its ID.
    Friend Shared Function Insert(Data As DataTool, Table As String, ParamArray Values() As Object) As Integer
        ' Values alternate column name and value. For example, ("TaskID", 1, "JobType", x) adds
        ' the parameters TaskID=1 and JobType=x, so Values must hold an even count or Values(i +
        ' 1) runs past the end.
        Dim cmd As New SQLiteCommand("", Data.Connection)
        For i As Integer = 0 To Values.Length - 1 Step 2
            cmd.Parameters.AddWithValue(CStr(Values(i)), Values(i + 1))
        Next
        ' The command text is built only after all parameters are added, because
        ' Build_SQL_INSERT_Command takes the parameter collection as its input.
        cmd.CommandText = Data.Build_SQL_INSERT_Command(Table, cmd.Parameters)
        cmd.ExecuteNonQuery()
        ' last_insert_rowid reports the most recent insert on the same connection, which is why it
        ' runs on Data.Connection and not on a new one.
        Return CInt(New SQLiteCommand("SELECT last_insert_rowid()", Data.Connection).ExecuteScalar())
    End Function

    Private Function JobStatus(JobID As Integer) As Object
        ' The null-conditional ?( turns a missing row into Nothing instead of an exception, and
        ' the deletion checks rely on that.
        Return Data.GetDataRow("SELECT * FROM Jobs WHERE ID=" & JobID)?("JobStatus")
    End Function

    <Fact>
    Public Sub ServerIsSavedAndLoadedWithItsPasswordEncrypted()
        Dim Server As New XENServer With {.DisplayName = "Pool A", .ServerName = "127.0.0.1", .ServerPort = 8080,
                                          .ServerUserName = "root", .ServerPassword = "geheim", .PoolServers = ""}
        Assert.True(Data.SaveServers(New List(Of XENServer) From {Server}))

        ' The raw column is read straight from the table: it must differ from the plain password,
        ' yet decrypt back to it.
        Dim Stored As String = CStr(Data.GetDataRow("SELECT * FROM Servers")("ServerPassword"))
        Assert.NotEqual("geheim", Stored)
        Assert.Equal("geheim", Security.DecryptPassword(Stored))

        ' Assert.Single fails unless exactly one server is loaded, then returns that one for the
        ' field checks.
        Dim Loaded As XENServer = Assert.Single(Data.LoadServers())
        Assert.Equal("Pool A", Loaded.DisplayName)
        Assert.Equal(8080, Loaded.ServerPort)
        Assert.Equal("geheim", Loaded.ServerPassword)
        Assert.Equal("Pool A", Data.GetServername(Loaded.ID))
    End Sub

    <Fact>
    Public Sub ScheduleAndItsJobsChangeStatus()
        Dim ServerID As Integer = Insert(Data, "Servers", "ServerName", "127.0.0.1", "ServerPort", 8080, "ServerUserName", "root")
        Dim VMID As Integer = Data.SaveVirtualMachine(ServerID, "vm-uuid-1", "Debian")
        ' BackupType is stored as the raw number 10, and GetTaskBackupType is expected to read it
        ' back as VMBackupMeta.
        Dim TaskID As Integer = Insert(Data, "Scheduler", "DisplayName", "Täglich", "ServerID", ServerID, "UUID", "vm-uuid-1",
                                       "VirtualMachineID", VMID, "Enabled", 1, "FileSavePath", Folder, "BackupType", 10)
        Dim JobID As Integer = Insert(Data, "Jobs", "TaskID", TaskID, "JobType", eJobTypes.Backup, "JobStatus", DataTool.eJobStatus.Geplant)

        Assert.Equal(Folder, Data.GetTaskFolder(TaskID))
        Assert.Equal(XENBackup.eXenBackupType.VMBackupMeta, Data.GetTaskBackupType(TaskID))
        Assert.Equal("Debian", Data.GetVMNameByUUID("vm-uuid-1"))

        ' A single Fehlerhaft status raises the task's fail count to 1 and stores the export file
        ' name on the job row.
        Assert.True(Data.SetJobStatus(JobID, DataTool.eJobStatus.Fehlerhaft, "x.xva", "Debian"))
        Assert.Equal(1, Data.GetTaskFailCount(TaskID))
        Assert.Equal("x.xva", Data.GetDataRow("SELECT * FROM Jobs WHERE ID=" & JobID)("JobExportFileName"))

        Assert.True(Data.SetTaskEnabledState(TaskID, False))
        Assert.True(Data.SetTaskLastBackup(TaskID, Now, DataTool.eLastTaskStatus.failed))
        Dim Task As DataRow = Data.GetDataRow("SELECT * FROM Scheduler WHERE ID=" & TaskID)
        ' SQLite hands integers back as Int64, so the expected values are Long literals.
        Assert.Equal(0L, Task("Enabled"))
        Assert.Equal(2L, Task("laststatus"))
    End Sub

    <Fact>
    Public Sub StartUpCleansRunningJobs()
        ' Running backup, running restore and finished restore: each later call must touch only
        ' the rows matching its job type and status.
        Dim Running As Integer = Insert(Data, "Jobs", "TaskID", 1, "JobType", eJobTypes.Backup, "JobStatus", DataTool.eJobStatus.Running)
        Dim Import As Integer = Insert(Data, "Jobs", "TaskID", 0, "JobType", eJobTypes.Restore, "JobStatus", DataTool.eJobStatus.Running)
        Dim Done As Integer = Insert(Data, "Jobs", "TaskID", 1, "JobType", eJobTypes.Restore, "JobStatus", DataTool.eJobStatus.Abgeschlossen)
        Insert(Data, "JobProgress", "JobID", Running, "ThreadGUID", "g1")

        Assert.True(Data.DeleteThreads())
        Assert.Null(Data.GetDataRow("SELECT * FROM JobProgress"))
        Assert.True(Data.ChangeRunningJobs(eJobTypes.Backup, DataTool.eJobStatus.Geplant))
        ' Only the running Backup job changes, and its row then reads 4.
        Assert.Equal(4L, JobStatus(Running))
        Assert.True(Data.DeleteRunningJobs(eJobTypes.Restore))
        ' The running Restore row is deleted, so the lookup returns Nothing.
        Assert.Null(JobStatus(Import))
        ' The finished Restore job keeps its status and reads 0.
        Assert.Equal(0L, JobStatus(Done))
    End Sub
End Class
