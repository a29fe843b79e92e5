Imports System.Runtime.InteropServices


Friend Class cTools
    'Zum ermitteln ob ein Laufwerk ein lokales oder Netzwerklaufwerk ist
    ' shlwapi.dll is not there under Mono, where a network path can only be a UNC path.
    Private Shared Function PathIsNetworkPath(ByVal Path As String) As Boolean
        Return Path.StartsWith("\\")
    End Function

    <DllImport("mpr.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function WNetGetConnection(ByVal localName As String, ByVal remoteName As System.Text.StringBuilder, ByRef remoteSize As Integer) As Integer
    End Function

    Const ERROR_SUCCESS = 0
    Const MAX_PATH = 260


    Public Shared Function TCPPortInUse(ByVal IPAdress As String, ByVal Port As Integer) As Boolean
        Dim NetSocket As System.Net.Sockets.Socket
        NetSocket = New System.Net.Sockets.Socket(Sockets.AddressFamily.InterNetwork, Sockets.SocketType.Stream, Sockets.ProtocolType.Tcp)
        Try
            NetSocket.Connect(IPAdress, Port)
            NetSocket.Close()
            TCPPortInUse = True

        Catch ex As Sockets.SocketException
            If ex.ErrorCode = 10061 Then
                TCPPortInUse = False
            End If
        Finally
            NetSocket.Close()
        End Try

    End Function

    Private Shared Sub Main(ByVal args As String())

        Dim mbPath As String = "D:\Temp"

        Dim IsLocale As Boolean = IsLocalPath(mbPath)
        Console.WriteLine(IsLocale.ToString)
        Console.ReadLine()
    End Sub

    Shared Function IsLocalPath(ByVal Path As String) As Boolean
        Return Not PathIsNetworkPath(Path)

    End Function
    Private Declare Auto Function PathIsUNC Lib "shlwapi.dll" Alias "PathIsUNC" (ByVal pszPath As String) As Integer
    Private Shared Function IsUNCPathValid(ByVal spath As String) As Boolean
        Return PathIsUNC(spath) = 1
    End Function
    Shared Function GetUncFromMappedDrive(ByVal sLocalName As String) As String
        Dim UncPath As String = String.Empty
        Dim sPath As String = Space(MAX_PATH)
        Dim iLen As Long = Len(sPath)
        Dim sRoot As String

        'Entfernt die Root zur Ermittlung des Laufwerkbuchstabens
        sRoot = System.IO.Path.GetPathRoot(sLocalName)

        If sRoot.EndsWith("\") Then
            'Wenn die Root mit "\" endet müssen nur die ersten zwei Buchstaben für den 
            'Laufwerkbuchstaben genommen werden.

            sRoot = Mid(sRoot, 1, 2)
        End If


        'Buffer
        Dim uniDest As New System.Text.StringBuilder(300)


        'Für die Ermittlung des letzen Fehlers muss ein ByRef gesetzer Parameter übergeben werden
        Dim iLast As Integer = uniDest.Capacity

        'Wenn unter dem übergebenen Laufwerksbuchtaben eine Network Ressource zurück 
        'gegeben wird, diese ermitteln
        If PathIsNetworkPath(sRoot) Then
            If WNetGetConnection(sRoot, uniDest, iLast) = ERROR_SUCCESS Then
                UncPath = uniDest.ToString & Mid(sLocalName, 3)
            End If
        End If

        Return UncPath
    End Function
End Class
