' Stand-in for DotNetBar's AdvTree (DevComponents.AdvTree) on plain Windows Forms: a Node model shown in a TreeView.
' Hidden nodes stay in Nodes but get no TreeNode.

Namespace DevComponents.AdvTree

    Public Enum eTreeAction
        Mouse
        Keyboard
        Code
    End Enum

    Public Class Node
        Inherits Component
        Friend Coll As NodeCollection, TN As TreeNode, Exp As Boolean, ToolTip As String
        Private _Text As String = "", _Visible As Boolean = True, _Enabled As Boolean = True, _Image As Image, _Style As ElementStyle, _Key As String = "_"
        Friend Shared Images As New ImageList With {.ColorDepth = ColorDepth.Depth32Bit, .ImageSize = New Size(16, 16)}
        Public Event NodeMouseDown As MouseEventHandler

        Public ReadOnly Property Nodes As New NodeCollection(Me)
        Public Property Tag As Object
        Public Property DragDropEnabled As Boolean = True
        ''' <summary>
        ''' ImageExpanded is stored but never shown here, whereas DotNetBar shows it in place of
        ''' Image while the node is expanded.
        ''' </summary>
        Public Property ImageExpanded As Image

        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(ByVal value As String)
                _Text = value : Paint()
            End Set
        End Property

        Public Property Image As Image
            Get
                Return _Image
            End Get
            Set(ByVal value As Image)
                _Image = value : _Key = "_"
                If value IsNot Nothing Then
                    ' Keyed by the pixels, as a resource getter returns a new image on every call.
                    Dim b As New Bitmap(value, 16, 16), h = 0
                    For x = 0 To 15 : For y = 0 To 15 : h = (h << 5) Xor (h >> 27) Xor b.GetPixel(x, y).ToArgb : Next : Next
                    _Key = h.ToString
                    If Images.Images.ContainsKey(_Key) Then b.Dispose() Else Images.Images.Add(_Key, b)
                End If
                Paint()
            End Set
        End Property

        Public Property Style As ElementStyle
            Get
                Return _Style
            End Get
            Set(ByVal value As ElementStyle)
                _Style = value : Paint()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _Enabled
            End Get
            Set(ByVal value As Boolean)
                _Enabled = value : Paint()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(ByVal value As Boolean)
                _Visible = value
                If Coll IsNot Nothing Then Coll.Sync()
            End Set
        End Property

        Public Property Expanded As Boolean
            Get
                Return Exp
            End Get
            Set(ByVal value As Boolean)
                Exp = value
                If TN IsNot Nothing AndAlso TN.TreeView IsNot Nothing Then If value Then TN.Expand() Else TN.Collapse()
            End Set
        End Property

        Public ReadOnly Property Parent As Node
            Get
                Return If(Coll Is Nothing, Nothing, Coll.OwnerNode)
            End Get
        End Property

        Public ReadOnly Property TreeControl As AdvTree
            Get
                Dim n = Me
                While n.Parent IsNot Nothing : n = n.Parent : End While
                Return If(n.Coll Is Nothing, Nothing, n.Coll.Tree)
            End Get
        End Property

        Public ReadOnly Property Level As Integer
            Get
                Return If(Parent Is Nothing, 0, Parent.Level + 1)
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return If(Coll Is Nothing, -1, Coll.IndexOf(Me))
            End Get
        End Property

        Public ReadOnly Property IsSelected As Boolean
            Get
                Return TreeControl IsNot Nothing AndAlso TreeControl.SelectedNode Is Me
            End Get
        End Property

        Public ReadOnly Property HasChildNodes As Boolean
            Get
                Return Nodes.Count > 0
            End Get
        End Property

        Public Sub Expand()
            Expanded = True
        End Sub

        Public Sub EnsureVisible()
            If TN IsNot Nothing AndAlso TN.TreeView IsNot Nothing Then TN.EnsureVisible()
        End Sub

        ' Starts editing the text; the tree raises AfterCellEdit when it ends.
        Public Sub BeginEdit()
            If TN Is Nothing OrElse TN.TreeView Is Nothing Then Return
            TN.TreeView.LabelEdit = True
            TN.BeginEdit()
        End Sub

        Public Sub Remove()
            If Coll IsNot Nothing Then Coll.Remove(Me)
        End Sub

        Friend Sub RaiseMouseDown(ByVal e As MouseEventArgs)
            RaiseEvent NodeMouseDown(Me, e)
        End Sub

        ' The TreeNode showing this node, made on first need together with its children.
        Friend Function View() As TreeNode
            If TN Is Nothing Then
                TN = New TreeNode With {.Tag = Me}
                Paint()
                Nodes.Sync()
            End If
            Return TN
        End Function

        Friend Sub Paint()
            If TN Is Nothing Then Return
            TN.Text = Plain(_Text).Replace(vbLf, " ")
            TN.ForeColor = If(_Enabled, Color.Empty, SystemColors.GrayText)
            ' Only the font of a Style reaches the view here; the text and background colors that
            ' DotNetBar's ElementStyle draws are ignored.
            TN.NodeFont = If(_Style Is Nothing, Nothing, _Style.Font)
            TN.ToolTipText = ToolTip
            TN.ImageKey = _Key : TN.SelectedImageKey = _Key
        End Sub

        Shared Sub New()
            Images.Images.Add("_", New Bitmap(16, 16))
        End Sub
    End Class

    Public Class NodeCollection
        Implements IEnumerable(Of Node)
        Private L As New List(Of Node)
        Friend OwnerNode As Node, Tree As AdvTree

        Friend Sub New(ByVal Owner As Object)
            OwnerNode = TryCast(Owner, Node) : Tree = TryCast(Owner, AdvTree)
        End Sub

        Public Function Add(ByVal n As Node) As Integer
            If n.Coll IsNot Nothing Then n.Coll.Remove(n)
            L.Add(n) : n.Coll = Me : Sync()
            Return L.Count - 1
        End Function

        Public Function Add(ByVal n As Node, ByVal Action As eTreeAction) As Integer
            Return Add(n)
        End Function

        Public Sub Remove(ByVal n As Node)
            If L.Remove(n) Then n.Coll = Nothing : Sync()
        End Sub

        Public Sub Clear()
            For Each n In L : n.Coll = Nothing : Next
            L.Clear() : Sync()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return L.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Node
            Get
                Return L(Index)
            End Get
        End Property

        Friend Function IndexOf(ByVal n As Node) As Integer
            Return L.IndexOf(n)
        End Function

        Public Sub Sort()
            Dim s = L.OrderBy(Function(n) n.Text, StringComparer.CurrentCulture).ToList
            L.Clear() : L.AddRange(s) : Sync()
        End Sub

        ' Brings the shown TreeNodes in line with the visible nodes, keeping the ones already shown.
        Friend Sub Sync()
            Dim v As TreeNodeCollection = Nothing
            If Tree IsNot Nothing Then v = Tree.Tv.Nodes
            If OwnerNode IsNot Nothing AndAlso OwnerNode.TN IsNot Nothing Then v = OwnerNode.TN.Nodes
            If v Is Nothing Then Return
            Dim want = L.Where(Function(n) n.Visible).Select(Function(n) n.View).ToList
            For i = 0 To want.Count - 1
                If i >= v.Count OrElse v(i) IsNot want(i) Then
                    If want(i).TreeView IsNot Nothing OrElse want(i).Parent IsNot Nothing Then want(i).Remove()
                    v.Insert(i, want(i))
                    If CType(want(i).Tag, Node).Exp Then want(i).Expand()
                End If
            Next
            While v.Count > want.Count : v.RemoveAt(v.Count - 1) : End While
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Node) Implements IEnumerable(Of Node).GetEnumerator
            Return L.ToList.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class NodeConnector
        Inherits Component
        Public Property LineColor As Color
    End Class

    Public Class Cell
        Public Property Text As String
        Public Property Parent As Node
    End Class

    Public Class CellEditEventArgs
        Inherits EventArgs
        Public Property Cell As Cell
        Public Property NewText As String
        Public Property Cancel As Boolean
    End Class

    Public Class AdvTreeNodeCancelEventArgs
        Inherits EventArgs
        Public Property Node As Node
        Public Property Cancel As Boolean
    End Class

    Public Class TreeDragFeedbackEventArgs
        Inherits EventArgs
        Public Property Effect As DragDropEffects
    End Class

    Public Class TreeNodeMouseEventArgs
        Inherits EventArgs
        Public Property Button As MouseButtons
        Public Property Node As Node
    End Class

    Public Class AdvTree
        Inherits UserControl
        Implements ISupportInitialize
        Friend WithEvents Tv As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False, .ImageList = Node.Images, .ShowNodeToolTips = True}
        Private _Suspend As Boolean
        Public Event AfterCellEdit As EventHandler(Of CellEditEventArgs)
        Public Event BeforeExpand As EventHandler(Of AdvTreeNodeCancelEventArgs)
        Public Event BeforeNodeDragStart As EventHandler(Of AdvTreeNodeCancelEventArgs)
        Public Event NodeDragFeedback As EventHandler(Of TreeDragFeedbackEventArgs)
        Public Event NodeMouseDown As EventHandler(Of TreeNodeMouseEventArgs)
        Public Event SelectionChanged As EventHandler

        Public ReadOnly Property Nodes As New NodeCollection(Me)
        Public Property DragDropEnabled As Boolean = True
        Public Property BackgroundStyle As New ElementStyle
        ''' <summary>
        ''' LicenseKey is stored and never read here, while DotNetBar checks it for its licensing.
        ''' </summary>
        Public Property LicenseKey As String
        Public Property NodeStyle As ElementStyle
        ''' <summary>
        ''' NodesConnector, NodeStyle, BackgroundStyle, PathSeparator and Styles are only stored
        ''' here; DotNetBar uses them to draw connector lines, style nodes and the background, and
        ''' build node paths.
        ''' </summary>
        Public Property NodesConnector As NodeConnector
        Public Property PathSeparator As String
        Public ReadOnly Property Styles As New List(Of ElementStyle)

        Public Sub New()
            Controls.Add(Tv)
        End Sub

        Public Property SuspendPaint As Boolean
            Get
                Return _Suspend
            End Get
            Set(ByVal value As Boolean)
                If value = _Suspend Then Return
                _Suspend = value
                If value Then Tv.BeginUpdate() Else Tv.EndUpdate()
            End Set
        End Property

        Public Property SelectedNode As Node
            Get
                Return If(Tv.SelectedNode Is Nothing, Nothing, CType(Tv.SelectedNode.Tag, Node))
            End Get
            Set(ByVal value As Node)
                If value Is Nothing Then
                    Tv.SelectedNode = Nothing : RaiseEvent SelectionChanged(Me, EventArgs.Empty)
                Else
                    Tv.SelectedNode = value.View
                End If
            End Set
        End Property

        ''' <summary>
        ''' Holds at most the one selected node here, as the TreeView has a single selection, while
        ''' DotNetBar's AdvTree can return several when MultiSelect is on.
        ''' </summary>
        Public ReadOnly Property SelectedNodes As List(Of Node)
            Get
                Return If(SelectedNode Is Nothing, New List(Of Node), New List(Of Node) From {SelectedNode})
            End Get
        End Property

        Public Function GetNodeAt(ByVal p As Point) As Node
            Dim t = Tv.HitTest(p).Node
            Return If(t Is Nothing, Nothing, CType(t.Tag, Node))
        End Function

        ''' <summary>
        ''' Does nothing here, since the TreeView lays itself out; DotNetBar's RecalcLayout
        ''' recomputes the layout of the nodes.
        ''' </summary>
        Public Sub RecalcLayout()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
            MyBase.OnBackColorChanged(e)
            Tv.BackColor = BackColor
        End Sub

        Public Overrides Property AllowDrop As Boolean
            Get
                Return Tv.AllowDrop
            End Get
            Set(ByVal value As Boolean)
                Tv.AllowDrop = value
            End Set
        End Property

        ' A right click selects the node before NodeMouseDown; then the tree's own MouseDown follows.
        Private Sub Tv_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Tv.MouseDown
            Dim n = GetNodeAt(e.Location)
            If n IsNot Nothing Then
                If e.Button = MouseButtons.Right Then Tv.SelectedNode = n.TN
                RaiseEvent NodeMouseDown(Me, New TreeNodeMouseEventArgs With {.Button = e.Button, .Node = n})
                n.RaiseMouseDown(e)
            End If
            OnMouseDown(e)
        End Sub

        Private Sub Tv_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Tv.Click
            OnClick(e)
        End Sub

        Private Sub Tv_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Tv.KeyDown
            OnKeyDown(e)
        End Sub

        Private Sub Tv_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Tv.MouseDoubleClick
            OnMouseDoubleClick(e)
        End Sub

        Private Sub Tv_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles Tv.AfterSelect
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub Tv_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles Tv.BeforeExpand
            Dim a As New AdvTreeNodeCancelEventArgs With {.Node = CType(e.Node.Tag, Node)}
            RaiseEvent BeforeExpand(Me, a)
            e.Cancel = a.Cancel
        End Sub

        Private Sub Tv_AfterExpand(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles Tv.AfterExpand, Tv.AfterCollapse
            CType(e.Node.Tag, Node).Exp = e.Node.IsExpanded
        End Sub

        Private Sub Tv_AfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles Tv.AfterLabelEdit
            Tv.LabelEdit = False
            If e.Label Is Nothing Then Return
            Dim n = CType(e.Node.Tag, Node)
            Dim a As New CellEditEventArgs With {.Cell = New Cell With {.Text = n.Text, .Parent = n}, .NewText = e.Label}
            RaiseEvent AfterCellEdit(Me, a)
            e.CancelEdit = a.Cancel
            If Not a.Cancel Then n.Text = e.Label
        End Sub

        Private Sub Tv_ItemDrag(ByVal sender As Object, ByVal e As ItemDragEventArgs) Handles Tv.ItemDrag
            Dim n = CType(CType(e.Item, TreeNode).Tag, Node)
            If Not DragDropEnabled OrElse Not n.DragDropEnabled Then Return
            Dim a As New AdvTreeNodeCancelEventArgs With {.Node = n}
            RaiseEvent BeforeNodeDragStart(Me, a)
            If Not a.Cancel Then Tv.DoDragDrop(n, DragDropEffects.Copy Or DragDropEffects.Move Or DragDropEffects.Link)
        End Sub

        Private Sub Tv_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles Tv.DragOver
            Dim a As New TreeDragFeedbackEventArgs With {.Effect = e.AllowedEffect And DragDropEffects.Move}
            RaiseEvent NodeDragFeedback(Me, a)
            e.Effect = a.Effect
        End Sub
    End Class

End Namespace
