' Shows configured XenServer connections in a tree and drives XenAPI actions on them through
' context menus. LoadRoot puts one server node per stored server under a root node, plus a
' service-control node. Each server node gets a placeholder child, so expanding it logs in lazily
' and calls GetHosts. GetHosts rebuilds pools, hosts and VMs and then calls GetVMMachines. Once a
' pool is loaded, its pool node is added to the root and the connecting server node is hidden;
' later refreshes, lookups and disconnects reach it again through PoolNode and FindMasterOfPool.
' Menu handlers act on AdvTree1.SelectedNode. The power-state submenu is rebuilt on every open.
' The public events hand the chosen VM, server or pool node to the hosting form.
Imports DevComponents.AdvTree
Imports System.IO
Imports DevComponents.DotNetBar

Public Class XENBrowserControl
    ''' <summary>
    ''' Root "XenBackup" node created by LoadRoot. Top-level server and pool nodes are its children,
    ''' and the lookup properties and FindMasterOfPool start their search here. It is Nothing until
    ''' LoadRoot runs.
    ''' </summary>
    Private XenRootNode As Node = Nothing
    ''' <summary>
    ''' Form passed to LoadRoot. Debug_VirtualConnect and Debug_VirtualDisconnect do nothing while
    ''' it is Nothing.
    ''' </summary>
    Private _MainForm As fMain
    ''' <summary>
    ''' Raised by the VM "new task" menu and by NewBackup with the selected VM node; the hosting
    ''' form decides what to do with it.
    ''' </summary>
    Public Event RequestNewTask(ByVal Node As XENBrowser.XenVMNode)
    Public Event RequestNewTaskServer(ByVal Node As XENBrowser.XenServerNode)
    Public Event RequestNewTaskPool(ByVal Node As XENBrowser.XenPoolNode)
    ''' <summary>
    ''' Re-raises AdvTree1.SelectionChanged unchanged, with the tree's own sender and arguments, so
    ''' the host does not need to reach into the inner tree.
    ''' </summary>
    Public Event SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Fills the power-state menu once, from the constructor. SwitchPowerState_PopupOpen addresses
    ''' these entries by position, so the order start, halt, power off, reset must stay. Index 0 is
    ''' start, 1 is clean shutdown and 2 is forced power off; index 3 is never touched there.
    ''' </summary>
    Private Sub GetPowerStates(ByVal Root As ButtonItem)
        Dim PowStart As New ButtonItem("PS.Run", "Starten")
        AddHandler PowStart.Click, AddressOf SwitchPowerState
        ' The Tag is the target state that SwitchPowerState reads back; Running selects unpause,
        ' resume or start depending on the VM's live state.
        PowStart.Tag = XenAPI.vm_power_state.Running
        Root.SubItems.Add(PowStart)

        Dim PowHalt As New ButtonItem("PS.Halt", "Herunterfahren")
        AddHandler PowHalt.Click, AddressOf SwitchPowerState
        PowHalt.Tag = XenAPI.vm_power_state.Halted
        Root.SubItems.Add(PowHalt)

        Dim PowOff As New ButtonItem("PS.PowerOff", "Ausschalten (Force Shutdown)")
        AddHandler PowOff.Click, AddressOf SwitchPowerState
        ' Both shutdown entries carry Halted as their target. SwitchPowerState tells them apart
        ' only by the item Name "PS.PowerOff", so renaming either item changes which shutdown call
        ' is made.
        PowOff.Tag = XenAPI.vm_power_state.Halted
        Root.SubItems.Add(PowOff)

        Dim PowReset As New ButtonItem("PS.Reset", "Neu starten")
        PowReset.BeginGroup = True
        ' The reset entry goes to RebootMachine instead of SwitchPowerState, so its Tag of unknown
        ' is never read; BeginGroup draws a separator above it.
        AddHandler PowReset.Click, AddressOf RebootMachine
        PowReset.Tag = XenAPI.vm_power_state.unknown
        Root.SubItems.Add(PowReset)
    End Sub

    ''' <summary>
    ''' Start XENBrowser Baum
    ''' </summary>
    ''' <param name="MainForm"></param>
    ''' <remarks></remarks>
    Public Sub LoadRoot(ByVal MainForm As fMain)
        ' Keeps the form for the service connect and disconnect handlers, then rebuilds the whole
        ' tree from stored server definitions, discarding any nodes already shown.
        _MainForm = MainForm

        ' Each entry of this list becomes one top-level server node; an empty list leaves only the
        ' root and the service-control node.
        Dim Servers As List(Of Xen.Backup.XENServer) = MainApp.XenDataTool.LoadServers

        ' Layout and painting are suspended while nodes are added and resumed at the end, so the
        ' tree redraws once instead of once per node.
        Me.AdvTree1.SuspendLayout()
        Me.AdvTree1.SuspendPaint = True
        Me.AdvTree1.Nodes.Clear()
        XenRootNode = New Node
        XenRootNode.Text = "XenBackup"
        XenRootNode.Image = My.Resources.cabinet
        XenRootNode.Tag = String.Empty
        XenRootNode.DragDropEnabled = False
        Me.AdvTree1.Nodes.Add(XenRootNode)

        For i As Integer = 0 To Servers.Count - 1
            Dim Server As Xen.Backup.XENServer = Servers(i)

            ' The node wraps the stored server and also keeps it in Tag. GetServerNodeByID and
            ' GetContainerNode compare Server.ID to find this node again.
            Dim xn As New XENBrowser.XenServerNode(Servers(i))
            xn.Text = Server.GetDisplayName()
            xn.Image = My.Resources.data
            xn.Tag = Servers(i)
            xn.DragDropEnabled = False

            'Platzhalter für erzwungenes Expanding!
            Dim Dummy As New Node
            ' XENBrowser_BeforeExpand recognises this child by exactly this text and exactly one
            ' child; only then does it log in and load hosts. Changing the text here without
            ' changing it there stops lazy loading.
            Dummy.Text = "~dummy~"
            Dummy.DragDropEnabled = False
            xn.Nodes.Add(Dummy)

            Dim Pos As Integer = XenRootNode.Nodes.Add(xn)

            Server = Nothing
        Next

        ' Only the root is expanded; server nodes stay collapsed so no connection is opened at
        ' startup.
        XenRootNode.Expand()

        'Root Node Dienststeuerung
        Dim ServiceControlNode As New Node
        ServiceControlNode.Text = "XenBackup Dienststeuerung"
        ServiceControlNode.Image = My.Resources.cabinet
        ServiceControlNode.Tag = String.Empty
        ServiceControlNode.DragDropEnabled = False
        ServiceControlNode.Image = My.Resources.gear_find
        ' The controller receives the node and the service menu, and it is also stored in the
        ' node's Tag. Its ServiceConnect and ServiceDisconnect events are handled further down by
        ' the Debug_Virtual* methods. StartTimer begins its periodic work before the node is
        ' shown.
        Me.MyServiceController = New XENBackupServiceController(ServiceControlNode, Me.Menu_Service)
        ServiceControlNode.Tag = Me.MyServiceController
        Me.MyServiceController.StartTimer()
        Me.AdvTree1.Nodes.Add(ServiceControlNode)

        Me.AdvTree1.ResumeLayout()
        Me.AdvTree1.SuspendPaint = False
    End Sub

    ''' <summary>
    ''' Commits an in-place rename to the server. e.Cancel starts as True, so the cell reverts
    ''' unless a set_name_label call for the edited node type succeeds. An unchanged text, an
    ''' unknown node type or any exception all leave the old name. Example: renaming VM "web" to
    ''' "web01" calls VM.set_name_label and then UpdateVMName, and keeps "web01". If the server
    ''' rejects the call, the exception is caught and the cell shows "web" again without a message.
    ''' </summary>
    Private Sub AdvTree1_AfterCellEdit(ByVal sender As Object, ByVal e As DevComponents.AdvTree.CellEditEventArgs) Handles AdvTree1.AfterCellEdit
        Dim Cancel As Boolean = True

        If e.Cell.Text <> e.NewText Then
            If TypeOf e.Cell.Parent Is XENBrowser.XenPoolNode Then
                Try
                    Dim PoolNode As XENBrowser.XenPoolNode = TryCast(e.Cell.Parent, XENBrowser.XenPoolNode)
                    ' A pool is renamed through the session of the server node it is attached to,
                    ' addressed by the pool's opaque ref.
                    XenAPI.Pool.set_name_label(PoolNode.ServerNode.Session, PoolNode.Pool.opaque_ref, e.NewText)
                    Cancel = False
                Catch ex As Exception
                    Cancel = True
                End Try
            End If
            If TypeOf e.Cell.Parent Is XENBrowser.XenServerNode Then
                Try
                    Dim ServerNode As XENBrowser.XenServerNode = TryCast(e.Cell.Parent, XENBrowser.XenServerNode)
                    XenAPI.Host.set_name_label(ServerNode.Session, ServerNode.Host.opaque_ref, e.NewText)
                    Cancel = False
                Catch ex As Exception
                    Cancel = True
                End Try
            End If
            If TypeOf e.Cell.Parent Is XENBrowser.XenVMNode Then
                Try
                    Dim VMNode As XENBrowser.XenVMNode = TryCast(e.Cell.Parent, XENBrowser.XenVMNode)

                    XenAPI.VM.set_name_label(VMNode.ServerNode.Session, VMNode.Machine.MachineInfo.opaque_ref, e.NewText)

                    'Name im Storage speichern!
                    MainApp.XenDataTool.UpdateVMName(VMNode.Machine.MachineInfo.uuid, e.NewText)

                    Cancel = False
                Catch ex As Exception
                    Cancel = True
                End Try
            End If
        End If
        e.Cancel = Cancel
    End Sub

    ''' <summary>
    ''' Lazy loading for server nodes. A node whose only child is the "~dummy~" placeholder logs in
    ''' on first expand and gets its hosts and VMs from GetHosts(False), which clears the
    ''' placeholder. Nodes with real children, or with none, expand without any server call.
    ''' </summary>
    Private Sub XENBrowser_BeforeExpand(sender As Object, e As DevComponents.AdvTree.AdvTreeNodeCancelEventArgs) Handles AdvTree1.BeforeExpand
        'Nur bei XenServerNodes!
        If TypeOf e.Node Is XENBrowser.XenServerNode Then
            If e.Node.Nodes.Count = 1 Then
                If e.Node.Nodes(0).Text = "~dummy~" Then
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    Try
                        Dim ServerNode As XENBrowser.XenServerNode = TryCast(e.Node, XENBrowser.XenServerNode)

                        ' A node already logged in is left as is; its placeholder, if any, stays.
                        If Not ServerNode.LoggedIn Then
                            If ServerNode.Login(True) Then
                                GetHosts(ServerNode, False)
                            Else
                                ' On a failed login or any exception the placeholder is removed.
                                ' The node then has no children, so expanding again does not
                                ' retry; reconnecting goes through the Connect menu.
                                e.Node.Nodes(0).Remove()
                            End If
                        End If
                    Catch ex As Exception
                        e.Node.Nodes(0).Remove()
                    End Try
                    ' The cursor is restored after the Try block; because every exception is
                    ' caught above, this line is reached on failure too.
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End If
            Else
            End If
        End If
    End Sub

    Private Sub XENBrowser_BeforeNodeDragStart(sender As Object, e As DevComponents.AdvTree.AdvTreeNodeCancelEventArgs) Handles AdvTree1.BeforeNodeDragStart
    End Sub

    Private Sub XENBrowser_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles AdvTree1.KeyDown
        ' F5 reuses the server refresh handler, which only acts when a server node is selected, so
        ' F5 on a pool or VM node does nothing.
        If e.KeyCode = System.Windows.Forms.Keys.F5 Then
            Menu_XENServerRefresh_Click(sender, e)
        End If
    End Sub

    Private Sub XENBrowser_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles AdvTree1.MouseDoubleClick
    End Sub

    ''' <summary>
    ''' Only clicks on empty tree space are handled here; clicks on nodes go to
    ''' XENBrowser_NodeMouseDown.
    ''' </summary>
    Private Sub XENBrowser_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles AdvTree1.MouseDown
        Dim Node As Node = AdvTree1.GetNodeAt(e.Location)

        If (IsNothing(Node)) Then
            If (e.Button = Windows.Forms.MouseButtons.Right) Then
                ' With exactly one selected node the selection is cleared, so global menu commands
                ' do not act on the last clicked node. With several selected nodes the selection
                ' is kept.
                If (Me.AdvTree1.SelectedNodes.Count = 1) Then
                    Me.AdvTree1.SelectedNode = Nothing
                    Me.AdvTree1.RecalcLayout()
                End If
                Me.Menu_Global.Popup(System.Windows.Forms.Cursor.Position)
            End If
        End If
    End Sub

    Private Sub XENBrowser_NodeDragFeedback(sender As Object, e As DevComponents.AdvTree.TreeDragFeedbackEventArgs) Handles AdvTree1.NodeDragFeedback
        ' Every drag over the tree reports no effect, so nodes can start a drag (tree and VM nodes
        ' enable it) but can never be dropped here.
        e.Effect = DragDropEffects.None
    End Sub

    ''' <summary>
    ''' Right-click on a node shows the context menu for its type. Each type branch first sets
    ''' Visible and Enabled on the shared menu items, then pops the menu up and returns, so later
    ''' branches never see the same click.
    ''' </summary>
    Private Sub XENBrowser_NodeMouseDown(sender As Object, e As DevComponents.AdvTree.TreeNodeMouseEventArgs) Handles AdvTree1.NodeMouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            'Einen XEN Server Server
            If TypeOf e.Node Is XENBrowser.XenServerNode Then
                Dim Server As XENBrowser.XenServerNode = TryCast(e.Node, XENBrowser.XenServerNode)
                'Nur ein Server?
                Me.Menu_XENServer_Rename.Visible = Not Server.IsPool

                ' Level 1 means a direct child of the root, that is a configured connection. Host
                ' nodes inside a pool sit at level 2 and get no connect, disconnect or new-task
                ' entry.
                Me.Menu_XENServerConnect.Visible = Server.Level = 1
                Me.Menu_Menu_Server_NewTask.Visible = Server.LoggedIn AndAlso Server.Level = 1

                ' Likewise replaced below: removal from a pool is finally offered only for level-2
                ' host nodes, that is hosts listed under a pool node.
                Me.Menu_XENServer_RemoveFromPool.Visible = Not Server.IsPool

                If Me.Menu_XENServerConnect.Visible Then
                    ' The same item toggles: "Trennen" (disconnect) when logged in, "Verbinden"
                    ' (connect) otherwise. Menu_XENServerConnect_Click branches on LoggedIn in the
                    ' same way.
                    If Server.LoggedIn Then
                        Me.Menu_XENServerConnect.Image = My.Resources.server_connection
                        Me.Menu_XENServerConnect.Text = "Trennen"
                    Else
                        Me.Menu_XENServerConnect.Image = My.Resources.server_connection
                        Me.Menu_XENServerConnect.Text = "Verbinden"
                    End If
                End If

                Me.Menu_XENServerRestartServer.Visible = Server.LoggedIn

                Me.Menu_XENServer_Properties.Visible = Server.LoggedIn
                ' Creating or importing a VM needs both a session and the host record; a
                ' connection that is logged in but has no Host yet gets neither entry.
                Me.Menu_XENServerNewServer.Visible = Server.LoggedIn And Not Server.Host Is Nothing
                Me.Menu_XENServerImportServer.Visible = Server.LoggedIn And Not Server.Host Is Nothing

                ' Enabled follows the node's Enabled flag, which GetHosts copies from the host's
                ' enabled field for pool members, so a disabled host can be seen but not changed.
                Me.Menu_XENServerNewServer.Enabled = Server.Enabled
                Me.Menu_XENServer_Rename.Enabled = Server.Enabled
                Me.Menu_XENServerImportServer.Enabled = Server.Enabled

                Me.Menu_XENServer_Rename.Visible = Server.LoggedIn
                Me.Menu_XENServerRefresh.Visible = Server.LoggedIn

                Me.Menu_XENServer_RemoveFromPool.Visible = Server.Level > 1

                Me.Menu_XENServer.Popup(System.Windows.Forms.Cursor.Position)
                Return
            End If

            'Eine Virtuelle Maschine
            If TypeOf e.Node Is XENBrowser.XenVMNode Then
                Dim VM As XENBrowser.XenVMNode = TryCast(e.Node, XENBrowser.XenVMNode)

                ' A snapshot that is not a template only gets the snapshot (delete) entry; power,
                ' new task, backup and remote desktop are hidden.
                If VM.Machine.MachineInfo.is_a_snapshot And Not VM.Machine.MachineInfo.is_a_template Then
                    Me.Menu_Menu_VirtaulMachine_Snapshot.Visible = True
                    Me.Menu_Menu_VirtaulMachine_PowerState.Visible = False
                    Me.Menu_Menu_VirtaulMachine_NewTask.Visible = False
                    Me.Menu_Menu_VirtaulMachine_Backup.Visible = False
                    Me.Menu_XENServerRDP.Visible = False
                Else

                    'Ist ein Template
                    If VM.Machine.MachineInfo.is_a_template AndAlso Not VM.Machine.MachineInfo.other_config.ContainsKey("default_template") Then
                        Me.Menu_Menu_VirtaulMachine_Snapshot.Visible = False
                        Me.Menu_Menu_VirtaulMachine_PowerState.Visible = False
                        Me.Menu_Menu_VirtaulMachine_NewTask.Visible = True
                        Me.Menu_Menu_VirtaulMachine_Backup.Visible = True
                        Me.Menu_XENServerRDP.Visible = False
                    Else
                        'Normale VM
                        Me.Menu_Menu_VirtaulMachine_Snapshot.Visible = False
                        Me.Menu_Menu_VirtaulMachine_PowerState.Visible = True
                        Me.Menu_Menu_VirtaulMachine_NewTask.Visible = True
                        Me.Menu_Menu_VirtaulMachine_Backup.Visible = True
                        Me.Menu_XENServerRDP.Visible = True

                        ' Remote desktop is enabled only for a running VM with at least one known
                        ' IP; Menu_XENServerRDP_Click later checks that the first entry parses as
                        ' an IP address.
                        If VM.Machine.MachineInfo.power_state = XenAPI.vm_power_state.Running Then
                            Me.Menu_XENServerRDP.Enabled = VM.IPList.Count > 0
                        Else
                            Me.Menu_XENServerRDP.Enabled = False
                        End If
                    End If

                End If
                Me.Menu_Menu_VirtaulMachine_Rename.Enabled = VM.Enabled

                Me.Menu_VirtaulMachine.Popup(System.Windows.Forms.Cursor.Position)
                Return
            End If

            If TypeOf e.Node Is XENBrowser.XenPoolNode Then
                'Nur anzeigen wenn Pool eingerichtet ist!
                Me.Menu_Menu_Pool_NewTask.Visible = CType(e.Node, XENBrowser.XenPoolNode).ServerNode.LoggedIn
                Me.Menu_XENPoolProperties.Visible = True

                ' The pool menu shows the same SSH tool entries as the server menu. It is emptied
                ' and refilled with clones on every right-click, so entries do not pile up and the
                ' original items keep their own parent.
                Me.btnSSHTools2.SubItems.Clear()
                For Each btn As ButtonItem In Me.btnSSHTools.SubItems
                    Me.btnSSHTools2.SubItems.Add(btn.Clone)
                Next

                Me.btnPool.Popup(System.Windows.Forms.Cursor.Position)
                Return
            End If

            If e.Node.Level = 0 Then
                ' Of the top-level nodes, only the XenBackup root opens the global menu; the
                ' service-control node gets no menu here.
                If e.Node.Equals(XenRootNode) Then
                    Me.Menu_Global.Popup(System.Windows.Forms.Cursor.Position)
                Else
                End If
                Return
            End If

        Else

        End If

    End Sub

    ''' <summary>
    ''' Refreshes a selected server node with GetHosts in refresh mode; any other selection does
    ''' nothing. Errors are swallowed here and GetHosts shows its own message for failures inside
    ''' it. Pool nodes are refreshed through ButtonItem3_Click instead.
    ''' </summary>
    Private Sub Menu_XENServerRefresh_Click(sender As System.Object, e As System.EventArgs) Handles Menu_XENServerRefresh.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim xs As XENBrowser.XenServerNode = TryCast(AdvTree1.SelectedNode, XENBrowser.XenServerNode)
            If xs IsNot Nothing Then
                GetHosts(xs, True)
            End If
        Catch ex As Exception
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Connect and disconnect share one menu item and branch on LoggedIn. A successful login loads
    ''' hosts and VMs like a first expand. A failed login or a successful logout clears all
    ''' children, which also removes the placeholder, so the next connect must again come through
    ''' this menu.
    ''' </summary>
    Private Sub Menu_XENServerConnect_Click(sender As System.Object, e As System.EventArgs) Handles Menu_XENServerConnect.Click
        Dim bSuccess As Boolean = True

        If Not Me.AdvTree1.SelectedNode Is Nothing Then
            Dim Node As XENBrowser.XenServerNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)

            If Not Node Is Nothing Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Select Case Node.LoggedIn
                    Case False
                        If Node.Login(True) Then
                            GetHosts(Node, False)
                        Else
                            Node.Nodes.Clear()
                        End If
                    Case True
                        If Node.Logout Then
                            Node.Nodes.Clear()
                        End If
                End Select
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End If

        End If
    End Sub

    Private Sub Menu_Menu_VirtaulMachine_Backup_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Menu_VirtaulMachine_Backup.Click
        Dim VMNode As XENBrowser.XenVMNode = CType(Me.AdvTree1.SelectedNode, XENBrowser.XenVMNode)

        ' The backup object wraps the VM node's server and machine with type Undefined, and the
        ' manual backup dialog works on it. The dialog is closed and disposed after it returns,
        ' whatever its result.
        Dim Backup As New XENBackup(VMNode.ServerNode.Server, VMNode.Machine, XENBackup.eXenBackupType.Undefined)

        Dim f As New fManualBackup(Backup)
        If f.ShowDialog() = Windows.Forms.DialogResult.OK Then

        End If
        f.Close()
        f.Dispose()
    End Sub

    ''' <summary>
    '''  Diese Prozedur dient dazu restliche Daten zur Anzeige einer Maschine im Task zu nutzen!
    ''' </summary>
    ''' <param name="ID">Das ist keine Datenbank ID sondern die eindeutige Kennung des Servers</param>
    ''' <value>Server ID</value>
    ''' <returns>Server to ID</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property GetServerNodeByID(ByVal ID As Integer) As XENBrowser.XenServerNode
        Get
            ' Default property, so control(ID) returns the top-level server node whose stored
            ' Server.ID equals ID, or Nothing when the tree is not loaded or nothing matches.
            If Not Me.XenRootNode Is Nothing Then
                For Each SN As XENBrowser.XenServerNode In Me.XenRootNode.Nodes
                    If SN.Server.ID = ID Then
                        ' AdvTree1.Nodes(0) is the XenBackup root because LoadRoot adds it first,
                        ' so this returns the same node SN at its index.
                        Return Me.AdvTree1.Nodes(0).Nodes(SN.Index)
                    End If
                Next
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    '''  Gibt einen übergebene XenVMNode anhand des Opaque_Refs zurück!
    ''' </summary>
    ''' <value>Maschine to Search</value>
    ''' <returns>XenVMNode</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetVMNode(ByVal OpaqueRef As String) As XENBrowser.XenVMNode
        Get
            ' Depth-first search of the whole tree for the VM node whose machine opaque ref equals
            ' OpaqueRef, or Nothing.
            Return Me.GetVMNode_Rec(Me.XenRootNode, OpaqueRef)
        End Get
    End Property

    ''' <summary>
    '''  Gibt einen übergebene Containernode zurück. Sucht setzt sich aus Objekt und Containertype zusammen!
    ''' </summary>
    ''' <value>Object to Search</value>
    ''' <returns>ContainerNode</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetContainerNode(ByVal Server As Xen.Backup.XENServer, ByVal Container As XENBrowser.XenContainerNode.XenContainerType) As XENBrowser.XenContainerNode
        Get
            ' First finds the top-level pool or server node belonging to Server by ID, then
            ' searches only that node's subtree for the container of the requested type. The first
            ' matching child of the root, in current sort order, decides which subtree is
            ' searched.
            Dim ServerNode As Node = CType(Nothing, XENBrowser.XenServerNode)
            For Each SN As Node In Me.XenRootNode.Nodes
                If TypeOf SN Is XENBrowser.XenPoolNode Then
                    If CType(SN, XENBrowser.XenPoolNode).ServerNode.Server.ID = Server.ID Then
                        ServerNode = SN
                        Exit For
                    End If
                End If

                If TypeOf SN Is XENBrowser.XenServerNode Then
                    If CType(SN, XENBrowser.XenServerNode).Server.ID = Server.ID Then
                        ServerNode = SN
                        Exit For
                    End If
                End If
            Next

            If Not ServerNode Is Nothing Then
                Return Me.GetContainerNode_Rec(ServerNode, Container)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    '''  Gibt einen übergebene XenVMNode anhand der UUID zurück!
    ''' </summary>
    ''' <value>Maschine to Search</value>
    ''' <returns>XenVMNode</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetVMNodeUUID(ByVal uuid As String) As XENBrowser.XenVMNode
        Get
            ' Depth-first search of the whole tree for the VM node with the given uuid. The first
            ' match in tree order wins, and Nothing comes back when none matches.
            Return Me.GetVMNodeUUID_Rec(Me.XenRootNode, uuid)
        End Get
    End Property

    ''' <summary>
    '''  Gibt einen übergebene ServerKnoten anhand des Opaque_Refs zurück!
    ''' </summary>
    ''' <value>Maschine to Search</value>
    ''' <returns>XenVMNode</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetServerNode(ByVal Server As Xen.Backup.XENServer, ByVal OpaqueRef As String) As XENBrowser.XenServerNode
        Get
            'Erstmal Pool prüfen
            For Each SN As Node In Me.AdvTree1.Nodes(0).Nodes
                If TypeOf SN Is XENBrowser.XenPoolNode Then
                    If CType(SN, XENBrowser.XenPoolNode).ServerNode.Server.ID = Server.ID Then
                        Return CType(SN, XENBrowser.XenPoolNode).ServerNode
                    End If
                End If

                If TypeOf SN Is XENBrowser.XenServerNode Then
                    If CType(SN, XENBrowser.XenServerNode).Server.ID = Server.ID Then
                        Return SN
                    End If
                End If
            Next

            Dim Result As Node = Me.XenRootNode

            ' Fallback: search every level for a server node whose host record has this opaque
            ' ref.
            Return Me.GetServerNode_Rec(Result, OpaqueRef)
        End Get
    End Property

    ''' <summary>
    '''  Gibt einen übergebene PoolKnoten anhand des Opaque_Refs zurück!
    ''' </summary>
    ''' <value>Maschine to Search</value>
    ''' <returns>XenVMNode</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetPoolNode(ByVal OpaqueRef As String) As XENBrowser.XenPoolNode
        Get
            ' Depth-first search of the whole tree for the pool node whose pool opaque ref equals
            ' OpaqueRef.
            Return Me.GetPoolNode_Rec(Me.XenRootNode, OpaqueRef)
        End Get
    End Property

    ''' <summary>
    ''' Depth-first search shared in shape by all *_Rec helpers. Each child is tested first; a match
    ''' ends the loop, otherwise the child's subtree is searched and a non-Nothing result ends the
    ''' loop. Example: searching Templates under a pool whose children are [Snapshots, Templates,
    ''' hostA] tests Snapshots, searches its VMs, then returns Templates without visiting hostA.
    ''' </summary>
    Private Function GetContainerNode_Rec(ByVal Node As Node, ByVal Container As XENBrowser.XenContainerNode.XenContainerType) As XENBrowser.XenContainerNode
        Dim ConNode As XENBrowser.XenContainerNode = Nothing
        Try

            For Each n As Node In Node.Nodes
                If TypeOf n Is XENBrowser.XenContainerNode Then
                    If CType(n, XENBrowser.XenContainerNode).ContainerType = Container Then
                        ConNode = n
                        Exit For
                    End If
                End If
                If n.Nodes.Count > 0 Then
                    ' The recursive result replaces ConNode only when the current child did not
                    ' match, because a match already left the loop.
                    ConNode = Me.GetContainerNode_Rec(n, Container)
                End If
                If Not ConNode Is Nothing Then
                    Exit For
                End If
            Next

        Catch ex As Exception
        End Try
        Return ConNode
    End Function

    Private Function GetVMNodeUUID_Rec(ByVal Node As Node, ByVal uuid As String) As XENBrowser.XenVMNode
        Dim VMN As XENBrowser.XenVMNode = Nothing
        Try

            For Each n As Node In Node.Nodes
                If TypeOf (n) Is XENBrowser.XenVMNode Then
                    ' Matches on the machine uuid held in the node's cached MachineInfo, not on a
                    ' fresh server record.
                    If CType(n, XENBrowser.XenVMNode).Machine.MachineInfo.uuid = uuid Then
                        VMN = n
                        Exit For
                    End If
                End If
                If n.Nodes.Count > 0 Then
                    VMN = Me.GetVMNodeUUID_Rec(n, uuid)
                End If
                If Not VMN Is Nothing Then
                    Exit For
                End If
            Next

        Catch ex As Exception
        End Try
        Return VMN
    End Function

    Private Function GetVMNode_Rec(ByVal Node As Node, ByVal OpaqueRef As String) As XENBrowser.XenVMNode
        Dim VMN As XENBrowser.XenVMNode = Nothing

        Try
            For Each n As Node In Node.Nodes
                If TypeOf (n) Is XENBrowser.XenVMNode Then
                    ' Compared against the cached opaque ref of each VM node's machine.
                    If CType(n, XENBrowser.XenVMNode).Machine.MachineInfo.opaque_ref = OpaqueRef Then
                        VMN = n
                        Exit For
                    End If
                End If

                If n.Nodes.Count > 0 Then
                    VMN = Me.GetVMNode_Rec(n, OpaqueRef)
                End If
                If Not VMN Is Nothing Then
                    Exit For
                End If
            Next
        Catch ex As Exception
        End Try
        Return VMN
    End Function

    Private Function GetServerNode_Rec(ByVal Node As Node, ByVal OpaqueRef As String) As XENBrowser.XenServerNode
        Dim SN As XENBrowser.XenServerNode = Nothing

        Try
            For Each n As Node In Node.Nodes
                If TypeOf (n) Is XENBrowser.XenServerNode Then
                    ' Server nodes without a host record, such as connections that were never
                    ' logged in, are skipped instead of compared.
                    If Not CType(n, XENBrowser.XenServerNode).Host Is Nothing Then
                        If CType(n, XENBrowser.XenServerNode).Host.opaque_ref = OpaqueRef Then
                            SN = n
                            Exit For
                        End If
                    End If
                End If

                If n.Nodes.Count > 0 Then
                    SN = Me.GetServerNode_Rec(n, OpaqueRef)
                End If
                If Not SN Is Nothing Then
                    Exit For
                End If
            Next

        Catch ex As Exception
        End Try
        Return SN
    End Function

    Private Function GetPoolNode_Rec(ByVal Node As Node, ByVal OpaqueRef As String) As XENBrowser.XenPoolNode
        Dim SN As XENBrowser.XenPoolNode = Nothing
        Try

            For Each n As Node In Node.Nodes
                If TypeOf (n) Is XENBrowser.XenPoolNode Then
                    ' Compared with the pool record assigned to the node in GetHosts.
                    If CType(n, XENBrowser.XenPoolNode).Pool.opaque_ref = OpaqueRef Then
                        SN = n
                        Exit For
                    End If
                End If

                If n.Nodes.Count > 0 Then
                    SN = Me.GetPoolNode_Rec(n, OpaqueRef)
                End If
                If Not SN Is Nothing Then
                    Exit For
                End If
            Next

        Catch ex As Exception
        End Try
        Return SN
    End Function

    Private Sub Menu_Menu_VirtaulMachine_NewTask_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Menu_VirtaulMachine_NewTask.Click
        Dim VMNode As XENBrowser.XenVMNode
        If Not Me.AdvTree1.SelectedNode Is Nothing Then
            VMNode = TryCast(AdvTree1.SelectedNode, XENBrowser.XenVMNode)
            If Not VMNode Is Nothing Then
                ' Only VM nodes raise the event; the hosting form does the task creation.
                RaiseEvent RequestNewTask(VMNode)
            End If
        End If
    End Sub

    Private Sub Menu_Menu_VirtaulMachine_Properties_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Menu_VirtaulMachine_Properties.Click
        Dim VM As XENBrowser.XenVMNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenVMNode)

        If VM IsNot Nothing Then
            ' Shows the property view for the selected VM together with its server node.
            Xen.Backup.DisplayTool.ShowVMProperties(VM.ServerNode, VM)
        End If
    End Sub

    ''' <summary>
    ''' Attached to the power-state menu's PopupOpen in the constructor. On every open it sets
    ''' texts, submenu and Enabled of the first three entries from the VM's cached PowerState.
    ''' Example: a running VM gets start disabled and both shutdown entries enabled.
    ''' </summary>
    Public Sub SwitchPowerState_PopupOpen(sender As ButtonItem, e As DevComponents.DotNetBar.PopupOpenEventArgs)
        Dim VMNode As XENBrowser.XenVMNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenVMNode)
        If Not VMNode Is Nothing Then
            ' SubItems(0) is the start entry. Its submenu is rebuilt on every open; a halted VM
            ' starts through SwitchPowerStateOn, a paused or suspended one through the entry itself
            ' (SwitchPowerState: unpause or resume), which then has no submenu.
            sender.SubItems(0).SubItems.Clear()

            Dim btn As ButtonItem
            btn = New ButtonItem
            ' "Automatisch" has no host in its Tag, so SwitchPowerStateOn calls async_start and
            ' lets the server choose where the VM runs.
            btn.Text = "Automatisch"
            btn.Tag = Nothing
            AddHandler btn.Click, AddressOf SwitchPowerStateOn
            sender.SubItems(0).SubItems.Add(btn)

            ' Uses the cached power state from the last refresh; SwitchPowerStateOn and
            ' SwitchPowerState read the live state again before acting.
            Select Case VMNode.Machine.PowerState
                Case XenAPI.vm_power_state.Halted
                    ' A halted VM in a pool sits directly under the pool node, because
                    ' GetVMMachines only moves VMs under a host when they are resident there. Its
                    ' siblings are the pool's host nodes, and each becomes a "start on" target.
                    If TypeOf VMNode.Parent Is XENBrowser.XenPoolNode Then
                        sender.SubItems(0).Text = "Starten auf..."
                        For Each xs As Node In VMNode.Parent.Nodes
                            If TypeOf xs Is XENBrowser.XenServerNode Then
                                btn = New ButtonItem
                                btn.Text = xs.Text
                                btn.Tag = xs
                                ' True only for the first host entry, because at that moment the
                                ' submenu holds only "Automatisch". Example with hosts A and B,
                                ' the submenu reads: Automatisch, separator, A, B.
                                btn.BeginGroup = sender.SubItems(0).SubItems.Count = 1
                                AddHandler btn.Click, AddressOf SwitchPowerStateOn
                                sender.SubItems(0).SubItems.Add(btn)
                            End If
                        Next
                    Else
                        ' A single server keeps the "Automatisch" child, so clicking "Starten"
                        ' opens that one-item submenu instead of starting directly.
                        sender.SubItems(0).Text = "Starten"
                    End If

                    sender.SubItems(0).Enabled = True
                    sender.SubItems(1).Enabled = False
                    sender.SubItems(2).Enabled = False
                Case XenAPI.vm_power_state.Paused
                    ' Paused and suspended VMs lose the submenu, so a click on "Starten" itself
                    ' reaches SwitchPowerState, which unpauses or resumes.
                    sender.SubItems(0).SubItems.Clear()
                    sender.SubItems(0).Text = "Starten"
                    sender.SubItems(0).Enabled = True
                    sender.SubItems(1).Enabled = False
                    sender.SubItems(2).Enabled = False
                Case XenAPI.vm_power_state.Running
                    sender.SubItems(0).Enabled = False
                    sender.SubItems(1).Enabled = True
                    sender.SubItems(2).Enabled = True
                Case XenAPI.vm_power_state.Suspended
                    sender.SubItems(0).SubItems.Clear()
                    sender.SubItems(0).Text = "Starten"
                    sender.SubItems(0).Enabled = True
                    sender.SubItems(1).Enabled = False
                    sender.SubItems(2).Enabled = False
                Case XenAPI.vm_power_state.unknown
                    ' For an unknown state, start stays enabled with its submenu from above, and
                    ' both shutdowns are disabled.
                    sender.SubItems(0).Enabled = True
                    sender.SubItems(1).Enabled = False
                    sender.SubItems(2).Enabled = False
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Starts a halted VM from a start submenu entry. The btn.Tag holds either Nothing for
    ''' automatic placement or the target host node.
    ''' </summary>
    Private Sub SwitchPowerStateOn(ByVal btn As ButtonItem, ByVal e As EventArgs)
        ' An item that has its own submenu only opens it, so clicks on such items are ignored.
        If btn.SubItems.Count > 0 Then
            Return
        End If

        Dim VMNode As XENBrowser.XenVMNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenVMNode)
        If Not VMNode Is Nothing Then
            'Welcher aktueller State
            Dim PS As XenAPI.vm_power_state = XenAPI.vm_power_state.Running

            Try
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                'VMRef holen
                Dim VMRef As XenAPI.XenRef(Of XenAPI.VM) = Nothing
                ' The VM is looked up again by uuid, and its record is read fresh below, so the
                ' decision uses the server's current state, not the tree's cached one.
                VMRef = XenAPI.VM.get_by_uuid(VMNode.ServerNode.Session, VMNode.Machine.UUID)

                Dim OpaqueHost As String
                ' A host node in the Tag supplies that host's opaque ref for async_start_on;
                ' Nothing yields an empty string and a plain async_start.
                Dim ServerNode As XENBrowser.XenServerNode = TryCast(btn.Tag, XENBrowser.XenServerNode)
                If Not ServerNode Is Nothing Then
                    OpaqueHost = ServerNode.Host.opaque_ref
                Else
                    OpaqueHost = String.Empty
                End If

                Dim OpaqueTask As String = Nothing

                If Not VMRef Is Nothing Then
                    Dim VM As XenAPI.VM = XenAPI.VM.get_record(VMNode.ServerNode.Session, VMRef)
                    Dim VMTaskRef As XenAPI.XenRef(Of XenAPI.Task) = Nothing
                    Dim TaskDescription As String = String.Empty

                    ' Only a VM that is halted right now is started; if it changed state since the
                    ' menu opened, the user gets a message instead.
                    If VM.power_state = XenAPI.vm_power_state.Halted Then
                        'Normal starten START
                        If OpaqueHost = String.Empty Then
                            TaskDescription = "Starte VM <" & VM.name_label & ">"
                            VMTaskRef = XenAPI.VM.async_start(VMNode.ServerNode.Session, VMRef, False, False)
                        Else
                            TaskDescription = "Starte VM <" & VM.name_label & "> auf Server <" & VMNode.ServerNode.Text & ">"
                            VMTaskRef = XenAPI.VM.async_start_on(VMNode.ServerNode.Session, VMRef, OpaqueHost, False, False)
                        End If
                    Else
                        ' Only halted VMs are started here; one that changed its state since the
                        ' menu opened gets this message.
                        MsgBox("Diese VM kann nicht gestartet werden da Sie nicht mehr den Status 'heruntergefahren' hat.", MsgBoxStyle.Critical)
                        ' Returning here still runs the Finally block below, so the cursor is
                        ' reset.
                        Return
                    End If

                    If Not VMTaskRef Is Nothing Then
                        ' The listener is given the server ID, a category, the description and the
                        ' task ref; with Silent False the task's progress is not hidden.
                        Dim Task As New XenTaskListener(VMNode.ServerNode.Server.ID,
                                                        "PowerState",
                                                        TaskDescription,
                                                        VMTaskRef,
                                                        False)
                        Task.Silent = False
                        Task.Start()
                    End If

                    ' The machine data and node are refreshed right after the task is started, not
                    ' after it finishes, so the node can still show the previous state.
                    VMNode.Machine.RefreshData(True, False)
                    VMNode.Update()
                End If

            Catch xe As XenAPI.Failure
                ' XenAPI failures go to the shared Xen error display; any other exception shows
                ' its message, and Finally restores the cursor in every case.
                Xen.Backup.DisplayTool.ShowXenError(xe, "Fehler")
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            Finally
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles start (for paused or suspended VMs), clean shutdown and forced power off. The target
    ''' state comes from btn.Tag and the action from the VM's live power state. Example: a running
    ''' VM and "Ausschalten" give Tag Halted and Name PS.PowerOff, so async_hard_shutdown is called.
    ''' </summary>
    Private Sub SwitchPowerState(ByVal btn As ButtonItem, ByVal e As EventArgs)
        ' Ignores clicks on items that only open a submenu, such as "Starten" while it still holds
        ' "Automatisch" and host entries.
        If btn.SubItems.Count > 0 Then
            Return
        End If

        Dim VMNode As XENBrowser.XenVMNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenVMNode)
        If Not VMNode Is Nothing Then
            'Welcher aktueller State
            Dim PS As XenAPI.vm_power_state = CType(btn.Tag, XenAPI.vm_power_state)

            Try
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                'VMRef holen
                Dim VMRef As XenAPI.XenRef(Of XenAPI.VM) = Nothing
                VMRef = XenAPI.VM.get_by_uuid(VMNode.ServerNode.Session, VMNode.Machine.UUID)

                Dim OpaqueTask As String = Nothing

                If Not VMRef Is Nothing Then
                    Dim VM As XenAPI.VM = XenAPI.VM.get_record(VMNode.ServerNode.Session, VMRef)
                    Dim VMTaskRef As XenAPI.XenRef(Of XenAPI.Task) = Nothing
                    Dim TaskDescription As String = String.Empty

                    ' Only Running and Halted are handled. Any other tag starts no task, but the
                    ' node is still refreshed below.
                    Select Case PS
                        Case XenAPI.vm_power_state.Running
                            'Start einer angehalten, pausierten oder angehaltenen VM
                            If VM.power_state = XenAPI.vm_power_state.Paused Then
                                VMTaskRef = XenAPI.VM.async_unpause(VMNode.ServerNode.Session, VMRef)
                                TaskDescription = "VM Unpause: " & VM.name_label
                            Else
                                If VM.power_state = XenAPI.vm_power_state.Suspended Then
                                    VMTaskRef = XenAPI.VM.async_resume(VMNode.ServerNode.Session, VMRef, True, False)
                                    TaskDescription = "VM Resume: " & VM.name_label
                                Else
                                    VMTaskRef = XenAPI.VM.async_start(VMNode.ServerNode.Session, VMRef, False, False)
                                    TaskDescription = "VM Start: " & VM.name_label
                                End If
                            End If

                        Case XenAPI.vm_power_state.Halted
                            'Shutdown
                            If btn.Name = "PS.PowerOff" Then
                                VMTaskRef = XenAPI.VM.async_hard_shutdown(VMNode.ServerNode.Session, VMRef)
                                TaskDescription = "VM Shutdown (Force): " & VM.name_label
                            Else
                                VMTaskRef = XenAPI.VM.async_clean_shutdown(VMNode.ServerNode.Session, VMRef)
                                TaskDescription = "VM Shutdown: " & VM.name_label
                            End If
                    End Select

                    ' As in SwitchPowerStateOn, the async task is handed to a listener with a
                    ' user-visible description, and the node is refreshed immediately after.
                    If Not VMTaskRef Is Nothing Then
                        Dim Task As New XenTaskListener(VMNode.ServerNode.Server.ID,
                                                         "Powerstate",
                                                         TaskDescription,
                                                         VMTaskRef,
                                                         False)
                        Task.Silent = False
                        Task.Start()
                    End If

                    VMNode.Machine.RefreshData(True, False)
                    VMNode.Update()
                End If
            Catch xe As XenAPI.Failure
                Xen.Backup.DisplayTool.ShowXenError(xe, "Fehler")
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            Finally
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens the new-VM dialog for the selected server node. Exceptions from the dialog are
    ''' swallowed, and the cursor is reset in Finally.
    ''' </summary>
    Private Sub Menu_XENServerNewServer_Click(sender As System.Object, e As System.EventArgs) Handles Menu_XENServerNewServer.Click
        Dim Server As XENBrowser.XenServerNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)

        If Not Server Is Nothing Then
            Try
                Dim fNewVM As New fNewVM(Server)
                If fNewVM.ShowDialog() = Windows.Forms.DialogResult.OK Then
                End If
                fNewVM.Close()
                fNewVM.Dispose()
            Catch ex As Exception
            Finally
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End Try
        End If
    End Sub

    Private Sub Menu_XENServer_Properties_Click(sender As System.Object, e As System.EventArgs) Handles Menu_XENServer_Properties.Click
        Dim Server As XENBrowser.XenServerNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)
        If Server IsNot Nothing Then
            ' Shows the property view for the selected server node.
            Xen.Backup.DisplayTool.ShowServerProperties(Server)
        End If
    End Sub

    ''' <summary>
    ''' The service controller's connect and disconnect events lead to the two methods below, which
    ''' rewire the main form.
    ''' </summary>
    Private Sub MyServiceController_ServiceConnect() Handles MyServiceController.ServiceConnect
        Debug_VirtualConnect()
    End Sub

    'Diese Funktionen sind für Debugging Zwecke deklariert!
    Friend Sub Debug_VirtualConnect()
        If _MainForm IsNot Nothing Then
            _MainForm.ServiceControl = New XenBackupController(True)

            _MainForm.JobListControl1.StopUpdate()
            _MainForm.JobListControl1.StartUpdate()

            Dim lblService As New ServiceControlLabel(_MainForm, True)
            lblService.RefreshData()
            _MainForm.LoadTasks()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of connect: stops job-list updating before clearing the controller, then refreshes
    ''' the label as disconnected and reloads tasks.
    ''' </summary>
    Friend Sub Debug_VirtualDisconnect()
        If _MainForm IsNot Nothing Then
            _MainForm.JobListControl1.StopUpdate()
            _MainForm.ServiceControl = Nothing

            Dim lblService As New ServiceControlLabel(_MainForm, False)
            lblService.RefreshData()
            _MainForm.LoadTasks()
        End If
    End Sub

    Private Sub MyServiceController_ServiceDisconnect() Handles MyServiceController.ServiceDisconnect
        Debug_VirtualDisconnect()
    End Sub

    ''' <summary>
    ''' Deletes a snapshot. The record is read again by MachineRef so only something that is still a
    ''' snapshot is destroyed, and only after a Yes, where No is the default button. destroy runs
    ''' synchronously before the node is removed. On any exception nothing is shown and the node
    ''' stays.
    ''' </summary>
    Private Sub Menu_Menu_VirtaulMachine_Snapshot_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Menu_VirtaulMachine_Snapshot.Click
        Dim VMNode As XENBrowser.XenVMNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenVMNode)

        If Not VMNode Is Nothing Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try
                Dim VM As XenAPI.VM = XenAPI.VM.get_record(VMNode.ServerNode.Session, VMNode.Machine.MachineRef)
                If VM.is_a_snapshot Then
                    If MessageBox.Show("Möchten Sie den Snapshot '" & VM.name_label & "' vom " & VM.snapshot_time & " wirklich löschen?", "Snapshot löschen", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        XenAPI.VM.destroy(VMNode.ServerNode.Session, VMNode.Machine.MachineRef)
                        VMNode.Remove()
                    End If
                End If
            Catch Ex As Exception
            End Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Imports a VM file onto the selected host. Disabled hosts are refused with a message. The
    ''' file name comes from the importer, and an empty name after GetFileName ends the import
    ''' quietly. The import starts only when ExcludeOVA returns True; otherwise an
    ''' unsupported-format message is shown.
    ''' </summary>
    Private Sub Menu_XENServerImportServer_Click(sender As System.Object, e As System.EventArgs) Handles Menu_XENServerImportServer.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim ServerNode As XENBrowser.XenServerNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)

        If ServerNode IsNot Nothing AndAlso ServerNode.Host IsNot Nothing Then
            If Not ServerNode.Host.enabled = True Then
                MessageBox.Show("Der Server '" & ServerNode.Host.name_label & "' ist nicht aktiv.",
                                "VM importieren", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim ID As Integer = ServerNode.ID
            Dim Importer As New Xen.Restore.XENImporter(ID)

            'Filename setzen
            If Importer.ImportFileName = String.Empty Then
                Importer.ImportFileName = Importer.GetFileName
            End If
            If Importer.ImportFileName = String.Empty Then
                Return
            End If

            'Auf unterstützers Format prüfen
            If Importer.ExcludeOVA Then
                Importer.StartImport(ServerNode)
            Else
                MessageBox.Show("Der Import kann nicht durchgeführt werden." & vbNewLine & vbNewLine &
                                "Das Format wird nicht unterstützt!", "VM importieren", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Deletes a VM, template or snapshot, optionally with its disks. The caption names what is
    ''' deleted, and a snapshot wins over a template because it is checked last. The server deletes
    ''' the VM as an async task, and the disks are destroyed only after that task reports success.
    ''' </summary>
    Private Sub Menu_Menu_VirtaulMachine_Delete_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Menu_VirtaulMachine_Delete.Click
        Dim VMNode As XENBrowser.XenVMNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenVMNode)

        If Not VMNode Is Nothing Then
            Dim VM As XenAPI.VM = XenAPI.VM.get_record(VMNode.ServerNode.Session, VMNode.Machine.MachineRef)
            Dim CaptionText As String = "VM löschen"

            If VM.is_a_template Then
                CaptionText = "Template löschen"
            End If
            If VM.is_a_snapshot Then
                CaptionText = "Snapshot löschen"
            End If

            If MessageBox.Show("Soll die ausgewählte Maschine <" & VMNode.Text & "> wirklich gelöscht werden?", CaptionText, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Try
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                    Dim OpaqueRefStorages As New List(Of String)

                    Dim DeleteDisks As Boolean = False
                    ' Collects the disks behind the VM's block devices. Devices pointing to
                    ' "OpaqueRef:NULL" have no disk attached and are skipped. Example: three
                    ' devices, one of them an empty drive, give two refs and a prompt reading (2).
                    For Each vbd As XenAPI.XenRef(Of XenAPI.VBD) In VM.VBDs
                        Dim VDI As XenAPI.XenRef(Of XenAPI.VDI) = XenAPI.VBD.get_VDI(VMNode.ServerNode.Session, vbd.opaque_ref)
                        If VDI.opaque_ref <> "OpaqueRef:NULL" Then
                            OpaqueRefStorages.Add(VDI.opaque_ref)
                        End If
                    Next

                    If OpaqueRefStorages.Count > 0 Then
                        ' Yes also deletes the disks, No deletes only the VM, and Cancel aborts
                        ' before anything is destroyed. Returning here still runs Finally and
                        ' resets the cursor.
                        Select Case MessageBox.Show("Sollen die zugeordneten virtuellen Festplatten (" & OpaqueRefStorages.Count & ") der Maschine ebenfalls gelöscht werden?", CaptionText, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                            Case Windows.Forms.DialogResult.Yes
                                DeleteDisks = True
                            Case Windows.Forms.DialogResult.Cancel
                                Return
                        End Select
                    End If

                    Dim Description As String = "Entferne VM <" & VM.name_label & "> auf Server <" & VMNode.ServerNode.Text & ">"
                    Dim VMDestroyRef As XenAPI.XenRef(Of XenAPI.Task) = XenAPI.VM.async_destroy(VMNode.ServerNode.Session, VMNode.Machine.MachineRef)

                    'Die Maschine solange listen bis der Task beendet ist, sonst hat der Server schluckauf!
                    Dim Task As New XenTaskListener(VMNode.ServerNode.Server.ID,
                                                    CaptionText,
                                                    Description,
                                                    VMDestroyRef,
                                                    False)

                    Task.Silent = False
                    Task.Start()

                    ' Blocks the UI thread waiting for the task, with 20000 as the limit passed to
                    ' the listener.
                    Task.WaitUntilDone(20000)

                    ' Disks are destroyed one by one, and a failure on one disk does not stop the
                    ' rest. If the task did not report success, neither disks nor the node are
                    ' removed.
                    If Task.TaskStatus = XenAPI.task_status_type.success Then
                        If DeleteDisks Then
                            For Each disk As String In OpaqueRefStorages
                                Try
                                    XenAPI.VDI.destroy(VMNode.ServerNode.Session, disk)
                                Catch ex As Exception
                                End Try
                            Next
                        End If
                        VMNode.Remove()
                    Else
                    End If

                Catch Ex As XenAPI.Failure
                    ' A XenAPI failure shows its short message plus the inner exception's message
                    ' when there is one.
                    MessageBox.Show(Ex.ShortMessage.ToString & vbNewLine & If(Ex.InnerException IsNot Nothing, Ex.InnerException.Message, String.Empty), "VM löschen", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Catch Ex As Exception
                    MessageBox.Show(Ex.Message, "VM löschen", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End Try
            End If
        End If
    End Sub

    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        AdvTree1.Nodes.Clear()
        AdvTree1.DragDropEnabled = True

        ' The handler must be attached before the menu is first opened, and GetPowerStates builds
        ' the entries it indexes; both happen once here.
        AddHandler Me.Menu_Menu_VirtaulMachine_PowerState.PopupOpen, AddressOf SwitchPowerState_PopupOpen
        GetPowerStates(Menu_Menu_VirtaulMachine_PowerState)
    End Sub

    Private Sub AdvTree1_SelectionChanged(sender As System.Object, e As System.EventArgs) Handles AdvTree1.SelectionChanged
        RaiseEvent SelectionChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Puts the selected pool node into in-place edit; AdvTree1_AfterCellEdit then sends the new
    ''' name to the server.
    ''' </summary>
    Private Sub btnPoolRename_Click(sender As System.Object, e As System.EventArgs) Handles btnPoolRename.Click
        If Not Me.AdvTree1.SelectedNode Is Nothing Then
            If TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenPoolNode Then
                Dim PoolNode As XENBrowser.XenPoolNode = CType(Me.AdvTree1.SelectedNode, XENBrowser.XenPoolNode)

                PoolNode.BeginEdit()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts in-place rename of the selected VM; AdvTree1_AfterCellEdit commits it to the server
    ''' and to local storage.
    ''' </summary>
    Private Sub Menu_Menu_VirtaulMachine_Rename_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Menu_VirtaulMachine_Rename.Click
        If Not Me.AdvTree1.SelectedNode Is Nothing Then
            If TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenVMNode Then
                Dim VMNode As XENBrowser.XenVMNode = CType(Me.AdvTree1.SelectedNode, XENBrowser.XenVMNode)

                VMNode.BeginEdit()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts in-place rename of the selected server node; AdvTree1_AfterCellEdit commits it with
    ''' Host.set_name_label.
    ''' </summary>
    Private Sub ButtonItem1_Click(sender As System.Object, e As System.EventArgs) Handles Menu_XENServer_Rename.Click
        If Not Me.AdvTree1.SelectedNode Is Nothing Then
            If TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenServerNode Then
                Dim ServerNode As XENBrowser.XenServerNode = CType(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)

                ServerNode.BeginEdit()
            End If
        End If
    End Sub

    Private Sub AdvTree1_Click(sender As System.Object, e As System.EventArgs) Handles AdvTree1.Click

    End Sub

    Private Sub Menu_Global_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Global_Refresh.Click

    End Sub

    Private Sub Menu_VirtaulMachine_Click(sender As System.Object, e As System.EventArgs) Handles Menu_VirtaulMachine.Click

    End Sub

    ''' <summary>
    ''' Removes a host from its pool. The host record is read fresh. The pool master is refused, and
    ''' so is a host that is still enabled; only after confirmation are the host's VMs reset and the
    ''' host evacuated and destroyed. Messages use the clicked item's text as caption.
    ''' </summary>
    Private Sub Menu_XENServer_RemoveFromPool_Click(sender As System.Object, e As System.EventArgs) Handles Menu_XENServer_RemoveFromPool.Click
        If Not Me.AdvTree1.SelectedNode Is Nothing Then
            If TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenServerNode Then
                Dim Server As XENBrowser.XenServerNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)

                If Not Server Is Nothing Then
                    Dim Host As XenAPI.Host = XenAPI.Host.get_record(Server.Server.Session, Server.Host.opaque_ref)

                    ' A host is the master when its ref equals the master ref stored in the pool
                    ' record of its pool node.
                    If Host.opaque_ref = Server.PoolNode.Pool.master.opaque_ref Then
                        MessageBox.Show("Der Server '" & Host.name_label & "' kann nicht entfernt werden." & vbNewLine & vbNewLine &
                                        "Der Server ist Masterserver des Pools '" & Server.PoolNode.Text & "'.",
                                        TryCast(sender, ButtonItem).Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                        Try
                            If Not Host.enabled Then
                                If MessageBox.Show("Soll der Server '" & Host.name_label & "' wirklich aus dem Pool '" & Server.PoolNode.Text & "' entfernt werden?",
                                                   TryCast(sender, ButtonItem).Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                                    'Alle VMs auf heruntergefahren setzen
                                    For Each vm As XENBrowser.XenVMNode In Server.Nodes
                                        XenAPI.VM.power_state_reset(Server.Server.Session, vm.Machine.MachineRef)
                                    Next

                                    XenAPI.Host.evacuate(Server.Server.Session, Host.opaque_ref)
                                    XenAPI.Host.destroy(Server.Server.Session, Host.opaque_ref)

                                    Server.Remove()
                                End If
                            Else
                                MessageBox.Show("Der Server '" & Host.name_label & "' kann nicht entfernt werden." & vbNewLine & vbNewLine &
                                                "Der Server ist aktiviert.",
                                                TryCast(sender, ButtonItem).Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, TryCast(sender, ButtonItem).Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Public entry for starting a backup task from outside. It acts only when a VM node is
    ''' selected and then goes through the same RequestNewTask path as the menu.
    ''' </summary>
    Public Sub NewBackup(sender As Object, e As System.EventArgs)
        If Not Me.AdvTree1.SelectedNode Is Nothing Then
            If TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenVMNode Then
                Me.Menu_Menu_VirtaulMachine_NewTask_Click(sender, e)
            End If
        End If
    End Sub

    Private Sub Menu_XENPoolProperties_Click(sender As System.Object, e As System.EventArgs) Handles Menu_XENPoolProperties.Click
        Dim Pool As XENBrowser.XenPoolNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenPoolNode)
        If Pool IsNot Nothing Then
            ' Shows the property view for the selected pool node.
            Xen.Backup.DisplayTool.ShowPoolProperties(Pool)
        End If
    End Sub

    ''' <summary>
    ''' Places all VMs of a connection under MasterNode, which is either a server node or a pool
    ''' node. A pool node is resolved to its connecting server node for session and data. Snapshots
    ''' and Templates containers are added first and hidden again when they stay empty.
    ''' </summary>
    Public Sub GetVMMachines(ByVal MasterNode As Node)
        'Reihnfolge LoadServers->GetStorages->GetVMMachines->GetVMTasks
        'Start der Virtuellen Maschinenanbindung

        'Node Check
        Dim ServerNode As XENBrowser.XenServerNode = Nothing
        If TypeOf MasterNode Is XENBrowser.XenServerNode Then
            ServerNode = CType(MasterNode, XENBrowser.XenServerNode)
        ElseIf TypeOf MasterNode Is XENBrowser.XenPoolNode Then
            ServerNode = CType(MasterNode, XENBrowser.XenPoolNode).ServerNode
        End If
        If ServerNode Is Nothing Then
            Return
        End If

        ' Reads the machine list of the connection's server; each entry becomes one VM node.
        Dim VM As New Xen.Backup.XENMachines(ServerNode.Server, False)
        Dim Snaps As New XENBrowser.XenContainerNode(XENBrowser.XenContainerNode.XenContainerType.Snapshots)
        MasterNode.Nodes.Add(Snaps)
        Dim Templates As New XENBrowser.XenContainerNode(XENBrowser.XenContainerNode.XenContainerType.Templates)
        MasterNode.Nodes.Add(Templates)

        For i As Integer = 0 To VM.Count - 1
            Dim VMNode As New XENBrowser.XenVMNode(ServerNode, VM(i))
            VMNode.DragDropEnabled = True
            VMNode.Update()


            'VM ordnen
            If Not VM.Item(i).MachineInfo.resident_on.opaque_ref = "OpaqueRef:NULL" Then
                Dim Z As String = XenAPI.Host.get_uuid(ServerNode.Session, VM.Item(i).MachineInfo.resident_on.opaque_ref)
                For Each tn In MasterNode.Nodes
                    If TypeOf tn Is XENBrowser.XenServerNode Then
                        Dim tX As XENBrowser.XenServerNode = CType(tn, XENBrowser.XenServerNode)
                        If (tX.Host.uuid = Z) Then
                            tX.Nodes.Add(VMNode)
                            Exit For
                        End If
                    End If
                Next

            Else
            End If
            ' The stored name of every VM is updated on each load, keyed by uuid.
            MainApp.XenDataTool.UpdateVMName(VM(i).MachineInfo.uuid, VM(i).MachineInfo.name_label)


            ' VMs not placed under a host go by kind: snapshots into Snapshots with dragging
            ' disabled, templates into Templates, and all others directly under MasterNode.
            ' Example: in a pool with hosts A and B, VM1 running on A goes under A, halted VM2
            ' under the pool and a snapshot into Snapshots. On a single server there are no host
            ' nodes, so running VMs also land directly under MasterNode.
            If VMNode.Parent Is Nothing Then
                If VMNode.Machine.MachineInfo.is_a_snapshot Then

                    VMNode.DragDropEnabled = False
                    Snaps.Nodes.Add(VMNode)

                Else
                    If VMNode.Machine.MachineInfo.is_a_template Then
                        Templates.Nodes.Add(VMNode)
                    Else
                        MasterNode.Nodes.Add(VMNode)
                    End If
                End If
            End If

        Next

        Templates.Visible = Templates.HasChildNodes
        Snaps.Visible = Snaps.HasChildNodes

        MasterNode.Expand()
    End Sub

    ''' <summary>
    ''' Adds a Storages container under the server node and fills it with one node per storage
    ''' repository attached to this host. It walks every PBD of the session and fetches each record
    ''' and SR one by one. A failing PBD is skipped, and the container is sorted in Finally even
    ''' when listing fails.
    ''' </summary>
    Public Sub GetStorages(ByVal ServerNode As XENBrowser.XenServerNode)
        Dim Session As XenAPI.Session = ServerNode.Session
        Dim SNodes As New XENBrowser.XenContainerNode(XENBrowser.XenContainerNode.XenContainerType.Storages)
        ServerNode.Nodes.Add(SNodes)


        Try

            Dim data As List(Of XenAPI.XenRef(Of XenAPI.PBD)) = XenAPI.PBD.get_all(Session)

            For Each Item As XenAPI.XenRef(Of XenAPI.PBD) In data
                Dim PBD As XenAPI.PBD = XenAPI.PBD.get_record(Session, Item.opaque_ref)

                Try
                    If PBD.currently_attached Then
                        ' Only PBDs that are currently attached and belong to this server node's
                        ' host are shown; PBDs of other pool members are skipped.
                        If PBD.host.opaque_ref = ServerNode.Host.opaque_ref Then
                            Dim SRRef As XenAPI.XenRef(Of XenAPI.SR) = XenAPI.PBD.get_SR(Session, Item.opaque_ref)
                            Dim x As XenAPI.SR = XenAPI.SR.get_record(Session, SRRef.opaque_ref)

                            Dim SN As New XENBrowser.XENSRNode(ServerNode, x)
                            SN.DragDropEnabled = False
                            SNodes.Nodes.Add(SN)
                        Else
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        Finally
            SNodes.Nodes.Sort()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the host, pool and VM nodes below a server connection. In refresh mode the pool
    ''' node is rebuilt, because after the first load the pool's hosts and VMs sit under the pool
    ''' node and not under the hidden master. Any exception is shown to the user and the result
    ''' stays False. The Finally block still expands the master, resumes layout and restores the
    ''' merged state.
    ''' </summary>
    Private Function GetHosts(ByVal Master As XENBrowser.XenServerNode, ByVal RefreshMode As Boolean) As Object
        'Neue Variante mit Merger!

        Dim Result As Boolean

        Dim MergedNode As Node
        ' On a first load the connecting server node is rebuilt. In refresh mode a pool's hosts
        ' and VMs live under the pool node, so that node is cleared and rebuilt instead.
        If RefreshMode Then
            If Not Master.PoolNode Is Nothing Then
                MergedNode = Master.PoolNode
            Else
                MergedNode = Master
            End If
        Else
            MergedNode = Master
        End If

        'Alle Maschinen löschen und neu erstellen
        Dim Merger As New XenTreeMerger
        ' Merge is called on the node before its children are cleared, and Restore on the same
        ' node in Finally, so it is paired even when the rebuild fails.
        Merger.Merge(MergedNode)

        Dim PoolServers As String = String.Empty

        ' The stored list of known hosts is reset first and refilled per pool member below, so it
        ' reflects this load only.
        MainApp.XenDataTool.ResetKnownHosts(Master.ID)

        Master.TreeControl.SuspendLayout()

        Try
            Dim hStartParent As Node = Nothing
            ' Clearing also removes the placeholder added by LoadRoot.
            MergedNode.Nodes.Clear()

            'Liste von Pools oder des einen Hosts nach ID erstellen
            Dim Pools As Dictionary(Of XenAPI.XenRef(Of XenAPI.Pool), XenAPI.Pool) = XenAPI.Pool.get_all_records(Master.Session)

            For Each tPool As KeyValuePair(Of XenAPI.XenRef(Of XenAPI.Pool), XenAPI.Pool) In Pools
                Dim Pool As XenAPI.Pool = tPool.Value
                ' All hosts visible through this session are listed for each pool record.
                Dim Hosts As Dictionary(Of XenAPI.XenRef(Of XenAPI.Host), XenAPI.Host) = XenAPI.Host.get_all_records(Master.Session)

                ' One unnamed pool with one host is shown as a plain server: hosts and VMs go
                ' straight under Master and no pool node is made. A named pool, or more than one
                ' host, gets a pool node.
                If Pool.name_label = Nothing And Pools.Count = 1 And Hosts.Count = 1 Then
                    'Single Server auf Pool gemoded!
                    hStartParent = Master
                Else
                    'Normaler Pool
                    Dim PoolNode As XENBrowser.XenPoolNode
                    ' In refresh mode the existing pool node is reused with its text and pool
                    ' record, so the node already in the root stays in place.
                    If TypeOf MergedNode Is XENBrowser.XenPoolNode Then
                        PoolNode = CType(MergedNode, XENBrowser.XenPoolNode)
                    Else
                        PoolNode = New XENBrowser.XenPoolNode(Master)
                        PoolNode.Image = My.Resources.server_connection
                        PoolNode.Pool = Pool
                        PoolNode.Text = IIf(Pool.name_label = String.Empty, "Unbenannter Pool", Pool.name_label)
                    End If
                    hStartParent = PoolNode

                    'Pool mit Master verbinden
                    Master.PoolNode = PoolNode
                    Master.IsPool = True

                    ' The connection's display name follows the pool name and is also written to
                    ' storage.
                    If Not Master.Text = PoolNode.Text Then
                        MainApp.XenDataTool.SetServerDisplayName(Master.Server.ID, PoolNode.Text)
                        Master.Text = PoolNode.Text
                    End If
                End If

                For Each tHost As KeyValuePair(Of XenAPI.XenRef(Of XenAPI.Host), XenAPI.Host) In Hosts
                    Dim HostInfo As XenAPI.Host = tHost.Value

                    ' In a pool, each host gets its own server node sharing the connection's
                    ' stored server, with Host, PoolNode and Enabled set from the host record. The
                    ' pool's host list text collects "address <name>; " per host.
                    If TypeOf hStartParent Is XENBrowser.XenPoolNode Then
                        Dim SN As New XENBrowser.XenServerNode(Master.Server)

                        PoolServers &= HostInfo.address & " <" & HostInfo.name_label & ">; "
                        MainApp.XenDataTool.UpdateKnownHosts(Master.ID, HostInfo)

                        'Arg, Register kann durch sonstwas(.NET Update) leer sein (HOSTREF:Null)
                        If HostInfo.opaque_ref = String.Empty Then
                            HostInfo.opaque_ref = tHost.Key.opaque_ref
                        End If

                        SN.Text = HostInfo.name_label
                        SN.Image = My.Resources.server_to_client
                        SN.PoolNode = Master.PoolNode
                        SN.Host = HostInfo
                        SN.IsPool = False
                        SN.Enabled = HostInfo.enabled

                        hStartParent.Nodes.Add(SN)

                        'Master Server suchen
                        If Pool.master.opaque_ref = HostInfo.opaque_ref Then
                            If Not Master.TreeControl Is Nothing Then
                                Dim X As New DevComponents.DotNetBar.ElementStyle
                                X.Font = New System.Drawing.Font(Master.TreeControl.Font, System.Drawing.FontStyle.Bold)
                                SN.Style = X
                            Else
                                Dim Y As New DevComponents.DotNetBar.ElementStyle
                                Y.Font = New System.Drawing.Font(Me.Font, Drawing.FontStyle.Bold)
                                SN.Style = Y
                            End If

                            'Hauptserver übernehmen
                            Master.Host = HostInfo
                        End If
                        ' Pool members are done here; the code below only handles the
                        ' single-server case.
                        Continue For
                    End If

                    ' Single server: a changed host name is saved as the display name when the
                    ' server has a stored ID, the root's children are re-sorted, and Master takes
                    ' the host's name and record.
                    If Not Master.Text = HostInfo.name_label Then
                        If Master.Server.ID > 0 Then
                            MainApp.XenDataTool.SetServerDisplayName(Master.Server.ID, HostInfo.name_label)
                        End If
                        Master.Parent.Nodes.Sort()
                    End If

                    If HostInfo.opaque_ref = String.Empty Then
                        HostInfo.opaque_ref = tHost.Key.opaque_ref
                    End If

                    Master.Text = HostInfo.name_label
                    Master.Host = HostInfo
                Next

                ' Hosts are sorted and added before VMs are loaded, because GetVMMachines finds
                ' resident hosts among these children.
                hStartParent.Nodes.Sort()
                'Alle virtuellen Maschinen anzeigen
                Me.GetVMMachines(hStartParent)
            Next

            ' The stored pool server text is written only when it differs from the current one.
            If Not Master.Server.PoolServers = PoolServers Then
                MainApp.XenDataTool.SetServerPoolServers(Master.Server.ID, PoolServers)
            End If
            ' True only when every pool was processed; any exception is shown with the
            ' connection's name as caption and leaves False.
            Result = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, Master.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

            Master.Expand()

            If Not Master.TreeControl Is Nothing Then
                Master.TreeControl.ResumeLayout()
            End If

            Merger.Restore(MergedNode)
        End Try

        ' Only after a first load: a pool node is added to the root, the connecting server node is
        ' hidden, and the pool node is selected. A single server only re-sorts the root. Refresh
        ' mode skips this because the pool node is already in place.
        If RefreshMode = False Then
            If Master.PoolNode Is Nothing Then
                XenRootNode.Nodes.Sort()
            Else
                XenRootNode.Nodes.Add(Master.PoolNode, eTreeAction.Code)
                XenRootNode.Nodes.Sort()

                Master.Visible = False
                AdvTree1.SelectedNode = Master.PoolNode

            End If
        End If

        Return Result

    End Function

    ''' <summary>
    ''' Asks for confirmation with No as default, then resets the selected VM's power state
    ''' synchronously; XenAPI failures are shown with their own caption.
    ''' </summary>
    Private Sub ResetPowerState(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim VMNode As XENBrowser.XenVMNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenVMNode)

        If Not VMNode Is Nothing Then
            If MessageBox.Show("Soll der Status der gewählten Maschine (" & VMNode.Text & ") wirklich zurückgesetzt werden?", "PowerState zurücksetzen", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Try
                    XenAPI.VM.power_state_reset(VMNode.ServerNode.Session, VMNode.Machine.MachineRef)
                Catch xe As XenAPI.Failure
                    Xen.Backup.DisplayTool.ShowXenError(xe, "PowerStats zurücksetzen")
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Target of the reset entry in the power-state menu. After confirmation it runs a synchronous
    ''' clean reboot, without a task listener, so the UI waits for the call to return.
    ''' </summary>
    Private Sub RebootMachine(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim VMNode As XENBrowser.XenVMNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenVMNode)

        If Not VMNode Is Nothing Then
            If MessageBox.Show("Soll die gewählten Maschine (" & VMNode.Text & ") wirklich neu gestartet werden?", "Neustart", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Try
                    XenAPI.VM.clean_reboot(VMNode.ServerNode.Session, VMNode.Machine.MachineRef)
                Catch xe As XenAPI.Failure
                    Xen.Backup.DisplayTool.ShowXenError(xe, "Neustart")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disconnects a pool. After a successful logout it clears the connecting server node's
    ''' children, removes the pool node and unlinks it. The server node becomes visible again and is
    ''' selected even when logout fails. It has no placeholder afterwards, so reconnecting goes
    ''' through the Connect menu.
    ''' </summary>
    Private Sub ButtonItem2_Click(sender As System.Object, e As System.EventArgs) Handles ButtonItem2.Click
        If Not Me.AdvTree1.SelectedNode Is Nothing Then
            Dim Pool As XENBrowser.XenPoolNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenPoolNode)

            If Not Pool Is Nothing Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                Dim Server As XENBrowser.XenServerNode = FindMasterOfPool(Pool)

                If Not Server Is Nothing Then
                    If Server.LoggedIn Then
                        If Server.Logout Then
                            Server.Nodes.Clear()

                            Pool.Remove()
                            Server.PoolNode = Nothing
                        End If
                    End If
                    Server.Visible = True
                    Me.AdvTree1.SelectedNode = Server
                    Me.AdvTree1.SelectedNode.EnsureVisible()
                    Me.XenRootNode.Nodes.Sort()
                End If

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the hidden connecting server node of a pool. Only direct children of the root are
    ''' scanned, which is where it stays after GetHosts hides it; the comparison is by node
    ''' reference.
    ''' </summary>
    Private Function FindMasterOfPool(ByVal Pool As XENBrowser.XenPoolNode) As XENBrowser.XenServerNode
        For Each obj In XenRootNode.Nodes
            If TypeOf obj Is XENBrowser.XenServerNode Then
                Dim Node As XENBrowser.XenServerNode = TryCast(obj, XENBrowser.XenServerNode)

                If Not Node.PoolNode Is Nothing Then
                    If Node.PoolNode.Equals(Pool) Then
                        Return Node
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Refreshes a pool through its connecting server node; with a pool link present, GetHosts in
    ''' refresh mode rebuilds the pool node in place.
    ''' </summary>
    Private Sub ButtonItem3_Click(sender As System.Object, e As System.EventArgs) Handles ButtonItem3.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            If Not Me.AdvTree1.SelectedNode Is Nothing Then
                If TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenPoolNode Then
                    Dim Server As XENBrowser.XenServerNode = Me.FindMasterOfPool(TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenPoolNode))
                    If Not Server Is Nothing Then
                        If Not Server Is Nothing Then
                            GetHosts(Server, True)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Reboots the selected host after one or two confirmations. A first warning appears when any
    ''' VMs are resident, and No there cancels. The async reboot is not followed by a task listener.
    ''' Any exception shows its message.
    ''' </summary>
    Private Sub ButtonItem4_Click(sender As System.Object, e As System.EventArgs) Handles Menu_XENServerRestartServer.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            Dim Server As XENBrowser.XenServerNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)
            Dim VMList As List(Of XenAPI.XenRef(Of XenAPI.VM)) = XenAPI.Host.get_resident_VMs(Server.Session, Server.Host.opaque_ref)

            If VMList.Count > 0 Then
                If MsgBox("Achtung!" & vbNewLine & "Auf diesem Server sind noch " & VMList.Count & " Maschinen gestartet!!" & vbNewLine & "Diese werden ebenfalls neu gestartet!" & vbNewLine & vbNewLine & "Möchten Sie den Server '" & Server.Text & "' dennoch neu starten?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Critical, "Virtuelle Maschinen laufen!") = MsgBoxResult.No Then
                    Return
                End If
            End If

            If MsgBox("Server '" & Server.Text & "' wirklich neu starten?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "XenServer neu starten") = MsgBoxResult.Yes Then
                XenAPI.Host.async_reboot(Server.Server.Session, Server.Host.opaque_ref)
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens a full-screen remote desktop session to the VM's first IP with the system's mstsc.exe.
    ''' The path is built from the parent of the system directory, and /v names the target and /f
    ''' requests full screen.
    ''' </summary>
    Private Sub Menu_XENServerRDP_Click(sender As System.Object, e As System.EventArgs) Handles Menu_XENServerRDP.Click
        If Not Me.AdvTree1.SelectedNode Is Nothing Then
            If TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenVMNode Then

                Dim VM As XENBrowser.XenVMNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenVMNode)

                ' The first IP must parse as an address; otherwise a "no IP found" message is
                ' shown instead of starting the client.
                If VM.IPList.Count > 0 AndAlso System.Net.IPAddress.TryParse(CStr(VM.IPList.Item(0)), Nothing) Then
                    Dim RunFCT As New Process

                    RunFCT.StartInfo.FileName = Path.GetDirectoryName(Environment.SystemDirectory) & "\system32\mstsc.exe"
                    RunFCT.StartInfo.Arguments = "/v:" & VM.IPList.Item(0) & " /f"
                    RunFCT.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    RunFCT.Start()
                Else
                    MsgBox("Es konnte keine IP Adresse ermittelt werden!", MsgBoxStyle.Exclamation)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Downloads the state database over SSH for the selected server, or for a pool's connecting
    ''' server. The result is not acted on, and exceptions are swallowed.
    ''' </summary>
    Private Sub ButtonItem4_Click_1(sender As System.Object, e As System.EventArgs) Handles ButtonItem4.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            Dim Server As XENBrowser.XenServerNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)
            If TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenPoolNode Then Server = CType(Me.AdvTree1.SelectedNode, XENBrowser.XenPoolNode).ServerNode

            If SSHTool.DownloadStateDB(Server.Server) Then
            End If

        Catch ex As Exception
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub ButtonItem5_Click(sender As System.Object, e As System.EventArgs) Handles ButtonItem5.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            ' Select Case True picks the first matching node type: a server shows its own free
            ' space, and a pool uses its connecting server.
            Select Case True
                Case TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenServerNode
                    Dim Server As XENBrowser.XenServerNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)
                    SSHTool.ShowFreeSize(Server.Server)
                Case TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenPoolNode
                    Dim Pool As XENBrowser.XenPoolNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenPoolNode)
                    SSHTool.ShowFreeSize(Pool.ServerNode.Server)
            End Select

        Catch ex As Exception
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Uploads a saved state database after a warning that settings are lost and the host restarts.
    ''' When the upload fails and a restore response text exists, no message is shown; when the text
    ''' is empty, a generic error is shown. sender.text is resolved at run time.
    ''' </summary>
    Private Sub ButtonItem6_Click(sender As System.Object, e As System.EventArgs) Handles ButtonItem6.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            Dim Server As XENBrowser.XenServerNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)
            If TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenPoolNode Then Server = CType(Me.AdvTree1.SelectedNode, XENBrowser.XenPoolNode).ServerNode

            If MessageBox.Show("Warnung:" & vbNewLine &
                           "Die komplette Datenbank des XenServers bzw. des Pools wird wiederhergestellt." & vbNewLine &
                           "Sämtliche Einstellungen gehen verloren und der XenServer <" & Server.Text & "> wird automatisch neu gestartet." & vbNewLine & vbNewLine &
                           "Möchten Sie wirklich fortfahren?", sender.text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                If SSHTool.UploadStateDB(Server.Server) Then
                    MessageBox.Show("Die Rücksicherung der Datenbank war erfolgreich, der XenServer startet in wenigen Sekunden neu.", sender.text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    If SSHTool.LastRestoreResponse <> String.Empty Then
                        'Keine Fehlermeldungund bei Pool möglich, nur bei .bak!
                    Else
                        MessageBox.Show("Es ist ein unbekannter Fehler bei der Rücksicherung aufgetreten.", sender.text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            End If

        Catch ex As Exception
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try

    End Sub

    Private Sub ContextMenuBar1_ItemClick(sender As System.Object, e As System.EventArgs) Handles ContextMenuBar1.ItemClick

    End Sub

    ''' <summary>
    ''' Raises RequestNewTaskServer for a selected server node; other selections are ignored.
    ''' </summary>
    Private Sub ButtonItem1_Click_1(sender As System.Object, e As System.EventArgs) Handles Menu_Menu_Server_NewTask.Click
        If Not Me.AdvTree1.SelectedNode Is Nothing Then
            Dim RServer As XENBrowser.XenServerNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)
            If Not RServer Is Nothing Then
                RaiseEvent RequestNewTaskServer(RServer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises RequestNewTaskPool for a selected pool node; other selections are ignored.
    ''' </summary>
    Private Sub ButtonItem7_Click(sender As System.Object, e As System.EventArgs) Handles Menu_Menu_Pool_NewTask.Click
        If Not Me.AdvTree1.SelectedNode Is Nothing Then
            Dim RPool As XENBrowser.XenPoolNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenPoolNode)
            If Not RPool Is Nothing Then
                RaiseEvent RequestNewTaskPool(RPool)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forced variant of the database upload: after a warning that services restart,
    ''' UploadStateDB_Force is called, and on failure the restore response text is shown when there
    ''' is one.
    ''' </summary>
    Private Sub ButtonItem1_Click_2(sender As System.Object, e As System.EventArgs) Handles ButtonItem1.Click
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try
            Dim Server As XENBrowser.XenServerNode = TryCast(Me.AdvTree1.SelectedNode, XENBrowser.XenServerNode)
            If TypeOf Me.AdvTree1.SelectedNode Is XENBrowser.XenPoolNode Then Server = CType(Me.AdvTree1.SelectedNode, XENBrowser.XenPoolNode).ServerNode

            If MessageBox.Show("Warnung:" & vbNewLine &
                           "Die komplette Datenbank des XenServers bzw. des Pools wird überschrieben." & vbNewLine &
                           "Sämtliche Einstellungen gehen verloren und die XenServer Dienste von <" & Server.Text & "> werden automatisch neu gestartet." & vbNewLine & vbNewLine &
                           "Möchten Sie wirklich fortfahren?", sender.text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                If SSHTool.UploadStateDB_Force(Server.Server) Then
                    MessageBox.Show("Die Rücksicherung der Datenbank war erfolgreich, die Dienste wurden neu gestartet.", sender.text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    If SSHTool.LastRestoreResponse <> String.Empty Then
                        MessageBox.Show(SSHTool.LastRestoreResponse, sender.text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        MessageBox.Show("Es ist ein unbekannter Fehler bei der Rücksicherung aufgetreten.", sender.text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            End If

        Catch ex As Exception
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub XENBrowserControl_HandleDestroyed(sender As Object, e As System.EventArgs) Handles Me.HandleDestroyed
        ' When the control's window handle is destroyed, every server node in the tree is shut
        ' down.
        Me.CleanUp(Me.AdvTree1.Nodes)
    End Sub

    ''' <summary>
    ''' Walks all nodes recursively, including hidden connection nodes and pool members. For each
    ''' server node it stops and drops its event listener, then logs out when logged in. Errors are
    ''' ignored per step, so one failing node does not stop the rest.
    ''' </summary>
    Private Sub CleanUp(ByVal BaseNodes As NodeCollection)
        For Each N As Node In BaseNodes
            If TypeOf N Is XENBrowser.XenServerNode Then
                Dim xN As XENBrowser.XenServerNode = CType(N, XENBrowser.XenServerNode)

                Try
                    If Not xN.EventManager Is Nothing Then
                        xN.EventManager.StopListener()
                        xN.EventManager = Nothing
                    End If
                Catch ex As Exception
                End Try

                If xN.LoggedIn Then
                    Try
                        xN.Logout()
                    Catch ex As Exception
                    End Try
                End If
            End If
            Me.CleanUp(N.Nodes)
        Next
    End Sub

End Class
