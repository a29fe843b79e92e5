<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fPoolProperties
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.PoolTab = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.btnExportMeta = New System.Windows.Forms.Button
        Me.ContextMenuBar1 = New DevComponents.DotNetBar.ContextMenuBar
        Me.mnu_Tasks = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem2 = New DevComponents.DotNetBar.ButtonItem
        Me.mnu_SR = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem3 = New DevComponents.DotNetBar.ButtonItem
        Me.tServer = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.LabelX6 = New DevComponents.DotNetBar.LabelX
        Me.tDisplayName = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.tDescription = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.LabelX3 = New DevComponents.DotNetBar.LabelX
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.ItemPanelHosts = New DevComponents.DotNetBar.ItemPanel
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.ItemPanelStorage = New DevComponents.DotNetBar.ItemPanel
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.ItemPanelNetwork = New DevComponents.DotNetBar.ItemPanel
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.AdvTree1 = New DevComponents.AdvTree.AdvTree
        Me.ContextMenuBar2 = New DevComponents.DotNetBar.ContextMenuBar
        Me.btnPool = New DevComponents.DotNetBar.ButtonItem
        Me.btnPoolRename = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENPoolProperties = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServer = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServerConnect = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServerNewServer = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServer_Rename = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServer_RemoveFromPool = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServerImportServer = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServerRefresh = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServer_Properties = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_VirtaulMachine = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_Backup = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_NewTask = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_Snapshot = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_Delete = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_PowerState = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_Rename = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_Properties = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Global = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Global_Refresh = New DevComponents.DotNetBar.ButtonItem
        Me.NodeConnector1 = New DevComponents.AdvTree.NodeConnector
        Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle
        Me.Button1 = New System.Windows.Forms.Button
        Me.txtStorageInfo = New DevComponents.DotNetBar.Controls.TextBoxX
        Me.TableLayoutPanel1.SuspendLayout()
        Me.PoolTab.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        CType(Me.AdvTree1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AdvTree1.SuspendLayout()
        CType(Me.ContextMenuBar2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(213, 375)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(180, 34)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(5, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(80, 28)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(95, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(80, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'PoolTab
        '
        Me.PoolTab.Controls.Add(Me.TabPage1)
        Me.PoolTab.Controls.Add(Me.TabPage5)
        Me.PoolTab.Controls.Add(Me.TabPage2)
        Me.PoolTab.Controls.Add(Me.TabPage3)
        Me.PoolTab.Controls.Add(Me.TabPage4)
        Me.PoolTab.Location = New System.Drawing.Point(3, 7)
        Me.PoolTab.Name = "PoolTab"
        Me.PoolTab.SelectedIndex = 0
        Me.PoolTab.Size = New System.Drawing.Size(394, 364)
        Me.PoolTab.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnExportMeta)
        Me.TabPage1.Controls.Add(Me.ContextMenuBar1)
        Me.TabPage1.Controls.Add(Me.tServer)
        Me.TabPage1.Controls.Add(Me.LabelX6)
        Me.TabPage1.Controls.Add(Me.tDisplayName)
        Me.TabPage1.Controls.Add(Me.tDescription)
        Me.TabPage1.Controls.Add(Me.LabelX3)
        Me.TabPage1.Controls.Add(Me.LabelX1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(386, 338)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Allgemein"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnExportMeta
        '
        Me.btnExportMeta.Location = New System.Drawing.Point(86, 169)
        Me.btnExportMeta.Name = "btnExportMeta"
        Me.btnExportMeta.Size = New System.Drawing.Size(111, 30)
        Me.btnExportMeta.TabIndex = 36
        Me.btnExportMeta.Text = "Export MetaData"
        Me.btnExportMeta.UseVisualStyleBackColor = True
        '
        'ContextMenuBar1
        '
        Me.ContextMenuBar1.AntiAlias = True
        Me.ContextMenuBar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.mnu_Tasks, Me.mnu_SR})
        Me.ContextMenuBar1.Location = New System.Drawing.Point(86, 266)
        Me.ContextMenuBar1.Name = "ContextMenuBar1"
        Me.ContextMenuBar1.Size = New System.Drawing.Size(186, 25)
        Me.ContextMenuBar1.Stretch = True
        Me.ContextMenuBar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.ContextMenuBar1.TabIndex = 2
        Me.ContextMenuBar1.TabStop = False
        Me.ContextMenuBar1.Text = "ContextMenuBar1"
        '
        'mnu_Tasks
        '
        Me.mnu_Tasks.AutoExpandOnClick = True
        Me.mnu_Tasks.Name = "mnu_Tasks"
        Me.mnu_Tasks.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem2})
        Me.mnu_Tasks.Text = "Tasks"
        '
        'ButtonItem2
        '
        Me.ButtonItem2.Name = "ButtonItem2"
        Me.ButtonItem2.Text = "Task beenden"
        '
        'mnu_SR
        '
        Me.mnu_SR.AutoExpandOnClick = True
        Me.mnu_SR.Name = "mnu_SR"
        Me.mnu_SR.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem3})
        Me.mnu_SR.Text = "SR"
        '
        'ButtonItem3
        '
        Me.ButtonItem3.Name = "ButtonItem3"
        Me.ButtonItem3.Text = "Storage löschen"
        '
        'tServer
        '
        Me.tServer.BackColor = System.Drawing.SystemColors.Control
        '
        '
        '
        Me.tServer.Border.Class = "TextBoxBorder"
        Me.tServer.Location = New System.Drawing.Point(86, 10)
        Me.tServer.Name = "tServer"
        Me.tServer.ReadOnly = True
        Me.tServer.Size = New System.Drawing.Size(289, 20)
        Me.tServer.TabIndex = 0
        '
        'LabelX6
        '
        Me.LabelX6.AutoSize = True
        '
        '
        '
        Me.LabelX6.BackgroundStyle.Class = ""
        Me.LabelX6.Location = New System.Drawing.Point(10, 11)
        Me.LabelX6.Name = "LabelX6"
        Me.LabelX6.Size = New System.Drawing.Size(67, 15)
        Me.LabelX6.TabIndex = 32
        Me.LabelX6.Text = "Masterserver"
        '
        'tDisplayName
        '
        Me.tDisplayName.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.tDisplayName.Border.Class = "TextBoxBorder"
        Me.tDisplayName.Location = New System.Drawing.Point(86, 36)
        Me.tDisplayName.Name = "tDisplayName"
        Me.tDisplayName.Size = New System.Drawing.Size(289, 20)
        Me.tDisplayName.TabIndex = 1
        '
        'tDescription
        '
        Me.tDescription.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.tDescription.Border.Class = "TextBoxBorder"
        Me.tDescription.Location = New System.Drawing.Point(86, 62)
        Me.tDescription.Multiline = True
        Me.tDescription.Name = "tDescription"
        Me.tDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tDescription.Size = New System.Drawing.Size(289, 101)
        Me.tDescription.TabIndex = 3
        '
        'LabelX3
        '
        Me.LabelX3.AutoSize = True
        '
        '
        '
        Me.LabelX3.BackgroundStyle.Class = ""
        Me.LabelX3.Location = New System.Drawing.Point(10, 37)
        Me.LabelX3.Name = "LabelX3"
        Me.LabelX3.Size = New System.Drawing.Size(32, 15)
        Me.LabelX3.TabIndex = 26
        Me.LabelX3.Text = "Name"
        '
        'LabelX1
        '
        Me.LabelX1.AutoSize = True
        '
        '
        '
        Me.LabelX1.BackgroundStyle.Class = ""
        Me.LabelX1.Location = New System.Drawing.Point(10, 63)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(70, 15)
        Me.LabelX1.TabIndex = 24
        Me.LabelX1.Text = "Beschreibung"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.ItemPanelHosts)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(386, 338)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Hosts"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'ItemPanelHosts
        '
        Me.ItemPanelHosts.AutoScroll = True
        '
        '
        '
        Me.ItemPanelHosts.BackgroundStyle.Class = "ItemPanel"
        Me.ItemPanelHosts.ContainerControlProcessDialogKey = True
        Me.ItemPanelHosts.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemPanelHosts.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.ItemPanelHosts.Location = New System.Drawing.Point(6, 6)
        Me.ItemPanelHosts.Name = "ItemPanelHosts"
        Me.ItemPanelHosts.Size = New System.Drawing.Size(369, 323)
        Me.ItemPanelHosts.TabIndex = 2
        Me.ItemPanelHosts.Text = "ItemPanel2"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.txtStorageInfo)
        Me.TabPage2.Controls.Add(Me.ItemPanelStorage)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(386, 338)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Storage"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ItemPanelStorage
        '
        Me.ItemPanelStorage.AutoScroll = True
        '
        '
        '
        Me.ItemPanelStorage.BackgroundStyle.Class = "ItemPanel"
        Me.ItemPanelStorage.ContainerControlProcessDialogKey = True
        Me.ItemPanelStorage.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemPanelStorage.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.ItemPanelStorage.Location = New System.Drawing.Point(6, 6)
        Me.ItemPanelStorage.Name = "ItemPanelStorage"
        Me.ItemPanelStorage.Size = New System.Drawing.Size(369, 211)
        Me.ItemPanelStorage.TabIndex = 0
        Me.ItemPanelStorage.Text = "ItemPanel1"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.ItemPanelNetwork)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(386, 338)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Netzwerk"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'ItemPanelNetwork
        '
        Me.ItemPanelNetwork.AutoScroll = True
        '
        '
        '
        Me.ItemPanelNetwork.BackgroundStyle.Class = "ItemPanel"
        Me.ItemPanelNetwork.ContainerControlProcessDialogKey = True
        Me.ItemPanelNetwork.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemPanelNetwork.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.ItemPanelNetwork.Location = New System.Drawing.Point(6, 6)
        Me.ItemPanelNetwork.Name = "ItemPanelNetwork"
        Me.ItemPanelNetwork.Size = New System.Drawing.Size(369, 323)
        Me.ItemPanelNetwork.TabIndex = 1
        Me.ItemPanelNetwork.Text = "ItemPanel2"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.AdvTree1)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(386, 338)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Sonstiges"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'AdvTree1
        '
        Me.AdvTree1.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.AdvTree1.AllowDrop = True
        Me.AdvTree1.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.AdvTree1.BackgroundStyle.Class = "TreeBorderKey"
        Me.AdvTree1.Controls.Add(Me.ContextMenuBar2)
        Me.AdvTree1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AdvTree1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.AdvTree1.Location = New System.Drawing.Point(3, 3)
        Me.AdvTree1.Name = "AdvTree1"
        Me.AdvTree1.NodesConnector = Me.NodeConnector1
        Me.AdvTree1.NodeStyle = Me.ElementStyle1
        Me.AdvTree1.PathSeparator = ";"
        Me.AdvTree1.Size = New System.Drawing.Size(380, 332)
        Me.AdvTree1.Styles.Add(Me.ElementStyle1)
        Me.AdvTree1.TabIndex = 2
        Me.AdvTree1.Text = "AdvTree1"
        '
        'ContextMenuBar2
        '
        Me.ContextMenuBar2.AntiAlias = True
        Me.ContextMenuBar2.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.ContextMenuBar2.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnPool, Me.Menu_XENServer, Me.Menu_VirtaulMachine, Me.Menu_Global})
        Me.ContextMenuBar2.Location = New System.Drawing.Point(323, 372)
        Me.ContextMenuBar2.Name = "ContextMenuBar2"
        Me.ContextMenuBar2.Size = New System.Drawing.Size(403, 25)
        Me.ContextMenuBar2.Stretch = True
        Me.ContextMenuBar2.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7
        Me.ContextMenuBar2.TabIndex = 0
        Me.ContextMenuBar2.TabStop = False
        Me.ContextMenuBar2.Text = "ContextMenuBar2"
        '
        'btnPool
        '
        Me.btnPool.AutoExpandOnClick = True
        Me.btnPool.Name = "btnPool"
        Me.btnPool.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnPoolRename, Me.Menu_XENPoolProperties})
        Me.btnPool.Text = "Pool"
        '
        'btnPoolRename
        '
        Me.btnPoolRename.Name = "btnPoolRename"
        Me.btnPoolRename.Text = "Pool &umbenennen"
        '
        'Menu_XENPoolProperties
        '
        Me.Menu_XENPoolProperties.BeginGroup = True
        Me.Menu_XENPoolProperties.Name = "Menu_XENPoolProperties"
        Me.Menu_XENPoolProperties.Text = "&Eigenschaften"
        '
        'Menu_XENServer
        '
        Me.Menu_XENServer.AutoExpandOnClick = True
        Me.Menu_XENServer.Name = "Menu_XENServer"
        Me.Menu_XENServer.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.Menu_XENServerConnect, Me.Menu_XENServerNewServer, Me.Menu_XENServer_Rename, Me.Menu_XENServer_RemoveFromPool, Me.Menu_XENServerImportServer, Me.Menu_XENServerRefresh, Me.Menu_XENServer_Properties})
        Me.Menu_XENServer.Text = "Server"
        '
        'Menu_XENServerConnect
        '
        Me.Menu_XENServerConnect.Image = Global.My.Resources.Resources.server_connection
        Me.Menu_XENServerConnect.Name = "Menu_XENServerConnect"
        Me.Menu_XENServerConnect.Text = "Verbinden"
        '
        'Menu_XENServerNewServer
        '
        Me.Menu_XENServerNewServer.BeginGroup = True
        Me.Menu_XENServerNewServer.Image = Global.My.Resources.Resources.server_from_client
        Me.Menu_XENServerNewServer.Name = "Menu_XENServerNewServer"
        Me.Menu_XENServerNewServer.Text = "Neue VM (Unzugeordnete Virtual Disk)"
        '
        'Menu_XENServer_Rename
        '
        Me.Menu_XENServer_Rename.BeginGroup = True
        Me.Menu_XENServer_Rename.Name = "Menu_XENServer_Rename"
        Me.Menu_XENServer_Rename.Text = "Server &umbenennen"
        '
        'Menu_XENServer_RemoveFromPool
        '
        Me.Menu_XENServer_RemoveFromPool.Name = "Menu_XENServer_RemoveFromPool"
        Me.Menu_XENServer_RemoveFromPool.Text = "Aus Pool entfernen..."
        '
        'Menu_XENServerImportServer
        '
        Me.Menu_XENServerImportServer.BeginGroup = True
        Me.Menu_XENServerImportServer.Image = Global.My.Resources.Resources.server_from_client
        Me.Menu_XENServerImportServer.Name = "Menu_XENServerImportServer"
        Me.Menu_XENServerImportServer.Text = "Import..."
        '
        'Menu_XENServerRefresh
        '
        Me.Menu_XENServerRefresh.BeginGroup = True
        Me.Menu_XENServerRefresh.Image = Global.My.Resources.Resources.server_preferences
        Me.Menu_XENServerRefresh.Name = "Menu_XENServerRefresh"
        Me.Menu_XENServerRefresh.Text = "Aktualisieren"
        '
        'Menu_XENServer_Properties
        '
        Me.Menu_XENServer_Properties.BeginGroup = True
        Me.Menu_XENServer_Properties.Name = "Menu_XENServer_Properties"
        Me.Menu_XENServer_Properties.Text = "Eigenschaften"
        '
        'Menu_VirtaulMachine
        '
        Me.Menu_VirtaulMachine.AutoExpandOnClick = True
        Me.Menu_VirtaulMachine.Name = "Menu_VirtaulMachine"
        Me.Menu_VirtaulMachine.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.Menu_Menu_VirtaulMachine_Backup, Me.Menu_Menu_VirtaulMachine_NewTask, Me.Menu_Menu_VirtaulMachine_Snapshot, Me.Menu_Menu_VirtaulMachine_Delete, Me.Menu_Menu_VirtaulMachine_PowerState, Me.Menu_Menu_VirtaulMachine_Rename, Me.Menu_Menu_VirtaulMachine_Properties})
        Me.Menu_VirtaulMachine.Text = "VM"
        '
        'Menu_Menu_VirtaulMachine_Backup
        '
        Me.Menu_Menu_VirtaulMachine_Backup.Image = Global.My.Resources.Resources.server_connection
        Me.Menu_Menu_VirtaulMachine_Backup.Name = "Menu_Menu_VirtaulMachine_Backup"
        Me.Menu_Menu_VirtaulMachine_Backup.Text = "Schnellsicherung..."
        '
        'Menu_Menu_VirtaulMachine_NewTask
        '
        Me.Menu_Menu_VirtaulMachine_NewTask.BeginGroup = True
        Me.Menu_Menu_VirtaulMachine_NewTask.Image = Global.My.Resources.Resources.server_time
        Me.Menu_Menu_VirtaulMachine_NewTask.Name = "Menu_Menu_VirtaulMachine_NewTask"
        Me.Menu_Menu_VirtaulMachine_NewTask.Text = "Sicherungsplan erstellen..."
        '
        'Menu_Menu_VirtaulMachine_Snapshot
        '
        Me.Menu_Menu_VirtaulMachine_Snapshot.Image = Global.My.Resources.Resources.data_delete
        Me.Menu_Menu_VirtaulMachine_Snapshot.Name = "Menu_Menu_VirtaulMachine_Snapshot"
        Me.Menu_Menu_VirtaulMachine_Snapshot.Text = "Snapshot löschen..."
        '
        'Menu_Menu_VirtaulMachine_Delete
        '
        Me.Menu_Menu_VirtaulMachine_Delete.BeginGroup = True
        Me.Menu_Menu_VirtaulMachine_Delete.Image = Global.My.Resources.Resources.data_delete
        Me.Menu_Menu_VirtaulMachine_Delete.Name = "Menu_Menu_VirtaulMachine_Delete"
        Me.Menu_Menu_VirtaulMachine_Delete.Text = "VM &löschen"
        '
        'Menu_Menu_VirtaulMachine_PowerState
        '
        Me.Menu_Menu_VirtaulMachine_PowerState.BeginGroup = True
        Me.Menu_Menu_VirtaulMachine_PowerState.Name = "Menu_Menu_VirtaulMachine_PowerState"
        Me.Menu_Menu_VirtaulMachine_PowerState.Text = "PowerState"
        '
        'Menu_Menu_VirtaulMachine_Rename
        '
        Me.Menu_Menu_VirtaulMachine_Rename.BeginGroup = True
        Me.Menu_Menu_VirtaulMachine_Rename.Name = "Menu_Menu_VirtaulMachine_Rename"
        Me.Menu_Menu_VirtaulMachine_Rename.Text = "VM &umbenennen"
        '
        'Menu_Menu_VirtaulMachine_Properties
        '
        Me.Menu_Menu_VirtaulMachine_Properties.BeginGroup = True
        Me.Menu_Menu_VirtaulMachine_Properties.Name = "Menu_Menu_VirtaulMachine_Properties"
        Me.Menu_Menu_VirtaulMachine_Properties.Text = "Eigenschaften"
        '
        'Menu_Global
        '
        Me.Menu_Global.AutoExpandOnClick = True
        Me.Menu_Global.Name = "Menu_Global"
        Me.Menu_Global.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.Menu_Global_Refresh})
        Me.Menu_Global.Text = "Background"
        '
        'Menu_Global_Refresh
        '
        Me.Menu_Global_Refresh.BeginGroup = True
        Me.Menu_Global_Refresh.Image = Global.My.Resources.Resources.server_preferences
        Me.Menu_Global_Refresh.Name = "Menu_Global_Refresh"
        Me.Menu_Global_Refresh.Text = "Aktualisieren"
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
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(3, 379)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(104, 28)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Aktualisieren"
        '
        'txtStorageInfo
        '
        Me.txtStorageInfo.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.txtStorageInfo.Border.Class = "TextBoxBorder"
        Me.txtStorageInfo.Location = New System.Drawing.Point(6, 223)
        Me.txtStorageInfo.Multiline = True
        Me.txtStorageInfo.Name = "txtStorageInfo"
        Me.txtStorageInfo.ReadOnly = True
        Me.txtStorageInfo.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtStorageInfo.Size = New System.Drawing.Size(369, 109)
        Me.txtStorageInfo.TabIndex = 4
        Me.txtStorageInfo.WordWrap = False
        '
        'fPoolProperties
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(400, 412)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PoolTab)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fPoolProperties"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Eigenschaften"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.PoolTab.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        CType(Me.AdvTree1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AdvTree1.ResumeLayout(False)
        CType(Me.ContextMenuBar2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents PoolTab As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents ItemPanelStorage As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX3 As DevComponents.DotNetBar.LabelX
    Friend WithEvents tDisplayName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents tDescription As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents tServer As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX6 As DevComponents.DotNetBar.LabelX
    Friend WithEvents ItemPanelNetwork As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents ContextMenuBar1 As DevComponents.DotNetBar.ContextMenuBar
    Friend WithEvents mnu_Tasks As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents ItemPanelHosts As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents mnu_SR As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem3 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents AdvTree1 As DevComponents.AdvTree.AdvTree
    Friend WithEvents ContextMenuBar2 As DevComponents.DotNetBar.ContextMenuBar
    Friend WithEvents btnPool As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnPoolRename As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENPoolProperties As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServer As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServerConnect As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServerNewServer As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServer_Rename As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServer_RemoveFromPool As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServerImportServer As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServerRefresh As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServer_Properties As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_VirtaulMachine As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_Backup As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_NewTask As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_Snapshot As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_Delete As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_PowerState As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_Rename As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_Properties As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Global As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Global_Refresh As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents NodeConnector1 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle1 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents btnExportMeta As System.Windows.Forms.Button
    Friend WithEvents txtStorageInfo As DevComponents.DotNetBar.Controls.TextBoxX

End Class
