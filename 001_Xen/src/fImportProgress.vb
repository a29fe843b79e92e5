Public Class fImportProgress
    Public Event Cancel(ByVal ByUser As Boolean)

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Only the button raises ByUser True; its DialogResult closes modal use.
        RaiseEvent Cancel(True)
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.Icon = My.Resources.file_backup
    End Sub
End Class
