Imports XenAPI
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Xen.Backup
  ''' <summary>
  ''' Holds the connection settings for one XenServer host and its pool, logs in through a XenAPI
  ''' session kept in _Session, and raises Connected after a successful Login and Disconnected from
  ''' Logout.
  ''' </summary>
  Public Class XENServer : Implements IDisposable
    Public ID As Integer
    Public DisplayName As String

    Public Event Connected As ConnectedEventHandler
    Public Delegate Sub ConnectedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Event Disconnected As DisconnectedEventHandler
    Public Delegate Sub DisconnectedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Set only by a successful Login and cleared by Logout; GetMachines and Logout check it before
    ''' using the session.
    ''' </summary>
    Private m_LoggedIn As Boolean = False
    Private WithEvents _Session As Session = Nothing

    Private _Interactive As Boolean = False

    Private m_ServerName As String = String.Empty
    ''' <summary>
    ''' Semicolon-separated entries of the form "server &lt;name&gt;"; Login offers these as
    ''' fallbacks when the current host cannot be reached.
    ''' </summary>
    Private m_PoolServers As String = String.Empty
    Private m_ServerPort As Integer = 80
    Private m_ServerUserName As String = String.Empty
    ''' <summary>
    ''' The password is kept in a SecureString and is turned into a plain string only when
    ''' ServerPassword is read.
    ''' </summary>
    Private m_ServerPassword As New SecureString()

    Public ReadOnly Property Session As Session
      Get
        Return _Session
      End Get
    End Property
    Public ReadOnly Property LoggedIn As Boolean
      Get
        Return m_LoggedIn
      End Get
    End Property

    Public Property Interactive As Boolean
      Get
        Return _Interactive
      End Get
      Set(value As Boolean)
        _Interactive = value
      End Set
    End Property

    ''' <summary>
    ''' Returns Nothing while not logged in; any exception from building the machine list is
    ''' rethrown unchanged.
    ''' </summary>
    Public Function GetMachines(ByVal LoadTemplates As Boolean) As XENMachines
      Try
        If LoggedIn Then
          Return New XENMachines(Me, LoadTemplates)
        End If
      Catch ex As Exception
        Throw
      End Try

      Return Nothing
    End Function

    ''' <summary>
    ''' Opens a second, independent session that is not stored in _Session, so the caller owns it
    ''' and must log it out. A timeout of 0 uses the session's default timeout. Any login failure is
    ''' swallowed and yields Nothing.
    ''' </summary>
    Public Function NewSession(Optional ByVal timeout As Integer = 0) As Session
      Dim mySession As Session

      If timeout = 0 Then
        mySession = New Session(ServerName, ServerPort)
      Else
        mySession = New Session(timeout, ServerName, ServerPort)
      End If

      Try
        mySession.login_with_password(ServerUserName, ServerPassword)
        Return mySession
      Catch ex As Exception
      End Try

      Return Nothing
    End Function

    ''' <summary>
    ''' Tries to log in and follows pool changes: on HOST_IS_SLAVE it switches ServerName to the
    ''' reported master and retries. On other exceptions in interactive mode it asks whether to try
    ''' each untried pool member. Checked holds the lower-cased hosts already attempted, so no host
    ''' is offered twice. Returns True only after a successful login; every other path leaves the
    ''' loop and returns False.
    ''' </summary>
    Public Function Login() As Boolean
      Dim ConPhase As Integer = 1
      Dim Checked As New List(Of String)
      Checked.Add(LCase(ServerName))
      ' Only the first attempt uses the 40000 timeout; the sessions created for redirects and pool
      ' members use the default timeout.
      _Session = New Session(40000, ServerName, ServerPort)
      Do
        ' ConPhase rises by one per HOST_IS_SLAVE redirect. Starting at 1, two redirects make it 3
        ' and end the loop, so at most three hosts are tried this way. Pool-member retries do not
        ' raise it.
        If ConPhase > 2 Then
          Exit Do
        End If
        Try
          _Session.login_with_password(ServerUserName, ServerPassword)
          m_LoggedIn = True
          RaiseEvent Connected(Me, EventArgs.Empty)
          Return True

        Catch ex As Failure
          ' For HOST_IS_SLAVE, ErrorDescription(1) holds the new master's address, so at least two
          ' entries are needed before the redirect can be followed.
          If ex.ErrorDescription.Count > 1 Then
            Try
              Select Case ex.ErrorDescription(0)
                Case "HOST_IS_SLAVE"
                  If Interactive Then
                    Try
                      MessageBox.Show(ServerName & " ist nicht mehr Pool-Master, sondern " & ex.ErrorDescription(1) & "." & vbCrLf & vbCrLf & "Die Verbindung wird nun automatisch zum neuen Pool-Master hergestellt.", "Pool-Master geändert", MessageBoxButtons.OK, MessageBoxIcon.Information)
                      ' When the server has a stored record (ID > 0), the new master name is
                      ' written back to the database so later runs connect to it directly. Errors
                      ' here are swallowed so they cannot block the retry.
                      If ID > 0 Then
                        Dim sqlData As New DataTool(String.Format("Data Source={0};Version=3;", XENBackupSettings.DatabaseForcedFile))
                        sqlData.SetServerName(ID, ex.ErrorDescription(1))
                        sqlData.Dispose()
                      End If

                    Catch
                    End Try
                  End If

                  ServerName = ex.ErrorDescription(1)
                  Checked.Add(LCase(ServerName))
                  ConPhase += 1
                  _Session = New Session(ServerName, ServerPort)
                  Continue Do
                Case Else
                  If Interactive Then
                    DisplayToolCommon.ShowXenError(ex, "Verbindung fehlgeschlagen")
                  End If
              End Select
            Catch
              If Interactive Then
                DisplayToolCommon.ShowXenError(ex, "Verbindung fehlgeschlagen")
              End If
            End Try
          Else
            If Interactive Then
              DisplayToolCommon.ShowXenError(ex, "Verbindung fehlgeschlagen")
            End If
          End If
          ' Any Failure other than a followed redirect ends the attempt without trying pool
          ' members.
          Exit Do
        Catch ex As Exception
          If Interactive Then
            For Each node In PoolServerList
              Dim Name As String = String.Empty
              Dim Server As String = String.Empty
              ' Splits an entry such as "hostB <Node B>" into Server "hostB" and Name "Node B".
              ' The last character of the trimmed tail, the closing bracket, is dropped.
              Dim pos As Integer = InStr(node, "<")
              If pos > 0 Then
                Server = Trim(Mid(node, 1, pos - 1))
                Name = Trim(Mid(node, pos + 1))
                Name = Left(Name, Name.Length - 1)
                If Not Checked.Contains(LCase(Server)) Then
                  Checked.Add(LCase(Server))
                  Select Case MsgBox("Der XenServer konnte nicht erreicht werden (" & ServerName & ")." & vbCrLf & vbCrLf & "Möchten Sie sich mit dem nächsten Pool-Member verbinden?" & vbCrLf & vbCrLf & "Server: " & Server & vbCrLf & "Name: " & Name, MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, Nothing)
                    Case MsgBoxResult.Yes
                      ServerName = Server
                      _Session = New Session(ServerName, ServerPort)
                      ' Continue Do leaves the For Each and retries the login on the chosen
                      ' member.
                      Continue Do

                    ' No skips only this member and moves on to the next one; Cancel stops
                    ' offering members.
                    Case MsgBoxResult.No
                    Case MsgBoxResult.Cancel
                      Exit For
                  End Select
                End If
              End If
            Next
          Else

          End If

          ' Reached when the user declines or cancels every offer, and always in non-interactive
          ' mode, where pool members are never tried.
          Exit Do
        End Try
      Loop While True
      Return False
    End Function

    Public Function Logout() As Boolean
      Dim Result As Boolean = False
      Try
        ' The session is logged out only if it was logged in, but Disconnected is still raised
        ' either way. If logout throws, no event is raised and the result is False, though the
        ' state is still marked logged out.
        If m_LoggedIn Then _Session.logout()
        m_LoggedIn = False
        RaiseEvent Disconnected(Me, EventArgs.Empty)
        Result = True
      Catch ex As Exception
        m_LoggedIn = False
      End Try
      Return Result
    End Function

    Public Property ServerName As String
      Get
        Return m_ServerName
      End Get
      Set(ByVal value As String)
        m_ServerName = value
      End Set
    End Property
    Public Property PoolServers As String
      Get
        Return m_PoolServers
      End Get
      Set(ByVal value As String)
        m_PoolServers = value
      End Set
    End Property
    ''' <summary>
    ''' Rebuilt on every read: PoolServers is split on ";", entries are trimmed and blanks dropped,
    ''' so "a &lt;A&gt;; ;b &lt;B&gt;" gives two entries.
    ''' </summary>
    Public ReadOnly Property PoolServerList As List(Of String)
      Get
        Dim Result As New List(Of String)

        For Each PoolServer In Split(PoolServers, ";")
          If Trim(PoolServer) <> String.Empty Then Result.Add(Trim(PoolServer))
        Next

        Return Result
      End Get
    End Property
    Public Property ServerPort As Integer
      Get
        Return m_ServerPort
      End Get
      Set(ByVal value As Integer)
        m_ServerPort = value
      End Set
    End Property
    Public Property ServerUserName As String
      Get
        Return m_ServerUserName
      End Get
      Set(ByVal value As String)
        m_ServerUserName = value
      End Set
    End Property
    Public Property ServerPassword As String
      Get
        Dim Result As String = String.Empty
        ' The password is copied into an unmanaged BSTR to read it, and ZeroFreeBSTR wipes that
        ' copy even if the conversion throws.
        Dim X As IntPtr = Marshal.SecureStringToBSTR(m_ServerPassword)
        Try
          Result = Marshal.PtrToStringBSTR(X)
        Finally
          Marshal.ZeroFreeBSTR(X)
        End Try
        Return Result
      End Get
      Set(ByVal value As String)
        ' A fresh SecureString replaces the old one, and the characters are appended one at a
        ' time.
        m_ServerPassword = New SecureString()
        For i As Integer = 0 To value.Length - 1
          m_ServerPassword.AppendChar(value.Chars(i))
        Next
      End Set
    End Property

    Public Sub New()
    End Sub
    Public Function GetDownloadURI() As String
      Dim Prefix As String = String.Empty
      Dim Postfix As String = String.Empty

      Prefix = "http"

      If ServerPort <> 80 Then
        Postfix = ":" & ServerPort
      End If

      Return String.Format("{0}://{1}{2}", Prefix, ServerName, Postfix)
    End Function
    Public Sub New(ByVal Server As String)
      ServerName = Server
      ServerPort = 80
      ' Only the user name defaults; the password stays empty until ServerPassword is set.
      ServerUserName = "root"
    End Sub
    Public Sub New(ByVal Server As String, ByVal UserName As String, ByVal Password As String)
      ServerName = Server
      ServerPort = 80
      ServerUserName = UserName
      ServerPassword = Password
    End Sub
    Public Sub New(ByVal Server As String, ByVal Port As Integer, ByVal UserName As String, ByVal Password As String)
      ServerName = Server
      ServerPort = Port
      ServerUserName = UserName
      ServerPassword = Password
    End Sub

    Public Function GetDisplayName() As String
      ' In Visual Basic, an unset (Nothing) DisplayName also compares equal to String.Empty, so an
      ' unnamed server shows as host:port, for example "xs1:80".
      If DisplayName = String.Empty Then
        Return ServerName & ":" & ServerPort
      End If
      Return DisplayName
    End Function

    Public Overrides Function ToString() As String
      Return GetDisplayName()
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' Um doppelte Aufrufe zu erkennen.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
      ' Logout runs only on an explicit Dispose, not from finalization. The flag is set afterward
      ' so a second Dispose does nothing.
      If Not Me.disposedValue Then
        If disposing Then
          Logout()
        End If
      End If
      Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(disposing As Boolean) weiter oben ein.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private Sub _Session_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _Session.PropertyChanged

    End Sub
  End Class

  Public Class BinaryTool
    ''' <summary>
    ''' Compares the first Pattern.Length bytes, each read as a character, with Pattern. It returns
    ''' False on the first mismatch or if Buffer is shorter than Pattern. An empty Pattern also
    ''' gives False, because Result is never set.
    ''' </summary>
    Public Shared Function CheckHeader(ByVal Buffer() As Byte, ByVal Pattern As String) As Boolean
      Dim Result As Boolean = False
      For i As Integer = 0 To Pattern.Length - 1
        If Buffer.Length > i Then
          If Chr(Buffer(i)) = Pattern.Chars(i) Then
            Result = True
          Else
            Result = False
            Exit For
          End If
        Else
          Result = False
          Exit For
        End If
      Next
      Return Result
    End Function
    ''' <summary>
    ''' ASCIIEncoding replaces characters outside 0–127 with "?", so non-ASCII text does not
    ''' round-trip.
    ''' </summary>
    Public Shared Function GetBytesFromString(ByVal Value As String) As Byte()
      Dim ASCII As New System.Text.ASCIIEncoding
      Dim bytes() As Byte = ASCII.GetBytes(Value)
      Return bytes
    End Function

    Public Shared Function GetStringFromBytes(ByVal Bytes() As Byte, ByVal Offset As Integer, ByVal ByteCount As Integer) As String
      Dim ASCII As New System.Text.ASCIIEncoding
      Dim Result As String = ASCII.GetString(Bytes, Offset, ByteCount)
      Return Result
    End Function

    ''' <summary>
    ''' Reads a null-terminated string starting at Offset. ContinueRead stays True when the buffer
    ''' ends before a zero byte, which tells the caller the string may continue in the next buffer.
    ''' If Offset is at or past the end, it returns an empty string and ContinueRead stays True.
    ''' </summary>
    Public Shared Function GetOffset(ByVal Buffer() As Byte, ByVal Offset As Integer, ByRef ContinueRead As Boolean) As String
      Dim Result As String = String.Empty
      Dim ByteCount As Integer = 0
      ContinueRead = True

      For i As Integer = Offset To Buffer.Length - 1
        If Buffer(i) <> &H0 Then
          ByteCount += 1
        Else
          ContinueRead = False
          Exit For
        End If
      Next

      ' Despite the variable name, this is the system's default ANSI code page, not ASCII, so
      ' bytes above 127 decode to local characters.
      Dim ASCIIEncoding As System.Text.Encoding = System.Text.Encoding.Default
      If ByteCount > 0 Then
        Result = ASCIIEncoding.GetString(Buffer, Offset, ByteCount)
      End If
      Return Result
    End Function
  End Class
End Namespace
