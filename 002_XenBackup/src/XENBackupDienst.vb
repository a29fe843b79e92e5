' Provides the service's database logging, the generated resource and settings accessors, and an
' entry point that runs the service logic outside the service control manager. LogEvent filters
' each entry by the logging switches in XENBackupSettings and drops repeats of recent messages. It
' inserts the remaining entries into the SchedulerLog table over the shared XenDataTool connection
' and triggers AutoDeleteEventLog for periodic cleanup. The XenDataTool field in MainServiceDebug
' must be assigned before logging or job checks run; LogEvent returns False while it is Nothing.
' Main starts a MainServiceEmulator and keeps the process alive with a sleep loop.
Imports Xen.Backup.DataTool

Imports System.Globalization
Imports System.Threading
Imports System.Configuration
Imports System.Windows.Forms
Imports System.ServiceProcess

Module Logging

    ''' <summary>
    ''' Enthält die Konstanten aller möglichen LogEvents
    ''' </summary>
    Public Enum enLogState
        enLogState_Info = 0
        enLogState_Warning = 1
        enLogState_Error = 2
        ''' <summary>
        ''' Trace is declared as an alias with the same value 4, so trace entries pass the debug
        ''' switch and are stored as DBG.
        ''' </summary>
        enLogState_Debug = 4
        ''' <summary>
        ''' Logged as Debug.
        ''' </summary>
        enLogState_Trace = enLogState_Debug
    End Enum

    ''' <summary>
    ''' Enthält die rückgabewerte der Logfunktion
    ''' </summary>
    Public Enum enLogErrCodes
        enLogErrCode_None = 0
        enLogErrCode_NoConn = 100
        enLogErrCode_InvalidDBVersion = 200
    End Enum

    'Buffer für Speicherung des letzten Wertes
    Dim LastMessages(9) As String
    ''' <summary>
    ''' LastMessages is a ring of the ten most recently inserted message keys; LastMessageKey is the
    ''' slot the next key overwrites, cycling 0 to 9 and back to 0.
    ''' </summary>
    Dim LastMessageKey As Integer = 0

    Private Function IsKnownMessage(ByVal Key As String) As Boolean
        For Each Message In LastMessages
            ' Unused slots hold Nothing, which VB string comparison treats as equal to
            ' String.Empty, so they are skipped rather than matched.
            If Message <> String.Empty Then
                If Message.Equals(Key) Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Loggt ein Ereignis in der Datenbank
    ''' </summary>
    ''' <param name="State">Status</param>
    ''' <param name="Eventname">Name des Logereignisses (siehe Modul Logging)</param>
    ''' <param name="ErrCode">ein Fehlercode (vom Modul Logging)</param>
    ''' <param name="ShortMsg">Kurze Message</param>
    ''' <param name="LongMsg">Lange Beschreibung</param>
    ''' <param name="TaskID">TaskID. Kann 0 sein.</param>
    Public Function LogEvent(ByVal State As enLogState, ByVal EventName As String, ByVal ErrCode As Integer, ByVal ShortMsg As String, ByVal LongMsg As String, Optional ByVal TaskID As Integer = 0) As Boolean
        Dim fRet As Boolean
        Dim SQLCmd As Data.SQLite.SQLiteCommand = Nothing
        Dim Count As Integer
        Dim Started = Now
        Dim TickString As String
        Dim StringTick As String
        Dim newMsgKey As String


        ' Each level is gated by its own setting and returns False when disabled; a value outside
        ' the enum matches no Case, is logged anyway and is labelled "???" by TranslateState.
        Select Case State
            Case enLogState.enLogState_Debug
                If XENBackupSettings.LoggingDebug = False Then Return False
            Case enLogState.enLogState_Info
                If XENBackupSettings.LoggingInfo = False Then Return False
            Case enLogState.enLogState_Warning
                If XENBackupSettings.LoggingWarning = False Then Return False
            Case enLogState.enLogState_Error
                If XENBackupSettings.LoggingError = False Then Return False
        End Select


        ' Without a data tool nothing is written and the function's default value False is
        ' returned.
        If XenDataTool Is Nothing Then Exit Function

        fRet = True
        TickString = Started.Ticks
        StringTick = ""

        ' Static keeps the count across calls for the life of the process; it counts successful
        ' inserts to pace the cleanup below.
        Static CountOfCommand As Integer = 0

        ' The tick string keeps all but its last eight digits and pads with zeros, cutting the
        ' timestamp to buckets of 10^8 ticks (10 seconds): 638412345678901234 becomes
        ' 638412345600000000.
        For Count = 0 To TickString.Length - 1
            If Count > TickString.Length - 9 Then
                StringTick = StringTick & "0"
            Else
                StringTick = StringTick & Mid(TickString, Count + 1, 1)
            End If
        Next

        ' The key omits LongMsg and the level, so two entries that differ only there count as
        ' duplicates.
        newMsgKey = StringTick & "|" & TaskID & "|" & EventName & "|" & ShortMsg & "|" & ErrCode

        ' A key still in the ring is reported as success without writing, so the same message from
        ' the same task within one 10-second bucket is stored once while it stays among the last
        ' ten keys.
        If IsKnownMessage(newMsgKey) Then

            Return True
        End If

        Try


            SQLCmd = New Data.SQLite.SQLiteCommand

            SQLCmd.Connection = XenDataTool.Connection
            SQLCmd.Parameters.Add("TaskID", Data.DbType.Int32).Value = TaskID
            SQLCmd.Parameters.Add("EventName", Data.DbType.String).Value = EventName
            SQLCmd.Parameters.Add("LoggingDate", Data.DbType.DateTime).Value = Started
            SQLCmd.Parameters.Add("Subject", Data.DbType.String, 255).Value = ShortMsg
            SQLCmd.Parameters.Add("Message", Data.DbType.String).Value = LongMsg
            SQLCmd.Parameters.Add("ErrorCode", Data.DbType.Int32).Value = ErrCode
            SQLCmd.Parameters.Add("ErrorLevel", Data.DbType.String).Value = TranslateState(State)


            SQLCmd.CommandText = XenDataTool.Build_SQL_INSERT_Command("SchedulerLog", SQLCmd.Parameters)

            If XenDataTool.Connection.State <> ConnectionState.Open Then XenDataTool.Connection.Open()

            If SQLCmd.ExecuteNonQuery > 0 Then fRet = True

            SQLCmd.Dispose()

            ' The key is recorded only after a successful insert; if the insert throws, the Catch
            ' skips this and the same message can be written on a later call.
            LastMessages(LastMessageKey) = newMsgKey
            'get next messagekey
            If LastMessageKey < 9 Then LastMessageKey += 1 Else LastMessageKey = 0

            CountOfCommand += 1


            ' The first cleanup runs on the 11th insert and the counter restarts at 1, so later
            ' cleanups run on every 10th insert.
            If CountOfCommand > 10 Then
                AutoDeleteEventLog()
                CountOfCommand = 1
            End If

        Catch ex As Exception
            fRet = False
        Finally
            If SQLCmd IsNot Nothing Then SQLCmd.Dispose()
        End Try


        Return fRet
    End Function

    ''' <summary>
    ''' AutoDeleteEventlog
    ''' </summary>
    ''' <remarks>Löscht das Eventlog, sofern eingestellt</remarks>
    Friend Function AutoDeleteEventLog() As Integer
        Dim cmd As Data.SQLite.SQLiteCommand = Nothing
        Try
            If XENBackupSettings.DeleteEventLog = True Then
                cmd = New Data.SQLite.SQLiteCommand
                cmd.Connection = XenDataTool.Connection
                ' The cutoff is midnight of today minus DeleteEventLogDays; with 7 days, every
                ' entry logged before 00:00 seven days ago is removed, and entries from the cutoff
                ' day itself are kept.
                cmd.Parameters.Add("LoggingDate", Data.DbType.DateTime).Value = Today.AddDays(-XENBackupSettings.DeleteEventLogDays)


                cmd.CommandText = "DELETE FROM SchedulerLog WHERE LoggingDate<@LoggingDate"

                If XENBackupSettings.DeleteEventLogKeepErrors = True Then
                    ' Keeping errors excludes rows whose level is the "ERR" label written by
                    ' TranslateState.
                    cmd.CommandText = cmd.CommandText & " AND (NOT ERRORLEVEL='ERR')"
                End If

                If XenDataTool.Connection.State <> ConnectionState.Open Then XenDataTool.Connection.Open()

                Dim Cnt As Integer

                Cnt = cmd.ExecuteNonQuery

                cmd.Dispose()
                Return Cnt

            End If

        Catch ex As Exception

        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try
        ' Reached when deletion is disabled or the delete threw, so 0 means either nothing to do
        ' or an error.
        Return 0

    End Function

    Private Function TranslateState(ByVal State As enLogState) As String
        Dim fRet As String

        fRet = Nothing

        Select Case State
            Case enLogState.enLogState_Info
                fRet = "INF"
            Case enLogState.enLogState_Warning
                fRet = "WRN"
            Case enLogState.enLogState_Error
                fRet = "ERR"
            Case enLogState.enLogState_Debug
                fRet = "DBG"
            Case Else
                fRet = "???"
        End Select

        Return fRet

    End Function

    ''' <summary>
    ''' Prüft, ob ein Job am Sichern ist
    ''' </summary>
    Public Function CheckIfJobGeplantExists(ByVal TaskID As Integer) As Boolean
        Dim fRet As Boolean
        Dim SQLCmd As Data.SQLite.SQLiteCommand = Nothing
        Dim Count As Integer

        ' The result starts as True and only a completed query can set it to False; if the query
        ' throws, including when XenDataTool is Nothing, True is returned.
        fRet = True

        Dim TaskName As String = String.Empty


        Try

            ' The placeholders are positional and bind in the order the parameters are added:
            ' active status, planned status, then the task ID.
            SQLCmd = New Data.SQLite.SQLiteCommand("SELECT COUNT(*) FROM Jobs WHERE (JobStatus=? OR JobStatus=?) AND (TaskID=?)", XenDataTool.Connection)
            SQLCmd.Parameters.Add("JobStatus1", Data.DbType.Int32).Value = eJobStatus.AktiverJob
            SQLCmd.Parameters.Add("JobStatus2", Data.DbType.Int32).Value = eJobStatus.geplanterJob
            SQLCmd.Parameters.Add("TaskID", Data.DbType.Int32).Value = TaskID


            If XenDataTool.Connection.State <> ConnectionState.Open Then XenDataTool.Connection.Open()

            Count = CInt(SQLCmd.ExecuteScalar)

            If Count > 0 Then
                fRet = True
            Else
                fRet = False
            End If

            SQLCmd.Dispose()

        Catch ex As Exception

        Finally
            If SQLCmd IsNot Nothing Then SQLCmd.Dispose()
        End Try


        Return fRet
    End Function

End Module

Namespace My.Resources

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' The manager is created on first access and cached; resources are looked up under
                ' the base name "Resources" in this assembly.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module
End Namespace

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the single instance, so threads sharing My.Settings access its
        ''' properties through a thread-safe wrapper.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "Funktion zum automatischen Speichern von My.Settings"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get

#If _MyType = "WindowsForms" Then
                   ' Double-checked locking registers AutoSaveSettings for application shutdown
                   ' once, even if several threads read Default at the same time; the handler
                   ' saves only when SaveMySettingsOnExit is set.
                   If Not addedHandler Then
                        SyncLock addedHandlerLockObject
                            If Not addedHandler Then
                                AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                                addedHandler = True
                            End If
                        End SyncLock
                    End If
#End If
                Return defaultInstance
            End Get
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.Xen.Backup.My.MySettings
            Get
                ' My.Settings is a shortcut to this shared default instance.
                Return Global.Xen.Backup.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

Module MainServiceDebug
    Public XenDataTool As Xen.Backup.DataTool

    Public VirtualMode As Boolean = False

    Public VirtualModeURL As String = "http://downloads.example/produkte/downloads/Setup.exe"

    Private WithEvents TCPServer As XenBackupServer2 = Nothing

    Public ServiceTimerDefaultValue As Integer = 3000

    Public Sub Main()
        ' OnStart is called with no arguments, and the endless sleep loop keeps the process, and
        ' whatever OnStart started, alive.
        Dim emulator As New MainServiceEmulator
        emulator.OnStart(Nothing)
        While True
            Threading.Thread.Sleep(5000)
        End While
        emulator.OnStop()

        MsgBox("MainServiceEmulator beendet.")
    End Sub

    Private Sub RunServiceDebug_old()
        Dim Backup As cBackup
        Dim Restore As cRestore

        Dim ServicePath As String
        Dim Cnt As Integer
        Dim DatabasePath As String


        ServicePath = String.Empty


        ServicePath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)


        ' The connection string points SQLite at the file named by DatabaseForcedFile, in database
        ' format version 3.
        DatabasePath = String.Format("Data Source={0};Version=3;", XENBackupSettings.DatabaseForcedFile)
        XenDataTool = New DataTool(DatabasePath)
        ' All job types are passed with the aborted-active status before any backup or restore
        ' work is started.
        XenDataTool.ChangeRunningJobs(eJobTypes.AlleJobs, eJobStatus.aktiverJobAbgebrochen)


        Logging.LogEvent(Logging.enLogState.enLogState_Info, "Service", 0, "Dienst gestartet", "XENBackup Dienst gestartet", 0)

        TCPServer = New XenBackupServer2
        'start backup
        Backup = New cBackup
        Backup.Run()

        'start restore
        Restore = New cRestore
        Restore.Run()

        ' The loop polls the shared TaskThreads collection every 50 ms and pumps Windows messages
        ' with DoEvents between polls, so the end-of-service entry is logged only once the count
        ' reaches zero.
        Cnt = ThreadingTool.TaskThreads.Count


        While Cnt > 0
            Threading.Thread.Sleep(50)
            Windows.Forms.Application.DoEvents()
            Cnt = ThreadingTool.TaskThreads.Count
        End While

        Logging.LogEvent(Logging.enLogState.enLogState_Info, "Service", 0, "Dienst beendet", "XENBackup Dienst beendet", 0)

        While True
            Threading.Thread.Sleep(5000)
        End While

        TCPServer.Dispose()


        MsgBox("Dienst beendet.")
    End Sub


End Module
