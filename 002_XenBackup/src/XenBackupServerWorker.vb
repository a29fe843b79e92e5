Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.ServiceProcess
Imports System.Threading
Imports System.IO
Imports System.IO.Directory
Imports Xen.Common
Imports System.Net.Sockets
Imports XenAPI


''' <summary>
''' Serves one TCP client: WaitForCommands reads ASCII text commands from the stream, dispatches
''' them and writes replies through SendAnswer, then disposes the stream and client when the session
''' ends.
''' </summary>
Public Class XenBackupServerWorker
    Implements IDisposable

    Friend OwnerThread As Thread = Nothing
    ''' <summary>
    ''' Assigned only by the constructor and cleared by Dispose; after disposal Stream returns
    ''' Nothing and SendAnswer reports False.
    ''' </summary>
    Public _Stream As NetworkStream
    Public _Client As TcpClient
    Public _Server As XenBackupServer2

    Public ReadOnly Property Stream As NetworkStream
        Get
            Return _Stream
        End Get
    End Property

    Public ReadOnly Property Client As TcpClient
        Get
            Return _Client
        End Get
    End Property

    Public ReadOnly Property Server As XenBackupServer2
        Get
            Return _Server
        End Get
    End Property

    ''' <summary>
    ''' Builds the help text returned by HELP; each line ends with vbNewLine and the whole text goes
    ''' out in one SendAnswer write.
    ''' </summary>
    Private Function Commandlist() As String
        Dim Ret As String = String.Empty

        Ret &= "==========================================" & vbNewLine
        Ret &= "XENBackup Service - Command List" & vbNewLine
        Ret &= "==========================================" & vbNewLine
        Ret &= "GET CONNECTIONS" & vbNewLine
        Ret &= "GET DATABASE" & vbNewLine
        Ret &= "GET DATABASEPATH" & vbNewLine
        Ret &= "GET PROCESSLIST" & vbNewLine
        Ret &= "GET RUNTIME" & vbNewLine
        Ret &= "GET SERVICETIMER" & vbNewLine
        Ret &= "GET TIME" & vbNewLine
        Ret &= "GET VERSION" & vbNewLine
        Ret &= "HELLO" & vbNewLine
        Ret &= "HELP" & vbNewLine
        Ret &= "JOB CANCEL {SERVERID} {ThreadGUID} {TaskUUID} {JOBID}" & vbNewLine
        Ret &= "LIST JOBS" & vbNewLine
        Ret &= "PING" & vbNewLine
        Ret &= "RUN AUTODELETEEVENTS" & vbNewLine
        Ret &= "RUN SCHEDULER" & vbNewLine
        Ret &= "==========================================" & vbNewLine

        Return Ret
    End Function

    ''' <summary>
    ''' Runs the session loop on the calling thread until the peer closes the connection or an
    ''' exception escapes; every exit path reaches Dispose in the Finally block, so the worker
    ''' cannot be reused afterwards.
    ''' </summary>
    Sub WaitForCommands()
        Try
            While (True)

                ' An upper bound of 1024 gives a 1025-byte buffer; longer input is gathered by the
                ' DataAvailable loop below.
                Dim bytes As Byte() = New [Byte](1024) {}
                Dim length As Integer = 0
                Dim data As [String] = String.Empty

                ' A read that waits more than 10 seconds for data throws, which lands in the outer
                ' Catch and ends the session, so idle clients are dropped.
                Stream.ReadTimeout = 10000
                length = Stream.Read(bytes, 0, bytes.Length)
                ' Zero bytes means the remote side closed the stream; leaving the loop lets
                ' Finally dispose the worker.
                If length = 0 Then Exit While
                data = Encoding.ASCII.GetString(bytes, 0, length)

                ' Only bytes already buffered are appended; bytes arriving after this check are
                ' read as the start of a new command.
                While (Stream.DataAvailable)
                    length = Stream.Read(bytes, 0, bytes.Length)
                    If length > 0 Then data &= Encoding.ASCII.GetString(bytes, 0, length) Else Exit While
                End While

                ' ====== do Work
                If data <> String.Empty Then
                    ' Commands match only when sent with single spaces and no line terminator; for
                    ' example "get time" becomes {"get","time"} and UCase makes both keyword
                    ' checks match.
                    Dim CommandItems As String() = Split(data, " ")
                    Dim CommandMain As String = UCase(CommandItems(0))

                    If CommandMain = "HELP" Then ' HELP
                        SendAnswer(Commandlist())

                    ElseIf CommandMain = "PING" Then ' PING
                        SendAnswer("PONG")

                    ElseIf CommandMain = "HELLO" Then ' HELLO
                        SendAnswer("HI, THERE :)")

                    ElseIf CommandMain = "RUN" Then

                        ' A RUN with no second token throws IndexOutOfRange here; the outer Catch
                        ' answers with the error and closes the session. The same holds for LIST,
                        ' GET, SET and JOB.
                        Dim CommandTask As String = UCase(CommandItems(1))
                        If CommandTask = "SCHEDULER" Then ' RUN SCHEDULER
                            ' OK is sent as soon as the request call returns, so the reply does
                            ' not report the scheduler's outcome.
                            Server.DoRequestRunService()
                            SendAnswer("OK")

                        ElseIf CommandTask = "AUTODELETEEVENTS" Then ' RUN AUTODELETEEVENTS
                            Dim DeletedEvents As Integer = Logging.AutoDeleteEventLog()
                            SendAnswer(DeletedEvents & " Event/s deleted.")

                        Else
                            SendAnswer("UNKNOWN COMMAND <" & data & ">")

                        End If

                    ElseIf CommandMain = "LIST" Then

                        Dim CommandTask As String = UCase(CommandItems(1))
                        If CommandTask = "JOBS" Then ' LIST JOBS
                            SendAnswer("Es laufen derzeit " & Xen.Backup.ThreadingTool.TaskThreads.Count & " Jobs")

                        Else
                            SendAnswer("UNKNOWN COMMAND <" & data & ">")

                        End If

                    ElseIf CommandMain = "GET" Then ' GET ??? ???

                        Dim CommandTask As String = UCase(CommandItems(1))
                        If CommandTask = "RUNTIME" Then ' GET RUNTIME
                            ' The Date converts implicitly to its string form; the log entry
                            ' records whether the write reached the client.
                            If SendAnswer(Variables.ServiceStartDate) Then
                                Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Service", 0, "Runtime request succeed.", Variables.ServiceStartDate, 0)
                            Else
                                Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Service", 0, "Runtime request failed", Variables.ServiceStartDate, 0)
                            End If

                        ElseIf CommandTask = "PROCESSLIST" Then ' GET PROCESSLIST
                            SendAnswer(ClientTool.SendJobListXML(Me))


                        ElseIf CommandTask = "DATABASEPATH" Then ' GET DATABASEPATH
                            SendAnswer(Xen.Backup.XENBackupSettings.DatabaseForcedFile)

                        ElseIf CommandTask = "SERVICETIMER" Then ' GET SERVICETIMER
                            SendAnswer(MainServiceDebug.ServiceTimerDefaultValue)

                        ElseIf CommandTask = "CONNECTIONS" Then ' GET CONNECTIONS
                            SendAnswer("Clients Connected: " & Server.Clients.Count & vbNewLine & _
                                       "Workers: " & Server.Connections.Count)

                        ElseIf CommandTask = "VERSION" Then ' GET VERSION
                            SendAnswer(My.Application.Info.Version.ToString)

                        ElseIf CommandTask = "TIME" Then ' GET TIME
                            SendAnswer(Now.ToString)

                        ElseIf CommandTask = "DATABASE" Then ' GET DATABASE
                            ' Reopens the database from the forced file path with a SQLite-style
                            ' connection string and swaps the shared MainServiceDebug.XenDataTool
                            ' instance, which CancelJob later uses to set job status; CheckUpdate
                            ' runs on the new instance before OK is sent.
                            Dim XenConnectionString As String = String.Format("Data Source={0};Version=3;", Xen.Backup.XENBackupSettings.DatabaseForcedFile)
                            Dim XenDatabase As New Xen.Backup.DataTool(XenConnectionString)
                            MainServiceDebug.XenDataTool = XenDatabase
                            MainServiceDebug.XenDataTool.CheckUpdate()
                            SendAnswer("OK")
                        Else
                            SendAnswer("UNKNOWN COMMAND <" & data & ">")

                        End If

                    ElseIf CommandMain = "SET" Then
                        Dim CommandTask As String = UCase(CommandItems(1))
                        ' Unknown SET subcommands get no reply at all.
                        If CommandTask = "SERVICETIMER" Then ' SET SERVICETIMER $NEWVALUE
                            ' Implicit String-to-Integer conversion: a non-numeric or missing
                            ' value throws and ends the session through the outer Catch; the
                            ' stored default is changed before the server is asked to apply it.
                            Dim NewValue As Integer = CommandItems(2)
                            MainServiceDebug.ServiceTimerDefaultValue = NewValue
                            Server.DoRequestServiceTimer(NewValue)
                            SendAnswer("OK")

                        End If

                    ElseIf CommandMain = "JOB" Then ' JOB %TASK% ...
                        Dim CommandTask As String = UCase(CommandItems(1))
                        ' Other JOB subcommands get no reply; CancelJob sends its own OK or ERROR
                        ' answer.
                        If CommandTask = "CANCEL" Then ' JOB CANCEL ...
                            CancelJob(CommandItems)
                        End If


                    Else
                        ' The echoed data is the full raw input, including any line breaks.
                        SendAnswer("UNKNOWN COMMAND <" & data & ">")

                    End If

                End If
            End While


        Catch ex As Exception
            ' Reports the exception text to the client; if that write fails while the socket still
            ' claims to be connected, the client is closed here, and Dispose in Finally runs
            ' either way.
            Try
                If SendAnswer("ERROR: " & ex.Message) = False Then
                    If Client.Connected = True Then Client.Close()
                End If
            Catch exx As Exception
            End Try
        Finally
            Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Expects JOB CANCEL {id} {ThreadGUID} {TaskUUID} {JOBID}, six tokens in all; steps run in
    ''' order: cancel the XenAPI task, abort the local thread, mark the job aborted in the database,
    ''' then answer OK. Its own Catch answers ERROR and keeps the session open, unlike failures in
    ''' WaitForCommands.
    ''' </summary>
    Private Sub CancelJob(CommandItems As String())
        Dim SucceedRemove As Boolean = False

        Try
            Dim JobID As Integer
            Dim CountId As String

            Dim ThreadGUID As String
            Dim TaskUUID As String

            ' Example: "JOB CANCEL 2 <guid> <uuid> 17" splits into six tokens and passes; a double
            ' space yields an empty token, which still counts toward the six.
            If CommandItems.Length < 6 Then
                SendAnswer("ERRROR: ARGUMENTS MISSING")
                Exit Sub
            End If

            CountId = CInt(CommandItems(2))
            ThreadGUID = CommandItems(3)
            TaskUUID = CommandItems(4)

            JobID = CInt(CommandItems(5))


            ' ABORT TaskUUID wenns gerade läuft
            If TaskUUID <> String.Empty Then
                Dim ChancelTaskResult As Boolean = CancelTaskUUID(CountId, TaskUUID)
                If ChancelTaskResult Then
                    Logging.LogEvent(Logging.enLogState.enLogState_Info, "Service", 0, "Task cancelled", "TaskUUID: " & TaskUUID, 0)
                Else
                    Logging.LogEvent(Logging.enLogState.enLogState_Warning, "Service", 0, "Task cancel failed", "TaskUUID: " & TaskUUID, 0)
                End If
            End If

            If ThreadGUID <> String.Empty Then
                Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Service", 0, "Chancelling Thread: " & ThreadGUID, "TaskUUID: " & TaskUUID, 0)

                ' A malformed GUID throws FormatException here, so the job status below is not
                ' updated and the client gets an ERROR answer.
                Dim CurrThreadGUID As New Guid(ThreadGUID)
                Xen.Backup.ThreadingTool.AbortTask(CurrThreadGUID)

            End If

            ' Runs even when no task or thread was cancelled, so the job is marked aborted
            ' whenever parsing succeeds; it uses the shared XenDataTool, which GET DATABASE may
            ' have replaced.
            MainServiceDebug.XenDataTool.SetJobStatus(JobID, DataTool.eJobStatus.enJobStatus_Aborted, String.Empty, String.Empty)

            SendAnswer("OK")

        Catch ex As Exception
            SucceedRemove = False

            Try
                SendAnswer("ERROR: " & ex.Message)
            Catch exx As Exception

            End Try
        End Try
    End Sub


    ''' <summary>
    ''' The cancel path is guarded by ServerTaskCount &gt; 0 and ServerID &gt; 0; inside it a
    ''' failing async_cancel is swallowed so Logout still runs. The result is True when the final
    ''' Return is reached, and an exception yields the default False.
    ''' </summary>
    Private Function CancelTaskUUID(ServerID As Integer, UUID As String) As Boolean
        Try
            Dim XenServerInfo As XENServer
            Dim ServerTaskCount As Integer = 0

            If ServerTaskCount > 0 Then
                If ServerID > 0 Then
                    XenServerInfo = MainServiceDebug.XenDataTool.GetServerInfo(ServerID)
                    If XenServerInfo.Login = True Then
                        Try
                            XenAPI.Task.async_cancel(XenServerInfo.Session, UUID)
                        Catch ex As Exception

                        End Try
                        XenServerInfo.Logout()
                        XenServerInfo = Nothing
                    End If

                End If
            End If

            Return True

        Catch ex As Exception

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sends Value as ASCII bytes, with characters outside ASCII becoming '?', and returns True
    ''' only when a client exists and is connected, the stream is present and the write did not
    ''' throw; all exceptions are swallowed and reported as False.
    ''' </summary>
    Friend Function SendAnswer(Value As String) As Boolean
        Try
            Dim Connected As Integer

            ' Connected is an Integer used as a flag; 0 converts to False and 1 to True in the If
            ' below.
            If Client Is Nothing OrElse Client.Connected = False Then Connected = 0 Else Connected = 1
            If Connected Then
                If Stream Is Nothing = False Then ' Answer normal
                    Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(Value)
                    Stream.Write(msg, 0, msg.Length)
                    msg = Nothing

                    Return True
                End If
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Dispose closes both the stream and the client, so they belong to this worker once passed in.
    ''' </summary>
    Public Sub New(ByVal Server As XenBackupServer2, ByVal Client As TcpClient, ByVal Stream As NetworkStream)
        Me._Stream = Stream
        Me._Client = Client
        Me._Server = Server
    End Sub

    Private disposedValue As Boolean

    ''' <summary>
    ''' Closes and releases the stream, then closes the client if still connected, swallowing errors
    ''' from each so one failure does not stop the other; disposedValue is set even when disposing
    ''' is False, so repeated calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Try
                    If _Stream Is Nothing = False Then
                        _Stream.Close()
                        _Stream.Dispose()
                    End If
                Catch ex As Exception
                Finally
                    _Stream = Nothing
                End Try

                If _Client Is Nothing = False Then
                    Try
                        If _Client.Connected Then _Client.Close()
                    Catch ex As Exception
                    Finally
                    End Try
                End If

            End If

        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
