<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fNewVM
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
        Me.ISOItems = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.LabelX11 = New DevComponents.DotNetBar.LabelX()
        Me.CPUPrio = New DevComponents.Editors.IntegerInput()
        Me.LabelX10 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX9 = New DevComponents.DotNetBar.LabelX()
        Me.VCPUs = New DevComponents.Editors.IntegerInput()
        Me.LabelX8 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX7 = New DevComponents.DotNetBar.LabelX()
        Me.Memory = New DevComponents.Editors.IntegerInput()
        Me.LabelX5 = New DevComponents.DotNetBar.LabelX()
        Me.lblVMInfo = New DevComponents.DotNetBar.LabelX()
        Me.cboVDI = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.lblVDI = New DevComponents.DotNetBar.LabelX()
        Me.Storages = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX()
        Me.Templates = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.LabelX4 = New DevComponents.DotNetBar.LabelX()
        Me.tServer = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX6 = New DevComponents.DotNetBar.LabelX()
        Me.tDisplayName = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.tDescription = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX3 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.CPUPrio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VCPUs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Memory, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(270, 469)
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
        Me.OK_Button.Text = "Erstellen"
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
        Me.TabControl1.Location = New System.Drawing.Point(3, 7)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(447, 459)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.ISOItems)
        Me.TabPage1.Controls.Add(Me.LabelX11)
        Me.TabPage1.Controls.Add(Me.CPUPrio)
        Me.TabPage1.Controls.Add(Me.LabelX10)
        Me.TabPage1.Controls.Add(Me.LabelX9)
        Me.TabPage1.Controls.Add(Me.VCPUs)
        Me.TabPage1.Controls.Add(Me.LabelX8)
        Me.TabPage1.Controls.Add(Me.LabelX7)
        Me.TabPage1.Controls.Add(Me.Memory)
        Me.TabPage1.Controls.Add(Me.LabelX5)
        Me.TabPage1.Controls.Add(Me.lblVMInfo)
        Me.TabPage1.Controls.Add(Me.cboVDI)
        Me.TabPage1.Controls.Add(Me.lblVDI)
        Me.TabPage1.Controls.Add(Me.Storages)
        Me.TabPage1.Controls.Add(Me.LabelX2)
        Me.TabPage1.Controls.Add(Me.Templates)
        Me.TabPage1.Controls.Add(Me.LabelX4)
        Me.TabPage1.Controls.Add(Me.tServer)
        Me.TabPage1.Controls.Add(Me.LabelX6)
        Me.TabPage1.Controls.Add(Me.tDisplayName)
        Me.TabPage1.Controls.Add(Me.tDescription)
        Me.TabPage1.Controls.Add(Me.LabelX3)
        Me.TabPage1.Controls.Add(Me.LabelX1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(439, 433)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Allgemein"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'ISOItems
        '
        Me.ISOItems.DisplayMember = "Text"
        Me.ISOItems.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ISOItems.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ISOItems.Enabled = False
        Me.ISOItems.FormattingEnabled = True
        Me.ISOItems.ItemHeight = 14
        Me.ISOItems.Location = New System.Drawing.Point(114, 336)
        Me.ISOItems.Name = "ISOItems"
        Me.ISOItems.Size = New System.Drawing.Size(319, 20)
        Me.ISOItems.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ISOItems.TabIndex = 53
        '
        'LabelX11
        '
        Me.LabelX11.AutoSize = True
        '
        '
        '
        Me.LabelX11.BackgroundStyle.Class = ""
        Me.LabelX11.Location = New System.Drawing.Point(10, 340)
        Me.LabelX11.Name = "LabelX11"
        Me.LabelX11.Size = New System.Drawing.Size(73, 15)
        Me.LabelX11.TabIndex = 52
        Me.LabelX11.Text = "DVD Laufwerk"
        '
        'CPUPrio
        '
        '
        '
        '
        Me.CPUPrio.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.CPUPrio.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.CPUPrio.InputHorizontalAlignment = DevComponents.Editors.eHorizontalAlignment.Left
        Me.CPUPrio.Location = New System.Drawing.Point(114, 312)
        Me.CPUPrio.MaxValue = 65536
        Me.CPUPrio.MinValue = 1
        Me.CPUPrio.Name = "CPUPrio"
        Me.CPUPrio.ShowUpDown = True
        Me.CPUPrio.Size = New System.Drawing.Size(80, 20)
        Me.CPUPrio.TabIndex = 51
        Me.CPUPrio.Value = 256
        '
        'LabelX10
        '
        Me.LabelX10.AutoSize = True
        '
        '
        '
        Me.LabelX10.BackgroundStyle.Class = ""
        Me.LabelX10.Location = New System.Drawing.Point(10, 313)
        Me.LabelX10.Name = "LabelX10"
        Me.LabelX10.Size = New System.Drawing.Size(93, 15)
        Me.LabelX10.TabIndex = 50
        Me.LabelX10.Text = "Prozessor Priorität"
        '
        'LabelX9
        '
        Me.LabelX9.AutoSize = True
        '
        '
        '
        Me.LabelX9.BackgroundStyle.Class = ""
        Me.LabelX9.Location = New System.Drawing.Point(200, 290)
        Me.LabelX9.Name = "LabelX9"
        Me.LabelX9.Size = New System.Drawing.Size(39, 15)
        Me.LabelX9.TabIndex = 49
        Me.LabelX9.Text = "VCPUs"
        '
        'VCPUs
        '
        '
        '
        '
        Me.VCPUs.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.VCPUs.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.VCPUs.InputHorizontalAlignment = DevComponents.Editors.eHorizontalAlignment.Left
        Me.VCPUs.Location = New System.Drawing.Point(114, 288)
        Me.VCPUs.MaxValue = 16
        Me.VCPUs.MinValue = 1
        Me.VCPUs.Name = "VCPUs"
        Me.VCPUs.ShowUpDown = True
        Me.VCPUs.Size = New System.Drawing.Size(80, 20)
        Me.VCPUs.TabIndex = 48
        Me.VCPUs.Value = 1
        '
        'LabelX8
        '
        Me.LabelX8.AutoSize = True
        '
        '
        '
        Me.LabelX8.BackgroundStyle.Class = ""
        Me.LabelX8.Location = New System.Drawing.Point(10, 290)
        Me.LabelX8.Name = "LabelX8"
        Me.LabelX8.Size = New System.Drawing.Size(64, 15)
        Me.LabelX8.TabIndex = 47
        Me.LabelX8.Text = "Prozessoren"
        '
        'LabelX7
        '
        Me.LabelX7.AutoSize = True
        '
        '
        '
        Me.LabelX7.BackgroundStyle.Class = ""
        Me.LabelX7.Location = New System.Drawing.Point(200, 267)
        Me.LabelX7.Name = "LabelX7"
        Me.LabelX7.Size = New System.Drawing.Size(19, 15)
        Me.LabelX7.TabIndex = 46
        Me.LabelX7.Text = "MB"
        '
        'Memory
        '
        '
        '
        '
        Me.Memory.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.Memory.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.Memory.InputHorizontalAlignment = DevComponents.Editors.eHorizontalAlignment.Left
        Me.Memory.Location = New System.Drawing.Point(114, 264)
        Me.Memory.MaxValue = 65536
        Me.Memory.MinValue = 128
        Me.Memory.Name = "Memory"
        Me.Memory.ShowUpDown = True
        Me.Memory.Size = New System.Drawing.Size(80, 20)
        Me.Memory.TabIndex = 45
        Me.Memory.Value = 512
        '
        'LabelX5
        '
        Me.LabelX5.AutoSize = True
        '
        '
        '
        Me.LabelX5.BackgroundStyle.Class = ""
        Me.LabelX5.Location = New System.Drawing.Point(10, 267)
        Me.LabelX5.Name = "LabelX5"
        Me.LabelX5.Size = New System.Drawing.Size(42, 15)
        Me.LabelX5.TabIndex = 44
        Me.LabelX5.Text = "Memory"
        '
        'lblVMInfo
        '
        Me.lblVMInfo.AutoSize = True
        '
        '
        '
        Me.lblVMInfo.BackgroundStyle.Class = ""
        Me.lblVMInfo.Enabled = False
        Me.lblVMInfo.Location = New System.Drawing.Point(114, 240)
        Me.lblVMInfo.Name = "lblVMInfo"
        Me.lblVMInfo.Size = New System.Drawing.Size(58, 15)
        Me.lblVMInfo.TabIndex = 43
        Me.lblVMInfo.Text = "Virtual Disk"
        '
        'cboVDI
        '
        Me.cboVDI.DisplayMember = "Text"
        Me.cboVDI.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboVDI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVDI.Enabled = False
        Me.cboVDI.FormattingEnabled = True
        Me.cboVDI.ItemHeight = 14
        Me.cboVDI.Location = New System.Drawing.Point(114, 214)
        Me.cboVDI.Name = "cboVDI"
        Me.cboVDI.Size = New System.Drawing.Size(319, 20)
        Me.cboVDI.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.cboVDI.TabIndex = 42
        '
        'lblVDI
        '
        Me.lblVDI.AutoSize = True
        '
        '
        '
        Me.lblVDI.BackgroundStyle.Class = ""
        Me.lblVDI.Enabled = False
        Me.lblVDI.Location = New System.Drawing.Point(10, 218)
        Me.lblVDI.Name = "lblVDI"
        Me.lblVDI.Size = New System.Drawing.Size(58, 15)
        Me.lblVDI.TabIndex = 41
        Me.lblVDI.Text = "Virtual Disk"
        '
        'Storages
        '
        Me.Storages.DisplayMember = "Text"
        Me.Storages.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.Storages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Storages.FormattingEnabled = True
        Me.Storages.ItemHeight = 14
        Me.Storages.Location = New System.Drawing.Point(114, 190)
        Me.Storages.Name = "Storages"
        Me.Storages.Size = New System.Drawing.Size(319, 20)
        Me.Storages.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.Storages.TabIndex = 40
        '
        'LabelX2
        '
        Me.LabelX2.AutoSize = True
        '
        '
        '
        Me.LabelX2.BackgroundStyle.Class = ""
        Me.LabelX2.Location = New System.Drawing.Point(10, 193)
        Me.LabelX2.Name = "LabelX2"
        Me.LabelX2.Size = New System.Drawing.Size(97, 15)
        Me.LabelX2.TabIndex = 39
        Me.LabelX2.Text = "Storage Repository"
        '
        'Templates
        '
        Me.Templates.DisplayMember = "Text"
        Me.Templates.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.Templates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Templates.FormattingEnabled = True
        Me.Templates.ItemHeight = 14
        Me.Templates.Location = New System.Drawing.Point(114, 165)
        Me.Templates.Name = "Templates"
        Me.Templates.Size = New System.Drawing.Size(319, 20)
        Me.Templates.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.Templates.TabIndex = 38
        '
        'LabelX4
        '
        Me.LabelX4.AutoSize = True
        '
        '
        '
        Me.LabelX4.BackgroundStyle.Class = ""
        Me.LabelX4.Location = New System.Drawing.Point(10, 167)
        Me.LabelX4.Name = "LabelX4"
        Me.LabelX4.Size = New System.Drawing.Size(40, 15)
        Me.LabelX4.TabIndex = 37
        Me.LabelX4.Text = "Vorlage"
        '
        'tServer
        '
        Me.tServer.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.tServer.Border.Class = "TextBoxBorder"
        Me.tServer.Location = New System.Drawing.Point(114, 10)
        Me.tServer.Name = "tServer"
        Me.tServer.ReadOnly = True
        Me.tServer.Size = New System.Drawing.Size(319, 20)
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
        Me.tDisplayName.Location = New System.Drawing.Point(114, 36)
        Me.tDisplayName.Name = "tDisplayName"
        Me.tDisplayName.Size = New System.Drawing.Size(319, 20)
        Me.tDisplayName.TabIndex = 1
        Me.tDisplayName.Text = "Neue VM"
        '
        'tDescription
        '
        Me.tDescription.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.tDescription.Border.Class = "TextBoxBorder"
        Me.tDescription.Location = New System.Drawing.Point(114, 62)
        Me.tDescription.Multiline = True
        Me.tDescription.Name = "tDescription"
        Me.tDescription.ReadOnly = True
        Me.tDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tDescription.Size = New System.Drawing.Size(319, 98)
        Me.tDescription.TabIndex = 3
        Me.tDescription.Text = "Erstellt mit XEN Backup"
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
        'fNewVM
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(457, 506)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fNewVM"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Neue Virtuelle Maschine..."
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.CPUPrio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VCPUs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Memory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents LabelX3 As DevComponents.DotNetBar.LabelX
    Friend WithEvents tDisplayName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents tServer As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX6 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX4 As DevComponents.DotNetBar.LabelX
    Friend WithEvents Templates As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents tDescription As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents Storages As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents cboVDI As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents lblVDI As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblVMInfo As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX9 As DevComponents.DotNetBar.LabelX
    Friend WithEvents VCPUs As DevComponents.Editors.IntegerInput
    Friend WithEvents LabelX8 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX7 As DevComponents.DotNetBar.LabelX
    Friend WithEvents Memory As DevComponents.Editors.IntegerInput
    Friend WithEvents LabelX5 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX10 As DevComponents.DotNetBar.LabelX
    Friend WithEvents CPUPrio As DevComponents.Editors.IntegerInput
    Friend WithEvents LabelX11 As DevComponents.DotNetBar.LabelX
    Friend WithEvents ISOItems As DevComponents.DotNetBar.Controls.ComboBoxEx

End Class
