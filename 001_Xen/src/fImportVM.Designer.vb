<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fImportVM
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
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.chkCloneVM = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.LabelX16 = New DevComponents.DotNetBar.LabelX()
        Me.ImportHost = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.tOldName = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX6 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX15 = New DevComponents.DotNetBar.LabelX()
        Me.Servers = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.LabelX13 = New DevComponents.DotNetBar.LabelX()
        Me.DateTimeInput2 = New DevComponents.Editors.DateTimeAdv.DateTimeInput()
        Me.DateTimeInput1 = New DevComponents.Editors.DateTimeAdv.DateTimeInput()
        Me.LabelX14 = New DevComponents.DotNetBar.LabelX()
        Me.chkRestart = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.lLastShutdown = New DevComponents.DotNetBar.LabelX()
        Me.LabelX12 = New DevComponents.DotNetBar.LabelX()
        Me.lSystem = New DevComponents.DotNetBar.LabelX()
        Me.LabelX11 = New DevComponents.DotNetBar.LabelX()
        Me.lSR = New DevComponents.DotNetBar.LabelX()
        Me.LabelX7 = New DevComponents.DotNetBar.LabelX()
        Me.lVI = New DevComponents.DotNetBar.LabelX()
        Me.LabelX10 = New DevComponents.DotNetBar.LabelX()
        Me.lMemory = New DevComponents.DotNetBar.LabelX()
        Me.LabelX9 = New DevComponents.DotNetBar.LabelX()
        Me.tUUID = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX4 = New DevComponents.DotNetBar.LabelX()
        Me.lblFullSpace = New DevComponents.DotNetBar.LabelX()
        Me.LabelX8 = New DevComponents.DotNetBar.LabelX()
        Me.lblFreeSpace = New DevComponents.DotNetBar.LabelX()
        Me.LabelX5 = New DevComponents.DotNetBar.LabelX()
        Me.Storages = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX()
        Me.tDisplayName = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.tDescription = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX3 = New DevComponents.DotNetBar.LabelX()
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ItemPanelVDI = New DevComponents.DotNetBar.ItemPanel()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.ItemPanel1 = New DevComponents.DotNetBar.ItemPanel()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.ItemPanelNetwork = New DevComponents.DotNetBar.ItemPanel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.mnuTools = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnSaveOva = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DateTimeInput2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateTimeInput1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.mnuTools.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(227, 497)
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
        Me.OK_Button.Text = "Import"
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
        Me.TabControl1.Location = New System.Drawing.Point(3, 7)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(406, 485)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.chkCloneVM)
        Me.TabPage1.Controls.Add(Me.LabelX16)
        Me.TabPage1.Controls.Add(Me.ImportHost)
        Me.TabPage1.Controls.Add(Me.tOldName)
        Me.TabPage1.Controls.Add(Me.LabelX6)
        Me.TabPage1.Controls.Add(Me.LabelX15)
        Me.TabPage1.Controls.Add(Me.Servers)
        Me.TabPage1.Controls.Add(Me.LabelX13)
        Me.TabPage1.Controls.Add(Me.DateTimeInput2)
        Me.TabPage1.Controls.Add(Me.DateTimeInput1)
        Me.TabPage1.Controls.Add(Me.LabelX14)
        Me.TabPage1.Controls.Add(Me.chkRestart)
        Me.TabPage1.Controls.Add(Me.lLastShutdown)
        Me.TabPage1.Controls.Add(Me.LabelX12)
        Me.TabPage1.Controls.Add(Me.lSystem)
        Me.TabPage1.Controls.Add(Me.LabelX11)
        Me.TabPage1.Controls.Add(Me.lSR)
        Me.TabPage1.Controls.Add(Me.LabelX7)
        Me.TabPage1.Controls.Add(Me.lVI)
        Me.TabPage1.Controls.Add(Me.LabelX10)
        Me.TabPage1.Controls.Add(Me.lMemory)
        Me.TabPage1.Controls.Add(Me.LabelX9)
        Me.TabPage1.Controls.Add(Me.tUUID)
        Me.TabPage1.Controls.Add(Me.LabelX4)
        Me.TabPage1.Controls.Add(Me.lblFullSpace)
        Me.TabPage1.Controls.Add(Me.LabelX8)
        Me.TabPage1.Controls.Add(Me.lblFreeSpace)
        Me.TabPage1.Controls.Add(Me.LabelX5)
        Me.TabPage1.Controls.Add(Me.Storages)
        Me.TabPage1.Controls.Add(Me.LabelX2)
        Me.TabPage1.Controls.Add(Me.tDisplayName)
        Me.TabPage1.Controls.Add(Me.tDescription)
        Me.TabPage1.Controls.Add(Me.LabelX3)
        Me.TabPage1.Controls.Add(Me.LabelX1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(398, 459)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Allgemein"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'chkCloneVM
        '
        Me.chkCloneVM.AutoSize = True
        '
        '
        '
        Me.chkCloneVM.BackgroundStyle.Class = ""
        Me.chkCloneVM.Location = New System.Drawing.Point(99, 431)
        Me.chkCloneVM.Name = "chkCloneVM"
        Me.chkCloneVM.Size = New System.Drawing.Size(261, 15)
        Me.chkCloneVM.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkCloneVM.TabIndex = 69
        Me.chkCloneVM.Text = "BIOS Einstellungen vom XenServer übernehmen"
        '
        'LabelX16
        '
        Me.LabelX16.AutoSize = True
        '
        '
        '
        Me.LabelX16.BackgroundStyle.Class = ""
        Me.LabelX16.Location = New System.Drawing.Point(10, 318)
        Me.LabelX16.Name = "LabelX16"
        Me.LabelX16.Size = New System.Drawing.Size(69, 15)
        Me.LabelX16.TabIndex = 68
        Me.LabelX16.Text = "Storage (Ziel)"
        '
        'ImportHost
        '
        Me.ImportHost.DisplayMember = "Text"
        Me.ImportHost.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ImportHost.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ImportHost.FormattingEnabled = True
        Me.ImportHost.ItemHeight = 14
        Me.ImportHost.Location = New System.Drawing.Point(104, 294)
        Me.ImportHost.Name = "ImportHost"
        Me.ImportHost.Size = New System.Drawing.Size(265, 20)
        Me.ImportHost.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ImportHost.TabIndex = 67
        '
        'tOldName
        '
        Me.tOldName.BackColor = System.Drawing.SystemColors.Control
        '
        '
        '
        Me.tOldName.Border.Class = "TextBoxBorder"
        Me.tOldName.Location = New System.Drawing.Point(103, 36)
        Me.tOldName.Name = "tOldName"
        Me.tOldName.ReadOnly = True
        Me.tOldName.Size = New System.Drawing.Size(289, 20)
        Me.tOldName.TabIndex = 66
        '
        'LabelX6
        '
        Me.LabelX6.AutoSize = True
        '
        '
        '
        Me.LabelX6.BackgroundStyle.Class = ""
        Me.LabelX6.Location = New System.Drawing.Point(10, 37)
        Me.LabelX6.Name = "LabelX6"
        Me.LabelX6.Size = New System.Drawing.Size(57, 15)
        Me.LabelX6.TabIndex = 65
        Me.LabelX6.Text = "Alter Name"
        '
        'LabelX15
        '
        Me.LabelX15.AutoSize = True
        '
        '
        '
        Me.LabelX15.BackgroundStyle.Class = ""
        Me.LabelX15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelX15.Location = New System.Drawing.Point(10, 14)
        Me.LabelX15.Name = "LabelX15"
        Me.LabelX15.Size = New System.Drawing.Size(25, 15)
        Me.LabelX15.TabIndex = 64
        Me.LabelX15.Text = "Pool"
        '
        'Servers
        '
        Me.Servers.DisplayMember = "Text"
        Me.Servers.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.Servers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Servers.FormattingEnabled = True
        Me.Servers.ItemHeight = 14
        Me.Servers.Location = New System.Drawing.Point(103, 10)
        Me.Servers.Name = "Servers"
        Me.Servers.Size = New System.Drawing.Size(289, 20)
        Me.Servers.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.Servers.TabIndex = 63
        '
        'LabelX13
        '
        Me.LabelX13.AutoSize = True
        '
        '
        '
        Me.LabelX13.BackgroundStyle.Class = ""
        Me.LabelX13.Location = New System.Drawing.Point(303, 385)
        Me.LabelX13.Name = "LabelX13"
        Me.LabelX13.Size = New System.Drawing.Size(20, 15)
        Me.LabelX13.TabIndex = 62
        Me.LabelX13.Text = "Uhr"
        '
        'DateTimeInput2
        '
        '
        '
        '
        Me.DateTimeInput2.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.DateTimeInput2.ButtonDropDown.Shortcut = DevComponents.DotNetBar.eShortcut.AltDown
        Me.DateTimeInput2.Format = DevComponents.Editors.eDateTimePickerFormat.Time
        Me.DateTimeInput2.Location = New System.Drawing.Point(228, 383)
        '
        '
        '
        Me.DateTimeInput2.MonthCalendar.AnnuallyMarkedDates = New Date(-1) {}
        '
        '
        '
        Me.DateTimeInput2.MonthCalendar.BackgroundStyle.BackColor = System.Drawing.SystemColors.Window
        Me.DateTimeInput2.MonthCalendar.BackgroundStyle.Class = ""
        Me.DateTimeInput2.MonthCalendar.ClearButtonVisible = True
        '
        '
        '
        Me.DateTimeInput2.MonthCalendar.CommandsBackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2
        Me.DateTimeInput2.MonthCalendar.CommandsBackgroundStyle.BackColorGradientAngle = 90
        Me.DateTimeInput2.MonthCalendar.CommandsBackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.DateTimeInput2.MonthCalendar.CommandsBackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.DateTimeInput2.MonthCalendar.CommandsBackgroundStyle.BorderTopColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder
        Me.DateTimeInput2.MonthCalendar.CommandsBackgroundStyle.BorderTopWidth = 1
        Me.DateTimeInput2.MonthCalendar.CommandsBackgroundStyle.Class = ""
        Me.DateTimeInput2.MonthCalendar.DisplayMonth = New Date(2009, 12, 1, 0, 0, 0, 0)
        Me.DateTimeInput2.MonthCalendar.FirstDayOfWeek = System.DayOfWeek.Monday
        Me.DateTimeInput2.MonthCalendar.MarkedDates = New Date(-1) {}
        Me.DateTimeInput2.MonthCalendar.MonthlyMarkedDates = New Date(-1) {}
        '
        '
        '
        Me.DateTimeInput2.MonthCalendar.NavigationBackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.DateTimeInput2.MonthCalendar.NavigationBackgroundStyle.BackColorGradientAngle = 90
        Me.DateTimeInput2.MonthCalendar.NavigationBackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.DateTimeInput2.MonthCalendar.NavigationBackgroundStyle.Class = ""
        Me.DateTimeInput2.MonthCalendar.TodayButtonVisible = True
        Me.DateTimeInput2.MonthCalendar.WeeklyMarkedDays = New System.DayOfWeek(-1) {}
        Me.DateTimeInput2.Name = "DateTimeInput2"
        Me.DateTimeInput2.ShowUpDown = True
        Me.DateTimeInput2.Size = New System.Drawing.Size(69, 20)
        Me.DateTimeInput2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.DateTimeInput2.TabIndex = 61
        Me.DateTimeInput2.Value = New Date(2009, 12, 15, 0, 0, 0, 0)
        '
        'DateTimeInput1
        '
        '
        '
        '
        Me.DateTimeInput1.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.DateTimeInput1.ButtonDropDown.Shortcut = DevComponents.DotNetBar.eShortcut.AltDown
        Me.DateTimeInput1.ButtonDropDown.Visible = True
        Me.DateTimeInput1.Location = New System.Drawing.Point(103, 383)
        '
        '
        '
        Me.DateTimeInput1.MonthCalendar.AnnuallyMarkedDates = New Date(-1) {}
        '
        '
        '
        Me.DateTimeInput1.MonthCalendar.BackgroundStyle.BackColor = System.Drawing.SystemColors.Window
        Me.DateTimeInput1.MonthCalendar.BackgroundStyle.Class = ""
        Me.DateTimeInput1.MonthCalendar.ClearButtonVisible = True
        '
        '
        '
        Me.DateTimeInput1.MonthCalendar.CommandsBackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2
        Me.DateTimeInput1.MonthCalendar.CommandsBackgroundStyle.BackColorGradientAngle = 90
        Me.DateTimeInput1.MonthCalendar.CommandsBackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.DateTimeInput1.MonthCalendar.CommandsBackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.DateTimeInput1.MonthCalendar.CommandsBackgroundStyle.BorderTopColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder
        Me.DateTimeInput1.MonthCalendar.CommandsBackgroundStyle.BorderTopWidth = 1
        Me.DateTimeInput1.MonthCalendar.CommandsBackgroundStyle.Class = ""
        Me.DateTimeInput1.MonthCalendar.DisplayMonth = New Date(2009, 12, 1, 0, 0, 0, 0)
        Me.DateTimeInput1.MonthCalendar.FirstDayOfWeek = System.DayOfWeek.Monday
        Me.DateTimeInput1.MonthCalendar.MarkedDates = New Date(-1) {}
        Me.DateTimeInput1.MonthCalendar.MonthlyMarkedDates = New Date(-1) {}
        '
        '
        '
        Me.DateTimeInput1.MonthCalendar.NavigationBackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.DateTimeInput1.MonthCalendar.NavigationBackgroundStyle.BackColorGradientAngle = 90
        Me.DateTimeInput1.MonthCalendar.NavigationBackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.DateTimeInput1.MonthCalendar.NavigationBackgroundStyle.Class = ""
        Me.DateTimeInput1.MonthCalendar.TodayButtonVisible = True
        Me.DateTimeInput1.MonthCalendar.WeeklyMarkedDays = New System.DayOfWeek(-1) {}
        Me.DateTimeInput1.Name = "DateTimeInput1"
        Me.DateTimeInput1.Size = New System.Drawing.Size(121, 20)
        Me.DateTimeInput1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.DateTimeInput1.TabIndex = 60
        '
        'LabelX14
        '
        Me.LabelX14.AutoSize = True
        '
        '
        '
        Me.LabelX14.BackgroundStyle.Class = ""
        Me.LabelX14.Location = New System.Drawing.Point(9, 385)
        Me.LabelX14.Name = "LabelX14"
        Me.LabelX14.Size = New System.Drawing.Size(56, 15)
        Me.LabelX14.TabIndex = 59
        Me.LabelX14.Text = "Starten am"
        '
        'chkRestart
        '
        Me.chkRestart.AutoSize = True
        '
        '
        '
        Me.chkRestart.BackgroundStyle.Class = ""
        Me.chkRestart.Location = New System.Drawing.Point(99, 410)
        Me.chkRestart.Name = "chkRestart"
        Me.chkRestart.Size = New System.Drawing.Size(223, 15)
        Me.chkRestart.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkRestart.TabIndex = 58
        Me.chkRestart.Text = "VM nach dem Import automatisch starten"
        '
        'lLastShutdown
        '
        '
        '
        '
        Me.lLastShutdown.BackgroundStyle.Class = ""
        Me.lLastShutdown.Location = New System.Drawing.Point(223, 273)
        Me.lLastShutdown.Name = "lLastShutdown"
        Me.lLastShutdown.Size = New System.Drawing.Size(146, 15)
        Me.lLastShutdown.TabIndex = 57
        Me.lLastShutdown.Text = "0 Byte"
        Me.lLastShutdown.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX12
        '
        Me.LabelX12.AutoSize = True
        '
        '
        '
        Me.LabelX12.BackgroundStyle.Class = ""
        Me.LabelX12.Location = New System.Drawing.Point(103, 273)
        Me.LabelX12.Name = "LabelX12"
        Me.LabelX12.Size = New System.Drawing.Size(92, 15)
        Me.LabelX12.TabIndex = 56
        Me.LabelX12.Text = "Heruntergefahren:"
        '
        'lSystem
        '
        '
        '
        '
        Me.lSystem.BackgroundStyle.Class = ""
        Me.lSystem.Location = New System.Drawing.Point(152, 189)
        Me.lSystem.Name = "lSystem"
        Me.lSystem.Size = New System.Drawing.Size(217, 15)
        Me.lSystem.TabIndex = 55
        Me.lSystem.Text = "0 Byte"
        Me.lSystem.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX11
        '
        Me.LabelX11.AutoSize = True
        '
        '
        '
        Me.LabelX11.BackgroundStyle.Class = ""
        Me.LabelX11.Location = New System.Drawing.Point(104, 189)
        Me.LabelX11.Name = "LabelX11"
        Me.LabelX11.Size = New System.Drawing.Size(42, 15)
        Me.LabelX11.TabIndex = 54
        Me.LabelX11.Text = "System:"
        '
        'lSR
        '
        '
        '
        '
        Me.lSR.BackgroundStyle.Class = ""
        Me.lSR.Location = New System.Drawing.Point(272, 252)
        Me.lSR.Name = "lSR"
        Me.lSR.Size = New System.Drawing.Size(97, 15)
        Me.lSR.TabIndex = 53
        Me.lSR.Text = "0 Byte"
        Me.lSR.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX7
        '
        Me.LabelX7.AutoSize = True
        '
        '
        '
        Me.LabelX7.BackgroundStyle.Class = ""
        Me.LabelX7.Location = New System.Drawing.Point(104, 252)
        Me.LabelX7.Name = "LabelX7"
        Me.LabelX7.Size = New System.Drawing.Size(54, 15)
        Me.LabelX7.TabIndex = 52
        Me.LabelX7.Text = "Festplatte:"
        '
        'lVI
        '
        '
        '
        '
        Me.lVI.BackgroundStyle.Class = ""
        Me.lVI.Location = New System.Drawing.Point(272, 231)
        Me.lVI.Name = "lVI"
        Me.lVI.Size = New System.Drawing.Size(97, 15)
        Me.lVI.TabIndex = 51
        Me.lVI.Text = "0 Byte"
        Me.lVI.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX10
        '
        Me.LabelX10.AutoSize = True
        '
        '
        '
        Me.LabelX10.BackgroundStyle.Class = ""
        Me.LabelX10.Location = New System.Drawing.Point(104, 231)
        Me.LabelX10.Name = "LabelX10"
        Me.LabelX10.Size = New System.Drawing.Size(82, 15)
        Me.LabelX10.TabIndex = 50
        Me.LabelX10.Text = "Netzwerkkarten:"
        '
        'lMemory
        '
        '
        '
        '
        Me.lMemory.BackgroundStyle.Class = ""
        Me.lMemory.Location = New System.Drawing.Point(272, 210)
        Me.lMemory.Name = "lMemory"
        Me.lMemory.Size = New System.Drawing.Size(97, 15)
        Me.lMemory.TabIndex = 49
        Me.lMemory.Text = "0 Byte"
        Me.lMemory.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX9
        '
        Me.LabelX9.AutoSize = True
        '
        '
        '
        Me.LabelX9.BackgroundStyle.Class = ""
        Me.LabelX9.Location = New System.Drawing.Point(104, 210)
        Me.LabelX9.Name = "LabelX9"
        Me.LabelX9.Size = New System.Drawing.Size(81, 15)
        Me.LabelX9.TabIndex = 48
        Me.LabelX9.Text = "Arbeitsspeicher:"
        '
        'tUUID
        '
        Me.tUUID.BackColor = System.Drawing.SystemColors.Control
        '
        '
        '
        Me.tUUID.Border.Class = "TextBoxBorder"
        Me.tUUID.Location = New System.Drawing.Point(103, 88)
        Me.tUUID.Name = "tUUID"
        Me.tUUID.ReadOnly = True
        Me.tUUID.Size = New System.Drawing.Size(289, 20)
        Me.tUUID.TabIndex = 47
        '
        'LabelX4
        '
        Me.LabelX4.AutoSize = True
        '
        '
        '
        Me.LabelX4.BackgroundStyle.Class = ""
        Me.LabelX4.Location = New System.Drawing.Point(10, 88)
        Me.LabelX4.Name = "LabelX4"
        Me.LabelX4.Size = New System.Drawing.Size(29, 15)
        Me.LabelX4.TabIndex = 46
        Me.LabelX4.Text = "UUID"
        '
        'lblFullSpace
        '
        '
        '
        '
        Me.lblFullSpace.BackgroundStyle.Class = ""
        Me.lblFullSpace.Location = New System.Drawing.Point(272, 343)
        Me.lblFullSpace.Name = "lblFullSpace"
        Me.lblFullSpace.Size = New System.Drawing.Size(97, 15)
        Me.lblFullSpace.TabIndex = 45
        Me.lblFullSpace.Text = "0 Byte"
        Me.lblFullSpace.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX8
        '
        Me.LabelX8.AutoSize = True
        '
        '
        '
        Me.LabelX8.BackgroundStyle.Class = ""
        Me.LabelX8.Location = New System.Drawing.Point(104, 343)
        Me.LabelX8.Name = "LabelX8"
        Me.LabelX8.Size = New System.Drawing.Size(37, 15)
        Me.LabelX8.TabIndex = 44
        Me.LabelX8.Text = "Größe:"
        '
        'lblFreeSpace
        '
        '
        '
        '
        Me.lblFreeSpace.BackgroundStyle.Class = ""
        Me.lblFreeSpace.Location = New System.Drawing.Point(272, 362)
        Me.lblFreeSpace.Name = "lblFreeSpace"
        Me.lblFreeSpace.Size = New System.Drawing.Size(97, 15)
        Me.lblFreeSpace.TabIndex = 42
        Me.lblFreeSpace.Text = "0 Byte"
        Me.lblFreeSpace.TextAlignment = System.Drawing.StringAlignment.Far
        '
        'LabelX5
        '
        Me.LabelX5.AutoSize = True
        '
        '
        '
        Me.LabelX5.BackgroundStyle.Class = ""
        Me.LabelX5.Location = New System.Drawing.Point(104, 362)
        Me.LabelX5.Name = "LabelX5"
        Me.LabelX5.Size = New System.Drawing.Size(81, 15)
        Me.LabelX5.TabIndex = 41
        Me.LabelX5.Text = "Freier Speicher:"
        '
        'Storages
        '
        Me.Storages.DisplayMember = "Text"
        Me.Storages.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.Storages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Storages.FormattingEnabled = True
        Me.Storages.ItemHeight = 14
        Me.Storages.Location = New System.Drawing.Point(104, 317)
        Me.Storages.Name = "Storages"
        Me.Storages.Size = New System.Drawing.Size(265, 20)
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
        Me.LabelX2.Location = New System.Drawing.Point(10, 297)
        Me.LabelX2.Name = "LabelX2"
        Me.LabelX2.Size = New System.Drawing.Size(83, 15)
        Me.LabelX2.TabIndex = 39
        Me.LabelX2.Text = "XenServer (Ziel)"
        '
        'tDisplayName
        '
        Me.tDisplayName.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.tDisplayName.Border.Class = "TextBoxBorder"
        Me.tDisplayName.Location = New System.Drawing.Point(103, 62)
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
        Me.tDescription.Location = New System.Drawing.Point(104, 113)
        Me.tDescription.Multiline = True
        Me.tDescription.Name = "tDescription"
        Me.tDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.tDescription.Size = New System.Drawing.Size(289, 70)
        Me.tDescription.TabIndex = 3
        '
        'LabelX3
        '
        Me.LabelX3.AutoSize = True
        '
        '
        '
        Me.LabelX3.BackgroundStyle.Class = ""
        Me.LabelX3.Location = New System.Drawing.Point(10, 63)
        Me.LabelX3.Name = "LabelX3"
        Me.LabelX3.Size = New System.Drawing.Size(65, 15)
        Me.LabelX3.TabIndex = 26
        Me.LabelX3.Text = "Neuer Name"
        '
        'LabelX1
        '
        Me.LabelX1.AutoSize = True
        '
        '
        '
        Me.LabelX1.BackgroundStyle.Class = ""
        Me.LabelX1.Location = New System.Drawing.Point(10, 117)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(70, 15)
        Me.LabelX1.TabIndex = 24
        Me.LabelX1.Text = "Beschreibung"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.ItemPanelVDI)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(398, 459)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Festplatten"
        Me.TabPage2.UseVisualStyleBackColor = True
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
        Me.ItemPanelVDI.Location = New System.Drawing.Point(9, 6)
        Me.ItemPanelVDI.Name = "ItemPanelVDI"
        Me.ItemPanelVDI.Size = New System.Drawing.Size(369, 440)
        Me.ItemPanelVDI.TabIndex = 2
        Me.ItemPanelVDI.Text = "ItemPanel3"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.ItemPanel1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(398, 459)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Storages"
        Me.TabPage3.UseVisualStyleBackColor = True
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
        Me.ItemPanel1.Location = New System.Drawing.Point(9, 6)
        Me.ItemPanel1.Name = "ItemPanel1"
        Me.ItemPanel1.Size = New System.Drawing.Size(369, 440)
        Me.ItemPanel1.TabIndex = 3
        Me.ItemPanel1.Text = "ItemPanel3"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.ItemPanelNetwork)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(398, 459)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Netzwerk"
        Me.TabPage4.UseVisualStyleBackColor = True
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
        Me.ItemPanelNetwork.Location = New System.Drawing.Point(9, 6)
        Me.ItemPanelNetwork.Name = "ItemPanelNetwork"
        Me.ItemPanelNetwork.Size = New System.Drawing.Size(369, 440)
        Me.ItemPanelNetwork.TabIndex = 2
        Me.ItemPanelNetwork.Text = "ItemPanel2"
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button1.Location = New System.Drawing.Point(6, 496)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(80, 28)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Tools"
        '
        'mnuTools
        '
        Me.mnuTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSaveOva})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(179, 48)
        '
        'btnSaveOva
        '
        Me.btnSaveOva.Name = "btnSaveOva"
        Me.btnSaveOva.Size = New System.Drawing.Size(178, 22)
        Me.btnSaveOva.Text = "ova.xml speichern..."
        '
        'fImportVM
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(410, 535)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fImportVM"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Virtuelle Maschine importieren..."
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.DateTimeInput2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateTimeInput1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.mnuTools.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents LabelX3 As DevComponents.DotNetBar.LabelX
    Friend WithEvents tDisplayName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents tDescription As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents Storages As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblFreeSpace As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX5 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX8 As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblFullSpace As DevComponents.DotNetBar.LabelX
    Friend WithEvents tUUID As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX4 As DevComponents.DotNetBar.LabelX
    Friend WithEvents lMemory As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX9 As DevComponents.DotNetBar.LabelX
    Friend WithEvents lVI As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX10 As DevComponents.DotNetBar.LabelX
    Friend WithEvents lSR As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX7 As DevComponents.DotNetBar.LabelX
    Friend WithEvents lSystem As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX11 As DevComponents.DotNetBar.LabelX
    Friend WithEvents lLastShutdown As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX12 As DevComponents.DotNetBar.LabelX
    Friend WithEvents chkRestart As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents LabelX13 As DevComponents.DotNetBar.LabelX
    Friend WithEvents DateTimeInput2 As DevComponents.Editors.DateTimeAdv.DateTimeInput
    Friend WithEvents DateTimeInput1 As DevComponents.Editors.DateTimeAdv.DateTimeInput
    Friend WithEvents LabelX14 As DevComponents.DotNetBar.LabelX
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ItemPanelVDI As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents ItemPanel1 As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents ItemPanelNetwork As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents LabelX15 As DevComponents.DotNetBar.LabelX
    Friend WithEvents Servers As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents tOldName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX6 As DevComponents.DotNetBar.LabelX
    Friend WithEvents ImportHost As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents LabelX16 As DevComponents.DotNetBar.LabelX
    Friend WithEvents chkCloneVM As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents mnuTools As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnSaveOva As System.Windows.Forms.ToolStripMenuItem
End Class
