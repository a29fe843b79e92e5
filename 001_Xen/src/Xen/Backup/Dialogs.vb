' Shows a folder picker rooted at My Computer with the given path preselected, and returns the
' chosen path, or String.Empty when the dialog ends any other way than OK.
Imports System.Windows.Forms

Namespace Xen.Backup
    Public Class Dialogs
        Shared Function SelectFolderPath(ByVal SelectedPath As String) As String
            Dim FBD As FolderBrowserDialog = New FolderBrowserDialog

            With FBD
                .RootFolder = Environment.SpecialFolder.MyComputer
                .SelectedPath = SelectedPath
                .ShowNewFolderButton = False
                .Description = "Use the tree below to select a folder:"
            End With

            ' Callers can tell a cancel from a pick only by the empty result.
            If FBD.ShowDialog() = DialogResult.OK Then
                Return FBD.SelectedPath
            Else
                'DialogCanceled
                Return String.Empty
            End If
        End Function
    End Class
End Namespace
