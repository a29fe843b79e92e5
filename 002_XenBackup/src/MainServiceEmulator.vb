' Hosts the backup scheduler as an ordinary class: callers invoke OnStart, OnStop, OnPause and
' OnContinue directly instead of through ServiceBase. The constructor creates both timers disabled
' at 5000 ms, and OnStart must run before any tick, since it creates the DataTool and TCP server
' that later passes and OnStop use. Timer ticks and TCP requests all go through RunServiceAsync,
' which starts RunServiceNow on a background thread only when no pass is running; RunServiceNow
' prunes one finished task thread and then invokes cBackup and cRestore.
Imports Xen.Network
Imports System.Threading
Imports XenAPI
Imports XENAdmin.Network
Imports System.IO
Imports System.Reflection
Imports XENAdmin.XMLWrapper
Imports Xen.Common
Imports Xen.Common.Locking
Imports Xen.Common.Tool
Imports System.Environment
Imports Microsoft.VisualBasic.DateAndTime

Public Class MainServiceEmulator

#Region "Code from the Services (MainSrv)"

    Private SyncInProgress As Boolean = False
    Private WithEvents TCPServer As XenBackupServer2 = Nothing

    Public Sub New()

        ' Both timers start disabled, so nothing fires until OnStart enables them; Timer1's 5000
        ' ms is replaced there by ServiceTimerDefaultValue.
        Timer1 = New Timers.Timer
        With Timer1
            .Enabled = False
            .Interval = 5000
        End With

        TimerFirstStart = New Timers.Timer
        With TimerFirstStart
            .Enabled = False
            .Interval = 5000
        End With

    End Sub

    Public Sub OnStart(ByVal args() As String)
        Try
            ' TimerFirstStart gives one extra pass about 5000 ms after start, in addition to the
            ' immediate one at the end of this method.
            Me.TimerFirstStart.Enabled = True
            Me.TimerFirstStart.Start()

            'Startzeit des Dienstes speichern.
            Variables.ServiceStartDate = Now

            'Pfad ermitteln
            Dim strAppPath As String = String.Empty
            strAppPath = IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location)

            'DB Server file laden

            Dim SQLiteConnection As String = String.Format("Data Source={0};Version=3;", XENBackupSettings.DatabaseForcedFile)
            ' Shared slot on MainServiceDebug, read by the worker thread and set back to Nothing
            ' by OnStop.
            MainServiceDebug.XenDataTool = New DataTool(SQLiteConnection)

            MainServiceDebug.XenDataTool.CheckUpdate()
            ' Thread records and running-job entries left by an earlier run are cleared, and
            ' running backup jobs are reset to ready, before any pass can start.
            MainServiceDebug.XenDataTool.DeleteThreads()
            MainServiceDebug.XenDataTool.DeleteRunningJobs(eJobTypes.eAll)
            MainServiceDebug.XenDataTool.ChangeRunningJobs(eJobTypes.eBackup, DataTool.eJobStatus.jsReady)

            Logging.LogEvent(Logging.enLogState.enLogState_Info, "Service", 0, "Dienst gestartet", "XENBackup Dienst: Gestartet", 0)

            TCPServer = New XenBackupServer2

            'Timer zurückstellen

            Timer1.Interval = MainServiceDebug.ServiceTimerDefaultValue
            Timer1.Enabled = True

            RunServiceAsync()
        Catch ex As Exception
            ' A failure anywhere leaves both timers off and passes the exception on to the caller.
            Timer1.Enabled = False
            TimerFirstStart.Enabled = False
            Throw
        End Try
    End Sub

    Public Sub OnStop()
        ' Each teardown step below has its own Try, so one failure does not skip the rest; the
        ' DataTool slot is cleared even if Dispose throws.
        Timer1.Enabled = False

        'Dienst stoppen

        'Just stop the TCP server without Xml a send.

        Try
            If TCPServer IsNot Nothing Then TCPServer.Dispose()
        Catch ex As Exception
            'Not important
        Finally
            TCPServer = Nothing
        End Try

        Try
            ThreadingTool.AbortAllTasks()
        Catch ex As Exception
            'Not important
        End Try

        Try
            MainServiceDebug.XenDataTool.DeleteThreads()
        Catch ex As Exception
            'Not important
        End Try

        Try
            Logging.LogEvent(Logging.enLogState.enLogState_Info, "Service", 0, "Dienst gestoppt", "XENBackup Dienst: Gestoppt", 0)
        Catch ex As Exception
            'Not important
        End Try

        Try

            MainServiceDebug.XenDataTool.ChangeRunningJobs(eJobTypes.eBackup, DataTool.eJobStatus.jsReady)
            MainServiceDebug.XenDataTool.InvalidateSchedulerNextDate()

            MainServiceDebug.XenDataTool.Dispose()

        Catch ex As Exception
            'Not important
        Finally
            MainServiceDebug.XenDataTool = Nothing
        End Try
    End Sub

    Public Sub OnPause()
        Logging.LogEvent(Logging.enLogState.enLogState_Info, "Service", 0, "Dienst pausiert", "XENBackup Dienst: Pausiert", 0)
        ' Pausing stops only the recurring timer; a pass already running finishes.
        Timer1.Enabled = False
    End Sub

    Public Sub OnContinue()
        Logging.LogEvent(Logging.enLogState.enLogState_Info, "Service", 0, "Dienst wird fortgesetzt", "XENBackup Dienst: Fortgefahren", 0)
        Timer1.Enabled = True
    End Sub

    Private WithEvents Timer1 As System.Timers.Timer
    Private WithEvents TimerFirstStart As System.Timers.Timer

    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        ' Toggling Enabled restarts the countdown, so the next tick comes a full interval after
        ' this one.
        Timer1.Enabled = False
        RunServiceAsync()
        Timer1.Enabled = True
    End Sub

    Private Sub RunServiceAsync()

        If Not SyncInProgress = True Then

            ' The thread check covers the gap between Start and RunServiceNow setting the flag.
            If ThreadingTool.RunServiceThread IsNot Nothing Then
                If ThreadingTool.RunServiceThread.IsAlive Then
                    Exit Sub
                End If
            End If

            'Create thread
            ThreadingTool.RunServiceThread = New Thread(New ThreadStart(AddressOf RunServiceNow))

            ThreadingTool.RunServiceThread.IsBackground = True
            ThreadingTool.RunServiceThread.Priority = XENBackupSettings.TaskPriority

            ThreadingTool.RunServiceThread.Start()

        End If

    End Sub

    Private Sub RunServiceNow()
        Try

            Dim Thread As DictionaryEntry
            Dim ThreadInstance As ThreadInstance

            If SyncInProgress = True Then

                Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Service", 0, "Debug", "Der Befehl zur Aktualisierung wurde empfangen obwohl noch eine Aktualisierung läuft.", 0)
                Exit Sub

            End If

            SyncInProgress = True

            'Vorhandene Threads überprüfen, ggf. Thread löschen
            Try

                ' Static survives between passes; -1 forces a log line on the first pass.
                Static PreviousThreadCount As Integer = -1

                If PreviousThreadCount <> ThreadingTool.TaskThreads.Count Then
                    Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Service", 0, "Debug: Warteschlange geändert", "Laufende Threads: " & ThreadingTool.TaskThreads.Count, 0)
                    PreviousThreadCount = ThreadingTool.TaskThreads.Count
                End If

                If ThreadingTool.TaskThreads.Count > 0 Then

                    For Each Thread In ThreadingTool.TaskThreads
                        ThreadInstance = DirectCast(Thread.Value, ThreadInstance)

                        ' Exit For after one removal is required because the collection is being
                        ' enumerated, so each pass removes at most one finished thread.
                        If Not ThreadInstance.Thread.IsAlive Then
                            ThreadInstance.Thread.Abort()

                            ThreadingTool.TaskThreads.Remove(Thread.Key)

                            Exit For
                        End If

                    Next

                End If

            Catch ex As Failure
            Catch ex As Exception
            End Try

            'SYNC Starten

            If XENBackupSettings.SingleTask = 1 Then

                ' In single-task mode any running task thread skips the pass, and restore runs
                ' only if backupCls.Run returns False.
                If ThreadingTool.RunningTaskThreads > 0 Then
                    Exit Sub
                End If


                Dim backupCls As New cBackup()

                If backupCls.Run Then
                    Exit Sub
                End If

                Dim restoreCls As New cRestore()

                If restoreCls.Run Then
                    Exit Sub
                End If



            Else
                ' Without single-task mode both run on every pass and their results are ignored.
                Dim backupCls As New cBackup()

                backupCls.Run()

                Dim restoreCls As New cRestore()

                restoreCls.Run()

            End If

        Catch ex As Failure
            'Send error
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 2541, "RunService", DisplayTool.FormatXENError(ex), 0)

        Catch ex As Exception
            ' Same event id 2541 as the XenAPI Failure branch, which formats the error with
            ' DisplayTool.
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 2541, "RunService", ex.Message, 0)
        Finally

            ' Every exit path clears the flag so later ticks can start a pass.
            SyncInProgress = False

        End Try
    End Sub

    Private Sub TCPServer_RequestRunService() Handles TCPServer.RequestRunService

        Timer1.Enabled = False
        RunServiceAsync()
        Timer1.Enabled = True

    End Sub

    Private Sub TCPServer_RequestSetServiceTimer(ByVal Value As System.Int32) Handles TCPServer.RequestSetServiceTimer
        ' Milliseconds; zero or less makes the setter throw.
        Timer1.Interval = Value
    End Sub

    Private Sub TimerFirstStart_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerFirstStart.Elapsed
        ' Disabled in its own handler so it fires only once.
        TimerFirstStart.Enabled = False
        TimerFirstStart.Stop()
        RunServiceAsync()

    End Sub

#End Region

End Class
