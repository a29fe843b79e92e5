' Tree nodes for a Xen browser: folder nodes for snapshots, templates and storages, pool nodes,
' server nodes and storage repository nodes. XenServerNode wraps one Xen.Backup.XENServer
' connection. Login connects it and can attach an XenEventManager, whose host, pool and VM events
' are handled here. Each handler moves onto the UI thread of the parent XENBrowserControl, fetches
' the changed record through XenAPI, and updates the matching node's caption, sort order and
' cached record. Logout closes both the server session and the event manager's session, and it
' also runs when the node is disposed.
Imports DevComponents.AdvTree
Imports XenAPI

Namespace XENBrowser
Public Class XenContainerNode : Inherits Node
    ''' <summary>
    ''' Set only by the constructor; the property exposes it read-only.
    ''' </summary>
    Private _ContainerType As XenContainerType = XenContainerType.Unknown
    Public Enum XenContainerType
        Unknown
        Snapshots
        Templates
        Storages
    End Enum
    Public ReadOnly Property ContainerType() As XenContainerType
        Get
            Return _ContainerType
        End Get
    End Property
    Public Sub New(ByVal ContainerType As XenContainerType)
        _ContainerType = ContainerType
        ' Chooses the caption from the type; Unknown or any other unlisted value shows "???".
        Select Case Me.ContainerType
            Case XenContainerType.Snapshots
                Me.Text = "Snapshots"
            Case XenContainerType.Templates
                Me.Text = "Templates"
            Case XenContainerType.Storages
                Me.Text = "Storages"
            Case Else
                Me.Text = "???"
        End Select
        ' Folder icon that switches to the open variant while the node is expanded.
        Me.Image = My.Resources.folder
        Me.ImageExpanded = My.Resources.folder_open
    End Sub
End Class
Public Class XenPoolNode : Inherits Node
    ''' <summary>
    ''' Replaced with a freshly fetched record by XenServerNode's PoolChanged handler.
    ''' </summary>
    Private _Pool As Pool
    Private _ServerNode As XenServerNode
    Public Property Pool() As Pool
        Get
            Return _Pool
        End Get
        Set(ByVal value As Pool)
            _Pool = value
        End Set
    End Property
    Public ReadOnly Property ServerNode() As XenServerNode
        Get
            Return _ServerNode
        End Get
    End Property
    Public Sub New(ByVal ServerNode As XenServerNode)
        _ServerNode = ServerNode
    End Sub
    Private Sub XenPoolNode_NodeMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.NodeMouseDown

    End Sub

End Class

Public Class XenServerNode : Inherits Node
    ''' <summary>
    ''' Declared WithEvents so the Connected and Disconnected handlers below bind to whatever
    ''' instance is assigned.
    ''' </summary>
    Private WithEvents _Server As Xen.Backup.XENServer
    Private _Host As Host
    ''' <summary>
    ''' Set by GetMasterHost; False means a standalone host rather than a pool.
    ''' </summary>
    Private _IsPool As Boolean
    Private _PoolNode As XenPoolNode
    ''' <summary>
    ''' Each delegate matches one event handler's signature so that the handler can pass itself to
    ''' Control.Invoke when it is raised off the UI thread.
    ''' </summary>
    Public Delegate Sub EventManager_VMTaskChangedDelegate(ByVal XenEvent As Proxy_Event, ByVal dic As CookComputing.XmlRpc.XmlRpcStruct)
    Public Delegate Sub EventManager_VMChangedDelegate(ByVal XenEvent As Proxy_Event)
    Public Delegate Sub EventManager_PoolChangedDelegate(ByVal XenEvent As Proxy_Event)
    Public Delegate Sub EventManager_HostChangedDelegate(ByVal XenEvent As Proxy_Event)

    Public Property Server() As Xen.Backup.XENServer
        Get
            Return _Server
        End Get
        Set(ByVal value As Xen.Backup.XENServer)
            _Server = value
        End Set
    End Property
    Public Property Host() As Host
        Get
            Return _Host
        End Get
        Set(ByVal value As Host)
            _Host = value
        End Set
    End Property
    Public Property IsPool() As Boolean
        Get
            Return _IsPool
        End Get
        Set(ByVal value As Boolean)
            _IsPool = value
        End Set
    End Property
    Public Property PoolNode() As XenPoolNode
        Get
            Return _PoolNode
        End Get
        Set(ByVal value As XenPoolNode)
            _PoolNode = value
        End Set
    End Property
    ''' <summary>
    ''' ID and Session read straight through to the wrapped server, which the constructor sets.
    ''' </summary>
    Public ReadOnly Property ID() As Integer
        Get
            Return _Server.ID
        End Get
    End Property
    Public ReadOnly Property Session() As Session
        Get
            Return _Server.Session
        End Get
    End Property
    Public ReadOnly Property LoggedIn() As Boolean
        Get
            Return Me.Server.LoggedIn
        End Get
    End Property

    ''' <summary>
    ''' Because it is WithEvents, assigning a new manager rebinds the Handles clauses below, and
    ''' setting it to Nothing unhooks them.
    ''' </summary>
    Friend WithEvents EventManager As XenEventManager
    ''' <summary>
    ''' Replaces any current manager with a new one bound to this node, then applies the listening
    ''' flag.
    ''' </summary>
    Public Sub InitEventManager(ByVal ListenState As Boolean)
        Me.EventManager = Nothing
        Me.EventManager = New XenEventManager(Me)
        EventManager.Listening = ListenState
    End Sub

    Public Sub Update()
        UpdateServerNode(Me)
    End Sub

    ''' <summary>
    ''' Returns False only when the server was not logged in and its Login failed. The event manager
    ''' is created only when requested and none exists yet; errors while creating it are swallowed,
    ''' so the result is still True.
    ''' </summary>
    Public Function Login(ByVal UseEventManager As Boolean) As Boolean
        If Not _Server.LoggedIn Then
            If Not _Server.Login Then Return False
        End If
        Try
            If UseEventManager Then
                If EventManager Is Nothing Then
                    InitEventManager(True)
                End If
            End If
        Catch ex As Exception

        Finally

        End Try
        Return True
    End Function

    ''' <summary>
    ''' Marks the server interactive before storing it.
    ''' </summary>
    Public Sub New(ByVal Server As Xen.Backup.XENServer)
        Server.Interactive = True
        _Server = Server
    End Sub
    ''' <summary>
    ''' Returns True only if every step finished without an exception. Dropping the manager
    ''' reference lets a later Login(True) create a fresh one.
    ''' </summary>
    Public Function Logout() As Boolean
        Logout = False
        Try
            If _Server.LoggedIn Then
                _Server.Logout()
            End If
            If Not EventManager Is Nothing Then
                If Not EventManager.Session Is Nothing Then EventManager.Session.logout()
                EventManager = Nothing
            End If
            Logout = True
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Disposing the node closes its sessions.
    ''' </summary>
    Private Sub XenServerNode_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Me.Logout()
    End Sub
    ''' <summary>
    ''' Reloads the connection settings of the node's server from the SERVERS row whose ID matches
    ''' Node.ID, and sets the caption to the display name. A null DisplayName becomes an empty
    ''' string. The stored password is decrypted before use. If there is no matching row, nothing
    ''' changes. Exceptions are swallowed, and the Finally block closes the reader and disposes the
    ''' command on every path.
    ''' </summary>
    Public Sub UpdateServerNode(ByRef Node As XenServerNode)
        Dim Command As SQLite.SQLiteCommand = Nothing
        Dim Reader As SQLite.SQLiteDataReader = Nothing
        Try
            ' The single ? placeholder is filled by the one parameter added on the next line.
            Command = New SQLite.SQLiteCommand("SELECT * FROM SERVERS WHERE ID=?", XenDataTool.Connection)
            Command.Parameters.Add("ServerID", DbType.Int32).Value = Node.ID
            ' Opens the shared connection only if needed and leaves it open afterwards.
            If Not XenDataTool.Connection.State = ConnectionState.Open Then XenDataTool.Connection.Open()
            Reader = Command.ExecuteReader
            If Reader.HasRows Then
                Do While Reader.Read
                    Node.Server.ID = Reader.Item("ID")
                    Node.Server.DisplayName = XenDataTool.CheckNull(Reader.Item("DisplayName"), String.Empty)
                    Node.Server.ServerName = Reader.Item("ServerName")
                    Node.Server.ServerPort = Reader.Item("ServerPort")
                    Node.Server.ServerUserName = Reader.Item("ServerUserName")
                    Node.Server.ServerPassword = Xen.Backup.Security.DecryptPassword(Reader.Item("ServerPassword"))
                    Node.Text = Node.Server.DisplayName
                Loop
            End If
            Reader.Close()
            Command.Dispose()
        Catch ex As Exception

        Finally
            If Not Reader Is Nothing Then Reader.Close()
            If Not Command Is Nothing Then Command.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' The tree's parent must be an XENBrowserControl. Off the UI thread the handler re-runs itself
    ''' synchronously through Invoke with the same event. On the UI thread it fetches the host
    ''' record, tags it with its reference, and updates the matching server node. Any error is
    ''' swallowed.
    ''' </summary>
    Private Sub EventManager_HostChanged(ByVal XenEvent As Proxy_Event) Handles EventManager.HostChanged
        Try
            Dim Browser As XENBrowserControl = TreeControl.Parent
            If Browser.InvokeRequired Then
                Dim d As New EventManager_HostChangedDelegate(AddressOf EventManager_HostChanged)
                Browser.Invoke(d, New Object() {XenEvent})
            Else
                Dim tHost As Host
                tHost = XenAPI.Host.get_record(Session, XenEvent.opaqueRef)
                ' The reference is copied onto the record because code elsewhere, such as
                ' XenTreeMerger, keys nodes by Host.opaque_ref.
                tHost.opaque_ref = XenEvent.opaqueRef
                Dim ChangedNode As XenServerNode
                ChangedNode = Browser.GetServerNode(Server, XenEvent.opaqueRef)
                If Not ChangedNode Is Nothing Then
                    ' Renaming and re-sorting the siblings happen only when the label actually
                    ' changed; the record is replaced either way.
                    If Not ChangedNode.Text = tHost.name_label Then
                        ChangedNode.Text = tHost.name_label
                        ChangedNode.Parent.Nodes.Sort()
                    End If
                    ChangedNode.Host = tHost
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as HostChanged, but for the pool node found by the event's reference.
    ''' </summary>
    Private Sub EventManager_PoolChanged(ByVal XenEvent As Proxy_Event) Handles EventManager.PoolChanged
        Try
            Dim Browser As XENBrowserControl = TreeControl.Parent
            If Browser.InvokeRequired Then
                Dim d As New EventManager_PoolChangedDelegate(AddressOf EventManager_PoolChanged)
                Browser.Invoke(d, New Object() {XenEvent})
            Else
                Dim tPool As Pool
                tPool = XenAPI.Pool.get_record(Session, XenEvent.opaqueRef)
                tPool.opaque_ref = XenEvent.opaqueRef
                Dim ChangedNode As XenPoolNode
                ChangedNode = Browser.GetPoolNode(XenEvent.opaqueRef)
                If Not ChangedNode Is Nothing Then
                    If Not ChangedNode.Text = tPool.name_label Then
                        ChangedNode.Text = tPool.name_label
                        ChangedNode.Parent.Nodes.Sort()
                    End If
                    ChangedNode.Pool = tPool
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Browser is read outside the Try so that the Catch block can use it to remove nodes. The node
    ''' is looked up before any API call, so events for VMs not shown in the tree cost no request.
    ''' Only XenAPI Failure exceptions are caught here.
    ''' </summary>
    Private Sub EventManager_VMChanged(ByVal XenEvent As Proxy_Event) Handles EventManager.VMChanged

        Dim Browser As XENBrowserControl = TreeControl.Parent
        Try
            If Browser.InvokeRequired Then
                Dim d As New EventManager_VMChangedDelegate(AddressOf EventManager_VMChanged)
                Browser.Invoke(d, New Object() {XenEvent})
            Else
                Dim ChangedNode As XenVMNode
                ChangedNode = Browser.GetVMNode(XenEvent.opaqueRef)
                If Not ChangedNode Is Nothing Then
                    Dim tVM As VM
                    tVM = XenAPI.VM.get_record(Session, XenEvent.opaqueRef)
                    tVM.opaque_ref = XenEvent.opaqueRef
                    If Not ChangedNode.Text = tVM.name_label Then
                        ChangedNode.Text = tVM.name_label
                        ChangedNode.Parent.Nodes.Sort()
                    End If
                    ' Stores the new record, refreshes the node's own display, then lets
                    ' CheckPosition re-place it in the browser tree.
                    ChangedNode.Machine.MachineInfo = tVM
                    ChangedNode.Update()
                    ChangedNode.CheckPosition(Browser)
                Else

                End If
            End If
        Catch ex As Failure
            ' A Failure saying the object was deleted, or HANDLE_INVALID, means the VM no longer
            ' exists, so its node is removed.
            If ex.Message.Contains("Object has been deleted") Then
                Dim rNode As XenVMNode = Browser.GetVMNode(XenEvent.opaqueRef)
                If Not rNode Is Nothing Then
                    rNode.Remove()
                End If
            End If
            If ex.Message = "HANDLE_INVALID" Then
                Dim rNode As XenVMNode = Browser.GetVMNode(XenEvent.opaqueRef)
                If Not rNode Is Nothing Then
                    rNode.Remove()
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Unlike VMChanged, the node is found by the uuid field carried in the event's struct, while
    ''' the record is still fetched by the event reference. The icon is set from the power state.
    ''' Deletion failures are handled as in VMChanged, and any other exception is swallowed.
    ''' </summary>
    Private Sub EventManager_VMTaskChanged(ByVal XenEvent As Proxy_Event, ByVal dic As CookComputing.XmlRpc.XmlRpcStruct) Handles EventManager.VMTaskChanged
        Dim Browser As XENBrowserControl = TreeControl.Parent
        Try
            If Browser.InvokeRequired Then
                Dim d As New EventManager_VMTaskChangedDelegate(AddressOf EventManager_VMTaskChanged)
                Browser.Invoke(d, New Object() {XenEvent, dic})
            Else
                Dim uuid As String = dic("uuid")
                Dim ChangedNode As XenVMNode
                ChangedNode = Browser.GetVMNodeUUID(dic("uuid"))
                If Not ChangedNode Is Nothing Then
                    Dim tVM As VM
                    tVM = XenAPI.VM.get_record(Session, XenEvent.opaqueRef)
                    tVM.opaque_ref = XenEvent.opaqueRef
                    If Not ChangedNode.Text = tVM.name_label Then
                        ChangedNode.Text = tVM.name_label
                        ChangedNode.Parent.Nodes.Sort()
                    End If
                    ChangedNode.Image = Xen.Backup.DisplayTool.GetStateImage(tVM.power_state)
                    ChangedNode.Machine.MachineInfo = tVM
                    ChangedNode.CheckPosition(Browser)
                Else

                End If
            End If
        Catch ex As Failure
            If ex.Message.Contains("Object has been deleted") Then
                Dim rNode As XenVMNode = Browser.GetVMNode(XenEvent.opaqueRef)
                If Not rNode Is Nothing Then
                    rNode.Remove()
                End If
            End If
            If ex.Message = "HANDLE_INVALID" Then
                Dim rNode As XenVMNode = Browser.GetVMNode(XenEvent.opaqueRef)
                If Not rNode Is Nothing Then
                    rNode.Remove()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a pool record and host list for each pool, then decides IsPool. The connection counts
    ''' as standalone only when the pool's name_label is Nothing or empty (VB treats the two as
    ''' equal), there is exactly one pool and there is exactly one host. For example, one unnamed
    ''' pool with one host gives IsPool False, and the node shows that host's name. A pool named
    ''' Prod with two hosts gives IsPool True, and the node shows the master's name. An exception
    ''' makes the function return False.
    ''' </summary>
    Public Function GetMasterHost() As Boolean
        Try
            Dim Pools As Dictionary(Of XenRef(Of Pool), Pool) = Pool.get_all_records(Session)
            For Each pp As KeyValuePair(Of XenRef(Of Pool), Pool) In Pools
                Dim Pul As Pool = pp.Value
                Dim Hosts As Dictionary(Of XenRef(Of Host), Host) = Host.get_all_records(Session)
                If Pul.name_label = Nothing And Pools.Count = 1 And Hosts.Count = 1 Then
                    IsPool = False
                Else
                    IsPool = True
                End If
                For Each hp As KeyValuePair(Of XenRef(Of Host), Host) In Hosts
                    Dim hs As Host = hp.Value
                    ' Tags each host with its reference so that it can be compared with the pool's
                    ' master reference.
                    hs.opaque_ref = hp.Key.opaque_ref
                    If IsPool Then
                        If Pul.master.opaque_ref = hs.opaque_ref Then
                            Me.Text = hs.name_label
                            Me.Host = hs
                        End If
                    Else
                        Me.Text = hs.name_label
                        Me.Host = hs
                    End If
                Next
            Next
            Return True
        Catch ex As Exception

        End Try
    End Function
    Private Sub _Server_Connected(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Server.Connected

    End Sub
    Private Sub _Server_Disconnected(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Server.Disconnected

    End Sub
End Class
Public Class XENSRNode : Inherits Node
    Private _ServerNode As XenServerNode
    Public ReadOnly Property ServerNode() As XenServerNode
        Get
            Return _ServerNode
        End Get
    End Property
    Public Sub New(ByVal ServerNode As XenServerNode, ByVal SR As SR)
        _ServerNode = ServerNode
        ' The caption is the name plus the type in parentheses, for example "Local storage (lvm)".
        ' CD types and iso get the CD icon, and every other type gets the hard-drive icon.
        Text = SR.name_label & " (" & SR.type.ToString & ")"
        Select Case SR.type
            Case "cd", "dvd"
                Image = My.Resources.Drive_CD_16
            Case "iso"
                Image = My.Resources.Drive_CD_16
            Case "lvm", "lvmoiscsi", "udev"
                Image = My.Resources.Hard_Drive_16
            Case Else
                Image = My.Resources.Hard_Drive_16
        End Select
    End Sub
End Class
End Namespace
