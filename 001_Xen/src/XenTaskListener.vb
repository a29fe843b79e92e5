' Follows one XenServer task on a background thread and exposes its status, progress and outcome
' to callers. The constructor stores the server ID and task reference and can start the thread at
' once. ListenTask opens its own session and polls the task once a second until it reaches a
' terminal state or a query fails; it then optionally destroys the task, logs out and raises
' TaskGone. Callers read TaskStatus, Progress and HostProperties, which that thread writes, or
' block in WaitUntilDone. While the task is pending, the disk size of the VM named by HostUUID can
' be gathered into HostProperties.
Imports XenAPI

Public Class XenTaskListener
    Public Delegate Sub PoolChangedEventHandler(ByVal XenEvent As XenAPI.Proxy_Event)
    Public Event PoolChanged As PoolChangedEventHandler
    Public Delegate Sub HostChangedEventHandler(ByVal XenEvent As XenAPI.Proxy_Event)
    Public Event HostChanged As HostChangedEventHandler
    Public Delegate Sub VMChangedEventHandler(ByVal XenEvent As XenAPI.Proxy_Event)
    Public Event VMChanged As VMChangedEventHandler
    Public Event TaskGone(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' UUID looked up as a VM by GetVirtualHostSize; while it is empty, no host properties are
    ''' collected.
    ''' </summary>
    Public Property HostUUID As String = String.Empty
    Public Property AutoResolveHostProperties As Boolean = False
    ''' <summary>
    ''' False for a listener that only watches another program's task: that task is left to its owner.
    ''' </summary>
    Public Property DestroyWhenDone As Boolean = True

    Private ServerID As Integer = 0
    ''' <summary>
    ''' Filled only by ResolveHostProperties on the polling thread; HostProperties hands out this
    ''' same instance, not a copy.
    ''' </summary>
    Private hostdictionary As New Dictionary(Of String, String)
    Public ReadOnly Property HostProperties As Dictionary(Of String, String)
        Get
            Return hostdictionary
        End Get
    End Property

    Private Sub ResolveHostProperties(ByVal Session As Session)
        ' Clearing first means a failed lookup leaves the dictionary empty, so the pending branch
        ' of ListenTask tries again on its next poll.
        hostdictionary.Clear()
        Try
            If HostUUID <> String.Empty Then hostdictionary.Add("virtualsize", GetVirtualHostSize(HostUUID, Session))
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sums the virtual sizes of the disk VDIs attached to the VM with the given UUID, skipping CD
    ''' and unknown drives; for example, disks of 10 and 20 GiB plus a CD give 30 GiB. Returns 0
    ''' when there is no session or no UUID, and -1 when any API call throws.
    ''' </summary>
    Public Function GetVirtualHostSize(ByVal HostUUID As String, ByVal Session As Session) As Long
        If Session Is Nothing Then Return 0
        If HostUUID = String.Empty Then Return 0
        Dim result As Long = 0

        Try
            Dim VMRef As XenRef(Of VM) = VM.get_by_uuid(Session, HostUUID)
            Dim VBDs As List(Of XenRef(Of VBD)) = VM.get_VBDs(Session, VMRef)
            For i As Integer = 0 To VBDs.Count - 1
                Dim vbdtype As vbd_type = VBD.get_type(Session, VBDs(i))
                Select Case vbdtype
                    Case vbd_type.Disk
                        Dim VBDVDI As XenRef(Of VDI) = VBD.get_VDI(Session, VBDs(i))
                        Dim vsize As Long = VDI.get_virtual_size(Session, VBDVDI)
                        result += vsize
                    Case vbd_type.CD
                    Case vbd_type.unknown
                End Select
            Next

            Return result
        Catch ex As Exception
        End Try

        Return -1
    End Function
    Public ReadOnly Property Task As XenRef(Of Task)
        Get
            Return _Task
        End Get
    End Property
    Public ReadOnly Property TaskStatus As task_status_type
        Get
            Return _TaskStatus
        End Get
    End Property
    Public ReadOnly Property TaskName As String
        Get
            Return _TaskName
        End Get
    End Property
    Public ReadOnly Property Message As String
        Get
            Return _Message
        End Get
    End Property
    Public ReadOnly Property Progress As Double
        Get
            Return _Progress
        End Get
    End Property

    Private _Task As XenRef(Of Task) = Nothing
    Private _TaskStatus As task_status_type = Nothing
    Private _TaskName As String = String.Empty
    Private _Message As String = String.Empty
    Private _Progress As Double = 0
    Private ListenProc As System.Threading.Thread = Nothing
    ''' <summary>
    ''' With Autostart the thread begins before the caller can set Silent, DestroyWhenDone or
    ''' AutoResolveHostProperties, so those are only sure to apply from the first poll when Start is
    ''' called after setting them.
    ''' </summary>
    Public Sub New(ByVal ServerID As Integer, ByVal TaskName As String, ByVal Message As String, ByVal Task As XenRef(Of Task), ByVal Autostart As Boolean)
        Try
            Me.ServerID = ServerID
            _Task = Task
            _TaskName = TaskName

            _Message = Message
            If Autostart = True Then Start()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Wartet bis der durch die Klasse definierte Task entweder fertig ist oder eine angegebene Anzahl von Millisekunden vergangen ist.
    ''' </summary>
    ''' <param name="Milliseconds">Die Anzahl der Millisekunden, die maximal auf den Abschluss gewartet werden soll, bis der Monitor abgebrochen wird.</param>
    Public Sub WaitUntilDone(ByVal Milliseconds As Integer)
        Dim sw As New Stopwatch

        sw.Start()
        Try
            ' Checks every half second, so the call can return up to about 500 ms after the task
            ' leaves pending, and can overshoot the limit by as much.
            While sw.ElapsedMilliseconds < Milliseconds
                System.Threading.Thread.Sleep(500)
                If _TaskStatus <> task_status_type.pending Then
                    Exit Sub
                End If
            End While
            ' On timeout the polling thread is aborted and its reference dropped; if Start was
            ' never called, ListenProc is Nothing and the resulting exception is swallowed.
            If ListenProc.IsAlive = True Then
                ListenProc.Abort()
                ListenProc = Nothing
            End If
        Catch ex As Exception

        Finally
            sw.Stop()
        End Try
    End Sub

    Public Sub Start()
        Try
            ListenProc = New Threading.Thread(AddressOf ListenTask)
            ListenProc.IsBackground = True
            ListenProc.Start()
        Catch ex As Exception
        End Try
    End Sub

    Private _Silent As Boolean = True
    Public Property Silent As Boolean
        Get
            Return _Silent
        End Get
        Set(value As Boolean)
            _Silent = value
        End Set
    End Property

    Public Sub ListenTask()
        ' Connection details come from the server record for ServerID; if no session can be
        ' opened, the thread ends without raising TaskGone.
        Dim Info As Xen.Backup.XENServer = MainApp.XenDataTool.GetServerInfo(ServerID)
        Dim Session As Session = Nothing
        Try
            Session = Info.NewSession(0)
            Info = Nothing
        Catch ex As Exception
        End Try
        If Session Is Nothing Then Exit Sub
        While True
            Try
                _TaskStatus = XenAPI.Task.get_status(Session, _Task)
                Select Case _TaskStatus
                    Case XenAPI.task_status_type.pending
                        ' The server reports progress as a fraction from 0 to 1, so 0.42 becomes
                        ' 42 here.
                        _Progress = XenAPI.Task.get_progress(Session, _Task) * 100
                        ' just update the progressbar
                        If AutoResolveHostProperties = True AndAlso hostdictionary.Count = 0 Then ResolveHostProperties(Session)
                    Case XenAPI.task_status_type.success
                        _Progress = XenAPI.Task.get_progress(Session, _Task)
                        ' Success...
                        Exit While
                    ' Cancelling counts as final; the loop does not wait for the cancelled state.
                    Case XenAPI.task_status_type.cancelling
                        Exit While
                    Case XenAPI.task_status_type.cancelled
                        Exit While
                    Case XenAPI.task_status_type.failure
                        ' The first element of the error info becomes the log entry's text, while
                        ' the Failure built from the whole array supplies the formatted message
                        ' for both the dialog and the log.
                        Dim errors() As String = XenAPI.Task.get_error_info(Session, _Task)
                        Dim err As New XenAPI.Failure(errors)
                        If Silent = False Then MessageBox.Show(Xen.Backup.DisplayTool.FormatXENError(err), _TaskName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Logging.LogEvent(Logging.enLogState.enLogState_Error, _TaskName, 5000, errors(0), Xen.Backup.DisplayTool.FormatXENError(err), 0)
                        Exit While
                End Select
                System.Threading.Thread.Sleep(1000)
            Catch xe As XenAPI.Failure
                ' A failed query, such as one on a task that no longer exists, ends the polling;
                ' TaskGone is raised here and again after logout, so handlers can receive it
                ' twice.
                RaiseEvent TaskGone(Me, EventArgs.Empty)
                Exit While
            Catch ex As Exception
                ' handled
                RaiseEvent TaskGone(Me, EventArgs.Empty)
                Exit While
            End Try
        End While
        Try
            ' A task of the program's own is destroyed after every terminal state, so its status
            ' and error info cannot be queried afterwards.
            If _Task Is Nothing = False AndAlso DestroyWhenDone Then XenAPI.Task.destroy(Session, _Task)
        Catch ex As Exception

        End Try
        Try
            Session.logout()
        Catch ex As Exception

        Finally
            Session = Nothing
            ' Raised on every path that obtained a session, whatever the outcome, so subscribers
            ' can read the final state and release the listener.
            RaiseEvent TaskGone(Me, EventArgs.Empty)
        End Try
    End Sub
End Class
