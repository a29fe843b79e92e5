' Runs as a Windows service that periodically launches backup and restore work on a background
' thread. OnStart opens the SQLite-backed DataTool, clears thread and job records left from an
' earlier run, creates the TCP server and arms two timers. The one-shot TimerFirstStart, the
' recurring Timer1 and requests from the TCP server all lead into RunServiceAsync, which starts
' RunServiceNow only when no pass is running. RunServiceNow prunes a finished task thread and then
' invokes cBackup and cRestore. OnStop tears the pieces down, with each step guarded so one
' failure does not skip the rest.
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

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class MainService
    Inherits System.ServiceProcess.ServiceBase

    'Das gilt für die Windows.NET Komponenten-Designer erforderlich
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Recurring timer whose Elapsed event triggers a pass; OnStart replaces its interval, and the
    ''' TCP server can change it later.
    ''' </summary>
    Friend WithEvents Timer1 As System.Timers.Timer
    Friend WithEvents EventLog1 As System.Diagnostics.EventLog
    ''' <summary>
    ''' One-shot timer: its handler switches itself off after the first Elapsed, giving one extra
    ''' pass about 5000 ms after start.
    ''' </summary>
    Friend WithEvents TimerFirstStart As System.Timers.Timer

    'Wird vom Dienst-Designer benötigt.
    Public Sub New()
        MyBase.New()

        'Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    'Dispose überschreibt den Löschvorgang der Basisklasse, um Komponenten zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally guarantees the base-class cleanup runs even if disposing the container throws.
        Try
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Der Haupteinstiegspunkt des Prozesses
    <MTAThread()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' Innerhalb von einem Dienstprozess können gleichzeitig mehrere NT-Dienste
        ' ausgeführt werden.  Um einen zusätzlichen Dienst hinzuzufügen, geben Sie in der folgenden
        ' Zeile ein Komma ein, und fügen Sie dann eine instanziierte Dienstklasse hinzu.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New MainService}

        ' ServiceBase.Run blocks until the listed services have stopped, handing control to the
        ' service control manager.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows-Dienst-Designer erforderlich.
    'Sie kann mithilfe des Windows-Dienst-Designers bearbeitet werden.  
    'Das Bearbeiten mithilfe des Code-Editors ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Timer1 = New System.Timers.Timer
        Me.EventLog1 = New System.Diagnostics.EventLog
        Me.TimerFirstStart = New System.Timers.Timer
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TimerFirstStart, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Timer1
        '
        Me.Timer1.Interval = 5000
        '
        'TimerFirstStart
        '
        Me.TimerFirstStart.Interval = 5000
        '
        'MainService
        '
        Me.CanPauseAndContinue = True
        Me.ServiceName = "XENBackupSrv"
        CType(Me.Timer1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EventLog1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TimerFirstStart, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Set and cleared only by RunServiceNow on its worker thread, and read by RunServiceAsync from
    ''' timer and TCP event threads to avoid starting a second pass.
    ''' </summary>
    Private SyncInProgress As Boolean = False
    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive the server's requests; stays Nothing until
    ''' OnStart creates the server.
    ''' </summary>
    Private WithEvents TCPServer As XenBackupServer2 = Nothing

    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            ' Armed before the setup steps; if setup throws, the Catch disables it again so no
            ' delayed pass runs.
            Me.TimerFirstStart.Enabled = True
            Me.TimerFirstStart.Start()

            'Startzeit des Dienstes speichern.
            Variables.ServiceStartDate = Now

            'Pfad ermitteln
            Dim strAppPath As String = String.Empty
            strAppPath = IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location)

            'DB Server file laden

            Dim SQLiteConnection As String = String.Format("Data Source={0};Version=3;", XENBackupSettings.DatabaseForcedFile)
            ' Stored in a shared slot on MainServiceDebug, so the worker thread and OnStop reach
            ' the same instance.
            MainServiceDebug.XenDataTool = New DataTool(SQLiteConnection)

            MainServiceDebug.XenDataTool.CheckUpdate()
            ' Thread records and running-job entries from an earlier process are cleared, and
            ' backup jobs still marked running are set back to ready, before any pass can start.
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
            ' Any failure during start-up leaves both timers off, and the service does not start.
            Timer1.Enabled = False
            TimerFirstStart.Enabled = False
            Throw
        End Try
    End Sub

    Protected Overrides Sub OnStop()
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

    Protected Overrides Sub OnPause()

        Logging.LogEvent(Logging.enLogState.enLogState_Info, "Service", 0, "Dienst pausiert", "XENBackup Dienst: Pausiert", 0)
        ' Only the recurring timer stops; a pass already running on the worker thread continues to
        ' its end.
        Timer1.Enabled = False

    End Sub

    Protected Overrides Sub OnContinue()
        Logging.LogEvent(Logging.enLogState.enLogState_Info, "Service", 0, "Dienst wird fortgesetzt", "XENBackup Dienst: Fortgefahren", 0)
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        ' Disabling and re-enabling restarts the countdown, so the next tick comes a full interval
        ' after this one; a tick during a running pass is dropped by RunServiceAsync.
        Timer1.Enabled = False
        RunServiceAsync()
        Timer1.Enabled = True
    End Sub

    Private Sub RunServiceAsync()

        ' Two guards: the flag set by a running pass, and the worker thread itself, which covers
        ' the moment after Start before RunServiceNow has set the flag.
        If Not SyncInProgress = True Then

            If ThreadingTool.RunServiceThread IsNot Nothing Then
                If ThreadingTool.RunServiceThread.IsAlive Then
                    Exit Sub
                End If
            End If

            'Create thread
            ThreadingTool.RunServiceThread = New Thread(New ThreadStart(AddressOf RunServiceNow))

            ' A background thread does not keep the process alive at shutdown; its priority comes
            ' from settings.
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

                ' Static keeps the value across passes; starting at -1 makes the first pass always
                ' log. For example, a count moving from 0 to 2 is logged once, then not again
                ' until it changes.
                Static PreviousThreadCount As Integer = -1

                If PreviousThreadCount <> ThreadingTool.TaskThreads.Count Then
                    Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Service", 0, "Debug: Warteschlange geändert", "Laufende Threads: " & ThreadingTool.TaskThreads.Count, 0)
                    PreviousThreadCount = ThreadingTool.TaskThreads.Count
                End If

                If ThreadingTool.TaskThreads.Count > 0 Then

                    For Each Thread In ThreadingTool.TaskThreads
                        ThreadInstance = DirectCast(Thread.Value, ThreadInstance)

                        ' At most one finished thread is removed per pass, because removing an
                        ' entry from the collection being enumerated would break the For Each on
                        ' its next step; Exit For leaves the loop right after the removal.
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

                ' With SingleTask equal to 1, nothing starts while any task thread runs, and
                ' restore runs only when backupCls.Run returns False.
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
                ' Outside single-task mode both Run calls happen on every pass and their results
                ' are ignored.
                Dim backupCls As New cBackup()

                backupCls.Run()

                Dim restoreCls As New cRestore()

                restoreCls.Run()

            End If

        Catch ex As Failure
            'Send error
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 2541, "RunService", DisplayTool.FormatXENError(ex), 0)

        Catch ex As Exception
            ' Non-XenAPI errors are logged with only their message, under the same event id 2541
            ' as the Failure branch above, which formats the error with DisplayTool.
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 2541, "RunService", ex.Message, 0)
        Finally

            ' Cleared in Finally so every exit path, including the single-task early returns, lets
            ' a later tick start a pass.
            SyncInProgress = False

        End Try
    End Sub

    Private Sub TCPServer_RequestRunService() Handles TCPServer.RequestRunService

        ' A remote request starts a pass the same way a tick does and pushes the next tick a full
        ' interval away.
        Timer1.Enabled = False
        RunServiceAsync()
        Timer1.Enabled = True

    End Sub

    Private Sub TCPServer_RequestSetServiceTimer(ByVal Value As System.Int32) Handles TCPServer.RequestSetServiceTimer
        ' Interval is in milliseconds; a value of zero or less makes the Timers.Timer setter
        ' throw.
        Timer1.Interval = Value
    End Sub

    Private Sub TimerFirstStart_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerFirstStart.Elapsed
        ' Turned off inside its own handler so it fires only once.
        TimerFirstStart.Enabled = False
        TimerFirstStart.Stop()
        RunServiceAsync()
    End Sub
End Class
