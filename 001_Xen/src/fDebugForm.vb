''' <summary>
''' Closes this form when Button1 is clicked.
''' </summary>
Public Class fDebugForm

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
