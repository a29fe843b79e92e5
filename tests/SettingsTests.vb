' The general settings round trip, the service's database switch and the update check's
' version compare. GUI members are Friend, so they are reached through reflection.
Public Class SettingsTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own temp folder, named with a GUID in "N" format (32 hex digits, no
    ''' dashes), so no two tests share a database file.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "xbsettings-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Public, NonPublic, Instance and Static together let one lookup reach both the dialogs'
    ''' Friend controls and shared fields such as MainApp's XenDataTool.
    ''' </summary>
    Private Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static

    ''' <summary>
    ''' xUnit creates a new instance for every test, so this constructor and Dispose wrap each test
    ''' of the class.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' Cleared because the database switch test sets a forced file, and the shared setting
        ' would otherwise carry over into the next test.
        XENBackupSettings.DatabaseForcedFile = String.Empty
    End Sub

    ''' <summary>
    ''' ClearAllPools comes before the delete, because a pooled SQLite connection can keep a
    ''' database file open and make Directory.Delete fail.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        XENBackupSettings.DatabaseForcedFile = String.Empty
        SQLiteConnection.ClearAllPools()
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Passing a Type reads a shared member with a Nothing target, while passing an object reads an
    ''' instance member. A property is tried first and a field second; if neither exists, GetField
    ''' returns Nothing and the call throws.
    ''' </summary>
    Private Shared Function Member(ByVal Owner As Object, ByVal Name As String) As Object
        Dim T As Type = If(TypeOf Owner Is Type, DirectCast(Owner, Type), Owner.GetType)
        Dim Target As Object = If(TypeOf Owner Is Type, Nothing, Owner)
        Dim P As Reflection.PropertyInfo = T.GetProperty(Name, Flags)
        If P IsNot Nothing Then Return P.GetValue(Target)
        Return T.GetField(Name, Flags).GetValue(Target)
    End Function

    <Fact>
    Public Sub GeneralSettingsAreReadBackAndSeenByTheService()
        ' The dialog saves through MainApp's XenDataTool, so a fresh database is made current with
        ' CheckUpdate before it is put into that shared field.
        Dim Db As New DataTool(String.Format("Data Source={0};Version=3;", Path.Combine(Folder, "gui.db3")))
        Db.CheckUpdate()
        GetType(fGeneralConfig).Assembly.GetType("MainApp").GetField("XenDataTool", Flags).SetValue(Nothing, Db)
        Using Dlg As New fGeneralConfig
            ' Member returns Object, so .Text and .Checked are resolved late-bound at run time.
            Member(Dlg, "tDatabasePath").Text = Folder
            Member(Dlg, "txtGlobalPath").Text = "/srv/backups"
            Member(Dlg, "chkLogInfo").Checked = True
            Member(Dlg, "chkOneJob").Checked = True
            Member(Dlg, "chkManualUpdateURL").Checked = False
            ' Calling the close handler directly saves the settings without showing the form; the
            ' test expects DialogResult OK afterwards.
            GetType(fGeneralConfig).GetMethod("btnClose_Click", Flags).Invoke(Dlg, {Nothing, EventArgs.Empty})
            Assert.Equal(Windows.Forms.DialogResult.OK, Dlg.DialogResult)
        End Using
        ' A second, new dialog shows that the values come back from storage and not from the first
        ' instance.
        Using Dlg As New fGeneralConfig
            Assert.Equal(Folder, Member(Dlg, "tDatabasePath").Text)
            Assert.Equal("/srv/backups", Member(Dlg, "txtGlobalPath").Text)
            Assert.True(Member(Dlg, "chkLogInfo").Checked)
        End Using
        ' What the service reads at its start.
        Assert.Equal(Path.Combine(Folder, "database.db3"), XENBackupSettings.DatabaseForcedFile)
        ' The checked chkOneJob is expected to reach the service as SingleTask = 1.
        Assert.True(XENBackupSettings.LoggingInfo)
        Assert.Equal(1, XENBackupSettings.SingleTask)
        Db.Dispose()
    End Sub

    <Fact>
    Public Sub ServiceOpensTheNewDatabaseOnUpdateDatabase()
        Dim NewDb As String = Path.Combine(Folder, "second.db3")
        ' A fresh free port keeps this server clear of any other test's listener.
        XENBackupSettings.ServicePort = StartTests.FreePort()
        ' Set before the server is created, so UpdateDatabase makes the service open this file,
        ' which does not exist yet.
        XENBackupSettings.DatabaseForcedFile = NewDb
        Using Server As New XenBackupServer2
            Dim Client As New XenBackupController(True)
            Assert.True(Client.IsConnected)
            Client.UpdateDatabase()
            Client.Disconnect()
        End Using
        ' The service's data tool sits in a shared field, so Member is given the Type and reads it
        ' with a Nothing target.
        Dim Tool As DataTool = Member(GetType(XenBackupServer2).Assembly.GetType("Xen.Backup.MainServiceDebug"), "XenDataTool")
        Assert.Equal(NewDb, Tool.Connection.FileName)
        ' A Scheduler table in sqlite_master shows the new file was given the schema, not just
        ' opened empty.
        Using Cmd As New SQLiteCommand("SELECT count(*) FROM sqlite_master WHERE name='Scheduler'", Tool.Connection)
            Assert.Equal(1L, CLng(Cmd.ExecuteScalar))
        End Using
        Tool.Dispose()
    End Sub

    ''' <summary>Runs AutoUpdate in a domain of its own, where Application.ProductVersion is App's, and closes the box it shows.</summary>
    Public Class UpdateProbe
        Inherits MarshalByRefObject
        ''' <summary>
        ''' The update location goes into HKLM, so this needs write access to that key. The result
        ''' is the Boolean as text, "|", then the caption and control texts of every form closed,
        ''' e.g. "False|" when none was shown.
        ''' </summary>
        Public Function Check(ByVal Url As String, Optional ByVal Auto As Boolean = True) As String
            Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup", "UpdateRemotePath", Url)
            Dim Seen As String = String.Empty
            ' A Windows.Forms.Timer ticks on this thread's message loop, which a modal box pumps,
            ' so the handler runs while checkForNewVersion waits on that box.
            Dim T As New Windows.Forms.Timer With {.Interval = 300}
            AddHandler T.Tick, Sub()
                                   ' ToList takes a snapshot first, because Close changes
                                   ' OpenForms during the loop.
                                   For Each F As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList
                                       Seen &= F.Text & ":" & String.Join("|", F.Controls.Cast(Of Windows.Forms.Control).Select(Function(c) c.Text))
                                       F.Close()
                                   Next
                               End Sub
            T.Start()
            Dim Result As Boolean = New AutoUpdate().checkForNewVersion(String.Empty, Auto)
            T.Stop()
            Return Result & "|" & Seen
        End Function
    End Class

    <Fact>
    Public Sub UpdateCheckTellsANewerVersionOnly()
        Dim Port As Integer = StartTests.FreePort()
        Dim Body As String = String.Empty
        Using Http As New HttpListener
            Http.Prefixes.Add("http://127.0.0.1:" & Port & "/")
            Http.Start()
            ' Body is read on each request, so changing it between checks changes the answer
            ' without a restart. When Stop is called, GetContext throws, the exception is
            ' swallowed, and the loop ends because IsListening is false.
            Dim Serve As New Threading.Thread(Sub()
                                                  While Http.IsListening
                                                      Try
                                                          Dim Ctx As HttpListenerContext = Http.GetContext
                                                          ' Only /update.txt gets the body; every other path
                                                          ' gets an empty reply.
                                                          Dim Data As Byte() = Text.Encoding.ASCII.GetBytes(If(Ctx.Request.Url.AbsolutePath = "/update.txt", Body, ""))
                                                          Ctx.Response.OutputStream.Write(Data, 0, Data.Length)
                                                          Ctx.Response.Close()
                                                      Catch ex As Exception
                                                      End Try
                                                  End While
                                              End Sub) With {.IsBackground = True}
            Serve.Start()
            ' The domain copies the current setup information so it can load the test assembly;
            ' the Finally block unloads it.
            Dim Domain As AppDomain = AppDomain.CreateDomain("update", Nothing, AppDomain.CurrentDomain.SetupInformation)
            Try
                ' UpdateProbe is a MarshalByRefObject, so Check runs inside the other domain
                ' through a proxy and only its string result crosses back.
                Dim Probe As UpdateProbe = Domain.CreateInstanceAndUnwrap(GetType(UpdateProbe).Assembly.FullName, GetType(UpdateProbe).FullName)
                Body = "PRODUCT:XENBACKUP" & vbCrLf & "VERSION:1.0.1" & vbCrLf
                Dim Newer As String = Probe.Check("http://127.0.0.1:" & Port)
                ' A newer version is expected to show a form containing "Update verfügbar", which
                ' the probe closes and records.
                Assert.Contains("Update verfügbar", Newer)
                Body = "PRODUCT:XENBACKUP" & vbCrLf & "VERSION:1.0.0" & vbCrLf
                ' A version that is not newer returns "False|", meaning no form was shown; this
                ' time the URL has a trailing slash.
                Assert.Equal("False|", Probe.Check("http://127.0.0.1:" & Port & "/"))
                ' A manual check that cannot reach its location tells so and keeps the program open.
                Assert.Equal("False|App:OK", Probe.Check("http://127.0.0.1:" & StartTests.FreePort() & "/", False))
            Finally
                ' The domain is unloaded before the listener stops, so no probe call is still
                ' waiting on the server.
                AppDomain.Unload(Domain)
                Http.Stop()
            End Try
        End Using
    End Sub
End Class
