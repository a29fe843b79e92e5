' Provides a DataGridView column whose cells draw a progress bar with a percentage, or a fixed
' text when not running. The column listens to its owner grid's SortCompare event and orders rows
' by each progress cell's ValueSort as a TimeSpan, leaving other columns to the grid's default
' sorting. Each cell stores an Int32 percent as its value and hands the base image cell an empty
' bitmap. All visible drawing happens in Paint, after the base class paints background and
' borders.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms

Public Class DataGridViewProgressColumn
    Inherits DataGridViewImageColumn

    ''' <summary>
    ''' WithEvents lets Owner_SortCompare receive the owner grid's SortCompare event; the owner
    ''' passed in should be the grid this column is added to, since rows are looked up there by this
    ''' column's Name.
    ''' </summary>
    Private WithEvents m_Owner As DataGridView

    Public Sub New(ByVal owner As DataGridView)
        Me.m_Owner = owner
        ' Automatic sort mode makes header clicks sort the grid, which raises SortCompare for each
        ' pair of rows compared.
        Me.SortMode = DataGridViewColumnSortMode.Automatic
        Me.CellTemplate = New DataGridViewProgressCell
    End Sub

    Private Sub Owner_SortCompare(ByVal sender As Object, _
    ByVal e As DataGridViewSortCompareEventArgs) _
    Handles m_Owner.SortCompare

        ' Events already handled and columns of other types are left to the grid.
        If Not e.Handled AndAlso TypeOf e.Column Is DataGridViewProgressColumn Then
            ' Every progress column on the grid receives this event, so the hash code check limits
            ' each column to comparisons made on itself.
            If e.Column.GetHashCode() = Me.GetHashCode() Then

                ' If a cell is not a progress cell or its ValueSort cannot be turned into a
                ' TimeSpan, the exception is swallowed and Handled stays False, so the grid uses
                ' its default comparison for that pair.
                Try
                    Dim s1 As TimeSpan = TryCast( _
                        m_Owner.Rows(e.RowIndex1).Cells(Me.Name), _
                        DataGridViewProgressCell).ValueSort

                    Dim s2 As TimeSpan = TryCast( _
                        m_Owner.Rows(e.RowIndex2).Cells(Me.Name), _
                        DataGridViewProgressCell).ValueSort

                    ' TimeSpan.Compare returns -1, 0 or 1; for example 00:05 against 00:10 yields
                    ' -1, so the shorter span comes first in ascending order.
                    e.SortResult = TimeSpan.Compare(s1, s2)
                    e.Handled = True

                Catch ex As Exception
                    ' Ignore 
                End Try

            End If
        End If
    End Sub

End Class

Public Class DataGridViewProgressCell
    Inherits DataGridViewImageCell

    Private m_Running As Boolean = True
    Private m_NotRunningText As String = "Geplant"
    ''' <summary>
    ''' Sort key read by the column; typed Object, but it must hold a TimeSpan for the column's
    ''' comparison to use it.
    ''' </summary>
    Private _ValueSort As Object = Nothing
    Private _ValueDec As Decimal = 0

    Public Property Running() As Boolean
        Get
            Return m_Running
        End Get
        Set(ByVal Value As Boolean)
            m_Running = Value
        End Set

    End Property

    Public Property NotRunningText() As String
        Get
            Return m_NotRunningText
        End Get
        Set(ByVal Value As String)
            m_NotRunningText = Value
        End Set
    End Property

    Public Property ValueSort() As Object
        Get
            Return _ValueSort
        End Get
        Set(ByVal value As Object)
            _ValueSort = value
        End Set
    End Property

    Public Property ValueDec() As Decimal
        Get
            Return _ValueDec
        End Get
        Set(ByVal value As Decimal)
            _ValueDec = value
        End Set
    End Property

    Public Sub New()
        ' The cell value is an integer percentage that Paint converts to Int32, e.g. 75 means 75%.
        Me.ValueType = GetType(System.Int32)
    End Sub

    Protected Overrides Function GetFormattedValue(ByVal value As Object, _
            ByVal rowIndex As Int32, ByRef cellStyle As DataGridViewCellStyle, _
            ByVal valueTypeConverter As TypeConverter, _
            ByVal formattedValueTypeConverter As TypeConverter, _
            ByVal context As DataGridViewDataErrorContexts) As Object
        ' Static keeps one 1×1 bitmap made on the first call and returns it every time, so the
        ' image cell base draws nothing meaningful and Paint supplies the visual.
        Static empty As New Bitmap(1, 1, Imaging.PixelFormat.Format32bppArgb)

        Return empty
    End Function 'GetFormattedValue

    Protected Overrides Sub Paint(ByVal g As Graphics, _
        ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, _
        ByVal rowIndex As Int32, ByVal cellState As DataGridViewElementStates, _
        ByVal value As Object, ByVal formattedValue As Object, _
        ByVal errorText As String, _
        ByVal cellStyle As DataGridViewCellStyle, _
        ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, _
        ByVal paintParts As DataGridViewPaintParts)


        Dim intptg As Integer = CType(value, Int32)
        ' A value of 40 gives 0.4.
        Dim ptg As Single = CType(intptg / 100, Single)
        Dim backColorBrush As Brush = New SolidBrush(cellStyle.BackColor)

        Dim drawBrush As Brush = New SolidBrush(cellStyle.ForeColor)
        Dim drawBrushSel As Brush = New SolidBrush(cellStyle.SelectionForeColor)

        ' The base paint runs first so the bar and text are drawn on top of the background and
        ' borders.
        MyBase.Paint(g, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)

        Dim HilightRect As Rectangle = cellBounds

        If Running Then
            If ptg > 0 Then
                ' The bar is the percent share of the cell width minus 4 pixels: 50% of a
                ' 200-pixel cell gives 0.5 × 200 − 4 = 96.
                Dim PrgWidth As Integer = System.Convert.ToInt32(ptg * HilightRect.Width - 4)
                '---blues for the gradient---
                Dim colorStart As Color = Color.FromArgb(163, 189, 242)
                Dim colorEnd As Color = Color.Blue
                Dim drawBrushBullar As Brush = New SolidBrush(colorStart)

                Dim b As LinearGradientBrush = New LinearGradientBrush(HilightRect, colorStart, colorEnd, LinearGradientMode.Vertical)
                Dim progressRect As Rectangle = New Rectangle(HilightRect.X + 1, HilightRect.Y + 2, PrgWidth, HilightRect.Height - 4)

                g.FillRectangle(b, progressRect)
                b.Dispose()
                drawBrushBullar.Dispose()
                drawBrush.Dispose()
                drawBrushSel.Dispose()

                ' With a bar under 25 pixels the text sits mostly over the background, so it uses
                ' the window text colour; wider bars get white text over the blue gradient.
                If (PrgWidth < 25) Then
                    drawBrush = SystemBrushes.WindowText
                    drawBrushSel = New SolidBrush(SystemColors.WindowText)
                Else
                    drawBrush = Brushes.White
                    drawBrushSel = New SolidBrush(Color.White)
                End If

                ' The row holding the grid's current cell uses the selection brush so the text
                ' follows the selection foreground colour.
                If Me.DataGridView.CurrentCell IsNot Nothing AndAlso Me.DataGridView.CurrentCell.RowIndex = rowIndex Then
                    g.DrawString(intptg.ToString + "%", cellStyle.Font, drawBrushSel, CType(cellBounds.X + 6, Single), CType(cellBounds.Y + 4, Single))
                Else
                    g.DrawString(intptg.ToString + "%", cellStyle.Font, drawBrush, CType(cellBounds.X + 6, Single), CType(cellBounds.Y + 4, Single))
                End If

            Else
                ' At zero or below no bar is drawn, only the number.
                If Me.DataGridView.CurrentCell IsNot Nothing AndAlso Me.DataGridView.CurrentCell.RowIndex = rowIndex Then
                    g.DrawString(intptg.ToString + "%", cellStyle.Font, drawBrushSel, CType(cellBounds.X + 6, Single), CType(cellBounds.Y + 4, Single))
                Else
                    g.DrawString(intptg.ToString + "%", cellStyle.Font, drawBrush, CType(cellBounds.X + 6, Single), CType(cellBounds.Y + 4, Single))
                End If
            End If
        Else
            ' When not running, NotRunningText replaces both bar and percentage.
            If Me.DataGridView.CurrentCell IsNot Nothing AndAlso Me.DataGridView.CurrentCell.RowIndex = rowIndex Then
                g.DrawString(m_NotRunningText, cellStyle.Font, drawBrushSel, CType(cellBounds.X + 6, Single), CType(cellBounds.Y + 4, Single))
            Else
                g.DrawString(m_NotRunningText, cellStyle.Font, drawBrush, CType(cellBounds.X + 6, Single), CType(cellBounds.Y + 4, Single))
            End If
        End If

        backColorBrush.Dispose()
        drawBrushSel.Dispose()
        ' In the running-with-bar branch drawBrush was replaced by a shared system brush that must
        ' not be disposed, while drawBrushSel always holds a brush created here, so only
        ' drawBrushSel is disposed in every case.
        If Not (Running AndAlso ptg > 0) Then drawBrush.Dispose()

    End Sub 'Paint

End Class 'DataGridViewProgressCell
