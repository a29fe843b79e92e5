<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fServerProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtuuid = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX5 = New DevComponents.DotNetBar.LabelX()
        Me.tLinux = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX4 = New DevComponents.DotNetBar.LabelX()
        Me.tVersion = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.lblVersion = New DevComponents.DotNetBar.LabelX()
        Me.ContextMenuBar1 = New DevComponents.DotNetBar.ContextMenuBar()
        Me.mnu_Tasks = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem2 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem1 = New DevComponents.DotNetBar.ButtonItem()
        Me.tServer = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX6 = New DevComponents.DotNetBar.LabelX()
        Me.tDisplayName = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.tStatus = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.tDescription = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX3 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ItemPanelStorage = New DevComponents.DotNetBar.ItemPanel()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.ItemPanelNetwork = New DevComponents.DotNetBar.ItemPanel()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.ItemPanelTasks = New DevComponents.DotNetBar.ItemPanel()
        Me.TabDebug = New System.Windows.Forms.TabPage()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ButtonItem3 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem4 = New DevComponents.DotNetBar.ButtonItem()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabDebug.SuspendLayout()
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
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabDebug)
        Me.TabControl1.Location = New System.Drawing.Point(3, 7)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(394, 366)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtuuid)
        Me.TabPage1.Controls.Add(Me.LabelX5)
        Me.TabPage1.Controls.Add(Me.tLinux)
        Me.TabPage1.Controls.Add(Me.LabelX4)
        Me.TabPage1.Controls.Add(Me.tVersion)
        Me.TabPage1.Controls.Add(Me.lblVersion)
        Me.TabPage1.Controls.Add(Me.ContextMenuBar1)
        Me.TabPage1.Controls.Add(Me.tServer)
        Me.TabPage1.Controls.Add(Me.LabelX6)
        Me.TabPage1.Controls.Add(Me.tDisplayName)
        Me.TabPage1.Controls.Add(Me.tStatus)
        Me.TabPage1.Controls.Add(Me.tDescription)
        Me.TabPage1.Controls.Add(Me.LabelX3)
        Me.TabPage1.Controls.Add(Me.LabelX2)
        Me.TabPage1.Controls.Add(Me.LabelX1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(386, 340)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Allgemein"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'txtuuid
        '
        Me.txtuuid.BackColor = System.Drawing.SystemColors.Control
        '
        '
        '
        Me.txtuuid.Border.Class = "TextBoxBorder"
        Me.txtuuid.Location = New System.Drawing.Point(86, 243)
        Me.txtuuid.Name = "txtuuid"
        Me.txtuuid.ReadOnly = True
        Me.txtuuid.Size = New System.Drawing.Size(289, 20)
        Me.txtuuid.TabIndex = 37
        '
        'LabelX5
        '
        Me.LabelX5.AutoSize = True
        '
        '
        '
        Me.LabelX5.BackgroundStyle.Class = ""
        Me.LabelX5.Location = New System.Drawing.Point(10, 244)
        Me.LabelX5.Name = "LabelX5"
        Me.LabelX5.Size = New System.Drawing.Size(23, 15)
        Me.LabelX5.TabIndex = 38
        Me.LabelX5.Text = "uuid"
        '
        'tLinux
        '
        Me.tLinux.BackColor = System.Drawing.SystemColors.Control
        '
        '
        '
        Me.tLinux.Border.Class = "TextBoxBorder"
        Me.tLinux.Location = New System.Drawing.Point(86, 217)
        Me.tLinux.Name = "tLinux"
        Me.tLinux.ReadOnly = True
        Me.tLinux.Size = New System.Drawing.Size(289, 20)
        Me.tLinux.TabIndex = 35
        '
        'LabelX4
        '
        Me.LabelX4.AutoSize = True
        '
        '
        '
        Me.LabelX4.BackgroundStyle.Class = ""
        Me.LabelX4.Location = New System.Drawing.Point(10, 218)
        Me.LabelX4.Name = "LabelX4"
        Me.LabelX4.Size = New System.Drawing.Size(29, 15)
        Me.LabelX4.TabIndex = 36
        Me.LabelX4.Text = "Linux"
        '
        'tVersion
        '
        Me.tVersion.BackColor = System.Drawing.SystemColors.Control
        '
        '
        '
        Me.tVersion.Border.Class = "TextBoxBorder"
        Me.tVersion.Location = New System.Drawing.Point(86, 191)
        Me.tVersion.Name = "tVersion"
        Me.tVersion.ReadOnly = True
        Me.tVersion.Size = New System.Drawing.Size(289, 20)
        Me.tVersion.TabIndex = 33
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        '
        '
        '
        Me.lblVersion.BackgroundStyle.Class = ""
        Me.lblVersion.Location = New System.Drawing.Point(10, 192)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(40, 15)
        Me.lblVersion.TabIndex = 34
        Me.lblVersion.Text = "Version"
        '
        'ContextMenuBar1
        '
        '
        '
        '
        Me.ContextMenuBar1.AntiAlias = True
        Me.ContextMenuBar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.mnu_Tasks})
        Me.ContextMenuBar1.Location = New System.Drawing.Point(129, 298)
        Me.ContextMenuBar1.Name = "ContextMenuBar1"
        Me.ContextMenuBar1.Size = New System.Drawing.Size(194, 25)
        Me.ContextMenuBar1.Stretch = True
        Me.ContextMenuBar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ContextMenuBar1.TabIndex = 2
        Me.ContextMenuBar1.TabStop = False
        Me.ContextMenuBar1.Text = "ContextMenuBar1"
        '
        'mnu_Tasks
        '
        Me.mnu_Tasks.AutoExpandOnClick = True
        Me.mnu_Tasks.Name = "mnu_Tasks"
        Me.mnu_Tasks.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem2, Me.ButtonItem1, Me.ButtonItem3, Me.ButtonItem4})
        Me.mnu_Tasks.Text = "Task"
        '
        'ButtonItem2
        '
        Me.ButtonItem2.Name = "ButtonItem2"
        Me.ButtonItem2.Text = "Diesen Task beenden"
        '
        'ButtonItem1
        '
        Me.ButtonItem1.BeginGroup = True
        Me.ButtonItem1.Name = "ButtonItem1"
        Me.ButtonItem1.Text = "Alle XenBackup Tasks beenden"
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
        Me.LabelX6.Size = New System.Drawing.Size(35, 15)
        Me.LabelX6.TabIndex = 32
        Me.LabelX6.Text = "Server"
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
        'tStatus
        '
        Me.tStatus.BackColor = System.Drawing.SystemColors.Control
        '
        '
        '
        Me.tStatus.Border.Class = "TextBoxBorder"
        Me.tStatus.Location = New System.Drawing.Point(86, 62)
        Me.tStatus.Name = "tStatus"
        Me.tStatus.ReadOnly = True
        Me.tStatus.Size = New System.Drawing.Size(289, 20)
        Me.tStatus.TabIndex = 2
        '
        'tDescription
        '
        Me.tDescription.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.tDescription.Border.Class = "TextBoxBorder"
        Me.tDescription.Location = New System.Drawing.Point(86, 88)
        Me.tDescription.Multiline = True
        Me.tDescription.Name = "tDescription"
        Me.tDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tDescription.Size = New System.Drawing.Size(289, 97)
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
        'LabelX2
        '
        Me.LabelX2.AutoSize = True
        '
        '
        '
        Me.LabelX2.BackgroundStyle.Class = ""
        Me.LabelX2.Location = New System.Drawing.Point(10, 63)
        Me.LabelX2.Name = "LabelX2"
        Me.LabelX2.Size = New System.Drawing.Size(34, 15)
        Me.LabelX2.TabIndex = 25
        Me.LabelX2.Text = "Status"
        '
        'LabelX1
        '
        Me.LabelX1.AutoSize = True
        '
        '
        '
        Me.LabelX1.BackgroundStyle.Class = ""
        Me.LabelX1.Location = New System.Drawing.Point(10, 89)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(70, 15)
        Me.LabelX1.TabIndex = 24
        Me.LabelX1.Text = "Beschreibung"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ItemPanelStorage)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(386, 340)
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
        Me.ItemPanelStorage.Size = New System.Drawing.Size(369, 323)
        Me.ItemPanelStorage.TabIndex = 0
        Me.ItemPanelStorage.Text = "ItemPanel1"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.ItemPanelNetwork)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(386, 340)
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
        Me.TabPage4.Controls.Add(Me.ItemPanelTasks)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(386, 340)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Tasks"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'ItemPanelTasks
        '
        Me.ItemPanelTasks.AutoScroll = True
        '
        '
        '
        Me.ItemPanelTasks.BackgroundStyle.Class = "ItemPanel"
        Me.ItemPanelTasks.ContainerControlProcessDialogKey = True
        Me.ItemPanelTasks.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemPanelTasks.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.ItemPanelTasks.Location = New System.Drawing.Point(6, 6)
        Me.ItemPanelTasks.Name = "ItemPanelTasks"
        Me.ItemPanelTasks.Size = New System.Drawing.Size(369, 323)
        Me.ItemPanelTasks.TabIndex = 2
        Me.ItemPanelTasks.Text = "ItemPanel2"
        '
        'TabDebug
        '
        Me.TabDebug.Controls.Add(Me.Button3)
        Me.TabDebug.Controls.Add(Me.Button2)
        Me.TabDebug.Location = New System.Drawing.Point(4, 22)
        Me.TabDebug.Name = "TabDebug"
        Me.TabDebug.Padding = New System.Windows.Forms.Padding(3)
        Me.TabDebug.Size = New System.Drawing.Size(386, 340)
        Me.TabDebug.TabIndex = 4
        Me.TabDebug.Text = "Debug"
        Me.TabDebug.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(18, 50)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(104, 28)
        Me.Button3.TabIndex = 38
        Me.Button3.Text = "SendToXenTest"
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(18, 16)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(104, 28)
        Me.Button2.TabIndex = 37
        Me.Button2.Text = "Plugin-Test (HI)"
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
        'ButtonItem3
        '
        Me.ButtonItem3.Name = "ButtonItem3"
        Me.ButtonItem3.Text = "Alle fehlgeschlagenen Tasks beenden"
        '
        'ButtonItem4
        '
        Me.ButtonItem4.Name = "ButtonItem4"
        Me.ButtonItem4.Text = "Alle erfolgreichen Tasks beenden"
        '
        'fServerProperties
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(400, 412)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fServerProperties"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Eigenschaften"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabDebug.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents ItemPanelStorage As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX3 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents tDisplayName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents tStatus As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents tDescription As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents tServer As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX6 As DevComponents.DotNetBar.LabelX
    Friend WithEvents ItemPanelNetwork As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents ItemPanelTasks As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents ContextMenuBar1 As DevComponents.DotNetBar.ContextMenuBar
    Friend WithEvents mnu_Tasks As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ButtonItem1 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents tVersion As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblVersion As DevComponents.DotNetBar.LabelX
    Friend WithEvents tLinux As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX4 As DevComponents.DotNetBar.LabelX
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TabDebug As System.Windows.Forms.TabPage
    Friend WithEvents txtuuid As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX5 As DevComponents.DotNetBar.LabelX
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents ButtonItem3 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem4 As DevComponents.DotNetBar.ButtonItem

End Class
