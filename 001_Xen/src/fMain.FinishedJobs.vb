' Handles the form's menu, button and grid events for finished jobs, the task list, the event log
' and the database file. A right-click on the finished-jobs grid looks up the row's job type in
' the SQLite Jobs table. It then shows or hides the context-menu buttons, builds the open-file and
' open-folder submenu, selects the row and pops up the menu, whose buttons then act on the
' selected row through its Tag (the job ID) or its FileName cell. Restarting an import copies the
' job's Jobs row into a new waiting row and asks the service to run its scheduler, while restoring
' a backup resolves the job's server and starts an import onto it. Database access goes through
' the shared XenDataTool connection, which handlers open on demand and which switching databases
' replaces before reloading the server tree.
Imports System.IO
Imports DevComponents.DotNetBar
Imports Tamir.SharpSsh
Imports Xen
Imports Xen.Util
Imports Xen.Threading
Imports Xen.Backup
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports Xen.Ssh

Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only right clicks on a real row do anything. The row's Tag holds the job ID that chooses the
    ''' menu layout, and the row is selected before the menu opens so the menu buttons act on it.
    ''' </summary>
    Private Sub DgvJobsDone_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DgvJobsDone.MouseUp
        Dim dgv As DevComponents.DotNetBar.Controls.DataGridViewX = CType(sender, DevComponents.DotNetBar.Controls.DataGridViewX)
        Dim ClickPoint As New Point(e.X, e.Y)
        ' HitTest takes grid-relative coordinates; RowIndex is -1 over the header or the empty
        ' area below the rows.
        Dim _hti As DataGridView.HitTestInfo = dgv.HitTest(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If _hti.RowIndex > -1 Then ' kein Menu aufpoppen, wenn rechts außerhalb des Controls geklickt wird und kein Row selektiert ist ("-1")
                ' GetJobType falls back to Backup when the lookup fails, so an unknown ID gets the
                ' backup layout. A job type not listed here leaves the buttons as the previous
                ' popup set them.
                Select Case GetJobType(CInt(dgv.Rows(_hti.RowIndex).Tag))
                    Case eJobTypes.Backup
                        btnDoneBackups.Visible = True
                        btnRestoreBackup.Visible = True
                        ' Restore starts disabled on every backup popup; ShowExplorerSubMenu
                        ' enables it only for a successful backup that has a file name.
                        btnRestoreBackup.Enabled = False
                        ShowExplorerSubMenu(dgv, _hti.RowIndex)
                        btnRestartImport.Visible = False
                    Case eJobTypes.Restore
                        btnDoneBackups.Visible = False
                        btnRestartImport.Visible = True
                        btnRestoreBackup.Visible = False
                    Case eJobTypes.ImportLocalBackupFile
                        btnDoneBackups.Visible = False
                        btnRestartImport.Visible = False
                        btnRestoreBackup.Visible = False
                End Select

                ' RowSelect
                If _hti.Type = DataGridViewHitTestType.Cell And _hti.RowIndex >= 0 Then
                    ' The selection is replaced only when the clicked row isn't already selected,
                    ' so right-clicking inside a multi-selection keeps it for "delete selection".
                    If Not dgv.Rows(_hti.RowIndex).Selected Then
                        dgv.ClearSelection()
                        dgv.Rows(_hti.RowIndex).Selected = True
                        ' After ClearSelection the clicked row is the only selected row, so
                        ' SelectedRows(0) is that row; moving the current cell keeps keyboard
                        ' focus on it too.
                        dgv.CurrentCell = dgv.Rows(dgv.SelectedRows(0).Index).Cells(_hti.ColumnIndex)
                    Else
                    End If
                End If
                ' RowSelect

                btnAufgabenDeleteSelection.Enabled = dgv.SelectedRows.Count > 0
                ' Computed after the selection step so the counts reflect the row just selected.
                btnAufgabenDeleteAll.Enabled = dgv.Rows.Count > 0

                ' Cursor.Position is in screen coordinates, unlike e.X/e.Y, which are relative to
                ' the grid.
                AufgabenErledigt.Popup(System.Windows.Forms.Cursor.Position) ' popup shows up where the cursor is  
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the backup submenu on every popup; clearing first stops items from earlier popups
    ''' piling up. Entries are added only when the Status cell reads "Erfolgreich" and FileName is
    ''' non-empty, otherwise the submenu stays empty and disabled.
    ''' </summary>
    Private Sub ShowExplorerSubMenu(ByVal dgv As DevComponents.DotNetBar.Controls.DataGridViewX, ByVal RowIndex As Integer)
        btnDoneBackups.SubItems.Clear()
        btnDoneBackups.Enabled = False
        If dgv.Rows(RowIndex).Cells("Status").Value = "Erfolgreich" Then
            Dim JobID As Integer = dgv.Rows(RowIndex).Tag
            Dim sFilename As String = dgv.Rows(RowIndex).Cells("FileName").Value
            If XenDataTool.Connection.State <> ConnectionState.Open Then XenDataTool.Connection.Open()
            If sFilename <> String.Empty Then
                Dim _ButtonClick As New ButtonItem
                With _ButtonClick
                    .BeginGroup = True
                    .Text = "Sicherungsdatei öffnen"
                    .Tag = sFilename
                    ' The item is still added when the backup file is gone, but disabled, so the
                    ' menu shows that it exists and cannot be opened.
                    .Enabled = IO.File.Exists(.Tag)
                    AddHandler .Click, AddressOf OpenFile
                End With
                btnDoneBackups.SubItems.Add(_ButtonClick)

                ' The restore button is enabled only here, and its Tag also receives the backup
                ' file name.
                btnRestoreBackup.Enabled = True
                btnRestoreBackup.Tag = sFilename

                Dim ButtonClick As New ButtonItem
                With ButtonClick
                    .BeginGroup = True
                    .Text = "Verzeichnis öffnen"

                    ' For a full path such as D:\Backups\vm1.xva the Tag becomes D:\Backups; a
                    ' bare name such as vm1.xva gives an empty string, which fails
                    ' Directory.Exists and disables the item.
                    .Tag = Path.GetDirectoryName(sFilename)
                    AddHandler .Click, AddressOf OpenFolder
                    If Directory.Exists(.Tag) Then
                        .Enabled = True
                    Else
                        .Enabled = False
                    End If
                End With
                btnDoneBackups.SubItems.Add(ButtonClick)
                ' Enabled once both items are added, even if both of them ended up disabled.
                btnDoneBackups.Enabled = True
            End If
        Else
            btnDoneBackups.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the JobType column of the Jobs row with the given ID. When no row matches, or on any
    ''' exception (which is swallowed), the preset Backup is returned, so callers can't tell a
    ''' missing job from a backup job.
    ''' </summary>
    Private Function GetJobType(ByVal JobID As Integer) As eJobTypes
        GetJobType = eJobTypes.Backup
        Try

            Using Cmd_Sel As New SQLiteCommand("SELECT * FROM Jobs WHERE ID=?", XenDataTool.Connection)
                Cmd_Sel.Parameters.Add("ID", DbType.Int32).Value = JobID
                ' The connection is opened lazily before executing and left open for later
                ' handlers.
                If XenDataTool.Connection.State <> ConnectionState.Open Then XenDataTool.Connection.Open()
                Using Reader As SQLiteDataReader = Cmd_Sel.ExecuteReader
                    If Reader.HasRows Then
                        If Reader.Read Then
                            ' The stored column value is converted implicitly to eJobTypes.
                            GetJobType = Reader("JobType")
                        End If
                    End If
                    Reader.Close()
                End Using
            End Using
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' The Tag holds a directory path; the quotes keep a path with spaces as a single argument to
    ''' explorer. btnOpenBackupFolder_Click passes its own button here, so its Tag must be a folder
    ''' path.
    ''' </summary>
    Private Sub OpenFolder(ByVal sender As DevComponents.DotNetBar.ButtonItem, ByVal e As System.EventArgs)
        Dim sPath As String = sender.Tag
        If Directory.Exists(sPath) Then
            Process.Start("explorer.exe", """" & sPath & """")
        End If
    End Sub

    ''' <summary>
    ''' Starting the file path itself opens it with whatever the shell associates with its
    ''' extension.
    ''' </summary>
    Private Sub OpenFile(ByVal sender As DevComponents.DotNetBar.ButtonItem, ByVal e As System.EventArgs)
        Dim SFileName As String = sender.Tag
        If IO.File.Exists(SFileName) Then
            Process.Start(SFileName)
        End If
    End Sub

    Private Sub ContextMenuBar1_ItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuBar1.ItemClick

    End Sub

    Private Sub btnAufgabenDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAufgabenDeleteAll.Click
        ' Button2 makes "No" the default answer, so pressing Enter does not delete.
        If MessageBoxEx.Show("Erledigte Aufgaben wirklich löschen?", "Erledigte Aufgaben löschen", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            XenDataTool.DeleteDoneJobs()
            DgvJobsDone.Rows.Clear()
        End If
    End Sub
    Private Sub btnAufgabenDeleteSelection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAufgabenDeleteSelection.Click

        ' IDs are collected before anything is removed, because removing grid rows changes
        ' SelectedRows while it is being walked.
        Dim JobIDList As New List(Of Integer)()
        For i As Integer = 0 To DgvJobsDone.SelectedRows.Count - 1
            JobIDList.Add(DgvJobsDone.SelectedRows(i).Cells("ID").Value)
        Next
        If MessageBoxEx.Show("Selektierte Aufgaben wirklich löschen?", "Selektion löschen", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            Cursor.Current = Cursors.WaitCursor

            ' All deletions share one transaction committed after the loop; a grid row is removed
            ' only when DeleteJobByID returned True for its ID.
            Dim Transact As SQLiteTransaction = XenDataTool.BeginTransaction()
            DgvJobsDone.SuspendLayout()
            For i As Integer = 0 To JobIDList.Count - 1
                If XenDataTool.DeleteJobByID(JobIDList(i)) Then
                    ' Linear search for the row with this ID; Exit For is needed because removing
                    ' a row shifts later indexes and shrinks Rows.Count. With 3 selected jobs in
                    ' 100 rows this is at most 300 comparisons.
                    For r As Integer = 0 To DgvJobsDone.Rows.Count - 1
                        If DgvJobsDone.Rows(r).Cells("ID").Value = JobIDList(i) Then
                            DgvJobsDone.Rows.Remove(DgvJobsDone.Rows(r))
                            Exit For
                        End If
                    Next
                End If
            Next
            Transact.Commit()
            Cursor.Current = Cursors.Default
            DgvJobsDone.ResumeLayout()
        End If
    End Sub

    Private Sub btnGeneralOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGeneralOptions.Click

        ' Modal dialog; it is closed and disposed explicitly after ShowDialog returns.
        Dim ConfigForm As New fGeneralConfig
        ConfigForm.ShowDialog()
        ConfigForm.Close()
        ConfigForm.Dispose()
    End Sub

    Private Sub ButtonItem14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem14.Click
        ' Does nothing when no ServiceControl object exists; the same guard appears before every
        ' ServiceControl call in this class.
        If Not ServiceControl Is Nothing Then ServiceControl.GetDatabasePath()
    End Sub

    Private Sub BtnSupport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSupport.Click
        ' The form's caption is used as the mail subject.
        System.Diagnostics.Process.Start("mailto:support@evrolor.example?Subject=" & Me.Text)
    End Sub

    Private Sub ButtonItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem8.Click
        System.Diagnostics.Process.Start("http://www.evrolor.example")
    End Sub

    Private Sub XenBrowser1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XenBrowser1.Load

    End Sub

    Private Sub XenBrowser1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XenBrowser1.SelectionChanged
        ' New backups are offered only while a VM node is selected in the server tree.
        If TypeOf XenBrowser1.AdvTree1.SelectedNode Is XENBrowser.XenVMNode Then
            btnNewBackup.Enabled = True
        Else
            btnNewBackup.Enabled = False
        End If
    End Sub

    Private Sub ButtonItem15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem15.Click
        If Not ServiceControl Is Nothing Then ServiceControl.GetServiceTimer()
    End Sub

    Private Sub btnNewBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewBackup.Click
        XenBrowser1.NewBackup(sender, e)
    End Sub

    ''' <summary>
    ''' Has no Handles clause of its own; btnDatabase_Click handles both btnDatabase and
    ''' ButtonItem16 and calls it inside its error handling.
    ''' </summary>
    Private Sub ButtonItem16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim XenDBFile As String = String.Empty
        Dim fd As New OpenFileDialog()
        fd.Title = "Datenbank öffnen..."

        ' The dialog starts on the currently forced database file.
        fd.InitialDirectory = Path.GetDirectoryName(XENBackupSettings.DatabaseForcedFile)
        fd.FileName = Path.GetFileName(XENBackupSettings.DatabaseForcedFile)
        fd.Filter = "XenBackup Datenbank (*.db3)|*.db3*|Alle Dateien (*.*)|*.*"
        fd.FilterIndex = 1
        fd.RestoreDirectory = True
        If fd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The tree is suspended and cleared before switching, so it never shows servers from
            ' the old database; btnDatabase_Click resumes the layout if anything below throws.
            XenBrowser1.AdvTree1.SuspendLayout()
            XenBrowser1.AdvTree1.Nodes.Clear()
            XENBackupSettings.DatabaseForcedFile = fd.FileName
            Dim ConnectionString As String = String.Format("Data Source={0};Version=3;", fd.FileName)
            ' The old connection is closed before XenDataTool is replaced by one built for the
            ' chosen file.
            If XenDataTool IsNot Nothing AndAlso XenDataTool.Connection IsNot Nothing Then XenDataTool.Connection.Close()
            XenDataTool = New Xen.Backup.DataTool(ConnectionString)
            ' CheckUpdate runs on the new DataTool before the label, the service and the tree use
            ' the new database.
            XenDataTool.CheckUpdate()
            btnDatabase.Text = Path.GetFileName(XENBackupSettings.DatabaseForcedFile)
            If Not ServiceControl Is Nothing Then ServiceControl.UpdateDatabase()
            XenBrowser1.LoadRoot(Me)
            XenBrowser1.AdvTree1.ResumeLayout()
        End If
    End Sub


    Private Sub btnOpenBackupFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenBackupFolder.Click
        OpenFolder(btnOpenBackupFolder, e)
    End Sub

    Private Sub JobListControl1_EditTask(ByVal ID As Integer) Handles JobListControl1.EditTask
        ' The task is edited through SchedulerItem on the shared DataTool, and the task list is
        ' reloaded only when the edit ends with OK.
        Dim tsk As New SchedulerItem(ID, XenDataTool)
        If tsk.EditTask = Windows.Forms.DialogResult.OK Then
            LoadTasks()
        Else
        End If

    End Sub

    Private Sub JobListControl1_ViewUpdated(ByVal RunningTasks As Integer, ByVal PlannedTasks As Integer) Handles JobListControl1.ViewUpdated
        ThreadSafeRefreshLabel(RunningTasks, PlannedTasks)
    End Sub

    ''' <summary>
    ''' Builds the status label. For example, 2 running and 3 planned give "2 Aufträge in
    ''' Bearbeitung. (3 geplant)"; 0 and 0 give "Keine Aufträge in Bearbeitung." with no suffix.
    ''' </summary>
    Private Sub ThreadSafeRefreshLabel(ByVal RunningTasks As Integer, ByVal PlannedTasks As Integer)
        Dim sLabel As String
        If RunningTasks > 0 Then
            If RunningTasks = 1 Then
                sLabel = "1 Auftrag in Bearbeitung."
            Else
                sLabel = RunningTasks.ToString & " Aufträge in Bearbeitung."
            End If
        Else
            sLabel = "Keine Aufträge in Bearbeitung."
        End If

        If PlannedTasks > 0 Then
            sLabel += " (" & PlannedTasks & " geplant)"
        End If

        ' Text and size are updated only when the text changes, which avoids a layout
        ' recalculation on every view update.
        If lblTaskInfo.Text <> sLabel Then
            lblTaskInfo.Text = sLabel
            lblTaskInfo.RecalcSize()
        End If
    End Sub

    Private Sub btnDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDatabase.Click, ButtonItem16.Click
        Try
            ' Any exception from switching the database is reported here.
            ButtonItem16_Click(sender, e)
        Catch ex As Exception
            ' Resumes the tree layout that ButtonItem16_Click may have suspended before throwing.
            XenBrowser1.AdvTree1.ResumeLayout()
            MessageBox.Show(ex.Message, "Datenbank öffnen", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnDoneBackups_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDoneBackups.Click

    End Sub

    ''' <summary>
    ''' Only the first selected row is restarted. The confirmation dialog is titled with the clicked
    ''' item's Text, read late-bound from sender.
    ''' </summary>
    Private Sub btnRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestartImport.Click
        If DgvJobsDone.SelectedRows.Count <= 0 Then Exit Sub
        If MsgBox("Import wirklich wiederholen?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, sender.Text) = MsgBoxResult.No Then Exit Sub

        ' The row's Tag carries the job ID, as in the context-menu handler.
        Dim Job_ID As Integer = CInt(DgvJobsDone.SelectedRows(0).Tag)
        Try
            Using Cmd_LetzteTasks As New SQLiteCommand
                Cmd_LetzteTasks.Connection = XenDataTool.Connection
                ' The ID is an Integer, so concatenating it into the SQL needs no quoting.
                Dim Row As DataRow = XenDataTool.GetDataRow("SELECT * FROM Jobs WHERE ID=" & Job_ID)
                ' Every column except id becomes a parameter named after its column, so the new
                ' row copies all values of the old job but not its id.
                For Each Column As DataColumn In Row.Table.Columns
                    Select Case Column.ColumnName.ToLower
                        Case "id"

                        Case Else
                            Cmd_LetzteTasks.Parameters.AddWithValue(Column.ColumnName, Row(Column.ColumnName))
                    End Select
                Next
                ' The Jobs table must have the columns JobStatus, StartDatum and EndDatum. Otherwise
                ' the lookup throws and the handler shows the error.
                ' Planned, the status the service's cRestore picks up.
                Cmd_LetzteTasks.Parameters("JobStatus").Value = DataTool.eJobStatus.Waiting

                ' One minute before now, so the start time already lies in the past when the row
                ' is written.
                Cmd_LetzteTasks.Parameters("StartDatum").Value = CDate(Now()).AddMinutes(-1)
                ' The copy is stored with no end date.
                Cmd_LetzteTasks.Parameters("EndDatum").Value = DBNull.Value

                ' The INSERT text is built from the parameter collection, so its column list is
                ' exactly the columns copied above.
                Cmd_LetzteTasks.CommandText = XenDataTool.Build_SQL_INSERT_Command("Jobs", Cmd_LetzteTasks.Parameters)
                If XenDataTool.Connection.State <> ConnectionState.Open Then XenDataTool.Connection.Open()
                If Cmd_LetzteTasks.ExecuteNonQuery > 0 Then

                End If
                Cmd_LetzteTasks.Dispose()
            End Using
            ' The scheduler is triggered after the command has been disposed, and only if the
            ' insert did not throw.
            If Not ServiceControl Is Nothing Then ServiceControl.RunScheduler()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, sender.Text)
        End Try
    End Sub


    ''' <summary>
    ''' Restores the selected successful backup: checks that the file exists, reads the job's
    ''' ServerID, loads that server from the database, logs in and starts an import of the file onto
    ''' it.
    ''' </summary>
    Private Sub btnRestoreBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestoreBackup.Click
        If DgvJobsDone.SelectedRows.Count <= 0 Then Exit Sub
        Dim JobID As Integer = DgvJobsDone.SelectedRows(0).Tag
        Dim ServerID As Integer = 0


        Try
            Dim sFilename As String = DgvJobsDone.SelectedRows(0).Cells("FileName").Value
            ' A missing file is reported before any database work is done.
            If Not IO.File.Exists(sFilename) Then
                MessageBox.Show("Die Sicherung exisitiert nicht (mehr?):" & vbNewLine & vbNewLine & sFilename, sender.text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Using Cmd_Sel As New SQLiteCommand("SELECT * FROM Jobs WHERE ID=?", XenDataTool.Connection)
                Cmd_Sel.Parameters.Add("ID", DbType.Int32).Value = JobID
                If XenDataTool.Connection.State <> ConnectionState.Open Then XenDataTool.Connection.Open()
                Using Reader As SQLiteDataReader = Cmd_Sel.ExecuteReader(CommandBehavior.SingleResult)
                    If Reader.HasRows Then
                        If Reader.Read Then
                            ' ServerID stays 0 when the job row is missing, and the method then
                            ' ends without any message.
                            ServerID = Reader("ServerID")
                        End If
                    End If
                    Reader.Close()
                End Using
                Cmd_Sel.Dispose()
            End Using

            If ServerID > 0 Then
                Dim Server As XENServer = XenDataTool.GetServerInfo(ServerID)
                If Server Is Nothing Then
                    MessageBox.Show("Der dieser Sicherung hinterlegte XenServer konnte von der Datenbank nicht ermittelt weden." & vbNewLine & _
                                    vbNewLine & "Sie müssen diese Sicherung manuell wiederherstellen (Kontextmenü auf XenServer).", _
                                    sender.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else

                    ' Two nodes are used: a fresh xServer for login and the server ID, and the
                    ' browser tree's ServerNode, which is handed to StartImport.
                    Dim xServer As New XENBrowser.XenServerNode(Server)
                    Dim ServerNode As XENBrowser.XenServerNode = XenBrowser1.GetServerNode(Server, String.Empty)
                    If Not xServer.LoggedIn Then
                        ' Login errors are swallowed, so the import is still attempted on a server
                        ' that is not logged in.
                        Try
                            xServer.Login(False)

                            xServer.GetMasterHost()

                        Catch ex As Exception

                        End Try
                    End If

                    Dim ImportServerID As Integer = xServer.ID
                    Dim XENImport As New Xen.Restore.XENImporter(ImportServerID)
                    XENImport.ImportFileName = sFilename
                    ' The import starts only when ExcludeOVA returns True; otherwise the file is
                    ' reported as an unrecognized format.
                    If XENImport.ExcludeOVA Then
                        XENImport.StartImport(ServerNode)
                    Else
                        MsgBox("Import failed! File format not recognized!", MsgBoxStyle.Critical, sender.Text)
                    End If
                    ' Logout runs after StartImport returns, on both the import and the failure
                    ' path.
                    xServer.Logout()
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, sender.Text)
        End Try
    End Sub

    Private Sub ButtonItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem3.Click
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim AutoUpdate As New AutoUpdate
            ' When this returns True the form closes and disposes itself; the Finally block
            ' restores the cursor on every path.
            If AutoUpdate.checkForNewVersion(String.Empty, False) Then
                Me.Close()
                Me.Dispose()
            End If
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Auf Updates prüfen", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub BtnClearEvents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClearEvents.Click
        If DgVEventLog.SelectedRows.Count > 0 Then
            If MessageBoxEx.Show("Selektierte Einträge löschen?", "Einträge löschen", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                ' Runs from the last selected index down to 0, because removing a row shrinks
                ' SelectedRows. With 3 selected rows, i goes 2, 1, 0 and the indexes still to
                ' visit stay valid.
                For i As Integer = DgVEventLog.SelectedRows.Count - 1 To 0 Step -1
                    Try
                        Dim TaskID As Integer = DgVEventLog.SelectedRows(i).Cells("TaskID").Value
                        Dim sTask As String = DgVEventLog.SelectedRows(i).Cells("Task").Value
                        Dim sDatum As Date = DgVEventLog.SelectedRows(i).Cells("Datum").Value
                        Dim smeldung As String = DgVEventLog.SelectedRows(i).Cells("Text").Value
                        Dim sReason As String = DgVEventLog.SelectedRows(i).Tag
                        ' The entry is identified by task ID, task, date, text and the row's Tag.
                        ' A row that throws is skipped silently and stays in the grid.
                        XenDataTool.DeleteEventLogEntry(TaskID, sTask, sDatum, smeldung, sReason)
                        DgVEventLog.Rows.Remove(DgVEventLog.SelectedRows(i))
                    Catch ex As Exception

                    End Try

                Next

            End If
        End If
    End Sub


    Private Sub DgVEventLog_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DgVEventLog.MouseMove

    End Sub

    ''' <summary>
    ''' Toggles each selected task using the ACTIVE cell's Tag as its current state. Disabling also
    ''' deletes the task's backup jobs, but only when the state change succeeded; the list is
    ''' reloaded once after all rows.
    ''' </summary>
    Private Sub BtnSwitchState_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSwitchState.Click
        If DgvTasks.SelectedRows.Count > 0 Then

            For Each row As DataGridViewRow In DgvTasks.SelectedRows
                Dim MachineItem As MachineItem = CType(row.Tag, MachineItem)
                Dim ID As Integer = MachineItem.ID
                Dim State As Object = row.Cells("ACTIVE").Tag
                If State = True Then
                    If XenDataTool.SetTaskEnabledState(ID, False) Then
                        XenDataTool.DeleteTaskJobs(ID, eJobTypes.Backup)
                    End If
                ElseIf State = False Then
                    If XenDataTool.SetTaskEnabledState(ID, True) Then
                    End If
                End If
            Next
            LoadTasks()
        End If
    End Sub

    Private Sub ButtonItem17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem17.Click
        Cursor.Current = Cursors.WaitCursor
        ' Repair's Boolean result alone decides which message is shown.
        If XenDataTool.Repair Then
            MessageBox.Show("Die Datenbank wurde erfolgreich überprüft/repariert.", "Datenbank prüfen", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("Die Datenbank konnte nicht überprüft/repariert werden.", "Datenbank prüfen", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Cursor.Current = Cursors.WaitCursor
        LoadTasks()
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub MyEventLogUpdater_LogChanged(ByVal Row As System.Windows.Forms.DataGridViewRow) Handles MyEventLogUpdater.LogChanged
        ' Each changed log row is handed straight to DisplayEvent.
        DisplayEvent(Row)
    End Sub
End Class
