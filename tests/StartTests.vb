' The program's start, the service's start and stop, the program's service client and the mail class.
Public Class StartTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "xbstart-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' These shared settings are read by both the service and the program; each test gets its
        ' own folder, database path and port.
        XENBackupSettings.DatabaseForcedFile = Path.Combine(Folder, "database.db3")
        XENBackupSettings.ServicePort = FreePort()
        XENBackupSettings.LoggingInfo = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The settings are not reset here; each constructor overwrites them.
        SQLiteConnection.ClearAllPools()
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Friend, so the other test classes take ports from it too. Assigning to FreePort sets the
    ''' return value, which is read before Stop releases the port.
    ''' </summary>
    Friend Shared Function FreePort() As Integer
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
    End Function

    ''' <summary>
    ''' Start and Halt let the test call the service's OnStart and OnStop directly, with Nothing as
    ''' the arguments.
    ''' </summary>
    Private Class TestService
        Inherits MainService
        Public Sub Start()
            OnStart(Nothing)
        End Sub
        Public Sub Halt()
            OnStop()
        End Sub
    End Class

    ''' <summary>
    ''' Opens its own connection on the forced file and is true if at least one SchedulerLog row has
    ''' this subject; the "?" parameter is bound by position.
    ''' </summary>
    Private Function Logged(Subject As String) As Boolean
        Using Data As New DataTool(String.Format("Data Source={0};Version=3;", XENBackupSettings.DatabaseForcedFile))
            Dim cmd As New SQLiteCommand("SELECT COUNT(*) FROM SchedulerLog WHERE Subject=?", Data.Connection)
            cmd.Parameters.AddWithValue("Subject", Subject)
            Return CInt(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    <Fact>
    Public Sub ServiceStartsItsCommandServerAndStops()
        Dim Service As New TestService
        Service.Start()
        ' Halt runs in Finally, so the command server's port is closed even when an assertion
        ' fails.
        Try
            Assert.True(Logged("Dienst gestartet"))
            Dim Client As New XenBackupController(True)
            Assert.True(Client.IsConnected)
            Dim Answer As String = Nothing
            ' ExecuteCommandStr returns True for a completed exchange and puts the reply in
            ' Answer; Trim removes the line ending.
            Assert.True(Client.ExecuteCommandStr("PING", Answer))
            Assert.Equal("PONG", Answer.Trim)
            Assert.StartsWith("<?xml", Client.GetJobList())
            ' An unknown command still gets an answer, and that answer names it as unknown.
            Assert.True(Client.ExecuteCommandStr("KEIN BEFEHL", Answer))
            Assert.Contains("UNKNOWN COMMAND", Answer)
            Client.Disconnect()
            Assert.False(Client.IsConnected)
        Finally
            Service.Halt()
        End Try
        Assert.True(Logged("Dienst gestoppt"))
        ' After the stop, a new controller must fail to connect, which shows the port was closed.
        Assert.False(New XenBackupController(True).IsConnected)
    End Sub

    <Fact>
    Public Sub ServiceWhoseDatabaseCannotBeOpenedDoesNotStart()
        ' The folder "fehlt" is never created, so SQLite cannot create the file; Start must throw
        ' and leave the first-start timer disabled.
        XENBackupSettings.DatabaseForcedFile = Path.Combine(Folder, "fehlt", "database.db3")
        Dim Service As New TestService
        Assert.Throws(Of SQLiteException)(Sub() Service.Start())
        Assert.False(Service.TimerFirstStart.Enabled)
    End Sub

    <Fact>
    Public Sub ProgramStartsWithANewDatabaseAndOpensItsMainWindow()
        ' Setup creates the database at the forced path; a fresh database holds no valid license.
        MainApp.Setup()
        Assert.True(File.Exists(XENBackupSettings.DatabaseForcedFile))
        Assert.NotNull(MainApp.XenDataTool.GetDataRow("SELECT COUNT(*) FROM Scheduler"))
        Assert.False(MainApp.XenLicense.ISValid)

        ' The first start's dialogs are answered as a user would: no server added, the demo chosen;
        ' then the main window is looked at and closed.
        Dim Seen As String = Nothing
        ' The timer runs inside Application.Run's loop; each tick answers the most recently opened
        ' modal form, or, when none is left, inspects and closes the main window.
        Dim Answer As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler Answer.Tick, Sub()
                                    Dim Dialog As Windows.Forms.Form = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).LastOrDefault(Function(f) f.Modal)
                                    If TypeOf Dialog Is fRegistrieren Then
                                        ' The registration dialog is closed with its close button,
                                        ' which the test takes as choosing the demo.
                                        CType(Dialog, fRegistrieren).btnClose.PerformClick()
                                    ElseIf Dialog IsNot Nothing Then
                                        ' Setting DialogResult on a modal form closes it.
                                        Dialog.DialogResult = Windows.Forms.DialogResult.Cancel
                                    ElseIf MainApp.MainForm.Visible Then
                                        ' Stopped before Close, so no later tick touches the
                                        ' closed main form.
                                        Answer.Stop()
                                        Seen = MainApp.MainForm.Text & "|" & MainApp.MainForm.XenBrowser1.AdvTree1.Nodes(0).Text
                                        MainApp.MainForm.Close()
                                    End If
                                End Sub
        Answer.Start()
        MainApp.MainForm = New fMain
        Windows.Forms.Application.Run(MainApp.MainForm)
        MainApp.XenDataTool.Dispose()
        ' The caption must contain "Demo", and the first tree node must read "XenBackup".
        Assert.Matches("Demo.*\|XenBackup$", Seen)
    End Sub

    <Fact>
    Public Sub MailGoesToTheSettingsRecipientsAndARefusedServerFails()
        ' The SMTP settings point at this listener's system-picked port.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        XENBackupSettings.SMTPServer = "127.0.0.1"
        XENBackupSettings.SMTPPort = CType(Listener.LocalEndpoint, IPEndPoint).Port
        XENBackupSettings.SMTPSender = "backup@example.org"
        XENBackupSettings.SMTPSenderDisplayName = "XenBackup"
        XENBackupSettings.SMTPRecipients = "a@example.org; b@example.org"
        XENBackupSettings.SMTPUserName = ""
        Dim Received As New Text.StringBuilder
        ' A one-connection SMTP sink: it greets with 220, answers 354 to DATA and reads up to a
        ' lone ".", answers 221 to QUIT and ends, and answers 250 to everything else.
        Dim Sink As New Threading.Thread(
            Sub()
                Using Client As TcpClient = Listener.AcceptTcpClient(), Reader As New StreamReader(Client.GetStream), Writer As New StreamWriter(Client.GetStream) With {.AutoFlush = True, .NewLine = vbCrLf}
                    Writer.WriteLine("220 sink")
                    Dim Line As String = Reader.ReadLine()
                    While Line IsNot Nothing
                        Received.AppendLine(Line)
                        If Line = "DATA" Then
                            Writer.WriteLine("354 go on")
                            Do
                                Line = Reader.ReadLine()
                                Received.AppendLine(Line)
                            Loop Until Line = "."
                        End If
                        ' Data lines are not answered one by one; after the closing "." the line
                        ' is ".", so it gets the 250 for the message.
                        Writer.WriteLine(If(Line.StartsWith("QUIT"), "221 bye", "250 ok"))
                        If Line.StartsWith("QUIT") Then Exit While
                        Line = Reader.ReadLine()
                    End While
                End Using
            End Sub)
        Sink.Start()
        Assert.True(New MailSytem.XENBackupMail("Sicherung erfolgreich") With {.Body = "db01"}.Send())
        ' The join is bounded at 5 s, so a client that never sends QUIT cannot hang the test.
        Sink.Join(5000)
        Listener.Stop()
        Dim Text As String = Received.ToString
        Assert.Contains("MAIL FROM:<backup@example.org>", Text)
        Assert.Contains("RCPT TO:<a@example.org>", Text)
        Assert.Contains("RCPT TO:<b@example.org>", Text)
        Assert.Contains("Subject: Sicherung erfolgreich", Text)

        ' The listener is stopped, so the connection to the same port is refused and Send must
        ' return False.
        Assert.False(New MailSytem.XENBackupMail("Nicht zugestellt").Send())
    End Sub
End Class
