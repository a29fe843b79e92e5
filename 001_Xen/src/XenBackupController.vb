''' <summary>
''' The GUI's TCP client of the backup service's command server (XenBackupServer2): plain ASCII,
''' one command per write without line end, one answer per command. The server drops a
''' connection idle for 10 s, so a call that finds it dropped connects anew.
''' </summary>
Public Class XenBackupController
    Public Event Connected()
    Public Event Disconnected()

    Private _Client As Sockets.TcpClient
    Private _Lock As New Object

    Public Sub New(ByVal AutoConnect As Boolean)
        If AutoConnect Then Connect()
    End Sub

    Public ReadOnly Property IsConnected As Boolean
        Get
            Return _Client IsNot Nothing
        End Get
    End Property

    ''' <summary>Opens the connection and reads the welcome line.</summary>
    Public Function Connect() As Boolean
        Dim Result As Boolean = False
        SyncLock _Lock
            Close()
            Try
                _Client = New Sockets.TcpClient(Xen.Backup.XENBackupSettings.ServiceHost, Xen.Backup.XENBackupSettings.ServicePort)
                _Client.ReceiveTimeout = 10000
                ReadAnswer()
                Result = True
            Catch ex As Exception
                Close()
            End Try
        End SyncLock
        If Result Then RaiseEvent Connected() Else RaiseEvent Disconnected()
        Return Result
    End Function

    Public Sub Disconnect()
        Dim Was As Boolean
        SyncLock _Lock
            Was = IsConnected
            Close()
        End SyncLock
        If Was Then RaiseEvent Disconnected()
    End Sub

    Public Sub EnsureConnected()
        If Dropped() Then Connect()
    End Sub

    Private Function Dropped() As Boolean
        SyncLock _Lock
            Try
                ' Readable while idle means the server closed the connection (or sent its last words).
                Return _Client Is Nothing OrElse Not _Client.Connected OrElse _Client.Client.Poll(0, Sockets.SelectMode.SelectRead)
            Catch ex As Exception
                Return True
            End Try
        End SyncLock
    End Function

    Private Sub Close()
        If _Client IsNot Nothing Then _Client.Close()
        _Client = Nothing
    End Sub

    ''' <summary>Reads one answer: what arrives until the line stays quiet.</summary>
    Private Function ReadAnswer() As String
        Dim Buffer(8191) As Byte, Answer As New Text.StringBuilder
        Dim Stream As Sockets.NetworkStream = _Client.GetStream
        Dim Length As Integer = Stream.Read(Buffer, 0, Buffer.Length)
        Do While Length > 0
            Answer.Append(Text.Encoding.ASCII.GetString(Buffer, 0, Length))
            If Not _Client.Client.Poll(30000, Sockets.SelectMode.SelectRead) Then Exit Do
            Length = Stream.Read(Buffer, 0, Buffer.Length)
        Loop
        If Answer.Length = 0 Then Throw New IO.IOException("Connection closed")
        Return Answer.ToString
    End Function

    ''' <summary>Sends one command; False when the service can't be reached.</summary>
    Public Function ExecuteCommandStr(ByVal Cmd As String, ByRef Answer As String) As Boolean
        For Attempt As Integer = 1 To 2
            EnsureConnected()
            SyncLock _Lock
                If _Client Is Nothing Then Return False
                Try
                    Dim Data As Byte() = Text.Encoding.ASCII.GetBytes(Cmd)
                    _Client.GetStream.Write(Data, 0, Data.Length)
                    Answer = ReadAnswer()
                    Return True
                Catch ex As Exception
                    Close()
                End Try
            End SyncLock
        Next
        Return False
    End Function

    Private Function Execute(ByVal Cmd As String) As String
        Dim Answer As String = String.Empty
        ExecuteCommandStr(Cmd, Answer)
        Return Answer
    End Function

    Private Sub ShowAnswer(ByVal Cmd As String)
        Dim Answer As String = String.Empty
        If Not ExecuteCommandStr(Cmd, Answer) Then Answer = "Der Dienst läuft nicht."
        MessageBox.Show(Answer, Cmd, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>The service's job list as XML, as JobListControl parses it.</summary>
    Public Function GetJobList() As String
        Return Execute("GET PROCESSLIST")
    End Function

    Public Function CancelJob2(ByVal ServerID As Integer, ByVal ThreadGUID As String, ByVal TaskUUID As String, ByVal JobID As Integer) As Boolean
        Return Execute(String.Format("JOB CANCEL {0} {1} {2} {3}", ServerID, ThreadGUID, TaskUUID, JobID)) = "OK"
    End Function

    Public Sub RunScheduler()
        Execute("RUN SCHEDULER")
    End Sub

    ''' <summary>Makes the service reopen XENBackupSettings.DatabaseForcedFile.</summary>
    Public Sub UpdateDatabase()
        Execute("GET DATABASE")
    End Sub

    Public Sub Ping()
        ShowAnswer("PING")
    End Sub

    Public Sub GetRunTime()
        ShowAnswer("GET RUNTIME")
    End Sub

    Public Sub GetDatabasePath()
        ShowAnswer("GET DATABASEPATH")
    End Sub

    Public Sub GetServiceTimer()
        ShowAnswer("GET SERVICETIMER")
    End Sub
End Class
