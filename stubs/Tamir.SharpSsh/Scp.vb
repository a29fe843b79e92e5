' Stand-in for Tamir.SharpSsh's Scp: copies files to and from a host through SSH.NET's ScpClient.
Namespace Tamir.SharpSsh
    Public Class Scp
        Private ReadOnly Host, User As String
        Private Client As ScpClient
        Public Password As String

        Public Sub New(ByVal host As String, ByVal user As String)
            Me.Host = host
            Me.User = user
        End Sub

        Public Sub Connect()
            Client = New ScpClient(Host, User, Password)
            Client.Connect()
        End Sub

        Public Sub From(ByVal remoteFile As String, ByVal localFile As String)
            Client.Download(remoteFile, New IO.FileInfo(localFile))
        End Sub

        Public Sub [To](ByVal localFile As String, ByVal remoteFile As String)
            Client.Upload(New IO.FileInfo(localFile), remoteFile)
        End Sub

        Public Sub Close()
            Client.Dispose()
        End Sub
    End Class
End Namespace
