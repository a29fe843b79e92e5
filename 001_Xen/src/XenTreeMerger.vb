' Keeps the expanded and selected state of VM and server nodes by their XenAPI opaque references,
' so the state can be put back after the tree is rebuilt. Merge must run before Restore, because
' only Merge creates the lists that Restore reads.
Imports DevComponents.AdvTree
Imports XENBrowser

Public Class XenTreeMerger
    Private ExpandedHosts As List(Of String)
    Private ExpandedVMs As List(Of String)
    Private SelectedHosts As List(Of String)
    Private SelectedVMs As List(Of String)
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Starts fresh lists on every call, so only the latest snapshot is kept.
    ''' </summary>
    Public Sub Merge(ByVal MasterNode As Node)
        ExpandedHosts = New List(Of String)
        ExpandedVMs = New List(Of String)
        SelectedHosts = New List(Of String)
        SelectedVMs = New List(Of String)
        MergeItems(MasterNode)
    End Sub
    ''' <summary>
    ''' Walks the whole subtree depth-first. VM nodes are keyed by MachineInfo.opaque_ref and server
    ''' nodes by Host.opaque_ref.
    ''' </summary>
    Private Sub MergeItems(ByVal MasterNode As Node)
        For Each Item As Node In MasterNode.Nodes
            If TypeOf Item Is XenVMNode Then
                If Item.Expanded Then
                    ExpandedVMs.Add(CType(Item, XenVMNode).Machine.MachineInfo.opaque_ref)
                End If
                If Item.IsSelected Then
                    SelectedVMs.Add(CType(Item, XenVMNode).Machine.MachineInfo.opaque_ref)
                End If
            End If
            If TypeOf Item Is XenServerNode Then
                If Item.Expanded Then
                    ExpandedHosts.Add(CType(Item, XenServerNode).Host.opaque_ref)
                End If
                If Item.IsSelected Then
                    SelectedHosts.Add(CType(Item, XenServerNode).Host.opaque_ref)
                End If
            End If
            If Item.Nodes.Count > 0 Then
                MergeItems(Item)
            End If
        Next
    End Sub
    Public Sub Restore(ByVal MasterNode As Node)
        RestoreItems(MasterNode)
    End Sub
    ''' <summary>
    ''' Walks the rebuilt subtree depth-first and expands every node whose reference was recorded.
    ''' If several recorded nodes match the selection lists, each one is selected in turn, and the
    ''' last one visited remains selected.
    ''' </summary>
    Private Sub RestoreItems(ByVal MasterNode As Node)
        For Each Item As Node In MasterNode.Nodes
            If TypeOf Item Is XenVMNode Then
                If ExpandedVMs.Contains(CType(Item, XenVMNode).Machine.MachineInfo.opaque_ref) Then
                    Item.Expanded = True
                End If
                If SelectedVMs.Contains(CType(Item, XenVMNode).Machine.MachineInfo.opaque_ref) Then
                    MasterNode.TreeControl.SelectedNode = Item
                End If
            End If
            If TypeOf Item Is XenServerNode Then
                If ExpandedHosts.Contains(CType(Item, XenServerNode).Host.opaque_ref) Then
                    Item.Expanded = True
                End If
                If SelectedHosts.Contains(CType(Item, XenServerNode).Host.opaque_ref) Then
                    MasterNode.TreeControl.SelectedNode = Item
                End If
            End If
            If Item.Nodes.Count > 0 Then
                RestoreItems(Item)
            End If
        Next
    End Sub
End Class
