Imports DevComponents.DotNetBar.Controls

Public Class DatagridviewBuffered
    Inherits DataGridViewX
    ''' <summary>
    ''' Turns on double buffering so the grid paints fully off-screen and redraws without flicker.
    ''' </summary>
    Public Sub New()
        MyBase.SetStyle(ControlStyles.UserPaint, True)
        MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        MyBase.SetStyle(ControlStyles.DoubleBuffer, True)
    End Sub

End Class
