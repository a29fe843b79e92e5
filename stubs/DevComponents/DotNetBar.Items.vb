' Stand-in for DotNetBar (DevComponents.DotNetBar) on plain Windows Forms: items, menus, bars, item panel.

Namespace DevComponents.DotNetBar

    Friend Interface IItemHost
        Sub ItemsChanged(ByVal Struct As Boolean)
    End Interface

    ' Text markup (<b>, <br />, <font color="#rrggbb">) is kept in Text and drawn or stripped here.
    Friend Module Markup
        Function Plain(ByVal s As String) As String
            Return Regex.Replace(Regex.Replace(If(s, ""), "<br\s*/?>", vbLf, RegexOptions.IgnoreCase), "<[^>]*>", "")
        End Function

        ' Draws when g is set, else measures only.
        Function Render(ByVal g As Graphics, ByVal s As String, ByVal f As Font, ByVal c As Color, ByVal x As Integer, ByVal y As Integer) As Size
            Dim bold = False, cols As New Stack(Of Color), cx = x, cy = y, w = 0
            For Each t In Regex.Split(If(s, ""), "(<[^>]*>)")
                Dim tl = t.ToLower
                If tl.StartsWith("<br") Then
                    cx = x : cy += f.Height
                ElseIf tl = "<b>" OrElse tl = "</b>" Then
                    bold = tl = "<b>"
                ElseIf tl.StartsWith("<font") Then
                    cols.Push(c)
                    Dim m = Regex.Match(t, "#[0-9a-fA-F]{6}")
                    If m.Success Then c = ColorTranslator.FromHtml(m.Value)
                ElseIf tl = "</font>" Then
                    If cols.Count > 0 Then c = cols.Pop
                ElseIf t <> "" AndAlso Not t.StartsWith("<") Then
                    Using bf As New Font(f, If(bold, FontStyle.Bold, f.Style))
                        Dim sz = TextRenderer.MeasureText(t, bf, Size.Empty, TextFormatFlags.NoPadding)
                        If g IsNot Nothing Then TextRenderer.DrawText(g, t, bf, New Point(cx, cy), c, TextFormatFlags.NoPadding)
                        cx += sz.Width : w = Math.Max(w, cx - x)
                    End Using
                End If
            Next
            Return New Size(w, cy - y + f.Height)
        End Function
    End Module

    Public Class SubItemsCollection
        Implements IEnumerable(Of BaseItem)
        Private L As New List(Of BaseItem)
        Private Owner As Object

        Friend Sub New(ByVal Owner As Object)
            Me.Owner = Owner
        End Sub

        Public Sub Add(ByVal Item As BaseItem)
            L.Add(Item) : Item.Owner = Owner : Changed()
        End Sub

        Public Sub AddRange(ByVal Items As BaseItem())
            For Each i In Items : L.Add(i) : i.Owner = Owner : Next
            Changed()
        End Sub

        Public Sub Remove(ByVal Item As BaseItem)
            If L.Remove(Item) Then Item.Owner = Nothing : Changed()
        End Sub

        Public Sub Clear()
            For Each i In L : i.Owner = Nothing : Next
            L.Clear() : Changed()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return L.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As BaseItem
            Get
                Return L(Index)
            End Get
        End Property

        Private Sub Changed()
            Dim h = TryCast(Owner, IItemHost)
            If h IsNot Nothing Then h.ItemsChanged(True)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of BaseItem) Implements IEnumerable(Of BaseItem).GetEnumerator
            Return L.ToList.GetEnumerator
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public MustInherit Class BaseItem
        Inherits Component
        Friend Owner As Object
        Friend View As ToolStripItem, Sep As ToolStripSeparator
        Private _Text As String = "", _Visible As Boolean = True, _Enabled As Boolean = True, _Image As Image

        Public Property Name As String
        Public Property Tag As Object
        Public Property BeginGroup As Boolean
        Public Property ItemAlignment As eItemAlignment
        Public ReadOnly Property SubItems As New SubItemsCollection(Me)

        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(ByVal value As String)
                _Text = value : Changed()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(ByVal value As Boolean)
                _Visible = value : Changed()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _Enabled
            End Get
            Set(ByVal value As Boolean)
                _Enabled = value : Changed()
            End Set
        End Property

        Public Property Image As Image
            Get
                Return _Image
            End Get
            Set(ByVal value As Image)
                _Image = value : Changed()
            End Set
        End Property

        Public Sub Refresh()
            Changed()
        End Sub

        ''' <summary>
        ''' This has an empty body here, while DotNetBar recomputes the item's size; in this stub
        ''' the tool strip sizes each shown item itself.
        ''' </summary>
        Public Sub RecalcSize()
        End Sub

        Public Overridable Function Clone() As BaseItem
            Dim c = CType(Activator.CreateInstance(Me.GetType), BaseItem)
            c.Name = Name : c.Tag = Tag : c._Text = _Text : c._Image = _Image : c._Visible = _Visible
            c._Enabled = _Enabled : c.BeginGroup = BeginGroup : c.ItemAlignment = ItemAlignment
            For Each i In SubItems : c.SubItems.Add(i.Clone) : Next
            Return c
        End Function

        ' Tells the shown tool strip item and the hosting control about a change.
        Protected Sub Changed()
            If View IsNot Nothing Then
                ' Menus and bars show the text with markup tags stripped and line breaks turned
                ' into spaces, whereas DotNetBar renders the markup in items.
                View.Text = Plain(_Text).Replace(vbLf, " ") : View.Image = _Image
                View.Available = _Visible : View.Enabled = _Enabled
                If Sep IsNot Nothing Then Sep.Available = _Visible
                Dim m = TryCast(View, ToolStripMenuItem), b = TryCast(Me, ButtonItem)
                If m IsNot Nothing AndAlso b IsNot Nothing Then m.Checked = b.Checked : m.ToolTipText = b.Tooltip
                If b IsNot Nothing AndAlso _Image Is Nothing AndAlso b.Icon IsNot Nothing Then View.Image = b.Icon.ToBitmap
            End If
            Dim h = TryCast(Owner, IItemHost)
            If h IsNot Nothing Then h.ItemsChanged(False)
        End Sub

        Friend Overridable Sub DoClick()
        End Sub

        Friend Overridable Sub DoPopupOpen()
        End Sub

        ' Builds the tool strip items of a menu level from the items as they are now.
        Friend Shared Sub Fill(ByVal Target As ToolStripItemCollection, ByVal Items As SubItemsCollection, ByVal Bar As Boolean)
            Target.Clear()
            For Each i In Items
                i.Sep = Nothing
                If i.BeginGroup AndAlso Target.Count > 0 Then i.Sep = New ToolStripSeparator
                If TypeOf i Is LabelItem Then
                    i.View = New ToolStripLabel With {.Font = CType(i, LabelItem).Font}
                Else
                    Dim m As New ToolStripMenuItem, it = i
                    i.View = m
                    Fill(m.DropDownItems, i.SubItems, False)
                    AddHandler m.Click, Sub() it.DoClick()
                    AddHandler m.DropDownOpening, Sub()
                                                      it.DoPopupOpen()
                                                      Fill(m.DropDownItems, it.SubItems, False)
                                                  End Sub
                    Dim b = CType(i, ButtonItem)
                    If Bar AndAlso b.ButtonStyle = eButtonStyle.Default AndAlso b.Image IsNot Nothing Then m.DisplayStyle = ToolStripItemDisplayStyle.Image
                End If
                i.View.Tag = i
                ' Right-aligned items are laid out from the right: insert them in reverse.
                For Each x In {i.Sep, i.View}.Where(Function(v) v IsNot Nothing)
                    If i.ItemAlignment = eItemAlignment.Far Then x.Alignment = ToolStripItemAlignment.Right : Target.Insert(0, x) Else Target.Add(x)
                Next
                i.Changed()
            Next
        End Sub
    End Class

    Public Class PopupOpenEventArgs
        Inherits EventArgs
        Public Property Cancel As Boolean
    End Class

    Public Class ButtonItem
        Inherits BaseItem
        Private _Checked As Boolean
        Private Shared Menu As ContextMenuStrip
        Public Event Click As EventHandler
        Public Event PopupOpen As EventHandler(Of PopupOpenEventArgs)

        ''' <summary>
        ''' AutoExpandOnClick is only stored, unlike DotNetBar, where it makes a click open the
        ''' button's sub items.
        ''' </summary>
        Public Property AutoExpandOnClick As Boolean
        Public Property ButtonStyle As eButtonStyle
        ''' <summary>
        ''' FontBold, HotFontBold, ForeColor and HotForeColor are only stored and not applied to the
        ''' shown item, whereas DotNetBar uses them to draw the button text normally and under the
        ''' mouse.
        ''' </summary>
        Public Property FontBold As Boolean
        Public Property HotFontBold As Boolean
        Public Property ForeColor As Color
        Public Property HotForeColor As Color
        Public Property Icon As Icon
        Public Property Tooltip As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub

        Public Sub New(ByVal Name As String, ByVal Text As String)
            Me.Name = Name : Me.Text = Text
        End Sub

        Public Property Checked As Boolean
            Get
                Return _Checked
            End Get
            Set(ByVal value As Boolean)
                _Checked = value : Changed()
            End Set
        End Property

        ' Shows the sub items as a context menu at a screen point.
        Public Sub Popup(ByVal p As Point)
            DoPopupOpen()
            If Menu IsNot Nothing Then Menu.Dispose()
            Menu = New ContextMenuStrip
            Fill(Menu.Items, SubItems, False)
            Menu.Show(p)
        End Sub

        Public Overrides Function Clone() As BaseItem
            Dim c = CType(MyBase.Clone, ButtonItem)
            c._Checked = _Checked : c.Tooltip = Tooltip : c.ButtonStyle = ButtonStyle
            c.ClickEvent = ClickEvent : c.PopupOpenEvent = PopupOpenEvent
            Return c
        End Function

        Friend Overrides Sub DoClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        Friend Overrides Sub DoPopupOpen()
            RaiseEvent PopupOpen(Me, New PopupOpenEventArgs)
        End Sub
    End Class

    Public Class LabelItem
        Inherits BaseItem
        Public Property Font As Font
    End Class

    ' A menu bar, tool bar or status bar showing its items on a ToolStrip.
    Public Class Bar
        Inherits ToolStrip
        Implements IItemHost, ISupportInitialize
        Public Event ItemClick As EventHandler
        Public Shadows ReadOnly Property Items As New SubItemsCollection(Me)
        Private _Stretch As Boolean

        Public Property DockLine As Integer
        Public Property DockSide As eDockSide
        ''' <summary>
        ''' GrabHandleStyle is only stored; the constructor hides the grip, while DotNetBar draws
        ''' the chosen grab handle.
        ''' </summary>
        Public Property GrabHandleStyle As eGrabHandleStyle
        Public Property MenuBar As Boolean
        Public Property RoundCorners As Boolean
        Public Property Style As eDotNetBarStyle

        Public Sub New()
            MyBase.New(New ToolStripItem() {})
            Dock = DockStyle.None : GripStyle = ToolStripGripStyle.Hidden
        End Sub

        Public Shadows Property Stretch As Boolean
            Get
                Return _Stretch
            End Get
            Set(ByVal value As Boolean)
                _Stretch = value
                If value AndAlso Dock = DockStyle.None Then AutoSize = False : Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            End Set
        End Property

        Private Sub ItemsChanged(ByVal Struct As Boolean) Implements IItemHost.ItemsChanged
            If Struct Then BaseItem.Fill(MyBase.Items, Items, True)
        End Sub

        Protected Overrides Sub OnItemClicked(ByVal e As ToolStripItemClickedEventArgs)
            MyBase.OnItemClicked(e)
            RaiseEvent ItemClick(e.ClickedItem.Tag, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ' The designer sets the items' properties after adding them: build again with those.
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ItemsChanged(True)
        End Sub
    End Class

    ' Holds the roots of context menus; never shown itself.
    Public Class ContextMenuBar
        Inherits Control
        Implements ISupportInitialize
        ''' <summary>
        ''' ItemClick is declared but not raised in this stub, whereas DotNetBar raises it when an
        ''' item of a context menu is clicked.
        ''' </summary>
        Public Event ItemClick As EventHandler
        Public ReadOnly Property Items As New SubItemsCollection(Me)
        Public Property AntiAlias As Boolean
        Public Property AutoHide As Boolean
        Public Property DockSide As eDockSide
        Public Property Stretch As Boolean
        Public Property Style As eDotNetBarStyle

        Public Sub New()
            Visible = False
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ' A scrolling list of item tiles: image and markup text; Checked items are the selection.
    Public Class ItemPanel
        Inherits Panel
        Implements IItemHost
        Public Event ItemClick As EventHandler
        Public ReadOnly Property Items As New SubItemsCollection(Me)
        Private Rects As New Dictionary(Of BaseItem, Rectangle)

        Public Property BackgroundStyle As New ElementStyle
        Public Property ContainerControlProcessDialogKey As Boolean
        ''' <summary>
        ''' LayoutOrientation is only stored: RecalcLayout stacks tiles in one column, whereas
        ''' DotNetBar lays them out in a row when the orientation is horizontal.
        ''' </summary>
        Public Property LayoutOrientation As eOrientation
        Public Property LicenseKey As String

        Public Sub New()
            DoubleBuffered = True : AutoScroll = True : BackColor = SystemColors.Window
        End Sub

        Public ReadOnly Property SelectedItems As List(Of BaseItem)
            Get
                Return Items.Where(Function(i) TypeOf i Is ButtonItem AndAlso CType(i, ButtonItem).Checked).ToList
            End Get
        End Property

        Public Sub RecalcLayout()
            Dim y = 2
            Rects.Clear()
            For Each i In Items.Where(Function(x) x.Visible)
                Dim h = Math.Max(If(i.Image Is Nothing, 0, i.Image.Height), Render(Nothing, i.Text, Font, ForeColor, 0, 0).Height) + 8
                Rects(i) = New Rectangle(2, y, Math.Max(ClientSize.Width - 4, 10), h)
                y += h + 2
            Next
            AutoScrollMinSize = New Size(0, y)
            Invalidate()
        End Sub

        Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As BaseItem
            Dim p As New Point(x - AutoScrollPosition.X, y - AutoScrollPosition.Y)
            Return Rects.Where(Function(r) r.Value.Contains(p)).Select(Function(r) r.Key).FirstOrDefault
        End Function

        Private Sub ItemsChanged(ByVal Struct As Boolean) Implements IItemHost.ItemsChanged
            RecalcLayout()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            RecalcLayout()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
            For Each kv In Rects
                Dim i = kv.Key, r = kv.Value, x = r.X + 4
                If TypeOf i Is ButtonItem AndAlso CType(i, ButtonItem).Checked Then
                    Using b As New SolidBrush(Color.FromArgb(80, SystemColors.Highlight)) : e.Graphics.FillRectangle(b, r) : End Using
                    e.Graphics.DrawRectangle(SystemPens.Highlight, r)
                End If
                If i.Image IsNot Nothing Then e.Graphics.DrawImage(i.Image, x, r.Y + (r.Height - i.Image.Height) \ 2, i.Image.Width, i.Image.Height) : x += i.Image.Width + 6
                Render(e.Graphics, i.Text, Font, If(i.Enabled, ForeColor, SystemColors.GrayText), x, r.Y + 4)
            Next
        End Sub

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim i = HitTest(e.X, e.Y)
            If i Is Nothing OrElse Not i.Enabled Then Return
            i.DoClick()
            RaiseEvent ItemClick(i, e)
        End Sub
    End Class

End Namespace
