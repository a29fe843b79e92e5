' Stand-in for DotNetBar (DevComponents.DotNetBar) on plain Windows Forms: enums, styles, panels, tabs, buttons, labels.
' Style and colour properties are stored only.

Namespace DevComponents.DotNetBar

    <Flags> Public Enum eBorderSide
        None = 0
        Left = 1
        Right = 2
        Top = 4
        Bottom = 8
    End Enum
    Public Enum eBorderType
        None
        SingleLine
    End Enum
    Public Enum eButtonColor
        [Default]
        BlueWithBackground
        OrangeWithBackground
    End Enum
    Public Enum eButtonStyle
        [Default]
        ImageAndText
    End Enum
    Public Enum eCheckBoxStyle
        CheckBox
        RadioButton
    End Enum
    Public Enum eColorSchemePart
        None
        BarBackground
        BarBackground2
        BarDockedBorder
        ItemCheckedBackground
        ItemPressedBackground2
        ItemText
        PanelBackground
        PanelBackground2
        PanelBorder
        PanelText
    End Enum
    Public Enum eDockSide
        None
        Document
        Top
    End Enum
    Public Enum eDotNetBarStyle
        OfficeXP
        Office2003
        Office2007
        StyleManagerControlled
        Windows7
    End Enum
    Public Enum eGrabHandleStyle
        None
        Office2003
        ResizeHandle
    End Enum
    Public Enum eItemAlignment
        Near
        Far
    End Enum
    Public Enum eOrientation
        Horizontal
        Vertical
    End Enum
    Public Enum eShortcut
        None
        AltDown
        CtrlA
        CtrlC
        CtrlV
        CtrlX
        CtrlY
        CtrlZ
        Del
        F1
        F2
        Ins
    End Enum
    Public Enum eSliderLabelPosition
        Left
        Right
    End Enum
    Public Enum eSplitterStyle
        [Default]
        Office2007
    End Enum
    Public Enum eStyle
        Office2007Blue
    End Enum
    Public Enum eStyleBorderType
        None
        Solid
    End Enum
    Public Enum eStyleTextAlignment
        Near
        Center
        Far
    End Enum
    Public Enum eTabLayoutType
        FitContainer
        FixedWithNavigationBox
    End Enum
    Public Enum eTabStripStyle
        Flat
        Office2007Dock
    End Enum
    Public Enum eTooltipColor
        [Default]
        Lemon
    End Enum

    Public Class ElementStyle
        Inherits Component
        Public Property [Class] As String = ""
        Public Property Name As String
        Public Property Font As Font
        Public Property TextColor As Color
        Public Property BackColor As Color
        Public Property BackColorSchemePart As eColorSchemePart
        Public Property BackColor2SchemePart As eColorSchemePart
        Public Property BackColorGradientAngle As Integer
        Public Property BorderTop As eStyleBorderType
        Public Property BorderBottom As eStyleBorderType
        Public Property BorderLeft As eStyleBorderType
        Public Property BorderRight As eStyleBorderType
        Public Property BorderTopWidth As Integer
        Public Property BorderBottomWidth As Integer
        Public Property BorderLeftWidth As Integer
        Public Property BorderRightWidth As Integer
        Public Property BorderColorSchemePart As eColorSchemePart
        Public Property BorderTopColorSchemePart As eColorSchemePart
        Public Property CornerDiameter As Integer
        Public Property PaddingLeft As Integer
        Public Property TextColorSchemePart As eColorSchemePart
        Public Property TextLineAlignment As eStyleTextAlignment
    End Class

    Public Class ColorEx
        Public Property Color As Color
        Public Property ColorSchemePart As eColorSchemePart
    End Class

    Public Class ItemStyle
        Public Property Alignment As StringAlignment
        Public Property BackColor1 As New ColorEx
        Public Property BackColor2 As New ColorEx
        Public Property BorderColor As New ColorEx
        Public Property ForeColor As New ColorEx
        Public Property Border As eBorderType
        Public Property BorderSide As eBorderSide
        Public Property GradientAngle As Integer
    End Class

    Public Class ShapeDescriptor
    End Class

    Public Class RoundRectangleShapeDescriptor
        Inherits ShapeDescriptor
    End Class

    Public Class DocumentDockContainer
    End Class

    Public Class ButtonX
        Inherits Button
        Public Property ColorTable As eButtonColor
        Public Property Shape As ShapeDescriptor
        Public Property Style As eDotNetBarStyle
        ''' <summary>
        ''' Tooltip is only stored and shows no tip, whereas DotNetBar's ButtonX displays it when
        ''' the mouse rests on the button.
        ''' </summary>
        Public Property Tooltip As String
    End Class

    Public Class LabelX
        Inherits Label
        Public Property BackgroundStyle As New ElementStyle
        Public Property TextAlignment As StringAlignment
        Public Property WordWrap As Boolean

        ''' <summary>
        ''' This has an empty body here, whereas DotNetBar's LabelX recomputes its text layout; the
        ''' base Label lays itself out.
        ''' </summary>
        Public Sub RecalcLayout()
        End Sub
    End Class

    Public Class PanelEx
        Inherits Panel
        Public Property CanvasColor As Color
        Public Property ColorSchemeStyle As eDotNetBarStyle
        Public Property Style As New ItemStyle
    End Class

    Public Class DockSite
        Inherits Panel
        Public Property DocumentDockContainer As DocumentDockContainer
    End Class

    Public Class ExpandableSplitter
        Inherits Splitter
        Public Property BackColor2 As Color
        Public Property BackColor2SchemePart As eColorSchemePart
        Public Property BackColorSchemePart As eColorSchemePart
        Public Property ExpandFillColor As Color
        Public Property ExpandFillColorSchemePart As eColorSchemePart
        Public Property ExpandLineColor As Color
        Public Property ExpandLineColorSchemePart As eColorSchemePart
        ''' <summary>
        ''' Expandable is only stored: the splitter here only resizes, while DotNetBar's
        ''' ExpandableSplitter can collapse and expand the control next to it when clicked.
        ''' </summary>
        Public Property Expandable As Boolean
        Public Property GripDarkColor As Color
        Public Property GripDarkColorSchemePart As eColorSchemePart
        Public Property GripLightColor As Color
        Public Property GripLightColorSchemePart As eColorSchemePart
        Public Property HotBackColor As Color
        Public Property HotBackColor2 As Color
        Public Property HotBackColor2SchemePart As eColorSchemePart
        Public Property HotBackColorSchemePart As eColorSchemePart
        Public Property HotExpandFillColor As Color
        Public Property HotExpandFillColorSchemePart As eColorSchemePart
        Public Property HotExpandLineColor As Color
        Public Property HotExpandLineColorSchemePart As eColorSchemePart
        Public Property HotGripDarkColor As Color
        Public Property HotGripDarkColorSchemePart As eColorSchemePart
        Public Property HotGripLightColor As Color
        Public Property HotGripLightColorSchemePart As eColorSchemePart
        Public Property Style As eSplitterStyle
    End Class

    Public Class DotNetBarManager
        Inherits Component
        ''' <summary>
        ''' The shortcut list is only stored and nothing is dispatched, whereas DotNetBar routes
        ''' these keys to the focused control.
        ''' </summary>
        Public Property AutoDispatchShortcuts As New List(Of eShortcut)
        Public Property BottomDockSite As DockSite
        Public Property LeftDockSite As DockSite
        Public Property RightDockSite As DockSite
        Public Property TopDockSite As DockSite
        Public Property ToolbarBottomDockSite As DockSite
        Public Property ToolbarLeftDockSite As DockSite
        Public Property ToolbarRightDockSite As DockSite
        Public Property ToolbarTopDockSite As DockSite
        Public Property EnableFullSizeDock As Boolean
        Public Property LicenseKey As String
        Public Property ParentForm As Form
        Public Property Style As eDotNetBarStyle

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub
    End Class

    Public Class StyleManager
        Inherits Component
        ''' <summary>
        ''' ManagerStyle is only stored, so setting it restyles nothing, unlike DotNetBar's
        ''' StyleManager, which applies the chosen style to its controls.
        ''' </summary>
        Public Property ManagerStyle As eStyle
    End Class

    Public Class SuperTooltipInfo
        Public Property BodyImage As Image
        Public Property BodyText As String
        Public Property Color As eTooltipColor
        Public Property HeaderText As String
        Public Property HeaderVisible As Boolean
    End Class

    ' Shows the header and body text as the tool tip of a tree node.
    Public Class SuperTooltip
        Inherits Component

        ''' <summary>
        ''' Only tree nodes get a tip here and any other object is ignored, whereas DotNetBar's
        ''' SuperTooltip also attaches to controls; the header and body are joined as plain text,
        ''' not drawn as a styled tip.
        ''' </summary>
        Public Sub SetSuperTooltip(ByVal o As Object, ByVal Info As SuperTooltipInfo)
            Dim n = TryCast(o, DevComponents.AdvTree.Node)
            If n IsNot Nothing Then n.ToolTip = Plain(If(Info.HeaderVisible, Info.HeaderText & vbLf, "") & Info.BodyText)
        End Sub
    End Class

    Public NotInheritable Class MessageBoxEx
        Private Sub New()
        End Sub

        Public Shared Function Show(ByVal Text As String, ByVal Caption As String, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon, ByVal DefaultButton As MessageBoxDefaultButton) As DialogResult
            ' This shows the standard Windows Forms message box rather than DotNetBar's own styled
            ' dialog.
            Return MessageBox.Show(Text, Caption, Buttons, Icon, DefaultButton)
        End Function
    End Class

    Public Class TabItem
        Inherits Component
        Friend Owner As TabControl
        Private _Text As String, _Attached As Control

        Public Property Image As Image
        Public Property Name As String

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(ByVal value As String)
                _Text = value
                If Owner IsNot Nothing Then Owner.Bind()
            End Set
        End Property

        Public Property AttachedControl As Control
            Get
                Return _Attached
            End Get
            Set(ByVal value As Control)
                _Attached = value
                If Owner IsNot Nothing Then Owner.Bind()
            End Set
        End Property
    End Class

    Public Class TabsCollection
        Inherits List(Of TabItem)
        Private Owner As TabControl

        Friend Sub New(ByVal Owner As TabControl)
            Me.Owner = Owner
        End Sub

        Public Shadows Sub Add(ByVal Tab As TabItem)
            MyBase.Add(Tab) : Tab.Owner = Owner : Owner.Bind()
        End Sub
    End Class

    ' Tab pages come from TabControlPanels; their order and captions from the TabItems in Tabs.
    Public Class TabControl
        Inherits System.Windows.Forms.TabControl
        Implements ISupportInitialize
        Private _Selected As Integer = -1

        Public ReadOnly Property Tabs As New TabsCollection(Me)
        ''' <summary>
        ''' CanReorderTabs is only stored; tabs here cannot be dragged into a new order, as
        ''' DotNetBar allows when it is set.
        ''' </summary>
        Public Property CanReorderTabs As Boolean
        Public Property SelectedTabFont As Font
        Public Property Style As eTabStripStyle
        Public Property TabLayoutType As eTabLayoutType
        Public Shadows Property BackColor As Color

        Friend Sub Bind()
            Dim ps = Tabs.Select(Function(t) TryCast(t.AttachedControl, TabPage)).Where(Function(p) p IsNot Nothing).ToArray
            For Each t In Tabs
                If t.AttachedControl IsNot Nothing Then t.AttachedControl.Text = t.Text
            Next
            If Not ps.SequenceEqual(TabPages.Cast(Of TabPage).Take(ps.Length)) Then
                For Each p In ps : TabPages.Remove(p) : Next
                For i = 0 To ps.Length - 1 : TabPages.Insert(i, ps(i)) : Next
            End If
            If _Selected >= 0 AndAlso _Selected < TabCount Then SelectedIndex = _Selected
        End Sub

        Public Property SelectedTabIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(ByVal value As Integer)
                _Selected = value : Bind()
            End Set
        End Property

        Public Shadows Property SelectedTab As TabItem
            Get
                Return Tabs.FirstOrDefault(Function(t) t.AttachedControl Is MyBase.SelectedTab)
            End Get
            Set(ByVal value As TabItem)
                _Selected = -1
                If value IsNot Nothing Then MyBase.SelectedTab = TryCast(value.AttachedControl, TabPage)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Bind() : _Selected = -1
        End Sub
    End Class

    Public Class TabControlPanel
        Inherits TabPage
        Public Property TabItem As TabItem
        Public Property ColorSchemeStyle As eDotNetBarStyle
        Public Property Style As New ItemStyle
        Public Property UseCustomStyle As Boolean
    End Class

End Namespace
