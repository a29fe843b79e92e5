' Runs one backup job against a XenServer host: a full VM export, a VM metadata export or a pool
' database dump, each streamed to a file through a single XENExporter. StartBackup checks the
' export folder, logs on, builds a timestamped file name and dispatches by BackupType to one of
' three private export routines. Each routine creates a XenAPI task, downloads over HTTP from the
' session URL, then removes the task, and for a running VM also a temporary snapshot. Exporter
' events are relayed as BackupStarted, BackupProgress, BackupException and BackupCompleted, and
' RaisedBackupCompleted limits BackupCompleted to one raise per run.
Imports XenAPI
Imports System.Threading
Imports Xen.Backup

''' <summary>
''' Server, Machine and BackupType are fixed by the constructor and read-only afterwards; the path,
''' task and compression properties stay writable and are read when StartBackup runs.
''' </summary>
Public Class XENBackup
    Implements Xen.Backup.[Interface].IThreadInstance

    Private m_IsLoggedOn As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses in the Cancel and Progress regions receive its
    ''' events. Compress, CompressLevel, StartDate, SavePath and CancelBackup all delegate to this
    ''' one object, which the constructor creates.
    ''' </summary>
    Private WithEvents Exporter As XENExporter
    ''' <summary>
    ''' Set once BackupCompleted has been raised and reset by StartBackup; checked before every
    ''' raise, so the Finally blocks and Exporter_DownloadCancel together produce at most one
    ''' BackupCompleted per run.
    ''' </summary>
    Private RaisedBackupCompleted As Boolean = False

    ''' <summary>
    ''' BackupException can fire without a following BackupCompleted, as on the export path checks,
    ''' a failed snapshot or a missing pool.
    ''' </summary>
    Public Event BackupCompleted(ByVal sender As Object, ByVal e As BackupCompletedEventArgs)
    Public Event BackupStarted(ByVal sender As Object, ByVal e As BackupStartedEventArgs)
    Public Event BackupProgress(ByVal sender As Object, ByVal e As BackupProgressEventArgs)
    Public Event BackupException(ByVal sender As XENBackup, ByVal e As XENBackupException)


    ''' <summary>
    ''' True from the start of StartBackup until the Finally of the chosen export routine, or until
    ''' StartBackup catches an abort or a XenAPI failure.
    ''' </summary>
    Public IsAlive As Boolean = True
    ''' <summary>
    ''' Set only by the running-VM path of a complete backup, to the download result.
    ''' </summary>
    Public ExportDone As Boolean

    Public Event DebugMessage(ByVal sender As XENBackup, ByVal Message As String)

    Private _CurrentXenTaskID As String = String.Empty
    ''' <summary>
    ''' Unknown until the first StartBackup, InProgress while it runs, and Done once it returns,
    ''' including the early returns for a bad export path.
    ''' </summary>
    Private _Status As [Interface].ThreadInstanceStatus = [Interface].ThreadInstanceStatus.Unknown

    ''' <summary>
    ''' Implements XenTaskRef; holds the opaque task reference only while an export download is in
    ''' progress and is empty otherwise.
    ''' </summary>
    Public ReadOnly Property CurrentXenTaskID() As String Implements [Interface].IThreadInstance.XenTaskRef
        Get
            Return _CurrentXenTaskID
        End Get
    End Property

    Public ReadOnly Property Status() As [Interface].ThreadInstanceStatus Implements [Interface].IThreadInstance.Status
        Get
            Return _Status
        End Get
    End Property

    Private m_JobID As Int32 = 0
    Public Property JobID() As Int32 Implements [Interface].IThreadInstance.JobID
        Get
            Return m_JobID
        End Get
        Set(ByVal value As Int32)
            m_JobID = value
        End Set
    End Property

    ''' <summary>
    ''' When Machine is Nothing, a VM backup still gets a generic label, and an unmatched type such
    ''' as Unknown falls back to a fixed placeholder.
    ''' </summary>
    Public ReadOnly Property GetDisplayName() As String
        Get
            Select Case Me.BackupType
                Case eXenBackupType.VMBackupComplete
                    If Machine Is Nothing Then
                        Return "VM: Complete Backup"
                    Else
                        Return "VM: " & Machine.DisplayName
                    End If
                Case eXenBackupType.VMBackupMeta
                    If Machine Is Nothing Then
                        Return "VM: MetaBase Backup"
                    Else
                        Return "VM: " & Machine.DisplayName & "(MetaBase)"
                    End If
                Case eXenBackupType.PoolBackupMeta
                    Return "Pool Configuration"
                Case Else
                    Return "(unbekannt)"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Typed as Object and read late-bound, so the assigned item must expose TaskID, FileSavePath,
    ''' FileSavePathSub, Compress and CompressLevel or the setter fails at run time. Assigning
    ''' Nothing stores it but leaves the previously copied values in place.
    ''' </summary>
    Private _TaskItem As Object
    Public Property TaskItem() As Object
        Get
            Return _TaskItem
        End Get
        Set(ByVal value As Object)
            _TaskItem = value
            If Not _TaskItem Is Nothing Then
                m_TaskID = TaskItem.TaskID

                m_ExportPath = TaskItem.FileSavePath
                m_ExportPathSub = TaskItem.FileSavePathSub
                Compress = TaskItem.Compress
                ' The stored level is shifted by one before it reaches the exporter, so an item
                ' level of 5 sets the exporter to 6.
                CompressLevel = TaskItem.CompressLevel + 1
            End If
        End Set
    End Property
    Private m_TaskID As Int32 = 0
    Public Property TaskID() As Int32 Implements [Interface].IThreadInstance.TaskID
        Get
            Return m_TaskID
        End Get
        Set(ByVal value As Int32)
            m_TaskID = value
        End Set
    End Property

    ''' <summary>
    ''' No backing field: Compress and CompressLevel both read and write the exporter directly and
    ''' depend on the constructor having created it.
    ''' </summary>
    Public Property Compress() As Boolean
        Get
            Return Exporter.Compress
        End Get
        Set(ByVal value As Boolean)
            Exporter.Compress = value
        End Set
    End Property

    Public Property CompressLevel() As Int32
        Get
            Return Exporter.CompressLevel
        End Get
        Set(ByVal value As Int32)
            Exporter.CompressLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Directory part of the exporter's current output file name.
    ''' </summary>
    Public ReadOnly Property SavePath() As String
        Get
            Return System.IO.Path.GetDirectoryName(Exporter.OutputFileName)
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string instead of failing when no exporter exists.
    ''' </summary>
    Public ReadOnly Property SaveFile() As String
        Get
            If Exporter Is Nothing Then Return String.Empty
            Return Exporter.OutputFileName
        End Get
    End Property

    Public ReadOnly Property LoggedOn() As Boolean
        Get
            Return m_IsLoggedOn
        End Get
    End Property

    Public ReadOnly Property Guid() As System.Guid Implements [Interface].IThreadInstance.Guid
        Get
            Return _Guid
        End Get
    End Property
    ''' <summary>
    ''' Declared without a type, so it holds a boxed Guid. It is created once per instance and
    ''' passed as TaskGuid in every event argument this class raises, which lets listeners match
    ''' events to the job.
    ''' </summary>
    Private _Guid = System.Guid.NewGuid

    Public ReadOnly Property Machine() As XENMachine
        Get
            Return m_Machine
        End Get
    End Property
    Private m_Machine As XENMachine

    Public ReadOnly Property Server() As XENServer
        Get
            Return m_Server
        End Get
    End Property
    Private m_Server As XENServer

    ''' <summary>
    ''' SavedBytes and BytesDone are zeroed by StartBackup and then updated on each Downloading
    ''' event from the exporter's SavedSize and BytesReceived.
    ''' </summary>
    Private m_SavedBytes As Int64 = 0
    Public ReadOnly Property SavedBytes() As Int64
        Get
            Return m_SavedBytes
        End Get
    End Property

    Private m_BytesDone As Int64 = 0
    Public ReadOnly Property BytesDone() As Int64
        Get
            Return m_BytesDone
        End Get
    End Property

    Private m_BytesReceived As Int64 = 0
    Public ReadOnly Property BytesReceived() As Int64
        Get
            Return m_BytesReceived
        End Get
    End Property

    ''' <summary>
    ''' The start time lives on the exporter. Exporter_Downloading measures elapsed time from it, so
    ''' SetStartDate changes the reported duration and rate.
    ''' </summary>
    Public ReadOnly Property StartDate() As Date Implements [Interface].IThreadInstance.StartDate
        Get
            Return Exporter.ExportStart
        End Get
    End Property

    Public Sub SetStartDate(ByVal Value As Date) Implements [Interface].IThreadInstance.SetStartDate
        Exporter.ExportStart = Value
    End Sub

    ''' <summary>
    ''' Takes the export folder from the last path stored in XENBackupSettings and builds the
    ''' exporter from the server's session and credentials, so Server must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal Server As XENServer, ByVal Machine As XENMachine, ByVal BackupType As eXenBackupType)
        m_Machine = Machine
        m_Server = Server
        Me._BackupType = BackupType
        Me.ExportPath = XENBackupSettings.LastBackupPath

        Exporter = New XENExporter(Server.Session, Server.ServerUserName, Server.ServerPassword)
    End Sub
    ''' <summary>
    ''' Logs in only when the server is not already logged in and records the server's resulting
    ''' state; any exception returns False and leaves the stored flag as it was.
    ''' </summary>
    Public Function Logon() As Boolean
        Try
            If Not Me.Server.LoggedIn Then Me.Server.Login()
            Me.m_IsLoggedOn = Me.Server.LoggedIn
            Return Me.m_IsLoggedOn
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Calls the server logout only when this instance recorded a successful logon, swallows any
    ''' error, and always clears the flag.
    ''' </summary>
    Public Sub Logout()
        Try
            If Me.LoggedOn Then Me.Server.Logout()
        Catch ex As Exception
        End Try
        Me.m_IsLoggedOn = False
    End Sub

    Private m_ExportPath As String = String.Empty
    Public Property ExportPath() As String
        Get
            Return m_ExportPath
        End Get
        Set(ByVal value As String)
            m_ExportPath = value
        End Set
    End Property
    Public Property KeepSubFolderName() As String = String.Empty

    Private m_ExportPathSub As String = String.Empty
    Public Property ExportPathSub() As String
        Get
            Return m_ExportPathSub
        End Get
        Set(ByVal value As String)
            m_ExportPathSub = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to a complete VM backup, but the constructor always overwrites it.
    ''' </summary>
    Private _BackupType As eXenBackupType = eXenBackupType.VMBackupComplete
    Public ReadOnly Property BackupType() As eXenBackupType
        Get
            Return _BackupType
        End Get
    End Property

    ''' <summary>
    ''' Returns the result of the chosen export routine, or False on a bad path, a failed logon, an
    ''' unmatched type such as Unknown, or a caught exception. Only ThreadAbortException and
    ''' XenAPI.Failure are caught here; any other exception leaves after the Finally has set Status
    ''' to Done and logged out.
    ''' </summary>
    Public Function StartBackup() As Boolean
        Me._Status = [Interface].ThreadInstanceStatus.InProgress
        Me.RaisedBackupCompleted = False
        Me.IsAlive = True

        ' Both path checks raise BackupException and mark the run Done, but they do not raise
        ' BackupCompleted.
        If Me.ExportPath.ToString = String.Empty Then
            RaiseEvent BackupException(Me, New XENBackupException("Export Path not defined", Me, "Backup Error: INVALID_EXPORT_PATH"))
            Me._Status = [Interface].ThreadInstanceStatus.Done
            Return False
        End If
        If Not IO.Directory.Exists(Me.ExportPath) Then
            RaiseEvent BackupException(Me, New XENBackupException("Export Path currently not available: " & Me.ExportPath, Me, "Backup Error: INVALID_EXPORT_PATH"))
            Me._Status = [Interface].ThreadInstanceStatus.Done
            Return False
        End If

        ' Counters and the task reference are reset before logon, so a reused instance starts from
        ' zero.
        m_BytesDone = 0
        m_SavedBytes = 0
        m_BytesReceived = 0
        Me._CurrentXenTaskID = String.Empty

        Try
            ' A failed logon skips the Select, so the function returns False with no event raised.
            If Me.Logon Then
                '-- Logon to Server and if we need just prepare things
                Try
                Catch ex As Exception
                End Try

                RaiseEvent DebugMessage(Me, "XenServer angemeldet.")

                ' ExportPathSub is appended as a subfolder and created on demand; an empty
                ' ExportPathSub leaves the file in ExportPath itself.
                Dim FileSaveTo As String = IO.Path.Combine(Me.ExportPath, Me.ExportPathSub)
                If Not IO.Directory.Exists(FileSaveTo) Then IO.Directory.CreateDirectory(FileSaveTo)

                ' ExportFile is already the full path. The export routines pass it to Path.Combine
                ' with ExportPath again, which returns it unchanged whenever it is rooted.
                Dim ExportFile As String = IO.Path.Combine(FileSaveTo, GetFileName)

                Select Case Me.BackupType
                    Case eXenBackupType.VMBackupComplete : Return Me.StartBackup_VMComplete(ExportFile)
                    Case eXenBackupType.VMBackupMeta : Return Me.StartBackup_VMMeta(ExportFile)
                    Case eXenBackupType.PoolBackupMeta : Return Me.StartBackup_PoolMeta(ExportFile)
                End Select
            End If
        Catch AbortException As ThreadAbortException
            ' The runtime raises a ThreadAbortException again at the end of this Catch, so the
            ' Finally still runs and the abort continues up the thread.
            RaiseEvent BackupException(Me, New XENBackupException(AbortException.Message, Me))
            Me.IsAlive = False
        Catch ex As XenAPI.Failure
            Select Case ex.ShortMessage
                Case "SR_BACKEND_FAILURE_44"
                    RaiseEvent BackupException(Me, New XENBackupException(DisplayToolCommon.FormatXENError(ex), Me))
                Case Else
                    RaiseEvent BackupException(Me, New XENBackupException(DisplayToolCommon.FormatXENError(ex), Me))
            End Select
            Me.IsAlive = False
        Finally
            ' Runs on every exit, including the Return inside the Select, so Status reaches Done
            ' and the session is logged out after each run.
            Me._Status = [Interface].ThreadInstanceStatus.Done
            Try
                Me.Logout()
            Catch ex As Exception
            End Try
        End Try

    End Function

    ''' <summary>
    ''' A running VM is snapshotted and the snapshot exported, then the task and the snapshot are
    ''' removed. A halted VM is exported directly under its own UUID, and any other power state only
    ''' raises BackupException. BackupCompleted reports error 997 for a thread abort, 998 for a
    ''' XenAPI failure, 999 for any other exception, and 0 otherwise.
    ''' </summary>
    Private Function StartBackup_VMComplete(ByVal FullExportFileName As String) As Boolean
        Dim snapShotUUID As String
        Dim ErrorCode As Int32 = 0
        Dim ErrorMsg As String = String.Empty

        Dim XenTask As XenRef(Of XenAPI.Task) = Nothing
        Dim SuccessDownload As Boolean = False

        Dim SnapShotRef As XenRef(Of XenAPI.VM)

        Try
            Dim f_Notes As String

            '-- Get Information on target VM
            Dim VMUUID As XenRef(Of XenAPI.VM) = XenAPI.VM.get_by_uuid(Server.Session, Machine.UUID)

            ' If the lookup yields Nothing, nothing is exported and the function returns False
            ' without any event.
            If Not VMUUID Is Nothing Then
                Dim VMRecord As XenAPI.VM = XenAPI.VM.get_record(Server.Session, VMUUID)
                RaiseEvent DebugMessage(Me, " > VM : '" & VMRecord.name_label & "' gefunden.")
                RaiseEvent DebugMessage(Me, " > VM Status: " & VMRecord.power_state.ToString)
                ' The fresh record replaces the machine's cached info before the power state is
                ' read.
                m_Machine.MachineInfo = VMRecord

                Select Case VMRecord.power_state
                    Case XenAPI.vm_power_state.Running
                        RaiseEvent DebugMessage(Me, " > Task erstellen")
                        XenTask = XenAPI.Task.create(Server.Session, "XENBackup Export Task #" & Me.JobID.ToString, _
                                    "Machine: " & Machine.DisplayName & vbCrLf & "TaskID: " & _
                                    Me.TaskID & vbCrLf & "Startdate: " & Date.Now.ToString)
                        RaiseEvent DebugMessage(Me, " > Task erstellt (" & XenTask.opaque_ref & ")")
                        RaiseEvent DebugMessage(Me, " > Snapshot erstellen")

                        SnapShotRef = Nothing
                        snapShotUUID = String.Empty
                        ' A failed snapshot destroys the task just created and returns False;
                        ' BackupCompleted is not raised on this path.
                        Try
                            SnapShotRef = XenAPI.VM.snapshot(Server.Session, VMUUID, Machine.DisplayName)
                        Catch ex1 As XenAPI.Failure
                            RaiseEvent BackupException(Me, New XENBackupException(DisplayToolCommon.FormatXENError(ex1), Me, ex1.ShortMessage))
                            DestroyTaskQuietly(XenTask)
                            Return False
                        Catch ex2 As Exception
                            RaiseEvent BackupException(Me, New XENBackupException(ex2.Message, Me, "Backup error: SYSTEM_EXCEPTION"))
                            DestroyTaskQuietly(XenTask)
                            Return False
                        End Try
                        ' Snapshot preparation: read its UUID, which the export URL needs, extend
                        ' its description, tag it and its disks, and clear its template flag. Any
                        ' failure here removes the task and the snapshot and rethrows to
                        ' StartBackup.
                        Try
                            snapShotUUID = XenAPI.VM.get_uuid(Server.Session, SnapShotRef).ToString

                            f_Notes = XenAPI.VM.get_name_description(Server.Session, SnapShotRef)
                            ' When the snapshot already has a description, the creation line with
                            ' today's date and the application version is appended on a new line;
                            ' otherwise that line becomes the whole description.
                            If f_Notes <> String.Empty Then
                                f_Notes &= vbCrLf & "Created " & Format(Date.Today.Date, "yyyy-MM-dd") & " by Evrolor XenBackup " & My.Application.Info.Version.ToString
                            Else
                                f_Notes = "Created " & Format(Date.Today.Date, "yyyy-MM-dd") & " by Evrolor XenBackup " & My.Application.Info.Version.ToString
                            End If

                            XenAPI.VM.set_name_description(Server.Session, SnapShotRef, f_Notes)

                            XenAPI.VM.add_tags(Server.Session, SnapShotRef, "Snapshot of " & Machine.DisplayName & " created on " & Date.Now.ToString)

                            '-- tag all disks of the snapshot

                            Dim vbds As List(Of XenRef(Of XenAPI.VBD)) = XenAPI.VM.get_VBDs(Server.Session, SnapShotRef.opaque_ref)
                            RaiseEvent DebugMessage(Me, " > entferne " & vbds.Count & " VDIs (snapshot)...")
                            ' Tagging each disk is best effort: an error on one VBD is ignored and
                            ' the loop goes on to the next.
                            For ctr As Int32 = 0 To vbds.Count - 1
                                Try
                                    Dim vdi_ref As XenRef(Of XenAPI.VDI) = XenAPI.VBD.get_VDI(Server.Session, vbds(ctr).opaque_ref)
                                    ' VBDs whose VDI is the XenAPI null reference have no disk to
                                    ' tag and are skipped.
                                    If vdi_ref.opaque_ref <> "OpaqueRef:NULL" Then
                                        XenAPI.VDI.set_name_description(Server.Session, vdi_ref, f_Notes)
                                        XenAPI.VDI.add_tags(Server.Session, vdi_ref, "Snapshot of " & Machine.DisplayName & " created on " & Date.Now.ToString)
                                    End If
                                Catch ex As Exception

                                End Try
                            Next


                            RaiseEvent DebugMessage(Me, " > Snapshot erstellt (" & snapShotUUID & ")")

                            ' Cleared after tagging, as the last preparation step before the
                            ' download.
                            XenAPI.VM.set_is_a_template(Server.Session, SnapShotRef, False)
                        Catch exPrep As Exception
                            DestroyTaskQuietly(XenTask)
                            DestroySnapshot(SnapShotRef)
                            Throw
                        End Try

                        '-- The complete Export/Download Process starts here
                        Dim ExportURI As String = Server.Session.Url & "/export?session_id=" & Server.Session.uuid & "&task_id=" & XenTask.opaque_ref & "&uuid=" & snapShotUUID
                        Dim cancel As Boolean = False

                        ' The URL just built joins the session URL, /export and the query
                        ' parameters session_id, task_id and uuid, so the download names the
                        ' snapshot and is tied to the task created above.
                        RaiseEvent DebugMessage(Me, " > Starte Download...")
                        Try
                            ' The task ref is exposed through CurrentXenTaskID only while the download
                            ' runs, and is cleared right after.
                            Me._CurrentXenTaskID = XenTask.opaque_ref
                            Me.Exporter.UUID = snapShotUUID

                            ' The Boolean result becomes the function's return value and decides
                            ' the Cancel flag that the Finally reports.
                            SuccessDownload = Exporter.StartDownload(ExportURI, IO.Path.Combine(Me.ExportPath, FullExportFileName), False)
                            ExportDone = SuccessDownload
                            Me._CurrentXenTaskID = String.Empty

                            '-- End of Complete Export/Download Process

                            Try
                                ' After the download, the task is destroyed with errors ignored,
                                ' then DestroySnapshot removes the snapshot and its destroyable
                                ' disks.
                                XenAPI.Task.destroy(Server.Session, XenTask)
                            Catch ex As Exception
                            End Try

                            '-- Destroy Snapshot
                            DestroySnapshot(SnapShotRef)


                            ' Returning here still runs the Finally, which raises BackupCompleted.
                            Return SuccessDownload
                        Catch AbortException As System.Threading.ThreadAbortException
                            ' On abort, the exporter is flagged and its file stream closed before
                            ' the server-side task is cancelled and destroyed and the snapshot
                            ' removed.
                            Exporter.Cancel = True
                            Exporter.DownloadFileStreamClose(True)
                            ErrorCode = 997
                            ErrorMsg = AbortException.Message

                            Me._CurrentXenTaskID = String.Empty
                            If Not XenTask Is Nothing Then XenAPI.Task.cancel(Server.Session, XenTask)
                            If Not XenTask Is Nothing Then XenAPI.Task.destroy(Server.Session, XenTask)
                            If Not SnapShotRef Is Nothing Then DestroySnapshot(SnapShotRef)

                            RaiseEvent DebugMessage(Me, " > Thread zerstört (ABORT)")
                            Return False
                        Catch ex1 As XenAPI.Failure
                            ErrorCode = 998
                            ErrorMsg = ex1.Message

                            Exporter.DownloadFileStreamClose(True)

                            If Not XenTask Is Nothing Then XenAPI.Task.cancel(Server.Session, XenTask)
                            If Not XenTask Is Nothing Then XenAPI.Task.destroy(Server.Session, XenTask)

                            If Not SnapShotRef Is Nothing Then DestroySnapshot(SnapShotRef)

                            RaiseEvent BackupException(Me, New XENBackupException(DisplayToolCommon.FormatXENError(ex1), Me, ex1.ShortMessage))
                        Catch ex2 As Exception
                            ' In this branch each cleanup call has its own Try, so one failing
                            ' call does not skip the next.
                            ErrorCode = 999
                            ErrorMsg = ex2.Message

                            Exporter.DownloadFileStreamClose(True)

                            Try
                                If Not XenTask Is Nothing Then XenAPI.Task.cancel(Server.Session, XenTask)
                            Catch exTerror As Exception
                            End Try
                            '-- Complete this Task 
                            Try
                                If Not XenTask Is Nothing Then XenAPI.Task.destroy(Server.Session, XenTask)
                            Catch exTerror As Exception
                            End Try
                            Try
                                If Not SnapShotRef Is Nothing Then DestroySnapshot(SnapShotRef)
                            Catch exTerror As Exception
                            End Try
                            RaiseEvent BackupException(Me, New XENBackupException("XenBackup.StartBackup" & vbCrLf & ex2.Message, Me, "Backup error: BACKUP_COMPLETION_FAILED"))
                        Finally
                            If Not Me.RaisedBackupCompleted Then
                                ' Cancel is reported as Not SuccessDownload, so any download that
                                ' did not return True is marked cancelled, including one that
                                ' ended in an exception.
                                RaiseEvent BackupCompleted(Me, New BackupCompletedEventArgs(Me.Guid, Me, Not SuccessDownload, ErrorCode, ErrorMsg))
                                Me.RaisedBackupCompleted = True
                            End If
                        End Try
                    ' A halted VM has no snapshot step: the task is created and the VM itself is
                    ' exported.
                    Case XenAPI.vm_power_state.Halted
                        RaiseEvent DebugMessage(Me, " > Task erstellen")
                        XenTask = XenAPI.Task.create(Server.Session, "XENBackup Export Task #" & Me.JobID.ToString, _
                                    "Machine: " & Machine.DisplayName & vbCrLf & "TaskID: " & _
                                    Me.TaskID & vbCrLf & "Startdate: " & Date.Now.ToString)
                        RaiseEvent DebugMessage(Me, " > Task erstellt (" & XenTask.opaque_ref & ")")


                        '-- The complete Export/Download Process starts here
                        Dim HasErrors As Boolean = False
                        Dim ExportURI As String = Server.Session.Url & "/export?session_id=" & Server.Session.uuid & "&task_id=" & XenTask.opaque_ref & "&uuid=" & Machine.UUID

                        RaiseEvent DebugMessage(Me, " > Starte Download...")
                        Try
                            Me._CurrentXenTaskID = XenTask.opaque_ref
                            ' The exporter gets the VM's own UUID here, not a snapshot UUID.
                            Me.Exporter.UUID = Me.Machine.UUID

                            SuccessDownload = Exporter.StartDownload(ExportURI, IO.Path.Combine(Me.ExportPath, FullExportFileName), False)

                            '-- End of Complete Export/Download Process
                        Catch AbortException As System.Threading.ThreadAbortException
                            ErrorCode = 997
                            ErrorMsg = AbortException.Message

                            Exporter.Cancel = True
                            Exporter.DownloadFileStreamClose(True)
                            Me._CurrentXenTaskID = String.Empty
                            If Not XenTask Is Nothing Then
                                XenAPI.Task.cancel(Server.Session, XenTask)
                                XenAPI.Task.destroy(Server.Session, XenTask)
                            End If

                            RaiseEvent DebugMessage(Me, " > Thread zerstört (ABORT)")
                            RaiseEvent BackupException(Me, New XENBackupException(AbortException.Message, Me))
                        Catch ex1 As XenAPI.Failure
                            ErrorCode = 998
                            ErrorMsg = ex1.Message

                            Exporter.DownloadFileStreamClose(True)
                            If Not XenTask Is Nothing Then
                                XenAPI.Task.cancel(Server.Session, XenTask)
                                XenAPI.Task.destroy(Server.Session, XenTask)
                            End If
                            RaiseEvent BackupException(Me, New XENBackupException(DisplayToolCommon.FormatXENError(ex1), Me, ex1.ShortMessage))
                        Catch ex2 As Exception
                            ErrorCode = 999
                            ErrorMsg = ex2.Message
                            Exporter.DownloadFileStreamClose(True)
                            If Not XenTask Is Nothing Then
                                XenAPI.Task.cancel(Server.Session, XenTask)
                                XenAPI.Task.destroy(Server.Session, XenTask)
                            End If
                            RaiseEvent BackupException(Me, New XENBackupException("XENBackup.StartBackup." & ex2.Message, Me))
                        Finally
                            ' Destroys the task on every outcome, including success and after a
                            ' Catch has already destroyed it, with errors ignored. BackupCompleted
                            ' here carries Exporter.Cancel, not the download result.
                            Try

                                Me._CurrentXenTaskID = String.Empty
                                Try
                                    XenAPI.Task.destroy(Server.Session, XenTask)
                                Catch ex1 As Exception
                                End Try
                                If Not XenTask Is Nothing Then RaiseEvent DebugMessage(Me, " > Task zerstört (" & XenTask.opaque_ref & ")")

                                If Not Me.RaisedBackupCompleted Then
                                    RaiseEvent BackupCompleted(Me, New BackupCompletedEventArgs(Me.Guid, Me, Exporter.Cancel, ErrorCode, ErrorMsg))
                                    Me.RaisedBackupCompleted = True
                                End If
                            Catch ex2 As Exception
                                RaiseEvent BackupException(Me, New XENBackupException(ex2.Message, Me))
                                Me.IsAlive = False
                            End Try
                        End Try


                    ' Any other power state, for example paused or suspended, only raises
                    ' BackupException; SuccessDownload stays False and BackupCompleted is not
                    ' raised.
                    Case Else
                        RaiseEvent BackupException(Me, New XENBackupException("Invalid Server state", Me))
                End Select
            End If
        Finally
            ' IsAlive drops to False on every exit, including the snapshot failure returns and the
            ' rethrow.
            Me.IsAlive = False
        End Try
        Return SuccessDownload
    End Function

    ''' <summary>
    ''' Dumps the pool database: takes the first pool record returned, creates a task, and downloads
    ''' /pool/xmldbdump for that session and task into the export file. Error codes follow the same
    ''' 997, 998 and 999 scheme as the VM export.
    ''' </summary>
    Private Function StartBackup_PoolMeta(ByVal FullExportFileName As String) As Boolean
        Dim ErrorCode As Int32 = 0
        Dim ErrorMsg As String = String.Empty

        Dim XenTask As XenRef(Of XenAPI.Task) = Nothing
        Dim SuccessDownload As Boolean = False

        Try

            Dim PoolInfo As Dictionary(Of XenAPI.XenRef(Of XenAPI.Pool), XenAPI.Pool) = XenAPI.Pool.get_all_records(Server.Session)
            Dim Pool As XenAPI.Pool = Nothing
            ' Only the first entry is used. The loop exits after one pass and leaves Pool as
            ' Nothing when the dictionary is empty.
            For Each p As KeyValuePair(Of XenAPI.XenRef(Of XenAPI.Pool), XenAPI.Pool) In PoolInfo
                Pool = p.Value
                Exit For
            Next

            ' With no pool record, the exception carries no Backup reference and BackupCompleted
            ' is not raised.
            If Pool Is Nothing Then
                RaiseEvent BackupException(Me, New XENBackupException("Pool not found!"))
                Return False
            End If

            '-- init the export
            RaiseEvent DebugMessage(Me, " > Pool Configuration Backup (" & Pool.name_label & ")")
            XenTask = XenAPI.Task.create(Server.Session, "XENBackup Pool Configuration Task #" & Me.JobID.ToString, _
                        "TaskID: " & Me.TaskID & vbCrLf & _
                        "Startdate: " & Date.Now.ToString)

            RaiseEvent DebugMessage(Me, " > Task erstellt (" & XenTask.opaque_ref & ")")

            '-- export meta data
            Dim HasErrors As Boolean = False
            ' The pool dump URL carries session_id and task_id but no uuid, and the exporter's
            ' UUID is cleared to match.
            Dim ExportURI As String = Server.Session.Url & "/pool/xmldbdump?session_id=" & Server.Session.uuid & "&task_id=" & XenTask.opaque_ref

            RaiseEvent DebugMessage(Me, " > Starte Download...")
            Try
                Me._CurrentXenTaskID = XenTask.opaque_ref
                Me.Exporter.UUID = String.Empty
                ' These four settings are written to the shared exporter, and nothing in this
                ' class resets them, so they remain for later downloads by the same instance.
                Me.Exporter.WaitForEndString = "</database>"
                Me.Exporter.ReadTimeOut = 60000
                Me.Exporter.WriteTimeOut = 60000
                Me.Exporter.AllowTimeOut = True
                SuccessDownload = Me.Exporter.StartDownload(ExportURI, IO.Path.Combine(Me.ExportPath, FullExportFileName), False)

                '-- End of Complete Export/Download Process
            Catch AbortException As System.Threading.ThreadAbortException
                ErrorCode = 997
                ErrorMsg = AbortException.Message

                Exporter.Cancel = True
                Exporter.DownloadFileStreamClose(True)
                Me._CurrentXenTaskID = String.Empty
                If Not XenTask Is Nothing Then
                    XenAPI.Task.cancel(Server.Session, XenTask)
                    XenAPI.Task.destroy(Server.Session, XenTask)
                End If

                RaiseEvent DebugMessage(Me, " > Thread zerstört (ABORT)")
                RaiseEvent BackupException(Me, New XENBackupException(AbortException.Message, Me))
            Catch ex1 As XenAPI.Failure
                ErrorCode = 998
                ErrorMsg = ex1.Message

                Exporter.DownloadFileStreamClose(True)
                If Not XenTask Is Nothing Then
                    Try
                        XenAPI.Task.cancel(Server.Session, XenTask)
                    Catch ex2 As Exception
                    End Try
                    Try
                        XenAPI.Task.cancel(Server.Session, XenTask)
                        XenAPI.Task.destroy(Server.Session, XenTask)
                    Catch ex2 As Exception
                    End Try
                End If
                RaiseEvent BackupException(Me, New XENBackupException(DisplayToolCommon.FormatXENError(ex1), Me, ex1.ShortMessage))
            Catch ex2 As Exception
                ErrorCode = 999
                ErrorMsg = ex2.Message

                Exporter.DownloadFileStreamClose(True)
                If Not XenTask Is Nothing Then
                    XenAPI.Task.cancel(Server.Session, XenTask)
                    XenAPI.Task.destroy(Server.Session, XenTask)
                End If
                RaiseEvent BackupException(Me, New XENBackupException("XENBackup.StartBackup." & ex2.Message, Me))
            Finally
                Try
                    ' If the destroy call throws, control jumps to the Catch below, which raises
                    ' BackupException and skips the BackupCompleted raise.
                    Me._CurrentXenTaskID = String.Empty
                    XenAPI.Task.destroy(Server.Session, XenTask)
                    If Not XenTask Is Nothing Then
                        RaiseEvent DebugMessage(Me, " > Task zerstört (" & XenTask.opaque_ref & ")")
                    End If
                    If Not Me.RaisedBackupCompleted Then
                        RaiseEvent BackupCompleted(Me, New BackupCompletedEventArgs(Me.Guid, Me, Exporter.Cancel, ErrorCode, ErrorMsg))
                        Me.RaisedBackupCompleted = True
                    End If

                Catch ex3 As Exception
                    RaiseEvent BackupException(Me, New XENBackupException(ex3.Message, Me))
                    Me.IsAlive = False
                End Try
            End Try
        Finally
            Me.IsAlive = False
        End Try
        Return SuccessDownload

    End Function

    ''' <summary>
    ''' Exports one VM's metadata from /export_metadata. The URL carries only session_id, taken from
    ''' the machine's own server object, and the VM uuid. A task is still created, exposed as
    ''' CurrentXenTaskID during the download and destroyed afterwards.
    ''' </summary>
    Private Function StartBackup_VMMeta(ByVal FullExportFileName As String) As Boolean
        Dim ErrorCode As Int32 = 0
        Dim ErrorMsg As String = String.Empty

        Dim XenTask As XenRef(Of XenAPI.Task) = Nothing
        Dim SuccessDownload As Boolean = False

        Try

            '-- init the export

            RaiseEvent DebugMessage(Me, " > VM Meta Backup (" & Me.Machine.DisplayName & ")")
            XenTask = XenAPI.Task.create(Server.Session, "XENBackup VM Configuration Task #" & Me.JobID.ToString, _
                        "TaskID: " & Me.TaskID & vbCrLf & _
                        "Startdate: " & Date.Now.ToString)

            RaiseEvent DebugMessage(Me, " > Task erstellt (" & XenTask.opaque_ref & ")")

            '-- export meta data
            Dim HasErrors As Boolean = False
            Dim ExportURI As String = Server.Session.Url & "/export_metadata?session_id=" & Me.Machine.Server.Session.uuid & "&uuid=" & Me.Machine.UUID.ToString

            RaiseEvent DebugMessage(Me, " > Starte Download...")
            Try
                Me._CurrentXenTaskID = XenTask.opaque_ref
                Me.Exporter.UUID = String.Empty
                Me.Exporter.WaitForEndString = "</database>"
                ' Ten-second read and write timeouts here, against sixty for the pool dump; like
                ' those settings, they stay on the exporter afterwards.
                Me.Exporter.ReadTimeOut = 10000
                Me.Exporter.WriteTimeOut = 10000
                Me.Exporter.AllowTimeOut = True
                SuccessDownload = Me.Exporter.StartDownload(ExportURI, IO.Path.Combine(Me.ExportPath, FullExportFileName), False)

                '-- End of Complete Export/Download Process
            Catch AbortException As System.Threading.ThreadAbortException
                ErrorCode = 997
                ErrorMsg = AbortException.Message

                Exporter.Cancel = True
                Exporter.DownloadFileStreamClose(True)
                Me._CurrentXenTaskID = String.Empty
                If Not XenTask Is Nothing Then
                    XenAPI.Task.cancel(Server.Session, XenTask)
                    XenAPI.Task.destroy(Server.Session, XenTask)
                End If

                RaiseEvent DebugMessage(Me, " > Thread zerstört (ABORT)")
                RaiseEvent BackupException(Me, New XENBackupException(AbortException.Message, Me))
            Catch ex1 As XenAPI.Failure
                ErrorCode = 998
                ErrorMsg = ex1.Message

                Exporter.DownloadFileStreamClose(True)
                If Not XenTask Is Nothing Then
                    XenAPI.Task.cancel(Server.Session, XenTask)
                    XenAPI.Task.destroy(Server.Session, XenTask)
                End If
                RaiseEvent BackupException(Me, New XENBackupException(DisplayToolCommon.FormatXENError(ex1), Me, ex1.ShortMessage))
            Catch ex2 As Exception
                ErrorCode = 999
                ErrorMsg = ex2.Message

                Exporter.DownloadFileStreamClose(True)
                If Not XenTask Is Nothing Then
                    XenAPI.Task.cancel(Server.Session, XenTask)
                    XenAPI.Task.destroy(Server.Session, XenTask)
                End If
                RaiseEvent BackupException(Me, New XENBackupException("XENBackup.StartBackup." & ex2.Message, Me))
            Finally
                Try
                    Me._CurrentXenTaskID = String.Empty
                    XenAPI.Task.destroy(Server.Session, XenTask)
                    If Not XenTask Is Nothing Then
                        RaiseEvent DebugMessage(Me, " > Task zerstört (" & XenTask.opaque_ref & ")")
                    End If
                    If Not Me.RaisedBackupCompleted Then
                        RaiseEvent BackupCompleted(Me, New BackupCompletedEventArgs(Me.Guid, Me, Exporter.Cancel, ErrorCode, ErrorMsg))
                        Me.RaisedBackupCompleted = True
                    End If

                Catch ex3 As Exception
                    RaiseEvent BackupException(Me, New XENBackupException(ex3.Message, Me))
                    Me.IsAlive = False
                End Try
            End Try

        Finally
            Me.IsAlive = False
        End Try
        Return SuccessDownload

    End Function

    ''' <summary>
    ''' Removes a snapshot VM. Each attached VDI is destroyed when its record allows the destroy
    ''' operation, then the snapshot VM itself is destroyed. Every failure is reported through
    ''' DebugMessage only, so callers cannot tell whether the removal succeeded.
    ''' </summary>
    Private Sub DestroySnapshot(ByVal SnapShotMinimal As XenRef(Of XenAPI.VM))
        Try
            If Not SnapShotMinimal Is Nothing Then
                RaiseEvent DebugMessage(Me, " > entferne Snapshot...")

                Dim ThisVBD As List(Of XenRef(Of XenAPI.VBD)) = XenAPI.VM.get_VBDs(Server.Session, SnapShotMinimal.opaque_ref)
                RaiseEvent DebugMessage(Me, " > entferne " & ThisVBD.Count & " VDIs (snapshot)...")

                For ctr As Int32 = 0 To ThisVBD.Count - 1
                    Try
                        Dim vdi_ref As XenRef(Of XenAPI.VDI) = XenAPI.VBD.get_VDI(Server.Session, ThisVBD(ctr).opaque_ref)
                        If vdi_ref.opaque_ref <> "OpaqueRef:NULL" Then
                            Dim VDIRecord As XenAPI.VDI = XenAPI.VDI.get_record(Server.Session, vdi_ref)
                            If VDIRecord.allowed_operations.Contains(vdi_operations.destroy) Then
                                XenAPI.VDI.destroy(Server.Session, vdi_ref)
                            End If
                        End If
                    Catch ex As Exception
                        RaiseEvent DebugMessage(Me, " > VDI konnte nicht gelöscht werden (snapshot)...")
                    End Try
                Next
                XenAPI.VM.destroy(Server.Session, SnapShotMinimal.opaque_ref)
                RaiseEvent DebugMessage(Me, " > Snapshot entfernt")

                ' Clears only the ByVal parameter; the caller's variable still holds the
                ' reference.
                SnapShotMinimal = Nothing
            End If

        Catch ex As XenAPI.Failure
            RaiseEvent DebugMessage(Me, " > Snapshot entfernen nicht möglich: " & ex.Message)
        Catch ex As Exception
            RaiseEvent DebugMessage(Me, " > Snapshot entfernen nicht möglich: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Destroys a task if one was created and ignores any error, so cleanup paths can call it
    ''' without their own Try.
    ''' </summary>
    Private Sub DestroyTaskQuietly(ByVal XenTask As XenRef(Of XenAPI.Task))
        Try
            If Not XenTask Is Nothing Then XenAPI.Task.destroy(Server.Session, XenTask)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Downloads metadata from the server's download URI to the fixed file C:\TestMeta.dat and
    ''' passes True as the third StartDownload argument, without the logon or task that StartBackup
    ''' sets up.
    ''' </summary>
    Public Sub BackupMetaData()
        Dim HasErrors As Boolean = False
        Dim ExportURI As String = Server.GetDownloadURI & "/export_metadata"

        Exporter.UUID = Machine.UUID
        Exporter.StartDownload(ExportURI, "C:\TestMeta.dat", True)
    End Sub

    ''' <summary>
    ''' Builds the name as a yyyyMMddHHmm timestamp, an underscore, a cleaned display name and an
    ''' extension chosen by type: .xva, .meta or .pool. For a machine named Web/DB:01? the result is
    ''' the timestamp followed by _Web_DB_01.xva.
    ''' </summary>
    Private Function GetFileName() As String
        Dim f_Out As String = String.Empty
        Dim f_ext As String = String.Empty
        Dim inValidChars As Char() = IO.Path.GetInvalidPathChars

        Select Case Me.BackupType
            Case eXenBackupType.VMBackupComplete
                f_Out = Machine.DisplayName
                f_ext = ".xva"
            Case eXenBackupType.VMBackupMeta
                f_Out = Machine.DisplayName
                f_ext = ".meta"
            Case eXenBackupType.PoolBackupMeta
                f_Out = Server.DisplayName
                f_ext = ".pool"
        End Select

        ' An empty display name or an unmatched type becomes the placeholder as spelled, so the
        ' check that follows always passes; an unmatched type also gets no extension.
        If f_Out = String.Empty Then f_Out = "Unkown"

        If f_Out <> String.Empty Then
            For ctr As Int32 = 0 To inValidChars.Length - 1
                If f_Out.Contains(inValidChars(ctr)) Then
                    f_Out = Replace(f_Out, inValidChars(ctr), "_")
                End If
            Next
        End If
        ' GetInvalidPathChars leaves out characters that are legal in a path but not in a file
        ' name, so they are handled here: separators and the colon become underscores, and the
        ' others are dropped.
        f_Out = Replace(f_Out, "/", "_")
        f_Out = Replace(f_Out, "\", "_")
        f_Out = Replace(f_Out, ":", "_")
        f_Out = Replace(f_Out, "?", String.Empty)
        f_Out = Replace(f_Out, "<", String.Empty)
        f_Out = Replace(f_Out, ">", String.Empty)
        f_Out = Replace(f_Out, "*", String.Empty)

        Return Format(Now, "yyyyMMddHHmm") & "_" & f_Out & f_ext
    End Function

    ''' <summary>
    ''' Opens a folder picker at the last saved path. On OK, the choice is stored both as the new
    ''' default in XENBackupSettings and as this instance's ExportPath; any other result changes
    ''' nothing and is returned to the caller.
    ''' </summary>
    Public Function BrowseForExportPath() As System.Windows.Forms.DialogResult
        Dim FolderDialog As New System.Windows.Forms.FolderBrowserDialog
        Dim Result As System.Windows.Forms.DialogResult
        With FolderDialog
            .SelectedPath = XENBackupSettings.LastBackupPath
            .ShowNewFolderButton = True
            .Description = "Bitte wählen Sie den Ordner in den gesichert werden soll"
        End With
        Result = FolderDialog.ShowDialog
        If Result = System.Windows.Forms.DialogResult.OK Then
            XENBackupSettings.LastBackupPath = FolderDialog.SelectedPath
            m_ExportPath = FolderDialog.SelectedPath
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Payload of BackupCompleted. Cancel, Error and ErrorMsg describe how the run ended, and Error
    ''' 0 means no exception code was recorded.
    ''' </summary>
    Public Class BackupCompletedEventArgs
        Inherits EventArgs
        Public ReadOnly Property TaskGuid() As System.Guid
            Get
                Return Me._TaskGuid
            End Get
        End Property
        ''' <summary>
        ''' The initial Guid is always replaced by the constructor's TaskGuid, and the same holds in
        ''' the other two argument classes.
        ''' </summary>
        Private _TaskGuid = System.Guid.NewGuid
        Public ReadOnly Property Backup() As XENBackup
            Get
                Return Me._backup
            End Get
        End Property
        Private _backup As XENBackup
        Public ReadOnly Property Cancel() As Boolean
            Get
                Return Me._Cancel
            End Get
        End Property
        Private _Cancel As Boolean
        Public ReadOnly Property [Error]() As Int32
            Get
                Return Me._Error
            End Get
        End Property
        Private _Error As Int32
        Public ReadOnly Property ErrorMsg() As String
            Get
                Return Me._ErrorMsg
            End Get
        End Property
        Private _ErrorMsg As String
        Public Sub New(ByVal TaskGuid As System.Guid, ByVal MyBackup As XENBackup, ByVal Cancel As Boolean, ByVal [Error] As Int32, ByVal ErrorMsg As String)
            Me._TaskGuid = TaskGuid
            Me._backup = MyBackup
            Me._Cancel = Cancel
            Me._Error = [Error]
            Me._ErrorMsg = ErrorMsg
        End Sub
    End Class
    ''' <summary>
    ''' Payload of BackupStarted, carrying the file name and expected size reported by the
    ''' exporter's DownloadStarted.
    ''' </summary>
    Public Class BackupStartedEventArgs
        Inherits EventArgs
        Public ReadOnly Property TaskGuid() As System.Guid
            Get
                Return Me._TaskGuid
            End Get
        End Property
        Private _TaskGuid = System.Guid.NewGuid
        Public ReadOnly Property Backup() As XENBackup
            Get
                Return Me._backup
            End Get
        End Property
        Private _backup As XENBackup
        Public ReadOnly Property FullSize() As Int64
            Get
                Return Me._FullSize
            End Get
        End Property
        Private _FullSize As Int64
        Public ReadOnly Property FileName() As String
            Get
                Return Me._FileName
            End Get
        End Property
        Private _FileName As String
        Public Sub New(ByVal TaskGuid As System.Guid, ByVal MyBackup As XENBackup, ByVal FileName As String, ByVal FullSize As Int64)
            Me._TaskGuid = TaskGuid
            Me._backup = MyBackup
            Me._FullSize = FullSize
            Me._FileName = FileName
        End Sub
    End Class
    ''' <summary>
    ''' Payload of BackupProgress; Cancel is writable so a handler can ask to stop the download.
    ''' </summary>
    Public Class BackupProgressEventArgs
        Inherits EventArgs
        Public ReadOnly Property Percent() As Single
            Get
                Return Me._Percent
            End Get
        End Property
        ''' <summary>
        ''' Stored as Double but exposed as Single; the constructor receives a Single.
        ''' </summary>
        Private _Percent As Double
        Public ReadOnly Property TaskGuid() As System.Guid
            Get
                Return Me._TaskGuid
            End Get
        End Property
        Private _TaskGuid = System.Guid.NewGuid
        Public ReadOnly Property Backup() As XENBackup
            Get
                Return Me._backup
            End Get
        End Property
        Private _backup As XENBackup
        Public Property StatusText() As String
            Get
                Return Me._StatusText
            End Get
            Set(ByVal value As String)
                Me._StatusText = value
            End Set
        End Property
        Private _StatusText As String = String.Empty
        Public Property Duration() As TimeSpan
            Get
                Return Me._Duration
            End Get
            Set(ByVal value As TimeSpan)
                Me._Duration = value
            End Set
        End Property
        Private _Duration As TimeSpan
        Public Property Cancel() As Boolean
            Get
                Return Me._Cancel
            End Get
            Set(ByVal value As Boolean)
                Me._Cancel = value
            End Set
        End Property
        Private _Cancel As Boolean

        Public Property BytesPerSecond() As Int64
            Get
                Return Me._BytesSec
            End Get
            Set(ByVal value As Int64)
                Me._BytesSec = value
            End Set
        End Property
        Private _BytesSec As Int64

        Public Property BytesDone() As Int64
            Get
                Return Me._BytesDone
            End Get
            Set(ByVal value As Int64)
                Me._BytesDone = value
            End Set
        End Property
        Private _BytesDone As Int64

        Public Property BytesSaved() As Int64
            Get
                Return Me._BytesSaved
            End Get
            Set(ByVal value As Int64)
                Me._BytesSaved = value
            End Set
        End Property
        Private _BytesSaved As Int64

        Public Sub New(ByVal Percent As Single, ByVal TaskGuid As System.Guid, ByRef Backup As XENBackup)
            Me._Percent = Percent
            Me._TaskGuid = TaskGuid
            Me._backup = Backup
        End Sub
    End Class

    ''' <summary>
    ''' ShortMessage holds a code, either the XenAPI failure's ShortMessage or a fixed text such as
    ''' Backup error: USER_CANCEL, and is empty when none is given.
    ''' </summary>
    Public Class XENBackupException
        Inherits Exception
        Public ReadOnly Property Backup() As XENBackup
            Get
                Return Me._Backup
            End Get
        End Property
        Private _Backup As XENBackup
        Public ReadOnly Property ShortMessage() As String
            Get
                Return Me._ShortMessage
            End Get
        End Property
        Private _ShortMessage As String = String.Empty
        ''' <summary>
        ''' Leaves Backup as Nothing; used when the failure is not tied to a run.
        ''' </summary>
        Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
        Sub New(ByVal Message As String, ByVal Backup As XENBackup)
            MyBase.New(Message)
            Me._Backup = Backup
            Me._ShortMessage = String.Empty
        End Sub
        Sub New(ByVal Message As String, ByVal Backup As XENBackup, ByVal ShortMessage As String)
            MyBase.New(Message)
            Me._Backup = Backup
            Me._ShortMessage = ShortMessage
        End Sub
    End Class

#Region "Cancel Handling"
    ''' <summary>
    ''' Only sets the exporter's Cancel flag; nothing here waits for the download to stop.
    ''' </summary>
    Public Sub CancelBackup()
        Exporter.Cancel = True
    End Sub
    ''' <summary>
    ''' Handles the exporter's DownloadCancel. It deletes any partial output file, maps the
    ''' exception type to an error code, raises BackupException when a code was set, and raises
    ''' BackupCompleted with Cancel True unless it was already raised for this run.
    ''' </summary>
    Private Sub Exporter_DownloadCancel(ByVal ByUser As Boolean, ByVal exception As Exception) Handles Exporter.DownloadCancel
        Try
            ' Deletion errors are ignored, so the events below are still raised.
            If IO.File.Exists(Exporter.OutputFileName) Then
                Kill(Exporter.OutputFileName)
            End If
        Catch ex As Exception

        End Try

        Dim ErrorMessage As String = String.Empty
        Dim ErrorCode As Int32 = 0

        ' Codes: XenAPI.Failure 90007, WebException 90008, TimeoutException 90009, IOException
        ' 90010, ThreadAbortException 90015, anything else 90000; Select Case True takes the first
        ' test that matches. With no exception the code stays 0, so no BackupException is raised,
        ' but BackupCompleted still is.
        If Not exception Is Nothing Then
            Select Case True
                Case TypeOf exception Is XenAPI.Failure
                    ErrorMessage &= exception.Message
                    ErrorCode = 90007
                Case TypeOf exception Is System.Net.WebException
                    ErrorMessage &= exception.Message
                    ErrorCode = 90008
                Case TypeOf exception Is TimeoutException
                    ErrorMessage &= exception.Message
                    ErrorCode = 90009
                Case TypeOf exception Is System.IO.IOException
                    ErrorMessage &= exception.Message
                    ErrorCode = 90010
                ' A thread abort is always reported as a user cancel, whatever ByUser was passed,
                ' and a fixed message replaces its own.
                Case TypeOf exception Is System.Threading.ThreadAbortException
                    ErrorCode = 90015
                    ErrorMessage &= "Task aborted by user"
                    ByUser = True
                Case Else
                    ErrorMessage &= exception.Message
                    ErrorCode = 90000
            End Select
        End If

        If ErrorCode <> 0 Then
            If ByUser Then
                RaiseEvent BackupException(Me, New XENBackupException(ErrorMessage, Me, "Backup error: USER_CANCEL"))
            Else
                RaiseEvent BackupException(Me, New XENBackupException(ErrorMessage, Me, "Backup error: BACKUP_INTERRUPTED"))
            End If
        End If

        If Not Me.RaisedBackupCompleted Then
            RaiseEvent BackupCompleted(Me, New BackupCompletedEventArgs(Me.Guid, Me, True, ErrorCode, ErrorMessage))
            Me.RaisedBackupCompleted = True
        End If

    End Sub
#End Region

#Region "Progress Handling"
    ''' <summary>
    ''' Relays the exporter's start with this job's Guid.
    ''' </summary>
    Private Sub Exporter_DownloadStarted(ByVal FileName As String, ByVal DownloadSize As Int64) Handles Exporter.DownloadStarted
        RaiseEvent BackupStarted(Me, New BackupStartedEventArgs(Me.Guid, Me, FileName, DownloadSize))
    End Sub

    ''' <summary>
    ''' Completion is reported by the export routines' Finally blocks, not here.
    ''' </summary>
    Private Sub Exporter_DownloadDone(ByVal FileName As String) Handles Exporter.DownloadDone
    End Sub

    ''' <summary>
    ''' Turns each exporter progress tick into BackupProgress. The percent is the bytes received
    ''' divided by the machine's DiskSize, rounded: 512 MB received of a 2048 MB disk gives 25.
    ''' Without a machine, or with DiskSize 0, the percent is 0.
    ''' </summary>
    Private Sub Exporter_Downloading(ByVal BytesReceived As Int64, ByVal SavedSize As Int64) Handles Exporter.Downloading
        Dim f_Percent As Int32
        If Not Machine Is Nothing AndAlso Machine.DiskSize > 0 Then
            f_Percent = Math.Round((BytesReceived / Machine.DiskSize) * 100)
        Else
            f_Percent = 0
        End If

        ' Elapsed time since the exporter's start time.
        Dim FileDur As TimeSpan = New TimeSpan(Now.Ticks - Exporter.ExportStart.Ticks)

        m_BytesDone = BytesReceived
        m_SavedBytes = SavedSize

        Dim Arg As New BackupProgressEventArgs(CType(f_Percent, Single), Me.Guid, Me)
        Arg.BytesDone = m_BytesDone
        Arg.BytesSaved = SavedSize
        Arg.Duration = FileDur
        ' Rate over the whole run: 100,000,000 bytes after 50 seconds gives 2,000,000 bytes per
        ' second; left at 0 when no time has passed.
        If FileDur.TotalSeconds > 0 Then Arg.BytesPerSecond = BytesReceived / FileDur.TotalSeconds

        If Exporter.Compress Then
            Arg.StatusText = DisplayToolCommon.ConvertBytes(SavedSize) & " (" & DisplayToolCommon.GetMBSec(FileDur, BytesReceived) & ")"
        Else
            Arg.StatusText = DisplayToolCommon.ConvertBytes(SavedSize) & " (" & DisplayToolCommon.GetMBSec(FileDur, BytesReceived) & ")"

        End If
        ' The handler sees the current cancel state and may set it. The flag is only ever written
        ' back as True, so a handler cannot clear a cancel already requested.
        Arg.Cancel = Exporter.Cancel
        RaiseEvent BackupProgress(Me, Arg)
        If Arg.Cancel Then Exporter.Cancel = True
    End Sub
#End Region

    ''' <summary>
    ''' The distinct values are Unknown -1, VMBackupComplete 0, VMBackupMeta 10 and PoolBackupMeta
    ''' 50, and every other member is an alias of one of them, so a Case on an alias matches its
    ''' target. Unknown matches no Case in StartBackup, so no export runs.
    ''' </summary>
    Public Enum eXenBackupType
        Unknown = -1
        VMBackupComplete = 0
        VMBackupMeta = 10
        PoolBackupMeta = 50
        ' Names the callers use for the same values.
        BackupType_Unkown = Unknown
        ' The quick backup (fManualBackup) stores its type as the plan's: a full VM backup.
        Undefined = VMBackupComplete
        backup = VMBackupComplete
        BACKUPTYPE_XVA = VMBackupComplete
        HotSnapShot = VMBackupComplete
        Export = VMBackupComplete
        BackupType_VM = VMBackupComplete
        backup_Meta_data = VMBackupMeta
        BACKUPTYPE_XVM = VMBackupMeta
        XenServerSnapShot = VMBackupMeta
        Delta = VMBackupMeta
        BackupType_MetaData = VMBackupMeta
        backup_Pool_metadata = PoolBackupMeta
        BACKUPTYPE_XVA_POOL = PoolBackupMeta
        XenServerPoolMetadata = PoolBackupMeta
        PoolMetadata = PoolBackupMeta
        BackupType_Pool = PoolBackupMeta
    End Enum

End Class
