<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fMachineProperties
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.tStatus = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.txtPCIBus = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX7 = New DevComponents.DotNetBar.LabelX()
        Me.ContextMenuBar1 = New DevComponents.DotNetBar.ContextMenuBar()
        Me.mnuVDI = New DevComponents.DotNetBar.ButtonItem()
        Me.btn_MoveVDI = New DevComponents.DotNetBar.ButtonItem()
        Me.btn_CopyVDI = New DevComponents.DotNetBar.ButtonItem()
        Me.mnuSnap = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem2 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnExportMeta = New System.Windows.Forms.Button()
        Me.tUUID = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX4 = New DevComponents.DotNetBar.LabelX()
        Me.tServer = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX6 = New DevComponents.DotNetBar.LabelX()
        Me.tDisplayName = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.tDescription = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX3 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.ItemPanelVDI = New DevComponents.DotNetBar.ItemPanel()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ItemPanel1 = New DevComponents.DotNetBar.ItemPanel()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.ItemPanel2 = New DevComponents.DotNetBar.ItemPanel()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.LVGuestMetrics = New DevComponents.DotNetBar.Controls.ListViewEx()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblBios = New DevComponents.DotNetBar.LabelX()
        Me.txtBIOS = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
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
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Location = New System.Drawing.Point(3, 7)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(394, 366)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtBIOS)
        Me.TabPage1.Controls.Add(Me.lblBios)
        Me.TabPage1.Controls.Add(Me.tStatus)
        Me.TabPage1.Controls.Add(Me.txtPCIBus)
        Me.TabPage1.Controls.Add(Me.LabelX7)
        Me.TabPage1.Controls.Add(Me.ContextMenuBar1)
        Me.TabPage1.Controls.Add(Me.btnExportMeta)
        Me.TabPage1.Controls.Add(Me.tUUID)
        Me.TabPage1.Controls.Add(Me.LabelX4)
        Me.TabPage1.Controls.Add(Me.tServer)
        Me.TabPage1.Controls.Add(Me.LabelX6)
        Me.TabPage1.Controls.Add(Me.tDisplayName)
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
        'tStatus
        '
        Me.tStatus.DisplayMember = "Text"
        Me.tStatus.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.tStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tStatus.FormattingEnabled = True
        Me.tStatus.ItemHeight = 14
        Me.tStatus.Location = New System.Drawing.Point(86, 62)
        Me.tStatus.Name = "tStatus"
        Me.tStatus.Size = New System.Drawing.Size(289, 20)
        Me.tStatus.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.tStatus.TabIndex = 41
        '
        'txtPCIBus
        '
        Me.txtPCIBus.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.txtPCIBus.Border.Class = "TextBoxBorder"
        Me.txtPCIBus.Location = New System.Drawing.Point(86, 189)
        Me.txtPCIBus.Name = "txtPCIBus"
        Me.txtPCIBus.Size = New System.Drawing.Size(289, 20)
        Me.txtPCIBus.TabIndex = 37
        '
        'LabelX7
        '
        Me.LabelX7.AutoSize = True
        '
        '
        '
        Me.LabelX7.BackgroundStyle.Class = ""
        Me.LabelX7.Location = New System.Drawing.Point(10, 190)
        Me.LabelX7.Name = "LabelX7"
        Me.LabelX7.Size = New System.Drawing.Size(43, 15)
        Me.LabelX7.TabIndex = 36
        Me.LabelX7.Text = "PCI Bus"
        '
        'ContextMenuBar1
        '
        Me.ContextMenuBar1.AntiAlias = True
        Me.ContextMenuBar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.mnuVDI, Me.mnuSnap})
        Me.ContextMenuBar1.Location = New System.Drawing.Point(180, 294)
        Me.ContextMenuBar1.Name = "ContextMenuBar1"
        Me.ContextMenuBar1.Size = New System.Drawing.Size(200, 25)
        Me.ContextMenuBar1.Stretch = True
        Me.ContextMenuBar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ContextMenuBar1.TabIndex = 2
        Me.ContextMenuBar1.TabStop = False
        Me.ContextMenuBar1.Text = "ContextMenuBar1"
        '
        'mnuVDI
        '
        Me.mnuVDI.AutoExpandOnClick = True
        Me.mnuVDI.Name = "mnuVDI"
        Me.mnuVDI.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btn_MoveVDI, Me.btn_CopyVDI})
        Me.mnuVDI.Text = "VDI"
        '
        'btn_MoveVDI
        '
        Me.btn_MoveVDI.Image = Global.My.Resources.Resources.document_exchange
        Me.btn_MoveVDI.Name = "btn_MoveVDI"
        Me.btn_MoveVDI.Text = "Verschieben nach"
        '
        'btn_CopyVDI
        '
        Me.btn_CopyVDI.BeginGroup = True
        Me.btn_CopyVDI.Image = Global.My.Resources.Resources.copy
        Me.btn_CopyVDI.Name = "btn_CopyVDI"
        Me.btn_CopyVDI.Text = "Kopieren nach"
        '
        'mnuSnap
        '
        Me.mnuSnap.AutoExpandOnClick = True
        Me.mnuSnap.Name = "mnuSnap"
        Me.mnuSnap.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem2})
        Me.mnuSnap.Text = "Snap"
        '
        'ButtonItem2
        '
        Me.ButtonItem2.Image = Global.My.Resources.Resources.data_delete
        Me.ButtonItem2.Name = "ButtonItem2"
        Me.ButtonItem2.Text = "Snapshot löschen.."
        '
        'btnExportMeta
        '
        Me.btnExportMeta.Location = New System.Drawing.Point(86, 269)
        Me.btnExportMeta.Name = "btnExportMeta"
        Me.btnExportMeta.Size = New System.Drawing.Size(111, 30)
        Me.btnExportMeta.TabIndex = 35
        Me.btnExportMeta.Text = "Export MetaData"
        Me.btnExportMeta.UseVisualStyleBackColor = True
        '
        'tUUID
        '
        Me.tUUID.BackColor = System.Drawing.SystemColors.Control
        '
        '
        '
        Me.tUUID.Border.Class = "TextBoxBorder"
        Me.tUUID.Location = New System.Drawing.Point(86, 163)
        Me.tUUID.Name = "tUUID"
        Me.tUUID.ReadOnly = True
        Me.tUUID.Size = New System.Drawing.Size(289, 20)
        Me.tUUID.TabIndex = 33
        '
        'LabelX4
        '
        Me.LabelX4.AutoSize = True
        '
        '
        '
        Me.LabelX4.BackgroundStyle.Class = ""
        Me.LabelX4.Location = New System.Drawing.Point(10, 164)
        Me.LabelX4.Name = "LabelX4"
        Me.LabelX4.Size = New System.Drawing.Size(23, 15)
        Me.LabelX4.TabIndex = 34
        Me.LabelX4.Text = "uuid"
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
        Me.tDescription.Size = New System.Drawing.Size(289, 69)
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
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.ItemPanelVDI)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(386, 340)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Virtual Disks"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'ItemPanelVDI
        '
        '
        '
        '
        Me.ItemPanelVDI.BackgroundStyle.Class = "ItemPanel"
        Me.ItemPanelVDI.ContainerControlProcessDialogKey = True
        Me.ItemPanelVDI.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemPanelVDI.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.ItemPanelVDI.Location = New System.Drawing.Point(6, 6)
        Me.ItemPanelVDI.Name = "ItemPanelVDI"
        Me.ItemPanelVDI.Size = New System.Drawing.Size(369, 323)
        Me.ItemPanelVDI.TabIndex = 1
        Me.ItemPanelVDI.Text = "ItemPanel3"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ItemPanel1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(386, 340)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Geräte"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ItemPanel1
        '
        '
        '
        '
        Me.ItemPanel1.BackgroundStyle.Class = "ItemPanel"
        Me.ItemPanel1.ContainerControlProcessDialogKey = True
        Me.ItemPanel1.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemPanel1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.ItemPanel1.Location = New System.Drawing.Point(6, 6)
        Me.ItemPanel1.Name = "ItemPanel1"
        Me.ItemPanel1.Size = New System.Drawing.Size(369, 323)
        Me.ItemPanel1.TabIndex = 0
        Me.ItemPanel1.Text = "ItemPanel1"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.ItemPanel2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(386, 340)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Snapshots"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'ItemPanel2
        '
        '
        '
        '
        Me.ItemPanel2.BackgroundStyle.Class = "ItemPanel"
        Me.ItemPanel2.ContainerControlProcessDialogKey = True
        Me.ItemPanel2.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemPanel2.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.ItemPanel2.Location = New System.Drawing.Point(6, 6)
        Me.ItemPanel2.Name = "ItemPanel2"
        Me.ItemPanel2.Size = New System.Drawing.Size(369, 323)
        Me.ItemPanel2.TabIndex = 1
        Me.ItemPanel2.Text = "ItemPanel2"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.LVGuestMetrics)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(386, 340)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Systeminfo"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'LVGuestMetrics
        '
        '
        '
        '
        Me.LVGuestMetrics.Border.Class = "ListViewBorder"
        Me.LVGuestMetrics.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.LVGuestMetrics.FullRowSelect = True
        Me.LVGuestMetrics.GridLines = True
        Me.LVGuestMetrics.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.LVGuestMetrics.Location = New System.Drawing.Point(6, 6)
        Me.LVGuestMetrics.MultiSelect = False
        Me.LVGuestMetrics.Name = "LVGuestMetrics"
        Me.LVGuestMetrics.Size = New System.Drawing.Size(374, 328)
        Me.LVGuestMetrics.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.LVGuestMetrics.TabIndex = 0
        Me.LVGuestMetrics.UseCompatibleStateImageBehavior = False
        Me.LVGuestMetrics.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 93
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Width = 278
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(7, 378)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(104, 28)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Aktualisieren"
        '
        'lblBios
        '
        Me.lblBios.AutoSize = True
        '
        '
        '
        Me.lblBios.BackgroundStyle.Class = ""
        Me.lblBios.Location = New System.Drawing.Point(10, 216)
        Me.lblBios.Name = "lblBios"
        Me.lblBios.Size = New System.Drawing.Size(29, 15)
        Me.lblBios.TabIndex = 42
        Me.lblBios.Text = "BIOS"
        '
        'txtBIOS
        '
        Me.txtBIOS.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.txtBIOS.Border.Class = "TextBoxBorder"
        Me.txtBIOS.Location = New System.Drawing.Point(86, 215)
        Me.txtBIOS.Multiline = True
        Me.txtBIOS.Name = "txtBIOS"
        Me.txtBIOS.ReadOnly = True
        Me.txtBIOS.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtBIOS.Size = New System.Drawing.Size(289, 41)
        Me.txtBIOS.TabIndex = 43
        '
        'fMachineProperties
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
        Me.Name = "fMachineProperties"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Eigenschaften"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents ItemPanel1 As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX3 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents tDisplayName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents tDescription As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents tServer As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX6 As DevComponents.DotNetBar.LabelX
    Friend WithEvents tUUID As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX4 As DevComponents.DotNetBar.LabelX
    Friend WithEvents ItemPanel2 As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents LVGuestMetrics As DevComponents.DotNetBar.Controls.ListViewEx
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnExportMeta As System.Windows.Forms.Button
    Friend WithEvents ContextMenuBar1 As DevComponents.DotNetBar.ContextMenuBar
    Friend WithEvents mnuVDI As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btn_MoveVDI As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents ItemPanelVDI As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtPCIBus As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX7 As DevComponents.DotNetBar.LabelX
    Friend WithEvents tStatus As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents mnuSnap As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btn_CopyVDI As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents txtBIOS As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblBios As DevComponents.DotNetBar.LabelX

End Class
