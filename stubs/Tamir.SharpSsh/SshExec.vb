' Stand-in for Tamir.SharpSsh's SshExec: runs commands on a host over SSH through SSH.NET's SshClient.
Namespace Tamir.SharpSsh
    Public Class SshExec
        Private ReadOnly Host, User As String
        Private Client As SshClient
        Public Password As String

        Public Sub New(ByVal host As String, ByVal user As String)
            Me.Host = host
            Me.User = user
        End Sub

        Public Sub Connect()
            Client = New SshClient(Host, User, Password)
            Client.Connect()
        End Sub

        ''' <summary>Returns what the command wrote to standard output.</summary>
        Public Function RunCommand(ByVal command As String) As String
            Return Client.RunCommand(command).Result
        End Function

        Public Sub Close()
            Client.Dispose()
        End Sub
    End Class
End Namespace
