Imports System
Imports System.Collections.Generic
Imports System.Threading.Thread
Imports Xen.Backup.[Interface]
Imports System.Security.Cryptography.X509Certificates

Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports System.Xml.Serialization
Imports XenAPI
Imports XENCommon

''' <summary>
''' Server Hilfssocket
''' </summary>
''' <remarks>Startet einen Tcp Server um mit externen WinApps zu kommunizieren</remarks>
Public Class XenBackupServer2
    Implements IDisposable
    Private tcpListener As TcpListener = Nothing
    Private WithEvents tcpClient As TcpClient = Nothing
    ''' <summary>
    ''' Holds the TcpClient of each worker in Connections. The cleanup pass casts every entry to
    ''' TcpClient.
    ''' </summary>
    Friend Clients As New List(Of Object)
    Friend Connections As New List(Of XenBackupServerWorker)

    Public Event RequestRunService As RequestRunServiceEventHandler
    Public Event RequestSetServiceTimer As RequestSetServiceTimerEventHandler

    Private _Listening As Boolean = False
    Private disposedValue As Boolean

    Public ReadOnly Property Listening() As Boolean
        Get
            Return _Listening
        End Get
    End Property

    ''' <summary>
    ''' fire event to requet Service run
    ''' </summary>
    Friend Sub DoRequestRunService()
        ' RaiseEvent runs the handlers synchronously on the calling worker thread.
        RaiseEvent RequestRunService()
    End Sub

    ''' <summary>
    ''' fire event to request Service Timer
    ''' </summary>
    ''' <param name="Value"></param>
    Friend Sub DoRequestServiceTimer(ByVal Value As Integer)
        RaiseEvent RequestSetServiceTimer(Value)
    End Sub

    ''' <summary>
    ''' init Server. Start Listening
    ''' </summary>
    Public Sub New()
        ' Any failure, such as bad host text or a port in use, is swallowed. Listening then stays
        ' False and no accept thread starts.
        Try
            Dim IP As IPAddress = IPAddress.Parse(XENBackupSettings.ServiceHost)
            tcpListener = New TcpListener(IP, XENBackupSettings.ServicePort)
            tcpListener.Start()
            _Listening = True
            Dim myThread As New Thread(AddressOf StartListening)
            ' Background thread, so it never keeps the service process alive.
            myThread.IsBackground = True
            myThread.Start()

        Catch Ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Listening thread start
    ''' </summary>
    Private Sub StartListening()
        ' listening loop
        While Listening
            ' Dispose sets the listener to Nothing, so the loop idles here until Listening turns
            ' False.
            If Not tcpListener Is Nothing Then
                Dim newClient As TcpClient

                ' wait for and accept client
                Try
                    ' Blocks until a client connects. It throws once the listener is stopped, and
                    ' the loop then re-checks Listening.
                    newClient = tcpListener.AcceptTcpClient()
                Catch
                    ' default in case of exception
                    newClient = Nothing
                End Try

                ' new client connection
                If Not newClient Is Nothing AndAlso newClient.Connected Then
                    Try
                        ' create array that send welcome message 
                        Dim byteSend() As Byte = Encoding.ASCII.GetBytes("XenBackup Service " & My.Application.Info.Version.ToString)

                        ' get network stream for client
                        Dim stream As NetworkStream = newClient.GetStream()

                        ' send message to client
                        stream.Write(byteSend, 0, byteSend.Length)

                        ' set idle timeout
                        stream.ReadTimeout = 10000

                        ' create new client worker
                        Dim clientWorker As New XenBackupServerWorker(Me, newClient, stream)

                        ' start a worker thread
                        Dim processingThread As New System.Threading.Thread( _
                              AddressOf clientWorker.WaitForCommands)

                        processingThread.IsBackground = True 'avoid thread abort crash

                        ' add client to workers
                        clientWorker.OwnerThread = processingThread

                        ' The worker is added to both lists before its thread starts, so the cleanup
                        ' pass can always find a worker for each client.
                        SyncLock Connections
                            Connections.Add(clientWorker)
                        End SyncLock

                        SyncLock Clients
                            Clients.Add(newClient)
                        End SyncLock

                        processingThread.Start()
                    Catch
                        ' client dropped during setup; release it and keep listening
                        newClient.Close()
                    End Try
                End If
                ' Cleanup runs only after AcceptTcpClient returns. Idle clients are therefore
                ' released only when another connection arrives or the accept fails.
                Try
                    ' check for unconnected clients, if found, remove from
                    ' workers list; this is to free memory of connections
                    ' that were idled out
                    For Each a As TcpClient In Clients
                        ' is client not connected (set by thread)
                        If Not a.Connected Then
                            SyncLock Connections
                                For Each w In Connections
                                    If w.Client.Equals(a) Then

                                        If Not w.OwnerThread Is Nothing Then
                                            Try
                                                w.OwnerThread.Abort()
                                            Catch

                                            End Try
                                        End If

                                        ' Removing from Connections inside its For Each
                                        ' invalidates the enumerator, so the loop must exit right
                                        ' after.
                                        Connections.Remove(w)

                                        ' dispose object by GC
                                        w.Dispose()
                                        w = Nothing
                                        ' item removed, causing exception
                                        Exit For
                                    End If

                                Next
                            End SyncLock
                            ' remove the client from connected client list
                            SyncLock Clients
                                Clients.Remove(a)
                                a = Nothing
                            End SyncLock

                            System.GC.Collect()

                            ' Clients was changed during its own For Each. At most one dead client
                            ' is removed per pass, and the rest wait for the next pass.
                            Exit For
                        End If
                    Next
                Catch
                End Try
            End If
        End While
    End Sub

    ''' <summary>
    ''' Stoppt den Server
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then

            If disposing Then
            End If

            ' The flag is cleared before the listener stops, so the accept loop ends after the
            ' blocked accept throws.
            _Listening = False
            If tcpListener IsNot Nothing Then
                tcpListener.Stop()
            End If
            tcpListener = Nothing
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Event defintions"
    ''' <summary>
    ''' delegate for event RequestRunService
    ''' </summary>
    Public Delegate Sub RequestRunServiceEventHandler()

    ''' <summary>
    ''' delegae for event RequestSetServiceTimer
    ''' </summary>
    ''' <param name="Value"></param>
    Public Delegate Sub RequestSetServiceTimerEventHandler(ByVal Value As Integer)

#End Region

End Class
