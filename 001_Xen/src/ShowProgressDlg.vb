''' <summary>
''' Shows a status message while other work runs; the button, or Cancel from the caller, closes it
''' through Invoke, the button also setting the result to Cancel.
''' </summary>
Friend Class ShowProgressDlg

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Invoke(New MethodInvoker(AddressOf Close))
    End Sub

    Friend Sub SetMessage( _
        ByVal message As String)
        MessageLabel.Text = message
        ' DoEvents lets the label repaint while the caller keeps the UI thread busy.
        Application.DoEvents()
    End Sub

    Friend Sub Cancel()
        Invoke(New MethodInvoker(AddressOf Close))
    End Sub

End Class
