<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XENBrowserControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ContextMenuBar1 = New DevComponents.DotNetBar.ContextMenuBar
        Me.btnPool = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem2 = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_Pool_NewTask = New DevComponents.DotNetBar.ButtonItem
        Me.btnPoolRename = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem3 = New DevComponents.DotNetBar.ButtonItem
        Me.btnSSHTools2 = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENPoolProperties = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServer = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServerConnect = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_Server_NewTask = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServerNewServer = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServer_Rename = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServer_RemoveFromPool = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServerImportServer = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServerRefresh = New DevComponents.DotNetBar.ButtonItem
        Me.btnSSHTools = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem4 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem6 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem1 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem5 = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServerRestartServer = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServer_Properties = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_VirtaulMachine = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_Backup = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_NewTask = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_Snapshot = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_Delete = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_PowerState = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_Rename = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_XENServerRDP = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Menu_VirtaulMachine_Properties = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Global = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Global_Refresh = New DevComponents.DotNetBar.ButtonItem
        Me.Menu_Service = New DevComponents.DotNetBar.ButtonItem
        Me.AdvTree1 = New DevComponents.AdvTree.AdvTree
        Me.NodeConnector1 = New DevComponents.AdvTree.NodeConnector
        Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle
        Me.MyServiceController = New XENBackupServiceController
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AdvTree1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AdvTree1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuBar1
        '
        Me.ContextMenuBar1.DockSide = DevComponents.DotNetBar.eDockSide.Document
        Me.ContextMenuBar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnPool, Me.Menu_XENServer, Me.Menu_VirtaulMachine, Me.Menu_Global, Me.Menu_Service})
        Me.ContextMenuBar1.Location = New System.Drawing.Point(323, 3)
        Me.ContextMenuBar1.Name = "ContextMenuBar1"
        Me.ContextMenuBar1.Size = New System.Drawing.Size(403, 25)
        Me.ContextMenuBar1.Stretch = True
        Me.ContextMenuBar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ContextMenuBar1.TabIndex = 0
        Me.ContextMenuBar1.TabStop = False
        Me.ContextMenuBar1.Text = "ContextMenuBar1"
        '
        'btnPool
        '
        Me.btnPool.AutoExpandOnClick = True
        Me.btnPool.Name = "btnPool"
        Me.btnPool.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem2, Me.Menu_Menu_Pool_NewTask, Me.btnPoolRename, Me.ButtonItem3, Me.btnSSHTools2, Me.Menu_XENPoolProperties})
        Me.btnPool.Text = "Pool"
        '
        'ButtonItem2
        '
        Me.ButtonItem2.Image = Global.My.Resources.Resources.server_connection
        Me.ButtonItem2.Name = "ButtonItem2"
        Me.ButtonItem2.Text = "Trennen"
        '
        'Menu_Menu_Pool_NewTask
        '
        Me.Menu_Menu_Pool_NewTask.BeginGroup = True
        Me.Menu_Menu_Pool_NewTask.Image = Global.My.Resources.Resources.server_time
        Me.Menu_Menu_Pool_NewTask.Name = "Menu_Menu_Pool_NewTask"
        Me.Menu_Menu_Pool_NewTask.Text = "Sicherungsplan für Pool erstellen..."
        Me.Menu_Menu_Pool_NewTask.Visible = False
        '
        'btnPoolRename
        '
        Me.btnPoolRename.BeginGroup = True
        Me.btnPoolRename.Name = "btnPoolRename"
        Me.btnPoolRename.Text = "Pool &umbenennen"
        '
        'ButtonItem3
        '
        Me.ButtonItem3.BeginGroup = True
        Me.ButtonItem3.Image = Global.My.Resources.Resources.server_preferences
        Me.ButtonItem3.Name = "ButtonItem3"
        Me.ButtonItem3.Text = "Aktualisieren"
        '
        'btnSSHTools2
        '
        Me.btnSSHTools2.BeginGroup = True
        Me.btnSSHTools2.Name = "btnSSHTools2"
        Me.btnSSHTools2.Text = "SSH-Tools"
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
        Me.Menu_XENServer.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.Menu_XENServerConnect, Me.Menu_Menu_Server_NewTask, Me.Menu_XENServerNewServer, Me.Menu_XENServer_Rename, Me.Menu_XENServer_RemoveFromPool, Me.Menu_XENServerImportServer, Me.Menu_XENServerRefresh, Me.btnSSHTools, Me.Menu_XENServerRestartServer, Me.Menu_XENServer_Properties})
        Me.Menu_XENServer.Text = "Server"
        '
        'Menu_XENServerConnect
        '
        Me.Menu_XENServerConnect.Image = Global.My.Resources.Resources.server_connection
        Me.Menu_XENServerConnect.Name = "Menu_XENServerConnect"
        Me.Menu_XENServerConnect.Text = "Verbinden"
        '
        'Menu_Menu_Server_NewTask
        '
        Me.Menu_Menu_Server_NewTask.BeginGroup = True
        Me.Menu_Menu_Server_NewTask.Image = Global.My.Resources.Resources.server_time
        Me.Menu_Menu_Server_NewTask.Name = "Menu_Menu_Server_NewTask"
        Me.Menu_Menu_Server_NewTask.Text = "Sicherungsplan für Pool erstellen..."
        Me.Menu_Menu_Server_NewTask.Visible = False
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
        'btnSSHTools
        '
        Me.btnSSHTools.BeginGroup = True
        Me.btnSSHTools.Name = "btnSSHTools"
        Me.btnSSHTools.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem4, Me.ButtonItem6, Me.ButtonItem1, Me.ButtonItem5})
        Me.btnSSHTools.Text = "SSH-Tools"
        '
        'ButtonItem4
        '
        Me.ButtonItem4.Name = "ButtonItem4"
        Me.ButtonItem4.Text = "Pool Datenbank herunterladen..."
        '
        'ButtonItem6
        '
        Me.ButtonItem6.ForeColor = System.Drawing.Color.Red
        Me.ButtonItem6.HotForeColor = System.Drawing.Color.Red
        Me.ButtonItem6.Name = "ButtonItem6"
        Me.ButtonItem6.Text = "Pool Datenbank wiederherstellen..."
        '
        'ButtonItem1
        '
        Me.ButtonItem1.Name = "ButtonItem1"
        Me.ButtonItem1.Text = "Pool Datenbank wiederherstellen (Erzwingen!)..."
        Me.ButtonItem1.Visible = False
        '
        'ButtonItem5
        '
        Me.ButtonItem5.BeginGroup = True
        Me.ButtonItem5.Name = "ButtonItem5"
        Me.ButtonItem5.Text = "Freier Speicher..."
        '
        'Menu_XENServerRestartServer
        '
        Me.Menu_XENServerRestartServer.BeginGroup = True
        Me.Menu_XENServerRestartServer.Image = Global.My.Resources.Resources.gear_replace
        Me.Menu_XENServerRestartServer.Name = "Menu_XENServerRestartServer"
        Me.Menu_XENServerRestartServer.Text = "Neustart"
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
        Me.Menu_VirtaulMachine.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.Menu_Menu_VirtaulMachine_Backup, Me.Menu_Menu_VirtaulMachine_NewTask, Me.Menu_Menu_VirtaulMachine_Snapshot, Me.Menu_Menu_VirtaulMachine_Delete, Me.Menu_Menu_VirtaulMachine_PowerState, Me.Menu_Menu_VirtaulMachine_Rename, Me.Menu_XENServerRDP, Me.Menu_Menu_VirtaulMachine_Properties})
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
        Me.Menu_Menu_VirtaulMachine_NewTask.Text = "Sicherungsplan für VM erstellen..."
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
        'Menu_XENServerRDP
        '
        Me.Menu_XENServerRDP.BeginGroup = True
        Me.Menu_XENServerRDP.Image = Global.My.Resources.Resources.element_run
        Me.Menu_XENServerRDP.Name = "Menu_XENServerRDP"
        Me.Menu_XENServerRDP.Text = "Remote Desktop Verbindung..."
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
        Me.Menu_Global_Refresh.Enabled = False
        Me.Menu_Global_Refresh.Image = Global.My.Resources.Resources.server_preferences
        Me.Menu_Global_Refresh.Name = "Menu_Global_Refresh"
        Me.Menu_Global_Refresh.Text = "Aktualisieren"
        '
        'Menu_Service
        '
        Me.Menu_Service.AutoExpandOnClick = True
        Me.Menu_Service.Name = "Menu_Service"
        Me.Menu_Service.Text = "Service"
        '
        'AdvTree1
        '
        Me.AdvTree1.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.AdvTree1.AllowDrop = True
        Me.AdvTree1.BackColor = System.Drawing.SystemColors.Window
        Me.AdvTree1.BackgroundStyle.Class = "TreeBorderKey"
        Me.AdvTree1.Controls.Add(Me.ContextMenuBar1)
        Me.AdvTree1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AdvTree1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.AdvTree1.Location = New System.Drawing.Point(0, 0)
        Me.AdvTree1.Name = "AdvTree1"
        Me.AdvTree1.NodesConnector = Me.NodeConnector1
        Me.AdvTree1.NodeStyle = Me.ElementStyle1
        Me.AdvTree1.PathSeparator = ";"
        Me.AdvTree1.Size = New System.Drawing.Size(799, 540)
        Me.AdvTree1.Styles.Add(Me.ElementStyle1)
        Me.AdvTree1.TabIndex = 1
        Me.AdvTree1.Text = "AdvTree1"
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
        'MyServiceController
        '
        Me.MyServiceController.Owner = Nothing
        '
        'XENBrowserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.AdvTree1)
        Me.Name = "XENBrowserControl"
        Me.Size = New System.Drawing.Size(799, 540)
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AdvTree1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AdvTree1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ContextMenuBar1 As DevComponents.DotNetBar.ContextMenuBar
    Friend WithEvents btnPool As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnPoolRename As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents AdvTree1 As DevComponents.AdvTree.AdvTree
    Friend WithEvents NodeConnector1 As DevComponents.AdvTree.NodeConnector
    Friend WithEvents ElementStyle1 As DevComponents.DotNetBar.ElementStyle
    Friend WithEvents Menu_XENServer As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServerConnect As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServerNewServer As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServerImportServer As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServerRefresh As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServer_Properties As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_VirtaulMachine As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_Backup As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_NewTask As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_Snapshot As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_PowerState As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_Properties As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_Delete As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_VirtaulMachine_Rename As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServer_Rename As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Global As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Global_Refresh As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServer_RemoveFromPool As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENPoolProperties As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem3 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServerRestartServer As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_XENServerRDP As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Service As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents MyServiceController As XENBackupServiceController
    Friend WithEvents btnSSHTools As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem4 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem5 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem6 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnSSHTools2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_Server_NewTask As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Menu_Menu_Pool_NewTask As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem1 As DevComponents.DotNetBar.ButtonItem

End Class
