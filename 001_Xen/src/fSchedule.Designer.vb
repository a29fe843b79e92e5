<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fSchedule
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
        Me.PanelEx1 = New DevComponents.DotNetBar.PanelEx()
        Me.lblOutputName = New DevComponents.DotNetBar.LabelX()
        Me.lblTxtOutputName = New DevComponents.DotNetBar.LabelX()
        Me.GroupPanel3 = New DevComponents.DotNetBar.Controls.GroupPanel()
        Me.CheckBoxX1 = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.TxtDisplayname = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.GroupPanel2 = New DevComponents.DotNetBar.Controls.GroupPanel()
        Me.cboPool = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.LabelX8 = New DevComponents.DotNetBar.LabelX()
        Me.cboBackupType = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.LabelX7 = New DevComponents.DotNetBar.LabelX()
        Me.cboMaschine = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.LabelX6 = New DevComponents.DotNetBar.LabelX()
        Me.txtCurrentSubFolder = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.chkCurrentSubFolder = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.LabelX5 = New DevComponents.DotNetBar.LabelX()
        Me.txtSubFolderName = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.cmbCompress = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.chkCompress = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.LabelX3 = New DevComponents.DotNetBar.LabelX()
        Me.TxtBackupFilePath = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX()
        Me.iVersionCount = New DevComponents.Editors.IntegerInput()
        Me.ChkVersionCount = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.GroupPanel1 = New DevComponents.DotNetBar.Controls.GroupPanel()
        Me.ButtonX1 = New DevComponents.DotNetBar.ButtonX()
        Me.TaskNextBackupDate = New DevComponents.Editors.DateTimeAdv.DateTimeInput()
        Me.btnMonat = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.btnWoche = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.btnTaeglich = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.btnEinmal = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.LabelX4 = New DevComponents.DotNetBar.LabelX()
        Me.Scheduler_Woche1 = New Scheduler_Woche()
        Me.Scheduler_Taeglich1 = New Scheduler_Taeglich()
        Me.DateTimeInput2 = New DevComponents.Editors.DateTimeAdv.DateTimeInput()
        Me.DateTimeInput1 = New DevComponents.Editors.DateTimeAdv.DateTimeInput()
        Me.Scheduler_Monat1 = New Scheduler_Monat()
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX()
        Me.btnClose = New DevComponents.DotNetBar.ButtonX()
        Me.btnCancel = New DevComponents.DotNetBar.ButtonX()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.PanelEx1.SuspendLayout()
        Me.GroupPanel3.SuspendLayout()
        Me.GroupPanel2.SuspendLayout()
        CType(Me.iVersionCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupPanel1.SuspendLayout()
        CType(Me.TaskNextBackupDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateTimeInput2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateTimeInput1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelEx1
        '
        Me.PanelEx1.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.PanelEx1.Controls.Add(Me.lblOutputName)
        Me.PanelEx1.Controls.Add(Me.lblTxtOutputName)
        Me.PanelEx1.Controls.Add(Me.GroupPanel3)
        Me.PanelEx1.Controls.Add(Me.GroupPanel2)
        Me.PanelEx1.Controls.Add(Me.GroupPanel1)
        Me.PanelEx1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelEx1.Location = New System.Drawing.Point(0, 0)
        Me.PanelEx1.Name = "PanelEx1"
        Me.PanelEx1.Size = New System.Drawing.Size(520, 503)
        Me.PanelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.PanelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.PanelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.PanelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PanelEx1.Style.GradientAngle = 90
        Me.PanelEx1.TabIndex = 0
        '
        'lblOutputName
        '
        Me.lblOutputName.BackgroundStyle.Class = ""
        Me.lblOutputName.Location = New System.Drawing.Point(63, 480)
        Me.lblOutputName.Name = "lblOutputName"
        Me.lblOutputName.Size = New System.Drawing.Size(450, 20)
        Me.lblOutputName.TabIndex = 16
        Me.lblOutputName.Text = "-"
        '
        'lblTxtOutputName
        '
        Me.lblTxtOutputName.BackgroundStyle.Class = ""
        Me.lblTxtOutputName.Location = New System.Drawing.Point(10, 480)
        Me.lblTxtOutputName.Name = "lblTxtOutputName"
        Me.lblTxtOutputName.Size = New System.Drawing.Size(47, 20)
        Me.lblTxtOutputName.TabIndex = 15
        Me.lblTxtOutputName.Text = "Ausgabe:"
        '
        'GroupPanel3
        '
        Me.GroupPanel3.CanvasColor = System.Drawing.SystemColors.Control
        Me.GroupPanel3.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.GroupPanel3.Controls.Add(Me.CheckBoxX1)
        Me.GroupPanel3.Controls.Add(Me.TxtDisplayname)
        Me.GroupPanel3.Location = New System.Drawing.Point(9, 7)
        Me.GroupPanel3.Name = "GroupPanel3"
        Me.GroupPanel3.Size = New System.Drawing.Size(504, 76)
        '
        '
        '
        Me.GroupPanel3.Style.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.GroupPanel3.Style.BackColorGradientAngle = 90
        Me.GroupPanel3.Style.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.GroupPanel3.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel3.Style.BorderBottomWidth = 1
        Me.GroupPanel3.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.GroupPanel3.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel3.Style.BorderLeftWidth = 1
        Me.GroupPanel3.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel3.Style.BorderRightWidth = 1
        Me.GroupPanel3.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel3.Style.BorderTopWidth = 1
        Me.GroupPanel3.Style.Class = ""
        Me.GroupPanel3.Style.CornerDiameter = 4
        Me.GroupPanel3.Style.PaddingLeft = 10
        Me.GroupPanel3.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.GroupPanel3.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        '
        '
        '
        Me.GroupPanel3.StyleMouseDown.Class = ""
        '
        '
        '
        Me.GroupPanel3.StyleMouseOver.Class = ""
        Me.GroupPanel3.TabIndex = 14
        Me.GroupPanel3.Text = "Bezeichnung"
        '
        'CheckBoxX1
        '
        Me.CheckBoxX1.AutoSize = True
        Me.CheckBoxX1.BackgroundStyle.Class = ""
        Me.CheckBoxX1.Checked = True
        Me.CheckBoxX1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxX1.CheckValue = "Y"
        Me.CheckBoxX1.FocusCuesEnabled = False
        Me.CheckBoxX1.Location = New System.Drawing.Point(0, 34)
        Me.CheckBoxX1.Name = "CheckBoxX1"
        Me.CheckBoxX1.Size = New System.Drawing.Size(139, 15)
        Me.CheckBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.CheckBoxX1.TabIndex = 3
        Me.CheckBoxX1.Text = "Sicherungsplan aktiviert"
        '
        'TxtDisplayname
        '
        Me.TxtDisplayname.Border.Class = "TextBoxBorder"
        Me.TxtDisplayname.Location = New System.Drawing.Point(3, 7)
        Me.TxtDisplayname.Name = "TxtDisplayname"
        Me.TxtDisplayname.Size = New System.Drawing.Size(475, 20)
        Me.TxtDisplayname.TabIndex = 13
        Me.TxtDisplayname.WatermarkText = "Bitte geben Sie hier die Bezeichnung des Tasks ein"
        '
        'GroupPanel2
        '
        Me.GroupPanel2.CanvasColor = System.Drawing.SystemColors.Control
        Me.GroupPanel2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.GroupPanel2.Controls.Add(Me.cboPool)
        Me.GroupPanel2.Controls.Add(Me.LabelX8)
        Me.GroupPanel2.Controls.Add(Me.cboBackupType)
        Me.GroupPanel2.Controls.Add(Me.LabelX7)
        Me.GroupPanel2.Controls.Add(Me.cboMaschine)
        Me.GroupPanel2.Controls.Add(Me.LabelX6)
        Me.GroupPanel2.Controls.Add(Me.txtCurrentSubFolder)
        Me.GroupPanel2.Controls.Add(Me.chkCurrentSubFolder)
        Me.GroupPanel2.Controls.Add(Me.LabelX5)
        Me.GroupPanel2.Controls.Add(Me.txtSubFolderName)
        Me.GroupPanel2.Controls.Add(Me.cmbCompress)
        Me.GroupPanel2.Controls.Add(Me.chkCompress)
        Me.GroupPanel2.Controls.Add(Me.LabelX3)
        Me.GroupPanel2.Controls.Add(Me.TxtBackupFilePath)
        Me.GroupPanel2.Controls.Add(Me.LabelX2)
        Me.GroupPanel2.Controls.Add(Me.iVersionCount)
        Me.GroupPanel2.Controls.Add(Me.ChkVersionCount)
        Me.GroupPanel2.Location = New System.Drawing.Point(9, 221)
        Me.GroupPanel2.Name = "GroupPanel2"
        Me.GroupPanel2.Size = New System.Drawing.Size(504, 258)
        '
        '
        '
        Me.GroupPanel2.Style.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.GroupPanel2.Style.BackColorGradientAngle = 90
        Me.GroupPanel2.Style.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.GroupPanel2.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel2.Style.BorderBottomWidth = 1
        Me.GroupPanel2.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.GroupPanel2.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel2.Style.BorderLeftWidth = 1
        Me.GroupPanel2.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel2.Style.BorderRightWidth = 1
        Me.GroupPanel2.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel2.Style.BorderTopWidth = 1
        Me.GroupPanel2.Style.Class = ""
        Me.GroupPanel2.Style.CornerDiameter = 4
        Me.GroupPanel2.Style.PaddingLeft = 10
        Me.GroupPanel2.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.GroupPanel2.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        '
        '
        '
        Me.GroupPanel2.StyleMouseDown.Class = ""
        '
        '
        '
        Me.GroupPanel2.StyleMouseOver.Class = ""
        Me.GroupPanel2.TabIndex = 12
        Me.GroupPanel2.Text = "Erweiterte Einstellungen"
        '
        'cboPool
        '
        Me.cboPool.DisplayMember = "Text"
        Me.cboPool.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboPool.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPool.FormattingEnabled = True
        Me.cboPool.ItemHeight = 14
        Me.cboPool.Location = New System.Drawing.Point(111, 59)
        Me.cboPool.Name = "cboPool"
        Me.cboPool.Size = New System.Drawing.Size(368, 20)
        Me.cboPool.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.cboPool.TabIndex = 17
        '
        'LabelX8
        '
        Me.LabelX8.AutoSize = True
        Me.LabelX8.BackgroundStyle.Class = ""
        Me.LabelX8.Location = New System.Drawing.Point(6, 61)
        Me.LabelX8.Name = "LabelX8"
        Me.LabelX8.Size = New System.Drawing.Size(25, 15)
        Me.LabelX8.TabIndex = 16
        Me.LabelX8.Text = "Pool"
        '
        'cboBackupType
        '
        Me.cboBackupType.DisplayMember = "Text"
        Me.cboBackupType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboBackupType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBackupType.FormattingEnabled = True
        Me.cboBackupType.ItemHeight = 14
        Me.cboBackupType.Location = New System.Drawing.Point(111, 34)
        Me.cboBackupType.Name = "cboBackupType"
        Me.cboBackupType.Size = New System.Drawing.Size(368, 20)
        Me.cboBackupType.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.cboBackupType.TabIndex = 15
        '
        'LabelX7
        '
        Me.LabelX7.AutoSize = True
        Me.LabelX7.BackgroundStyle.Class = ""
        Me.LabelX7.Location = New System.Drawing.Point(6, 35)
        Me.LabelX7.Name = "LabelX7"
        Me.LabelX7.Size = New System.Drawing.Size(72, 15)
        Me.LabelX7.TabIndex = 14
        Me.LabelX7.Text = "Sicherungstyp"
        '
        'cboMaschine
        '
        Me.cboMaschine.DisplayMember = "Text"
        Me.cboMaschine.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboMaschine.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMaschine.FormattingEnabled = True
        Me.cboMaschine.ItemHeight = 14
        Me.cboMaschine.Location = New System.Drawing.Point(111, 84)
        Me.cboMaschine.Name = "cboMaschine"
        Me.cboMaschine.Size = New System.Drawing.Size(368, 20)
        Me.cboMaschine.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.cboMaschine.TabIndex = 13
        '
        'LabelX6
        '
        Me.LabelX6.AutoSize = True
        Me.LabelX6.BackgroundStyle.Class = ""
        Me.LabelX6.Location = New System.Drawing.Point(6, 86)
        Me.LabelX6.Name = "LabelX6"
        Me.LabelX6.Size = New System.Drawing.Size(92, 15)
        Me.LabelX6.TabIndex = 12
        Me.LabelX6.Text = "Virtuelle Maschine"
        '
        'txtCurrentSubFolder
        '
        Me.txtCurrentSubFolder.Border.Class = "TextBoxBorder"
        Me.txtCurrentSubFolder.Location = New System.Drawing.Point(305, 211)
        Me.txtCurrentSubFolder.Name = "txtCurrentSubFolder"
        Me.txtCurrentSubFolder.Size = New System.Drawing.Size(174, 20)
        Me.txtCurrentSubFolder.TabIndex = 11
        '
        'chkCurrentSubFolder
        '
        Me.chkCurrentSubFolder.AutoSize = True
        Me.chkCurrentSubFolder.BackgroundStyle.Class = ""
        Me.chkCurrentSubFolder.Checked = True
        Me.chkCurrentSubFolder.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCurrentSubFolder.CheckValue = "Y"
        Me.chkCurrentSubFolder.FocusCuesEnabled = False
        Me.chkCurrentSubFolder.Location = New System.Drawing.Point(4, 212)
        Me.chkCurrentSubFolder.Name = "chkCurrentSubFolder"
        Me.chkCurrentSubFolder.Size = New System.Drawing.Size(297, 15)
        Me.chkCurrentSubFolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkCurrentSubFolder.TabIndex = 10
        Me.chkCurrentSubFolder.Text = "Aktuelle erfolgreiche Sicherung aufheben in Unterordner"
        '
        'LabelX5
        '
        Me.LabelX5.AutoSize = True
        Me.LabelX5.BackgroundStyle.Class = ""
        Me.LabelX5.Location = New System.Drawing.Point(5, 187)
        Me.LabelX5.Name = "LabelX5"
        Me.LabelX5.Size = New System.Drawing.Size(87, 15)
        Me.LabelX5.TabIndex = 9
        Me.LabelX5.Text = "Verzeichnisname"
        '
        'txtSubFolderName
        '
        Me.txtSubFolderName.Border.Class = "TextBoxBorder"
        Me.txtSubFolderName.Location = New System.Drawing.Point(110, 185)
        Me.txtSubFolderName.Name = "txtSubFolderName"
        Me.txtSubFolderName.Size = New System.Drawing.Size(369, 20)
        Me.txtSubFolderName.TabIndex = 8
        '
        'cmbCompress
        '
        Me.cmbCompress.DisplayMember = "Text"
        Me.cmbCompress.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbCompress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCompress.Enabled = False
        Me.cmbCompress.FormattingEnabled = True
        Me.cmbCompress.ItemHeight = 14
        Me.cmbCompress.Location = New System.Drawing.Point(214, 111)
        Me.cmbCompress.Name = "cmbCompress"
        Me.cmbCompress.Size = New System.Drawing.Size(121, 20)
        Me.cmbCompress.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.cmbCompress.TabIndex = 7
        '
        'chkCompress
        '
        Me.chkCompress.AutoSize = True
        Me.chkCompress.BackgroundStyle.Class = ""
        Me.chkCompress.FocusCuesEnabled = False
        Me.chkCompress.Location = New System.Drawing.Point(109, 113)
        Me.chkCompress.Name = "chkCompress"
        Me.chkCompress.Size = New System.Drawing.Size(91, 15)
        Me.chkCompress.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkCompress.TabIndex = 6
        Me.chkCompress.Text = "Komprimieren"
        '
        'LabelX3
        '
        Me.LabelX3.AutoSize = True
        Me.LabelX3.BackgroundStyle.Class = ""
        Me.LabelX3.Location = New System.Drawing.Point(4, 141)
        Me.LabelX3.Name = "LabelX3"
        Me.LabelX3.Size = New System.Drawing.Size(146, 15)
        Me.LabelX3.TabIndex = 5
        Me.LabelX3.Text = "Sicherungsstammverzeichnis"
        '
        'TxtBackupFilePath
        '
        Me.TxtBackupFilePath.Border.Class = "TextBoxBorder"
        Me.TxtBackupFilePath.ButtonCustom.Visible = True
        Me.TxtBackupFilePath.Location = New System.Drawing.Point(4, 159)
        Me.TxtBackupFilePath.Name = "TxtBackupFilePath"
        Me.TxtBackupFilePath.Size = New System.Drawing.Size(475, 20)
        Me.TxtBackupFilePath.TabIndex = 4
        '
        'LabelX2
        '
        Me.LabelX2.AutoSize = True
        Me.LabelX2.BackgroundStyle.Class = ""
        Me.LabelX2.Location = New System.Drawing.Point(193, 11)
        Me.LabelX2.Name = "LabelX2"
        Me.LabelX2.Size = New System.Drawing.Size(52, 15)
        Me.LabelX2.TabIndex = 2
        Me.LabelX2.Text = "Versionen"
        '
        'iVersionCount
        '
        Me.iVersionCount.BackgroundStyle.Class = "DateTimeInputBackground"
        '
        '
        '
        Me.iVersionCount.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.iVersionCount.Location = New System.Drawing.Point(125, 8)
        Me.iVersionCount.MinValue = 0
        Me.iVersionCount.Name = "iVersionCount"
        Me.iVersionCount.ShowUpDown = True
        Me.iVersionCount.Size = New System.Drawing.Size(62, 20)
        Me.iVersionCount.TabIndex = 1
        Me.iVersionCount.Value = 3
        '
        'ChkVersionCount
        '
        Me.ChkVersionCount.AutoSize = True
        Me.ChkVersionCount.BackgroundStyle.Class = ""
        Me.ChkVersionCount.Checked = True
        Me.ChkVersionCount.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkVersionCount.CheckValue = "Y"
        Me.ChkVersionCount.FocusCuesEnabled = False
        Me.ChkVersionCount.Location = New System.Drawing.Point(2, 8)
        Me.ChkVersionCount.Name = "ChkVersionCount"
        Me.ChkVersionCount.Size = New System.Drawing.Size(117, 15)
        Me.ChkVersionCount.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ChkVersionCount.TabIndex = 0
        Me.ChkVersionCount.Text = "Versionen behalten"
        '
        'GroupPanel1
        '
        Me.GroupPanel1.CanvasColor = System.Drawing.SystemColors.Control
        Me.GroupPanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.GroupPanel1.Controls.Add(Me.ButtonX1)
        Me.GroupPanel1.Controls.Add(Me.TaskNextBackupDate)
        Me.GroupPanel1.Controls.Add(Me.btnMonat)
        Me.GroupPanel1.Controls.Add(Me.btnWoche)
        Me.GroupPanel1.Controls.Add(Me.btnTaeglich)
        Me.GroupPanel1.Controls.Add(Me.btnEinmal)
        Me.GroupPanel1.Controls.Add(Me.LabelX4)
        Me.GroupPanel1.Controls.Add(Me.Scheduler_Woche1)
        Me.GroupPanel1.Controls.Add(Me.Scheduler_Taeglich1)
        Me.GroupPanel1.Controls.Add(Me.DateTimeInput2)
        Me.GroupPanel1.Controls.Add(Me.DateTimeInput1)
        Me.GroupPanel1.Controls.Add(Me.Scheduler_Monat1)
        Me.GroupPanel1.Controls.Add(Me.LabelX1)
        Me.GroupPanel1.Location = New System.Drawing.Point(9, 89)
        Me.GroupPanel1.Name = "GroupPanel1"
        Me.GroupPanel1.Size = New System.Drawing.Size(504, 126)
        '
        '
        '
        Me.GroupPanel1.Style.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.GroupPanel1.Style.BackColorGradientAngle = 90
        Me.GroupPanel1.Style.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.GroupPanel1.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel1.Style.BorderBottomWidth = 1
        Me.GroupPanel1.Style.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.GroupPanel1.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel1.Style.BorderLeftWidth = 1
        Me.GroupPanel1.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel1.Style.BorderRightWidth = 1
        Me.GroupPanel1.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.GroupPanel1.Style.BorderTopWidth = 1
        Me.GroupPanel1.Style.Class = ""
        Me.GroupPanel1.Style.CornerDiameter = 4
        Me.GroupPanel1.Style.PaddingLeft = 10
        Me.GroupPanel1.Style.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.GroupPanel1.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        '
        '
        '
        Me.GroupPanel1.StyleMouseDown.Class = ""
        '
        '
        '
        Me.GroupPanel1.StyleMouseOver.Class = ""
        Me.GroupPanel1.TabIndex = 11
        Me.GroupPanel1.Text = "Intervall"
        '
        'ButtonX1
        '
        Me.ButtonX1.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ButtonX1.Location = New System.Drawing.Point(384, 35)
        Me.ButtonX1.Name = "ButtonX1"
        Me.ButtonX1.Shape = New DevComponents.DotNetBar.RoundRectangleShapeDescriptor()
        Me.ButtonX1.Size = New System.Drawing.Size(44, 20)
        Me.ButtonX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ButtonX1.TabIndex = 21
        Me.ButtonX1.Text = "Reset"
        Me.ButtonX1.Tooltip = "Datum zurücksetzen"
        '
        'TaskNextBackupDate
        '
        Me.TaskNextBackupDate.AutoAdvance = True
        Me.TaskNextBackupDate.AutoOffFreeTextEntry = True
        Me.TaskNextBackupDate.BackgroundStyle.Class = "DateTimeInputBackground"
        '
        '
        '
        Me.TaskNextBackupDate.ButtonDropDown.Shortcut = DevComponents.DotNetBar.eShortcut.AltDown
        Me.TaskNextBackupDate.ButtonDropDown.Visible = True
        Me.TaskNextBackupDate.CustomFormat = "dd.MM.yyyy HH:mm"
        Me.TaskNextBackupDate.Format = DevComponents.Editors.eDateTimePickerFormat.Custom
        Me.TaskNextBackupDate.Location = New System.Drawing.Point(223, 35)
        '
        '
        '
        Me.TaskNextBackupDate.MonthCalendar.AnnuallyMarkedDates = New Date(-1) {}
        '
        '
        '
        Me.TaskNextBackupDate.MonthCalendar.BackgroundStyle.BackColor = System.Drawing.SystemColors.Window
        Me.TaskNextBackupDate.MonthCalendar.BackgroundStyle.Class = ""
        Me.TaskNextBackupDate.MonthCalendar.ClearButtonVisible = True
        '
        '
        '
        Me.TaskNextBackupDate.MonthCalendar.CommandsBackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground2
        Me.TaskNextBackupDate.MonthCalendar.CommandsBackgroundStyle.BackColorGradientAngle = 90
        Me.TaskNextBackupDate.MonthCalendar.CommandsBackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
        Me.TaskNextBackupDate.MonthCalendar.CommandsBackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.TaskNextBackupDate.MonthCalendar.CommandsBackgroundStyle.BorderTopColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder
        Me.TaskNextBackupDate.MonthCalendar.CommandsBackgroundStyle.BorderTopWidth = 1
        Me.TaskNextBackupDate.MonthCalendar.CommandsBackgroundStyle.Class = ""
        Me.TaskNextBackupDate.MonthCalendar.DisplayMonth = New Date(2009, 11, 1, 0, 0, 0, 0)
        Me.TaskNextBackupDate.MonthCalendar.FirstDayOfWeek = System.DayOfWeek.Monday
        Me.TaskNextBackupDate.MonthCalendar.MarkedDates = New Date(-1) {}
        Me.TaskNextBackupDate.MonthCalendar.MonthlyMarkedDates = New Date(-1) {}
        '
        '
        '
        Me.TaskNextBackupDate.MonthCalendar.NavigationBackgroundStyle.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.TaskNextBackupDate.MonthCalendar.NavigationBackgroundStyle.BackColorGradientAngle = 90
        Me.TaskNextBackupDate.MonthCalendar.NavigationBackgroundStyle.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.TaskNextBackupDate.MonthCalendar.NavigationBackgroundStyle.Class = ""
        Me.TaskNextBackupDate.MonthCalendar.TodayButtonVisible = True
        Me.TaskNextBackupDate.MonthCalendar.WeeklyMarkedDays = New System.DayOfWeek(-1) {}
        Me.TaskNextBackupDate.Name = "TaskNextBackupDate"
        Me.TaskNextBackupDate.ShowUpDown = True
        Me.TaskNextBackupDate.Size = New System.Drawing.Size(155, 20)
        Me.TaskNextBackupDate.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.TaskNextBackupDate.TabIndex = 19
        '
        'btnMonat
        '
        Me.btnMonat.AutoSize = True
        Me.btnMonat.BackgroundStyle.Class = ""
        Me.btnMonat.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton
        Me.btnMonat.FocusCuesEnabled = False
        Me.btnMonat.Location = New System.Drawing.Point(4, 72)
        Me.btnMonat.Name = "btnMonat"
        Me.btnMonat.Size = New System.Drawing.Size(70, 15)
        Me.btnMonat.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnMonat.TabIndex = 18
        Me.btnMonat.TabStop = False
        Me.btnMonat.Text = "Monatlich"
        '
        'btnWoche
        '
        Me.btnWoche.AutoSize = True
        Me.btnWoche.BackgroundStyle.Class = ""
        Me.btnWoche.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton
        Me.btnWoche.FocusCuesEnabled = False
        Me.btnWoche.Location = New System.Drawing.Point(4, 51)
        Me.btnWoche.Name = "btnWoche"
        Me.btnWoche.Size = New System.Drawing.Size(83, 15)
        Me.btnWoche.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnWoche.TabIndex = 17
        Me.btnWoche.TabStop = False
        Me.btnWoche.Text = "Wöchentlich"
        '
        'btnTaeglich
        '
        Me.btnTaeglich.AutoSize = True
        Me.btnTaeglich.BackgroundStyle.Class = ""
        Me.btnTaeglich.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton
        Me.btnTaeglich.FocusCuesEnabled = False
        Me.btnTaeglich.Location = New System.Drawing.Point(4, 30)
        Me.btnTaeglich.Name = "btnTaeglich"
        Me.btnTaeglich.Size = New System.Drawing.Size(58, 15)
        Me.btnTaeglich.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnTaeglich.TabIndex = 16
        Me.btnTaeglich.TabStop = False
        Me.btnTaeglich.Text = "Täglich"
        '
        'btnEinmal
        '
        Me.btnEinmal.AutoSize = True
        Me.btnEinmal.BackgroundStyle.Class = ""
        Me.btnEinmal.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton
        Me.btnEinmal.Checked = True
        Me.btnEinmal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.btnEinmal.CheckValue = "Y"
        Me.btnEinmal.FocusCuesEnabled = False
        Me.btnEinmal.Location = New System.Drawing.Point(3, 9)
        Me.btnEinmal.Name = "btnEinmal"
        Me.btnEinmal.Size = New System.Drawing.Size(65, 15)
        Me.btnEinmal.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnEinmal.TabIndex = 15
        Me.btnEinmal.TabStop = False
        Me.btnEinmal.Text = "Einmalig"
        '
        'LabelX4
        '
        Me.LabelX4.AutoSize = True
        Me.LabelX4.BackgroundStyle.Class = ""
        Me.LabelX4.Location = New System.Drawing.Point(115, 36)
        Me.LabelX4.Name = "LabelX4"
        Me.LabelX4.Size = New System.Drawing.Size(102, 15)
        Me.LabelX4.TabIndex = 12
        Me.LabelX4.Text = "Nächste Ausführung"
        '
        'Scheduler_Woche1
        '
        Me.Scheduler_Woche1.Location = New System.Drawing.Point(106, 56)
        Me.Scheduler_Woche1.Name = "Scheduler_Woche1"
        Me.Scheduler_Woche1.SchedulePattern = "1|1|"
        Me.Scheduler_Woche1.Size = New System.Drawing.Size(332, 29)
        Me.Scheduler_Woche1.TabIndex = 2
        '
        'Scheduler_Taeglich1
        '
        Me.Scheduler_Taeglich1.Location = New System.Drawing.Point(109, 60)
        Me.Scheduler_Taeglich1.Name = "Scheduler_Taeglich1"
        Me.Scheduler_Taeglich1.SchedulePattern = "1|"
        Me.Scheduler_Taeglich1.Size = New System.Drawing.Size(305, 32)
        Me.Scheduler_Taeglich1.TabIndex = 1
        '
        'DateTimeInput2
        '
        Me.DateTimeInput2.BackgroundStyle.Class = "DateTimeInputBackground"
        '
        '
        '
        Me.DateTimeInput2.ButtonDropDown.Shortcut = DevComponents.DotNetBar.eShortcut.AltDown
        Me.DateTimeInput2.Format = DevComponents.Editors.eDateTimePickerFormat.[Time]
        Me.DateTimeInput2.Location = New System.Drawing.Point(341, 9)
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
        Me.DateTimeInput2.MonthCalendar.DisplayMonth = New Date(2009, 11, 1, 0, 0, 0, 0)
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
        Me.DateTimeInput2.Size = New System.Drawing.Size(57, 20)
        Me.DateTimeInput2.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.DateTimeInput2.TabIndex = 10
        '
        'DateTimeInput1
        '
        Me.DateTimeInput1.BackgroundStyle.Class = "DateTimeInputBackground"
        '
        '
        '
        Me.DateTimeInput1.ButtonDropDown.Shortcut = DevComponents.DotNetBar.eShortcut.AltDown
        Me.DateTimeInput1.ButtonDropDown.Visible = True
        Me.DateTimeInput1.Location = New System.Drawing.Point(223, 9)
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
        Me.DateTimeInput1.MonthCalendar.DisplayMonth = New Date(2009, 11, 1, 0, 0, 0, 0)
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
        Me.DateTimeInput1.ShowUpDown = True
        Me.DateTimeInput1.Size = New System.Drawing.Size(112, 20)
        Me.DateTimeInput1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.DateTimeInput1.TabIndex = 9
        '
        'Scheduler_Monat1
        '
        Me.Scheduler_Monat1.Location = New System.Drawing.Point(110, 62)
        Me.Scheduler_Monat1.Name = "Scheduler_Monat1"
        Me.Scheduler_Monat1.SchedulePattern = "1|"
        Me.Scheduler_Monat1.Size = New System.Drawing.Size(304, 32)
        Me.Scheduler_Monat1.TabIndex = 0
        '
        'LabelX1
        '
        Me.LabelX1.AutoSize = True
        Me.LabelX1.BackgroundStyle.Class = ""
        Me.LabelX1.Location = New System.Drawing.Point(115, 9)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(62, 15)
        Me.LabelX1.TabIndex = 7
        Me.LabelX1.Text = "Start-Datum"
        '
        'btnClose
        '
        Me.btnClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnClose.Location = New System.Drawing.Point(324, 509)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(89, 28)
        Me.btnClose.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "&OK"
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnCancel.Location = New System.Drawing.Point(424, 509)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(89, 28)
        Me.btnCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "&Abbrechen"
        '
        'fSchedule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(520, 544)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.PanelEx1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fSchedule"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Sicherungsplan"
        Me.PanelEx1.ResumeLayout(False)
        Me.GroupPanel3.ResumeLayout(False)
        Me.GroupPanel3.PerformLayout()
        Me.GroupPanel2.ResumeLayout(False)
        Me.GroupPanel2.PerformLayout()
        CType(Me.iVersionCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupPanel1.ResumeLayout(False)
        Me.GroupPanel1.PerformLayout()
        CType(Me.TaskNextBackupDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateTimeInput2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateTimeInput1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelEx1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents btnClose As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnCancel As DevComponents.DotNetBar.ButtonX
    Friend WithEvents DateTimeInput1 As DevComponents.Editors.DateTimeAdv.DateTimeInput
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents GroupPanel1 As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents DateTimeInput2 As DevComponents.Editors.DateTimeAdv.DateTimeInput
    Friend WithEvents Scheduler_Monat1 As Scheduler_Monat
    Friend WithEvents Scheduler_Woche1 As Scheduler_Woche
    Friend WithEvents Scheduler_Taeglich1 As Scheduler_Taeglich
    Friend WithEvents GroupPanel2 As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents iVersionCount As DevComponents.Editors.IntegerInput
    Friend WithEvents ChkVersionCount As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents LabelX3 As DevComponents.DotNetBar.LabelX
    Friend WithEvents TxtBackupFilePath As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents GroupPanel3 As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents TxtDisplayname As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents LabelX4 As DevComponents.DotNetBar.LabelX
    Friend WithEvents CheckBoxX1 As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents chkCompress As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents cmbCompress As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents LabelX5 As DevComponents.DotNetBar.LabelX
    Friend WithEvents txtSubFolderName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtCurrentSubFolder As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents chkCurrentSubFolder As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents lblTxtOutputName As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblOutputName As DevComponents.DotNetBar.LabelX
    Friend WithEvents btnMonat As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents btnWoche As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents btnTaeglich As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents btnEinmal As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents TaskNextBackupDate As DevComponents.Editors.DateTimeAdv.DateTimeInput
    Friend WithEvents ButtonX1 As DevComponents.DotNetBar.ButtonX
    Friend WithEvents LabelX6 As DevComponents.DotNetBar.LabelX
    Friend WithEvents cboMaschine As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents cboBackupType As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents LabelX7 As DevComponents.DotNetBar.LabelX
    Friend WithEvents cboPool As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents LabelX8 As DevComponents.DotNetBar.LabelX
End Class
