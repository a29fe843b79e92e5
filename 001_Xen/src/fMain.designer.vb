Partial Class fMain
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fMain))
        Me.PanelMain = New DevComponents.DotNetBar.PanelEx
        Me.PanelRight = New DevComponents.DotNetBar.PanelEx
        Me.TabControl1 = New DevComponents.DotNetBar.TabControl
        Me.TabControlPanel1 = New DevComponents.DotNetBar.TabControlPanel
        Me.ContextMenuBar1 = New DevComponents.DotNetBar.ContextMenuBar
        Me.BtnContextmenu = New DevComponents.DotNetBar.ButtonItem
        Me.BtnEditTask = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem38 = New DevComponents.DotNetBar.ButtonItem
        Me.BtnSwitchState = New DevComponents.DotNetBar.ButtonItem
        Me.BtnDelTask = New DevComponents.DotNetBar.ButtonItem
        Me.btnRefresh = New DevComponents.DotNetBar.ButtonItem
        Me.btnResetLastBackup = New DevComponents.DotNetBar.ButtonItem
        Me.btnOpenBackupFolder = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem19 = New DevComponents.DotNetBar.ButtonItem
        Me.btnRestore = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem4 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem23 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem24 = New DevComponents.DotNetBar.ButtonItem
        Me.BtnEventLog = New DevComponents.DotNetBar.ButtonItem
        Me.BtnClearEvents = New DevComponents.DotNetBar.ButtonItem
        Me.BtnClearEventLog = New DevComponents.DotNetBar.ButtonItem
        Me.AufgabenErledigt = New DevComponents.DotNetBar.ButtonItem
        Me.btnAufgabenDeleteSelection = New DevComponents.DotNetBar.ButtonItem
        Me.btnAufgabenDeleteAll = New DevComponents.DotNetBar.ButtonItem
        Me.btnDoneBackups = New DevComponents.DotNetBar.ButtonItem
        Me.btnRestartImport = New DevComponents.DotNetBar.ButtonItem
        Me.btnRestoreBackup = New DevComponents.DotNetBar.ButtonItem
        Me.DgvTasks = New DatagridviewBuffered
        Me.Tasks = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel3 = New DevComponents.DotNetBar.TabControlPanel
        Me.DgvJobsDone = New DatagridviewBuffered
        Me.Bar5 = New DevComponents.DotNetBar.Bar
        Me.LabelItem2 = New DevComponents.DotNetBar.LabelItem
        Me.ExpandableSplitter2 = New DevComponents.DotNetBar.ExpandableSplitter
        Me.JobListControl1 = New JobListControl
        Me.TabItem1 = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.TabControlPanel2 = New DevComponents.DotNetBar.TabControlPanel
        Me.DgVEventLog = New DatagridviewBuffered
        Me.Bar7 = New DevComponents.DotNetBar.Bar
        Me.LabelItem4 = New DevComponents.DotNetBar.LabelItem
        Me.tCurrentEvent = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.TaskLog = New DevComponents.DotNetBar.TabItem(Me.components)
        Me.Bar4 = New DevComponents.DotNetBar.Bar
        Me.LblVMName = New DevComponents.DotNetBar.LabelItem
        Me.ExpandableSplitter1 = New DevComponents.DotNetBar.ExpandableSplitter
        Me.PanelLeft = New DevComponents.DotNetBar.PanelEx
        Me.XenBrowser1 = New XENBrowserControl
        Me.NodeConnector1 = New DevComponents.AdvTree.NodeConnector
        Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle
        Me.ComboItem7 = New DevComponents.Editors.ComboItem
        Me.ComboItem8 = New DevComponents.Editors.ComboItem
        Me.ComboItem3 = New DevComponents.Editors.ComboItem
        Me.ComboItem1 = New DevComponents.Editors.ComboItem
        Me.ComboItem2 = New DevComponents.Editors.ComboItem
        Me.DotNetBarManager1 = New DevComponents.DotNetBar.DotNetBarManager(Me.components)
        Me.DockSite4 = New DevComponents.DotNetBar.DockSite
        Me.DockSite1 = New DevComponents.DotNetBar.DockSite
        Me.DockSite2 = New DevComponents.DotNetBar.DockSite
        Me.DockSite8 = New DevComponents.DotNetBar.DockSite
        Me.DockSite5 = New DevComponents.DotNetBar.DockSite
        Me.DockSite6 = New DevComponents.DotNetBar.DockSite
        Me.DockSite7 = New DevComponents.DotNetBar.DockSite
        Me.Bar1 = New DevComponents.DotNetBar.Bar
        Me.ButtonItem5 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem16 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem17 = New DevComponents.DotNetBar.ButtonItem
        Me.BtnQuit = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem9 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem1 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem12 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem13 = New DevComponents.DotNetBar.ButtonItem
        Me.btnGeneralOptions = New DevComponents.DotNetBar.ButtonItem
        Me.btnServiceControl = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem6 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem22 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem2 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem11 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem14 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem15 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem20 = New DevComponents.DotNetBar.ButtonItem
        Me.btnDebugMnu = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem25 = New DevComponents.DotNetBar.ButtonItem
        Me.btnTimeoutHelper = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem18 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem21 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem26 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem32 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem27 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem34 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem35 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem36 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem37 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem30 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem31 = New DevComponents.DotNetBar.ButtonItem
        Me.btnServiceEmulator = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem28 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem29 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem10 = New DevComponents.DotNetBar.ButtonItem
        Me.BtnRegistrieren = New DevComponents.DotNetBar.ButtonItem
        Me.btnLicenseModus = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem8 = New DevComponents.DotNetBar.ButtonItem
        Me.BtnSupport = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem33 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem3 = New DevComponents.DotNetBar.ButtonItem
        Me.BtnInfo = New DevComponents.DotNetBar.ButtonItem
        Me.Bar2 = New DevComponents.DotNetBar.Bar
        Me.ButtonItem7 = New DevComponents.DotNetBar.ButtonItem
        Me.btnDebugWindow = New DevComponents.DotNetBar.ButtonItem
        Me.btnNewBackup = New DevComponents.DotNetBar.ButtonItem
        Me.DockSite3 = New DevComponents.DotNetBar.DockSite
        Me.StyleManager1 = New DevComponents.DotNetBar.StyleManager
        Me.StatusBar = New DevComponents.DotNetBar.Bar
        Me.LabelItem1 = New DevComponents.DotNetBar.LabelItem
        Me.lblServiceStatus = New DevComponents.DotNetBar.LabelItem
        Me.btnDatabase = New DevComponents.DotNetBar.ButtonItem
        Me.lblTaskInfo = New DevComponents.DotNetBar.LabelItem
        Me.LabelItem5 = New DevComponents.DotNetBar.LabelItem
        Me.TaskGridTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BG_Eventlog = New System.ComponentModel.BackgroundWorker
        Me.XenBackupServiceController1 = New XENBackupServiceController
        Me.ButtonItem39 = New DevComponents.DotNetBar.ButtonItem
        Me.PanelMain.SuspendLayout()
        Me.PanelRight.SuspendLayout()
        CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabControlPanel1.SuspendLayout()
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DgvTasks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControlPanel3.SuspendLayout()
        CType(Me.DgvJobsDone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Bar5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControlPanel2.SuspendLayout()
        CType(Me.DgVEventLog, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Bar7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Bar4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelLeft.SuspendLayout()
        Me.DockSite7.SuspendLayout()
        CType(Me.Bar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Bar2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelMain
        '
        Me.PanelMain.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelMain.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.PanelMain.Controls.Add(Me.PanelRight)
        Me.PanelMain.Controls.Add(Me.ExpandableSplitter1)
        Me.PanelMain.Controls.Add(Me.PanelLeft)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.Location = New System.Drawing.Point(0, 50)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Padding = New System.Windows.Forms.Padding(4)
        Me.PanelMain.Size = New System.Drawing.Size(1139, 429)
        Me.PanelMain.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelMain.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.PanelMain.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.PanelMain.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelMain.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.PanelMain.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Right Or DevComponents.DotNetBar.eBorderSide.Top) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.PanelMain.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PanelMain.Style.GradientAngle = 90
        Me.PanelMain.TabIndex = 1
        '
        'PanelRight
        '
        Me.PanelRight.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelRight.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.PanelRight.Controls.Add(Me.TabControl1)
        Me.PanelRight.Controls.Add(Me.Bar4)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(332, 4)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(803, 421)
        Me.PanelRight.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelRight.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.PanelRight.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.PanelRight.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelRight.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.PanelRight.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PanelRight.Style.GradientAngle = 90
        Me.PanelRight.TabIndex = 16
        Me.PanelRight.Text = "PanelEx2"
        '
        'TabControl1
        '
        Me.TabControl1.BackColor = System.Drawing.Color.Transparent
        Me.TabControl1.CanReorderTabs = False
        Me.TabControl1.Controls.Add(Me.TabControlPanel1)
        Me.TabControl1.Controls.Add(Me.TabControlPanel3)
        Me.TabControl1.Controls.Add(Me.TabControlPanel2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 18)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TabControl1.SelectedTabIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(803, 403)
        Me.TabControl1.Style = DevComponents.DotNetBar.eTabStripStyle.Office2007Dock
        Me.TabControl1.TabIndex = 14
        Me.TabControl1.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox
        Me.TabControl1.Tabs.Add(Me.Tasks)
        Me.TabControl1.Tabs.Add(Me.TabItem1)
        Me.TabControl1.Tabs.Add(Me.TaskLog)
        Me.TabControl1.Text = "TabControl1"
        '
        'TabControlPanel1
        '
        Me.TabControlPanel1.Controls.Add(Me.ContextMenuBar1)
        Me.TabControlPanel1.Controls.Add(Me.DgvTasks)
        Me.TabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel1.Location = New System.Drawing.Point(0, 25)
        Me.TabControlPanel1.Name = "TabControlPanel1"
        Me.TabControlPanel1.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel1.Size = New System.Drawing.Size(803, 378)
        Me.TabControlPanel1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel1.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(157, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.TabControlPanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel1.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(165, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.TabControlPanel1.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel1.Style.GradientAngle = 90
        Me.TabControlPanel1.TabIndex = 1
        Me.TabControlPanel1.TabItem = Me.Tasks
        '
        'ContextMenuBar1
        '
        Me.ContextMenuBar1.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.ContextMenuBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.ContextMenuBar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.BtnContextmenu, Me.btnRestore, Me.BtnEventLog, Me.AufgabenErledigt})
        Me.ContextMenuBar1.Location = New System.Drawing.Point(267, 71)
        Me.ContextMenuBar1.Name = "ContextMenuBar1"
        Me.ContextMenuBar1.Size = New System.Drawing.Size(295, 25)
        Me.ContextMenuBar1.Stretch = True
        Me.ContextMenuBar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ContextMenuBar1.TabIndex = 14
        Me.ContextMenuBar1.TabStop = False
        Me.ContextMenuBar1.Text = "ContextMenuBar1"
        '
        'BtnContextmenu
        '
        Me.BtnContextmenu.AutoExpandOnClick = True
        Me.BtnContextmenu.Name = "BtnContextmenu"
        Me.BtnContextmenu.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.BtnEditTask, Me.ButtonItem38, Me.BtnSwitchState, Me.BtnDelTask, Me.btnRefresh, Me.btnResetLastBackup, Me.btnOpenBackupFolder, Me.ButtonItem19})
        Me.BtnContextmenu.Text = "Sicherungspläne"
        '
        'BtnEditTask
        '
        Me.BtnEditTask.BeginGroup = True
        Me.BtnEditTask.Image = My.Resources.Resources.note_edit
        Me.BtnEditTask.Name = "BtnEditTask"
        Me.BtnEditTask.Text = "Sicherungsplan bearbeiten..."
        '
        'ButtonItem38
        '
        Me.ButtonItem38.Image = My.Resources.Resources.flag_checkered
        Me.ButtonItem38.Name = "ButtonItem38"
        Me.ButtonItem38.Text = "Letztes Ereignis anzeigen..."
        '
        'BtnSwitchState
        '
        Me.BtnSwitchState.BeginGroup = True
        Me.BtnSwitchState.Name = "BtnSwitchState"
        Me.BtnSwitchState.Text = "Sicherungsplan aktivieren"
        '
        'BtnDelTask
        '
        Me.BtnDelTask.BeginGroup = True
        Me.BtnDelTask.Image = My.Resources.Resources.note_delete
        Me.BtnDelTask.Name = "BtnDelTask"
        Me.BtnDelTask.Text = "Sicherungsplan löschen"
        '
        'btnRefresh
        '
        Me.btnRefresh.BeginGroup = True
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Text = "Ansicht aktualisieren..."
        '
        'btnResetLastBackup
        '
        Me.btnResetLastBackup.BeginGroup = True
        Me.btnResetLastBackup.Name = "btnResetLastBackup"
        Me.btnResetLastBackup.Text = "Letzte Sicherung zurücksetzen"
        '
        'btnOpenBackupFolder
        '
        Me.btnOpenBackupFolder.BeginGroup = True
        Me.btnOpenBackupFolder.Name = "btnOpenBackupFolder"
        Me.btnOpenBackupFolder.Text = "Sicherungsverzeichnis öffnen..."
        '
        'ButtonItem19
        '
        Me.ButtonItem19.Name = "ButtonItem19"
        Me.ButtonItem19.Text = "Scheduler-Test"
        Me.ButtonItem19.Visible = False
        '
        'btnRestore
        '
        Me.btnRestore.AutoExpandOnClick = True
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem4, Me.ButtonItem23, Me.ButtonItem24})
        Me.btnRestore.Text = "Restore"
        '
        'ButtonItem4
        '
        Me.ButtonItem4.BeginGroup = True
        Me.ButtonItem4.Image = My.Resources.Resources.note_delete
        Me.ButtonItem4.Name = "ButtonItem4"
        Me.ButtonItem4.Text = "Sicherungsplan löschen"
        '
        'ButtonItem23
        '
        Me.ButtonItem23.BeginGroup = True
        Me.ButtonItem23.Name = "ButtonItem23"
        Me.ButtonItem23.Text = "Ansicht aktualisieren..."
        '
        'ButtonItem24
        '
        Me.ButtonItem24.BeginGroup = True
        Me.ButtonItem24.Name = "ButtonItem24"
        Me.ButtonItem24.Text = "Sicherungsverzeichnis öffnen..."
        '
        'BtnEventLog
        '
        Me.BtnEventLog.AutoExpandOnClick = True
        Me.BtnEventLog.Name = "BtnEventLog"
        Me.BtnEventLog.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.BtnClearEvents, Me.BtnClearEventLog})
        Me.BtnEventLog.Text = "EventLog"
        '
        'BtnClearEvents
        '
        Me.BtnClearEvents.BeginGroup = True
        Me.BtnClearEvents.Image = My.Resources.Resources.element_delete
        Me.BtnClearEvents.Name = "BtnClearEvents"
        Me.BtnClearEvents.Text = "Auswahl löschen"
        '
        'BtnClearEventLog
        '
        Me.BtnClearEventLog.BeginGroup = True
        Me.BtnClearEventLog.Name = "BtnClearEventLog"
        Me.BtnClearEventLog.Text = "Alle löschen"
        '
        'AufgabenErledigt
        '
        Me.AufgabenErledigt.AutoExpandOnClick = True
        Me.AufgabenErledigt.Name = "AufgabenErledigt"
        Me.AufgabenErledigt.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnAufgabenDeleteSelection, Me.btnAufgabenDeleteAll, Me.btnDoneBackups, Me.ButtonItem39, Me.btnRestartImport, Me.btnRestoreBackup})
        Me.AufgabenErledigt.Text = "Erledigte"
        '
        'btnAufgabenDeleteSelection
        '
        Me.btnAufgabenDeleteSelection.Image = My.Resources.Resources.element_delete
        Me.btnAufgabenDeleteSelection.Name = "btnAufgabenDeleteSelection"
        Me.btnAufgabenDeleteSelection.Text = "Auswahl löschen"
        '
        'btnAufgabenDeleteAll
        '
        Me.btnAufgabenDeleteAll.BeginGroup = True
        Me.btnAufgabenDeleteAll.Name = "btnAufgabenDeleteAll"
        Me.btnAufgabenDeleteAll.Text = "Alle löschen"
        '
        'btnDoneBackups
        '
        Me.btnDoneBackups.BeginGroup = True
        Me.btnDoneBackups.Name = "btnDoneBackups"
        Me.btnDoneBackups.Text = "Sicherung"
        '
        'btnRestartImport
        '
        Me.btnRestartImport.BeginGroup = True
        Me.btnRestartImport.Image = My.Resources.Resources.server_out
        Me.btnRestartImport.Name = "btnRestartImport"
        Me.btnRestartImport.Text = "Import erneut starten"
        Me.btnRestartImport.Visible = False
        '
        'btnRestoreBackup
        '
        Me.btnRestoreBackup.BeginGroup = True
        Me.btnRestoreBackup.Image = My.Resources.Resources.server_from_client
        Me.btnRestoreBackup.Name = "btnRestoreBackup"
        Me.btnRestoreBackup.Text = "Sicherung wiederherstellen..."
        Me.btnRestoreBackup.Visible = False
        '
        'DgvTasks
        '
        Me.DgvTasks.AllowDrop = True
        Me.DgvTasks.AllowUserToAddRows = False
        Me.DgvTasks.AllowUserToDeleteRows = False
        Me.DgvTasks.AllowUserToResizeRows = False
        Me.DgvTasks.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DgvTasks.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DgvTasks.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvTasks.DefaultCellStyle = DataGridViewCellStyle4
        Me.DgvTasks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvTasks.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvTasks.GridColor = System.Drawing.Color.FromArgb(CType(CType(208, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.DgvTasks.HighlightSelectedColumnHeaders = False
        Me.DgvTasks.Location = New System.Drawing.Point(1, 1)
        Me.DgvTasks.Name = "DgvTasks"
        Me.DgvTasks.PaintEnhancedSelection = False
        Me.DgvTasks.RowHeadersVisible = False
        Me.DgvTasks.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.White
        Me.DgvTasks.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvTasks.Size = New System.Drawing.Size(801, 376)
        Me.DgvTasks.TabIndex = 15
        '
        'Tasks
        '
        Me.Tasks.AttachedControl = Me.TabControlPanel1
        Me.Tasks.Image = My.Resources.Resources.calendar_31
        Me.Tasks.Name = "Tasks"
        Me.Tasks.Text = "Sicherungspläne"
        '
        'TabControlPanel3
        '
        Me.TabControlPanel3.Controls.Add(Me.DgvJobsDone)
        Me.TabControlPanel3.Controls.Add(Me.Bar5)
        Me.TabControlPanel3.Controls.Add(Me.ExpandableSplitter2)
        Me.TabControlPanel3.Controls.Add(Me.JobListControl1)
        Me.TabControlPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel3.Location = New System.Drawing.Point(0, 25)
        Me.TabControlPanel3.Name = "TabControlPanel3"
        Me.TabControlPanel3.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel3.Size = New System.Drawing.Size(803, 378)
        Me.TabControlPanel3.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel3.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(157, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.TabControlPanel3.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel3.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(165, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.TabControlPanel3.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel3.Style.GradientAngle = 90
        Me.TabControlPanel3.TabIndex = 3
        Me.TabControlPanel3.TabItem = Me.TabItem1
        '
        'DgvJobsDone
        '
        Me.DgvJobsDone.AllowUserToAddRows = False
        Me.DgvJobsDone.AllowUserToDeleteRows = False
        Me.DgvJobsDone.AllowUserToResizeRows = False
        Me.DgvJobsDone.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DgvJobsDone.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DgvJobsDone.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgvJobsDone.DefaultCellStyle = DataGridViewCellStyle2
        Me.DgvJobsDone.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvJobsDone.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgvJobsDone.GridColor = System.Drawing.Color.FromArgb(CType(CType(208, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.DgvJobsDone.HighlightSelectedColumnHeaders = False
        Me.DgvJobsDone.Location = New System.Drawing.Point(1, 224)
        Me.DgvJobsDone.Name = "DgvJobsDone"
        Me.DgvJobsDone.PaintEnhancedSelection = False
        Me.DgvJobsDone.RowHeadersVisible = False
        Me.DgvJobsDone.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.White
        Me.DgvJobsDone.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgvJobsDone.Size = New System.Drawing.Size(801, 153)
        Me.DgvJobsDone.TabIndex = 18
        '
        'Bar5
        '
        Me.Bar5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Bar5.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.Bar5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Bar5.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem2})
        Me.Bar5.Location = New System.Drawing.Point(1, 206)
        Me.Bar5.Name = "Bar5"
        Me.Bar5.RoundCorners = False
        Me.Bar5.Size = New System.Drawing.Size(801, 18)
        Me.Bar5.Stretch = True
        Me.Bar5.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.Bar5.TabIndex = 17
        Me.Bar5.TabStop = False
        Me.Bar5.Text = "Bar5"
        '
        'LabelItem2
        '
        Me.LabelItem2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelItem2.Name = "LabelItem2"
        Me.LabelItem2.Text = "Abgeschlossene Aufträge"
        '
        'ExpandableSplitter2
        '
        Me.ExpandableSplitter2.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.ExpandableSplitter2.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.ExpandableSplitter2.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.ExpandableSplitter2.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExpandableSplitter2.Expandable = False
        Me.ExpandableSplitter2.ExpandFillColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.ExpandableSplitter2.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.ExpandableSplitter2.ExpandLineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ExpandableSplitter2.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        Me.ExpandableSplitter2.GripDarkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ExpandableSplitter2.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        Me.ExpandableSplitter2.GripLightColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ExpandableSplitter2.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.ExpandableSplitter2.HotBackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        Me.ExpandableSplitter2.HotBackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(94, Byte), Integer))
        Me.ExpandableSplitter2.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2
        Me.ExpandableSplitter2.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemCheckedBackground
        Me.ExpandableSplitter2.HotExpandFillColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.ExpandableSplitter2.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.ExpandableSplitter2.HotExpandLineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ExpandableSplitter2.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        Me.ExpandableSplitter2.HotGripDarkColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.ExpandableSplitter2.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.ExpandableSplitter2.HotGripLightColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ExpandableSplitter2.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.ExpandableSplitter2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ExpandableSplitter2.Location = New System.Drawing.Point(1, 200)
        Me.ExpandableSplitter2.Name = "ExpandableSplitter2"
        Me.ExpandableSplitter2.Size = New System.Drawing.Size(801, 6)
        Me.ExpandableSplitter2.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007
        Me.ExpandableSplitter2.TabIndex = 1
        Me.ExpandableSplitter2.TabStop = False
        '
        'JobListControl1
        '
        Me.JobListControl1.BackColor = System.Drawing.Color.White
        Me.JobListControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.JobListControl1.Location = New System.Drawing.Point(1, 1)
        Me.JobListControl1.Name = "JobListControl1"
        Me.JobListControl1.Size = New System.Drawing.Size(801, 199)
        Me.JobListControl1.TabIndex = 20
        '
        'TabItem1
        '
        Me.TabItem1.AttachedControl = Me.TabControlPanel3
        Me.TabItem1.Image = My.Resources.Resources.wrench
        Me.TabItem1.Name = "TabItem1"
        Me.TabItem1.Text = "Aktuelle Aufträge"
        '
        'TabControlPanel2
        '
        Me.TabControlPanel2.Controls.Add(Me.DgVEventLog)
        Me.TabControlPanel2.Controls.Add(Me.Bar7)
        Me.TabControlPanel2.Controls.Add(Me.tCurrentEvent)
        Me.TabControlPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPanel2.Location = New System.Drawing.Point(0, 25)
        Me.TabControlPanel2.Name = "TabControlPanel2"
        Me.TabControlPanel2.Padding = New System.Windows.Forms.Padding(1)
        Me.TabControlPanel2.Size = New System.Drawing.Size(803, 378)
        Me.TabControlPanel2.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(253, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TabControlPanel2.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(157, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.TabControlPanel2.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.TabControlPanel2.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(165, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.TabControlPanel2.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
                    Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
        Me.TabControlPanel2.Style.GradientAngle = 90
        Me.TabControlPanel2.TabIndex = 2
        Me.TabControlPanel2.TabItem = Me.TaskLog
        '
        'DgVEventLog
        '
        Me.DgVEventLog.AllowUserToAddRows = False
        Me.DgVEventLog.AllowUserToDeleteRows = False
        Me.DgVEventLog.AllowUserToResizeRows = False
        Me.DgVEventLog.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DgVEventLog.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DgVEventLog.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DgVEventLog.DefaultCellStyle = DataGridViewCellStyle3
        Me.DgVEventLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgVEventLog.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DgVEventLog.GridColor = System.Drawing.Color.FromArgb(CType(CType(208, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.DgVEventLog.HighlightSelectedColumnHeaders = False
        Me.DgVEventLog.Location = New System.Drawing.Point(1, 1)
        Me.DgVEventLog.Name = "DgVEventLog"
        Me.DgVEventLog.PaintEnhancedSelection = False
        Me.DgVEventLog.RowHeadersVisible = False
        Me.DgVEventLog.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.White
        Me.DgVEventLog.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DgVEventLog.Size = New System.Drawing.Size(801, 220)
        Me.DgVEventLog.TabIndex = 19
        '
        'Bar7
        '
        Me.Bar7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Bar7.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.Bar7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Bar7.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem4})
        Me.Bar7.Location = New System.Drawing.Point(1, 221)
        Me.Bar7.Name = "Bar7"
        Me.Bar7.RoundCorners = False
        Me.Bar7.Size = New System.Drawing.Size(801, 18)
        Me.Bar7.Stretch = True
        Me.Bar7.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.Bar7.TabIndex = 21
        Me.Bar7.TabStop = False
        Me.Bar7.Text = "Bar7"
        '
        'LabelItem4
        '
        Me.LabelItem4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelItem4.Name = "LabelItem4"
        Me.LabelItem4.Text = "Aktuelles Ereignis"
        '
        'tCurrentEvent
        '
        Me.tCurrentEvent.BackColor = System.Drawing.SystemColors.Window
        Me.tCurrentEvent.Border.Class = "TextBoxBorder"
        Me.tCurrentEvent.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tCurrentEvent.Location = New System.Drawing.Point(1, 239)
        Me.tCurrentEvent.Multiline = True
        Me.tCurrentEvent.Name = "tCurrentEvent"
        Me.tCurrentEvent.ReadOnly = True
        Me.tCurrentEvent.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tCurrentEvent.Size = New System.Drawing.Size(801, 138)
        Me.tCurrentEvent.TabIndex = 20
        '
        'TaskLog
        '
        Me.TaskLog.AttachedControl = Me.TabControlPanel2
        Me.TaskLog.Image = My.Resources.Resources.flag_checkered
        Me.TaskLog.Name = "TaskLog"
        Me.TaskLog.Text = "Ereignisprotokoll"
        '
        'Bar4
        '
        Me.Bar4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Bar4.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.Bar4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Bar4.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LblVMName})
        Me.Bar4.Location = New System.Drawing.Point(0, 0)
        Me.Bar4.Name = "Bar4"
        Me.Bar4.RoundCorners = False
        Me.Bar4.Size = New System.Drawing.Size(803, 18)
        Me.Bar4.Stretch = True
        Me.Bar4.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.Bar4.TabIndex = 16
        Me.Bar4.TabStop = False
        Me.Bar4.Text = "Bar4"
        '
        'LblVMName
        '
        Me.LblVMName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblVMName.Name = "LblVMName"
        Me.LblVMName.Text = "Übersicht"
        '
        'ExpandableSplitter1
        '
        Me.ExpandableSplitter1.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.ExpandableSplitter1.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.ExpandableSplitter1.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.ExpandableSplitter1.Expandable = False
        Me.ExpandableSplitter1.ExpandFillColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.ExpandableSplitter1.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.ExpandableSplitter1.ExpandLineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ExpandableSplitter1.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        Me.ExpandableSplitter1.GripDarkColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ExpandableSplitter1.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        Me.ExpandableSplitter1.GripLightColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ExpandableSplitter1.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.ExpandableSplitter1.HotBackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(61, Byte), Integer))
        Me.ExpandableSplitter1.HotBackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(94, Byte), Integer))
        Me.ExpandableSplitter1.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground2
        Me.ExpandableSplitter1.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemCheckedBackground
        Me.ExpandableSplitter1.HotExpandFillColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.ExpandableSplitter1.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.ExpandableSplitter1.HotExpandLineColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ExpandableSplitter1.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText
        Me.ExpandableSplitter1.HotGripDarkColor = System.Drawing.Color.FromArgb(CType(CType(101, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.ExpandableSplitter1.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.ExpandableSplitter1.HotGripLightColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ExpandableSplitter1.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.ExpandableSplitter1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ExpandableSplitter1.Location = New System.Drawing.Point(326, 4)
        Me.ExpandableSplitter1.Name = "ExpandableSplitter1"
        Me.ExpandableSplitter1.Size = New System.Drawing.Size(6, 421)
        Me.ExpandableSplitter1.Style = DevComponents.DotNetBar.eSplitterStyle.Office2007
        Me.ExpandableSplitter1.TabIndex = 12
        Me.ExpandableSplitter1.TabStop = False
        '
        'PanelLeft
        '
        Me.PanelLeft.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelLeft.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.PanelLeft.Controls.Add(Me.XenBrowser1)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(4, 4)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(322, 421)
        Me.PanelLeft.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelLeft.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.PanelLeft.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.PanelLeft.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelLeft.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.PanelLeft.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PanelLeft.Style.GradientAngle = 90
        Me.PanelLeft.TabIndex = 11
        Me.PanelLeft.Text = "PanelEx3"
        '
        'XenBrowser1
        '
        Me.XenBrowser1.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.XenBrowser1.AllowDrop = True
        Me.XenBrowser1.BackColor = System.Drawing.SystemColors.Window
        Me.XenBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XenBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.XenBrowser1.Name = "XenBrowser1"
        Me.XenBrowser1.Size = New System.Drawing.Size(322, 421)
        Me.XenBrowser1.TabIndex = 10
        '
        'NodeConnector1
        '
        Me.NodeConnector1.LineColor = System.Drawing.SystemColors.ControlText
        '
        'ElementStyle1
        '
        Me.ElementStyle1.Class = ""
        Me.ElementStyle1.Name = "ElementStyle1"
        Me.ElementStyle1.TextColor = System.Drawing.SystemColors.ControlText
        '
        'ComboItem7
        '
        Me.ComboItem7.Text = "Letzten 100 Einträge"
        '
        'ComboItem8
        '
        Me.ComboItem8.Text = "(Alle)"
        '
        'ComboItem3
        '
        Me.ComboItem3.Text = "Nicht aktualisieren"
        '
        'ComboItem1
        '
        Me.ComboItem1.Text = "Alle 5 Minuten"
        '
        'ComboItem2
        '
        Me.ComboItem2.Text = "Alle 60 Minuten"
        '
        'DotNetBarManager1
        '
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.F1)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlC)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlA)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlX)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlZ)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlY)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Del)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Ins)
        Me.DotNetBarManager1.BottomDockSite = Me.DockSite4
        Me.DotNetBarManager1.EnableFullSizeDock = False
        Me.DotNetBarManager1.LeftDockSite = Me.DockSite1
        Me.DotNetBarManager1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.DotNetBarManager1.ParentForm = Me
        Me.DotNetBarManager1.RightDockSite = Me.DockSite2
        Me.DotNetBarManager1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003
        Me.DotNetBarManager1.ToolbarBottomDockSite = Me.DockSite8
        Me.DotNetBarManager1.ToolbarLeftDockSite = Me.DockSite5
        Me.DotNetBarManager1.ToolbarRightDockSite = Me.DockSite6
        Me.DotNetBarManager1.ToolbarTopDockSite = Me.DockSite7
        Me.DotNetBarManager1.TopDockSite = Me.DockSite3
        '
        'DockSite4
        '
        Me.DockSite4.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DockSite4.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer
        Me.DockSite4.Location = New System.Drawing.Point(0, 479)
        Me.DockSite4.Name = "DockSite4"
        Me.DockSite4.Size = New System.Drawing.Size(1139, 0)
        Me.DockSite4.TabIndex = 5
        Me.DockSite4.TabStop = False
        '
        'DockSite1
        '
        Me.DockSite1.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite1.Dock = System.Windows.Forms.DockStyle.Left
        Me.DockSite1.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer
        Me.DockSite1.Location = New System.Drawing.Point(0, 50)
        Me.DockSite1.Name = "DockSite1"
        Me.DockSite1.Size = New System.Drawing.Size(0, 429)
        Me.DockSite1.TabIndex = 2
        Me.DockSite1.TabStop = False
        '
        'DockSite2
        '
        Me.DockSite2.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite2.Dock = System.Windows.Forms.DockStyle.Right
        Me.DockSite2.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer
        Me.DockSite2.Location = New System.Drawing.Point(1139, 50)
        Me.DockSite2.Name = "DockSite2"
        Me.DockSite2.Size = New System.Drawing.Size(0, 429)
        Me.DockSite2.TabIndex = 3
        Me.DockSite2.TabStop = False
        '
        'DockSite8
        '
        Me.DockSite8.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DockSite8.Location = New System.Drawing.Point(0, 479)
        Me.DockSite8.Name = "DockSite8"
        Me.DockSite8.Size = New System.Drawing.Size(1139, 0)
        Me.DockSite8.TabIndex = 9
        Me.DockSite8.TabStop = False
        '
        'DockSite5
        '
        Me.DockSite5.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite5.Dock = System.Windows.Forms.DockStyle.Left
        Me.DockSite5.Location = New System.Drawing.Point(0, 50)
        Me.DockSite5.Name = "DockSite5"
        Me.DockSite5.Size = New System.Drawing.Size(0, 429)
        Me.DockSite5.TabIndex = 6
        Me.DockSite5.TabStop = False
        '
        'DockSite6
        '
        Me.DockSite6.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite6.Dock = System.Windows.Forms.DockStyle.Right
        Me.DockSite6.Location = New System.Drawing.Point(1139, 50)
        Me.DockSite6.Name = "DockSite6"
        Me.DockSite6.Size = New System.Drawing.Size(0, 429)
        Me.DockSite6.TabIndex = 7
        Me.DockSite6.TabStop = False
        '
        'DockSite7
        '
        Me.DockSite7.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite7.Controls.Add(Me.Bar1)
        Me.DockSite7.Controls.Add(Me.Bar2)
        Me.DockSite7.Dock = System.Windows.Forms.DockStyle.Top
        Me.DockSite7.Location = New System.Drawing.Point(0, 0)
        Me.DockSite7.Name = "DockSite7"
        Me.DockSite7.Size = New System.Drawing.Size(1139, 50)
        Me.DockSite7.TabIndex = 8
        Me.DockSite7.TabStop = False
        '
        'Bar1
        '
        Me.Bar1.AccessibleDescription = "DotNetBar Bar (Bar1)"
        Me.Bar1.AccessibleName = "DotNetBar Bar"
        Me.Bar1.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar
        Me.Bar1.DockSide = DevComponents.DotNetBar.eDockSide.Top
        Me.Bar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Bar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem5, Me.ButtonItem9, Me.ButtonItem12, Me.btnServiceControl, Me.btnDebugMnu, Me.ButtonItem10})
        Me.Bar1.Location = New System.Drawing.Point(0, 0)
        Me.Bar1.MenuBar = True
        Me.Bar1.Name = "Bar1"
        Me.Bar1.Size = New System.Drawing.Size(1139, 24)
        Me.Bar1.Stretch = True
        Me.Bar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003
        Me.Bar1.TabIndex = 0
        Me.Bar1.TabStop = False
        Me.Bar1.Text = "Bar1"
        '
        'ButtonItem5
        '
        Me.ButtonItem5.Name = "ButtonItem5"
        Me.ButtonItem5.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem16, Me.ButtonItem17, Me.BtnQuit})
        Me.ButtonItem5.Text = "&Datei"
        '
        'ButtonItem16
        '
        Me.ButtonItem16.Name = "ButtonItem16"
        Me.ButtonItem16.Text = "Datenbank öffnen..."
        '
        'ButtonItem17
        '
        Me.ButtonItem17.Name = "ButtonItem17"
        Me.ButtonItem17.Text = "Datenbank prüfen und reparieren..."
        '
        'BtnQuit
        '
        Me.BtnQuit.BeginGroup = True
        Me.BtnQuit.Name = "BtnQuit"
        Me.BtnQuit.Text = "&Beenden"
        '
        'ButtonItem9
        '
        Me.ButtonItem9.Name = "ButtonItem9"
        Me.ButtonItem9.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem1})
        Me.ButtonItem9.Text = "Server"
        '
        'ButtonItem1
        '
        Me.ButtonItem1.BeginGroup = True
        Me.ButtonItem1.Image = My.Resources.Resources.data
        Me.ButtonItem1.Name = "ButtonItem1"
        Me.ButtonItem1.Text = "Verwalten..."
        '
        'ButtonItem12
        '
        Me.ButtonItem12.Name = "ButtonItem12"
        Me.ButtonItem12.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem13, Me.btnGeneralOptions})
        Me.ButtonItem12.Text = "Einstellungen"
        '
        'ButtonItem13
        '
        Me.ButtonItem13.Name = "ButtonItem13"
        Me.ButtonItem13.Text = "Mailversand..."
        '
        'btnGeneralOptions
        '
        Me.btnGeneralOptions.BeginGroup = True
        Me.btnGeneralOptions.Name = "btnGeneralOptions"
        Me.btnGeneralOptions.Text = "Generelle Einstellungen..."
        '
        'btnServiceControl
        '
        Me.btnServiceControl.Name = "btnServiceControl"
        Me.btnServiceControl.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem6, Me.ButtonItem22, Me.ButtonItem2})
        Me.btnServiceControl.Text = "Dienstkontrolle"
        '
        'ButtonItem6
        '
        Me.ButtonItem6.Name = "ButtonItem6"
        Me.ButtonItem6.Text = "Jetzt ausführen"
        '
        'ButtonItem22
        '
        Me.ButtonItem22.Name = "ButtonItem22"
        Me.ButtonItem22.Text = "Eingabeaufforderung"
        '
        'ButtonItem2
        '
        Me.ButtonItem2.BeginGroup = True
        Me.ButtonItem2.Name = "ButtonItem2"
        Me.ButtonItem2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem11, Me.ButtonItem14, Me.ButtonItem15, Me.ButtonItem20})
        Me.ButtonItem2.Text = "Debug"
        '
        'ButtonItem11
        '
        Me.ButtonItem11.Name = "ButtonItem11"
        Me.ButtonItem11.Text = "Dienst Laufzeit"
        '
        'ButtonItem14
        '
        Me.ButtonItem14.Name = "ButtonItem14"
        Me.ButtonItem14.Text = "Datenbankpfad"
        '
        'ButtonItem15
        '
        Me.ButtonItem15.Name = "ButtonItem15"
        Me.ButtonItem15.Text = "Dienstintervall"
        '
        'ButtonItem20
        '
        Me.ButtonItem20.Name = "ButtonItem20"
        Me.ButtonItem20.Text = "Dienst-Reaktionszeit"
        '
        'btnDebugMnu
        '
        Me.btnDebugMnu.Name = "btnDebugMnu"
        Me.btnDebugMnu.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem25, Me.btnTimeoutHelper, Me.ButtonItem18, Me.ButtonItem21, Me.ButtonItem26, Me.ButtonItem32, Me.ButtonItem27, Me.ButtonItem34, Me.ButtonItem35, Me.ButtonItem36, Me.ButtonItem37, Me.ButtonItem30, Me.btnServiceEmulator})
        Me.btnDebugMnu.Text = "Debug-Tools"
        '
        'ButtonItem25
        '
        Me.ButtonItem25.Name = "ButtonItem25"
        Me.ButtonItem25.Text = "Version Check (HistoryKeep)"
        '
        'btnTimeoutHelper
        '
        Me.btnTimeoutHelper.Name = "btnTimeoutHelper"
        Me.btnTimeoutHelper.Text = "Timeouthelper"
        '
        'ButtonItem18
        '
        Me.ButtonItem18.Name = "ButtonItem18"
        Me.ButtonItem18.Text = "TCP/IP Test"
        '
        'ButtonItem21
        '
        Me.ButtonItem21.Name = "ButtonItem21"
        Me.ButtonItem21.Text = "PoolConfiguration"
        '
        'ButtonItem26
        '
        Me.ButtonItem26.Name = "ButtonItem26"
        Me.ButtonItem26.Text = "OVA.xml"
        '
        'ButtonItem32
        '
        Me.ButtonItem32.Name = "ButtonItem32"
        Me.ButtonItem32.Text = "Multiple Sessions"
        '
        'ButtonItem27
        '
        Me.ButtonItem27.Name = "ButtonItem27"
        Me.ButtonItem27.Text = "extract ova.xml from tar file..."
        '
        'ButtonItem34
        '
        Me.ButtonItem34.Name = "ButtonItem34"
        Me.ButtonItem34.Text = "DriveSpace"
        '
        'ButtonItem35
        '
        Me.ButtonItem35.Name = "ButtonItem35"
        Me.ButtonItem35.Text = "Manueller Import"
        '
        'ButtonItem36
        '
        Me.ButtonItem36.Name = "ButtonItem36"
        Me.ButtonItem36.Text = "VNC Console Test"
        '
        'ButtonItem37
        '
        Me.ButtonItem37.Name = "ButtonItem37"
        Me.ButtonItem37.Text = "Database locked - Test"
        '
        'ButtonItem30
        '
        Me.ButtonItem30.BeginGroup = True
        Me.ButtonItem30.Name = "ButtonItem30"
        Me.ButtonItem30.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem31})
        Me.ButtonItem30.Text = "Image Tools"
        '
        'ButtonItem31
        '
        Me.ButtonItem31.Name = "ButtonItem31"
        Me.ButtonItem31.Text = "Convert XenBackup to Hard Drive Image/s (Raw)"
        '
        'btnServiceEmulator
        '
        Me.btnServiceEmulator.BeginGroup = True
        Me.btnServiceEmulator.Name = "btnServiceEmulator"
        Me.btnServiceEmulator.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem28, Me.ButtonItem29})
        Me.btnServiceEmulator.Text = "ServiceEmulator"
        '
        'ButtonItem28
        '
        Me.ButtonItem28.Name = "ButtonItem28"
        Me.ButtonItem28.Text = "Connect"
        '
        'ButtonItem29
        '
        Me.ButtonItem29.Name = "ButtonItem29"
        Me.ButtonItem29.Text = "Disconnect"
        '
        'ButtonItem10
        '
        Me.ButtonItem10.Name = "ButtonItem10"
        Me.ButtonItem10.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.BtnRegistrieren, Me.btnLicenseModus, Me.ButtonItem8, Me.BtnSupport, Me.ButtonItem33, Me.ButtonItem3, Me.BtnInfo})
        Me.ButtonItem10.Text = "Hilfe"
        '
        'BtnRegistrieren
        '
        Me.BtnRegistrieren.Image = My.Resources.Resources.key1
        Me.BtnRegistrieren.Name = "BtnRegistrieren"
        Me.BtnRegistrieren.Text = "Vollversion bestellen..."
        '
        'btnLicenseModus
        '
        Me.btnLicenseModus.Image = My.Resources.Resources.key1
        Me.btnLicenseModus.Name = "btnLicenseModus"
        Me.btnLicenseModus.Text = "Lizenzmodus wählen..."
        '
        'ButtonItem8
        '
        Me.ButtonItem8.BeginGroup = True
        Me.ButtonItem8.Name = "ButtonItem8"
        Me.ButtonItem8.Text = "Zur Evrolor Homepage.."
        '
        'BtnSupport
        '
        Me.BtnSupport.Image = My.Resources.Resources.server_mail
        Me.BtnSupport.Name = "BtnSupport"
        Me.BtnSupport.Text = "Support Anfrage..."
        '
        'ButtonItem33
        '
        Me.ButtonItem33.Image = My.Resources.Resources.help2
        Me.ButtonItem33.Name = "ButtonItem33"
        Me.ButtonItem33.Text = "Hilfe anzeigen..."
        '
        'ButtonItem3
        '
        Me.ButtonItem3.BeginGroup = True
        Me.ButtonItem3.Image = My.Resources.Resources.server_from_client
        Me.ButtonItem3.Name = "ButtonItem3"
        Me.ButtonItem3.Text = "Auf Updates prüfen..."
        '
        'BtnInfo
        '
        Me.BtnInfo.BeginGroup = True
        Me.BtnInfo.Image = My.Resources.Resources.about
        Me.BtnInfo.Name = "BtnInfo"
        Me.BtnInfo.Text = "Info"
        '
        'Bar2
        '
        Me.Bar2.AccessibleDescription = "DotNetBar Bar (Bar2)"
        Me.Bar2.AccessibleName = "DotNetBar Bar"
        Me.Bar2.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar
        Me.Bar2.DockLine = 1
        Me.Bar2.DockSide = DevComponents.DotNetBar.eDockSide.Top
        Me.Bar2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Bar2.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.Office2003
        Me.Bar2.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem7, Me.btnDebugWindow, Me.btnNewBackup})
        Me.Bar2.Location = New System.Drawing.Point(0, 25)
        Me.Bar2.Name = "Bar2"
        Me.Bar2.Size = New System.Drawing.Size(381, 25)
        Me.Bar2.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003
        Me.Bar2.TabIndex = 1
        Me.Bar2.TabStop = False
        Me.Bar2.Text = "Bar2"
        '
        'ButtonItem7
        '
        Me.ButtonItem7.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem7.Icon = CType(resources.GetObject("ButtonItem7.Icon"), System.Drawing.Icon)
        Me.ButtonItem7.Name = "ButtonItem7"
        Me.ButtonItem7.Text = "Serververwaltung"
        '
        'btnDebugWindow
        '
        Me.btnDebugWindow.BeginGroup = True
        Me.btnDebugWindow.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnDebugWindow.Image = My.Resources.Resources.table_connection
        Me.btnDebugWindow.Name = "btnDebugWindow"
        Me.btnDebugWindow.Text = "Debug Window"
        '
        'btnNewBackup
        '
        Me.btnNewBackup.BeginGroup = True
        Me.btnNewBackup.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnNewBackup.Enabled = False
        Me.btnNewBackup.Image = My.Resources.Resources.server_connection
        Me.btnNewBackup.Name = "btnNewBackup"
        Me.btnNewBackup.Text = "Sicherungsplan erstellen..."
        '
        'DockSite3
        '
        Me.DockSite3.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite3.Dock = System.Windows.Forms.DockStyle.Top
        Me.DockSite3.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer
        Me.DockSite3.Location = New System.Drawing.Point(0, 50)
        Me.DockSite3.Name = "DockSite3"
        Me.DockSite3.Size = New System.Drawing.Size(1139, 0)
        Me.DockSite3.TabIndex = 4
        Me.DockSite3.TabStop = False
        '
        'StyleManager1
        '
        Me.StyleManager1.ManagerStyle = DevComponents.DotNetBar.eStyle.Office2007Blue
        '
        'StatusBar
        '
        Me.StatusBar.AccessibleDescription = "DotNetBar Bar (StatusBar)"
        Me.StatusBar.AccessibleName = "DotNetBar Bar"
        Me.StatusBar.AccessibleRole = System.Windows.Forms.AccessibleRole.StatusBar
        Me.StatusBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusBar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.StatusBar.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.ResizeHandle
        Me.StatusBar.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem1, Me.lblServiceStatus, Me.btnDatabase, Me.lblTaskInfo})
        Me.StatusBar.Location = New System.Drawing.Point(0, 479)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Size = New System.Drawing.Size(1139, 25)
        Me.StatusBar.Stretch = True
        Me.StatusBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.StatusBar.TabIndex = 12
        Me.StatusBar.TabStop = False
        Me.StatusBar.Text = "Status"
        '
        'LabelItem1
        '
        Me.LabelItem1.Image = My.Resources.Resources.environment
        Me.LabelItem1.Name = "LabelItem1"
        Me.LabelItem1.Text = "Bereit."
        '
        'lblServiceStatus
        '
        Me.lblServiceStatus.BeginGroup = True
        Me.lblServiceStatus.Image = My.Resources.Resources.element_find
        Me.lblServiceStatus.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.lblServiceStatus.Name = "lblServiceStatus"
        Me.lblServiceStatus.Text = "Nicht verbunden"
        '
        'btnDatabase
        '
        Me.btnDatabase.BeginGroup = True
        Me.btnDatabase.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnDatabase.Image = My.Resources.Resources.data
        Me.btnDatabase.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.btnDatabase.Name = "btnDatabase"
        Me.btnDatabase.Text = "Datenbank"
        '
        'lblTaskInfo
        '
        Me.lblTaskInfo.BeginGroup = True
        Me.lblTaskInfo.Image = My.Resources.Resources.data_gear
        Me.lblTaskInfo.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.lblTaskInfo.Name = "lblTaskInfo"
        Me.lblTaskInfo.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem5})
        Me.lblTaskInfo.Text = "Keine Aufträge in Bearbeitung."
        '
        'LabelItem5
        '
        Me.LabelItem5.BeginGroup = True
        Me.LabelItem5.Image = My.Resources.Resources.data_gear
        Me.LabelItem5.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.LabelItem5.Name = "LabelItem5"
        Me.LabelItem5.Text = "Keine Aufträge in Bearbeitung."
        '
        'TaskGridTimer
        '
        Me.TaskGridTimer.Interval = 5000
        '
        'XenBackupServiceController1
        '
        Me.XenBackupServiceController1.Owner = Nothing
        '
        'ButtonItem39
        '
        Me.ButtonItem39.Image = My.Resources.Resources.flag_checkered
        Me.ButtonItem39.Name = "ButtonItem39"
        Me.ButtonItem39.Text = "Letztes Ereignis anzeigen..."
        '
        'fMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1139, 504)
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.DockSite2)
        Me.Controls.Add(Me.DockSite1)
        Me.Controls.Add(Me.DockSite3)
        Me.Controls.Add(Me.DockSite4)
        Me.Controls.Add(Me.DockSite5)
        Me.Controls.Add(Me.DockSite6)
        Me.Controls.Add(Me.DockSite7)
        Me.Controls.Add(Me.DockSite8)
        Me.Controls.Add(Me.StatusBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "fMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Xen Backup"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.PanelMain.ResumeLayout(False)
        Me.PanelRight.ResumeLayout(False)
        CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabControlPanel1.ResumeLayout(False)
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DgvTasks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControlPanel3.ResumeLayout(False)
        CType(Me.DgvJobsDone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Bar5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControlPanel2.ResumeLayout(False)
        CType(Me.DgVEventLog, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Bar7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Bar4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelLeft.ResumeLayout(False)
        Me.DockSite7.ResumeLayout(False)
        CType(Me.Bar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Bar2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
