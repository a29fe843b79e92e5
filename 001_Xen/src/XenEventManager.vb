' Runs the same event pump as XenEventListener, but it is built from a server node and its thread
' starts in the constructor, only when the XenEventListener backup setting is on. RegisterEvents
' logs in and registers once, then, while Listening is True, loops fetching batches and raising
' PoolChanged, HostChanged, VMChanged or VMTaskChanged. Listening starts False, so the thread
' idles until a caller turns it on. StopListener aborts the thread and logs the session out.
' Session is Friend, so code in the same assembly can read or replace it.
Imports XenAPI
Imports System.Threading


Public Class XenEventManager

    Public Event PoolChanged(ByVal XenEvent As XenAPI.Proxy_Event)
    Public Event HostChanged(ByVal XenEvent As XenAPI.Proxy_Event)
    Public Event VMChanged(ByVal XenEvent As XenAPI.Proxy_Event)
    Public Event VMTaskChanged(ByVal XenEvent As Proxy_Event, ByVal dic As CookComputing.XmlRpc.XmlRpcStruct)
    Friend Session As Session = Nothing

    Private ServerID As Integer = Nothing
    Private ListenerProc As Thread = Nothing
    Sub New(ByVal ServerNode As XENBrowser.XenServerNode)
        Try
            ' ServerID is set before the setting check, so it is filled in even when no thread
            ' starts.
            ServerID = ServerNode.Server.ID


            If Xen.Backup.XENBackupSettings.XenEventListener Then
                ' When the setting is off, no thread runs, Session stays Nothing and no event is
                ' ever raised.
                ListenerProc = New Thread(AddressOf RegisterEvents)
                ListenerProc.IsBackground = True
                ListenerProc.Start()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub StopListener()
        Try
            If ListenerProc IsNot Nothing Then
                ' Abort raises ThreadAbortException in RegisterEvents, so the cleanup after its
                ' loop does not run. The logout below covers it.
                ListenerProc.Abort()
                ListenerProc = Nothing
            End If
        Catch ex As Exception
        Finally
            ListenerProc = Nothing
        End Try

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
    ''' Starts False, unlike XenEventListener, so after registering, the loop only sleeps until a
    ''' caller sets Listening.
    ''' </summary>
    Private m_Listening As Boolean = False
    Property Listening() As Boolean
        Get
            Return m_Listening
        End Get
        Set(value As Boolean)
            m_Listening = value
        End Set
    End Property
    Public Sub RegisterEvents()
        Dim al As String() = {"*"}

        Try
            Session = MainApp.XenDataTool.GetServerInfo(ServerID).NewSession(0)


            [Event].register(Session, al)
        Catch ex As Exception
            ' An unreachable server or a refused login ends the listener before its loop.
            Exit Sub
        End Try
        While True

            If Listening Then
                ' Called on the session before every fetch, including the first fetch after a
                ' timeout has swapped in a new session.
                CType(Session, XenObject(Of XenAPI.Session)).ClearEventListeners()

                Try
                    Dim events As Proxy_Event() = [Event].next(Session)

                    ' Only "mod" operations on pool, host and vm objects are forwarded, so
                    ' additions and deletions raise nothing.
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
                                ' Only VM start and stop-type tasks are forwarded, with their
                                ' snapshot. UCase lets "Async.VM.start" match "ASYNC.VM.START".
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

                    ' The 200 ms pause caps fetching at about five batches a second.
                    Thread.Sleep(200)

                Catch ex As Failure
                    Select Case ex.ShortMessage
                        Case "EVENTS_LOST"
                            ' The server reports dropped events, so the subscription restarts on
                            ' the same session and fetching resumes at once.
                            [Event].unregister(Session, al)
                            [Event].register(Session, al)
                            Continue While
                        Case "SESSION_INVALID"
                            ' The session is dropped without a logout, and because Session is
                            ' Nothing the cleanup after the loop is skipped.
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
                    Select Case ex.Status
                        ' A refused connection ends the loop instead of retrying. Statuses other
                        ' than these two loop back at once with no pause.
                        Case Net.WebExceptionStatus.ConnectFailure
                            Session = Nothing
                            Exit While
                        Case Net.WebExceptionStatus.Timeout
                            [Event].unregister(Session, al)
                            ' NewSession returns Nothing when the login fails; the old session is
                            ' then kept.
                            Dim FreshSession As Session = MainApp.XenDataTool.GetServerInfo(ServerID).NewSession(0)
                            If FreshSession IsNot Nothing Then
                                Try
                                    ' Runs only once a new session exists, and errors are ignored
                                    ' because the old session is being replaced.
                                    Session.logout()
                                Catch logoutEx As Exception

                                End Try
                                Session = FreshSession
                            End If
                            [Event].register(Session, al)

                    End Select
                    Continue While
                Catch ex As Exception
                    ' Any other error ends the loop and falls through to the cleanup below.
                    Exit While
                End Try
            Else
                ' While paused, Listening is checked once a second, so turning it on can take up
                ' to 1000 ms to take effect.
                Thread.Sleep(1000)
            End If




        End While
        ' Best-effort unregister and logout. It is skipped when an exit path has already cleared
        ' Session.
        If Session IsNot Nothing Then
            Try
                [Event].unregister(Session, al)
                Session.logout()
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
