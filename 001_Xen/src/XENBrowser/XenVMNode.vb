Imports Xen.Backup
Imports DevComponents.AdvTree

Namespace XENBrowser

    ''' <summary>
    ''' Custom Node for a VM entry in the Treeview
    ''' </summary>
    ''' <remarks></remarks>
    Public Class XenVMNode
        Inherits DevComponents.AdvTree.Node


#Region " Class Variables "

        Private _Machine As XENMachine
        Private _ServerNode As XENBrowser.XenServerNode

        ' IP Adresses
        Private _IPList As List(Of String)

#End Region

#Region " Properties "

        Public ReadOnly Property Machine() As XENMachine
            Get
                Return Me._Machine
            End Get
        End Property

        Public ReadOnly Property ServerNode() As XenServerNode
            Get
                Return Me._ServerNode
            End Get
        End Property

        ''' <summary>
        ''' Returns the node's own list, so callers that change it change this node's addresses.
        ''' </summary>
        Public ReadOnly Property IPList() As List(Of String)
            Get
                Return Me._IPList
            End Get
        End Property

#End Region

#Region " Constructor "

        ' Constructor
        Public Sub New(ByVal ServerNode As XenServerNode, ByVal Machine As XENMachine)

            ' Created before the guest metrics are read, so IPList is never Nothing, even when
            ' that read fails.
            Me._IPList = New List(Of String)

            _ServerNode = ServerNode
            _Machine = Machine

            ' Search for IP Values of machine
            Try
                ' OpaqueRef:NULL is the XenAPI null reference; a machine without guest metrics has
                ' no record to fetch.
                If Machine.MachineInfo.guest_metrics.opaque_ref <> "OpaqueRef:NULL" Then

                    Dim vm_guest_metric As XenAPI.VM_guest_metrics
                    vm_guest_metric = XenAPI.VM_guest_metrics.get_record(ServerNode.Session, Machine.MachineInfo.guest_metrics.opaque_ref)

                    ' Keys ending in "/ip" hold one address per network device (for example
                    ' "0/ip"); keys such as "0/ipv6/0" do not match and are left out.
                    For Each netKVP As KeyValuePair(Of String, String) In vm_guest_metric.networks
                        If netKVP.Key.EndsWith("/ip") Then
                            If netKVP.Value <> String.Empty Then
                                Me._IPList.Add(netKVP.Value)
                            End If
                        End If
                    Next

                End If

            Catch ex As Exception

            End Try

        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Updates the node text in the treeview
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Update()
            ' Title
            Me.Text = _Machine.DisplayName

            ' Image
            If _Machine.MachineInfo.is_a_snapshot = True Then
                Me.Image = My.Resources.flag_checkered
            ElseIf _Machine.MachineInfo.is_a_template = True Then
                Me.Image = My.Resources.gear_new
            Else
                Me.Image = DisplayTool.GetStateImage(_Machine.PowerState)
            End If


            ' Tag
            Me.Tag = _Machine
        End Sub

        ''' <summary>
        ''' Check the position of the treenode and move it, if necessary
        ''' </summary>
        Public Sub CheckPosition(ByVal b As XENBrowserControl)

            Dim p As XenAPI.VM = Machine.MachineInfo

            'Fetch poolnode of this VM
            Dim DestPoolNode As XenPoolNode = ServerNode.PoolNode

            Dim AimParentNode As Node

            ' Fetch templates and snapshots containers for this server
            Dim SnapshotsContainer, TemplatesContainer As XenContainerNode
            SnapshotsContainer = b.GetContainerNode(_ServerNode.Server, XenContainerNode.XenContainerType.Snapshots)
            TemplatesContainer = b.GetContainerNode(_ServerNode.Server, XenContainerNode.XenContainerType.Templates)

            AimParentNode = Nothing

            ' Special handling for snapshots and templates

            ' Find Parent node for the machine's host
            If DestPoolNode Is Nothing Then
                AimParentNode = ServerNode
            Else
                AimParentNode = ServerNode.PoolNode
            End If

            ' Do not accept XenVMNodes as parent
            Dim ParentCur As Node = Me.Parent
            ' A host node nested below level 1 sits inside a pool; the search starts one level
            ' higher so the sibling hosts are searched too.
            If TypeOf ParentCur Is XenVMNode Then
                ' Nothing
            ElseIf TypeOf ParentCur Is XenServerNode Then
                ' Go up again if its the host's server node
                If CType(ParentCur, XenServerNode).Level > 1 Then
                    ParentCur = ParentCur.Parent
                End If
            End If

            ' Find Parent VM node (VM the snapshot was created from) - opaque ref
            Dim ParentVM As DevComponents.AdvTree.Node = GetVMParentNode(ParentCur, Machine.MachineInfo.resident_on.opaque_ref)

            ' When no host node matches, the node stays where it is.
            If ParentVM IsNot Nothing Then
                ' Valid Parent found

                ' IF the current parent does not match the desired one
                If Me.Parent.Equals(ParentVM) = False Then
                    ' Remove from old place
                    Dim WasSelected As Boolean = Me.IsSelected
                    Me.Parent.Nodes.Remove(Me)

                    ' Add to new place

                    If p.is_a_snapshot = True Then
                        ' Snapshot -> add to Snapshots
                        Dim AccessServer As XenServerNode = Nothing

                        ' Check for snapshot - of type server or pool or nodepool?
                        If TypeOf ParentVM Is XenServerNode Then
                            AccessServer = CType(ParentVM, XenServerNode)

                        ElseIf TypeOf ParentVM Is XenPoolNode Then
                            AccessServer = CType(ParentVM, XenPoolNode).ServerNode

                        End If

                        ' Snapshots go to the Snapshots container of the resolved server, not
                        ' under the matching node itself.
                        If AccessServer Is Nothing = False Then
                            ' snapshot -> Parent must be VM within the same server
                            Dim SnapNode As Node = b.GetContainerNode(AccessServer.Server, XenContainerNode.XenContainerType.Snapshots)
                            SnapNode.Nodes.Add(Me)
                            SnapNode.Nodes.Sort()
                        End If

                    ElseIf p.is_a_template = True Then
                        ' Template -> add to Templates
                        Dim AccessServer As XenServerNode = Nothing

                        ' Check for template - of type server or pool or nodepool?
                        If TypeOf ParentVM Is XenServerNode Then
                            AccessServer = CType(ParentVM, XenServerNode)

                        ElseIf TypeOf ParentVM Is XenPoolNode Then
                            AccessServer = CType(ParentVM, XenPoolNode).ServerNode

                        End If

                        If AccessServer Is Nothing = False Then
                            Dim TempNode As Node = b.GetContainerNode(AccessServer.Server, XenContainerNode.XenContainerType.Templates)
                            TempNode.Nodes.Add(Me)
                            TempNode.Nodes.Sort()
                        End If
                    Else
                        ' VM -> just add in usual way...
                        ParentVM.Nodes.Add(Me)
                        ParentVM.Nodes.Sort()
                    End If

                    If WasSelected = True Then
                        ' Refocus Node
                        b.AdvTree1.SelectedNode = Me
                    End If

                End If
            End If

        End Sub

        ''' <summary>
        ''' Finds the node for the host in resident_on, searching depth first below ParentItem. A
        ''' machine not resident on a host (OpaqueRef:NULL) goes to the level 1 server node, or to
        ''' the first child of a pool node.
        ''' </summary>
        Private Function GetVMParentNode(ByVal ParentItem As DevComponents.AdvTree.Node, ByVal OpaqueRef As String) As DevComponents.AdvTree.Node

            Dim FoundNode As DevComponents.AdvTree.Node = Nothing

            ' Search node based in VM and attach yoursef as child

            If OpaqueRef = "OpaqueRef:NULL" Then
                ' take server as parent
                Dim PNode As DevComponents.AdvTree.Node = ParentItem

                ' ParentItem must sit at level 1 or deeper, because the walk only ever goes up.
                Do Until PNode.Level = 1
                    PNode = PNode.Parent
                Loop

                If TypeOf PNode Is XenServerNode Then
                    If CType(PNode, XenServerNode).IsPool Then
                        ' A pool node must already have at least one child here.
                        PNode = PNode.Nodes(0)
                    End If
                End If

                FoundNode = PNode
            Else

                For Each TestNode As DevComponents.AdvTree.Node In ParentItem.Nodes
                    ' Test if i have the correct VM node

                    If TypeOf TestNode Is XenServerNode Then
                        ' Only non-pool server nodes with a loaded Host can match.
                        If Not CType(TestNode, XenServerNode).IsPool Then
                            If CType(TestNode, XenServerNode).Host IsNot Nothing Then
                                If CType(TestNode, XenServerNode).Host.opaque_ref = OpaqueRef Then
                                    FoundNode = TestNode
                                    Exit For
                                End If
                            End If
                        End If
                    End If

                    If TestNode.Nodes.Count > 0 Then
                        FoundNode = GetVMParentNode(TestNode, OpaqueRef)
                        If FoundNode IsNot Nothing Then Exit For
                    End If
                Next

            End If

            Return FoundNode
        End Function

#End Region

    End Class


End Namespace
