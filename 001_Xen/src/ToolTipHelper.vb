' Supplies a 16×16 panel showing the about icon that displays ToolTipText through an assigned
' ToolTip component. The text is attached only when the control's handle is created, so ToolTip
' and ToolTipText need to be set before the handle exists.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms

Public Class ToolTipHelper : Inherits System.Windows.Forms.Panel

    ''' <summary>
    ''' The multiline string editor lets the designer enter text with line breaks.
    ''' </summary>
    <Editor(GetType(MultilineStringEditor), GetType(System.Drawing.Design.UITypeEditor))>
    Property ToolTipText As String = String.Empty
    Property ToolTip As System.Windows.Forms.ToolTip

    Public Sub New()
        Me.Size = New Size(16, 16)
        Me.BackgroundImage = My.Resources.about
    End Sub

    Private Sub ToolTipHelper_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        If ToolTip IsNot Nothing AndAlso ToolTipText <> String.Empty Then
            ToolTip.SetToolTip(Me, ToolTipText)
        End If
    End Sub

    Private Sub ToolTipHelper_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        If ToolTip IsNot Nothing AndAlso Me.ToolTipText <> String.Empty Then
        End If
    End Sub

End Class
