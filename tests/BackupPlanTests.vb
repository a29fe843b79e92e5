' The service's planning and backup path: cBackup.Run plans a due Scheduler row, starts it and
' XENBackup exports it from the stand-in XenServer; the job's status, the plan's last status, the
' event log, the mail and the version clean-up follow from the completion handlers.
Public Class BackupPlanTests
    Implements IClassFixture(Of StandInServer), IDisposable

    Private ReadOnly Server As StandInServer
    ''' <summary>
    ''' A fresh GUID-named temp folder per test instance keeps the tests' databases and backup
    ''' targets apart, since xUnit builds a new instance for each test.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "xbplan-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Target As String = Path.Combine(Folder, "backup")
    Private ReadOnly Data As DataTool
    Private ReadOnly Service As Reflection.Assembly = GetType(cBackup).Assembly

    Public Sub New(Server As StandInServer)
        Me.Server = Server
        Directory.CreateDirectory(Target)
        Data = New DataTool(String.Format("Data Source={0};Version=3;", Path.Combine(Folder, "database.db3")))
        Data.CheckUpdate()
        ' The service's own database (MainServiceDebug.XenDataTool) and its logging levels.
        Service.GetType("Xen.Backup.MainServiceDebug").GetField("XenDataTool").SetValue(Nothing, Data)
        XENBackupSettings.LoggingInfo = True
        XENBackupSettings.LoggingError = True
        XENBackupSettings.SMTPEnabled = False
        ' The pool is saved as server ID 1, which Plan and the threading test read back through
        ' GetServerInfo(1).
        Data.SaveServers(New List(Of XENServer) From {New XENServer("127.0.0.1", Server.Port, StandInServer.User, StandInServer.Password) With {.DisplayName = "Testpool", .PoolServers = ""}})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        XENBackupSettings.SMTPEnabled = False
        Service.GetType("Xen.Backup.MainServiceDebug").GetField("XenDataTool").SetValue(Nothing, Nothing)
        Data.Dispose()
        ' Pooled SQLite connections can keep the database file open, so the pools are cleared
        ' before the folder is deleted, or Directory.Delete could fail on the locked file.
        SQLiteConnection.ClearAllPools()
        Directory.Delete(Folder, True)
    End Sub

    ' A plan for the named VM (Nothing: the pool), due since a minute ago; returns its TaskID.
    Private Function Plan(Name As String, VM As String, BackupType As XENBackup.eXenBackupType, ScheduleType As Integer, Optional Versions As Integer = 0, Optional Compress As Boolean = False) As Integer
        ' With VM Nothing, the plan keeps an empty UUID and VirtualMachineID 0, which is how a
        ' pool-wide plan is stored.
        Dim UUID As String = String.Empty, VMID As Integer = 0
        If VM IsNot Nothing Then
            Dim Xen As XENServer = Data.GetServerInfo(1)
            Assert.True(Xen.Login())
            UUID = Xen.GetMachines(False).Cast(Of XENMachine).Single(Function(m) m.DisplayName = VM).UUID
            VMID = Data.SaveVirtualMachine(1, UUID, VM)
        End If
        ' As fSchedule computes it for a plan that has not run yet: the next date is the start.
        Dim Start As Date = Now.AddMinutes(-1)
        ' Alternating column name and value pairs for DataToolTests.Insert; a NextBackupDate a
        ' minute in the past makes the plan due on the next Run.
        Dim Values() As Object = {"DisplayName", Name, "ServerID", 1, "UUID", UUID, "VirtualMachineID", VMID, "Enabled", 1,
                                  "Compress", Compress, "CompressLevel", 2, "FileSavePath", Target, "FileSavePathSub", "sub",
                                  "StartDatum", Start, "NextBackupDate", Start, "Pattern", If(ScheduleType = 0, "", "1|"), "ScheduleType", ScheduleType,
                                  "VersionCount", Versions, "BackupType", CInt(BackupType), "KeepSubFolder", 1, "SubFolderName", "Current"}
        Return DataToolTests.Insert(Data, "Scheduler", Values)
    End Function

    ' One pass of the service, then waits until no backup thread is left.
    Private Sub RunService()
        ' TaskThreads is the service's static table of running backup threads, read by reflection
        ' because the type is not public to the tests.
        Dim Threads As Collections.Hashtable = CType(Service.GetType("Xen.Backup.ThreadingTool").GetField("TaskThreads").GetValue(Nothing), Collections.Hashtable)
        Dim Backup As New cBackup
        Backup.Run()
        ' Polls up to 300 times at 100 ms, about 30 seconds, for the backup threads to finish. If
        ' any is still left, Assert.Empty fails the test.
        For i As Integer = 1 To 300
            If Threads.Count = 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Empty(Threads)
    End Sub

    Private Function Row(SQL As String) As DataRow
        Return Data.GetDataRow(SQL)
    End Function

    <Fact>
    Public Sub ADueDailyPlanLeavesItsZipTheStatusesAndTheNextDate()
        Dim TaskID As Integer = Plan("web01 täglich", "web01", XENBackup.eXenBackupType.VMBackupComplete, 1, Compress:=True)
        RunService()

        Dim Job As DataRow = Row("SELECT * FROM Jobs WHERE TaskID=" & TaskID)
        Assert.Equal(CInt(DataTool.eJobStatus.Abgeschlossen), CInt(Job("JobStatus")))
        ' Compress:=True gives a .zip around the .xva, written under the FileSavePathSub folder
        ' "sub" with a name ending in _web01.xva.zip.
        Dim Zip As String = Assert.Single(Directory.GetFiles(Path.Combine(Target, "sub"), "*_web01.xva.zip"))
        Assert.Equal(Zip, Job("JobExportFileName"))
        Using z As New ICSharpCode.SharpZipLib.Zip.ZipFile(Zip)
            Assert.Equal({"Export.xva", "ova.xml"}, z.Cast(Of ICSharpCode.SharpZipLib.Zip.ZipEntry).Select(Function(e) e.Name))
        End Using
        Dim Task As DataRow = Row("SELECT * FROM Scheduler WHERE ID=" & TaskID)
        Assert.Equal(CInt(DataTool.eLastTaskStatus.success), CInt(Task("laststatus")))
        ' A daily plan moves its next date about a day ahead, so anything more than 23 hours from
        ' now shows the schedule was advanced.
        Assert.True(CDate(Task("NextBackupDate")) > Now.AddHours(23))
        ' Progress rows are expected to be gone once the job has finished.
        Assert.Equal(0L, Row("SELECT COUNT(*) AS n FROM JobProgress")("n"))
        Assert.NotNull(Row("SELECT * FROM SchedulerLog WHERE TaskID=" & TaskID & " AND Subject='Starte Auftrag: <web01 täglich>'"))
    End Sub

    <Fact>
    Public Sub AMissingFolderFailsTheJobLogsItAndSendsTheMail()
        ' Port 0 lets the OS pick a free port, read back from LocalEndpoint for the SMTP settings.
        Dim Mails As New List(Of String), Sink As New TcpListener(IPAddress.Loopback, 0)
        Sink.Start()
        Dim SinkThread As New Threading.Thread(Sub() SmtpSink(Sink, Mails)) With {.IsBackground = True}
        SinkThread.Start()
        XENBackupSettings.SMTPServer = "127.0.0.1"
        XENBackupSettings.SMTPPort = CType(Sink.LocalEndpoint, IPEndPoint).Port
        XENBackupSettings.SMTPSender = "xb@localhost"
        XENBackupSettings.SMTPRecipients = "admin@localhost"
        XENBackupSettings.SMTPEnabled = True

        Dim TaskID As Integer = Plan("test01 einmalig", "test01", XENBackup.eXenBackupType.VMBackupMeta, 0)
        ' The target folder is removed after the plan is saved, so the plan still points at it but
        ' the export has nowhere to write.
        Directory.Delete(Target)
        RunService()
        ' Stopping the listener makes the sink's pending AcceptTcpClient throw, which ends its
        ' thread through the empty Catch.
        Sink.Stop()

        Assert.Equal(CInt(DataTool.eJobStatus.Fehlerhaft), CInt(Row("SELECT * FROM Jobs WHERE TaskID=" & TaskID)("JobStatus")))
        Dim Task As DataRow = Row("SELECT * FROM Scheduler WHERE ID=" & TaskID)
        Assert.Equal(CInt(DataTool.eLastTaskStatus.failed), CInt(Task("laststatus")))
        ' The plan was created with ScheduleType 0, and after the failure its Enabled column is
        ' expected to be 0.
        Assert.Equal(0L, Task("Enabled"))
        Assert.Contains(Target, CStr(Row("SELECT * FROM SchedulerLog WHERE TaskID=" & TaskID & " AND ErrorLevel='ERR'")("Message")))
        Assert.Contains(Mails, Function(m) m.Contains("Subject: Sicherung mit Fehler #1028 beendet."))
    End Sub

    <Fact>
    Public Sub AVMThatIsGoneEndsThePlanAsFailedWithoutAThread()
        Dim TaskID As Integer = Plan("weg", "db01", XENBackup.eXenBackupType.VMBackupComplete, 1)
        ' Overwrites the UUID that Plan stored for db01, so the plan now names a machine whose
        ' UUID is no longer db01's.
        Dim cmd As New SQLiteCommand("UPDATE Scheduler SET UUID='00000000-0000-0000-0000-000000000000' WHERE ID=?", Data.Connection)
        cmd.Parameters.AddWithValue("ID", TaskID)
        cmd.ExecuteNonQuery()
        RunService()

        ' No job may get past the planned status, since the run is expected to stop before any
        ' thread starts.
        Assert.Null(Row("SELECT * FROM Jobs WHERE TaskID=" & TaskID & " AND JobStatus<>" & CInt(DataTool.eJobStatus.Geplant)))
        Assert.Equal(CInt(DataTool.eLastTaskStatus.failed), CInt(Row("SELECT * FROM Scheduler WHERE ID=" & TaskID)("laststatus")))
        Assert.NotNull(Row("SELECT * FROM SchedulerLog WHERE ErrorLevel='ERR' AND Subject='Unbekannte VM <db01>!'"))
        ' Nothing must be written to the target when the VM is not found.
        Assert.Empty(Directory.GetFileSystemEntries(Target))
    End Sub

    <Fact>
    Public Sub OldVersionsMoveOutOfCurrentAndTheOldestGo()
        Dim TaskID As Integer = Plan("Pool", Nothing, XENBackup.eXenBackupType.PoolBackupMeta, 1, Versions:=2)
        Dim SubFolder As String = Path.Combine(Target, "sub"), Current As String = Path.Combine(SubFolder, "Current")
        Directory.CreateDirectory(Current)
        ' Traced with Versions 2: sub starts with 0101 and 0102 of Testpool plus another VM's xva,
        ' and Current holds 0103. The run moves 0103 up out of Current, deletes the oldest (0101),
        ' and leaves other.xva alone because its name is not _Testpool.
        For Each f In {Path.Combine(SubFolder, "202001010000_Testpool.pool"), Path.Combine(SubFolder, "202001020000_Testpool.pool"),
                       Path.Combine(SubFolder, "202001020000_other.xva"), Path.Combine(Current, "202001030000_Testpool.pool")}
            File.WriteAllText(f, "alt")
        Next
        RunService()

        Assert.Equal({"202001020000_other.xva", "202001020000_Testpool.pool", "202001030000_Testpool.pool"},
                     Directory.GetFiles(SubFolder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Dim Newest As String = Assert.Single(Directory.GetFiles(Current))
        Assert.EndsWith("_Testpool.pool", Newest)
        Assert.Contains("</database>", File.ReadAllText(Newest))
        Assert.Equal(CInt(DataTool.eJobStatus.Abgeschlossen), CInt(Row("SELECT * FROM Jobs WHERE TaskID=" & TaskID)("JobStatus")))
    End Sub

    <Fact>
    Public Sub ARunningTaskIsCountedAndServiceStopAbortsIt()
        Dim Tool As Type = Service.GetType("Xen.Backup.ThreadingTool")
        Dim Threads As Collections.Hashtable = CType(Tool.GetField("TaskThreads").GetValue(Nothing), Collections.Hashtable)
        ' A thread that sleeps 30 s acts as a running backup; Join(5000) returning True shows
        ' AbortAllTasks ended it long before the sleep would have.
        Dim Task As New Threading.Thread(Sub() Threading.Thread.Sleep(30000)) With {.IsBackground = True}
        Task.Start()
        Dim Key As String = Guid.NewGuid.ToString
        ' The entry is put straight into the service's table under a unique key, so
        ' RunningTaskThreads counts exactly this one.
        Threads.Add(Key, New ThreadInstance(Task, New XENBackup(Data.GetServerInfo(1), Nothing, XENBackup.eXenBackupType.PoolBackupMeta)))
        Try
            Assert.Equal(1, CInt(Tool.GetMethod("RunningTaskThreads").Invoke(Nothing, Nothing)))
            ' What service stop calls.
            Tool.GetMethod("AbortAllTasks").Invoke(Nothing, Nothing)
            Assert.True(Task.Join(5000))
        Finally
            ' The entry is removed even when an assertion fails, or RunService in other tests
            ' would wait on it and find the table not empty.
            Threads.Remove(Key)
        End Try
    End Sub

    ' A minimal SMTP server: answers every command, keeps each message's text.
    Private Shared Sub SmtpSink(Listener As TcpListener, Mails As List(Of String))
        Try
            Do
                ' Connections are served one after another on this thread; each gets the 220
                ' greeting before any command is read.
                Using Client As TcpClient = Listener.AcceptTcpClient(), Stream = Client.GetStream(), Reader As New StreamReader(Stream), Writer As New StreamWriter(Stream) With {.AutoFlush = True, .NewLine = vbCrLf}
                    Writer.WriteLine("220 sink")
                    Dim Line As String = Reader.ReadLine(), Mail As New Text.StringBuilder
                    ' Every command but DATA and QUIT gets 250. A closed connection (Nothing from
                    ' ReadLine) also ends the loop.
                    Do While Line IsNot Nothing AndAlso Not Line.StartsWith("QUIT")
                        If Line = "DATA" Then
                            Writer.WriteLine("354 go")
                            Line = Reader.ReadLine()
                            ' The message ends at a line holding only a dot. Lines are kept as
                            ' sent, without undoing dot-stuffing, and are appended to one builder
                            ' per connection.
                            Do Until Line = "."
                                Mail.AppendLine(Line)
                                Line = Reader.ReadLine()
                            Loop
                            SyncLock Mails
                                Mails.Add(Mail.ToString)
                            End SyncLock
                        End If
                        Writer.WriteLine("250 ok")
                        Line = Reader.ReadLine()
                    Loop
                    ' 221 is sent only when the client sent QUIT rather than closing the
                    ' connection.
                    If Line IsNot Nothing Then Writer.WriteLine("221 bye")
                End Using
            Loop
        Catch ex As Exception
        End Try
    End Sub
End Class
