' Copies a virtual disk to another storage repository through the XenAPI. Copy leaves the source
' disk in place. Move requires a halted machine, destroys the source disk and attaches the copy to
' the same machine in the same slot. The caller builds the object with a session, sets VM, VDIRef,
' TargetSR and optionally ShowProgress, then calls one of the two functions. Both start a
' server-side copy task and poll it once a second, updating an optional progress form whose cancel
' button sets the shared Cancel flag that the loop reads; form updates go through delegate helpers
' when called off the UI thread.
Imports DevComponents.DotNetBar
Imports XenAPI

Public Class XENMoveVDI
    ''' <summary>
    ''' Written by the progress form's cancel handler and read by the polling loop of Move and Copy.
    ''' Both reset it to False on entry, so a cancel from an earlier run does not stop the next one.
    ''' </summary>
    Private Cancel As Boolean = False

    ''' <summary>
    ''' When False, no progress form is created, and every form update in Move and Copy is skipped.
    ''' </summary>
    Private _ShowProgress As Boolean = False
    ''' <summary>
    ''' Key is the repository reference passed to the copy task. Value is the record used for the
    ''' free-space check and for names in logs and tags. Value is not re-read from the server, so
    ''' the check uses whatever figures it held when assigned.
    ''' </summary>
    Private _SRRef As KeyValuePair(Of XenRef(Of SR), SR)
    ''' <summary>
    ''' Set only by the constructor and used for every XenAPI call made by this class.
    ''' </summary>
    Private _Session As XenAPI.Session

    ''' <summary>
    ''' Move reads this machine's power state and attaches the new disk to it. Copy only reads its
    ''' name for a tag.
    ''' </summary>
    Private _VM As XenRef(Of VM)
    Public Property VM() As XenRef(Of VM)
        Get
            Return Me._VM
        End Get
        Set(ByVal value As XenRef(Of VM))
            Me._VM = value
        End Set
    End Property

    ''' <summary>
    ''' The disk to copy; Move destroys it once the copy has succeeded and its attachment has been
    ''' found.
    ''' </summary>
    Private _VDIRef As XenRef(Of VDI)
    Public Property VDIRef() As XenRef(Of VDI)
        Get
            Return Me._VDIRef
        End Get
        Set(ByVal value As XenRef(Of VDI))
            Me._VDIRef = value
        End Set
    End Property

    ''' <summary>
    ''' Raised after all cleanup and logging, only when the operation succeeded, on the thread that
    ''' called Move or Copy.
    ''' </summary>
    Public Event ProgressSuccessful()

    Public Property ShowProgress() As Boolean
        Get
            Return Me._ShowProgress
        End Get

        Set(ByVal value As Boolean)
            Me._ShowProgress = value
        End Set
    End Property

    Public Property TargetSR() As KeyValuePair(Of XenRef(Of SR), SR)
        Get
            Return Me._SRRef
        End Get
        Set(ByVal value As KeyValuePair(Of XenRef(Of SR), SR))
            Me._SRRef = value
        End Set
    End Property

    Public ReadOnly Property Session() As Session
        Get
            Return Me._Session
        End Get
    End Property

#Region "Helpers"

    ''' <summary>
    ''' The ByUser argument is ignored; the flag only takes effect the next time the polling loop
    ''' sees the task still pending.
    ''' </summary>
    Private Sub CancelClicked(ByVal ByUser As Boolean)
        Cancel = True
    End Sub

    Private Delegate Sub DlgUpdateMDIForm(ByVal Progress As fImportProgress)
    ''' <summary>
    ''' On the marshalled path the form gets an Owner, while the direct path in Move and Copy makes
    ''' it an MDI child instead.
    ''' </summary>
    Private Sub UpdateMDIForm(ByVal Progress As fImportProgress)
        Progress.Owner = MainApp.MainForm
    End Sub

    Private Delegate Sub DlgDoShowProgress(ByVal Progress As fImportProgress)
    ''' <summary>
    ''' Run on the main form's thread through Invoke when the caller is on another thread, so the
    ''' form is shown from its own thread.
    ''' </summary>
    Private Sub DoShowProgress(ByVal Progress As fImportProgress)
        Progress.Visible = True
        Progress.Show()
    End Sub

    Private Delegate Sub DlgDoCloseProgress(ByVal Progress As fImportProgress)
    ''' <summary>
    ''' Closes and then disposes the form, so it must not be touched again afterwards.
    ''' </summary>
    Private Sub DoCloseProgress(ByVal Progress As fImportProgress)
        Progress.Close()
        Progress.Dispose()
    End Sub

    Private Delegate Sub DlgUpdateProgress(ByVal Progress As fImportProgress, ByVal Value As Integer)
    ''' <summary>
    ''' The value must lie within the progress bar's range; task progress runs from 0 to 1, so
    ''' callers scale it by 100 first.
    ''' </summary>
    Private Sub DoUpdateProgress(ByVal Progress As fImportProgress, ByVal Value As Integer)
        Progress.ProgressBar1.Value = Value
        Progress.ProgressBar1.Refresh()
    End Sub

    Private Delegate Sub DlgUpdateInfo(ByVal Progress As fImportProgress, ByVal Text As String)
    ''' <summary>
    ''' The text carries line-break and bold tags, which the label receives unchanged; RecalcLayout
    ''' makes it re-measure the new text.
    ''' </summary>
    Private Sub DoUpdateInfo(ByVal Progress As fImportProgress, ByVal Text As String)
        Progress.lblVMName.Text = Text
        Progress.lblVMName.RecalcLayout()
    End Sub
#End Region

    ''' <summary>
    ''' Returns False on a machine that is not halted, too little space, task failure, cancel or any
    ''' exception, because both Try blocks catch everything. Returns True only after the new disk is
    ''' attached and tagged.
    ''' </summary>
    Public Function Move()
        ' The only result flag. The outer Finally reads it to write the success log, and the end
        ' of the function reads it to raise the event and to return.
        Dim _success As Boolean = False
        Dim _progress As fImportProgress = Nothing
        ' Starts False, which makes sure Task.cancel is sent at most once even though the flag
        ' stays set across many polls.
        Dim _cancel_sent As Boolean

        Me.Cancel = False

        Dim _VDI As VDI = Nothing

        Try

        Catch e As Exception

        End Try
        Try
            ' A machine that is not halted ends the move before anything is copied. Returning here
            ' still runs the outer Finally, which logs nothing because _success is False.
            Dim _VM As VM = XenAPI.VM.get_record(Me.Session, Me.VM)

            If _VM.power_state <> vm_power_state.Halted Then
                Logging.LogEvent(Logging.enLogState.enLogState_Error, _
                "Move VDI", _
                0, _
                "Move Virtual Disc - failed", _
                "Machine is not halted!" + vbCrLf + "Machine: " + _VM.name_label, _
                0)
                Return False
            End If

            ' The record is kept so its name and size stay available after the original disk is
            ' destroyed.
            _VDI = VDI.get_record(Me.Session, Me.VDIRef)

            ' The source repository name is fetched now because the tag written at the end needs
            ' it, and the source disk no longer exists by then.
            Dim _SRSource As SR = XenAPI.SR.get_record(Me.Session, XenAPI.VDI.get_SR(Me.Session, Me.VDIRef))

            ' do we have enough space ?
            If (Me.TargetSR.Value.physical_size - Me.TargetSR.Value.physical_utilisation - _VDI.virtual_size) < 0 Then
                ' Free space is physical_size minus physical_utilisation, minus the disk's virtual
                ' size. For example, 100 GB size, 70 GB used and a 40 GB disk give -10, so the
                ' move stops here before any task or form exists.
                Logging.LogEvent(Logging.enLogState.enLogState_Error, _
                                "Move VDI", _
                                0, _
                                "Move Virtual Disc - failed", _
                                "Insuffizient Space!" + vbCrLf + "Target Storage Repository: " + Me.TargetSR.Value.name_label + vbCrLf + _
                                "Free Space  : " + Xen.Backup.DisplayTool.ConvertBytes(Me.TargetSR.Value.physical_size - Me.TargetSR.Value.physical_utilisation) + vbCrLf + _
                                "Needed Space: " + Xen.Backup.DisplayTool.ConvertBytes(_VDI.virtual_size), _
                                0)

                Return False
            End If

            ' The attachments are listed before the copy because the original disk is destroyed
            ' later. Their settings are needed to rebuild the attachment for the new disk.
            Dim _vbds As List(Of XenRef(Of XenAPI.VBD)) = XenAPI.VDI.get_VBDs(Me.Session, Me.VDIRef)

            Dim _task As XenRef(Of Task) = Nothing
            Dim _this_task As Task

            ' _progress stays Nothing without ShowProgress, which the Finally block checks before
            ' closing it.
            If Me.ShowProgress Then
                _progress = New fImportProgress
            End If

            Try
                ' show progress
                If Me.ShowProgress Then
                    _progress.Text = "Move Virtual Disk..."
                    ' Each form change checks InvokeRequired and either calls the matching helper
                    ' through Invoke or changes the form directly.
                    If MainApp.MainForm.InvokeRequired Then
                        Dim d As New DlgUpdateMDIForm(AddressOf UpdateMDIForm)
                        MainApp.MainForm.Invoke(d, New Object() {_progress})
                    Else
                        _progress.MdiParent = MainApp.MainForm
                    End If

                    _progress.ProgressBar1.Value = 0
                    _progress.btnCancel.Enabled = True


                    Dim s As String = "Verschiebe Virtual Disk...<br />Quelle: <b>" + _VDI.name_label + "</b><br />Ziel: <b>" + _
                                      Me.TargetSR.Value.name_label + "</b>"

                    If _progress.InvokeRequired Then
                        Dim d As New DlgUpdateInfo(AddressOf DoUpdateInfo)
                        _progress.Invoke(d, New Object() {_progress, s})
                    Else
                        _progress.lblVMName.Text = s
                    End If

                    ' Wires the form's Cancel event to CancelClicked, which is the only way the
                    ' Cancel field gets set during a run.
                    AddHandler _progress.Cancel, AddressOf Me.CancelClicked

                    If MainApp.MainForm.InvokeRequired Then
                        Dim d As New DlgDoShowProgress(AddressOf DoShowProgress)
                        MainApp.MainForm.Invoke(d, New Object() {_progress})
                    Else
                        _progress.Show()
                    End If
                End If

                ' Returns a task reference straight away while the server copies the disk into a
                ' new disk on the target repository. From here on, the inner Finally destroys the
                ' task.
                _task = XenAPI.VDI.async_copy(Me.Session, Me.VDIRef, Me.TargetSR.Key)

                While True

                    ' The record is fetched again on each pass, because status and progress change
                    ' on the server.
                    _this_task = Task.get_record(Me.Session, _task)

                    ' update progress bar
                    If Me.ShowProgress Then
                        If (_progress.InvokeRequired) Then
                            Dim d As New DlgUpdateProgress(AddressOf DoUpdateProgress)
                            ' Two different conversions are used: CInt rounds and Int truncates. A
                            ' progress of 0.456 shows 46 on the invoked path and 45 on the direct
                            ' path.
                            _progress.Invoke(d, New Object() {_progress, CInt(_this_task.progress * 100)})
                        Else
                            _progress.ProgressBar1.Value = Int(_this_task.progress * 100)
                        End If
                        ' Lets the form paint and handle the cancel click when this loop runs on
                        ' the UI thread; without it the button could not be pressed during the
                        ' copy.
                        Windows.Forms.Application.DoEvents()
                    End If

                    ' processed ?
                    Select Case _this_task.Status
                        ' Only the first entry of error_info is logged; the loop ends with
                        ' _success False.
                        Case task_status_type.failure
                            ' failed
                            Logging.LogEvent(Logging.enLogState.enLogState_Error, _
                                "Move VDI", _
                                0, _
                                "Move Virtual Disc - failed", _
                                "Failed to copy VDI" + vbCrLf + "Result: " + _this_task.error_info(0), _
                                0)
                            _success = False
                            Exit While

                        ' A cancel request is only sent while the task is pending. The loop keeps
                        ' polling until the server reports the task as cancelled.
                        Case task_status_type.pending
                            If Me.Cancel And Not _cancel_sent Then
                                _cancel_sent = True
                                Task.cancel(Me.Session, _task)
                                Logging.LogEvent(Logging.enLogState.enLogState_Warning, _
                                    "Move VDI", _
                                    0, _
                                    "Move Virtual Disc - cancelled", _
                                    "Cancelled by user", _
                                    0)
                            End If

                        Case task_status_type.success
                            ' prepare return values
                            _success = True
                            Exit While

                        ' A cancelled task leaves _success False, so no new disk is attached and
                        ' False is returned.
                        Case task_status_type.cancelled
                            Exit While

                        ' Nothing to do while the server is cancelling; the next poll should see
                        ' cancelled.
                        Case task_status_type.cancelling

                    End Select

                    ' Polls once a second; each pass costs one get_record call.
                    Threading.Thread.Sleep(1000)
                End While

                If _success = True Then
                    ' The task record is read once more to get the result, which holds the
                    ' reference of the new disk.
                    Dim _result As String = Task.get_record(Me.Session, _task).result

                    ' The result comes wrapped in an XML value element; removing both tags leaves
                    ' the bare reference string for XenRef.
                    _result = _result.Replace("<value>", String.Empty)
                    _result = _result.Replace("</value>", String.Empty)

                    Dim _VDIRef As XenRef(Of VDI) = New XenRef(Of VDI)(_result)

                    If Me.ShowProgress Then
                        Dim s As String = "Enferne <b>VDI</b> (" + _VDI.name_label + ")"
                        If _progress.InvokeRequired Then
                            Dim d As New DlgUpdateInfo(AddressOf DoUpdateInfo)
                            _progress.Invoke(d, New Object() {_progress, s})
                        Else
                            _progress.lblVMName.Text = s
                        End If
                    End If
                    Dim _VBD As VBD = Nothing
                    'destroy old vdi
                    If _vbds.Count > 0 Then
                        ' Stops at the first attachment that points at the source disk, so only
                        ' that one attachment's settings are carried over.
                        For Each vbd As XenAPI.XenRef(Of XenAPI.VBD) In _vbds
                            Dim _vbd2 As XenAPI.VBD = XenAPI.VBD.get_record(Me.Session, vbd)
                            If _vbd2.VDI.opaque_ref = Me.VDIRef.opaque_ref Then
                                _VBD = _vbd2
                                ' The original disk is destroyed while its attachment record is
                                ' kept in _VBD for the rebuild below.
                                XenAPI.VDI.destroy(Me.Session, Me.VDIRef)
                                Exit For
                            End If
                        Next

                    End If

                    If Me.ShowProgress Then
                        Dim s As String = "Neue <b>VDI</b> (" + _VDI.name_label + ") erzeugen..."
                        If _progress.InvokeRequired Then
                            Dim d As New DlgUpdateInfo(AddressOf DoUpdateInfo)
                            _progress.Invoke(d, New Object() {_progress, s})
                        Else
                            _progress.lblVMName.Text = s
                        End If
                    End If


                    ' Copies bootable, type, mode and userdevice from the old attachment, so the
                    ' new disk takes the same device slot on the machine.
                    Dim _newvbd As New XenAPI.VBD
                    _newvbd.bootable = _VBD.bootable
                    _newvbd.type = _VBD.type
                    _newvbd.mode = _VBD.mode
                    _newvbd.userdevice = _VBD.userdevice
                    _newvbd.VDI = _VDIRef
                    _newvbd.VM = Me.VM


                    ' The disk is read back through the new attachment and then used to write the
                    ' description and tag.
                    Dim o As XenRef(Of VBD) = XenAPI.VBD.create(Me.Session, _newvbd)
                    Dim _newvdi As XenRef(Of VDI) = XenAPI.VBD.get_VDI(Me.Session, o)

                    XenAPI.VDI.set_name_description(Me.Session, _newvdi, "Created " + Format(Today.Date, "yyyy-MM-dd") + " by Evrolor XenBackup")
                    XenAPI.VDI.add_tags(Me.Session, _newvdi, "Moved from " + _SRSource.name_label + " to " + Me.TargetSR.Value.name_label)
                End If

            Catch e As Exception
                ' Any failure after the copy started ends with False. The Finally block below
                ' still closes the form and destroys the task.
                _success = False
                Logging.LogEvent(Logging.enLogState.enLogState_Error, _
                                "Move VDI", _
                                0, _
                                "Move Virtual Disc - failed", _
                                e.Message, _
                                0)
            Finally
                ' Runs on every exit from the inner Try, so the progress form does not outlive the
                ' operation.
                If Me.ShowProgress Then
                    If _progress IsNot Nothing Then
                        If (_progress.InvokeRequired) Then
                            Dim d As New DlgDoCloseProgress(AddressOf DoCloseProgress)
                            _progress.Invoke(d, New Object() {_progress})
                        Else
                            _progress.Close()
                            _progress.Dispose()
                        End If

                    End If
                End If
                ' The task record is destroyed on every exit path once it exists.
                If _task IsNot Nothing Then
                    Task.destroy(Me.Session, _task)
                End If
            End Try

        Catch e As Exception
            ' Catches errors thrown before the inner Try, such as reading the machine, disk or
            ' repository records, and errors thrown by the inner Finally itself.
            Logging.LogEvent(Logging.enLogState.enLogState_Error, _
                            "Move VDI", _
                            0, _
                            "Move Virtual Disc - failed", _
                            e.Message, _
                            0)
        Finally
            ' Writes the success log here so it sits alongside the other logs of this run, using
            ' the source disk name kept in _VDI.
            If _success = True Then
                Logging.LogEvent(Logging.enLogState.enLogState_Info, _
                                            "Move VDI", _
                                            0, _
                                            "Move Virtual Disc - successful", _
                                            "Quelle: " + _VDI.name_label + vbCrLf + "Ziel: " + Me.TargetSR.Value.name_label, _
                                            0)
            End If
        End Try

        ' Raised only after both Finally blocks have run, so handlers see the form closed and the
        ' task destroyed.
        If _success Then
            RaiseEvent ProgressSuccessful()
        End If

        ' Declared without a return type, so the Boolean is returned as an Object.
        Return _success

    End Function

    ''' <summary>
    ''' Same flow as Move up to the end of the copy task, but without the power-state check. The
    ''' source disk and its attachments are left alone, and the new disk is only described and
    ''' tagged, not attached.
    ''' </summary>
    Public Function Copy()
        Dim _success As Boolean = False
        Dim _progress As fImportProgress = Nothing
        Dim _cancel_sent As Boolean

        Me.Cancel = False

        Dim _VDI As VDI = Nothing

        Try

        Catch e As Exception

        End Try
        Try
            ' The machine record is only used for the source-machine tag written after success.
            Dim _VM As VM = XenAPI.VM.get_record(Me.Session, Me.VM)
            _VDI = VDI.get_record(Me.Session, Me.VDIRef)


            Dim _SRSource As SR = XenAPI.SR.get_record(Me.Session, XenAPI.VDI.get_SR(Me.Session, Me.VDIRef))

            ' do we have enough space ?
            If (Me.TargetSR.Value.physical_size - Me.TargetSR.Value.physical_utilisation - _VDI.virtual_size) < 0 Then
                ' Same free-space rule as Move; a shortage returns False before any task or
                ' progress form exists.
                Logging.LogEvent(Logging.enLogState.enLogState_Error, _
                                "Copy VDI", _
                                0, _
                                "Copy Virtual Disc - failed", _
                                "Insuffizient Space!" + vbCrLf + "Target Storage Repository: " + Me.TargetSR.Value.name_label + vbCrLf + _
                                "Free Space  : " + Xen.Backup.DisplayTool.ConvertBytes(Me.TargetSR.Value.physical_size - Me.TargetSR.Value.physical_utilisation) + vbCrLf + _
                                "Needed Space: " + Xen.Backup.DisplayTool.ConvertBytes(_VDI.virtual_size), _
                                0)

                Return False
            End If


            ' Declared before the inner Try, so its Finally can see whether a task was ever
            ' started.
            Dim _task As XenRef(Of Task) = Nothing
            Dim _this_task As Task

            If Me.ShowProgress Then
                _progress = New fImportProgress
            End If

            Try
                ' show progress
                If Me.ShowProgress Then
                    _progress.Text = "Copy Virtual Disk..."
                    If MainApp.MainForm.InvokeRequired Then
                        Dim d As New DlgUpdateMDIForm(AddressOf UpdateMDIForm)
                        MainApp.MainForm.Invoke(d, New Object() {_progress})
                    Else
                        _progress.MdiParent = MainApp.MainForm
                    End If

                    _progress.ProgressBar1.Value = 0
                    _progress.btnCancel.Enabled = True


                    Dim s As String = "Kopiere Virtual Disk...<br />Quelle: <b>" + _VDI.name_label + "</b><br />Ziel: <b>" + Me.TargetSR.Value.name_label + "</b>"

                    If _progress.InvokeRequired Then
                        Dim d As New DlgUpdateInfo(AddressOf DoUpdateInfo)
                        _progress.Invoke(d, New Object() {_progress, s})
                    Else
                        _progress.lblVMName.Text = s
                    End If

                    AddHandler _progress.Cancel, AddressOf Me.CancelClicked

                    If MainApp.MainForm.InvokeRequired Then
                        Dim d As New DlgDoShowProgress(AddressOf DoShowProgress)
                        MainApp.MainForm.Invoke(d, New Object() {_progress})
                    Else
                        _progress.Show()
                    End If
                End If

                ' The copy runs on the server into the target repository named by TargetSR.Key.
                _task = XenAPI.VDI.async_copy(Me.Session, Me.VDIRef, Me.TargetSR.Key)

                While True

                    _this_task = Task.get_record(Me.Session, _task)

                    ' update progress bar
                    If Me.ShowProgress Then
                        If (_progress.InvokeRequired) Then
                            Dim d As New DlgUpdateProgress(AddressOf DoUpdateProgress)
                            _progress.Invoke(d, New Object() {_progress, CInt(_this_task.progress * 100)})
                        Else
                            _progress.ProgressBar1.Value = Int(_this_task.progress * 100)
                        End If
                        Windows.Forms.Application.DoEvents()
                    End If

                    ' processed ?
                    Select Case _this_task.Status
                        Case task_status_type.failure
                            ' failed
                            Logging.LogEvent(Logging.enLogState.enLogState_Error, _
                                "Copy VDI", _
                                0, _
                                "Copy Virtual Disc - failed", _
                                "Failed to copy VDI" + vbCrLf + "Result: " + _this_task.error_info(0), _
                                0)
                            _success = False
                            Exit While

                        Case task_status_type.pending
                            ' The cancel request is sent once; the loop then waits for the server
                            ' to report the task as cancelled.
                            If Me.Cancel And Not _cancel_sent Then
                                _cancel_sent = True
                                Task.cancel(Me.Session, _task)
                                Logging.LogEvent(Logging.enLogState.enLogState_Warning, _
                                    "Copy VDI", _
                                    0, _
                                    "Copy Virtual Disc - cancelled", _
                                    "Cancelled by user", _
                                    0)
                            End If

                        Case task_status_type.success
                            ' prepare return values
                            _success = True
                            Exit While

                        Case task_status_type.cancelled
                            Exit While

                        Case task_status_type.cancelling

                    End Select

                    Threading.Thread.Sleep(1000)
                End While

                If _success = True Then
                    Dim _result As String = Task.get_record(Me.Session, _task).result

                    _result = _result.Replace("<value>", String.Empty)
                    _result = _result.Replace("</value>", String.Empty)

                    ' The new disk stays unattached; it is found by the tags added below.
                    Dim _VDIRef As XenRef(Of VDI) = New XenRef(Of VDI)(_result)
                    XenAPI.VDI.set_name_description(Me.Session, _VDIRef, "Created " + Format(Today.Date, "yyyy-MM-dd") + " by Evrolor XenBackup")
                    XenAPI.VDI.add_tags(Me.Session, _VDIRef, "Copy from " + _SRSource.name_label + " to " + _
                                    Me.TargetSR.Value.name_label)
                    ' Adds three separate tags: source and target repository names, copy time in
                    ' long date format, and source machine name.
                    XenAPI.VDI.add_tags(Me.Session, _VDIRef, "Copy date: " + Format(Now(), "LONG DATE"))
                    XenAPI.VDI.add_tags(Me.Session, _VDIRef, "Source VM: " + _VM.name_label)

                End If

            Catch e As Exception
                ' This handler does not change _success. It logs the error, and the Finally below
                ' then releases the form and the task.
                Logging.LogEvent(Logging.enLogState.enLogState_Error, _
                                "Copy VDI", _
                                0, _
                                "Copy Virtual Disc - failed", _
                                e.Message, _
                                0)
            Finally
                If Me.ShowProgress Then
                    If _progress IsNot Nothing Then
                        If (_progress.InvokeRequired) Then
                            Dim d As New DlgDoCloseProgress(AddressOf DoCloseProgress)
                            _progress.Invoke(d, New Object() {_progress})
                        Else
                            _progress.Close()
                            _progress.Dispose()
                        End If

                    End If
                End If
                ' The task record is destroyed on every exit path once it exists.
                If _task IsNot Nothing Then
                    ' Destroying the task only removes the server's task record; the copied disk
                    ' is not affected.
                    Task.destroy(Me.Session, _task)
                End If
            End Try

        Catch e As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, _
                            "Copy VDI", _
                            0, _
                            "Copy Virtual Disc - failed", _
                            e.Message, _
                            0)
        Finally
            If _success = True Then
                Logging.LogEvent(Logging.enLogState.enLogState_Info, _
                                            "Copy VDI", _
                                            0, _
                                            "Copy Virtual Disc - successful", _
                                            "Quelle: " + _VDI.name_label + vbCrLf + "Ziel: " + Me.TargetSR.Value.name_label, _
                                            0)
            End If
        End Try

        If _success Then
            RaiseEvent ProgressSuccessful()
        End If

        Return _success

    End Function

    ''' <summary>
    ''' The session is the only state set here; VM, VDIRef and TargetSR must be assigned before Move
    ''' or Copy is called.
    ''' </summary>
    Public Sub New(ByVal Session As XenAPI.Session)
        Me._Session = Session
    End Sub
End Class
