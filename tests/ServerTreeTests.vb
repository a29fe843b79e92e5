' The server tree of the GUI (XENBrowserControl, XenServerNode, XenVMNode) and what its menus and property
' forms run, against the stand-in XenServer: login, hosts and VMs, power control, disk move, host properties.
Public Class ServerTreeTests
    Implements IDisposable

    ''' <summary>
    ''' Each test builds its own StandInServer and disposes it last, so power changes, deletions and
    ''' disk moves in one test do not reach the next.
    ''' </summary>
    Private ReadOnly Server As New StandInServer
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "xbtree-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Data As DataTool
    Private ReadOnly Browser As New XENBrowserControl
    Private ReadOnly Session As XenAPI.Session

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Data = New DataTool(String.Format("Data Source={0};Version=3;", Path.Combine(Folder, "database.db3")))
        Data.CheckUpdate()
        ' The saved server starts with an empty DisplayName; once the tree connects, it is
        ' expected to be replaced by the pool name.
        Data.SaveServers(New List(Of XENServer) From {New XENServer With {.DisplayName = "", .ServerName = "127.0.0.1", .ServerPort = Server.Port,
                                                                          .ServerUserName = StandInServer.User, .ServerPassword = StandInServer.Password, .PoolServers = ""}})
        ' MainApp.XenDataTool is a non-public shared field that the GUI classes read. It is set
        ' before LoadRoot so the tree it builds uses this test's database.
        GetType(fMain).Assembly.GetType("MainApp").GetField("XenDataTool", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).SetValue(Nothing, Data)
        Browser.LoadRoot(Nothing)
        ' A separate API session lets the tests read and change server state directly, apart from
        ' the sessions the GUI classes open.
        Session = New XenAPI.Session("127.0.0.1", Server.Port)
        Session.login_with_password(StandInServer.User, StandInServer.Password)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Session.logout()
        Browser.Dispose()
        Data.Dispose()
        SQLiteConnection.ClearAllPools()
        Directory.Delete(Folder, True)
        ' The server goes last, after the session has logged out and the GUI objects and database
        ' are released.
        Server.Dispose()
    End Sub

    ' Calls a private member of the object as its own events and menus do.
    Private Shared Function Run(Target As Object, Name As String, ParamArray Args() As Object) As Object
        ' GetMethod by name alone throws AmbiguousMatchException for overloaded names, and Invoke
        ' wraps any exception the method throws in a TargetInvocationException.
        Return Target.GetType().GetMethod(Name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Target, Args)
    End Function

    Private ReadOnly Property Tree As DevComponents.AdvTree.AdvTree
        Get
            ' AdvTree1 is a non-public property of the browser control, so it is read through
            ' reflection.
            Return Browser.GetType().GetProperty("AdvTree1", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Browser)
        End Get
    End Property

    ' Logs the saved server in and loads its tree as expanding its node does; returns the pool node.
    Private Function Connect() As XENBrowser.XenPoolNode
        ' The first child of the tree's root node is the single server saved in the constructor.
        Dim Node As XENBrowser.XenServerNode = CType(Tree.Nodes(0).Nodes(0), XENBrowser.XenServerNode)
        Assert.True(Node.Login(False))
        ' GetHosts is called directly with the logged-in node, as its expansion would call it, so
        ' that the pool, hosts and VMs are built.
        Run(Browser, "GetHosts", Node, False)
        Return Node.PoolNode
    End Function

    Private Function VMRef(Name As String) As String
        ' Single throws if no VM, or more than one, carries the name.
        Return (From v In XenAPI.VM.get_all_records(Session) Where v.Value.name_label = Name Select v.Key.opaque_ref).Single()
    End Function

    Private Function VDIs() As IEnumerable(Of String)
        ' Collects the VDI refs of every storage repository, so a test can check that a disk is
        ' gone or that no copy was left.
        Return XenAPI.SR.get_all_records(Session).Values.SelectMany(Function(s) s.VDIs).Select(Function(v) v.opaque_ref)
    End Function

    Private Shared Function Child(Parent As DevComponents.AdvTree.Node, Text As String) As DevComponents.AdvTree.Node
        Return Parent.Nodes.Cast(Of DevComponents.AdvTree.Node).Single(Function(n) n.Text = Text)
    End Function

    ''' <summary>
    ''' Polls up to 50 times, 100 ms apart (about five seconds), and returns False instead of
    ''' throwing, so callers wrap it in Assert.True.
    ''' </summary>
    Private Function WaitFor(Ref As String, State As XenAPI.vm_power_state) As Boolean
        For i As Integer = 1 To 50
            If XenAPI.VM.get_power_state(Session, Ref) = State Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    <Fact>
    Public Sub ExpandingTheServerBuildsPoolHostsAndVMsAndStoresThePool()
        Dim Pool As XENBrowser.XenPoolNode = Connect()
        Assert.Equal("Testpool", Pool.Text)
        ' Directly under the server node, only the pool node is visible.
        Assert.Same(Pool, Tree.Nodes(0).Nodes.Cast(Of DevComponents.AdvTree.Node).Single(Function(n) n.Visible))
        ' The expected list is already sorted because OrderBy is applied to the actual names.
        ' test01 sits at pool level, while web01 and db01 hang under their hosts.
        Assert.Equal({"test01", "xen1", "xen2"}, Pool.Nodes.Cast(Of DevComponents.AdvTree.Node).Where(Function(n) n.Visible).Select(Function(n) n.Text).OrderBy(Function(t) t))
        Assert.IsType(Of XENBrowser.XenVMNode)(Child(Child(Pool, "xen1"), "web01"))
        Assert.IsType(Of XENBrowser.XenVMNode)(Child(Child(Pool, "xen2"), "db01"))
        Assert.Equal({"10.0.0.21"}, CType(Child(Child(Pool, "xen1"), "web01"), XENBrowser.XenVMNode).IPList) ' "Remote Desktop Verbindung" passes /v:10.0.0.21
        Assert.Equal("Testpool", CStr(Data.GetDataRow("SELECT * FROM Servers")("DisplayName")))
        ' Both hosts of the pool are recorded in KnownXenServers.
        Assert.Equal(2, CInt(New SQLiteCommand("SELECT COUNT(*) FROM KnownXenServers", Data.Connection).ExecuteScalar()))
    End Sub

    <Fact>
    Public Sub LoginWithAWrongPasswordFails()
        ' The node is built from a XENServer with a wrong password, not from the saved server.
        Dim Node As New XENBrowser.XenServerNode(New XENServer("127.0.0.1", Server.Port, StandInServer.User, "falsch"))
        Dim Shown As New List(Of String)
        ' Login blocks on a dialog. The WinForms timer ticks on the same UI thread while that
        ' dialog pumps messages, records each visible form's caption and closes it, so Login can
        ' return.
        Using T As New Windows.Forms.Timer With {.Interval = 300}
            AddHandler T.Tick, Sub()
                                   For Each F In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Where(Function(x) x.Visible).ToList()
                                       Shown.Add(F.Text) : F.Close()
                                   Next
                               End Sub
            T.Start()
            Assert.False(Node.Login(False))
        End Using
        Assert.False(Node.LoggedIn)
        ' Exactly one dialog, with this caption, must have been shown.
        Assert.Equal({"Verbindung fehlgeschlagen"}, Shown)
    End Sub

    <Fact>
    Public Sub ServerManagementKeepsTheStoredPortWhenItsFieldHoldsNoNumber()
        Using f As New fServers
            ' Controls.Find with searchAllChildren set to True also finds the port box when it is
            ' nested inside containers.
            Dim Port As Control = f.Controls.Find("txtPort", True).Single()
            Port.Text = "abc"
            ' UpdateServerInfo is expected to put the stored port back in the box when the box
            ' holds text that is not a number.
            Run(f, "UpdateServerInfo")
            Assert.Equal(CStr(Server.Port), Port.Text)
        End Using
    End Sub

    <Fact>
    Public Sub EventListenerWhoseLoginFailsEndsWithoutEndingTheProgram()
        Dim Node As XENBrowser.XenServerNode = CType(Tree.Nodes(0).Nodes(0), XENBrowser.XenServerNode)
        Assert.True(Node.Login(False))
        ' The server management saves another password while the node stays logged in.
        Dim Saved As XENServer = Data.GetServerInfo(Node.Server.ID)
        Saved.ServerPassword = "falsch"
        Data.SaveServers(New List(Of XENServer) From {Saved})
        Assert.True(Node.Login(True))
        ' ListenerProc is a non-public Thread field of the node's XenEventManager. Join waits up
        ' to ten seconds and returns False if the thread is still alive then.
        Dim Listener As Threading.Thread = GetType(XenEventManager).GetField("ListenerProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Node.EventManager)
        Assert.True(Listener.Join(10000))
    End Sub

    <Fact>
    Public Sub PowerMenuStartsAndForcesOffAVMAndItsNodeFollowsToItsHostAndBack()
        Dim Pool As XENBrowser.XenPoolNode = Connect()
        Dim Node As XENBrowser.XenVMNode = CType(Child(Pool, "test01"), XENBrowser.XenVMNode), Ref As String = VMRef("test01")
        Tree.SelectedNode = Node
        ' The wanted power state travels in the menu item's Tag, and the tree's selected node, set
        ' just before, is the VM the call acts on.
        Run(Browser, "SwitchPowerState", New DevComponents.DotNetBar.ButtonItem("PS.Run", "Starten") With {.Tag = XenAPI.vm_power_state.Running}, EventArgs.Empty)
        Assert.True(WaitFor(Ref, XenAPI.vm_power_state.Running))
        ' The node's machine record is refreshed by hand before CheckPosition, so CheckPosition
        ' sees the host the VM now runs on and moves the node under xen1.
        Node.Machine.MachineInfo = XenAPI.VM.get_record(Session, Ref)
        Node.CheckPosition(Browser)
        Assert.Same(Child(Pool, "xen1"), Node.Parent)

        Run(Browser, "SwitchPowerState", New DevComponents.DotNetBar.ButtonItem("PS.PowerOff", "Ausschalten") With {.Tag = XenAPI.vm_power_state.Halted}, EventArgs.Empty)
        Assert.True(WaitFor(Ref, XenAPI.vm_power_state.Halted))
        Node.Machine.MachineInfo = XenAPI.VM.get_record(Session, Ref)
        Node.CheckPosition(Browser)
        ' Once halted, the VM node returns to pool level.
        Assert.Same(Pool, Node.Parent)
    End Sub

    <Fact>
    Public Sub LoginToASlaveHostLogsInToTheMasterItNames()
        Dim Slave As New XENServer("127.0.0.2", Server.Port, StandInServer.User, StandInServer.Password)
        Assert.True(Slave.Login())
        Assert.Equal("127.0.0.1", Slave.ServerName)
    End Sub

    <Fact>
    Public Sub PowerMenuResumesASuspendedVMThroughItsStartEntry()
        Dim Ref As String = VMRef("web01")
        ' The VM is suspended through the API before the tree is loaded, so the tree sees it
        ' already suspended.
        XenAPI.VM.suspend(Session, Ref)
        Tree.SelectedNode = Child(Connect(), "web01")
        Dim Menu As New DevComponents.DotNetBar.ButtonItem("PS", "PowerState")
        ' GetPowerStates fills the menu and PopupOpen adjusts it for the selected VM. The first
        ' sub item is expected to be the start entry, which must resume a suspended VM.
        Run(Browser, "GetPowerStates", Menu)
        Browser.SwitchPowerState_PopupOpen(Menu, Nothing)
        Run(Browser, "SwitchPowerState", Menu.SubItems(0), EventArgs.Empty)
        Assert.True(WaitFor(Ref, XenAPI.vm_power_state.Running))
    End Sub

    ' Removes db01, so that its disk is the free one, and opens the new VM dialog on xen1 with a
    ' template and the name "neu01" chosen.
    Private Function NewVMDialog(ByRef Disk As XenAPI.XenRef(Of XenAPI.VDI)) As fNewVM
        Dim Db01 As String = VMRef("db01")
        ' The VDI of db01's first VBD is handed back through ByRef. Destroying the VM afterwards
        ' leaves that disk without a VM.
        Disk = XenAPI.VBD.get_VDI(Session, XenAPI.VM.get_VBDs(Session, Db01)(0))
        ' Destroying a VM needs it halted, so the hard shutdown runs asynchronously and the code
        ' waits for Halted first.
        XenAPI.VM.async_hard_shutdown(Session, Db01)
        Assert.True(WaitFor(Db01, XenAPI.vm_power_state.Halted))
        XenAPI.VM.destroy(Session, Db01)
        ' Assigning to the function name sets the return value, while the following lines still
        ' use it to fill the dialog.
        NewVMDialog = New fNewVM(CType(Child(Connect(), "xen1"), XENBrowser.XenServerNode))
        Dim Templates As ComboBox = NewVMDialog.Controls.Find("Templates", True).Single()
        ' FindStringExact returns -1 if the template is absent, which leaves no template selected.
        Templates.SelectedIndex = Templates.FindStringExact("Debian Wheezy 7.0 (64-bit)")
        NewVMDialog.Controls.Find("tDisplayName", True).Single().Text = "neu01"
    End Function

    <Fact>
    Public Sub NewVMFromATemplateGetsTheChosenFreeDisk()
        Dim Disk As XenAPI.XenRef(Of XenAPI.VDI) = Nothing
        Using f As fNewVM = NewVMDialog(Disk)
            Dim ISOs As ComboBox = f.Controls.Find("ISOItems", True).Single()
            ' FindString selects the first entry that begins with "ISO library - ".
            ISOs.SelectedIndex = ISOs.FindString("ISO library - ")
            ' CreateVM returns a Boolean, which Invoke boxes as Object, hence CBool.
            Assert.True(CBool(Run(f, "CreateVM")))
        End Using
        ' The drives are ordered by userdevice: the chosen free disk is expected first, then a CD
        ' drive.
        Dim Drives = XenAPI.VM.get_VBDs(Session, VMRef("neu01")).Select(Function(b) XenAPI.VBD.get_record(Session, b)).OrderBy(Function(b) b.userdevice).ToList()
        Assert.Equal(Disk.opaque_ref, Drives(0).VDI.opaque_ref)
        Assert.Equal(New XenAPI.vbd_type() {XenAPI.vbd_type.Disk, XenAPI.vbd_type.CD}, Drives.Select(Function(b) b.type).ToArray())
    End Sub

    <Fact>
    Public Sub NewVMWhoseDiskIsGoneShowsTheErrorAndLeavesNoMachine()
        Dim Disk As XenAPI.XenRef(Of XenAPI.VDI) = Nothing, Shown As New List(Of String)
        Using f As fNewVM = NewVMDialog(Disk), T As New Windows.Forms.Timer With {.Interval = 300}
            ' Another client removes the chosen disk before OK.
            XenAPI.VDI.destroy(Session, Disk.opaque_ref)
            ' Every visible form other than the dialog itself is recorded and closed, so the error
            ' box goes away while f stays open for its own Dispose.
            AddHandler T.Tick, Sub()
                                   For Each F2 In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Where(Function(x) x.Visible AndAlso x IsNot f).ToList()
                                       Shown.Add(F2.Text) : F2.Close()
                                   Next
                               End Sub
            T.Start()
            Assert.False(CBool(Run(f, "CreateVM")))
        End Using
        ' Exactly one error box, with this caption, must have been shown.
        Assert.Equal({"Maschine anlegen"}, Shown)
        Assert.False(XenAPI.VM.get_all_records(Session).Values.Any(Function(v) v.name_label = "neu01"))
    End Sub

    <Fact>
    Public Sub MoveVDIPutsTheDiskOfAHaltedVMOnTheTargetStorage()
        Dim Pool As XENBrowser.XenPoolNode = Connect()
        ' test01 is halted in the server's starting state. Its first VBD names the source disk
        ' that is checked after the move.
        Dim Ref As String = VMRef("test01"), Vbd As XenAPI.VBD = XenAPI.VBD.get_record(Session, XenAPI.VM.get_VBDs(Session, Ref)(0))
        Dim Target = XenAPI.SR.get_all_records(Session).Single(Function(s) s.Value.name_label = "NFS storage")
        ' VM, VDIRef and TargetSR are all set before Move, which reads them.
        Dim Move As New XENMoveVDI(Session) With {.VM = New XenAPI.XenRef(Of XenAPI.VM)(Ref), .VDIRef = Vbd.VDI, .TargetSR = Target}
        Assert.True(Move.Move())
        ' Single asserts that the VM still has exactly one VBD, and that VBD must now point at a
        ' VDI on the target SR.
        Dim Disk As XenAPI.VDI = XenAPI.VDI.get_record(Session, XenAPI.VBD.get_VDI(Session, XenAPI.VM.get_VBDs(Session, Ref).Single()))
        Assert.Equal(Target.Key.opaque_ref, Disk.SR.opaque_ref)
        ' The new disk's description is expected to end with the program's marker text.
        Assert.EndsWith("by Evrolor XenBackup", Disk.name_description)
        ' The source VDI must be gone from every SR, so the disk was moved, not copied.
        Assert.DoesNotContain(Vbd.VDI.opaque_ref, VDIs())
    End Sub

    <Fact>
    Public Sub MoveVDIRefusesARunningOrSuspendedVM()
        ' web01 runs in the server's starting state. Count is taken first so that leftover copies
        ' can be detected.
        Dim Ref As String = VMRef("web01"), Vdi = XenAPI.VBD.get_VDI(Session, XenAPI.VM.get_VBDs(Session, Ref)(0)), Count As Integer = VDIs().Count()
        Dim Move As New XENMoveVDI(Session) With {.VM = New XenAPI.XenRef(Of XenAPI.VM)(Ref), .VDIRef = Vdi,
                                                  .TargetSR = XenAPI.SR.get_all_records(Session).Single(Function(s) s.Value.name_label = "NFS storage")}
        ' Move must refuse a running VM, and, after the suspend below, a suspended one too.
        Assert.False(Move.Move())
        XenAPI.VM.suspend(Session, Ref)
        Assert.False(Move.Move())
        Assert.Contains(Vdi.opaque_ref, VDIs())
        Assert.Equal(Count, VDIs().Count()) ' no copy left behind
    End Sub

    <Fact>
    Public Sub HostPropertiesSaveTheNameAndDescription()
        Dim Host As XENBrowser.XenServerNode = CType(Child(Connect(), "xen2"), XENBrowser.XenServerNode)
        Using f As New fServerProperties(Host)
            ' LoadProperties fills the form from the host and must succeed before the description
            ' is edited.
            Assert.True(f.LoadProperties())
            f.Controls.Find("tDescription", True).Single().Text = "Zweiter Host"
            Assert.True(CBool(Run(f, "SaveChanges")))
        End Using
        ' The saved description is read back through the test's own session from the host ref the
        ' node holds.
        Assert.Equal("Zweiter Host", XenAPI.Host.get_record(Session, Host.Host.opaque_ref).name_description)
    End Sub

    <Fact>
    Public Sub DeletingAVMWaitsForItsDestroyTaskThroughTheTaskListener()
        Connect()
        Dim Ref As String = VMRef("test01"), Vdi = XenAPI.VBD.get_VDI(Session, XenAPI.VM.get_VBDs(Session, Ref)(0))
        ' The TaskGone handler is attached before Start, so the event cannot be raised before
        ' anyone listens.
        Dim Task As New XenTaskListener(1, "VM löschen", "", XenAPI.VM.async_destroy(Session, Ref), False), Gone As New Threading.ManualResetEvent(False)
        AddHandler Task.TaskGone, Sub() Gone.Set()
        Task.Start()
        ' The wait is bounded at 20 s. TaskGone is awaited separately because it is raised after
        ' the status is known, once the task is removed.
        Task.WaitUntilDone(20000)
        Assert.Equal(XenAPI.task_status_type.success, Task.TaskStatus)
        Assert.True(Gone.WaitOne(20000))
        Assert.Throws(Of XenAPI.Failure)(Function() XenAPI.Task.get_status(Session, Task.Task)) ' the program's own task is destroyed
        Assert.DoesNotContain(Ref, XenAPI.VM.get_all_records(Session).Keys.Select(Function(v) v.opaque_ref))
        ' Destroying a VM leaves its disk in place.
        Assert.Contains(Vdi.opaque_ref, VDIs())
    End Sub

    <Fact>
    Public Sub ProgressWatcherLeavesTheServicesTaskToItsOwner()
        ' The start task is created by the test's own session, not by the watcher.
        Dim Task As XenAPI.XenRef(Of XenAPI.Task) = XenAPI.VM.async_start(Session, VMRef("test01"), False, False)
        ' knowntasks is the watcher's non-public dictionary of task listeners, read to see when
        ' the listener for this task is dropped.
        Dim Watcher As New SessionItem(1), Listeners As IDictionary = Watcher.GetType().GetField("knowntasks", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Watcher)
        Run(Watcher, "TaskProgress", Task.opaque_ref, "")
        ' Waits up to ten seconds for the watcher to drop its listener once the task ends.
        For i As Integer = 1 To 100
            If Listeners.Count = 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(0, Listeners.Count)
        ' The task can still be read, so the watcher did not destroy a task it did not create.
        Assert.Equal(XenAPI.task_status_type.success, XenAPI.Task.get_status(Session, Task))
    End Sub
End Class
