' The GUI's service node (XENBackupServiceController) controls the backup service as mono-service runs it
' (through the service manager's stand-in), and the command prompt (fServiceCommand) talks to it.
Public Class ServiceControlTests
    Implements IDisposable

    ''' <summary>
    ''' SetValue writes under this key. Mid(Key, 20) drops the 19 characters "HKEY_LOCAL_MACHINE\",
    ''' leaving the subkey path that LocalMachine.OpenSubKey expects.
    ''' </summary>
    Private Const Root As String = "HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup"
    ''' <summary>
    ''' The file name carries the process ID, so all tests in this run share the same lock path.
    ''' </summary>
    Private Shared ReadOnly LockFile As String = Path.Combine(Path.GetTempPath(), "xbservice-" & Process.GetCurrentProcess.Id & ".lock")
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "xbservice-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Each entry holds the key, the value name and the earlier value (Nothing if there was none),
    ''' which Dispose uses to restore the registry.
    ''' </summary>
    Private ReadOnly Saved As New List(Of Object())

    Public Sub New()
        ' Read once by the stand-in, before its first use.
        Environment.SetEnvironmentVariable("XENBACKUP_SERVICE_LOCK", LockFile)
        Directory.CreateDirectory(Folder)
        ' Port 0 lets the OS pick a free port. The listener stops right away so the service can
        ' bind that port.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        SetValue(Root, "ServicePort", CType(Listener.LocalEndpoint, IPEndPoint).Port)
        Listener.Stop()
        SetValue(Root, "DatabaseForcedFile", Path.Combine(Folder, "database.db3"))
        SetValue(Root & "\Logging", "Info", 1)
    End Sub

    Private Sub SetValue(Key As String, Name As String, Value As Object)
        ' The earlier value is captured before it is overwritten.
        Saved.Add({Key, Name, Microsoft.Win32.Registry.GetValue(Key, Name, Nothing)})
        Microsoft.Win32.Registry.SetValue(Key, Name, Value)
        Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Mid(Key, 20)).Flush() ' Mono writes the file only later, the service reads it now
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A lock file that still exists is read as a process ID and sent SIGTERM through kill,
        ' ending a service that a failed test left running.
        If File.Exists(LockFile) Then Process.Start("kill", "-TERM " & File.ReadAllText(LockFile).Trim).WaitForExit()
        ' Values are restored in reverse order, so a value set twice ends with its value from
        ' before the first change.
        For Each s As Object() In Enumerable.Reverse(Saved)
            ' Nothing means the value did not exist before, so it is deleted. False keeps
            ' DeleteValue from throwing if it is already gone.
            If s(2) IsNot Nothing Then
                Microsoft.Win32.Registry.SetValue(s(0), s(1), s(2))
            Else
                Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Mid(s(0), 20), True).DeleteValue(s(1), False)
            End If
        Next
        SQLiteConnection.ClearAllPools()
        Directory.Delete(Folder, True)
    End Sub

    Private Shared Function Call_(Target As Object, Name As String, ParamArray Args() As Object) As Object
        ' Finds both public and non-public instance methods, so one helper reaches handlers and
        ' DoClick alike.
        Return Target.GetType.GetMethod(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).Invoke(Target, Args)
    End Function

    Private Shared Function Field(Target As Object, Name As String) As Object
        Return Target.GetType.GetField(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(Target)
    End Function

    <Fact>
    Public Sub ServiceNodeStartsAndStopsTheServiceUnderMonoService()
        ' The controller fills Menu.SubItems. The test takes item 0 as Start and item 1 as Stop.
        Dim Node As New DevComponents.AdvTree.Node, Menu As New DevComponents.DotNetBar.ButtonItem
        Dim Controller As New XENBackupServiceController(Node, Menu)
        Dim Events As New List(Of String)
        AddHandler Controller.ServiceConnect, Sub() Events.Add("Connect")
        AddHandler Controller.ServiceDisconnect, Sub() Events.Add("Disconnect")
        Dim StartItem = Menu.SubItems(0), StopItem = Menu.SubItems(1)
        ' A right mouse-down on the node is what sets the Start and Stop items' Enabled state from
        ' the service status.
        Dim RightClick = Sub() Call_(Controller, "_RootNode_NodeMouseDown", Node, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Right, 1, 0, 0, 0))
        ' Calls CheckStatus up to 300 times, 100 ms apart (about 30 s), until the wanted event has
        ' been raised.
        Dim Poll = Function(Wanted As String) As Boolean
                       For i As Integer = 1 To 300
                           Call_(Controller, "CheckStatus")
                           If Events.Contains(Wanted) Then Return True
                           Threading.Thread.Sleep(100)
                       Next
                       Return False
                   End Function

        ' The service is not running at first, so a status check must raise Disconnect.
        Assert.True(Poll("Disconnect"))
        RightClick()
        Assert.True(StartItem.Enabled)
        Assert.False(StopItem.Enabled)

        Call_(StartItem, "DoClick")
        Assert.True(Poll("Connect"))
        Assert.NotNull(Node.Image)
        RightClick()
        Assert.False(StartItem.Enabled)
        Assert.True(StopItem.Enabled)
        ' PING is retried for up to ten seconds, since the service may accept commands later than
        ' the controller reports it connected.
        Dim Client As New XenBackupController(False), Answer As String = String.Empty
        For i As Integer = 1 To 100
            If Client.ExecuteCommandStr("PING", Answer) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("PONG", Answer)
        Client.Disconnect()

        ' Events is cleared so that Poll waits for a fresh Disconnect, not the one recorded at the
        ' start.
        Events.Clear()
        Call_(StopItem, "DoClick")
        Assert.True(Poll("Disconnect"))
        Assert.False(File.Exists(LockFile))
        ' A separate connection opens the file set as DatabaseForcedFile, which the service wrote
        ' its log to.
        Using Db As New SQLiteConnection("Data Source=" & Path.Combine(Folder, "database.db3"))
            Db.Open()
            Assert.Equal(1L, New SQLiteCommand("SELECT COUNT(*) FROM SchedulerLog WHERE Subject='Dienst gestoppt'", Db).ExecuteScalar())
        End Using
        ' Once the service is stopped, PING must fail.
        Assert.False(Client.ExecuteCommandStr("PING", Answer))
    End Sub

    <Fact>
    Public Sub CommandPromptRecallsTheNewestCommandFirst()
        Using Dlg As New fServiceCommand
            ' _txtCommand and _ListBox1 are the dialog's non-public control fields.
            Dim Box As Windows.Forms.TextBox = Field(Dlg, "_txtCommand"), List As Windows.Forms.ListBox = Field(Dlg, "_ListBox1")
            Dim Key = Sub(k As Windows.Forms.Keys) Call_(Dlg, "txtCommand_KeyDown", Box, New Windows.Forms.KeyEventArgs(k))
            For Each Cmd As String In {"GET RUNTIME", "PING"}
                Box.Text = Cmd
                ' Enter arrives through KeyPress, which sends the box's command while the service
                ' is not running.
                Call_(Dlg, "txtCommand_KeyPress", Box, New Windows.Forms.KeyPressEventArgs(ChrW(Windows.Forms.Keys.Enter)))
            Next
            ' The second list entry is expected to hold the not-running message.
            Assert.Equal("Der Dienst läuft nicht.", List.Items(1))
            ' Up recalls the newest command first, then the older one; Down steps back toward the
            ' newer one.
            Key(Windows.Forms.Keys.Up)
            Assert.Equal("PING", Box.Text)
            Key(Windows.Forms.Keys.Up)
            Assert.Equal("GET RUNTIME", Box.Text)
            Key(Windows.Forms.Keys.Down)
            Assert.Equal("PING", Box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub JobListDropsTheRowOfAJobTheServiceNoLongerLists()
        Using Control As New JobListControl
            ' {0} takes the job ID in ID, Type and the VM name. StartDate lies an hour ahead,
            ' written in the current culture's date format by CStr.
            Dim Job As String = "<JobItem ID=""{0}"" Status=""0"" JobType=""0"" Type=""Plan {0}"" StartDate=""" & CStr(Now.AddHours(1)) & """><ServerItem ID=""1"" Name=""xen1"" /><VMItem Name=""vm{0}"" /></JobItem>"
            Dim List = Function(IDs As Integer()) "<?xml version=""1.0""?><JobList>" & String.Concat(IDs.Select(Function(i) String.Format(Job, i))) & "</JobList>"
            Dim Grid As Windows.Forms.DataGridView = Field(Control, "_DataGridView1")
            Call_(Control, "UpdateView_XML", List({1, 2}))
            Assert.Equal(2, Grid.Rows.Count)
            ' Job 1 is no longer listed, so its row must be dropped and only job 2's row remain.
            Call_(Control, "UpdateView_XML", List({2}))
            Assert.Equal("Plan 2", CType(Grid.Rows(0).Cells("Was").Value, String))
            Assert.Equal(1, Grid.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub FinishedJobsListShowsAJobThatFinishesAfterANewerOne()
        Dim MainAppField = GetType(fMain).Assembly.GetType("MainApp").GetField("XenDataTool", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
        Using Data As New DataTool(String.Format("Data Source={0};Version=3;", Path.Combine(Folder, "jobs.db3"))), Grid As New DevComponents.DotNetBar.Controls.DataGridViewX With {.AllowUserToAddRows = False}
            Data.CheckUpdate()
            MainAppField.SetValue(Nothing, Data)
            Grid.Columns.Add(New Windows.Forms.DataGridViewImageColumn With {.Name = "IMG"})
            For Each Name As String In {"Server", "Type", "ID", "Status", "Size", "FileName", "Auftragsbezeichnung", "StartDatum", "EndDatum", "Dauer"}
                Grid.Columns.Add(Name, Name)
            Next
            ' In the new database the jobs get IDs 1, 2 and 3 in insert order, and the later one
            ' gets 4.
            Dim Job = Sub(Status As DataTool.eJobStatus) DataToolTests.Insert(Data, "Jobs", "TaskID", 0, "StartDatum", Now, "JobType", 0, "JobStatus", Status, "MachineName", "vm", "ServerName", "xen1", "DisplayName", "Plan")
            Dim SetStatus = Sub(ID As Integer, Status As DataTool.eJobStatus) Call New SQLiteCommand("UPDATE Jobs SET JobStatus=" & CInt(Status) & " WHERE ID=" & ID, Data.Connection).ExecuteNonQuery()
            Job(DataTool.eJobStatus.Done) : Job(DataTool.eJobStatus.Running) : Job(DataTool.eJobStatus.Waiting)
            Dim Updater As New FinishedAuftraegeUpdater(Grid)
            ' A full refresh runs first; each following update must pick up only the changes made
            ' since.
            Call_(Updater, "ThreadSafeRefreshGrid")
            ' Job 4 finishes as Done after job 1.
            Job(DataTool.eJobStatus.Done)
            Call_(Updater, "ThreadSafeRefreshGridUpdate")
            ' Job 2, inserted before job 4, finishes after it with Failed; job 3 then ends with
            ' Canceled.
            SetStatus(2, DataTool.eJobStatus.Failed)
            Call_(Updater, "ThreadSafeRefreshGridUpdate")
            SetStatus(3, DataTool.eJobStatus.Canceled)
            Call_(Updater, "ThreadSafeRefreshGridUpdate")
            ' A second update with nothing changed must add no rows.
            Call_(Updater, "ThreadSafeRefreshGridUpdate")
            ' The shared field is reset before the assertion, so it is cleared even if the
            ' assertion throws.
            MainAppField.SetValue(Nothing, Nothing)
            ' Rows are ordered by when the jobs finished, newest first. Jobs finished in the order
            ' 1, 4, 2, 3, which gives 3, 2, 4, 1.
            Assert.Equal({3, 2, 4, 1}, Grid.Rows.Cast(Of Windows.Forms.DataGridViewRow).Select(Function(r) CInt(r.Cells("ID").Value)))
        End Using
    End Sub
End Class
