' Starts due restore jobs and tracks them to completion. Run reads inactive restore jobs whose
' start time has passed from the SQLite job table. For each one it checks the import file and its
' metadata, marks the job Working, and starts an XENImporter on a background thread. That thread
' is registered in ThreadingTool.TaskThreads under the importer's Guid. The importer's events call
' back into the private handlers here, which update job status and start date, log the outcome,
' send mail, and remove the job record and thread entry. JobException hands off to JobCompleted,
' so most final cleanup runs in one place.
Imports Xen.Backup.MailSytem
Imports Xen.Restore
Imports System.Data.SQLite
Imports System.Threading
Imports System.ComponentModel
Imports System.Diagnostics
Imports Microsoft.VisualBasic
Imports System.Collections.Generic

Public Class cRestore

    ''' <summary>
    ''' Returns True once at least one importer thread has been started, otherwise False. A job
    ''' whose file is missing or whose metadata fails is marked Failed and the loop moves on. An
    ''' exception in one job is logged and does not stop the remaining jobs.
    ''' </summary>
    Public Function Run() As Boolean

        Dim Restorelist As List(Of TaskRestoreJob)
        Dim ReturnValue As Boolean = False
        ' On a database error GetTaskJobs returns what it read so far, possibly nothing; with an
        ' empty list the loop body never runs and Run returns False.
        Restorelist = GetTaskJobs()

        For Job As Integer = 0 To Restorelist.Count - 1
            Dim JobDescription As String
            Dim Importer As XENImporter

            JobDescription = String.Empty

            Dim Dt As TaskRestoreJob
            Dt = Restorelist.Item(Job)

            ' This text goes only into the start log entry; the variable is reused afterwards for
            ' the error details of the failure branches.
            JobDescription = String.Format("Starte Job ID {0} - '{1}' für Maschine '{2}' auf Server '{3}'", _
                                    Dt.ID, _
                                    Dt.Displayname, _
                                    Dt.VMName, _
                                    Dt.ServerName)

            Try
                Logging.LogEvent(Logging.enLogState.enLogState_Info, _
                                    "Restore", _
                                    0, "Starte Auftrag: <" & Dt.Displayname & ">", _
                                    JobDescription)

                ' The importer is created before the file check because its ImportFileName feeds
                ' both the Failed status and the log text.
                Importer = New XENImporter(Dt, XenDataTool)

                ' A missing or unreadable file sets the job to Failed; GetTaskJobs only selects
                ' Inactive jobs, so the job is not picked up again on later runs.
                If Not IO.File.Exists(Dt.ImportFile) Then

                    XenDataTool.SetJobStatus(Dt.ID, DataTool.eJobStatus.enJobStatus_Failed, Importer.ImportFileName, String.Empty)

                    JobDescription = "Die Import-Datei kann nicht geöffnet werden." & vbCrLf
                    JobDescription &= "Dateiname: " & Importer.ImportFileName & vbCrLf
                    JobDescription &= "Entweder kann der Dienst nicht auf die Datei oder den Pfad zugreifen (Pfad und Benutzer prüfen)" & vbCrLf
                    JobDescription &= "oder die Datei existiert nicht mehr."

                    Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 0, "Import File not found / access denied.", JobDescription)
                    Continue For

                End If

                ' Everything below runs only if the status update to Working reports success;
                ' otherwise this job is left without further action in this pass.
                If XenDataTool.SetJobStatus(Dt.ID, DataTool.eJobStatus.enJobStatus_Working, Importer.ImportFileName, String.Empty) Then

                    ' The handlers are attached before the thread starts, so events raised early
                    ' in StartImport_Thread already reach this class.
                    AddHandler Importer.JobCompleted, AddressOf JobCompleted
                    AddHandler Importer.JobStarted, AddressOf JobStarted
                    AddHandler Importer.JobException, AddressOf JobException
                    AddHandler Importer.JobAborted, AddressOf JobAborted
                    AddHandler Importer.JobDebugMessage, AddressOf JobDebugMessage

                    'Meta-Daten prüfen und Zwischenträger-Datei auslösen
                    If Importer.ExcludeOVA() Then
                        'Backup von anderem Thread starten, der sich in die TaskThreads-Liste einträgt.
                        'Jeder laufende Job wird in führendem Thread beendet, wenn die Applikation beendet wird.
                        Dim RestoreThread As New Thread(AddressOf Importer.StartImport_Thread)
                        ' As a background thread it does not keep the process alive when the
                        ' application exits.
                        RestoreThread.IsBackground = True
                        RestoreThread.Priority = XENBackupSettings.TaskPriority
                        ' The lock is needed because JobCompleted and JobException remove entries
                        ' from the importer threads while Run may be adding.
                        SyncLock ThreadingTool.TaskThreads
                            ' The key is the importer's Guid as a string; the handlers later
                            ' remove the entry using the same Guid text.
                            ThreadingTool.TaskThreads.Add(Importer.Guid.ToString, New ThreadInstance(RestoreThread, Importer))
                        End SyncLock
                        RestoreThread.Start()
                        ReturnValue = True

                        ' With SingleTask set to 1, Run returns right after the first started job;
                        ' any later due jobs stay Inactive and are found on the next call.
                        If XENBackupSettings.SingleTask = 1 Then
                            GoTo JumpOut
                        End If
                    Else
                        ' ExcludeOVA returned False, meaning the metadata could not be extracted,
                        ' so the job is marked Failed and no thread is started.
                        XenDataTool.SetJobStatus(Dt.ID, DataTool.eJobStatus.enJobStatus_Failed, Importer.ImportFileName, String.Empty)

                        JobDescription = "Die Metadaten (OVA.XML) konnte nicht extrahiert werden." & vbCrLf
                        JobDescription &= "Dateiname: " & Importer.ImportFileName & vbCrLf
                        JobDescription &= "Entweder kann der Dienst nicht auf die Datei zugreifen (Pfad und Benutzer prüfen)" & vbCrLf
                        JobDescription &= "oder es handelt sich um eine inkompatible/defekte Import-Datei."

                        Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 0, "OVA.XML extraction failed.", JobDescription)
                        Continue For

                    End If

                End If

            Catch ex As XenAPI.Failure
                ' Neither catch changes the job's status, so it keeps whatever status was set
                ' before the exception.
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 2422, "Job failed (#" & CType(Dt.ID, String) & "): " & Dt.Displayname & vbCrLf & _
                                   DisplayTool.FormatXENError(ex), _
                                   CType(0, String))
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 2422, "Job failed (#" & CType(Dt.ID, String) & "): " & Dt.Displayname & vbCrLf & _
                                   ex.Message, _
                                   CType(0, String))
            End Try

        Next

JumpOut:
        Return ReturnValue

    End Function


    ''' <summary>
    ''' Selects restore jobs that are Inactive and whose StartDatum is at or before now, oldest
    ''' first. The three ? placeholders are filled by the parameters in the order they are added,
    ''' not by their names.
    ''' </summary>
    Private Function GetTaskJobs() As List(Of TaskRestoreJob)

        Dim returnvalue As New List(Of TaskRestoreJob)
        Dim DBCommand As String = String.Empty
        Dim ErrorText As String = String.Empty

        Try

            Try
                Dim ObjCommand As New SQLiteCommand("SELECT * FROM Jobs WHERE (JobType=?) AND (StartDatum<=?) AND (JobStatus=?) ORDER BY StartDatum", XenDataTool.Connection)
                ObjCommand.Parameters.Add("JobType", DbType.Int32).Value = eJobTypes.Restore

                'Start-Date
                ObjCommand.Parameters.Add("Startdatum", DbType.DateTime).Value = Now
                'Status
                ObjCommand.Parameters.Add("JobStatus", DbType.Int32).Value = DataTool.eJobStatus.enJobStatus_Inactive

                ' The connection is shared through XenDataTool and is only opened here if needed;
                ' it is not closed by this method.
                If XenDataTool.Connection.State <> ConnectionState.Open Then XenDataTool.Connection.Open()

                Dim ObjReader As SQLiteDataReader = ObjCommand.ExecuteReader

                If ObjReader.HasRows Then

                    Do While ObjReader.Read
                        ' Each row is turned into a TaskRestoreJob directly from the reader's
                        ' current position.
                        returnvalue.Add(New TaskRestoreJob(ObjReader))
                    Loop

                End If

                ObjReader.Close()
                ObjCommand.Dispose()

            Catch ex As XenAPI.Failure
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 99, "GetTaskJobs", DisplayTool.FormatXENError(ex))
            Catch ex As Exception
                ' Rows read before a failure stay in the list, so the caller may get a partial job
                ' list.
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 99, "GetTaskJobs", "Fehler beim Laden der Restore-Liste()")
            End Try

        Finally

        End Try

        Return returnvalue

    End Function

    ''' <summary>
    ''' Records the current time as the job's start date in the database when the importer reports
    ''' it has started.
    ''' </summary>
    Private Sub JobStarted(ByVal Sender As Object, ByVal e As XENImporter.ImportStartedEventArgs)

        Dim JobStatus As Boolean = False

        Try
            XenDataTool.SetJobStartDate(e.Restore.JobID, Now)
            Exit Sub

        Catch ex As XenAPI.Failure
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 99, "RestoreStarted", DisplayTool.FormatXENError(ex))
        Catch ex As Exception
            Try
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 2012, "RestoreStarted", ex.Message)
            Catch exi As Exception
            End Try
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Logs the importer's debug text at debug level under the sender's TaskID; a failure while
    ''' logging is swallowed.
    ''' </summary>
    Private Sub JobDebugMessage(ByVal Backup As XENBackup, ByVal msg As String)
        Try
            Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Restore", 0, "Debug: " & msg, msg, Backup.TaskID)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the final status: a non-zero Error sets Failed with an error log, Cancel sets Failed
    ''' with a warning, and anything else sets Finished with a summary. Mail is sent for all three.
    ''' The Finally block deletes the job record and the TaskThreads entry even when logging or mail
    ''' throws.
    ''' </summary>
    Private Sub JobCompleted(ByVal sender As Object, ByVal e As XENImporter.ImportCompletedEventArgs)

        Try

            ' The end time is taken once, so the log summary and the mail show the same value.
            Dim EndDate As Date = Now()

            If Not e.Error = 0 Then

                XenDataTool.SetJobStatus(e.Restore.JobID, DataTool.eJobStatus.enJobStatus_Failed, e.Restore.ImportFileName, String.Empty)
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 0, "Restore fehlerhaft.", "Job '" & CType(e.Restore.JobID, String) & "' mit Fehlern abgebrochen.")

            Else

                If e.Cancel Then
                    XenDataTool.SetJobStatus(e.Restore.JobID, DataTool.eJobStatus.enJobStatus_Failed, e.Restore.ImportFileName, String.Empty)
                    Logging.LogEvent(Logging.enLogState.enLogState_Warning, "Restore", 0, "Restore abgebrochen.", "Job '" & CType(e.Restore.JobID, String) & "' abgebrochen.")
                Else

                    XenDataTool.SetJobStatus(e.Restore.JobID, DataTool.eJobStatus.enJobStatus_Finished, e.Restore.ImportFileName, String.Empty)
                    Dim LogMessage As String

                    ' For example, a start at 10:00:00 and an end at 11:25:30 give TotalHours
                    ' 1.425, printed as "1 Stunde(n), 25 Minute(n)". A run of 0:05:30 is printed
                    ' as "5 Minute(n), 30 Sekunde(n)". Minutes and Seconds are components, so the
                    ' hour branch drops the seconds.
                    Dim timespan As New TimeSpan(EndDate.Ticks - e.Restore.StartDate.Ticks)

                    LogMessage = "Job #" & CType(e.Restore.JobID, String) & " abgeschlossen." & vbCrLf
                    LogMessage &= "Beginn: " & CType(e.Restore.StartDate, String) & vbCrLf
                    LogMessage &= "Ende  : " & CType(EndDate, String) & vbCrLf

                    If timespan.TotalHours >= 1 Then
                        LogMessage &= "Dauer : " & CLng(Math.Floor(timespan.TotalHours)) & " Stunde(n), " & timespan.Minutes & " Minute(n)" & vbCrLf
                    Else
                        LogMessage &= "Dauer : " & timespan.Minutes & " Minute(n), " & timespan.Seconds & " Sekunde(n)" & vbCrLf
                    End If

                    LogMessage &= "Quelle  : " & e.Restore.ImportFileName & vbCrLf
                    LogMessage &= "Server  : " & e.Restore.Server.DisplayName & vbCrLf

                    LogMessage &= "VM  : " & e.Restore.VM_Name & " ( " & e.Restore.VM_UUID & ")" & vbCrLf

                    Logging.LogEvent(Logging.enLogState.enLogState_Info, "Restore", 0, "Auftrag abgeschlossen.", LogMessage)
                End If

            End If


            ' Reached for success, cancel and error alike; SendMail itself checks whether SMTP is
            ' enabled.
            SendMail(EndDate, e)

            Exit Sub

        Catch ex As XenAPI.Failure
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 98, "Job Error.", DisplayTool.FormatXENError(ex))
        Catch ex As Exception
            Try
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 98, "Job Error.", "Thread '" & e.TaskGuid.ToString & "'." & vbCrLf & _
                                                                                 ex.Message)
            Catch ex1 As Exception
            End Try
        Finally

            Try

                ' This runs in Finally, so the job row tied to this thread Guid is removed after
                ' every outcome, including failures in the code above.
                XenDataTool.DeleteJobByThreadGuid(e.TaskGuid.ToString)

                SyncLock ThreadingTool.TaskThreads
                    ' The entry may already be gone when JobException removed it before calling
                    ' here, hence the Contains check.
                    If ThreadingTool.TaskThreads.Contains(e.TaskGuid.ToString) Then
                        ThreadingTool.TaskThreads.Remove(e.TaskGuid.ToString)
                    End If
                End SyncLock

                Logging.LogEvent(Logging.enLogState.enLogState_Trace, "Restore", 0, "Thread removed.", "Thread '" & e.TaskGuid.ToString & "' removed from joblist. ")



            Catch ex As XenAPI.Failure
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 97, "Job Error.", DisplayTool.FormatXENError(ex))
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 97, "Job Error.", "Thread '" & e.TaskGuid.ToString & "'." & vbCrLf & _
                                                                                 ex.Message)
            Finally

            End Try

        End Try


    End Sub

    ''' <summary>
    ''' Sends a summary mail only when SMTP is enabled. The subject follows the same order as
    ''' JobCompleted: error first, then cancel, then success. Any send error is logged and not
    ''' rethrown.
    ''' </summary>
    Private Sub SendMail(ByVal Enddate As Date, ByVal e As XENImporter.ImportCompletedEventArgs)

        If XENBackupSettings.SMTPEnabled Then
            Try

                Dim objEmail As New XENBackupMail

                If Not e.Error = 0 Then
                    objEmail.Subject = "Wiederherstellung mit Fehler #" & CType(e.Error, String) & " beendet."
                Else
                    If e.Cancel Then
                        objEmail.Subject = "Wiederherstellung abgebrochen"
                    Else
                        objEmail.Subject = "Wiederherstellung erfolgreich."
                    End If
                End If

                Dim BodyMessage As String = String.Empty

                Dim timespan As New TimeSpan(Enddate.Ticks - e.Restore.StartDate.Ticks)

                ' A missing server is written as unknown instead of throwing, so a mail can still
                ' go out for a job that never connected.
                If e.Restore.Server Is Nothing Then
                    BodyMessage &= "XENServer: unknown" & vbCrLf & vbCrLf
                Else
                    BodyMessage &= "XENServer: " & e.Restore.Server.DisplayName & vbCrLf & vbCrLf
                End If
                BodyMessage &= "Import-Datei: " & e.Restore.ImportFileName & vbCrLf
                ' A StartDate equal to the default Date means no start time was set, so the
                ' duration is skipped and "Nicht gestartet" is written instead.
                If e.Restore.StartDate > New Date Then
                    BodyMessage &= "Beginn: " & CType(e.Restore.StartDate, String) & vbCrLf
                    BodyMessage &= "Ende  : " & CType(Enddate, String) & vbCrLf

                    If timespan.TotalHours >= 1 Then
                        BodyMessage &= "Dauer : " & CLng(Math.Floor(timespan.TotalHours)) & " Stunde(n), " & timespan.Minutes & " Minute(n)" & vbCrLf
                    Else
                        BodyMessage &= "Dauer : " & timespan.Minutes & " Minute(n), " & timespan.Seconds & " Sekunde(n)" & vbCrLf
                    End If

                Else

                    BodyMessage &= "Beginn: Nicht gestartet" & vbCrLf

                End If

                ' Only the numeric error code is appended, for example "Fehler : 1028" for jobs
                ' that went through JobException.
                If Not e.Error = 0 Then
                    BodyMessage &= vbCrLf & "Fehler : " & CType(e.Error, String)
                End If

                objEmail.Body = BodyMessage

                objEmail.Send()

            Catch ex As XenAPI.Failure
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 133, "Sendmail", DisplayTool.FormatXENError(ex))
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 133, "Sendmail", ex.Message)
            End Try
        Else
            'E-Mail versand ist deaktiviert
        End If

    End Sub

    ''' <summary>
    ''' Logs the exception unless it came from a cancel, sets the job to Warning, and removes the
    ''' thread entry. It then calls JobCompleted with error code 1028. Because that code is
    ''' non-zero, JobCompleted takes its error branch, overwrites Warning with Failed, sends the
    ''' error mail and deletes the job row.
    ''' </summary>
    Private Sub JobException(ByVal Restore As XENImporter, ByVal e As XENImporter.XENRestoreException)

        Try

            'Fehler nur loggen, wenn es kein abbruch war
            If Not IsNothing(e.Restore) AndAlso e.Restore.Cancel Then
                ' gewollter abbruch nicht loggen
            Else
                'ungewollter Abbruch loggen
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 1028, "Restore Error", "Fehler: " & e.Message & _
                                                                          vbCrLf & "Server: " & Restore.Server.DisplayName)
            End If

            ' Task beenden und Status setzen
            XenDataTool.SetJobStatus(e.Restore.JobID, DataTool.eJobStatus.enJobStatus_Warning, e.Restore.ImportFileName, String.Empty)

            SyncLock ThreadingTool.TaskThreads
                ' The lowercased Guid text matches the key added in Run, since Guid.ToString
                ' already gives lowercase hex digits.
                If ThreadingTool.TaskThreads.Contains(e.Restore.Guid.ToString.ToLower) Then
                    ThreadingTool.TaskThreads.Remove(e.Restore.Guid.ToString.ToLower)
                End If
            End SyncLock

            ' The Cancel flag is passed on but has no effect on the status: with Error 1028
            ' JobCompleted checks the error first, so the mail subject reads "mit Fehler #1028"
            ' even for a cancel.
            JobCompleted(Me, New XENImporter.ImportCompletedEventArgs(e.Restore.Guid, e.Restore, e.Restore.Cancel, 1028))

        Catch ex As XenAPI.Failure
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 2012, "RestoreException", DisplayTool.FormatXENError(ex))
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 2012, "RestoreException", ex.Message & vbCrLf & _
                                                                                            "Job: " & CType(Restore.JobID, String))
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Marks the job Failed and logs a user abort with code 1029. It neither touches TaskThreads
    ''' nor sends mail.
    ''' </summary>
    Private Sub JobAborted(ByVal Restore As XENImporter)

        Try
            XenDataTool.SetJobStatus(Restore.JobID, DataTool.eJobStatus.enJobStatus_Failed, Restore.ImportFileName, String.Empty)
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 1029, "Restore abgebrochen (Benutzer)", String.Empty)
        Catch ex As XenAPI.Failure
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 1029, "Restore abgebrochen (Benutzer)", DisplayTool.FormatXENError(ex))
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 1029, "Restore abgebrochen (Benutzer)", ex.Message)
        Finally
        End Try

    End Sub

End Class
