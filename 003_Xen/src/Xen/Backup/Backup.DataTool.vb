' Keeps the backup program's SQLite state in one class that owns a single connection, opened in
' the constructor: servers, virtual machines, scheduler tasks, jobs, job progress, log entries,
' known pool hosts and global settings. Most methods check the connection state, reopen it if
' needed and run a parameterized command, either literal or built by Build_SQL_INSERT_Command and
' Build_SQL_UPDATE_Command from parameter names. Errors become a return value such as False, 0, an
' empty string or {unbekannt}, and some methods also show a message box. The other methods assume
' the tables exist, and CheckUpdate creates them and raises the schema to InternalVersion. Job
' rows move between eJobStatus values stored as integers, and server passwords pass through
' Security when saved and loaded.
Imports XenAPI
Imports System.Data.SQLite
Imports System.Data
Imports System.Threading
Imports Xen.Backup
Namespace Xen.Backup
#Region "Data Classes"
''' <summary>
''' Implements IDisposable so that the connection held in Cnn is closed and released when the owner
''' disposes the instance.
''' </summary>
Public Class DataTool
    Implements IDisposable

    ''' <summary>
    ''' Schema version that CheckUpdate brings the database to. When the Version table holds a lower
    ''' number, every CREATE and ALTER statement in CheckUpdate runs and this number is stored, so
    ''' raising it makes existing files pick up a newly added statement once.
    ''' </summary>
    Private InternalVersion As Integer = 13

    ''' <summary>
    ''' Status of a Jobs row, stored as its integer in JobStatus: Abgeschlossen 0, Fehlerhaft 1,
    ''' Abgebrochen 2, Running 3, Geplant 4. GetTaskFailCount compares against the literal 1, so
    ''' reordering the primary members changes the meaning of rows already stored.
    ''' </summary>
    Public Enum eJobStatus
        Abgeschlossen = 0
        Fehlerhaft
        Abgebrochen
        Running
        Geplant
        ' Names the callers use for the same values.
        Done = Abgeschlossen
        Finished = Abgeschlossen
        enJobStatus_Finished = Abgeschlossen
        Failed = Fehlerhaft
        enJobStatus_Failed = Fehlerhaft
        ''' <summary>
        ''' A warning shares the value 1 with Fehlerhaft, so once written it cannot be told apart
        ''' from a failure, and GetTaskFailCount counts it as one.
        ''' </summary>
        enJobStatus_Warning = Fehlerhaft
        Canceled = Abgebrochen
        Aborted = Abgebrochen
        enJobStatus_Aborted = Abgebrochen
        aktiverJobAbgebrochen = Abgebrochen
        AktiverJob = Running
        enJobStatus_Working = Running
        Waiting = Geplant
        Paused = Geplant
        jsReady = Geplant
        geplanterJob = Geplant
        JobStatus_New = Geplant
        enJobStatus_Inactive = Geplant
    End Enum

    ''' <summary>
    ''' Result of a task's last backup, written to Scheduler.laststatus by SetTaskLastBackup:
    ''' Unknown 0, success 1, failed 2.
    ''' </summary>
    Public Enum eLastTaskStatus
        Unknown
        success
        failed
        ' Names the callers use for the same values.
        nicht_bekannt = Unknown
        NoInfo = Unknown
        ohneFehler = success
        Fehler = failed
    End Enum

    ''' <summary>
    ''' Kept only to answer the ConnectionString property; Cnn is built from it once in the
    ''' constructor.
    ''' </summary>
    Private m_ConnectionString As String

    ''' <summary>
    ''' The single connection that every database method in the class shares. Each method opens it
    ''' again when its state is not Open, so a connection closed elsewhere is reopened on the next
    ''' call.
    ''' </summary>
    Private Cnn As SQLiteConnection

#Region "Server"
    ''' <summary>
    ''' Writes each server in list order: an item with ID 0 is inserted as a new row, and any other
    ''' ID updates the row with that ID. Returns True once at least one item was written, so an
    ''' empty list gives False, and an error part way through returns True with the later items
    ''' unsaved and no message.
    ''' </summary>
    Public Function SaveServers(ByVal Items As List(Of XENServer)) As Boolean
        Dim retVal As Boolean = False
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            ' Each item gets its own command, so parameters never carry over from one item to the
            ' next.
            For i As Integer = 0 To Items.Count - 1
                Dim cmd As New SQLiteCommand
                cmd.Connection = Cnn
                ' Parameter names double as column names for the two SQL builders, and the order
                ' they are added in sets the positional ? bindings, so a new column needs a
                ' parameter named exactly like the column.
                cmd.Parameters.Add("DisplayName", DbType.String, 255).Value = Items(i).DisplayName
                cmd.Parameters.Add("ServerName", DbType.String, 255).Value = Items(i).ServerName
                cmd.Parameters.Add("ServerPort", DbType.Int32).Value = Items(i).ServerPort
                cmd.Parameters.Add("ServerUserName", DbType.String, 255).Value = Items(i).ServerUserName
                ' The password is stored only in the form Security.EncryptPassword returns;
                ' LoadServers and GetServerInfo pass it back through Security.DecryptPassword.
                cmd.Parameters.Add("ServerPassword", DbType.String, 255).Value = Security.EncryptPassword(Items(i).ServerPassword)
                cmd.Parameters.Add("PoolServers", DbType.String).Value = Items(i).PoolServers
                ' Example: a new server gives INSERT INTO SERVERS (DisplayName, ServerName,
                ' ServerPort, ServerUserName, ServerPassword, PoolServers) VALUES (?, ?, ?, ?, ?,
                ' ?), while ID 5 gives UPDATE SERVERS SET DisplayName=?, ..., PoolServers=? WHERE
                ' ID=5.
                If Items(i).ID = 0 Then
                    cmd.CommandText = Build_SQL_INSERT_Command("SERVERS", cmd.Parameters)
                Else
                    cmd.CommandText = Build_SQL_UPDATE_Command("SERVERS", Items(i).ID, cmd.Parameters)
                End If
                cmd.ExecuteNonQuery()
                cmd.Dispose()
                retVal = True
            Next
        Catch ex As Exception

        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Removes the KnownXenServers rows whose poolid matches no Servers.ID and returns the number
    ''' of rows removed. Any error gives 0.
    ''' </summary>
    Public Function DeleteUnknown() As Integer
        Try
            ' NOT EXISTS keeps the hosts whose poolid still matches a server. A row with a NULL
            ' poolid matches no server and is deleted.
            Dim cmd As New SQLiteCommand("DELETE FROM KnownXenServers WHERE NOT EXISTS (SELECT * FROM Servers WHERE ID = poolid)", Cnn)
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Return cmd.ExecuteNonQuery
        Catch ex As Exception
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Runs SQLite's integrity check, then VACUUM to rebuild the file, then DeleteUnknown to drop
    ''' orphaned host rows. Returns True when these steps ran without throwing; the count from
    ''' DeleteUnknown does not affect the result.
    ''' </summary>
    Public Function Repair() As Boolean
        Dim Result As Integer = 0

        Try
            Dim cmd As New SQLiteCommand()
            cmd.Connection = Cnn
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            cmd.CommandText = "PRAGMA integrity_check"
            cmd.ExecuteNonQuery()
            ' SQLite refuses VACUUM inside an open transaction, so this step fails while a
            ' transaction from BeginTransaction is still pending.
            cmd.CommandText = "VACUUM"
            cmd.ExecuteNonQuery()
            cmd.Dispose()

            Dim nc As Integer = 0

            nc = DeleteUnknown()

            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Returns the task's FileSavePath. A NULL column makes CStr throw, and the method then returns
    ''' an empty string.
    ''' </summary>
    Public Function GetTaskFolder(ByVal TaskID As Integer) As String
        Dim Result As String = String.Empty
        Try
            Dim cmd As New SQLiteCommand("SELECT FileSavePath FROM Scheduler WHERE ID = ?", Cnn)
            cmd.Parameters.Add("ID", DbType.Int32).Value = TaskID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Result = CStr(cmd.ExecuteScalar())
            cmd.Dispose()
        Catch ex As Exception
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Uses ToString instead of CStr. A NULL FileSavePathSub becomes an empty string through
    ''' DBNull.ToString, and a missing task makes ExecuteScalar return Nothing, whose ToString
    ''' throws and also ends in an empty string.
    ''' </summary>
    Public Function GetTaskFolderSub(ByVal TaskID As Integer) As String
        Dim Result As String = String.Empty
        Try
            Dim cmd As New SQLiteCommand("SELECT FileSavePathSub FROM Scheduler WHERE ID = ?", Cnn)
            cmd.Parameters.Add("ID", DbType.Int32).Value = TaskID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Result = cmd.ExecuteScalar().ToString
            cmd.Dispose()
        Catch ex As Exception
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' CheckNull maps a NULL SubFolderName to an empty string before CStr, so NULL does not throw
    ''' as it does in GetTaskFolder.
    ''' </summary>
    Public Function GetTaskSubFolderName(ByVal TaskID As Integer) As String
        Dim Result As String = String.Empty
        Try
            Dim cmd As New SQLiteCommand("SELECT SubFolderName FROM Scheduler WHERE ID = ?", Cnn)
            cmd.Parameters.Add("ID", DbType.Int32).Value = TaskID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Result = CStr(CheckNull(cmd.ExecuteScalar, String.Empty))
            cmd.Dispose()
        Catch ex As Exception
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Returns the UUID text stored on the task. The schema defaults the column to an empty string,
    ''' and an error also leaves the result empty.
    ''' </summary>
    Public Function GetTaskMachineUUID(ByVal TaskID As Integer) As String
        Dim ID As String = String.Empty
        Try
            Dim cmd As New SQLiteCommand("SELECT UUID FROM Scheduler WHERE ID=?", Cnn)
            cmd.Parameters.Add("ID", DbType.Int32).Value = TaskID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            ID = CStr(cmd.ExecuteScalar())
            cmd.Dispose()
        Catch ex As Exception
        End Try
        Return ID
    End Function
    ''' <summary>
    ''' The {unbekannt} placeholder is returned when the query or CStr throws, for example on a NULL
    ''' DisplayName.
    ''' </summary>
    Public Function GetServername(ByVal ServerID As Integer) As String
        Dim Result As String = "{unbekannt}"
        Try
            Dim cmd As New SQLiteCommand("SELECT DisplayName FROM Servers WHERE ID = ? ", Cnn)
            cmd.Parameters.Add("ID", DbType.Int32).Value = ServerID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Result = CStr(cmd.ExecuteScalar())
            cmd.Dispose()
        Catch ex As Exception

        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Same lookup as GetServername, run against VirtualMachines by its numeric ID.
    ''' </summary>
    Public Function GetVMNamebyMachineID(ByVal MachineID As Integer) As String
        Dim Result As String = "{unbekannt}"
        Try
            Dim cmd As New SQLiteCommand("SELECT DisplayName FROM VirtualMachines WHERE ID = ? ", Cnn)
            cmd.Parameters.Add("ID", DbType.Int32).Value = MachineID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Result = CStr(cmd.ExecuteScalar())
            cmd.Dispose()
        Catch ex As Exception

        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Reads MachineID from one Jobs row. The loop keeps the value of the last row read, and ID is
    ''' the primary key, so there is at most one row. A missing job gives 0, and a NULL MachineID
    ''' makes CInt throw, which also leaves 0.
    ''' </summary>
    Public Function GetMachineIDByJobID(ByVal JobID As Integer) As Integer
        Dim Result As Integer = 0
        Try
            Dim cmd As New SQLiteCommand("SELECT MachineID FROM Jobs WHERE ID = ? ", Cnn)
            cmd.Parameters.Add("ID", DbType.Int32).Value = JobID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Dim reader As SQLiteDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
                While (reader.Read())
                    Result = CInt(reader("MachineID"))
                End While
            End If
            reader.Close()
            cmd.Dispose()
        Catch ex As Exception

        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Same pattern as GetMachineIDByJobID, for the ServerID column.
    ''' </summary>
    Public Function GetServerIDByJobID(ByVal JobID As Integer) As Integer
        Dim Result As Integer = 0
        Try
            Dim cmd As New SQLiteCommand("SELECT ServerID FROM Jobs WHERE ID = ? ", Cnn)
            cmd.Parameters.Add("ID", DbType.Int32).Value = JobID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Dim reader As SQLiteDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
                While (reader.Read())
                    Result = CInt(reader("ServerID"))
                End While
            End If
            reader.Close()
            cmd.Dispose()
        Catch ex As Exception

        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Removes every Scheduler task of the server. A server with ID 0 or less was never stored, so
    ''' nothing runs and True is returned. A failure shows a message box and returns False. The Jobs
    ''' rows of those tasks are left as they are.
    ''' </summary>
    Public Function DeleteServerTasks(ByVal Server As XENServer) As Boolean
        Dim returnValue As Boolean = True
        If Server.ID > 0 Then
            Try
                If Cnn.State <> ConnectionState.Open Then
                    Cnn.Open()
                End If
                Dim cmd As New SQLiteCommand
                cmd.Connection = Cnn
                cmd.CommandText = "DELETE FROM Scheduler WHERE ServerID=?"
                cmd.Parameters.Add("ServerID", DbType.Int32).Value = Server.ID
                cmd.ExecuteNonQuery()
                cmd.Dispose()
            Catch ex As Exception
                returnValue = False
                MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Sicherungspläne löschen")
            End Try
        End If
        Return returnValue
    End Function


    ''' <summary>
    ''' Removes every VirtualMachines row of the given server ID. Unlike DeleteServerTasks it runs
    ''' for any ID, including 0.
    ''' </summary>
    Public Function DeleteServerVMS(ByVal ServerID As Integer) As Boolean
        Dim returnValue As Boolean = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            Dim cmd As New SQLiteCommand("DELETE FROM VirtualMachines WHERE ServerID=?", Cnn)

            cmd.Parameters.Add("ServerID", DbType.String).Value = ServerID
            cmd.ExecuteNonQuery()
            cmd.Dispose()

        Catch ex As Exception
            returnValue = False
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Server VM's löschen")
        End Try
        Return returnValue

    End Function


    ''' <summary>
    ''' Deletes the Servers row, then clears its hosts: ResetKnownHosts drops the KnownXenServers
    ''' rows with this poolid, and DeleteUnknown drops any other rows left without a server. The
    ''' server's tasks and VMs stay unless DeleteServerTasks and DeleteServerVMS are called as well.
    ''' </summary>
    Public Function DeleteServer(ByVal Server As XENServer) As Boolean
        Dim returnValue As Boolean = True
        If Server.ID > 0 Then
            Try
                If Cnn.State <> ConnectionState.Open Then
                    Cnn.Open()
                End If
                Dim cmd As New SQLiteCommand
                cmd.Connection = Cnn
                cmd.CommandText = "DELETE FROM SERVERS WHERE ID=?"
                cmd.Parameters.Add("ID", DbType.Int32).Value = Server.ID
                cmd.ExecuteNonQuery()
                cmd.Dispose()
                ' Runs only after the DELETE succeeded. If the DELETE throws, the host rows stay
                ' and the message box is shown.
                Me.ResetKnownHosts(Server.ID)
                Me.DeleteUnknown()
            Catch ex As Exception
                returnValue = False
                MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Server löschen")
            End Try
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' Builds one XENServer per Servers row, sorted by DisplayName and then ServerName. Columns
    ''' that may be NULL go through CheckNull; ServerName, ServerPort and ServerUserName are NOT
    ''' NULL in the schema and are read directly. On an error the servers read so far are returned
    ''' and the rest are dropped without a message.
    ''' </summary>
    Public Function LoadServers() As List(Of XENServer)
        Dim result As New List(Of XENServer)
        Try
            Using cmd As New SQLiteCommand("SELECT * FROM SERVERS ORDER BY DisplayName, ServerName", Cnn)
                If (Cnn.State <> ConnectionState.Open) Then
                    Cnn.Open()
                End If
                Using reader As SQLiteDataReader = cmd.ExecuteReader()
                    If reader.HasRows Then
                        While (reader.Read())
                            Dim itemValue As XENServer = New XENServer()
                            itemValue.ID = CInt(reader("ID"))
                            itemValue.DisplayName = CStr(CheckNull(reader("DisplayName"), String.Empty))
                            itemValue.ServerName = CStr(reader("ServerName"))
                            itemValue.ServerPort = CInt(reader("ServerPort"))
                            itemValue.ServerUserName = CStr(reader("ServerUserName"))
                            ' A NULL ServerPassword reaches Security.DecryptPassword as an empty
                            ' string instead of making CStr throw and ending the load.
                            itemValue.ServerPassword = Security.DecryptPassword(CStr(CheckNull(reader("ServerPassword"), String.Empty)))
                            itemValue.PoolServers = CStr(CheckNull(reader("PoolServers"), String.Empty))
                            result.Add(itemValue)
                        End While
                    End If
                    reader.Close()
                End Using
                cmd.Dispose()
            End Using
        Catch ex As Exception
        End Try
        Return result
    End Function
    Public Function Build_SQL_INSERT_Command(ByVal TableName As String, ByVal Parameters As SQLiteParameterCollection) As String
        Dim Fields As String = String.Empty
        Dim Values As String = String.Empty
        If Parameters IsNot Nothing Then
            For i As Integer = 0 To Parameters.Count - 1
                If Microsoft.VisualBasic.Left(Parameters(i).ParameterName, 1) = "@" Then
                    Fields += Microsoft.VisualBasic.Mid(Parameters(i).ParameterName, 2)
                    Values += "?"
                Else
                    Fields += Parameters(i).ParameterName
                    Values += "?"
                End If
                ' Separators go only between items, so the last column gets no trailing comma.
                If i < Parameters.Count - 1 Then
                    Fields += ", "
                    Values += ", "
                End If
            Next
        End If
        Build_SQL_INSERT_Command = String.Format("INSERT INTO {0} ({1}) VALUES ({2})", TableName, Fields, Values)
    End Function
    ''' <summary>
    ''' Returns NullCaseValue when Value is DBNull and Value itself otherwise. Nothing is not DBNull
    ''' and passes through unchanged.
    ''' </summary>
    Public Function CheckNull(ByVal Value As Object, ByVal NullCaseValue As Object) As Object
        Try
            If IsDBNull(Value) Then
                Return NullCaseValue
            End If
            Return Value
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Builds a WHERE or AND clause that matches any of the given integers. Example: Values 3 and 5
    ''' with FieldName ID and BeginWithWhere True give " WHERE ((ID=3) OR (ID=5)) ". An empty list
    ''' returns an empty string, which leaves the caller's query unfiltered. The values are
    ''' integers, so putting them straight into the text needs no quoting.
    ''' </summary>
    Public Function Build_SQL_ORLOOP(ByVal Values As List(Of Integer), ByVal FieldName As String, ByVal BeginWithWhere As Boolean) As String
        Dim Result As String = String.Empty
        If Values.Count > 0 Then
            If BeginWithWhere Then
                Result += " WHERE ("
            Else
                Result += " AND ("
            End If
            For i As Integer = 0 To Values.Count - 1
                If i > 0 Then
                    Result += " OR "
                End If
                Result += "(" & FieldName & "=" & Values(i).ToString() & ")"
            Next
            Result += ") "
        End If
        Return Result
    End Function
    ''' <summary>
    ''' Builds an UPDATE that sets each parameter's column to a positional ? in collection order,
    ''' with the key written into the WHERE clause on IDFieldName. Unlike the INSERT builder it
    ''' keeps a leading @ in the names. Example: table Jobs, key 7 and parameters JobStatus,
    ''' EndDatum and JobExportFilename give UPDATE Jobs SET JobStatus=?, EndDatum=?,
    ''' JobExportFilename=? WHERE ID=7.
    ''' </summary>
    Public Function Build_SQL_UPDATE_Command(ByVal TableName As String, ByVal Identifyer As Object,
                                             ByVal Parameters As SQLiteParameterCollection,
                                             Optional ByVal IDFieldName As String = "ID") As String
        Dim sSQL As String
        Dim Parameterstring As String = String.Empty
        If Parameters IsNot Nothing Then
            For i As Integer = 0 To Parameters.Count - 1
                Parameterstring = Parameterstring + Parameters(i).ParameterName + "=?"
                If i < Parameters.Count - 1 Then
                    Parameterstring = Parameterstring + ", "
                End If
            Next
        End If

        ' An Identifyer equal to Nothing gives an UPDATE without WHERE, which applies to every row
        ' of the table. VB's = also treats 0 and an empty string as equal to Nothing here.
        If Identifyer = Nothing Then
            sSQL = String.Format("UPDATE {0} SET {1}", TableName, Parameterstring)
        Else
            Select Case True
                ' A String key is quoted with its single quotes doubled, so the key a'b becomes
                ' 'a''b'. Any other type is written in through ToString without quotes.
                Case (TypeOf Identifyer Is String)
                    sSQL = String.Format("UPDATE {0} SET {1} WHERE " + IDFieldName + "='{2}'", TableName, Parameterstring, Identifyer.ToString.Replace("'", "''"))
                Case Else
                    sSQL = String.Format("UPDATE {0} SET {1} WHERE " + IDFieldName + "={2}", TableName, Parameterstring, Identifyer.ToString)
            End Select
        End If
        Return sSQL
    End Function
    ''' <summary>
    ''' Counts the Scheduler tasks whose UUID equals the argument, so a result above 0 means at
    ''' least one task is bound to that UUID. An error also gives 0, after the message box.
    ''' </summary>
    Public Function CheckUUID(ByVal UUID As String) As Integer
        Try
            Dim cmd As New SQLiteCommand("SELECT COUNT(*) FROM Scheduler WHERE UUID=?", Cnn)
            cmd.Parameters.Add("UUID", DbType.String).Value = UUID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            ' COUNT(*) comes back as a 64-bit integer, and CInt narrows it for the return value.
            CheckUUID = CInt(cmd.ExecuteScalar())
            cmd.Dispose()
        Catch ex As Exception
            CheckUUID = 0
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "UUID Prüfen")
        End Try
    End Function
    ''' <summary>
    ''' Removes only the jobs of this task that are in state Geplant and of the given type. Running,
    ''' finished, failed and aborted jobs remain.
    ''' </summary>
    Public Function DeleteTaskJobs(ByVal TaskID As Integer, ByVal JobType As eJobTypes) As Boolean
        Dim Result As Boolean = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            Dim cmd As New SQLiteCommand("DELETE FROM Jobs WHERE (TaskID=?) AND (JobStatus=?) AND (JobType=?)", Cnn)
            cmd.Parameters.Add("TaskID", DbType.Int32).Value = TaskID
            cmd.Parameters.Add("JobStatus", DbType.Int32).Value = eJobStatus.Geplant
            cmd.Parameters.Add("JobType", DbType.Int32).Value = JobType
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As Exception
            Result = False
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Taskjobs löschen")
        End Try
        Return Result
    End Function
#End Region

#Region "Jobs"


    ''' <summary>
    ''' Empties JobProgress completely, whatever job or thread a row belongs to. A failure returns
    ''' False without a message.
    ''' </summary>
    Public Function DeleteThreads() As Boolean
        DeleteThreads = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            Dim cmd As New SQLiteCommand("DELETE FROM JobProgress", Cnn)
            cmd.ExecuteNonQuery()
            cmd.Dispose()

            Return True
        Catch ex As Exception
            DeleteThreads = False
        End Try
    End Function


    ''' <summary>
    ''' Removes the jobs that are Running or Geplant, for one job type, or for all types when eAll
    ''' is passed. Finished, failed and aborted jobs stay in place.
    ''' </summary>
    Public Function DeleteRunningJobs(ByVal JobType As eJobTypes) As Boolean
        DeleteRunningJobs = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            ' The statuses are bound to the ? placeholders in order: Running (3) first, then
            ' Geplant (4).
            Dim cmd As New SQLiteCommand("DELETE FROM Jobs WHERE ((JobStatus=?) OR (JobStatus=?)) AND (JobType=?)", Cnn)
            ' eAll matches every job type.
            If JobType = eJobTypes.eAll Then cmd.CommandText = "DELETE FROM Jobs WHERE (JobStatus=?) OR (JobStatus=?)"
            cmd.Parameters.Add("JobStatus1", DbType.Int32).Value = eJobStatus.Running
            cmd.Parameters.Add("JobStatus2", DbType.Int32).Value = eJobStatus.Geplant
            cmd.Parameters.Add("JobType", DbType.Int32).Value = JobType

            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Return True
        Catch ex As Exception
            DeleteRunningJobs = False
        End Try
    End Function

    ''' <summary>
    ''' Sets NextBackupDate to NULL on every task that is due earlier than 15 minutes from now,
    ''' overdue tasks included, except tasks whose ScheduleType is 3. Example: a task due in 10
    ''' minutes or one overdue by an hour is cleared, while one due in 20 minutes keeps its time.
    ''' </summary>
    Public Function InvalidateSchedulerNextDate() As Boolean
        InvalidateSchedulerNextDate = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            ' Placeholder order: the new value NULL, the 15-minute limit, then the ScheduleType to
            ' exclude.
            Dim cmd As New SQLiteCommand("UPDATE Scheduler SET NextBackupDate = ? WHERE (NextBackupDate < ?) AND (ScheduleType <> ?)", Cnn)
            cmd.Parameters.Add("NextBackupDate1", DbType.Date).Value = DBNull.Value
            cmd.Parameters.Add("NextBackupDate2", DbType.Date).Value = Now.AddMinutes(15)
            cmd.Parameters.Add("ScheduleType", DbType.Int32).Value = 3
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Return True
        Catch ex As Exception
            InvalidateSchedulerNextDate = False
        End Try
    End Function


    ''' <summary>
    ''' Moves every Running job of the type, or of all types when eAll is passed, to NewStatus.
    ''' Example: ChangeRunningJobs(eAll, Abgebrochen) rewrites each JobStatus 3 to 2.
    ''' </summary>
    Public Function ChangeRunningJobs(ByVal JobType As eJobTypes, ByVal NewStatus As eJobStatus) As Boolean
        ChangeRunningJobs = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            ' Placeholders in order: the new status, the old status Running, and the job type.
            Dim cmd As New SQLiteCommand("UPDATE Jobs SET JobStatus=? WHERE JobStatus=? AND JobType=?", Cnn)
            If JobType = eJobTypes.eAll Then cmd.CommandText = "UPDATE Jobs SET JobStatus=? WHERE JobStatus=?"
            cmd.Parameters.Add("NewStatus", DbType.Int32).Value = NewStatus
            cmd.Parameters.Add("OldStatus", DbType.Int32).Value = eJobStatus.Running
            cmd.Parameters.Add("JobType", DbType.Int32).Value = JobType

            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Return True
        Catch ex As Exception
            ChangeRunningJobs = False
        End Try
    End Function
    ''' <summary>
    ''' Runs the given SQL text as written, without parameters, and returns the first row of a
    ''' DataTable created here. Returns Nothing when the result is empty or anything throws. The
    ''' caller must quote any values it puts in the text.
    ''' </summary>
    Public Function GetDataRow(ByVal Command As String) As DataRow
        Dim retVal As Boolean = True

        Dim cmd As SQLiteCommand

        Dim dtData As New DataTable("Result")

        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            cmd = New SQLiteCommand(Command, Cnn)
            Dim adp As New SQLiteDataAdapter(cmd)
            ' The adapter loads the whole result set, although only the first row is returned.
            adp.Fill(dtData)
            If dtData.Rows.Count > 0 Then
                Return dtData.Rows(0)
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Keeps the Running and Geplant jobs and deletes all others. A row with a NULL JobStatus makes
    ''' both NOT comparisons NULL, so it survives the delete.
    ''' </summary>
    Public Function DeleteDoneJobs() As Boolean
        DeleteDoneJobs = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            Dim cmd As New SQLiteCommand("DELETE FROM Jobs WHERE (NOT JobStatus=?) AND (NOT JobStatus=?)", Cnn)

            cmd.Parameters.Add("JobStatus1", DbType.Int32).Value = eJobStatus.Running
            cmd.Parameters.Add("JobStatus2", DbType.Int32).Value = eJobStatus.Geplant
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Return True
        Catch ex As Exception
            DeleteDoneJobs = False
        End Try
    End Function
    ''' <summary>
    ''' A TaskID of 0 or less returns True without touching the database. Only the Scheduler row is
    ''' deleted; its Jobs and JobProgress rows stay.
    ''' </summary>
    Public Function DeleteTask(ByVal TaskID As Integer) As Boolean
        DeleteTask = True
        If TaskID > 0 Then
            Try
                If Cnn.State <> ConnectionState.Open Then
                    Cnn.Open()
                End If
                Dim cmd As New SQLiteCommand
                cmd.Connection = Cnn
                cmd.CommandText = "DELETE FROM Scheduler WHERE ID=?"
                cmd.Parameters.Add("ID", DbType.Int32).Value = TaskID
                cmd.ExecuteNonQuery()
                cmd.Dispose()
            Catch ex As Exception
                DeleteTask = False
                MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Scheduler Task löschen")
            End Try
        End If
    End Function

    ''' <summary>
    ''' Removes the progress rows whose ThreadGUID text equals the argument exactly. A failure shows
    ''' a message box.
    ''' </summary>
    Public Function DeleteJobByThreadGuid(ByVal TaskGUID As String) As Boolean
        Dim Result As Boolean = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            Dim cmd As New SQLiteCommand("DELETE FROM JobProgress WHERE ThreadGUID=?", Cnn)
            cmd.Parameters.Add("ThreadGuid", DbType.String).Value = TaskGUID
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As Exception
            Result = False
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "DeleteJobByThreadGuid()")
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Removes every progress row of one job. A failure returns False without a message, unlike
    ''' DeleteJobByThreadGuid.
    ''' </summary>
    Public Function DeleteJobProgressByJobID(ByVal ID As Integer) As Boolean
        Dim Result As Boolean = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            Dim cmd As New SQLiteCommand("DELETE FROM JobProgress WHERE JobID=?", Cnn)
            cmd.Parameters.Add("JobID", DbType.Int32).Value = ID
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Starts a transaction on the shared connection and hands it to the caller, who must commit it
    ''' or roll it back. SQLiteConnection.BeginTransaction needs an open connection, and Connection
    ''' returns Cnn without reopening it.
    ''' </summary>
    Public Function BeginTransaction() As SQLiteTransaction
        Return Connection.BeginTransaction()
    End Function
    ''' <summary>
    ''' Only SQLiteException is caught. When the error code reports a corrupt file, an integrity
    ''' check runs before False is returned; other exceptions reach the caller.
    ''' </summary>
    Public Function DeleteJobByID(ByVal ID As Integer) As Boolean
        Dim cmd As SQLiteCommand
        Dim Result As Boolean = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            cmd = New SQLiteCommand("DELETE FROM Jobs WHERE ID=?", Cnn)
            cmd.Parameters.Add("ID", DbType.Int32).Value = ID
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As SQLiteException

            If ex.ErrorCode = SQLiteErrorCode.Corrupt Then
                cmd = New SQLiteCommand("PRAGMA integrity_check", Cnn)
                cmd.ExecuteNonQuery()
            End If
            Result = False
        End Try
        Return Result
    End Function
#End Region

#Region "Virtual Machines"
    ''' <summary>
    ''' Removes the VirtualMachines row or rows with this UUID. Scheduler tasks that refer to the
    ''' UUID keep it.
    ''' </summary>
    Public Function DeleteVM(ByVal UUID As String) As Boolean
        Dim Result As Boolean = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            Dim cmd As New SQLiteCommand("DELETE FROM VirtualMachines WHERE UUID=?", Cnn)
            cmd.Parameters.Add("UUID", DbType.String).Value = UUID
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As Exception
            Result = False
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "VM löschen")
        End Try
        Return Result
    End Function
#End Region

#Region "Scheduler Log"
    ''' <summary>
    ''' Empties SchedulerLog for all tasks and shows a message box on failure.
    ''' </summary>
    Public Function DeleteEventLog() As Boolean
        DeleteEventLog = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            Dim cmd As New SQLiteCommand("DELETE FROM SchedulerLog", Cnn)
            cmd.ExecuteNonQuery()
            cmd.Dispose()

            Return True
        Catch ex As Exception
            DeleteEventLog = False
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "DeleteEventLog()")
        End Try
    End Function
    ''' <summary>
    ''' Deletes only the log rows where TaskID, LoggingDate, Subject and Message all match the
    ''' arguments. A row that differs in any of them stays.
    ''' </summary>
    Public Function DeleteEventLogEntry(ByVal TaskID As Integer, ByVal Task As String,
                                   ByVal ItemDate As Date, ByVal Subject As String, ByVal Message As String) As Boolean
        DeleteEventLogEntry = True
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            Dim cmd As New SQLiteCommand("DELETE FROM SchedulerLog WHERE TaskID=? AND LoggingDate=? AND Subject=? AND Message=?", Cnn)
            cmd.Parameters.Add("TaskID", DbType.Int16).Value = TaskID
            cmd.Parameters.Add("LoggingDate", DbType.DateTime).Value = ItemDate
            cmd.Parameters.Add("Subject", DbType.String).Value = Subject
            cmd.Parameters.Add("Message", DbType.String).Value = Message
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Return True
        Catch ex As Exception
            DeleteEventLogEntry = False
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "DeleteEventLog()")
        End Try
    End Function
#End Region

#Region "Statistik"
    ''' <summary>
    ''' Counts the VMs of one server, or of all servers when no server is passed.
    ''' </summary>
    Public Function GetAnzahlVMs(Optional ByVal server As XENServer = Nothing) As Integer
        Dim Result As Integer = 0
        Dim sSQL As String = String.Empty
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            Dim cmd As New SQLiteCommand("", Cnn)
            ' IsNothing tests the optional argument, which defaults to Nothing.
            If Not IsNothing(server) Then
                sSQL = "SELECT COUNT(*) FROM VirtualMachines WHERE ServerID=?"
                cmd.CommandText = sSQL
                cmd.Parameters.Add("ServerID", DbType.Int32).Value = server.ID
                cmd.Connection = Cnn
            Else
                sSQL = "SELECT COUNT(*) FROM VirtualMachines "
                cmd.CommandText = sSQL
                cmd.Connection = Cnn
            End If
            Result = CInt(cmd.ExecuteScalar())
            cmd.Dispose()
        Catch ex As Exception
            Result = 0
            MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "VM ermitteln")
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Counts the Scheduler tasks of the server. An unsaved server with ID 0 or less gives 0
    ''' without a query, and an error also gives 0.
    ''' </summary>
    Public Function GetServerTaskCount(ByVal Server As XENServer) As Integer
        Dim Result As Integer = 0
        If Server.ID > 0 Then
            Try
                If Cnn.State <> ConnectionState.Open Then
                    Cnn.Open()
                End If

                Dim cmd As New SQLiteCommand("SELECT COUNT(*) FROM Scheduler WHERE ServerID=? ", Cnn)
                cmd.Parameters.Add("ServerID", DbType.Int32).Value = Server.ID
                Result = CInt(cmd.ExecuteScalar())
                cmd.Dispose()
            Catch ex As Exception
                Return 0
            End Try
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Deletes the KnownXenServers rows of one pool. The integer ID is written into the SQL text,
    ''' which needs no quoting because it formats only as digits and a sign.
    ''' </summary>
    Public Function ResetKnownHosts(ByVal ServerID As Integer) As Boolean
        Try
            Dim sSQL As String = "DELETE FROM KnownXenServers WHERE poolid=" & ServerID.ToString
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            Dim cmd As New SQLiteCommand(sSQL, Cnn)
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Appends one KnownXenServers row for the host, stamped with the time it was seen. Repeated
    ''' calls add further rows rather than updating one; ResetKnownHosts and DeleteUnknown remove
    ''' them. Errors are ignored.
    ''' </summary>
    Public Sub UpdateKnownHosts(ByVal ServerID As Integer, ByVal Host As XenAPI.Host)
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            Dim cmd As New SQLiteCommand()
            cmd.Connection = Cnn
            cmd.Parameters.Add("poolid", DbType.Int32).Value = ServerID
            cmd.Parameters.Add("server_ip", DbType.String).Value = Host.address

            ' server_version is included only when the host reports product_version. Otherwise the
            ' column is left out of the INSERT and stays NULL.
            If Host.software_version.ContainsKey("product_version") Then
                cmd.Parameters.Add("server_version", DbType.String).Value = Host.software_version("product_version")
            End If

            cmd.Parameters.Add("server_uuid", DbType.String).Value = Host.uuid
            cmd.Parameters.Add("server_name", DbType.String).Value = Host.name_label
            cmd.Parameters.Add("server_desc", DbType.String).Value = Host.name_description
            ' server_uuid and lastknown are NOT NULL in the schema, and both are always bound
            ' here.
            cmd.Parameters.Add("lastknown", DbType.DateTime).Value = Now
            cmd.CommandText = Build_SQL_INSERT_Command("KnownXenServers", cmd.Parameters)
            cmd.ExecuteNonQuery()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Counts every Scheduler task across all servers, and returns 0 on error.
    ''' </summary>
    Public Function GetServerTaskCount() As Integer
        Dim Result As Integer = 0
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            Dim cmd As New SQLiteCommand("SELECT COUNT(*) FROM Scheduler", Cnn)
            Result = CInt(cmd.ExecuteScalar())
            cmd.Dispose()
        Catch ex As Exception
            Result = 0
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Removes all global settings, so each later GlobalSettingGet returns its default until
    ''' GlobalSettingSet writes that key again.
    ''' </summary>
    Public Sub GlobalSettingDelete()
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            Dim cmd As New SQLiteCommand("DELETE FROM GlobalSettings", Cnn)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored value for Key, or DefaultValue when the key is missing, its value is
    ''' NULL, or the query fails. Only the first matching row is read.
    ''' </summary>
    Public Function GlobalSettingGet(ByVal Key As String, ByVal DefaultValue As String) As Object

        Dim tmpValue As Object = DefaultValue

        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            Dim cmd As New SQLiteCommand("SELECT Value FROM GlobalSettings WHERE Name=?", Cnn)
            cmd.Parameters.Add("Name", DbType.String).Value = Key
            Dim reader As SQLiteDataReader = cmd.ExecuteReader()


            If reader.HasRows AndAlso reader.Read Then
                ' A stored NULL is replaced by DefaultValue; any other value is returned as the
                ' raw Object.
                tmpValue = CheckNull(reader("Value"), DefaultValue)
            End If
            reader.Close()
        Catch ex As Exception

        End Try
        Return tmpValue

    End Function

    ''' <summary>
    ''' Update or insert: an UPDATE keyed on name runs first, and if it changed no row the same
    ''' command inserts. Example: GlobalSettingSet("Theme", "dark") runs UPDATE GlobalSettings SET
    ''' value=? WHERE name='Theme', and on 0 rows runs INSERT INTO GlobalSettings (value, name)
    ''' VALUES (?, ?). Returns False only when something throws.
    ''' </summary>
    Public Function GlobalSettingSet(ByVal Key As String, ByVal Value As String) As Boolean
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            Dim result As Integer
            Dim cmd As New SQLiteCommand
            cmd.Connection = Cnn

            cmd.Parameters.Add("value", DbType.String).Value = Value

            cmd.CommandText = Build_SQL_UPDATE_Command("GlobalSettings", Key, cmd.Parameters, "name")
            result = cmd.ExecuteNonQuery()

            ' The name parameter is added only after the UPDATE text was built, so the UPDATE sets
            ' value alone while the INSERT gets both columns in binding order.
            If result <= 0 Then
                cmd.Parameters.Add("name", DbType.String).Value = Key
                cmd.CommandText = Build_SQL_INSERT_Command("GlobalSettings", cmd.Parameters)
                cmd.ExecuteNonQuery()
            End If
            cmd.Dispose()
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Counts every recorded host row, so a host seen several times counts once per
    ''' UpdateKnownHosts call.
    ''' </summary>
    Public Function GetKnowServersCount() As Integer
        Dim Result As Integer = 0
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            Dim cmd As New SQLiteCommand("SELECT COUNT(*) FROM KnownXenServers", Cnn)
            Result = CInt(cmd.ExecuteScalar())
            cmd.Dispose()
        Catch ex As Exception
            Result = 0
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Counts the task's jobs with JobType 0 and JobStatus 1, which is Fehlerhaft in eJobStatus. An
    ''' error returns -1, so a failure can be told apart from having no failed jobs.
    ''' </summary>
    Public Function GetTaskFailCount(ByVal TaskID As Integer) As Integer
        Dim Result As Integer = 0
        Try
            Dim cmd As New SQLiteCommand("SELECT COUNT(*) FROM Jobs WHERE TaskID=? and JobType=0 and JobStatus=1", Cnn)
            cmd.Parameters.Add("TaskID", DbType.Int32).Value = TaskID
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            Result = CInt(cmd.ExecuteScalar())
            cmd.Dispose()
        Catch ex As Exception
            Result = -1
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Reads the task's BackupType as eXenBackupType. A TaskID of 0 or less skips the query, and a
    ''' NULL column makes CInt throw; both return Unknown.
    ''' </summary>
    Public Function GetTaskBackupType(ByVal TaskID As Integer) As XENBackup.eXenBackupType
        Dim Result As XENBackup.eXenBackupType = XENBackup.eXenBackupType.Unknown
        Try
            If (TaskID > 0) Then
                Dim cmd As New SQLiteCommand("SELECT BackupType FROM Scheduler WHERE ID=?", Cnn)
                cmd.Parameters.Add("ID", DbType.Int32).Value = TaskID
                If Cnn.State <> ConnectionState.Open Then
                    Cnn.Open()
                End If
                Result = CInt(cmd.ExecuteScalar())
                cmd.Dispose()
            End If
        Catch ex As Exception
            Result = XENBackup.eXenBackupType.Unknown
        End Try
        Return Result
    End Function
#End Region

#Region "Server"
    ''' <summary>
    ''' Loads one server by ID with the same mapping as LoadServers, and returns Nothing when the
    ''' row is missing or reading fails. ServerPassword is read without CheckNull, so a NULL
    ''' password makes CStr throw and the result stays Nothing.
    ''' </summary>
    Public Function GetServerInfo(ByVal ServerID As Integer) As XENServer
        Dim ResultValue As XENServer = Nothing

        Try
            Using cmd As New SQLiteCommand("SELECT * FROM SERVERS WHERE ID=?", Cnn)
                cmd.Parameters.Add("ServerID", DbType.Int32).Value = ServerID
                If (Cnn.State <> ConnectionState.Open) Then
                    Cnn.Open()
                End If
                Using reader As SQLiteDataReader = cmd.ExecuteReader()
                    If reader.HasRows Then
                        ' ID is the primary key, so the loop runs at most once.
                        While reader.Read()
                            Dim itemValue As XENServer = New XENServer()
                            itemValue.ID = CInt(reader("ID"))
                            itemValue.DisplayName = CStr(CheckNull(reader("DisplayName"), String.Empty))
                            itemValue.ServerName = CStr(reader("ServerName"))
                            itemValue.ServerPort = CInt(reader("ServerPort"))
                            itemValue.ServerUserName = CStr(reader("ServerUserName"))
                            itemValue.ServerPassword = Security.DecryptPassword(CStr(reader("ServerPassword")))
                            itemValue.PoolServers = CStr(CheckNull(reader("PoolServers"), String.Empty))
                            ResultValue = itemValue
                        End While
                    Else
                        ResultValue = Nothing
                    End If
                    reader.Close()
                End Using
                cmd.Dispose()
            End Using
        Catch ex As Exception

        End Try
        Return ResultValue
    End Function
#End Region

#Region "Virtual Machines"
    ''' <summary>
    ''' Renames the VM only when the stored name differs. Rows with a NULL DisplayName make the NOT
    ''' comparison NULL and are left unchanged. Errors are ignored.
    ''' </summary>
    Public Sub UpdateVMName(ByVal UUID As String, ByVal Name As String)
        Dim UpDated As Integer = 0
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            ' The new name is bound twice, once as the value to set and once for the inequality
            ' test.
            Dim cmd As New SQLiteCommand("UPDATE VirtualMachines SET DisplayName=? WHERE UUID=? AND NOT DisplayName=?", Cnn)
            cmd.Parameters.Add("MachineName1", DbType.String).Value = Name
            cmd.Parameters.Add("UUID", DbType.String).Value = UUID
            cmd.Parameters.Add("MachineName2", DbType.String).Value = Name
            UpDated = cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A MachineID above 0 takes precedence, and UUID is then ignored. Returns {unbekannt} when no
    ''' row matches and an empty string when the query throws.
    ''' </summary>
    Public Function GetVMNameByUUID(ByVal UUID As String, Optional ByVal MachineID As Integer = 0) As String
        Dim Result As String = String.Empty
        Dim sSQL As String = String.Empty
        Try
            Dim cmd As SQLiteCommand
            If MachineID > 0 Then
                cmd = New SQLiteCommand("SELECT Displayname FROM VirtualMachines WHERE ID=?", Cnn)
                cmd.Parameters.Add("ID", DbType.Int32).Value = MachineID
            Else
                cmd = New SQLiteCommand("SELECT Displayname FROM VirtualMachines WHERE (UUID=?)", Cnn)
                cmd.Parameters.Add("UUID", DbType.String).Value = UUID
            End If
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Dim reader As SQLiteDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
                While (reader.Read())
                    Result = reader("Displayname").ToString()
                End While
            Else
                Result = "{unbekannt}"
            End If
            reader.Close()
            cmd.Dispose()
        Catch ex As Exception
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Returns the ID of the first VirtualMachines row with this UUID, or 0 when none matches or an
    ''' error occurs.
    ''' </summary>
    Public Function GetMachineIDByUUID(ByVal UUID As String) As Integer
        Dim Result As Integer = 0
        Dim ID As String = String.Empty
        Dim sSQL As String = String.Empty
        Try
            Dim cmd As SQLiteCommand
            cmd = New SQLiteCommand("SELECT ID FROM VirtualMachines WHERE (UUID=?)", Cnn)
            cmd.Parameters.Add("UUID", DbType.String).Value = UUID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Dim reader As SQLiteDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
                ' When several rows share the UUID, only the first one read is used.
                If reader.Read Then
                    Result = CInt(reader("ID"))
                End If
            Else
                Result = 0
            End If
            reader.Close()
            cmd.Dispose()
        Catch ex As Exception
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Inserts a new VirtualMachines row on every call, so saving the same UUID twice gives two
    ''' rows. Returns the new row's ID, or 0 when nothing was inserted or an error occurred.
    ''' </summary>
    Public Function SaveVirtualMachine(ByVal ServerID As Integer, ByVal UUID As String, ByVal DisplayName As String) As Integer
        SaveVirtualMachine = 0
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            Dim cmd As New SQLiteCommand()
            cmd.Connection = Cnn

            cmd.Parameters.Add("DisplayName", DbType.String, 100).Value = DisplayName
            cmd.Parameters.Add("ServerID", DbType.Int32).Value = ServerID
            cmd.Parameters.Add("UUID", DbType.String, 255).Value = UUID

            ' Produces INSERT INTO VirtualMachines (DisplayName, ServerID, UUID) VALUES (?, ?, ?).
            cmd.CommandText = Build_SQL_INSERT_Command("VirtualMachines", cmd.Parameters)

            If cmd.ExecuteNonQuery > 0 Then
                ' last_insert_rowid is tracked per connection, so it reports this INSERT as long
                ' as nothing else inserts on the shared Cnn in between.
                cmd.CommandText = "SELECT last_insert_rowid();"
                SaveVirtualMachine = CInt(cmd.ExecuteScalar())
            End If
            cmd.Dispose()
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as GetMachineIDByUUID, with the MachineID shortcut of GetVMNameByUUID, and
    ''' returns the ID as text.
    ''' </summary>
    Public Function GetVMDByUIID(ByVal UUID As String, Optional ByVal MachineID As Integer = 0) As String
        Dim Result As Integer = 0
        Dim ID As String = String.Empty
        Dim sSQL As String = String.Empty
        Try
            Dim cmd As SQLiteCommand
            If MachineID > 0 Then
                cmd = New SQLiteCommand("SELECT ID FROM VirtualMachines WHERE ID=?", Cnn)
                cmd.Parameters.Add("ID", DbType.Int32).Value = MachineID
            Else
                cmd = New SQLiteCommand("SELECT ID FROM VirtualMachines WHERE (UUID=?)", Cnn)
                cmd.Parameters.Add("UUID", DbType.String).Value = UUID
            End If
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Dim reader As SQLiteDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
                If reader.Read Then
                    Result = CInt(reader("ID"))
                End If
            Else
                Result = 0
            End If
            reader.Close()
            cmd.Dispose()
        Catch ex As Exception
        End Try
        ' CStr of the integer, so a missing machine or an error yields the text 0.
        Return CStr(Result)
    End Function

#End Region

#Region "Scheduler Tasks"

    ''' <summary>
    ''' Returns the task's DisplayName, {unbekannt} when the ID matches no task, or an empty string
    ''' on an error.
    ''' </summary>
    Public Function GetTaskNameByTaskID(ByVal TaskID As Integer) As String

        Dim Result As String = String.Empty
        Dim sSQL As String = String.Empty
        Try
            Dim cmd As SQLiteCommand
            cmd = New SQLiteCommand("SELECT Displayname FROM Scheduler WHERE (ID=?)", Cnn)
            cmd.Parameters.Add("ID", DbType.String).Value = TaskID

            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            Dim reader As SQLiteDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
                While (reader.Read())
                    Result = reader("Displayname").ToString()
                End While
            Else
                Result = "{unbekannt}"
            End If
            reader.Close()
            cmd.Dispose()
        Catch ex As Exception
        End Try
        Return Result

    End Function

#End Region

#Region "Backup Jobs"
    ''' <summary>
    ''' Maps a status to its German label. Aliases share values, so Done, Finished and
    ''' enJobStatus_Finished all give Erfolgreich. The function has no declared return type, so
    ''' callers receive an Object that holds a String.
    ''' </summary>
    Public Function TranslateJobState(ByVal State As eJobStatus)
        Select Case State
            Case eJobStatus.Abgebrochen
                Return "Abgebrochen"
            Case eJobStatus.Abgeschlossen
                Return "Erfolgreich"
            Case eJobStatus.Fehlerhaft
                Return "Fehlerhaft"
            Case eJobStatus.Geplant
                Return "Geplant"
            Case eJobStatus.Running
                Return "Läuft"
            Case Else
                Return "unbekannt"
        End Select
    End Function
#End Region

    ''' <summary>
    ''' Updates the server's DisplayName. True means only that the statement ran: an unknown ID also
    ''' gives True.
    ''' </summary>
    Public Function SetServerDisplayName(ByVal ID As Integer, ByVal DisplayName As String) As Boolean
        Dim Result As Boolean = True
        Dim cmd As SQLiteCommand
        Try
            cmd = New SQLiteCommand("UPDATE Servers SET DisplayName=? WHERE (ID=?)", Cnn)
            cmd.Parameters.Add("DisplayName", DbType.String).Value = DisplayName
            cmd.Parameters.Add("ID", DbType.Int32).Value = ID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Result = True
        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Same pattern as SetServerDisplayName, for the ServerName column.
    ''' </summary>
    Public Function SetServerName(ByVal ID As Integer, ByVal ServerName As String) As Boolean
        Dim Result As Boolean = True
        Dim cmd As SQLiteCommand
        Try
            cmd = New SQLiteCommand("UPDATE Servers SET ServerName=? WHERE (ID=?)", Cnn)
            cmd.Parameters.Add("ServerName", DbType.String).Value = ServerName
            cmd.Parameters.Add("ID", DbType.Int32).Value = ID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Result = True
        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Same pattern as SetServerDisplayName, for the PoolServers column.
    ''' </summary>
    Public Function SetServerPoolServers(ByVal ID As Integer, ByVal PoolServers As String) As Boolean
        Dim Result As Boolean = True
        Dim cmd As SQLiteCommand
        Try
            cmd = New SQLiteCommand("UPDATE Servers SET PoolServers=? WHERE (ID=?)", Cnn)
            cmd.Parameters.Add("PoolServers", DbType.String).Value = PoolServers
            cmd.Parameters.Add("ID", DbType.Int32).Value = ID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Result = True
        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Updates one job's status and end time, plus its export file name and machine name when
    ''' given. Abgebrochen, Abgeschlossen and Fehlerhaft stamp EndDatum with the current time;
    ''' Running and any other state set it to NULL. Returns True only when a row changed, so an
    ''' unknown JobID gives False.
    ''' </summary>
    Public Function SetJobStatus(ByVal JobID As Integer, ByVal JobStatus As eJobStatus, ByVal JobFileName As String, ByVal MachineName As String) As Boolean
        Dim Result As Boolean = True
        Try
            Dim cmd As New SQLiteCommand
            cmd.Connection = Cnn
            cmd.Parameters.Add("JobStatus", DbType.Int32).Value = JobStatus
            ' EndDatum is always part of the update, so every status change either stamps it or
            ' clears it.
            Select Case JobStatus
                Case eJobStatus.Abgebrochen, eJobStatus.Abgeschlossen, eJobStatus.Fehlerhaft
                    cmd.Parameters.Add("EndDatum", DbType.DateTime).Value = Now
                Case eJobStatus.Running
                    cmd.Parameters.Add("EndDatum", DbType.DateTime).Value = DBNull.Value
                Case Else
                    cmd.Parameters.Add("EndDatum", DbType.DateTime).Value = DBNull.Value
            End Select
            ' An empty string leaves the column out of the SET list and keeps the stored value.
            ' Example: SetJobStatus(7, Running, "", "") gives UPDATE Jobs SET JobStatus=?,
            ' EndDatum=? WHERE ID=7.
            If Not (JobFileName = String.Empty) Then
                cmd.Parameters.Add("JobExportFilename", DbType.String).Value = JobFileName
            End If
            If Not (MachineName = String.Empty) Then
                cmd.Parameters.Add("MachineName", DbType.String).Value = MachineName
            End If
            ' All parameters are added before the SQL is built, so the SET list and the positional
            ' bindings come out in the same order.
            cmd.CommandText = Build_SQL_UPDATE_Command("Jobs", JobID, cmd.Parameters)
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            ' ExecuteNonQuery returns the number of rows changed, and 0 means no job has this ID.
            Dim R As Integer = cmd.ExecuteNonQuery()
            cmd.Dispose()
            Result = R > 0
        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Sets Startdatum of one job. Also returns True when the job does not exist.
    ''' </summary>
    Public Function SetJobStartDate(ByVal JobID As Integer, ByVal DateValue As DateTime) As Boolean
        Dim Result As Boolean = True

        Try
            Dim cmd As New SQLiteCommand("UPDATE Jobs SET Startdatum=? WHERE (ID=?)", Cnn)
            cmd.Parameters.Add("Startdatum", DbType.DateTime).Value = DateValue
            cmd.Parameters.Add("ID", DbType.Int32).Value = JobID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Result = True

        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Stores Enabled from a boolean parameter. Also returns True when no task has this ID.
    ''' </summary>
    Public Function SetTaskEnabledState(ByVal TaskID As Integer, ByVal Value As Boolean) As Boolean
        Dim Result As Boolean = True

        Try
            Dim cmd As New SQLiteCommand("UPDATE Scheduler SET Enabled=? WHERE (ID=?)", Cnn)
            cmd.Parameters.Add("Enabled", DbType.Boolean).Value = Value
            cmd.Parameters.Add("ID", DbType.Int32).Value = TaskID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Result = True

        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Value is an Object so that DBNull.Value can clear LastBackupDate. laststatus is stored as
    ''' the eLastTaskStatus integer.
    ''' </summary>
    Public Function SetTaskLastBackup(ByVal TaskID As Integer, ByVal Value As Object, ByVal laststatus As eLastTaskStatus) As Boolean
        Dim Result As Boolean = True
        Try
            Dim cmd As New SQLiteCommand("UPDATE Scheduler SET LastBackupDate=?, laststatus=? WHERE (ID=?)", Cnn)
            cmd.Parameters.Add("LastBackupDate", DbType.DateTime).Value = Value
            cmd.Parameters.Add("laststatus", DbType.Int32).Value = laststatus
            cmd.Parameters.Add("ID", DbType.Int32).Value = TaskID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Result = True
        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Writes the next due time. InvalidateSchedulerNextDate clears it again once it is less than
    ''' 15 minutes away, unless the task's ScheduleType is 3.
    ''' </summary>
    Public Function SetTaskNextBackup(ByVal TaskID As Integer, ByVal Value As Date) As Boolean
        Dim Result As Boolean = True
        Try
            Dim cmd As New SQLiteCommand("UPDATE Scheduler SET NextBackupDate=? WHERE (ID=?)", Cnn)
            cmd.Parameters.Add("NextBackupDate", DbType.DateTime).Value = Value
            cmd.Parameters.Add("ID", DbType.Int32).Value = TaskID
            If (Cnn.State <> ConnectionState.Open) Then
                Cnn.Open()
            End If
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Result = True
        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' The connection string the instance was created with.
    ''' </summary>
    Public ReadOnly Property ConnectionString() As String
        Get
            Return m_ConnectionString
        End Get
    End Property
    ''' <summary>
    ''' Returns the shared connection, so work done through it runs in the same SQLite session as
    ''' every method here, including any transaction started on it.
    ''' </summary>
    Public ReadOnly Property Connection As SQLiteConnection
        Get
            Return Cnn
        End Get
    End Property

    ''' <summary>
    ''' Opens the connection at once, so a bad connection string or an unreachable file throws here
    ''' and not in a later method. The schema is created or updated only by CheckUpdate.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        m_ConnectionString = ConnectionString
        Cnn = New SQLiteConnection(m_ConnectionString)
        Cnn.Open()
    End Sub

    Private disposedValue As Boolean = False        ' Zur Erkennung redundanter Aufrufe.
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Closes and releases the connection only while it is still open; a connection that is
        ' already closed is left as it is.
        If Not Me.disposedValue Then
            If disposing Then
                If Not Cnn Is Nothing Then
                    If Cnn.State = ConnectionState.Open Then
                        Cnn.Close()
                        Cnn.Dispose()
                    End If
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Brings the database file up to InternalVersion. It reads Database from the Version table,
    ''' and a generic SQLite error, as for a missing table, creates the table with version 0. A
    ''' lower version runs every statement below and then stores InternalVersion. Other SQLite
    ''' errors return False and nothing is migrated; other exception types reach the caller.
    ''' </summary>
    Public Function CheckUpdate() As Boolean
        CheckUpdate = True
        Dim iVersion As Integer = 0

        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If

            Dim cmd As New SQLiteCommand("SELECT * FROM Version", Cnn)
            Dim reader As SQLiteDataReader = cmd.ExecuteReader()
            If reader.HasRows Then
                If reader.Read() Then
                    ' Only the first row counts. The Database column is TEXT, so CInt converts the
                    ' stored digits.
                    iVersion = CInt(reader("Database"))
                    CheckUpdate = True
                End If
            End If
            reader.Close()
            cmd.Dispose()
        Catch ex As SQLiteException
            ' SQLiteErrorCode.Error is SQLite's generic error code, which covers "no such table";
            ' any other code stops the upgrade.
            If ex.ErrorCode = SQLiteErrorCode.Error Then
                ' Backticks quote identifiers in SQLite, and the version starts as the text '0'.
                ExecuteCommand("CREATE TABLE `Version` (`Database` TEXT)")
                ExecuteCommand("INSERT INTO `Version` (Database) VALUES ('0')")
                iVersion = 0
                CheckUpdate = True
            Else
                CheckUpdate = False
            End If
        End Try

        If CheckUpdate Then
            ' Every statement runs for any older version, not only those added since. On a file
            ' that already has a table or column, its CREATE fails or its ALTER ends as a
            ' duplicate, and the next statement still runs.
            If iVersion < InternalVersion Then
                Dim bError As Boolean = True

                Try
                    ' The base tables, for a new database file.
                    ExecuteCommand("CREATE TABLE [main].[Servers] (ID INTEGER PRIMARY KEY AUTOINCREMENT, DisplayName TEXT, ServerName TEXT NOT NULL, ServerPort INTEGER NOT NULL, ServerUserName TEXT NOT NULL, ServerPassword TEXT, PoolServers TEXT)")
                    ExecuteCommand("CREATE TABLE [main].[VirtualMachines] (ID INTEGER PRIMARY KEY AUTOINCREMENT, DisplayName TEXT, ServerID INTEGER, UUID TEXT)")
                    ExecuteCommand("CREATE TABLE [main].[Scheduler] (ID INTEGER PRIMARY KEY AUTOINCREMENT, DisplayName TEXT, ServerID INTEGER, UUID TEXT NOT NULL DEFAULT '', VirtualMachineID INTEGER NOT NULL DEFAULT 0, Enabled INTEGER, Compress INTEGER, CompressLevel INTEGER, FileSavePath TEXT, FileSavePathSub TEXT, StartDatum DATETIME, NextBackupDate DATETIME, LastBackupDate DATETIME, Pattern TEXT, ScheduleType INTEGER, VersionCount INTEGER DEFAULT 0, BackupType INTEGER, KeepSubFolder INTEGER, SubFolderName TEXT, laststatus INTEGER)")
                    ExecuteCommand("CREATE TABLE [main].[Jobs] (ID INTEGER PRIMARY KEY AUTOINCREMENT, TaskID INTEGER, UUID TEXT, ServerID INTEGER, MachineID INTEGER, MachineName TEXT, ServerName TEXT, DisplayName TEXT, StartDatum DATETIME, EndDatum DATETIME, JobType INTEGER, JobStatus INTEGER, FileName TEXT, Compress INTEGER, JobExportFileName TEXT, Parameters TEXT)")
                    ExecuteCommand("CREATE TABLE [main].[JobProgress] (JobID INTEGER, TaskID INTEGER, StartDatum DATETIME, TotalSize TEXT, SavedSize TEXT, CurrentSize TEXT, ThreadGUID TEXT, TaskUUID TEXT)")
                    ExecuteCommand("CREATE TABLE [main].[SchedulerLog] (TaskID INTEGER, EventName TEXT, LoggingDate DATETIME, Subject TEXT, Message TEXT, ErrorCode INTEGER, ErrorLevel TEXT)")
                    ' Scheduler is created with laststatus already, so on a new file this ALTER
                    ' ends as a duplicate column and is accepted.
                    ExecuteCommand("ALTER TABLE [main].[Scheduler] ADD COLUMN `laststatus` INT")
                    ExecuteCommand("CREATE TABLE [main].[GlobalSettings] (id INTEGER NULL, name TEXT NULL, value TEXT NULL)")
                    ExecuteCommand("CREATE TABLE [main].[KnownXenServers] (poolid INTEGER NULL, server_ip TEXT NULL, server_version TEXT NULL, server_uuid TEXT NOT NULL, server_name TEXT NULL, server_desc TEXT NULL, lastknown DATE NOT NULL)")
                    ExecuteCommand("ALTER TABLE [main].[Scheduler] ADD COLUMN `BackupType` INT")
                    ExecuteCommand("ALTER TABLE [main].[SchedulerLog] ADD COLUMN `ErrorLevel` TEXT")
                    ExecuteCommand("ALTER TABLE [main].[Servers] ADD COLUMN `PoolServers` TEXT")
                    ExecuteCommand("ALTER TABLE [main].[Scheduler] ADD COLUMN `KeepSubFolder` INT")
                    ExecuteCommand("ALTER TABLE [main].[Scheduler] ADD COLUMN `SubFolderName` TEXT")
                    ExecuteCommand("ALTER TABLE [main].[SchedulerLog] ADD COLUMN `EventName` TEXT")
                    ExecuteCommand("ALTER TABLE [main].[Jobs] ADD COLUMN `ServerName` TEXT")
                    ExecuteCommand("ALTER TABLE [main].[Jobs] ADD COLUMN `DisplayName` TEXT")
                    ExecuteCommand("ALTER TABLE [main].[JobProgress] ADD COLUMN `SavedSize` TEXT")
                    ExecuteCommand("ALTER TABLE [main].[Jobs] ADD COLUMN `JobExportFileName` TEXT")
                    ExecuteCommand("ALTER TABLE [main].[Jobs] ADD COLUMN `Parameters` TEXT")

                    ExecuteCommand("ALTER TABLE [main].[Scheduler] ADD COLUMN `FileSavePathSub` TEXT")
                Catch ex As Exception

                End Try

                ' Stores the new version even when single statements failed. Once this succeeds,
                ' the block does not run again until InternalVersion is raised.
                bError = ExecuteCommand("UPDATE [main].[Version] SET Database=" & InternalVersion.ToString)
                If bError Then
                End If
            End If
        End If


    End Function
    ''' <summary>
    ''' Runs one statement and returns whether it succeeded. A duplicate column error from ALTER
    ''' TABLE ADD COLUMN counts as success; any other SQLite error returns False, and non-SQLite
    ''' exceptions reach the caller.
    ''' </summary>
    Private Function ExecuteCommand(ByVal Command As String) As Boolean
        ExecuteCommand = False
        Dim cmd As SQLiteCommand
        Try
            If Cnn.State <> ConnectionState.Open Then
                Cnn.Open()
            End If
            cmd = New SQLiteCommand(Command, Cnn)
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            ExecuteCommand = True
        Catch ex As SQLiteException
            ' CompareMethod.Text makes InStr match the message without regard to case.
            If InStr(ex.Message, "duplicate column", CompareMethod.Text) > 0 Then
                ExecuteCommand = True
            End If
        End Try
    End Function

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        ' Dispose(True) has already released the connection, so the runtime is told that this
        ' instance needs no finalization.
        GC.SuppressFinalize(Me)
    End Sub

End Class
#End Region
End Namespace
