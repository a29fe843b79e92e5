' Tracks background tasks in the shared TaskThreads table, keyed by a GUID and holding a
' ThreadInstance that pairs each Thread with the object it runs. The module can abort one task by
' key, count tasks still working while cancelling those whose work object reports it is no longer
' alive, or abort every unfinished thread. None of these remove entries, and failures inside the
' Try blocks are logged with a per-operation error code rather than thrown.
Imports System.Collections
Imports System.Threading

#Region "Thread Zeugs"
Friend Module ThreadingTool
    ''' <summary>
    ''' Values must be ThreadInstance, since every loop below casts each value with CType.
    ''' </summary>
    Public TaskThreads As New Hashtable
    Public RunServiceThread As System.Threading.Thread = Nothing

#Region "Threading Stuff"
    ''' <summary>
    ''' beendet einen laufenden Thread
    ''' </summary>
    Public Function AbortTask(ByVal Guid As Guid)
        Dim result As Boolean = False
        Try
            Dim hashenumerator As IDictionaryEnumerator = TaskThreads.GetEnumerator()
            Dim entry As DictionaryEntry
            While hashenumerator.MoveNext()
                entry = hashenumerator.Current
                ' Both sides are lowercased string forms, so a key stored as a Guid or as its
                ' string in either case matches; only the first match is aborted, and the result
                ' stays False when none matches.
                If entry.Key.ToString.ToLower = Guid.ToString.ToLower Then
                    Dim Thread As ThreadInstance = CType(entry.Value, ThreadInstance)
                    Thread.Thread.Abort()
                    result = True
                    Exit While
                End If
            End While
            Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Service", 0, "Thread request result: " & result.ToString(), Guid.ToString, 0)
        Catch Ex As XenAPI.Failure
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 14611, "Thread abort failed ", DisplayTool.FormatXENError(Ex), 0)
        Catch Ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 14611, "Thread abort failed ", Ex.Message, 0)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Counts only tasks whose thread has not stopped and whose instance reports
    ''' IsAlive. Such tasks that are no longer alive are cancelled instead of counted. Instances of
    ''' other types are never counted.
    ''' </summary>
    Public Function RunningTaskThreads() As Integer

        Dim hashenumerator As IDictionaryEnumerator = TaskThreads.GetEnumerator()
        Dim count = 0
        Dim entry As DictionaryEntry

        Dim Task As ThreadInstance
        While hashenumerator.MoveNext()
            entry = hashenumerator.Current
            ' The cast sits outside the Try, so a value that is not a ThreadInstance ends the
            ' whole count with an exception instead of being logged.
            Task = CType(entry.Value, ThreadInstance)
            Try
                ' ThreadState is a flag set, so only the Stopped bit is tested; a thread that is,
                ' for example, Background plus WaitSleepJoin still passes.
                If (Task.Thread.ThreadState And Threading.ThreadState.Stopped) = 0 Then

                    If TypeOf (Task.Instance) Is XENBackup = True Then
                        Dim b = TryCast(Task.Instance, XENBackup)
                        If Not (b Is Nothing) Then
                            If b.IsAlive = True Then
                                count = count + 1
                            Else
                                ' A backup whose work reports not alive is told to cancel and left
                                ' uncounted; its entry remains and is checked again on the next
                                ' call.
                                b.CancelBackup()
                            End If
                        End If
                    End If

                    If TypeOf (Task.Instance) Is Restore.XENImporter = True Then

                        Dim i = TryCast(Task.Instance, Restore.XENImporter)
                        If Not (i Is Nothing) Then
                            If i.IsAlive = True Then
                                count = count + 1
                            Else
                                ' The importer is cancelled by setting its Cancel property rather
                                ' than by calling a method.
                                i.Cancel = True
                            End If
                        End If
                    End If

                End If

            Catch Ex As XenAPI.Failure
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 14601, "RunningTaskThreads", DisplayTool.FormatXENError(Ex), 0)
            Catch Ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 14601, "RunningTaskThreads", Ex.Message, 0)
            End Try

        End While

        Return count

    End Function

    ''' <summary>
    ''' Aborts every thread that has not stopped. All entries stay in the table.
    ''' </summary>
    Public Sub AbortAllTasks()
        Dim hashenumerator As IDictionaryEnumerator = TaskThreads.GetEnumerator()

        Dim entry As DictionaryEntry
        Dim Task As ThreadInstance
        While hashenumerator.MoveNext()
            entry = hashenumerator.Current
            Task = CType(entry.Value, ThreadInstance)

            ' Each entry has its own Try, so a failed abort is logged with code 14612 and the loop
            ' still reaches the remaining threads.
            Try
                Dim sGuid As String = CStr(entry.Key)
                If (Task.Thread.ThreadState And Threading.ThreadState.Stopped) = 0 Then
                    Task.Thread.Abort()
                End If
            Catch Ex As XenAPI.Failure
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 14612, "Thread abort failed ", DisplayTool.FormatXENError(Ex), 0)
            Catch Ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 14612, "Thread abort failed ", Ex.Message, 0)
            End Try
        End While
    End Sub

#End Region

End Module

''' <summary>
''' Hilfsinstancez für die Instanz sowie Thread
''' </summary>
Public Class ThreadInstance
    Private _Instance As Object
    Private _Thread As Thread

    ''' <summary>
    ''' Return Thread Instance
    ''' </summary>
    Public ReadOnly Property Instance() As [Interface].IThreadInstance
        Get
            ' The instance is held as Object and cast back on every read; the constructor only
            ' accepts IThreadInstance, so the cast holds for values set there.
            Return CType(_Instance, [Interface].IThreadInstance)
        End Get
    End Property

    ''' <summary>
    ''' Get Thread
    ''' </summary>
    Public ReadOnly Property Thread() As Thread
        Get
            Return _Thread
        End Get
    End Property

    ''' <summary>
    ''' Reate new Instance
    ''' </summary>
    ''' <param name="Thread">Owner</param>
    ''' <param name="Instance">WeakRef</param>
    Public Sub New(ByVal Thread As Thread, ByVal Instance As [Interface].IThreadInstance)
        _Thread = Thread
        _Instance = Instance
    End Sub

End Class


#End Region
