' Runs a background thread that subscribes a XenAPI session to every event class on one server and
' turns the event stream into .NET events. Start launches RegisterEvents. RegisterEvents logs in
' through the server entry found by ServerID, registers, then loops fetching event batches and
' raising PoolChanged, HostChanged, VMChanged or VMTaskChanged. The Listening flag pauses fetching
' without closing the session, and Cancel aborts the thread and logs the session out. Handlers run
' on the listening thread, not on the UI thread.
Imports XenAPI
Imports System.Threading


Public Class XenEventListener

    ''' <summary>
    ''' Shared by the listening thread and Cancel. It is Nothing until RegisterEvents logs in, and
    ''' most exit paths clear it again.
    ''' </summary>
    Private Session As Session = Nothing

    Private ServerID As Integer = Nothing
    Private ListeningTask As Thread = Nothing
    Public Event PoolChanged(ByVal XenEvent As XenAPI.Proxy_Event)
    Public Event HostChanged(ByVal XenEvent As XenAPI.Proxy_Event)
    Public Event VMChanged(ByVal XenEvent As XenAPI.Proxy_Event)
    Public Event VMTaskChanged(ByVal XenEvent As Proxy_Event, ByVal dic As CookComputing.XmlRpc.XmlRpcStruct)

    Public Sub New(ByVal ServerID As Integer)
        Me.ServerID = ServerID
    End Sub
    Public Sub Start()
        Try

            ' Each call starts a new thread and overwrites this reference, so Cancel can only
            ' abort the most recent one.
            ListeningTask = New Thread(AddressOf RegisterEvents)
            ListeningTask.IsBackground = True
            ListeningTask.Start()

        Catch ex As Exception

        End Try
    End Sub
    Public Sub Cancel()

        If ListeningTask IsNot Nothing Then
            Try
                ' Abort raises ThreadAbortException inside RegisterEvents, and .NET re-raises it
                ' after each catch. The cleanup after the loop is therefore skipped, and the
                ' logout below takes its place.
                ListeningTask.Abort()
            Catch ex As Exception

            Finally
                ListeningTask = Nothing
            End Try
        End If


        Try

            If Session IsNot Nothing Then
                Session.logout()
            End If

        Catch ex As Exception

        Finally
            Session = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Starts True, so the loop fetches as soon as the session is registered. Setting it False
    ''' keeps the session open but stops fetching.
    ''' </summary>
    Private m_Listening As Boolean = True
    Property Listening() As Boolean
        Get
            Return m_Listening
        End Get
        Set(value As Boolean)
            m_Listening = value
        End Set
    End Property
    Public Sub RegisterEvents()
        ' The "*" class list subscribes to every object class, and the Select below filters what
        ' is raised.
        Dim al As String() = {"*"}


        Try
            ' Any exception from the lookup, the login or the register lands in the outer catch
            ' and ends the thread.
            Session = MainApp.XenDataTool.GetServerInfo(ServerID).NewSession(0)


            [Event].register(Session, al)
            While True

                If Listening Then

                    Try
                        ' Only "mod" operations on pool, host and vm objects are forwarded, so
                        ' additions and deletions of those objects raise nothing.
                        Dim events As Proxy_Event() = [Event].next(Session)

                        For Each ev As Proxy_Event In events
                            Select Case ev.class_
                                Case "pool"
                                    Select Case ev.operation
                                        Case "mod"
                                            RaiseEvent PoolChanged(ev)
                                    End Select
                                Case "host"
                                    Select Case ev.operation
                                        Case "mod"
                                            RaiseEvent HostChanged(ev)
                                    End Select

                                Case "vm"
                                    Select Case ev.operation

                                        Case "mod"
                                            RaiseEvent VMChanged(ev)

                                    End Select

                                Case "task"
                                    ' Tasks are forwarded only for VM start and stop-type
                                    ' operations, along with their snapshot. UCase makes the match
                                    ' ignore case, so "Async.VM.start" hits the first case.
                                    Dim x As CookComputing.XmlRpc.XmlRpcStruct = ev.snapshot

                                    If x.ContainsKey("name_label") Then
                                        Select Case UCase(x("name_label"))
                                            Case "ASYNC.VM.START"
                                                RaiseEvent VMTaskChanged(ev, x)
                                            Case "ASYNC.VM.STOP", "ASYNC.VM.SHUTDOWN", "ASYNC.VM.HARD_SHUTDOWN"
                                                RaiseEvent VMTaskChanged(ev, x)
                                        End Select
                                    End If
                            End Select
                        Next

                        ' The 200 ms pause limits the loop to about five fetches a second.
                        Thread.Sleep(200)

                    Catch ex As Failure
                        Select Case ex.ShortMessage
                            Case "EVENTS_LOST"
                                ' The server reports dropped events, so the subscription is
                                ' restarted on the same session and the loop resumes at once.
                                [Event].unregister(Session, al)
                                [Event].register(Session, al)
                                Continue While
                            Case "SESSION_INVALID"
                                ' If this logout throws, the error escapes to the outer catch, and
                                ' the cleanup below then runs on the still-set session.
                                Session.logout()
                                Session = Nothing
                                Exit While
                            Case Else
                                Try
                                    [Event].unregister(Session, al)
                                    Session.logout()
                                Catch logoutEx As Exception

                                End Try
                                Session = Nothing
                                Exit While
                        End Select
                    Catch ex As Net.WebException
                        ' Only a timeout is handled. Every other status falls through to Continue
                        ' While and retries at once with no pause.
                        Select Case ex.Status
                            Case Net.WebExceptionStatus.Timeout
                                [Event].unregister(Session, al)
                                ' NewSession returns Nothing when the login fails; the old session
                                ' is then kept.
                                Dim FreshSession As Session = MainApp.XenDataTool.GetServerInfo(ServerID).NewSession(0)
                                If FreshSession IsNot Nothing Then
                                    Try
                                        ' The old session is being dropped, so its logout errors
                                        ' are ignored.
                                        Session.logout()
                                    Catch logoutEx As Exception

                                    End Try
                                    Session = FreshSession
                                End If
                                [Event].register(Session, al)
                        End Select
                        Continue While
                    Catch ex As Exception
                        ' Any other error ends the loop and goes to the cleanup below.
                        Exit While
                    End Try
                Else
                    ' While paused, Listening is checked once a second, so resuming can take up to
                    ' 1000 ms.
                    Thread.Sleep(1000)
                End If

            End While
        Catch ex As Exception
        End Try

        ' Best-effort cleanup for the loop's exits. After SESSION_INVALID and the other Failure
        ' codes, Session is already Nothing, so this is skipped.
        If Session IsNot Nothing Then
            Try
                [Event].unregister(Session, al)
                Session.logout()
                Session = Nothing
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
