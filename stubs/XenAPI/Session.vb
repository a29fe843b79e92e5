' Stand-in for the XenServer .NET SDK (namespace XenAPI): session, references, failures, events and HTTP transfers.

Namespace XenAPI

    Public Class XenObject(Of S)
        Implements INotifyPropertyChanged
        Public opaque_ref As String
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub ClearEventListeners()
            PropertyChangedEvent = Nothing
        End Sub
    End Class

    Public Class XenRef(Of T)
        Public ReadOnly opaque_ref As String

        Public Sub New(opaque_ref As String)
            Me.opaque_ref = opaque_ref
        End Sub

        Public Shared Widening Operator CType(r As XenRef(Of T)) As String
            Return If(r Is Nothing, Nothing, r.opaque_ref)
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is XenRef(Of T) AndAlso CType(obj, XenRef(Of T)).opaque_ref = opaque_ref
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(opaque_ref, "").GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            Return opaque_ref
        End Function
    End Class

    Public Class Failure
        Inherits Exception
        Public ReadOnly ErrorDescription As List(Of String)

        Public Sub New(errors As String())
            MyBase.New(Join(errors, " "))
            ErrorDescription = New List(Of String)(errors)
        End Sub

        Public ReadOnly Property ShortMessage As String
            Get
                Return If(ErrorDescription.Count > 0, ErrorDescription(0), Message)
            End Get
        End Property
    End Class

    Public Enum API_Version
        API_2_0
    End Enum

    Public Class Session
        Inherits XenObject(Of Session)
        Public Url As String
        Public uuid As String
        Public this_host As String
        Friend Timeout As Integer

        Public Sub New(host As String, port As Integer)
            Me.New(Threading.Timeout.Infinite, host, port)
        End Sub

        Public Sub New(timeout As Integer, host As String, port As Integer)
            Me.Timeout = timeout
            Url = "http://" & host & ":" & port
        End Sub

        Public Sub login_with_password(username As String, password As String)
            Login(username, password)
        End Sub

        Public Sub login_with_password(username As String, password As String, version As API_Version)
            Login(username, password, Mid(version.ToString(), 5).Replace("_", "."))
        End Sub

        Private Sub Login(ParamArray args As Object())
            opaque_ref = Send(Me, "session.login_with_password", args)
            uuid = opaque_ref
            this_host = Rpc.Call(Me, "session.get_this_host", opaque_ref)
        End Sub

        Public Sub logout()
            Rpc.Call(Me, "session.logout")
        End Sub
    End Class

    Public Class Proxy_Event
        Public class_ As String
        Public operation As String
        Public opaqueRef As String
        Public snapshot As Object
    End Class

    Public Class [Event]
        Public Shared Sub register(s As Session, classes As String())
            Rpc.Call(s, "event.register", CObj(classes))
        End Sub

        Public Shared Sub unregister(s As Session, classes As String())
            Rpc.Call(s, "event.unregister", CObj(classes))
        End Sub

        Public Shared Function [next](s As Session) As Proxy_Event()
            Dim l As New List(Of Proxy_Event)
            For Each h As Hashtable In Rpc.Call(s, "event.next")
                l.Add(New Proxy_Event With {.class_ = h("class"), .operation = h("operation"), .opaqueRef = h("ref"), .snapshot = h("snapshot")})
            Next
            Return l.ToArray()
        End Function
    End Class

    ' HTTP transfers on a raw socket: GET returns the body stream (after the headers), PUT the request body stream.
    Public Class HTTP
        ''' <summary>
        ''' The proxy argument is ignored here, and the connection is plain TCP carrying an HTTP/1.0
        ''' request. The SDK's HTTP class instead connects through a given proxy and uses TLS for
        ''' https URIs.
        ''' </summary>
        Public Shared Function [GET](uri As Uri, proxy As IWebProxy, timeout As Integer) As Stream
            Dim st As Sockets.NetworkStream = Open(uri, "GET", "", timeout)
            Dim head As New StringBuilder()
            Do Until head.ToString().EndsWith(vbCrLf & vbCrLf)
                Dim b As Integer = st.ReadByte()
                If b < 0 Then Throw New WebException("HTTP: connection closed in headers")
                head.Append(ChrW(b))
            Loop
            Dim status As String = Split(head.ToString(), vbCrLf)(0)
            If Split(status, " ").Length < 2 OrElse Split(status, " ")(1) <> "200" Then st.Close() : Throw New WebException("HTTP GET " & uri.AbsolutePath & ": " & status)
            Return st
        End Function

        Public Shared Function PUT(uri As Uri, proxy As IWebProxy, ContentLength As Long, timeout As Integer) As Stream
            Return Open(uri, "PUT", "Content-Length: " & ContentLength & vbCrLf, timeout)
        End Function

        Private Shared Function Open(uri As Uri, verb As String, headers As String, timeout As Integer) As Sockets.NetworkStream
            Dim so As New Sockets.Socket(Sockets.SocketType.Stream, Sockets.ProtocolType.Tcp)
            so.Connect(uri.Host, uri.Port)
            Dim st As New Sockets.NetworkStream(so, True) With {.ReadTimeout = timeout, .WriteTimeout = timeout}
            Dim req As Byte() = Encoding.ASCII.GetBytes(verb & " " & uri.PathAndQuery & " HTTP/1.0" & vbCrLf & "Host: " & uri.Authority & vbCrLf & headers & vbCrLf)
            st.Write(req, 0, req.Length)
            Return st
        End Function
    End Class

End Namespace
