' Stand-in for DotNetBar (DevComponents.DotNetBar.Controls) on plain Windows Forms: input and list controls.

Namespace DevComponents.DotNetBar.Controls

    ' In RadioButton style a click only checks, and checking unchecks the radio-style siblings.
    Public Class CheckBoxX
        Inherits CheckBox
        Private _Kind As eCheckBoxStyle
        Public Property BackgroundStyle As New ElementStyle
        Public Property CheckValue As Object
        Public Property FocusCuesEnabled As Boolean
        Public Property Style As eDotNetBarStyle

        Public Property CheckBoxStyle As eCheckBoxStyle
            Get
                Return _Kind
            End Get
            Set(ByVal value As eCheckBoxStyle)
                _Kind = value : AutoCheck = value <> eCheckBoxStyle.RadioButton
            End Set
        End Property

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            If _Kind = eCheckBoxStyle.RadioButton Then Checked = True
            MyBase.OnClick(e)
        End Sub

        Protected Overrides Sub OnCheckedChanged(ByVal e As EventArgs)
            If Checked AndAlso _Kind = eCheckBoxStyle.RadioButton AndAlso Parent IsNot Nothing Then
                For Each c In Parent.Controls.OfType(Of CheckBoxX)()
                    If c IsNot Me AndAlso c._Kind = eCheckBoxStyle.RadioButton Then c.Checked = False
                Next
            End If
            MyBase.OnCheckedChanged(e)
        End Sub
    End Class

    ' Keeps the designer's owner-draw mode and draws each item's display text.
    Public Class ComboBoxEx
        Inherits ComboBox
        Public Property Style As eDotNetBarStyle

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 Then TextRenderer.DrawText(e.Graphics, GetItemText(Items(e.Index)), e.Font, e.Bounds, e.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
            e.DrawFocusRectangle()
            MyBase.OnDrawItem(e)
        End Sub
    End Class

    Public Class DataGridViewX
        Inherits DataGridView
        Public Property HighlightSelectedColumnHeaders As Boolean
        Public Property PaintEnhancedSelection As Boolean
    End Class

    ' A panel with its Text as caption; children are moved below the caption when first shown.
    Public Class GroupPanel
        Inherits Panel
        Public Property CanvasColor As Color
        Public Property ColorSchemeStyle As eDotNetBarStyle
        Public Property Style As New ElementStyle
        Public Property StyleMouseDown As New ElementStyle
        Public Property StyleMouseOver As New ElementStyle

        Public Sub New()
            BorderStyle = BorderStyle.FixedSingle
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            For Each c As Control In Controls : c.Top += Font.Height + 4 : Next
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using f As New Font(Font, FontStyle.Bold) : TextRenderer.DrawText(e.Graphics, Text, f, New Point(4, 2), ForeColor) : End Using
        End Sub
    End Class

    Public Class ListViewEx
        Inherits ListView
        Public Property Border As New ElementStyle
    End Class

    Public Class ProgressBarX
        Inherits ProgressBar
        Public Property BackgroundStyle As New ElementStyle
    End Class

    ' A track bar with its Text shown as a label at the right.
    Public Class Slider
        Inherits UserControl
        ''' <summary>
        ''' The track's top is fixed at 100 and no Maximum property is offered, whereas the
        ''' DotNetBar Slider lets its maximum be set.
        ''' </summary>
        Private WithEvents Bar As New TrackBar With {.Dock = DockStyle.Fill, .Maximum = 100, .TickStyle = TickStyle.None}
        Private Lbl As New Label With {.Dock = DockStyle.Right, .Width = 60, .TextAlign = ContentAlignment.MiddleLeft}
        Public Event ValueChanged As EventHandler
        Public Property BackgroundStyle As New ElementStyle
        ''' <summary>
        ''' LabelPosition is only stored; the label stays docked at the right, while DotNetBar
        ''' places it on the side this property names.
        ''' </summary>
        Public Property LabelPosition As eSliderLabelPosition
        Public Property Style As eDotNetBarStyle

        Public Sub New()
            Controls.Add(Bar) : Controls.Add(Lbl)
        End Sub

        Public Property Value As Integer
            Get
                Return Bar.Value
            End Get
            Set(ByVal value As Integer)
                Bar.Value = Math.Max(Bar.Minimum, Math.Min(Bar.Maximum, value))
            End Set
        End Property

        Public Property Minimum As Integer
            Get
                Return Bar.Minimum
            End Get
            Set(ByVal value As Integer)
                Bar.Minimum = value
            End Set
        End Property

        Public Property LabelWidth As Integer
            Get
                Return Lbl.Width
            End Get
            Set(ByVal value As Integer)
                Lbl.Width = value
            End Set
        End Property

        <Browsable(True)> Public Overrides Property Text As String
            Get
                Return Lbl.Text
            End Get
            Set(ByVal value As String)
                Lbl.Text = value
            End Set
        End Property

        Private Sub Bar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Bar.ValueChanged
            RaiseEvent ValueChanged(Me, e)
        End Sub
    End Class

    ' ButtonCustom.Visible shows a small "..." button inside the box that raises ButtonCustomClick.
    Public Class TextBoxX
        Inherits TextBox
        Private WithEvents Btn As New Label With {.Text = "...", .Visible = False, .Cursor = Cursors.Default, .TextAlign = ContentAlignment.MiddleCenter, .BorderStyle = BorderStyle.FixedSingle, .BackColor = SystemColors.Control}
        Public Event ButtonCustomClick As EventHandler
        Public Property Border As New ElementStyle
        ''' <summary>
        ''' WatermarkText is only stored and not drawn, whereas DotNetBar's TextBoxX shows it as a
        ''' hint while the box is empty.
        ''' </summary>
        Public Property WatermarkText As String
        Public ReadOnly Property ButtonCustom As New InputButtonSettings

        Public Sub New()
            Controls.Add(Btn)
            ButtonCustom.Changed = Sub() Btn.Visible = ButtonCustom.Visible
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Btn.SetBounds(ClientSize.Width - 22, 0, 22, ClientSize.Height)
        End Sub

        Private Sub Btn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn.Click
            RaiseEvent ButtonCustomClick(Me, e)
        End Sub
    End Class

End Namespace
