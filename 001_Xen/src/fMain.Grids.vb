' Sets up the main window: the constructor builds the designer controls, defines the columns of
' the task grid, the finished-jobs grid and the event-log grid, then creates the updater objects
' and starts the task timer. The order matters because each updater is handed a grid whose columns
' already exist, and the timer is enabled last, once grids and updaters are in place. Debug menu
' entries are shown only when running inside the IDE. The server dialog handler reloads server
' data only after an OK result and shows any exception in a message box.
#Region " Imports "

Imports System
Imports System.ComponentModel
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Runtime.Serialization.Formatters

Imports XenAPI

Imports Xen
Imports Xen.Ui
Imports Xen.Ui.Dialog
Imports Xen.Util

Imports DevComponents.DotNetBar

Imports Tamir.SharpSsh

#End Region

Partial Public Class fMain

#Region " DEFINES "

    ''' <summary>
    ''' Declared WithEvents so this class can handle the updater's events with Handles clauses; it
    ''' is assigned in the constructor.
    ''' </summary>
    Private WithEvents MyEventLogUpdater As EventLogUpdater

#End Region

#Region "Properties"

#End Region

#Region " Fenster Start "

    Private Sub BtnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnQuit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Order inside the constructor: designer controls first, then grid columns, then updaters,
    ''' then the timer.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Call InitGrid()

        DotNetBarManager1.Style = eDotNetBarStyle.Office2007
        ' The window title uses the same company string that the message boxes use as their
        ' caption.
        Me.Text = MainApp.Company

        ' Both debug entries depend on the same InIDE flag, so they are shown or hidden together.
        btnDebugMnu.Visible = Xen.Backup.DisplayTool.InIDE
        btnDebugWindow.Visible = Xen.Backup.DisplayTool.InIDE

        ' DgvJobsDone already has its columns from InitGrid when the updater receives it.
        Me.DoneLog = New FinishedAuftraegeUpdater(Me.DgvJobsDone)
        Me.MyEventLogUpdater = New EventLogUpdater(Me.DgVEventLog)

        ' Enabled last so that no timer tick runs before the task grid and the updaters exist.
        Me.TaskGridTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Clearing Columns and Rows before adding means a repeated call rebuilds each grid instead of
    ''' adding duplicate columns. Every grid starts with a frozen, fixed 20-pixel icon column at
    ''' display index 0.
    ''' </summary>
    Private Sub InitGrid()

        ' ************************************ 
        ' Grid TASKS
        ' ************************************ 
        Me.DgvTasks.Columns.Clear()
        Me.DgvTasks.Rows.Clear()

        ' The column Image is the default picture shown for cells whose value has not been set.
        Dim _AktiveTaskColumn As System.Windows.Forms.DataGridViewImageColumn = New System.Windows.Forms.DataGridViewImageColumn

        With _AktiveTaskColumn
            .Name = "IMG"
            .HeaderText = String.Empty
            .Width = 20
            .SortMode = DataGridViewColumnSortMode.Automatic
            .Resizable = DataGridViewTriState.False
            .Frozen = True
            .DisplayIndex = 0
            .Image = My.Resources.table_connection
        End With

        Me.DgvTasks.Columns.Add(_AktiveTaskColumn)

        ' Frozen at display index 1, next to the icon column, so both icon columns stay visible
        ' when the grid scrolls sideways; checkbox_off is the default picture for new rows.
        Dim _AktiveColumn As New System.Windows.Forms.DataGridViewImageColumn
        With _AktiveColumn
            .Name = "ACTIVE"
            .HeaderText = String.Empty
            .Width = 20
            .SortMode = DataGridViewColumnSortMode.Automatic
            .Resizable = DataGridViewTriState.False
            .Frozen = True
            .DisplayIndex = 1
            .Image = My.Resources.checkbox_off
        End With

        Me.DgvTasks.Columns.Add(_AktiveColumn)

        ' Columns.Add(name, header) creates text columns; the first argument is the key used in
        ' lookups such as Columns("LastBackup"), and the second is the German caption the user
        ' sees.
        Me.DgvTasks.Columns.Add("Bezeichnung", "Bezeichnung")
        Me.DgvTasks.Columns.Add("Server", "Server")
        Me.DgvTasks.Columns.Add("Type", "Betrifft")
        Me.DgvTasks.Columns.Add("Intervall", "Intervall")
        Me.DgvTasks.Columns.Add("LastBackup", "Letzte Ausführung")
        Me.DgvTasks.Columns.Add("NextBackup", "Nächste Ausführung")
        ' TASKID and RUNNING are hidden further down, so they carry values for code rather than
        ' for display.
        Me.DgvTasks.Columns.Add("TASKID", "TASKID")
        Me.DgvTasks.Columns.Add("RUNNING", "RUNNING")

        ' Setting ValueType to DateTime makes the grid treat these cells as dates when formatting
        ' and parsing.
        Me.DgvTasks.Columns("LastBackup").ValueType = GetType(DateTime)
        Me.DgvTasks.Columns("LastBackup").Width = 120
        Me.DgvTasks.Columns("NextBackup").ValueType = GetType(DateTime)
        Me.DgvTasks.Columns("NextBackup").Width = 140
        Me.DgvTasks.Columns("Bezeichnung").Width = 250
        Me.DgvTasks.Columns("Type").Width = 200
        Me.DgvTasks.Columns("Intervall").Width = 200
        Me.DgvTasks.Columns("TASKID").Visible = False
        Me.DgvTasks.Columns("RUNNING").Visible = False

        Me.DgvTasks.Columns("Bezeichnung").ValueType = GetType(String)
        Me.DgvTasks.Columns("Server").ValueType = GetType(String)
        Me.DgvTasks.Columns("Type").ValueType = GetType(String)

        ' Makes Bezeichnung the ascending sort column while the grid is still empty.
        Me.DgvTasks.Sort(Me.DgvTasks.Columns("Bezeichnung"), ListSortDirection.Ascending)

        ' ************************************ 
        ' Grid AUFTRAEGE
        ' ************************************ 
        Me.DgvJobsDone.Columns.Clear()
        Me.DgvJobsDone.Rows.Clear()

        Dim _JobsImageColumn As System.Windows.Forms.DataGridViewImageColumn = New System.Windows.Forms.DataGridViewImageColumn

        With _JobsImageColumn
            .Name = "IMG"
            .HeaderText = String.Empty
            .Width = 20
            .SortMode = DataGridViewColumnSortMode.Automatic
            .Resizable = DataGridViewTriState.False
            .Frozen = True
            .DisplayIndex = 0
            .Image = My.Resources.table_connection
        End With


        Me.DgvJobsDone.Columns.Add(_JobsImageColumn)

        ' invisible
        Me.DgvJobsDone.Columns.Add("ID", "ID")

        ' Like ID, which is hidden below, FileName is added but hidden, so it holds data for code
        ' without being shown.
        Me.DgvJobsDone.Columns.Add("Auftragsbezeichnung", "Auftragsbezeichnung")
        Me.DgvJobsDone.Columns.Add("FileName", "Dateiname")
        Me.DgvJobsDone.Columns.Add("Server", "Server")
        Me.DgvJobsDone.Columns.Add("Type", "Typ")
        Me.DgvJobsDone.Columns.Add("Startdatum", "Start")
        Me.DgvJobsDone.Columns.Add("EndDatum", "Ende")
        Me.DgvJobsDone.Columns.Add("Dauer", "Dauer")
        Me.DgvJobsDone.Columns.Add("Status", "Status")
        Me.DgvJobsDone.Columns.Add("Size", "Größe")

        Me.DgvJobsDone.Columns("Auftragsbezeichnung").Width = 200
        Me.DgvJobsDone.Columns("Size").Width = 150
        Me.DgvJobsDone.Columns("Status").Width = 150
        Me.DgvJobsDone.Columns("Type").Width = 200
        Me.DgvJobsDone.Columns("Size").Width = 150
        Me.DgvJobsDone.Columns("ID").Visible = False
        Me.DgvJobsDone.Columns("FileName").Visible = False

        Me.DgvJobsDone.Columns("ID").ValueType = GetType(Integer)
        ' DataPropertyName links a column to a field of the same name when the grid is data-bound;
        ' FileName and the icon column get none, so binding does not fill them.
        Me.DgvJobsDone.Columns("ID").DataPropertyName = "ID"

        Me.DgvJobsDone.Columns("Auftragsbezeichnung").ValueType = GetType(String)
        Me.DgvJobsDone.Columns("Auftragsbezeichnung").DataPropertyName = "Auftragsbezeichnung"

        Me.DgvJobsDone.Columns("Startdatum").ValueType = GetType(DateTime)
        Me.DgvJobsDone.Columns("Startdatum").DataPropertyName = "Startdatum"

        Me.DgvJobsDone.Columns("EndDatum").ValueType = GetType(DateTime)
        Me.DgvJobsDone.Columns("EndDatum").DataPropertyName = "EndDatum"

        Me.DgvJobsDone.Columns("Dauer").ValueType = GetType(DateTime)
        Me.DgvJobsDone.Columns("Dauer").DataPropertyName = "Dauer"

        Me.DgvJobsDone.Columns("Server").ValueType = GetType(String)
        Me.DgvJobsDone.Columns("Server").DataPropertyName = "Server"

        Me.DgvJobsDone.Columns("Size").ValueType = GetType(String)
        Me.DgvJobsDone.Columns("Size").DataPropertyName = "Size"

        Me.DgvJobsDone.Columns("Type").ValueType = GetType(String)
        ' The column named Type, captioned "Typ", reads the source field VM rather than a field
        ' called Type.
        Me.DgvJobsDone.Columns("Type").DataPropertyName = "VM"

        Me.DgvJobsDone.Columns("Status").ValueType = GetType(String)
        Me.DgvJobsDone.Columns("Status").DataPropertyName = "Status"

        ' ************************************ 
        ' Grid LOGFILE
        ' ************************************ 
        Me.DgVEventLog.Columns.Clear()
        Me.DgVEventLog.Rows.Clear()

        ' Unlike the icon columns of the other two grids, this one is not sortable.
        Dim _LogEventImages As System.Windows.Forms.DataGridViewImageColumn = New System.Windows.Forms.DataGridViewImageColumn

        With _LogEventImages
            .Name = "IMG"
            .HeaderText = String.Empty
            .Width = 20
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .Resizable = DataGridViewTriState.False
            .Frozen = True
            .DisplayIndex = 0
            .Image = My.Resources.table_connection
        End With

        Me.DgVEventLog.Columns.Add(_LogEventImages)

        Me.DgVEventLog.Columns.Add("Datum", "Datum")
        Me.DgVEventLog.Columns.Add("Task", "Ereignis")
        Me.DgVEventLog.Columns.Add("Text", "Meldung")
        Me.DgVEventLog.Columns.Add("ErrorCode", "Fehlercode")
        Me.DgVEventLog.Columns.Add("TaskID", "TaskID")

        ' Every event-log column is made NotSortable, so rows stay in the order they were added
        ' and header clicks do not reorder them.
        Me.DgVEventLog.Columns("Datum").SortMode = DataGridViewColumnSortMode.NotSortable
        Me.DgVEventLog.Columns("Task").SortMode = DataGridViewColumnSortMode.NotSortable
        Me.DgVEventLog.Columns("Text").SortMode = DataGridViewColumnSortMode.NotSortable
        Me.DgVEventLog.Columns("ErrorCode").SortMode = DataGridViewColumnSortMode.NotSortable
        Me.DgVEventLog.Columns("TaskID").SortMode = DataGridViewColumnSortMode.NotSortable

        Me.DgVEventLog.Columns("Text").Width = 500
        Me.DgVEventLog.Columns("Task").Width = 120

        Me.DgVEventLog.Columns("Datum").ValueType = GetType(DateTime)
        Me.DgVEventLog.Columns("Task").ValueType = GetType(String)
        Me.DgVEventLog.Columns("Text").ValueType = GetType(String)
        Me.DgVEventLog.Columns("ErrorCode").ValueType = GetType(Integer)
        Me.DgVEventLog.Columns("TaskID").ValueType = GetType(Integer)
        ' TaskID is kept with each log row but not shown.
        Me.DgVEventLog.Columns("TaskID").Visible = False

    End Sub

#End Region

#Region "Debug"

    ''' <summary>
    ''' Opens the debug form modally and disposes of it once ShowDialog returns.
    ''' </summary>
    Private Sub ButtonItem4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDebugWindow.Click
        Dim oFrm As New fDebugForm
        oFrm.ShowDialog()
        oFrm.Close()
        oFrm.Dispose()
        oFrm = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' The server list is reloaded only when the dialog ends with OK; a Cancel leaves the current
    ''' server data unchanged.
    ''' </summary>
    Private Sub ButtonItem1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem1.Click

        Dim frms As New fServers
        Try
            If frms.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' muss Immer neu geladen werden
                Call CheckServerData()
            End If
        Catch ex As Exception
            ' Any exception from the dialog or from the reload is shown to the user and is not
            ' rethrown.
            System.Windows.Forms.MessageBox.Show(ex.Message, MainApp.Company, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Finally
            ' Finally runs on success, on Cancel and after an exception, so the dialog is always
            ' disposed.
            frms.Close()
            frms.Dispose()
            frms = Nothing
        End Try

    End Sub

End Class
