' Drives scheduled XenServer backups from a SQLite database. Each call to Run loads the enabled
' scheduler tasks, makes sure each one has a waiting row in the Jobs table for its next start
' date, and then starts the earliest due job of each task on a background thread. Running backups
' are tracked in ThreadingTool.TaskThreads, keyed by the backup's Guid. That table is read under
' SyncLock to refuse a second run of the same task and, when SingleTask is 1, to allow only one
' backup at a time. Progress is kept in a JobProgress row that is created before the thread starts
' and filled in by BackupStarted. BackupCompleted, also reached from BackupException, writes the
' final job and task status, sends the report mail, removes the thread entry and job row, and then
' either deletes the failed file or prunes old versions.
Imports System.Data.SQLite
Imports System.IO
Imports XenAPI.Failure
Imports System.Threading
Imports XenAPI.VM
Imports XenAPI.Network
Imports System.ComponentModel
Imports XenAPI.SR
Imports XenAPI.VDI
Imports dochost = XenAPI.Host_metrics
Imports vmhost = XenAPI.VM_metrics
Imports vmguesthost = XenAPI.VM_guest_metrics
Imports Xen.Backup.cTasklist
Imports System.Collections.Generic


''' <summary>
''' Has no fields of its own; all state it reads or writes lives in XenDataTool's database,
''' XENBackupSettings and ThreadingTool.TaskThreads.
''' </summary>
Public Class cBackup


    ''' <summary>
    ''' Entry point for one scheduler pass. Returns True when at least one job was started, and
    ''' False when none started, when single-task mode blocked the pass, or when any exception
    ''' escaped CheckScheduler.
    ''' </summary>
    Public Function Run() As Boolean
        Try
            Return CheckScheduler()
        Catch
            Return False
        End Try
    End Function

    Private Function CheckScheduler() As Boolean

        Dim bolReturn As Boolean = False
        Dim strErrorMessage As String = String.Empty
        Dim intJobID As Integer = 0
        ' Works in two passes over the same TaskJob objects: first every enabled task gets a
        ' waiting job row for its next run, then each task is checked for a due job to start.
        Dim TaskJobs As List(Of TaskJob) = GetTaskJobs()

        If Not IsNothing(TaskJobs) Then
            For Each tmJob As TaskJob In TaskJobs
                CheckTask(tmJob)
            Next
        End If

        ' Second pass. StartActiveTasks looks for a waiting job of this task whose start date has
        ' passed and hands its ID back through intJobID.
        For Each tmJob As TaskJob In TaskJobs

            ' Reset for each task because StartActiveTasks only writes JobID when it finds a row.
            intJobID = 0
            If (StartActiveTasks(tmJob, intJobID)) Then
                ' In single-task mode any live backup thread ends the whole pass. The due job
                ' keeps its waiting status in the Jobs table, so a later Run call finds it again
                ' through StartActiveTasks.
                If XENBackupSettings.SingleTask = 1 Then
                    ' The shared table is locked because BackupCompleted removes entries from it
                    ' on completion while this loop enumerates it.
                    SyncLock ThreadingTool.TaskThreads
                        For Each entry As DictionaryEntry In ThreadingTool.TaskThreads
                            Dim threadObject As ThreadInstance = CType(entry.Value, ThreadInstance)

                            If (threadObject.Thread.IsAlive) Then
                                Dim strMSG As String = String.Empty
                                strMSG &= "Auftrag #" & intJobID & " kann nicht gestartet werden da bereits eine Sicherung für '" & tmJob.Displayname & "' aktiv ist." & vbNewLine
                                strMSG &= "Der Auftrag befindet sich nun in der Warteschlange und wird anschließend gestartet." & vbNewLine
                                Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Warteschlange aktiv", 0, "Backup(s) in der Warteschlange...", strMSG, 0)
                                Return False
                            End If
                        Next
                    End SyncLock

                End If
                ' In single-task mode the pass ends after the first job that starts, so at most
                ' one backup is launched per Run. Otherwise every task with a due job may start
                ' one.
                If (StartJob(tmJob, intJobID) = True) Then
                    bolReturn = True
                    If XENBackupSettings.SingleTask = 1 Then Return True
                End If
            Else
            End If

        Next
        Return bolReturn
    End Function

    ''' <summary>
    ''' Makes sure a task has a Jobs row for its next run. Nothing happens unless
    ''' Logging.CheckIfJobGeplantExists returns False for the task. Any NextBackupdate computed here
    ''' is written onto the same TaskJob object that the second pass in CheckScheduler reads.
    ''' </summary>
    Private Sub CheckTask(ByRef Job As TaskJob)

        ' Das Datum der letzten Sicherung ermitteln
        Dim strErrorMessage As String = String.Empty

        If Not Logging.CheckIfJobGeplantExists(Job.TaskID) Then

            ' New Date is the default DateTime value (year 1, midnight) and means "no date"
            ' throughout this class. A one-time task with any recorded last backup has already run
            ' and gets no new job.
            If Job.Scheduletype = eSchedulerType.SchedulerOnce And Job.LastBackupDate > New Date Then Exit Sub

            If Job.NextBackupdate = New Date Then
                ' For the very rare case that the NextBackupDate is empty
                ' Compute the next backup date and save it.
                Dim NextBackupDate As cNextBackupDate
                ' The date is computed from the task's start date, the current time, its pattern
                ' and its schedule type. The result is kept only on this TaskJob and in the Jobs
                ' row written below.
                NextBackupDate = New cNextBackupDate(Job.Startdatum, Now, Job.Pattern, Job.Scheduletype)
                Job.NextBackupdate = NextBackupDate.GetNextBackupDate
            End If

            ' Only a real date produces a job row. If cNextBackupDate still yields the default
            ' value, nothing is inserted and nothing is logged.
            If Job.NextBackupdate > New Date Then
                If GenereateNewJob(Job) Then
                    strErrorMessage = String.Format("Job für Task ID {0}: {1} für Maschine '{2}' auf Server '{3}' wurde erfolgreich überprüft", Job.TaskID, Job.Displayname, Job.VMName, Job.ServerName)
                    Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Backup", 0, "Job überprüft", strErrorMessage, Job.TaskID)
                Else
                    strErrorMessage = String.Format("Job Erstellung für Task ID {0}: {1} für Maschine '{2}' auf Server '{3}' fehlgeschlagen !", Job.TaskID, Job.Displayname, Job.VMName, Job.ServerName)
                    Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 0, "Jobüberprüfung fehlgeschlagen", strErrorMessage, Job.TaskID)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts a waiting Jobs row for the task's next run, with JobType 0 and StartDatum equal to
    ''' NextBackupdate; StartActiveTasks selects that row once the time has passed. Returns False
    ''' for an empty next date or when the insert throws, and True otherwise, whatever row count
    ''' ExecuteNonQuery reports.
    ''' </summary>
    Private Function GenereateNewJob(Job As TaskJob) As Boolean
        GenereateNewJob = True
        If Job.NextBackupdate = New Date Then Return False

        Dim strError As String = String.Empty
        Dim sqlCommand As SQLiteCommand
        Try
            sqlCommand = New SQLiteCommand
            sqlCommand.Connection = XenDataTool.Connection
            ' The connection is shared by all methods here, so each one opens it on demand before
            ' executing.
            If Not XenDataTool.Connection.State = ConnectionState.Open Then
                XenDataTool.Connection.Open()
            End If
            sqlCommand.Parameters.Add("TaskID", DbType.Int32).Value = Job.TaskID
            sqlCommand.Parameters.Add("UUID", DbType.String).Value = Job.VMUUID
            sqlCommand.Parameters.Add("ServerID", DbType.Int32).Value = Job.ServerID
            sqlCommand.Parameters.Add("MachineID", DbType.Int32).Value = Job.VMID

            ' Pool metadata backups have no single VM, so a fixed label is stored as the machine
            ' name. For any other backup type no MachineName parameter is added at all.
            Select Case Job.BackupType
                Case XENBackup.eXenBackupType.Export, XENBackup.eXenBackupType.Delta
                    sqlCommand.Parameters.Add("MachineName", DbType.String).Value = Job.VMName
                Case XENBackup.eXenBackupType.PoolMetadata
                    sqlCommand.Parameters.Add("MachineName", DbType.String).Value = "Pool Configuration"
            End Select
            sqlCommand.Parameters.Add("ServerName", DbType.String).Value = Job.ServerName
            sqlCommand.Parameters.Add("DisplayName", DbType.String).Value = Job.Displayname
            sqlCommand.Parameters.Add("StartDatum", DbType.DateTime).Value = Job.NextBackupdate
            sqlCommand.Parameters.Add("EndDatum", DbType.DateTime).Value = DBNull.Value
            sqlCommand.Parameters.Add("Jobtype", DbType.Int32).Value = 0
            sqlCommand.Parameters.Add("JobStatus", DbType.Int32).Value = Xen.Backup.DataTool.eJobStatus.waiting
            sqlCommand.Parameters.Add("Filename", DbType.String).Value = Job.FileSavePath
            ' Compression is stored shifted by one so that 0 means off: CompressLevel 0 is stored
            ' as 1, and CompressLevel 5 as 6.
            If Not Job.Compress Then
                sqlCommand.Parameters.Add("Compress", DbType.Int32).Value = 0
            Else
                sqlCommand.Parameters.Add("Compress", DbType.String).Value = Job.CompressLevel + 1
            End If

            ' The insert text is produced from the table name and the parameter collection built
            ' above.
            sqlCommand.CommandText = XenDataTool.Build_SQL_INSERT_Command("Jobs", sqlCommand.Parameters)
            If sqlCommand.ExecuteNonQuery > 0 Then
                ' Job erfolgreich angelegt
            End If
            GenereateNewJob = True
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 99, "Fehler", "Fehler beim Anlegen eines neuen Jobs", Job.TaskID)
            GenereateNewJob = False
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Starts one due job. It refuses if a backup of the same task is already running, logs in to
    ''' the server, resolves the VM, creates the XENBackup and its progress row, marks the job
    ''' running, advances the task's schedule and launches the backup thread. Returns True only when
    ''' the thread was started. Failures during login, VM lookup, progress creation or setup end in
    ''' FinishJobAndRecalculate, so the job row is deleted and the task rescheduled.
    ''' </summary>
    Private Function StartJob(Job As TaskJob, JobID As Integer) As Boolean

        Dim strLog As String = String.Empty
        Dim intTaskID As Integer = 0
        Dim strError As String = String.Empty

        Dim objServer As Xen.Backup.XENServer
        Dim objMachine As Xen.Backup.XENMachine
        Dim objBackup As XENBackup

        Try

            ' A second job of a task that is still running is deleted rather than queued, so the
            ' same task is not run twice at once. The surrounding Try ignores any exception from
            ' this scan.
            SyncLock ThreadingTool.TaskThreads
                For Each entry As DictionaryEntry In ThreadingTool.TaskThreads
                    Dim threadObject As ThreadInstance = CType(entry.Value, ThreadInstance)

                    If TypeOf (threadObject.Instance) Is XENBackup Then
                        Dim RunningBackup As XENBackup = TryCast(threadObject.Instance, XENBackup)


                        If (Not RunningBackup Is Nothing) AndAlso RunningBackup.TaskID = Job.TaskID Then
                            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 0, "Auftrag: " & Job.Displayname, "Der Auftrag #" & JobID & " konnte nicht bearbeitet werden da ein anderer abhängiger Auftrag (#" & RunningBackup.JobID & ") bereits aktiv ist!", Job.TaskID)
                            XenDataTool.DeleteJobByID(JobID) ' Job löschen
                            Return False
                        End If
                    End If
                Next
            End SyncLock

        Catch ex As Exception
            'Keine Sicherung aktiv
        End Try
        strLog = String.Empty

        Try
            strLog = String.Format("Starte Job ID {0} / Task ID {1}: {2} für Maschine '{3}' auf Server '{4}'", JobID, Job.TaskID, Job.Displayname, Job.VMName, Job.ServerName)
            Logging.LogEvent(Logging.enLogState.enLogState_Info, "Backup", 0, "Starte Auftrag: <" & Job.Displayname & ">", strLog, Job.TaskID)

            objServer = XenDataTool.GetServerInfo(Job.ServerID)

            ' A failed login ends the run at once: an error mail, a log entry with code 2422, then
            ' the job row is deleted and the task's next date recomputed.
            If Not objServer.Login() Then
                SendMailGlobalError(Job, Now, "Failed to login server '" & objServer.DisplayName & "'!")
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 2422, "Failed to login server '" & objServer.DisplayName & "'!", "Failed to login server '" & objServer.DisplayName & "'!", Job.TaskID)
                FinishJobAndRecalculate(JobID, Job, Xen.Backup.DataTool.eLastTaskStatus.Fehler)
                Return False
            End If

            ' ==================================================================================
            ' Determine the Template to backup
            ' ==================================================================================

            objMachine = Nothing
            ' Export and Delta backups need a live VM object. When RefreshData returns False, the
            ' VM with the stored UUID is treated as gone from that server and the job ends like a
            ' failed login. Pool metadata backups pass Nothing as machine.
            Select Case Job.BackupType
                Case XENBackup.eXenBackupType.Export, XENBackup.eXenBackupType.Delta
                    ' If the job type is 'MachineBackup' then we need to select 
                    ' a server/machine to backup.
                    objMachine = New Xen.Backup.XENMachine(objServer, Job.VMUUID, Nothing)
                    If objMachine.RefreshData(True, False) = True Then
                    Else
                        strError = "Die virtuelle Maschine <" & Job.VMName & "> konnte vom XenServer <" & Job.ServerName & "> nicht mehr identifiziert werden. " & vbNewLine & _
                             "Evtl. wurde sie mittlerweile verschoben oder gelöscht." & vbNewLine & _
                             "VM UUID: " & Job.VMUUID
                        SendMailGlobalError(Job, Now, strError)
                        Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 2422, "Unbekannte VM <" & Job.VMName & ">!", strError, 0)
                        FinishJobAndRecalculate(JobID, Job, Xen.Backup.DataTool.eLastTaskStatus.Fehler)
                        Return False
                    End If
                Case XENBackup.eXenBackupType.PoolMetadata
                    objMachine = Nothing
            End Select

            ' JobID and TaskID are set on the backup because the event handlers and CheckVersions
            ' read them back from the XENBackup object.
            objBackup = New XENBackup(objServer, objMachine, Job.BackupType)
            objBackup.JobID = JobID
            objBackup.TaskID = Job.TaskID
            objBackup.TaskItem = New Xen.Backup.SchedulerItem(Job.TaskID, XenDataTool)

            ' Leftover .tmp files in the export folder are removed before the new backup begins
            ' writing there.
            CheckVersionsTmp(objBackup)

            ' The JobProgress row must exist before the thread starts, because BackupStarted only
            ' updates it by ThreadGUID and never inserts one.
            If CreateProgressEntry(objBackup) = True Then

                ' Marks the job running with its target file and display name. The task's schedule
                ' is only advanced when this update reports success.
                Dim rtn As Boolean = XenDataTool.SetJobStatus(JobID, Xen.Backup.DataTool.eJobStatus.running, objBackup.SaveFile, objBackup.GetDisplayName)
                If rtn Then
                    ' Das letzte Backupdatum setzen
                    If Job.TaskID > 0 Then
                        ' Prüfen, ob die Sicherung einmalig war
                        If Job.Scheduletype = eSchedulerType.SchedulerOnce Then
                            ' Der Task ist nun abgelaufen und kann Inaktive gesetzt werden.
                            XenDataTool.SetTaskEnabledState(Job.TaskID, False)
                            Logging.LogEvent(Logging.enLogState.enLogState_Info, "Backup", 0, "Der Backup Auftrag ist deaktiviert.", "Der einmalige Task '" & Job.Displayname & "' wurde nach der Sicherung automatisch deaktiviert.", Job.TaskID)
                        Else
                            ' Das letzte Backupdatum merken 
                            Dim currentBackupDate As Date = Job.NextBackupdate
                            ' For recurring tasks the next date is computed with this start moment
                            ' as the last backup date, not with the planned start date.
                            Job.LastBackupDate = Now
                            ' Das nächste Startdatum ermitteln
                            Dim NextBackupDate As cNextBackupDate
                            NextBackupDate = New cNextBackupDate(Job.Startdatum, Job.LastBackupDate, Job.Pattern, Job.Scheduletype)
                            Job.NextBackupdate = NextBackupDate.GetNextBackupDate
                            ' Only the task's next date is stored here; the last backup date and
                            ' status are written when the backup finishes, in BackupCompleted or
                            ' FinishJobAndRecalculate.
                            XenDataTool.SetTaskNextBackup(Job.TaskID, Job.NextBackupdate)
                            Dim strChangeLog As String
                            strChangeLog = "Neues Startdatum: " & Job.NextBackupdate & vbNewLine
                            strChangeLog &= "Letzte Sicherung: " & Job.LastBackupDate & vbNewLine
                            strChangeLog &= "Geplantes Startdatum: " & currentBackupDate
                            Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Backup", 0, "Neuen Starttermin berechnet.", "Der Task '" & Job.Displayname & "' hat sich geändert." & vbNewLine & strChangeLog, Job.TaskID)
                        End If
                    End If
                End If

                ' Backupereignisse zuweisen
                AddHandler objBackup.BackupCompleted, AddressOf BackupCompleted
                ' The handlers are attached before the thread is created and started, so every
                ' event raised from StartBackup reaches them.
                AddHandler objBackup.BackupStarted, AddressOf BackupStarted
                AddHandler objBackup.BackupException, AddressOf BackupException
                AddHandler objBackup.DebugMessage, AddressOf BackupDebugMessage

                ' Der Sicherungsthread startet u.A. die eigentliche Sicherung
                Dim threadBackupThread As New System.Threading.Thread(AddressOf objBackup.StartBackup)
                ' A background thread does not keep the process alive, so running backups end when
                ' the host process exits.
                threadBackupThread.IsBackground = True
                threadBackupThread.Priority = Xen.Backup.XENBackupSettings.TaskPriority

                Try
                    ' CheckVersions only runs its keep-folder step when KeepSubFolderName is
                    ' non-empty, so this assignment switches that step on.
                    If Job.KeepSubFolder Then objBackup.KeepSubFolderName = Job.KeepSubFolderName

                    ' Zum eindeutigen Identifizieren brauchen wir einen ThreadGuid
                    SyncLock ThreadingTool.TaskThreads
                        ' Registered under the backup's Guid before Start. The duplicate checks in
                        ' CheckScheduler and StartJob see it immediately, and BackupCompleted
                        ' removes it by e.TaskGuid.
                        ThreadingTool.TaskThreads.Add(objBackup.Guid.ToString, New ThreadInstance(threadBackupThread, objBackup))
                    End SyncLock

                    ' Backup starten
                    threadBackupThread.Start()

                    Return True

                Catch xEx As XenAPI.Failure
                    Return False
                Catch ex As Exception
                    ' The entry is removed only when the thread never came alive; a live thread's
                    ' entry is left for BackupCompleted to remove.
                    If Not threadBackupThread.IsAlive Then
                        SyncLock ThreadingTool.TaskThreads
                            ThreadingTool.TaskThreads.Remove(objBackup.Guid.ToString)
                        End SyncLock
                    End If
                    Return False
                End Try
            Else
                ' Without a progress row the backup is not started; the job is closed as failed
                ' and the task rescheduled.
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 2421, "Failed to create Progress Entry", Job.TaskID & "", 0)
                FinishJobAndRecalculate(JobID, Job, Xen.Backup.DataTool.eLastTaskStatus.Fehler)
            End If


        Catch xEx As XenAPI.Failure
            ' Exceptions from server lookup, login, machine setup or the status update land here.
            ' The job is closed as failed and an error mail carries the message.
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 2423, "StartJob", Xen.Backup.DisplayTool.FormatXENError(xEx), Job.TaskID)
            FinishJobAndRecalculate(JobID, Job, Xen.Backup.DataTool.eLastTaskStatus.Fehler)
            SendMailGlobalError(Job, Now, xEx.Message)
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 2423, "StartJob", ex.Message, Job.TaskID)
            FinishJobAndRecalculate(JobID, Job, Xen.Backup.DataTool.eLastTaskStatus.Fehler)
            SendMailGlobalError(Job, Now, ex.Message)

        End Try
        ' Reached after the failure branches above; True is only returned from the thread-start
        ' block.
        Return False
    End Function

    ''' <summary>
    ''' Closes a job that will not run. It deletes the Jobs row, records now as the last backup with
    ''' the given status, and then either computes the next date from now (recurring tasks) or
    ''' disables a one-time task. Any exception is swallowed without logging.
    ''' </summary>
    Private Sub FinishJobAndRecalculate(JobID As Integer, Job As TaskJob, LastStatus As Xen.Backup.DataTool.eLastTaskStatus)
        Try
            XenDataTool.DeleteJobByID(JobID) ' Job löschen
            XenDataTool.SetTaskLastBackup(Job.TaskID, Now, LastStatus)
            If Not Job.Scheduletype = eSchedulerType.SchedulerOnce Then

                ' Das nächste Startdatum ermitteln
                Dim NextBackupDate As cNextBackupDate
                NextBackupDate = New cNextBackupDate(Job.Startdatum, Now, Job.Pattern, Job.Scheduletype)
                Job.NextBackupdate = NextBackupDate.GetNextBackupDate
                XenDataTool.SetTaskNextBackup(Job.TaskID, Job.NextBackupdate)
            Else
                ' Der Task ist nun abgelaufen und kann Inaktive gesetzt werden.
                XenDataTool.SetTaskEnabledState(Job.TaskID, False)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Inserts the JobProgress row for a backup, keyed by its Guid in ThreadGUID and linked to the
    ''' job through JobID. TaskID is stored as 0, sizes are stored as strings, and CurrentSize
    ''' starts at "0". Returns True after the insert runs and False when it throws, because the
    ''' function result otherwise keeps its default.
    ''' </summary>
    Private Function CreateProgressEntry(Backup As XENBackup) As Boolean
        Dim sqlCommand As SQLiteCommand

        Try
            sqlCommand = New SQLiteCommand
            sqlCommand.Connection = XenDataTool.Connection

            sqlCommand.Parameters.Add("JobID", DbType.Int32).Value = Backup.JobID
            sqlCommand.Parameters.Add("TaskID", DbType.Int32).Value = 0
            sqlCommand.Parameters.Add("StartDatum", DbType.DateTime).Value = Now
            sqlCommand.Parameters.Add("SavedSize", DbType.String).Value = Backup.SavedBytes
            sqlCommand.Parameters.Add("CurrentSize", DbType.String).Value = "0"
            sqlCommand.Parameters.Add("ThreadGUID", DbType.String).Value = Backup.Guid.ToString
            sqlCommand.Parameters.Add("TaskUUID", DbType.String).Value = Backup.CurrentXenTaskID

            sqlCommand.CommandText = XenDataTool.Build_SQL_INSERT_Command("JobProgress", sqlCommand.Parameters)
            If Not XenDataTool.Connection.State = ConnectionState.Open Then
                XenDataTool.Connection.Open()
            End If
            sqlCommand.ExecuteNonQuery()
            CreateProgressEntry = True
        Catch xEx As XenAPI.Failure
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 1022, "CreateProgressEntry", Xen.Backup.DisplayTool.FormatXENError(xEx), Backup.TaskID)
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 1022, "CreateProgressEntry", "JobProgress kann nicht erzeugt werden", Backup.TaskID)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Handler for the start of the transfer. It stamps the job's start date, then writes total
    ''' size, saved bytes and the Xen task UUID into the progress row whose ThreadGUID equals
    ''' e.TaskGuid.
    ''' </summary>
    Private Sub BackupStarted(Sender As Object, e As XENBackup.BackupStartedEventArgs)
        Dim blnOK As Boolean = False
        Dim sqlCommand As SQLiteCommand
        Try
            ' Den Startzeitpunkt in die Jobtabelle schreiben
            XenDataTool.SetJobStartDate(e.Backup.JobID, Now)

            ' Die aktuelle Größe und die Guid zum eindeutigen identifizieren in die JobDetail Tabelle schreiben
            sqlCommand = New SQLiteCommand
            sqlCommand.Connection = XenDataTool.Connection
            sqlCommand.CommandText = "UPDATE JobProgress SET TotalSize=?, SavedSize=?, TaskUUID=? WHERE ThreadGUID=?"
            ' Total size falls back in order: the size reported by the event, then the machine's
            ' DiskSize, then "0" when there is no machine. For example, FullSize 0 on a VM backup
            ' stores the VM's DiskSize.
            If e.FullSize > 0 Then
                sqlCommand.Parameters.Add("TotalSize", DbType.String).Value = e.FullSize.ToString
            Else
                If Not e.Backup.Machine Is Nothing Then
                    sqlCommand.Parameters.Add("TotalSize", DbType.String).Value = e.Backup.Machine.DiskSize
                Else
                    sqlCommand.Parameters.Add("TotalSize", DbType.String).Value = "0"
                End If
            End If
            ' Zero or negative saved byte counts are stored as "0".
            If e.Backup.SavedBytes > 0 Then
                sqlCommand.Parameters.Add("SavedSize", DbType.String).Value = e.Backup.SavedBytes.ToString
            Else
                sqlCommand.Parameters.Add("SavedSize", DbType.String).Value = "0"
            End If
            sqlCommand.Parameters.Add("TaskUUID", DbType.String).Value = e.Backup.CurrentXenTaskID
            sqlCommand.Parameters.Add("ThreadGUID", DbType.String).Value = e.TaskGuid.ToString

            ' Verbindung öffnen
            If Not XenDataTool.Connection.State = ConnectionState.Open Then
                XenDataTool.Connection.Open()
            End If
            If sqlCommand.ExecuteNonQuery > 0 Then
                blnOK = True
            End If
            sqlCommand.Dispose()
        Catch xEx As XenAPI.Failure
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 2012, "BackupStarted", Xen.Backup.DisplayTool.FormatXENError(xEx), e.Backup.TaskID)
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 2012, "BackupStarted", ex.Message, e.Backup.TaskID)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Writes backup debug messages to the log at debug level, with the message as both title
    ''' suffix and text. All exceptions are caught, so a logging failure does not reach the backup
    ''' thread.
    ''' </summary>
    Private Sub BackupDebugMessage(Backup As XENBackup, msg As String)

        Try
            Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Backup", 0, "Debug: " & msg, msg, Backup.TaskID)
        Catch xEx As XenAPI.Failure
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Handles a failed backup. It logs a summary, updates the task's schedule, removes the
    ''' progress row, marks the job failed, and then runs the completion path through
    ''' BackupCompleted.
    ''' </summary>
    Private Sub BackupException(Backup As XENBackup, e As XENBackup.XENBackupException)
        Try
            ' Evtl. XEN Exceptions können hier später zusammengefasst behandelt werden
            Dim msg As String = e.ShortMessage
            If msg = String.Empty Then msg = "Backup error"
            If TypeOf (e.InnerException) Is XenAPI.Failure Then
                Dim innerException As XenAPI.Failure = e.InnerException
                msg = "Backup error: " & innerException.ShortMessage
            ElseIf TypeOf (e.InnerException) Is Threading.ThreadAbortException Then
                ' Geplanter Abbruch durch "CancelBackup"
                msg = "Backup aborted"
            End If
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 1028, msg, "Fehler: " & e.Message & vbNewLine & "Server: " & Backup.Server.DisplayName & vbNewLine & "Machine: " & If(Backup.Machine Is Nothing, String.Empty, Backup.Machine.DisplayName), e.Backup.TaskID)


            ' The task is reloaded from the Scheduler table. A one-time task is disabled and its
            ' last run recorded as failed after any error; a recurring task gets its next date
            ' computed from now.
            Dim Job As TaskJob = GetTaskJob(e.Backup.TaskID)
            If Job.Scheduletype = eSchedulerType.SchedulerOnce Then
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 2019, "Task disabled", "Task #" & Backup.TaskID & " (" & Backup.TaskItem.Displayname & ") disabled because of errors", e.Backup.TaskID)
                XenDataTool.SetTaskEnabledState(Backup.TaskID, False)
                XenDataTool.SetTaskLastBackup(Job.TaskID, Now, Xen.Backup.DataTool.eLastTaskStatus.Fehler)
            End If
            Dim NextBackupDate As cNextBackupDate
            If Not Job.Scheduletype = eSchedulerType.SchedulerOnce Then
                NextBackupDate = New cNextBackupDate(Job.Startdatum, Now, Job.Pattern, Job.Scheduletype)
                Job.NextBackupdate = NextBackupDate.GetNextBackupDate
                XenDataTool.SetTaskNextBackup(Job.TaskID, Job.NextBackupdate)
            Else

            End If
            ' The progress row is removed and the job marked failed before BackupCompleted runs.
            ' BackupCompleted then sends the mail, writes the final status again and removes the
            ' thread entry and the job row.
            XenDataTool.DeleteJobProgressByJobID(Backup.JobID)
            XenDataTool.SetJobStatus(e.Backup.JobID, Xen.Backup.DataTool.eJobStatus.failed, e.Backup.SaveFile, e.Backup.GetDisplayName)

            ' Calls the handler directly with the backup's Guid, error code 1028 and the exception
            ' message, so failed runs go through the same mail and cleanup steps as finished ones.
            BackupCompleted(Backup, New XENBackup.BackupCompletedEventArgs(Backup.Guid, Backup, True, 1028, e.Message))

        Catch xEx As XenAPI.Failure
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 2012, "BackupException", Xen.Backup.DisplayTool.FormatXENError(xEx), e.Backup.TaskID)
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 2012, "BackupException", ex.Message, e.Backup.TaskID)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Builds and sends the report mail for a finished, cancelled or failed backup, then logs the
    ''' same text plus job and task identifiers. Does nothing when SMTP is disabled. Every exception
    ''' is caught inside, so mail problems do not stop the status updates in BackupCompleted.
    ''' </summary>
    Private Sub SendMail(Job As TaskJob, EndDate As Date, e As XENBackup.BackupCompletedEventArgs)
        Try

            If Not XENBackupSettings.SMTPEnabled Then Return

            Dim Span As TimeSpan

            Try
                Dim xBackupMailer As New Xen.Backup.MailSytem.XENBackupMail
                ' Subject priority: a nonzero error wins over cancellation, which wins over
                ' success.
                If Not e.Error = 0 Then
                    xBackupMailer.Subject = "Sicherung mit Fehler #" & e.Error & " beendet."
                ElseIf e.Cancel Then
                    xBackupMailer.Subject = "Sicherung abgebrochen"
                Else
                    xBackupMailer.Subject = "Sicherung erfolgreich."
                End If
                Dim strMailbody As String = String.Empty
                ' The duration runs from the backup's own StartDate to the given end time.
                Span = New TimeSpan(EndDate.Ticks - e.Backup.StartDate.Ticks)
                strMailbody &= "Task: " & Job.Displayname & vbNewLine
                strMailbody &= "XENServer: " & Job.ServerName & vbNewLine
                strMailbody &= "VM       : " & Job.VMName & vbNewLine

                strMailbody &= "Geplanter Start: " & Job.Startdatum & vbNewLine
                ' A default StartDate means the transfer never began, so no times or duration are
                ' shown.
                If e.Backup.StartDate > New Date Then
                    strMailbody &= "Beginn: " & e.Backup.StartDate & vbNewLine
                    strMailbody &= "Ende  : " & EndDate & vbNewLine
                    ' Runs of an hour or more show whole hours plus the minutes part. For example,
                    ' 26 h 5 min 40 s prints "26 Stunde(n), 5 Minute(n)", since TotalHours folds
                    ' days into hours. Shorter runs show minutes and seconds, such as "45
                    ' Minute(n), 10 Sekunde(n)".
                    If Span.TotalHours >= 1 Then
                        strMailbody &= "Dauer : " & CLng(Math.Floor(Span.TotalHours)) & " Stunde(n), " & Span.Minutes & " Minute(n)" & vbNewLine
                    Else
                        strMailbody &= "Dauer : " & Span.Minutes & " Minute(n), " & Span.Seconds & " Sekunde(n)" & vbNewLine
                    End If
                Else
                    strMailbody &= "Beginn: Nicht gestartet" & vbNewLine
                End If

                If Not e.Backup.ExportPath = String.Empty Then
                    strMailbody &= "Pfad  : " & e.Backup.ExportPath & vbNewLine
                End If
                If Not e.Backup.SaveFile = String.Empty Then
                    strMailbody &= "Ziel  : " & e.Backup.SaveFile & vbNewLine
                End If
                ' File size and throughput are only reported for a run with no error and no cancel
                ' whose target file exists.
                If e.Error = 0 And Not e.Cancel Then
                    If IO.File.Exists(e.Backup.SaveFile) Then
                        Dim FI As New FileInfo(e.Backup.SaveFile)
                        strMailbody &= "Größe : " & Xen.Backup.DisplayTool.ConvertBytes(FI.Length) & vbNewLine
                        strMailbody &= "MB/Sec : " & Xen.Backup.DisplayTool.GetMBSec(Span, FI.Length) & vbNewLine
                    End If
                End If
                If e.Error > 0 Then
                    strMailbody &= "Fehler  : " & e.Error & vbNewLine
                    strMailbody &= e.ErrorMsg & vbNewLine
                End If

                ' Host details are appended only when the error code is positive.
                If e.Error > 0 Then
                    strMailbody &= vbNewLine & vbNewLine
                    strMailbody &= "Machine Information" & vbNewLine
                    strMailbody &= "======================" & vbNewLine
                    strMailbody &= "Machine Name: " & Environment.MachineName & vbNewLine
                    strMailbody &= "OS Version: " & Environment.OSVersion.ToString & vbNewLine
                    strMailbody &= "System Directory: " & Environment.SystemDirectory & vbNewLine
                    strMailbody &= "User Name: " & Environment.UserName & vbNewLine
                    strMailbody &= "User Domain: " & Environment.UserDomainName & vbNewLine
                    strMailbody &= "Version: " & Environment.Version.ToString & vbNewLine
                    strMailbody &= "Programm Version: " & My.Application.Info.Version.ToString & vbNewLine
                    strMailbody &= "Current Directory: " & Environment.CurrentDirectory & vbNewLine
                End If

                xBackupMailer.Body = strMailbody
                ' The logged copy holds the full mail body followed by job ID, task ID and
                ' schedule type, which the mail itself does not contain.
                Dim strLog As String = strMailbody

                strLog &= vbNewLine & "Task Information" & vbNewLine
                strLog &= "======================" & vbNewLine
                strLog &= "JobID: " & e.Backup.JobID.ToString & vbNewLine
                strLog &= "Task: " & Job.Displayname.ToString & vbNewLine
                strLog &= "TaskID: " & e.Backup.TaskID.ToString & vbNewLine
                strLog &= "Schedule Type: " & Job.Scheduletype.ToString & vbNewLine

                ' A Send result of False is logged with code 5682; an exception while building or
                ' sending the mail is logged with code 9861.
                If xBackupMailer.Send Then
                    Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Backup", 0, "Mail versandt.", strLog, Job.TaskID)
                Else
                    Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 5682, "Mail versand fehlgeschlagen.", strLog, Job.TaskID)
                End If

            Catch xEx As XenAPI.Failure
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 9861, "Mail versand fehlgeschlagen.", ex.Message, Job.TaskID)

            End Try

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Error mail for failures that happen before a backup thread runs (login, unknown VM, setup
    ''' exceptions). It therefore always reports the job as not started and always appends the host
    ''' details.
    ''' </summary>
    Private Sub SendMailGlobalError(Job As TaskJob, EndDate As Date, Message As String)
        Try
            If Not XENBackupSettings.SMTPEnabled Then Return
            Try
                Dim xBackupMailer As New Xen.Backup.MailSytem.XENBackupMail
                xBackupMailer.Subject = "Sicherungsauftrag fehlgeschlagen."

                Dim strMailbody As String = String.Empty

                strMailbody &= "Fehler: " & Message & vbNewLine
                strMailbody &= "Task: " & Job.Displayname & vbNewLine
                strMailbody &= "XENServer: " & Job.ServerName & vbNewLine
                strMailbody &= "VM       : " & Job.VMName & vbNewLine
                strMailbody &= "Geplanter Start: " & Job.Startdatum & vbNewLine
                strMailbody &= "Beginn: Nicht gestartet" & vbNewLine

                strMailbody &= vbNewLine & vbNewLine
                strMailbody &= "Machine Information" & vbNewLine
                strMailbody &= "======================" & vbNewLine
                strMailbody &= "Machine Name: " & Environment.MachineName & vbNewLine
                strMailbody &= "OS Version: " & Environment.OSVersion.ToString & vbNewLine
                strMailbody &= "System Directory: " & Environment.SystemDirectory & vbNewLine
                strMailbody &= "User Name: " & Environment.UserName & vbNewLine
                strMailbody &= "User Domain: " & Environment.UserDomainName & vbNewLine
                strMailbody &= "Version: " & Environment.Version.ToString & vbNewLine
                strMailbody &= "Programm Version: " & My.Application.Info.Version.ToString & vbNewLine
                strMailbody &= "Current Directory: " & Environment.CurrentDirectory & vbNewLine


                xBackupMailer.Body = strMailbody
                Dim strLog As String = strMailbody

                strLog &= vbNewLine & "Task Information" & vbNewLine
                strLog &= "======================" & vbNewLine
                strLog &= "Task: " & Job.Displayname.ToString & vbNewLine
                strLog &= "TaskID: " & Job.TaskID.ToString & vbNewLine
                strLog &= "Schedule Type: " & Job.Scheduletype.ToString & vbNewLine

                If xBackupMailer.Send Then
                    Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Backup", 0, "Mail versandt.", strLog, Job.TaskID)
                Else
                    Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 5682, "Mail Versand fehlgeschlagen.", strLog, Job.TaskID)
                End If
            Catch xEx As XenAPI.Failure
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 9861, "Mail Versand fehlgeschlagen.", ex.Message, Job.TaskID)

            End Try
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Final handler for each finished backup, raised by the backup or called from BackupException.
    ''' blnOK is True when the run failed, was cancelled, or this handler itself threw; in that case
    ''' the target file is deleted in Finally. It is False only after a clean run, which leads to
    ''' version pruning.
    ''' </summary>
    Private Sub BackupCompleted(sender As Object, e As XENBackup.BackupCompletedEventArgs)

        Dim blnOK As Boolean = False

        Try

            Dim StopTime As Date = Now
            ' The task is reloaded for the names and schedule type used in the mail and the status
            ' updates.
            Dim task As TaskJob = GetTaskJob(e.Backup.TaskID)

            ' The mail is sent first; since SendMail catches its own errors, it cannot prevent the
            ' status updates that follow.
            SendMail(task, StopTime, e) ' Mail versand

            ' An error and a cancel both record the task's last run as Fehler; only a clean run
            ' records ohneFehler.
            If Not e.Error = 0 Then
                ' Fehlerfall
                blnOK = True
                XenDataTool.SetTaskLastBackup(task.TaskID, Now, Xen.Backup.DataTool.eLastTaskStatus.Fehler)
                XenDataTool.SetJobStatus(e.Backup.JobID, Xen.Backup.DataTool.eJobStatus.failed, e.Backup.SaveFile, e.Backup.GetDisplayName)
            ElseIf e.Cancel = True Then
                blnOK = True
                XenDataTool.SetTaskLastBackup(task.TaskID, Now, Xen.Backup.DataTool.eLastTaskStatus.Fehler)
                Logging.LogEvent(Logging.enLogState.enLogState_Warning, "Backup", 546, "Backup abgebrochen.", "Task '" & task.Displayname & "' abgebrochen.", task.TaskID)
                XenDataTool.SetJobStatus(e.Backup.JobID, Xen.Backup.DataTool.eJobStatus.aborted, e.Backup.SaveFile, e.Backup.GetDisplayName)
            Else
                ' Sauberer Exit
                Dim strLog As String = "Task '" & task.Displayname & "' abgeschlossen." & vbNewLine
                Dim span As New TimeSpan(StopTime.Ticks - e.Backup.StartDate.Ticks)
                strLog &= "Beginn: " & e.Backup.StartDate & vbNewLine
                strLog &= "Ende  : " & StopTime & vbNewLine
                If span.TotalHours >= 1 Then
                    strLog &= "Dauer : " & CLng(Math.Floor(span.TotalHours)) & " Stunde(n), " & span.Minutes & " Minute(n)" & vbNewLine
                Else
                    strLog &= "Dauer : " & span.Minutes & " Minute(n), " & span.Seconds & " Sekunde(n)" & vbNewLine
                End If
                strLog &= "Ziel : " & e.Backup.SaveFile & vbNewLine

                If IO.File.Exists(e.Backup.SaveFile) Then
                    Dim FI As New FileInfo(e.Backup.SaveFile)
                    strLog &= "Größe : " & Xen.Backup.DisplayTool.ConvertBytes(FI.Length) & vbNewLine
                End If

                XenDataTool.SetTaskLastBackup(task.TaskID, Now, Xen.Backup.DataTool.eLastTaskStatus.ohneFehler)
                Logging.LogEvent(Logging.enLogState.enLogState_Info, "Backup", 0, "Auftrag abgeschlossen.", strLog, task.TaskID)
                XenDataTool.SetJobStatus(e.Backup.JobID, Xen.Backup.DataTool.eJobStatus.finished, e.Backup.SaveFile, e.Backup.GetDisplayName)
                blnOK = False
            End If
            ' Version pruning runs only after a clean run and only when the task keeps a positive
            ' number of versions.
            If Not blnOK Then
                ' Versionen überprüfen...
                Dim VersionCount As Integer = GetTaskVersionCount(task.TaskID)
                If VersionCount > 0 Then
                    CheckVersions(e.Backup, VersionCount)
                End If
            End If
        Catch ex As Exception
            ' An exception here counts as failure, so the Finally block deletes the target file.
            blnOK = True
            Try
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 2012, "BackupCompleted", ex.Message, e.Backup.TaskID)
            Catch xex As Exception
            End Try
        Finally
            ' Finally writes the final status again, this time with an empty file name, so the
            ' status is set even when the Try body threw before its own SetJobStatus.
            If Not e.Error = 0 Then
                XenDataTool.SetJobStatus(e.Backup.JobID, Xen.Backup.DataTool.eJobStatus.failed, String.Empty, e.Backup.GetDisplayName)
            ElseIf e.Cancel Then
                XenDataTool.SetJobStatus(e.Backup.JobID, Xen.Backup.DataTool.eJobStatus.aborted, String.Empty, e.Backup.GetDisplayName)
            Else
                XenDataTool.SetJobStatus(e.Backup.JobID, Xen.Backup.DataTool.eJobStatus.finished, String.Empty, e.Backup.GetDisplayName)
            End If

            ' Den laufenden Job löschen
            XenDataTool.DeleteJobByThreadGuid(e.TaskGuid.ToString)

            ' Das Backup-Objekt aus der Liste der aktiven Tasks entfernen
            SyncLock ThreadingTool.TaskThreads
                ' Removing the entry frees the task for the duplicate check in StartJob. In
                ' single-task mode it also lets CheckScheduler start the next queued job.
                ThreadingTool.TaskThreads.Remove(e.TaskGuid.ToString)
            End SyncLock

            ' Wenn die Sicherung mit einem Fehler beendet wurde die fehlerhafte Datei löschen
            If blnOK Then
                ' Only failed, cancelled or faulted runs delete their target file; an exception
                ' from Kill propagates out of this handler.
                If IO.File.Exists(e.Backup.SaveFile) Then
                    Kill(e.Backup.SaveFile)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Applies version retention after a clean backup. With a keep subfolder, the folder under
    ''' ExportPath\ExportPathSub holds the newest backup: valid files already in it are moved up to
    ''' the parent folder (or deleted when that name already exists there), and then the new
    ''' SaveFile is moved in. Afterwards the valid backup files in SavePath are sorted by name, and
    ''' all but the last VersionCount are deleted.
    ''' </summary>
    Private Sub CheckVersions(Backup As XENBackup, VersionCount As Integer)

        ' überprüfen ob die erforderlichen unterverzeichnisse fürs verschieben alter sicherungen vorhanden sind
        Dim strTargetDirectory As String = Backup.SavePath

        Dim strKeepSubPath As String
        Dim strKeepTargetDirectory As String
        Dim strKeepFileName As String
        ' An empty KeepSubFolderName skips the keep-folder step entirely.
        If Backup.KeepSubFolderName <> String.Empty Then
            strKeepSubPath = Path.Combine(Backup.ExportPath, Backup.ExportPathSub)
            strKeepTargetDirectory = Path.Combine(strKeepSubPath, Backup.KeepSubFolderName)
            ' check if subfolder exists
            If Not Directory.Exists(strKeepTargetDirectory) Then
                Try
                    Directory.CreateDirectory(strKeepTargetDirectory)
                Catch ex As Exception
                    Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 0, "File removing failed (HistoryKeep)", "SubFolder not exists: " & strKeepTargetDirectory & vbNewLine & ex.Message, Backup.TaskID)
                    ' If the keep folder cannot be created, the method ends here and the pruning
                    ' step below is skipped too.
                    Return
                End Try
            End If
            strKeepFileName = Path.Combine(strKeepTargetDirectory, Path.GetFileName(Backup.SaveFile))

            Try
                Dim Files() As String = IO.Directory.GetFiles(strKeepTargetDirectory)
                Array.Sort(Files)
                For intCount As Integer = 0 To Files.Length - 1

                    Dim fileInfo As New FileInfo(Files(intCount))

                    ' Check file
                    If IsValidFile(Backup, fileInfo) Then

                        Dim strTarget As String = Path.Combine(strKeepSubPath, Path.GetFileName(fileInfo.FullName))
                        Try
                            ' A file of the same name already in the parent folder is left alone
                            ' and the copy in the keep folder is deleted, so a move never
                            ' overwrites.
                            If Not File.Exists(strTarget) Then
                                File.Move(fileInfo.FullName, strTarget)
                                Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Backup", 0, "File moving succeeded (HistoryKeep)", fileInfo.FullName & " moved." & vbNewLine & "Target: " & strTarget, Backup.TaskID)
                            Else
                                ' File already exists!
                                Kill(fileInfo.FullName)
                            End If
                        Catch ex As Exception
                            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 0, "File moving failed (HistoryKeep)", "Could not move file: " & fileInfo.FullName & vbNewLine & "Target: " & strTarget & vbNewLine & ex.Message, Backup.TaskID)
                        End Try


                    End If
                Next
                ' The new backup is only moved in when no file with its name is in the keep folder
                ' yet; otherwise it stays where it was written.
                If File.Exists(Backup.SaveFile) Then
                    ' dann zum Backup verschieben
                    If Not File.Exists(strKeepFileName) Then
                        File.Move(Backup.SaveFile, strKeepFileName)
                    Else
                    End If
                Else
                    Logging.LogEvent(Logging.enLogState.enLogState_Warning, "Backup", 0, "File moving failed (HistoryKeep)", "file not found: " & Backup.SaveFile & vbNewLine & "Target: " & strKeepFileName, Backup.TaskID)
                End If
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 0, "File moving failed (HistoryKeep)", "Could not move file: " & Backup.SaveFile & vbNewLine & "Target: " & strKeepFileName & vbNewLine & ex.Message, Backup.TaskID)
            End Try

        End If


        Dim htListFiles As New List(Of String)
        ' An exception from GetFiles or the loop below propagates to BackupCompleted, whose Catch
        ' sets blnOK and so deletes SaveFile.
        Dim BackupFiles() As String = IO.Directory.GetFiles(strTargetDirectory)
        ' Array.Sort uses the default string comparison, so treating the first entries as the
        ' oldest relies on file names that sort chronologically.
        Array.Sort(BackupFiles)

        For i As Integer = 0 To UBound(BackupFiles)
            Dim fileInfo As New FileInfo(BackupFiles(i))
            ' Check file
            If IsValidFile(Backup, fileInfo) Then
                ' Add file
                htListFiles.Add(fileInfo.FullName)
            End If

        Next

        ' Deletes the first Count - VersionCount files. With 5 valid files and VersionCount 3,
        ' indexes 0 and 1 are deleted and the last three in name order remain. With 2 files and
        ' VersionCount 3, the upper bound is -2 and nothing is deleted.
        For i As Integer = 0 To htListFiles.Count - VersionCount - 1 Step 1
            Try
                IO.File.Delete(htListFiles.Item(i))
                Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Backup", 0, "File removed (HistoryKeep)", htListFiles.Item(i), Backup.TaskID)
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 0, "File removing failed (HistoryKeep)", "File: " & htListFiles.Item(i) & vbNewLine & ex.Message, Backup.TaskID)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Decides by extension which files belong to a backup type's history: .xva or .zip for Export,
    ''' .meta for Delta, .pool for PoolMetadata. Any other type matches nothing, so no files are
    ''' moved or deleted for it.
    ''' </summary>
    Private Function IsValidFile(Backup As XENBackup, Info As FileInfo) As Boolean

        Select Case Backup.BackupType
            Case XENBackup.eXenBackupType.Export
                Return ((Info.Extension = ".xva") Or (Info.Extension = ".zip"))
            Case XENBackup.eXenBackupType.Delta
                Return Info.Extension = ".meta"
            Case XENBackup.eXenBackupType.PoolMetadata
                Return Info.Extension = ".pool"
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Deletes every .tmp file directly in ExportPath\ExportPathSub before a new backup starts. A
    ''' missing folder just returns, and each failed deletion is logged without stopping the loop.
    ''' </summary>
    Private Sub CheckVersionsTmp(Backup As XENBackup)
        Try


            Dim strKeepSubPath As String = Path.Combine(Backup.ExportPath, Backup.ExportPathSub)

            If Not Directory.Exists(strKeepSubPath) Then
                Return
            End If

            ' Alle Tmp-Dateien löschen
            Dim Files() As String = IO.Directory.GetFiles(strKeepSubPath)
            Array.Sort(Files)
            For intCount As Integer = 0 To UBound(Files)

                Dim fileInfo As New FileInfo(Files(intCount))

                If fileInfo.Extension = ".tmp" Then
                    Try
                        File.Delete(fileInfo.FullName)
                        Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Backup", 0, "Temp-File removed (HistoryKeep)", fileInfo.FullName, Backup.TaskID)
                    Catch ex As Exception
                        Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 0, "Temp-File removing failed (HistoryKeep)", "File: " & fileInfo.FullName & vbNewLine & ex.Message, Backup.TaskID)
                    End Try
                End If
            Next
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 0, "CheckVersionsTmp (HistoryKeep)", ex.Message, Backup.TaskID)
        End Try

    End Sub

    ''' <summary>
    ''' Finds the earliest waiting job with JobType 0 for a task whose StartDatum is not after now,
    ''' and returns its ID through JobID. Returns False when there is none or the query throws; only
    ''' the first row of the ordered result is read.
    ''' </summary>
    Private Function StartActiveTasks(tmjob As TaskJob, ByRef JobID As Integer) As Boolean

        Dim bolReturn As Boolean = False
        Dim sqlCommand As SQLiteCommand
        Dim sqlDataReader As SQLiteDataReader
        Try
            sqlCommand = New SQLiteCommand("SELECT ID FROM Jobs WHERE (TaskID=?) AND (JobStatus=?) AND (Startdatum<=?) AND (JobType=?) ORDER BY StartDatum", XenDataTool.Connection)
            sqlCommand.Parameters.Add("TaskID", DbType.Int32).Value = tmjob.TaskID
            sqlCommand.Parameters.Add("JobStatus", DbType.Int32).Value = Xen.Backup.DataTool.eJobStatus.waiting
            sqlCommand.Parameters.Add("StartDatum", DbType.DateTime).Value = Now
            sqlCommand.Parameters.Add("JobType", DbType.Int32).Value = 0
            If Not XenDataTool.Connection.State = ConnectionState.Open Then
                XenDataTool.Connection.Open()
            End If
            sqlDataReader = sqlCommand.ExecuteReader
            If sqlDataReader.HasRows Then
                If sqlDataReader.Read Then
                    JobID = sqlDataReader.Item("ID")
                    bolReturn = True
                End If
            Else
                bolReturn = False
            End If

            sqlDataReader.Close()
            sqlCommand.Dispose()
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 99, "Fehler", "Methode: StartActiveTasks" & vbNewLine & "Fehler: " & ex.Message, tmjob.TaskID)
        Finally
        End Try
        Return bolReturn
    End Function

    ''' <summary>
    ''' Loads every enabled scheduler task as a TaskJob. It always returns a list, which is empty
    ''' when nothing is enabled or the query fails. GetTaskJob runs its own reader on the same
    ''' connection while this reader is still open.
    ''' </summary>
    Private Function GetTaskJobs() As List(Of TaskJob)

        Dim lstReturn As New List(Of TaskJob)
        Dim SQL_SELECT As String = String.Empty
        Dim strScheduler As String = String.Empty

        Dim sqlCommand As SQLiteCommand
        Dim sqlDataReader As SQLiteDataReader
        Try
            sqlCommand = New SQLiteCommand("SELECT ID FROM Scheduler WHERE (Enabled=?)", XenDataTool.Connection)
            sqlCommand.Parameters.Add("Enabled", DbType.Boolean).Value = True
            If Not XenDataTool.Connection.State = ConnectionState.Open Then
                XenDataTool.Connection.Open()
            End If
            sqlDataReader = sqlCommand.ExecuteReader
            If sqlDataReader.HasRows Then
                While sqlDataReader.Read
                    lstReturn.Add(GetTaskJob(sqlDataReader.Item("ID")))
                End While
            End If

            sqlDataReader.Close()
            sqlCommand.Dispose()

        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 99, "Fehler", "Fehler beim Scheduler prüfen GetTaskJobs()" & vbNewLine & ex.Message, 0)
        Finally
        End Try

        Return lstReturn
    End Function

    ''' <summary>
    ''' Reads one Scheduler row into a TaskJob. A missing row or a read error yields a TaskJob with
    ''' default values (TaskID 0, default dates), with the error logged, so callers never receive
    ''' Nothing.
    ''' </summary>
    Private Function GetTaskJob(TaskID As Integer) As TaskJob
        Dim tmp As New TaskJob(XENBackup.eXenBackupType.Export)
        Dim SQL_SELECT As String = String.Empty
        Dim strScheduler As String = String.Empty
        ' intStep records how far the mapping got; the error log includes it to show which group
        ' of columns failed.
        Dim intStep As Integer = 0
        Dim sqlCommand As SQLiteCommand
        Dim sqlDataReader As SQLiteDataReader
        Try
            sqlCommand = New SQLiteCommand("SELECT * FROM Scheduler WHERE (ID=?)", XenDataTool.Connection)
            sqlCommand.Parameters.Add("ID", DbType.Int32).Value = TaskID
            If Not XenDataTool.Connection.State = ConnectionState.Open Then
                XenDataTool.Connection.Open()
            End If
            sqlDataReader = sqlCommand.ExecuteReader
            If sqlDataReader.HasRows Then
                If sqlDataReader.Read Then
                    tmp.TaskID = sqlDataReader.Item("ID")
                    tmp.Displayname = CStr(XenDataTool.CheckNull(sqlDataReader.Item("DisplayName"), String.Empty))
                    tmp.ServerID = CInt(XenDataTool.CheckNull(sqlDataReader.Item("ServerID"), 0))
                    tmp.VMUUID = sqlDataReader.Item("UUID")
                    tmp.Enabled = sqlDataReader.Item("Enabled")
                    tmp.Compress = sqlDataReader.Item("Compress")
                    tmp.CompressLevel = sqlDataReader.Item("CompressLevel")

                    ' virtuellen Maschinennamen setzen
                    intStep = 1
                    tmp.VMName = XenDataTool.GetVMNamebyMachineID(CInt(sqlDataReader.Item("VirtualMachineID")))
                    ' Remote Server Name ermitteln
                    intStep = 2
                    ' ServerName stays Nothing when ServerID is 0 or null.
                    If tmp.ServerID > 0 Then
                        tmp.ServerName = XenDataTool.GetServername(CInt(sqlDataReader.Item("ServerID")))
                    End If
                    intStep = 3
                    tmp.FileSavePath = sqlDataReader.Item("FileSavePath").ToString
                    intStep = 4
                    tmp.Startdatum = CDate(sqlDataReader.Item("Startdatum"))
                    intStep = 5
                    ' A null NextBackupDate becomes the default date, which CheckTask treats as
                    ' not yet computed and recomputes.
                    tmp.NextBackupdate = CDate(XenDataTool.CheckNull(sqlDataReader.Item("NextBackupDate"), New Date))
                    tmp.LastBackupDate = CDate(XenDataTool.CheckNull(sqlDataReader.Item("LastBackupDate"), New Date))

                    tmp.VMID = CInt(sqlDataReader.Item("VirtualMachineID"))
                    tmp.Pattern = sqlDataReader.Item("Pattern").ToString
                    tmp.Scheduletype = CInt(sqlDataReader.Item("Scheduletype"))
                    ' A null BackupType falls back to Export.
                    tmp.BackupType = CType(XenDataTool.CheckNull(sqlDataReader.Item("BackupType"), XENBackup.eXenBackupType.Export), XENBackup.eXenBackupType)
                    ' KeepSubFolder is true only for the value 1; a null SubFolderName becomes
                    ' "Current".
                    tmp.KeepSubFolder = XenDataTool.CheckNull(sqlDataReader.Item("KeepSubFolder"), 0) = 1
                    tmp.KeepSubFolderName = CStr(XenDataTool.CheckNull(sqlDataReader.Item("SubFolderName"), "Current"))
                End If
            End If
            sqlDataReader.Close()
            sqlCommand.Dispose()
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 99, "Fehler", "Fehler beim prüfen des Schedulers #" & TaskID & " GetTaskJob(" & intStep & ")" & vbNewLine & ex.Message, 0)
        Finally
            ' Closes the reader and disposes the command even when a step above threw.
            If sqlDataReader IsNot Nothing AndAlso Not sqlDataReader.IsClosed Then sqlDataReader.Close()
            If sqlCommand IsNot Nothing Then sqlCommand.Dispose()
        End Try
        Return tmp
    End Function

    ''' <summary>
    ''' Looks up a server's display name. Returns "{unbekannt}" when no row matches or the query
    ''' fails, and the last row read when several match.
    ''' </summary>
    Private Function GetServername(ServerID As Integer) As String
        Dim Servername As String = "{unbekannt}"
        Dim sqlCommand As SQLiteCommand
        Dim sqlDataReader As SQLiteDataReader
        Try
            sqlCommand = New SQLiteCommand("SELECT DisplayName FROM Servers WHERE ID = ?", XenDataTool.Connection)
            sqlCommand.Parameters.Add("ID", DbType.Int32).Value = ServerID
            If Not XenDataTool.Connection.State = ConnectionState.Open Then
                XenDataTool.Connection.Open()
            End If
            sqlDataReader = sqlCommand.ExecuteReader
            If sqlDataReader.HasRows Then
                While sqlDataReader.Read
                    Servername = sqlDataReader.Item("Displayname").ToString
                End While
            End If
            sqlDataReader.Close()
            sqlCommand.Dispose()
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 99, "Fehler", "Fehler beim ermitteln des Servernamens GetServerName()", 0)
        Finally
        End Try
        Return Servername
    End Function

    ''' <summary>
    ''' Looks up a VM's display name by UUID and server ID. Returns "{unbekannt}" when no row
    ''' matches or the query fails, an empty string for a null name, and the last row read when
    ''' several match.
    ''' </summary>
    Private Function GetVirtualMachineName(ServerId As Integer, UUID As String) As String
        Dim VMName As String = "{unbekannt}"
        Dim sqlCommand As SQLiteCommand
        Dim sqlDataReader As SQLiteDataReader
        Try
            sqlCommand = New SQLiteCommand("SELECT Displayname FROM VirtualMachines WHERE (UUID=?) AND (SERVERID=?)", XenDataTool.Connection)
            sqlCommand.Parameters.Add("UUID", DbType.String).Value = UUID
            sqlCommand.Parameters.Add("SERVERID", DbType.Int32).Value = ServerId
            If Not XenDataTool.Connection.State = ConnectionState.Open Then
                XenDataTool.Connection.Open()
            End If
            sqlDataReader = sqlCommand.ExecuteReader
            If sqlDataReader.HasRows Then
                While sqlDataReader.Read
                    VMName = CStr(XenDataTool.CheckNull(sqlDataReader.Item("Displayname"), String.Empty))
                End While
            End If
            sqlDataReader.Close()
            sqlCommand.Dispose()
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 99, "Fehler", "Fehler beim ermitteln des Maschinennamens (ServerID: " & ServerId & ", UUID:" & UUID & ") GetVirtuellMachineName(" & ex.Message & ")", 0)
        Finally
        End Try
        Return VMName
    End Function

    ''' <summary>
    ''' Reads how many backup versions a task keeps. The result is 0 for a missing row, a failed
    ''' conversion or any other error; BackupCompleted skips pruning for 0.
    ''' </summary>
    Private Function GetTaskVersionCount(TaskID As Integer) As Integer
        GetTaskVersionCount = 0

        Dim sqlCommand As SQLiteCommand
        Dim sqlDataReader As SQLiteDataReader

        Try
            sqlCommand = New SQLiteCommand("SELECT VersionCount FROM Scheduler WHERE (ID=?)", XenDataTool.Connection)
            sqlCommand.Parameters.Add("ID", DbType.Int32).Value = TaskID

            If Not XenDataTool.Connection.State = ConnectionState.Open Then
                XenDataTool.Connection.Open()
            End If
            sqlDataReader = sqlCommand.ExecuteReader
            If sqlDataReader.HasRows Then
                While sqlDataReader.Read
                    GetTaskVersionCount = CInt(sqlDataReader.Item("VersionCount"))
                End While
            End If
            sqlDataReader.Close()
            sqlCommand.Dispose()
        Catch
        Finally
        End Try
    End Function

    ''' <summary>
    ''' In-memory copy of one Scheduler row plus the looked-up server and VM names. It is passed
    ''' between the scheduling, start and completion methods, and the default date in NextBackupdate
    ''' or LastBackupDate means "not set".
    ''' </summary>
    Friend Class TaskJob

        Public ServerID As Integer
        Public VMUUID As String
        Public VMID As Integer
        Public Displayname As String
        Public Enabled As Boolean
        Public Compress As Boolean
        Public CompressLevel As Integer
        Public TaskID As Integer
        Public FileSavePath As String
        Public IsRunning As Boolean
        Public ServerName As String
        Public VMName As String
        ''' <summary>
        ''' Anchor date passed to cNextBackupDate, together with Pattern and Scheduletype, in every
        ''' next-date computation above.
        ''' </summary>
        Public Startdatum As Date
        Public NextBackupdate As Date
        Public LastBackupDate As Date
        Public Pattern As String
        Public KeepSubFolder As Boolean
        Public KeepSubFolderName As String
        Public Scheduletype As eSchedulerType
        ''' <summary>
        ''' Export unless the constructor argument or the Scheduler row sets another type.
        ''' </summary>
        Private _BackupType As XENBackup.eXenBackupType = XENBackup.eXenBackupType.Export
        Public Property BackupType() As XENBackup.eXenBackupType
            Get
                Return _BackupType
            End Get
            Set(value As XENBackup.eXenBackupType)
                _BackupType = value
            End Set
        End Property

        Public Sub New(BackupType As XENBackup.eXenBackupType)
            _BackupType = BackupType
        End Sub

        ''' <summary>
        ''' Returns the display name followed by the next backup date in parentheses.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return (Displayname & " (" & NextBackupdate.ToString() & ")")
        End Function

    End Class


End Class
