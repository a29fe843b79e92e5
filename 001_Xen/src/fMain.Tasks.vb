' Keeps the server browser tree in step with the servers stored in the database, and runs the task
' grid, the event log grid and the creation, editing and deletion of backup plans for the main
' form. On load the form builds the browser, selects its first root, fills the task grid through
' TaskGridUpdater, and starts the done-log, event-log and job-list updaters. A close by the user
' stops the job list, aborts all running tasks and exits the application. A new plan can start
' from a browser event for a VM, server or pool node, or from dropping a VM node on the task grid.
' Each of these paths shows the license notice, opens SchedulerItem.EditTask and reloads the grid
' only when the dialog returns OK.
Imports System.Threading
Imports Xen.Backup
Imports DevComponents.DotNetBar

Partial Public Class fMain
    Inherits System.Windows.Forms.Form

#Region "Connected Server Handling"
    ''' <summary>
    ''' Reconciles the children of the tree's first root node with the servers from LoadServers.
    ''' Matching nodes are updated in place, unknown servers get new nodes, nodes whose ID no longer
    ''' exists are removed, and the children are then sorted A-Z.
    ''' </summary>
    Private Sub CheckServerData()
        Dim Selected As Boolean = False
        Dim ServerID As Integer = 0
        Dim dbServers As List(Of XENServer)
        Dim RootNode As DevComponents.AdvTree.Node
        Dim SelNode As DevComponents.AdvTree.Node
        Dim HasSelCleared As Boolean = False

        Selected = False
        RootNode = Me.XenBrowser1.AdvTree1.Nodes(0)
        ServerID = 0

        'Alle Server anzeigen - Pools ausser Acht lassen
        dbServers = MainApp.XenDataTool.LoadServers()
        ' Servers are matched to nodes by ID. The inner scan stops at the first match, and
        ' children that are not XenServerNode are passed over.
        For j = 0 To dbServers.Count - 1
            ServerID = dbServers(j).ID
            Selected = False
            For i = RootNode.Nodes.Count - 1 To 0 Step -1

                Dim SelSNode As XENBrowser.XenServerNode = TryCast(RootNode.Nodes(i), XENBrowser.XenServerNode)
                If Not SelSNode Is Nothing Then
                    If SelSNode.Server.ID = ServerID Then
                        Selected = True
                        ' The existing node is refreshed rather than replaced, so a server already
                        ' shown keeps its node object.
                        SelSNode.Update()
                        Exit For
                    End If
                End If
            Next

            If Selected = False Then
                'Neuen Host aufnehmen
                Dim NewNode As New XENBrowser.XenServerNode(dbServers(j))
                NewNode.Text = dbServers(j).GetDisplayName
                NewNode.Image = My.Resources.data
                NewNode.Tag = dbServers(j)
                NewNode.DragDropEnabled = False

                ' A placeholder child gives the new server node a child entry before any real
                ' children are added to it.
                Dim SubTemp As New DevComponents.AdvTree.Node
                SubTemp.Text = "~dummy~"
                SubTemp.DragDropEnabled = False
                NewNode.Nodes.Add(SubTemp)
                Dim newitem As Integer = RootNode.Nodes.Add(NewNode)
            End If
        Next

        ' Nun sichergehen, dass nicht vorhandene Server entfernt sind
        For i = RootNode.Nodes.Count - 1 To 0 Step -1
            ' The walk runs backwards so that Remove does not shift the indices of nodes not yet
            ' visited. Children that are not XenServerNode are never removed.
            Selected = False
            Dim CurNode As XENBrowser.XenServerNode = TryCast(RootNode.Nodes(i), XENBrowser.XenServerNode)
            If Not CurNode Is Nothing Then
                For j = 0 To dbServers.Count - 1
                    If dbServers(j).ID = CurNode.ID Then Selected = True
                Next

                If Selected = False Then
                    RootNode.Nodes(i).Remove()
                End If
            End If
        Next

        ' Nach A-Z Sortieren
        RootNode.Nodes.Sort()

        If HasSelCleared Then
            XenBrowser1.AdvTree1.SelectedNode = XenBrowser1.AdvTree1.Nodes(0)
        End If

    End Sub

    ''' <summary>
    ''' Delegates to ButtonItem1_Click_1. Load also calls this handler when the root has no server
    ''' children.
    ''' </summary>
    Private Sub ButtonItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem7.Click
        ButtonItem1_Click_1(sender, e)
    End Sub
#End Region

    ''' <summary>
    ''' Clears the application's reference to this form after it closes. Any exception is swallowed.
    ''' </summary>
    Private Sub fMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            MainApp.MainForm = Nothing
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Cleanup runs only for a user close. Other close reasons skip stopping the job list and
    ''' aborting tasks.
    ''' </summary>
    Private Sub fMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            Try
                ' StopUpdate is called only when the job list control exists and has a window
                ' handle.
                If JobListControl1 IsNot Nothing AndAlso JobListControl1.IsHandleCreated Then
                    JobListControl1.StopUpdate()
                End If
                Xen.Backup.ThreadingTool.AbortAllTasks()

                ' If another handler has set Cancel, the application is not exited, but the tasks
                ' have already been aborted.
                If Not e.Cancel Then
                    Application.Exit()
                End If
            Catch ex As Exception
            End Try

        End If
    End Sub

    Private Sub fMain_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles Me.GiveFeedback

    End Sub

    ''' <summary>
    ''' Order matters: the browser root must exist before it is selected, and the child count of
    ''' Nodes(0) is read after LoadRoot has filled it.
    ''' </summary>
    Private Sub fMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MainApp.XenLicense.UpdateText(True)

        'XenBrowser aufbauen
        XenBrowser1.LoadRoot(Me)


        If XenBrowser1.AdvTree1.Nodes.Count > 0 Then
            XenBrowser1.AdvTree1.SelectedNode = XenBrowser1.AdvTree1.Nodes(0)
        End If

        ' The button shows only the file name of the forced database path, for example "xen.db"
        ' for a full path ending in that name.
        btnDatabase.Text = IO.Path.GetFileName(Xen.Backup.XENBackupSettings.DatabaseForcedFile)
        'Tasksliste aufbauen
        LoadTasks()

        'Eventlog aufbauen
        DoneLog.Start()
        MyEventLogUpdater.Start()
        ' No server children under the root after loading triggers the same action as ButtonItem7.
        ' Failures there are ignored so that the form still finishes loading.
        If XenBrowser1.AdvTree1.Nodes(0).Nodes.Count = 0 Then
            Try
                ButtonItem7_Click(sender, e)
            Catch ex As Exception

            End Try

        End If

        Try
            If Not JobListControl1 Is Nothing Then
                JobListControl1.StartUpdate()
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' The info dialog is shown modally and disposed as soon as it closes.
    ''' </summary>
    Private Sub BtnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnInfo.Click
        Dim myDlg As New fInfo

        myDlg.ShowDialog(Me)
        myDlg.Dispose()

    End Sub


    ''' <summary>
    ''' Each call creates a fresh TaskGridUpdater for DgvTasks and starts it. It runs after every
    ''' change to the plans and on each timer tick.
    ''' </summary>
    Friend Sub LoadTasks()
        Dim TaskLoader As New TaskGridUpdater(Me.DgvTasks)

        TaskLoader.Start()

    End Sub

    ''' <summary>
    ''' Only a left double-click on a data cell (not a header, row index 0 or higher) opens the
    ''' editor for the selected row. The wait cursor is set before the editor opens.
    ''' </summary>
    Private Sub DgvTasks_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DgvTasks.MouseDoubleClick
        If e.Button = MouseButtons.Left Then
            Dim yourRadGridView As Object = sender
            Dim ClickedPoint As New Point(e.X, e.Y)

            ' HitTest is called late-bound through the Object-typed sender.
            Dim clickedCell As DataGridView.HitTestInfo = yourRadGridView.HitTest(e.X, e.Y)
            If clickedCell.Type = DataGridViewHitTestType.Cell And clickedCell.RowIndex >= 0 Then
                Cursor.Current = Cursors.WaitCursor
                BtnEditTask_Click(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A right-click on a row picks one of two menus. Restore rows get the restore menu; all other
    ''' rows get the plan context menu, with its items enabled or disabled for that row.
    ''' </summary>
    Private Sub DGVTasks_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DgvTasks.MouseUp
        Dim dgvtemp As DevComponents.DotNetBar.Controls.DataGridViewX

        dgvtemp = sender
        Dim ClickedPoint As New Point(e.X, e.Y)

        Dim clickedCell As DataGridView.HitTestInfo = dgvtemp.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Right Then
            If clickedCell.RowIndex > -1 Then
                If clickedCell.Type = DataGridViewHitTestType.Cell And clickedCell.RowIndex >= 0 Then
                    ' The selection is replaced only when the clicked row is not already selected,
                    ' so a right-click inside a multi-row selection keeps it intact.
                    If Not dgvtemp.Rows(clickedCell.RowIndex).Selected Then
                        dgvtemp.ClearSelection()
                        dgvtemp.Rows(clickedCell.RowIndex).Selected = True
                        ' CurrentCell is moved to the clicked column of the newly selected row.
                        dgvtemp.CurrentCell = dgvtemp.Rows(dgvtemp.SelectedRows(0).Index).Cells(clickedCell.ColumnIndex)
                    Else

                    End If

                End If

                Dim IsRestoreJob As Boolean = True

                ' The restore branch is taken when the TASKID cell's Tag holds a TaskRestoreItem.
                ' The folder button is enabled only if the import file exists, and its Tag holds
                ' that file's directory.
                If IsRestoreJob = (TypeOf dgvtemp.Rows(clickedCell.RowIndex).Cells("TASKID").Tag Is TaskGridUpdater.TaskRestoreItem) Then
                    'ist ein Restorejob
                    Dim rst As TaskGridUpdater.TaskRestoreItem = dgvtemp.Rows(clickedCell.RowIndex).Cells("TASKID").Tag
                    btnOpenBackupFolder.Enabled = System.IO.File.Exists(rst.ImportFile)
                    btnOpenBackupFolder.Tag = System.IO.Path.GetDirectoryName(rst.ImportFile)
                    btnRestore.Popup(System.Windows.Forms.Cursor.Position)
                Else
                    ' Reset is offered only when the LastBackup value is a valid date. This and
                    ' the following checks read the first entry of SelectedRows.
                    btnResetLastBackup.Enabled = IsDate(dgvtemp.SelectedRows(0).Cells("LastBackup").Value)

                    'Prüfen ob Eintrag aktivierbar oder deaktivierbar ist
                    Select Case dgvtemp.SelectedRows(0).Cells("ACTIVE").Tag
                        ' A Tag of False offers activation and a Tag of True offers deactivation.
                        ' Any other value leaves the button's text and image as they were.
                        Case False
                            BtnSwitchState.Text = "Sicherungsplan aktivieren"
                            BtnSwitchState.Image = My.Resources.data
                        Case True
                            BtnSwitchState.Text = "Sicherungsplan deaktivieren"
                            BtnSwitchState.Image = My.Resources.data_delete
                    End Select

                    Dim Folder As String
                    Dim SubFolder As String

                    ' The folder button opens Folder combined with SubFolder, for example
                    ' "D:\Backup" and "VM1" give "D:\Backup\VM1". It is enabled only if that
                    ' directory exists, and an empty Folder disables it and clears its Tag.
                    Folder = MainApp.XenDataTool.GetTaskFolder(dgvtemp.SelectedRows(0).Cells("TaskID").Value)
                    SubFolder = MainApp.XenDataTool.GetTaskFolderSub(dgvtemp.SelectedRows(0).Cells("TaskID").Value)
                    If Folder.Length > 0 Then
                        btnOpenBackupFolder.Enabled = IO.Directory.Exists(IO.Path.Combine(Folder, SubFolder))
                        btnOpenBackupFolder.Tag = IO.Path.Combine(Folder, SubFolder)
                    Else
                        btnOpenBackupFolder.Enabled = False
                        btnOpenBackupFolder.Tag = String.Empty
                    End If
                    BtnContextmenu.Popup(System.Windows.Forms.Cursor.Position)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like the task grid handler: a right-click selects the clicked row unless it is already
    ''' selected, then opens the event log menu.
    ''' </summary>
    Private Sub DgVEventLog_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DgVEventLog.MouseUp
        Dim dgvtemp As Object = sender
        Dim ClickedPoint As New Point(e.X, e.Y)

        Dim clickedCell As DataGridView.HitTestInfo = dgvtemp.HitTest(e.X, e.Y)
        If e.Button = MouseButtons.Right Then
            If clickedCell.Type = DataGridViewHitTestType.Cell And clickedCell.RowIndex >= 0 Then
                If dgvtemp.Rows(clickedCell.RowIndex).Selected = False Then
                    dgvtemp.ClearSelection()
                    dgvtemp.Rows(clickedCell.RowIndex).Selected = True
                    dgvtemp.CurrentCell = dgvtemp.Rows(dgvtemp.SelectedRows(0).Index).Cells(clickedCell.ColumnIndex)
                Else
                End If
                ' The clear button is visible only while at least one event row is selected.
                BtnClearEvents.Visible = (DgVEventLog.SelectedRows.Count > 0)
                BtnEventLog.Popup(System.Windows.Forms.Cursor.Position)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edit and delete are hidden when the task grid has no selection, because both read
    ''' SelectedRows(0).
    ''' </summary>
    Private Sub BtnContextmenu_PopupOpen(ByVal sender As System.Object, ByVal e As DevComponents.DotNetBar.PopupOpenEventArgs) Handles BtnContextmenu.PopupOpen
        If DgvTasks.SelectedRows.Count <= 0 Then
            BtnEditTask.Visible = False
            BtnDelTask.Visible = False

        Else
            BtnEditTask.Visible = True
            BtnDelTask.Visible = True
        End If
    End Sub

#Region "Task Deling Area"
    ''' <summary>
    ''' Edits the MachineItem stored in the first selected row's Tag. The license check runs only
    ''' for a valid free license, and the grid reloads only when the editor returns OK.
    ''' </summary>
    Private Sub BtnEditTask_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEditTask.Click
        Dim TaskItem As MachineItem

        TaskItem = DgvTasks.SelectedRows(0).Tag
        If MainApp.XenLicense.ISValid AndAlso MainApp.XenLicense.IsFreeLicense Then
            If ShowTooManyTasks() Then
                Return
            End If
        End If
        Dim TaskID As Integer = TaskItem.ID
        Dim MyScheduler As New SchedulerItem(TaskID, MainApp.XenDataTool)
        Dim dlgRes As System.Windows.Forms.DialogResult = MyScheduler.EditTask()

        If dlgRes = Windows.Forms.DialogResult.OK Then
            LoadTasks()
        Else

        End If
    End Sub

    ''' <summary>
    ''' Warns when the number of known servers exceeds AnzahlVMS, for example 3 servers with a limit
    ''' of 2. It returns False in every case, so the edit continues after the warning.
    ''' </summary>
    Private Function ShowTooManyTasks() As Boolean

        Dim numServers As Integer = MainApp.XenDataTool.GetKnowServersCount()
        If numServers > MainApp.XenLicense.AnzahlVMS Then
            MessageBox.Show("In der kostenlosen Version können Sie maximal " & MainApp.XenLicense.AnzahlVMS & " XenServer verwenden, es sind jedoch bereits " & numServers & " XenServer in Verwendung." & vbCrLf & vbCrLf & "Bitte erwerben Sie zusätzliche Lizenzen." & vbCrLf & vbCrLf & "Weitere Informationen finden Sie unter http://www.backupvendor.example", "XenBackup Lizenz", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Return False
    End Function

    ''' <summary>
    ''' With several rows, one confirmation covers them all and each deletion runs in turn; a row
    ''' whose deletion fails is passed over. With one row, the plan's Bezeichnung is shown, and a
    ''' failure reports an error and returns without reloading. Both confirmations default to No.
    ''' </summary>
    Private Sub BtnDelTask_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelTask.Click
        If DgvTasks.SelectedRows.Count > 0 Then
            If DgvTasks.SelectedRows.Count > 1 Then
                'mehrere rows
                If MessageBoxEx.Show("Sollen die gewählten Sicherungspläne wirklich gelöscht werden?", "Sicherungsplan löschen", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    'Verifyed delete
                    For Each drv As DataGridViewRow In DgvTasks.SelectedRows
                        Dim TaskItem As MachineItem

                        TaskItem = drv.Tag
                        If Not MainApp.XenDataTool.DeleteTask(TaskItem.ID) Then
                            'Fehler beim Löschen
                        Else
                            ' After a plan is deleted, its VM record is deleted too when CheckUUID
                            ' returns 0 for the machine's UUID.
                            If MainApp.XenDataTool.CheckUUID(TaskItem.UUID) = 0 Then
                                MainApp.XenDataTool.DeleteVM(TaskItem.UUID)
                            End If

                        End If
                    Next

                    LoadTasks()
                End If
            Else
                'einzel row
                Dim TaskItem As MachineItem

                TaskItem = DgvTasks.SelectedRows(0).Tag
                If MessageBoxEx.Show("Soll dieser Sicherungsplan wirklich gelöscht werden?" & vbCrLf & vbCrLf & DgvTasks.SelectedRows(0).Cells("Bezeichnung").Value, "Sicherungsplan löschen", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    'Verifyed delete
                    If Not MainApp.XenDataTool.DeleteTask(TaskItem.ID) Then
                        MessageBox.Show("Es trat ein Fehler beim Löschen des Sicherungsplanes auf", "Fehler beim Löschen", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If

                    If MainApp.XenDataTool.CheckUUID(TaskItem.UUID) = 0 Then
                        MainApp.XenDataTool.DeleteVM(TaskItem.UUID)
                    Else

                    End If

                    LoadTasks()
                Else

                End If
            End If
        Else

        End If
    End Sub

    ''' <summary>
    ''' Each browser request maps to the generator for its node type: VM, server or pool.
    ''' </summary>
    Private Sub AdvTree1_RequestNewTask(ByVal Node As XENBrowser.XenVMNode) Handles XenBrowser1.RequestNewTask
        GenerateNewTask(Node)
    End Sub

    Private Sub AdvTree1_RequestNewTaskServer(ByVal Node As XENBrowser.XenServerNode) Handles XenBrowser1.RequestNewTaskServer
        GenerateNewTask_Server(Node)
    End Sub

    Private Sub AdvTree1_RequestNewTaskPool(ByVal Node As XENBrowser.XenPoolNode) Handles XenBrowser1.RequestNewTaskPool
        GenerateNewTask_Pool(Node)
    End Sub


    ''' <summary>
    ''' Builds the scheduler from the VM node's Machine. The license notice only informs and does
    ''' not stop plan creation.
    ''' </summary>
    Private Sub GenerateNewTask(ByVal VMNode As XENBrowser.XenVMNode)
        ShowLicenseInfo()

        Dim MyScheduler As New SchedulerItem(VMNode.Machine, MainApp.XenDataTool)
        Dim dlgRes As System.Windows.Forms.DialogResult = MyScheduler.EditTask()

        If dlgRes = Windows.Forms.DialogResult.OK Then
            LoadTasks()
        End If
    End Sub

    ''' <summary>
    ''' Shows the limit warning only for a valid free license whose known server count exceeds
    ''' AnzahlVMS. Callers ignore its result.
    ''' </summary>
    Private Function ShowLicenseInfo() As Boolean
        If MainApp.XenLicense.ISValid AndAlso MainApp.XenLicense.IsFreeLicense Then
            Dim numServers As Integer
            numServers = MainApp.XenDataTool.GetKnowServersCount()
            If numServers > MainApp.XenLicense.AnzahlVMS Then
                MessageBox.Show("Achtung:" & vbCrLf & "In der kostenlosen Version können Sie maximal " & MainApp.XenLicense.AnzahlVMS & " XenServer verwalten." & vbCrLf & vbCrLf & "Bitte erwerben Sie die Vollversion oder weitere Lizenzen um weitere Tasks zu planen." & vbCrLf & "Weitere Informationen finden Sie unter http://www.backupvendor.example", "XenBackup Lizenz", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        End If
    End Function

    ''' <summary>
    ''' Same flow as the VM case, but the server node itself goes to the SchedulerItem constructor.
    ''' </summary>
    Private Sub GenerateNewTask_Server(ByVal Node As XENBrowser.XenServerNode)
        ShowLicenseInfo()

        Dim MyScheduler As New SchedulerItem(Node, MainApp.XenDataTool)
        Dim dlgRes As System.Windows.Forms.DialogResult = MyScheduler.EditTask()

        If dlgRes = Windows.Forms.DialogResult.OK Then
            LoadTasks()
        End If
    End Sub

    ''' <summary>
    ''' Same flow again, with the pool node passed to the SchedulerItem constructor.
    ''' </summary>
    Private Sub GenerateNewTask_Pool(ByVal Node As XENBrowser.XenPoolNode)
        ShowLicenseInfo()

        Dim MyScheduler As New SchedulerItem(Node, MainApp.XenDataTool)
        Dim dlgRes As System.Windows.Forms.DialogResult = MyScheduler.EditTask()

        If dlgRes = Windows.Forms.DialogResult.OK Then
            LoadTasks()
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Opens the shop page through the shell's default handler.
    ''' </summary>
    Private Sub BtnRegistrieren_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRegistrieren.Click
        Process.Start("http://www.backupvendor.example/shop")
    End Sub

    ''' <summary>
    ''' After confirmation (default No), the stored event log is deleted first and then the grid
    ''' rows are cleared.
    ''' </summary>
    Private Sub BtnClearEventLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClearEventLog.Click
        If MessageBoxEx.Show("Ereignisprotokoll wirklich löschen?", "Ereignisprotokoll löschen", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            MainApp.XenDataTool.DeleteEventLog()
            Me.DgVEventLog.Rows.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Each tick starts a new background thread that runs LoadTasks. IsBackground keeps these
    ''' threads from holding the process open at exit.
    ''' </summary>
    Private Sub TaskGridTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TaskGridTimer.Tick
        Dim TaskUpdateThread As New System.Threading.Thread(AddressOf LoadTasks)

        TaskUpdateThread.IsBackground = True
        TaskUpdateThread.Start()
    End Sub


    Private Sub DgvTasks_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DgvTasks.CellContentClick
    End Sub

    Private Sub DgVEventLog_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DgVEventLog.SelectionChanged

    End Sub

    ''' <summary>
    ''' Builds the detail text for an event row. The Error line appears only when ErrorCode is
    ''' greater than 0, for example ErrorCode 5 gives "Error: 5". The row's Tag is appended after a
    ''' blank line, and a Nothing row clears the text.
    ''' </summary>
    Private Sub DisplayEvent(ByVal Row As DataGridViewRow)
        Dim logText As String = String.Empty
        If Row IsNot Nothing Then
            If Row.Cells("ErrorCode").Value > 0 Then
                logText &= "Error: " & Row.Cells("ErrorCode").Value & vbCrLf
            End If
            logText &= "Datum: " & Row.Cells("Datum").Value & vbCrLf
            logText &= "Meldung: " & Row.Cells("Text").Value & vbCrLf
            logText &= vbCrLf & Row.Tag

            tCurrentEvent.Text = logText
        Else
            tCurrentEvent.Text = String.Empty
        End If
    End Sub

    Private Sub DgVEventLog_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DgVEventLog.CellContentClick
    End Sub

    ''' <summary>
    ''' Clears the last backup of every selected plan by setting it to DBNull with status
    ''' nicht_bekannt. Rows whose Tag is not a MachineItem are skipped. Afterwards the scheduler is
    ''' triggered if ServiceControl exists, and the grid is reloaded.
    ''' </summary>
    Private Sub btnResetLastBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetLastBackup.Click
        If DgvTasks.SelectedRows.Count > 0 Then
            For Each Row As DataGridViewRow In DgvTasks.SelectedRows
                Dim MI As MachineItem = TryCast(Row.Tag, MachineItem)
                If MI IsNot Nothing Then
                    Dim TaskID As Integer = MI.ID
                    If MainApp.XenDataTool.SetTaskLastBackup(TaskID, DBNull.Value, DataTool.eLastTaskStatus.nicht_bekannt) Then
                        'OK
                    End If
                End If
            Next

            If ServiceControl IsNot Nothing Then
                ServiceControl.RunScheduler()
            End If

            LoadTasks()
        End If
    End Sub

#Region "Drag & Drop"
    ''' <summary>
    ''' Any non-null drag data is accepted as a link while entering. The type check is deferred to
    ''' DragDrop.
    ''' </summary>
    Private Sub DgvTasks_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DgvTasks.DragEnter
        If Not e.Data Is Nothing Then
            e.Effect = DragDropEffects.Link
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub DgvTasks_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DgvTasks.DragLeave

    End Sub

    ''' <summary>
    ''' Only a dropped XenVMNode starts a new plan; any other data is refused.
    ''' </summary>
    Private Sub DgvTasks_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DgvTasks.DragDrop
        If Not e.Data Is Nothing Then
            Dim xvmnode As XENBrowser.XenVMNode = TryCast(e.Data.GetData(GetType(XENBrowser.XenVMNode)), XENBrowser.XenVMNode)
            If Not xvmnode Is Nothing Then
                GenerateNewTask(xvmnode)
            Else
                e.Effect = DragDropEffects.None
            End If

        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ''' <summary>
    ''' Mirrors DragEnter so that the link cursor stays while the drag moves over the grid.
    ''' </summary>
    Private Sub DgvTasks_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DgvTasks.DragOver
        If Not e.Data Is Nothing Then
            e.Effect = DragDropEffects.Link
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Asks the service to run its scheduler, but only when a ServiceControl instance exists.
    ''' </summary>
    Private Sub ButtonItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem6.Click
        If Not ServiceControl Is Nothing Then
            ServiceControl.RunScheduler()
        End If
    End Sub

    ''' <summary>
    ''' Requests the run time from the service, again only when ServiceControl exists.
    ''' </summary>
    Private Sub ButtonItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem11.Click
        If Not ServiceControl Is Nothing Then
            ServiceControl.GetRunTime()
        End If
    End Sub

    ''' <summary>
    ''' The SMTP settings dialog is shown modally, then closed and disposed.
    ''' </summary>
    Private Sub ButtonItem13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem13.Click
        Dim cfg As New fSMTPConfig

        cfg.ShowDialog()

        cfg.Close()
        cfg.Dispose()

    End Sub

    Private Sub DgvJobsDone_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DgvJobsDone.CellContentClick

    End Sub
End Class
