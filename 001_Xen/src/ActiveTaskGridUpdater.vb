' Loads backup tasks from a SQLite database and shows them in a DataGridViewX, doing the refresh
' on a background thread that hands the grid work to the grid's UI thread. ThreadSafeRefreshGrid
' reads scheduler rows and pending restore jobs into ThreadTaskItem and TaskRestoreItem objects,
' then reconciles the grid with them. TaskImGrid matches each existing row to an item through the
' object stored in the TASKID cell's Tag, marks it ItemDone and rewrites it via TaskChanged and
' UpdateRow. Rows without a match are removed, and items still not done become new rows. The
' ThreadingTool module keeps a shared Hashtable of task threads keyed by GUID string, which can be
' aborted or removed on completion.
Imports Xen

Public Class TaskGridUpdater
  Private _TaskCounter As Integer = 0

  ''' <summary>
  ''' Bold and regular copies of the grid's default font, built once in the constructor and reused
  ''' by UpdateRow: bold for restore rows and enabled tasks, regular for disabled ones.
  ''' </summary>
  Private activefont As Font
  Private inactivefont As Font
  Public ReadOnly Property TaskGrid() As DevComponents.DotNetBar.Controls.DataGridViewX
    Get
      Return _TaskGrid
    End Get
  End Property
  ''' <summary>
  ''' Nothing while no refresh thread is held. Start creates one only in that state, and Stop aborts
  ''' it and clears it.
  ''' </summary>
  Private UpdateThread As Threading.Thread = Nothing
  Private _TaskGrid As DevComponents.DotNetBar.Controls.DataGridViewX
  ''' <summary>
  ''' The fonts are derived from DefaultCellStyle.Font at this point, so later changes to that font
  ''' do not reach rows styled by UpdateRow.
  ''' </summary>
  Public Sub New(ByVal TaskGrid As DevComponents.DotNetBar.Controls.DataGridViewX)
    _TaskGrid = TaskGrid
    activefont = New Font(TaskGrid.DefaultCellStyle.Font, FontStyle.Bold)
    inactivefont = New Font(TaskGrid.DefaultCellStyle.Font, FontStyle.Regular)
  End Sub
  ''' <summary>
  ''' The thread is a background thread, so it does not keep the process alive. UpdateThread is not
  ''' cleared when the refresh ends, so a second Start does nothing until Stop has run.
  ''' </summary>
  Public Sub Start()
    If UpdateThread Is Nothing Then
      [Stop]()
      UpdateThread = New Threading.Thread(AddressOf UpdateLoop)
      UpdateThread.IsBackground = True
      UpdateThread.Start()
    Else
    End If
  End Sub
  ''' <summary>
  ''' Runs a single refresh. Grid controls must be touched on their creating thread, so when called
  ''' off that thread it uses Invoke, which waits for ThreadSafeRefreshGrid to finish. Any exception
  ''' is swallowed and ends the thread quietly.
  ''' </summary>
  Private Sub UpdateLoop()
    Try
      If _TaskGrid.InvokeRequired Then
        _TaskGrid.Invoke(New MethodInvoker(AddressOf ThreadSafeRefreshGrid))
      Else
        ThreadSafeRefreshGrid()

      End If
    Catch ex As Exception

    Finally

    End Try
  End Sub
  ''' <summary>
  ''' Abort raises a ThreadAbortException in the target thread. UpdateThread is reset only if Abort
  ''' itself does not throw.
  ''' </summary>
  Sub [Stop]()
    If UpdateThread IsNot Nothing Then
      Try
        UpdateThread.Abort()
        UpdateThread = Nothing
      Catch ex As Exception

      End Try

    End If
  End Sub
  ''' <summary>
  ''' Must run on the grid's UI thread. Each call builds a new item list and then reconciles it with
  ''' the rows already shown, so rows are kept and updated rather than cleared and refilled.
  ''' </summary>
  Private Sub ThreadSafeRefreshGrid()
    Dim SQLCommand As New SQLite.SQLiteCommand
    Dim ReaderVM As SQLite.SQLiteDataReader = Nothing
    Try
      Dim sqlstr As String = String.Empty
      Dim Servername As String = String.Empty
      Dim i As Integer = 0
      Dim wo As Integer = -1
      Dim lastbackupdate As String = String.Empty
      Dim LastBackupIsMissed As Boolean = False

      Dim NewTaskListe As New List(Of ThreadTaskItem)

      '! Scheduler
      sqlstr = "SELECT Scheduler.ID As SchedulerID, Scheduler.laststatus, Scheduler.BackupType, Scheduler.Displayname as SchedulerTaskName, Scheduler.UUID AS SchedulerUUID, Scheduler.StartDatum, Scheduler.ScheduleType, Scheduler.Pattern , Scheduler.NextBackupDate, Scheduler.LastBackupDate, Scheduler.ServerID AS SchedulerSRVID, Scheduler.Enabled, Scheduler.FileSavePath, Scheduler.VersionCount, VirtualMachines.ID AS VirtualMachineID, VirtualMachines.Displayname AS VMName FROM Scheduler LEFT OUTER JOIN VirtualMachines ON Scheduler.VirtualMachineID=VirtualMachines.ID ORDER BY Scheduler.Displayname"
      SQLCommand.Connection = MainApp.XenDataTool.Connection
      SQLCommand.CommandText = sqlstr
      ' The shared connection is opened on demand and left open for later callers.
      If MainApp.XenDataTool.Connection.State <> ConnectionState.Open Then MainApp.XenDataTool.Connection.Open()
      ReaderVM = SQLCommand.ExecuteReader
      If ReaderVM.HasRows Then
        Do While ReaderVM.Read
          ' Each row has its own Try, so a row that fails a conversion (for example a null
          ' Enabled) is skipped without stopping the rest.
          Try
            Dim TaskDetailItem As New ThreadTaskItem
            With TaskDetailItem
              Dim vmname As String = String.Empty
              ' The LEFT OUTER JOIN keeps schedules that have no virtual machine. For those, the
              ' schedule's own name stands in for the VM name.
              If IsDBNull(ReaderVM("VirtualMachineID")) Then
                vmname = MainApp.XenDataTool.CheckNull(ReaderVM("SchedulerTaskName"), "(unbenannt)")
              Else
                vmname = ReaderVM("VMName")
              End If
              .Enabled = ReaderVM("Enabled")
              .ID = ReaderVM("SchedulerID")
              .TaskName = MainApp.XenDataTool.CheckNull(ReaderVM("SchedulerTaskname"), "(unbenannt)")
              .ServerID = MainApp.XenDataTool.CheckNull(ReaderVM("SchedulerSRVID"), 0)
              .ServerName = MainApp.XenDataTool.GetServername(.ServerID)
              .VMName = vmname
              .VMUUID = ReaderVM("SchedulerUUID")
              .LastBackup = MainApp.XenDataTool.CheckNull(ReaderVM("LastBackupDate"), Nothing)
              ' Prüfen ob der Job derzeit ausgeführt wird
              .IsRunning = MainApp.RunningTasks.Contains(.ID)
              .BackupType = MainApp.XenDataTool.CheckNull(ReaderVM("BackupType"), XENBackup.eXenBackupType.backup)
              ' A one-time schedule that has already run (LastBackupDate not null) gets no next
              ' date, so its NextBackup cell stays empty. Recurring schedules always take
              ' NextBackupDate.
              If ReaderVM("Scheduletype") = Xen.Backup.SchedulerItem.eSchedulerType.Einmalig Then
                If Not IsDBNull(ReaderVM("LastBackupDate")) Then
                  .NextBackup = Nothing
                Else
                  .NextBackup = MainApp.XenDataTool.CheckNull(ReaderVM("NextBackupDate"), Nothing)
                End If
              Else
                .NextBackup = MainApp.XenDataTool.CheckNull(ReaderVM("NextBackupDate"), Nothing)
              End If
              ' Reading StartDatum as a Date throws on a null value. The inner Catch then drops
              ' that row.
              .Intervall = GetSchedulerType(MainApp.XenDataTool.CheckNull(ReaderVM("Pattern"), String.Empty), ReaderVM("ScheduleType"), ReaderVM("StartDatum"))
              .laststatus = MainApp.XenDataTool.CheckNull(ReaderVM("laststatus"), 0)


            End With

            NewTaskListe.Add(TaskDetailItem)
          Catch ex As Exception

          End Try

        Loop
      End If
      ' The first reader is closed before the second query runs on the same connection.
      ReaderVM.Close()
      SQLCommand.Dispose()

      'Wiederufnahme
      SQLCommand = New SQLite.SQLiteCommand
      sqlstr = "SELECT * FROM Jobs WHERE (JobType=1) AND (JobStatus=4)"
      SQLCommand.Connection = MainApp.XenDataTool.Connection
      SQLCommand.CommandText = sqlstr
      If MainApp.XenDataTool.Connection.State <> ConnectionState.Open Then MainApp.XenDataTool.Connection.Open()
      ReaderVM = SQLCommand.ExecuteReader
      If ReaderVM.HasRows Then
        Do While ReaderVM.Read
          Try
            ' A restore entry has ID 0, so it is identified in the grid by JobID instead. Enabled
            ' is always True, and the interval text is fixed.
            Dim TaskDetailItem As New TaskRestoreItem
            With TaskDetailItem
              ' The NAME value from the parsed Parameters column names the import, with
              ' "(unbekannt)" when it is absent.
              Dim Parameter As New SplittedParametersHelper(MainApp.XenDataTool.CheckNull(ReaderVM("Parameters"), String.Empty))
              .Enabled = True
              .ID = 0
              .JobID = ReaderVM("ID")
              .ImportFile = ReaderVM("Filename")


              .TaskName = "Import als '" & Parameter.Value("NAME", "(unbekannt)") & "'"
              .ServerID = MainApp.XenDataTool.CheckNull(ReaderVM("ServerID"), 0)
              .ServerName = MainApp.XenDataTool.GetServername(.ServerID)
              .VMName = ReaderVM("MachineName")
              .VMUUID = ReaderVM("UUID")
              .LastBackup = Nothing
              .IsRunning = False
              ' TaskRestoreItem overrides DisplayName, so this BackupType value never reaches the
              ' Type column.
              .BackupType = &HFFFFFFFF
              .laststatus = 0
              If Not IsDBNull(ReaderVM("StartDatum")) Then
                .NextBackup = ReaderVM("StartDatum")
              Else
                .NextBackup = Nothing
              End If
              .Intervall = "Einmalig"

            End With
            NewTaskListe.Add(TaskDetailItem)
          Catch ex As Exception

          End Try
        Loop
      End If
      ReaderVM.Close()
      SQLCommand.Dispose()

      ' Prüfen welche Einträge im Grid nicht mehr angezeigt werden
      For i = TaskGrid.Rows.Count - 1 To 0 Step -1
        If Not TaskImGrid(NewTaskListe, TaskGrid.Rows(i)) Then TaskGrid.Rows.RemoveAt(i)
      Next
      ' Prüfen ob Neue hinzugefügt wurden
      For i = 0 To NewTaskListe.Count - 1
        If Not NewTaskListe.Item(i).ItemDone Then
          Dim Tmp As Windows.Forms.DataGridViewRow = _TaskGrid.RowTemplate.Clone
          Dim NewRow As Integer = _TaskGrid.Rows.Add(Tmp)
          UpdateRow(NewTaskListe.Item(i), TaskGrid.Rows(NewRow))
        End If
      Next


    Catch ex As Exception

    Finally
      ' Closes a reader that an exception left open.
      If ReaderVM IsNot Nothing AndAlso Not ReaderVM.IsClosed Then ReaderVM.Close()
      SQLCommand.Dispose()
      ' Adding or rewriting rows does not re-sort an unbound grid, so the user's current column
      ' and direction are applied again. SortOrder None falls through unchanged.
      If _TaskGrid.SortedColumn IsNot Nothing Then
        Select Case _TaskGrid.SortOrder
          Case Windows.Forms.SortOrder.Ascending
            _TaskGrid.Sort(_TaskGrid.SortedColumn, System.ComponentModel.ListSortDirection.Ascending)
          Case Windows.Forms.SortOrder.Descending
            _TaskGrid.Sort(_TaskGrid.SortedColumn, System.ComponentModel.ListSortDirection.Descending)
        End Select

      End If
    End Try
  End Sub

  ''' <summary>
  ''' The match key depends on the type of the row's Tag: JobID for restore rows, ID for scheduler
  ''' rows. A restore row matches only restore items and a scheduler row only other items, so a
  ''' JobID equal to a scheduler ID does not collide. Returns True when a match is found. A matched
  ''' row is rewritten only if TaskChanged reports a difference.
  ''' </summary>
  Private Function TaskImGrid(ByRef TaskListe As List(Of ThreadTaskItem), ByRef Row As Windows.Forms.DataGridViewRow) As Boolean
    Dim Found As Boolean = False
    Dim currentTask As New ThreadTaskItem
    Dim TProperty As Integer
    If TypeOf Row.Cells("TASKID").Tag Is TaskRestoreItem Then
      TProperty = CType(Row.Cells("TASKID").Tag, TaskRestoreItem).JobID
    Else
      TProperty = CType(Row.Cells("TASKID").Tag, ThreadTaskItem).ID
    End If

    For i As Integer = 0 To TaskListe.Count - 1
      If TypeOf TaskListe.Item(i) Is TaskRestoreItem Then
        If TypeOf Row.Cells("TASKID").Tag Is TaskRestoreItem AndAlso CType(TaskListe.Item(i), TaskRestoreItem).JobID = TProperty Then
          TaskListe.Item(i).ItemDone = True
          currentTask = TaskListe.Item(i)
          Found = True
          Exit For
        End If
      ElseIf Not TypeOf Row.Cells("TASKID").Tag Is TaskRestoreItem AndAlso TaskListe.Item(i).ID = TProperty Then
        TaskListe.Item(i).ItemDone = True
        currentTask = TaskListe.Item(i)
        Found = True
        Exit For
      End If
    Next

    If Found Then
      If TaskChanged(currentTask, Row) Then UpdateRow(currentTask, Row)
    End If
    Return Found
  End Function

  ''' <summary>
  ''' Compares cells in a fixed order and stops at the first difference. The comparisons use
  ''' late-bound Object equality. Intervall and laststatus are not compared, so a change in only
  ''' those fields does not rewrite the row.
  ''' </summary>
  Private Function TaskChanged(ByRef Item As ThreadTaskItem, ByVal Row As Windows.Forms.DataGridViewRow) As Boolean
    Dim Changed As Boolean = False

    If Not Changed Then
      Changed = Not Row.Cells("Bezeichnung").Value = Item.TaskName
    End If
    If Not Changed Then
      Changed = Not Row.Cells("Server").Value = Item.ServerName
    End If
    If Not Changed Then
      Changed = Not Row.Cells("Type").Value = Item.DisplayName
    End If
    If Not Changed Then
      Changed = Not Row.Cells("TASKID").Value = Item.ID
    End If

    If Not Changed Then
      ' UpdateRow sets this Tag only for scheduler rows. Restore rows leave it unset.
      Changed = Not Row.Cells("ACTIVE").Tag = Item.Enabled
    End If

    If Not Changed Then
      Changed = Not Row.Cells("RUNNING").Value = Item.IsRunning
    End If
    Try
      ' When the item has no date, the row counts as changed only if the cell holds a value. An
      ' exception in either date block is swallowed and leaves Changed as it was.
      If Item.LastBackup Is Nothing Then
        If Not Changed Then Changed = If(Row.Cells("LastBackup").Value Is Nothing AndAlso Item.LastBackup Is Nothing, False, True)

      Else
        If Not Changed Then

          ' The item has a date but the cell does not, so the row needs rewriting without further
          ' checks.
          If Not IsDate(Row.Cells("LastBackup").Value) Then Return True
          Changed = Not Row.Cells("LastBackup").Value.Equals(Item.LastBackup)
        End If
      End If
    Catch ex As Exception

    End Try

    Try
      If Item.NextBackup Is Nothing Then
        If Not Changed Then Changed = If(Row.Cells("NextBackup").Value Is Nothing AndAlso Item.NextBackup Is Nothing, False, True)
      Else

        If Not Changed Then
          If Not IsDate(Row.Cells("NextBackup").Value) Then Return True
          Changed = Not Row.Cells("NextBackup").Value.Equals(Item.NextBackup)
        End If
      End If
    Catch ex As Exception

    End Try


    Return Changed
  End Function
  ''' <summary>
  ''' Writes every column and stores the item in the TASKID Tag, which TaskImGrid later uses to
  ''' match the row. Styling then depends on the kind of item. Restore rows get restore icons and
  ''' black bold text. Enabled tasks get black bold text, disabled ones gray regular text on
  ''' lavender. A running task shows the running icon whether enabled or not.
  ''' </summary>
  Private Sub UpdateRow(ByRef Item As ThreadTaskItem, ByVal Row As Windows.Forms.DataGridViewRow)
    Row.Cells("Bezeichnung").Value = Item.TaskName
    Row.Cells("Server").Value = Item.ServerName
    Row.Cells("Type").Value = Item.DisplayName
    Row.Cells("TASKID").Value = Item.ID
    Row.Cells("TASKID").Tag = Item
    Row.Cells("Intervall").Value = Item.Intervall
    Row.Cells("LastBackup").Value = Item.LastBackup
    Row.Cells("NextBackup").Value = Item.NextBackup
    Select Case True
      Case TypeOf Item Is TaskRestoreItem
        Row.Cells("IMG").Value = My.Resources.Resources.data_up
        Row.Cells("ACTIVE").Value = My.Resources.Resources.element
        Row.DefaultCellStyle.ForeColor = Color.Black
        Row.DefaultCellStyle.BackColor = Color.White
        Row.DefaultCellStyle.Font = activefont
      Case Else
        If Item.Enabled Then
          If Item.IsRunning Then
            Row.Cells("IMG").Value = My.Resources.Resources.data_replace
          Else
            Row.Cells("IMG").Value = My.Resources.Resources.data
          End If
          Row.Cells("ACTIVE").Value = My.Resources.Resources.checkbox_on
          Row.DefaultCellStyle.ForeColor = Color.Black
          Row.DefaultCellStyle.BackColor = Color.White
          Row.DefaultCellStyle.Font = activefont
        Else
          If Item.IsRunning Then
            Row.Cells("IMG").Value = My.Resources.Resources.data_replace
          Else
            Row.Cells("IMG").Value = My.Resources.Resources.data_delete
          End If
          Row.Cells("ACTIVE").Value = My.Resources.Resources.checkbox_off
          Row.DefaultCellStyle.ForeColor = Color.DimGray
          Row.DefaultCellStyle.BackColor = Color.Lavender
          Row.DefaultCellStyle.Font = inactivefont
        End If
        Row.Cells("ACTIVE").Tag = Item.Enabled
    End Select

    ' Row.Tag carries the task ID and VM UUID for other users of the grid.
    Row.Tag = New Backup.MachineItem(Item.ID, Item.VMUUID)
    ' This runs after the style Select so that laststatus 2 on an enabled task overrides the black
    ' text with red.
    If Item.Enabled Then
      Select Case Item.laststatus
        Case 0
        Case 1
        Case 2
          Row.DefaultCellStyle.ForeColor = Color.Red
      End Select
    End If

    ' Setting ItemDone here keeps the add loop from adding the same item twice.
    Item.ItemDone = True
  End Sub

  ''' <summary>
  ''' Pattern is split on "|", and its first field is a count. Examples: daily "3" gives "Alle 3
  ''' Tage", while "1" gives "Jeden Tag". Monthly "15" gives "Zum 15. des Monats", and 1 gives
  ''' "jeden Monat". An empty or non-numeric field makes CInt throw; the caller's per-row Catch then
  ''' skips the schedule. One-time schedules never read Pattern.
  ''' </summary>
  Private Function GetSchedulerType(ByVal Pattern As String, ByVal Stype As Backup.SchedulerItem.eSchedulerType, ByVal start As Date) As String
    Dim ReturnStr As String = String.Empty
    Dim Pat() As String = Pattern.Split("|")
    Select Case Stype
      Case Backup.SchedulerItem.eSchedulerType.Täglich
        If CInt(Pat(0)) > 1 Then
          ReturnStr &= String.Format("Alle {0} Tage", CInt(Pat(0)))
        Else
          ReturnStr &= "Jeden Tag"
        End If
      Case Backup.SchedulerItem.eSchedulerType.Monatlich
        If CInt(Pat(0)) > 1 Then
          ReturnStr &= String.Format("Zum {0}. des Monats", CInt(Pat(0)))
        Else
          ReturnStr &= "jeden Monat"
        End If
      Case Backup.SchedulerItem.eSchedulerType.Einmalig
        ReturnStr = "Einmalig"

      Case Backup.SchedulerItem.eSchedulerType.Wöchentlich
        Dim Tage As String = String.Empty
        ' The second field is converted to the weekday flag set. If it is missing, indexing Pat(1)
        ' throws.
        Tage = Trim(GetWeekdays(Pat(1)))
        If CInt(Pat(0)) > 1 Then
          ReturnStr &= String.Format("Alle {0} Wochen ({1})", CInt(Pat(0)), Tage)
        Else
          ReturnStr &= String.Format("Jede Woche ({0})", Tage)
        End If

    End Select
    Return ReturnStr
  End Function
  ''' <summary>
  ''' Tests the flags from Monday to Sunday and joins the abbreviations with ", ". For example,
  ''' Monday and Wednesday give "Mo, Mi". No flags give an empty string, shown as "Jede Woche ()".
  ''' </summary>
  Private Function GetWeekdays(ByVal weeklybits As Backup.SchedulerItem.eWeeklyBits) As String
    Dim ret As String = String.Empty
    If (weeklybits And Backup.SchedulerItem.eWeeklyBits.Monday) <> 0 Then ret = "Mo"
    If (weeklybits And Backup.SchedulerItem.eWeeklyBits.Tuesday) <> 0 Then
      If Len(ret) > 0 Then ret &= ", "
      ret &= "Di"
    End If
    If (weeklybits And Backup.SchedulerItem.eWeeklyBits.Wednesday) <> 0 Then
      If Len(ret) > 0 Then ret &= ", "
      ret &= "Mi"
    End If
    If (weeklybits And Backup.SchedulerItem.eWeeklyBits.Thursday) <> 0 Then
      If Len(ret) > 0 Then ret &= ", "
      ret &= "Do"
    End If
    If (weeklybits And Backup.SchedulerItem.eWeeklyBits.Friday) <> 0 Then
      If Len(ret) > 0 Then ret &= ", "
      ret &= "Fr"
    End If
    If (weeklybits And Backup.SchedulerItem.eWeeklyBits.Saturday) <> 0 Then
      If Len(ret) > 0 Then ret &= ", "
      ret &= "Sa"
    End If
    If (weeklybits And Backup.SchedulerItem.eWeeklyBits.Sunday) <> 0 Then
      If Len(ret) > 0 Then ret &= ", "
      ret &= "So"
    End If
    Return ret
  End Function
  ''' <summary>
  ''' Data for one grid row. LastBackup and NextBackup are Object so they can hold either Nothing or
  ''' a date from CheckNull. ItemDone is the reconciliation flag set by TaskImGrid and UpdateRow.
  ''' DisplayName turns BackupType into the Type column text.
  ''' </summary>
  Friend Class ThreadTaskItem
    Public ID As Integer
    Public TaskName As String
    Public Enabled As Boolean
    Public LastBackup As Object
    Public BackupType As XENBackup.eXenBackupType
    Public NextBackup As Object
    Public VMUUID As String
    Public VMName As String
    Public ServerName As String
    Public ServerID As Integer
    Public Intervall As String
    Public laststatus As Integer = 0
    Public IsRunning As Boolean
    Public ItemDone As Boolean
    Public Overridable ReadOnly Property DisplayName() As String
      Get
        Select Case BackupType
          Case XENBackup.eXenBackupType.backup
            Return VMName

          Case XENBackup.eXenBackupType.backup_Meta_data
            Return VMName & " (MetaDaten)"
          Case XENBackup.eXenBackupType.backup_Pool_metadata
            Return "Pool-Konfiguration"
          Case Else
            Return "Unbekannt"
        End Select
      End Get
    End Property
  End Class
  ''' <summary>
  ''' A pending restore job, matched in the grid by JobID, with a fixed Type text.
  ''' </summary>
  Friend Class TaskRestoreItem
    Inherits ThreadTaskItem
    Public JobID As Integer
    Public ImportFile As String
    Public Overrides ReadOnly Property DisplayName() As String
      Get
        Return "Rücksicherung"
      End Get
    End Property
  End Class
End Class

Namespace Xen.Backup
  Module ThreadingTool
    ''' <summary>
    ''' A shared table of running task threads, keyed by GUID string. Entries are removed by
    ''' AbortTask and BackupCompleted.
    ''' </summary>
    Public TaskThreads As New Hashtable
    ''' <summary>
    ''' Aborts and removes the first entry whose key equals the GUID's string form, and returns True
    ''' if one was found. The loop exits right after Remove, so the enumeration does not continue
    ''' over the changed table.
    ''' </summary>
    Public Function AbortTask(ByVal Guid As Guid)
      Dim ret As Boolean = False
      For Each Entry As DictionaryEntry In TaskThreads
        If Entry.Key = Guid.ToString Then
          Dim tmpThread As Threading.Thread = CType(Entry.Value, Threading.Thread)
          tmpThread.Abort()
          TaskThreads.Remove(Entry.Key)
          ret = True
          Exit For
        End If
      Next
      Return ret
    End Function
    Public Sub AbortAllTasks()
      For Each Entry As DictionaryEntry In TaskThreads
        Dim tmpThread As Threading.Thread = CType(Entry.Value, Threading.Thread)
        Dim tmpKey As String = CStr(Entry.Key)
        ' Every thread that is still alive is aborted, and the entries stay in
        ' TaskThreads.
        If tmpThread.IsAlive Then
          tmpThread.Abort()
        End If
      Next
    End Sub

    Friend Sub BackupProgress(ByVal Sender As Object, ByVal e As Global.XENBackup.BackupProgressEventArgs)
    End Sub
    Friend Sub BackupStarted(ByVal Sender As Object, ByVal e As Global.XENBackup.BackupStartedEventArgs)

    End Sub
    ''' <summary>
    ''' Hashtable.Remove does nothing for a missing key, so a completion for an unknown task leaves
    ''' the table unchanged.
    ''' </summary>
    Friend Sub BackupCompleted(ByVal sender As Object, ByVal e As Global.XENBackup.BackupCompletedEventArgs)
      Try
        TaskThreads.Remove(e.TaskGuid.ToString)
      Catch ex As Exception

      End Try

    End Sub
  End Module
End Namespace
