''' <summary>Console window of a VM (debug menu): shows the VM's name; a console renderer is not part of it.</summary>
Public Class fVNCViewer
    Inherits Form

    Public Sub New(ByVal Node As XENBrowser.XenVMNode)
        Text = "Konsole - " & Node.Text
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Text = Node.Text})
        Icon = My.Resources.file_backup
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(640, 480)
    End Sub
End Class
