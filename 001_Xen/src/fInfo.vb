''' <summary>The About box: product, version and copyright from My.Application.Info.</summary>
Public Class fInfo
    Inherits Form

    Public Sub New()
        ' Setting DialogResult on the button makes a click close the modal dialog without a Click
        ' handler.
        Dim Ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Text = String.Format("{0}{3}Version {1}{3}{2}", My.Application.Info.ProductName, My.Application.Info.Version, My.Application.Info.Copyright, vbNewLine)})
        Controls.Add(Ok)
        AcceptButton = Ok
        ' With the same button as AcceptButton and CancelButton, both Enter and Esc close the box
        ' with DialogResult.OK.
        CancelButton = Ok
        Text = "Info"
        Icon = My.Resources.file_backup
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(320, 140)
    End Sub
End Class
