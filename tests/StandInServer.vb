' Class fixture: runs the stand-in XenServer (bin/XenServerStandIn.exe under mono) on a free loopback
' port with a copy of its database in a temp folder, and stops it afterwards.
Public Class StandInServer
    Implements IDisposable

    Public Const User As String = "root", Password As String = "xenroot"
    ''' <summary>
    ''' As an xUnit class fixture, one instance with one folder and one process serves every test of
    ''' the class that uses it.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "xbserver-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly DbFile As String = Path.Combine(Folder, "xenserver-db.xml")
    Public ReadOnly Port As Integer
    Private ReadOnly Proc As Process

    Public ReadOnly Property Url As String
        Get
            Return "http://127.0.0.1:" & Port
        End Get
    End Property

    Public Sub New()
        Dim Bin As String = Path.GetDirectoryName(GetType(StandInServer).Assembly.Location)
        Directory.CreateDirectory(Folder)
        File.Copy(Path.Combine(Bin, "xenserver-db.xml"), DbFile)
        ' Port 0 makes the system pick a free port, and stopping the listener releases it for the
        ' child process.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Port = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
        Proc = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", Path.Combine(Bin, "XenServerStandIn.exe"), Port, DbFile)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Reading stdout asynchronously keeps the child from blocking on a full pipe.
        Proc.BeginOutputReadLine()
        ' Up to 100 connect attempts 100 ms apart, about 10 s; the first success returns, and an
        ' exited process ends the wait early.
        For i As Integer = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", Port)
                End Using
                Return
            Catch ex As SocketException
                If Proc.HasExited Then Exit For
                Threading.Thread.Sleep(100)
            End Try
        Next
        ' Cleans up here because a constructor that throws leaves xUnit no instance to dispose.
        Dispose()
        Throw New InvalidOperationException("XenServerStandIn.exe antwortet nicht auf Port " & Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' WaitForExit makes sure the process has let go of the database file before the folder is
        ' deleted.
        If Not Proc.HasExited Then Proc.Kill()
        Proc.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class
