<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fGeneralConfig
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fGeneralConfig))
        Me.PanelEx1 = New DevComponents.DotNetBar.PanelEx()
        Me.GroupPanel3 = New DevComponents.DotNetBar.Controls.GroupPanel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtGlobalPath = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX()
        Me.chkAutoRefresh = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.chkKeepErrors = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.Slider1 = New DevComponents.DotNetBar.Controls.Slider()
        Me.chkDeleteHistory = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX()
        Me.cboPriority = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.chkOneJob = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.tDatabasePath = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.lblDatabase = New DevComponents.DotNetBar.LabelX()
        Me.GroupPanel2 = New DevComponents.DotNetBar.Controls.GroupPanel()
        Me.chkLogError = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.chkLogWarning = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.chkLogInfo = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.chkLogDebug = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.btnClose = New DevComponents.DotNetBar.ButtonX()
        Me.btnCancel = New DevComponents.DotNetBar.ButtonX()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.FolderBrowserDialog2 = New System.Windows.Forms.FolderBrowserDialog()
        Me.chkManualUpdateURL = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.txtManualUpdateURL = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.ToolTipHelper4 = New ToolTipHelper()
        Me.ToolTipHelper3 = New ToolTipHelper()
        Me.ToolTipHelper2 = New ToolTipHelper()
        Me.ToolTipHelper1 = New ToolTipHelper()
        Me.chkAutoUpdate = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.PanelEx1.SuspendLayout()
        Me.GroupPanel3.SuspendLayout()
        Me.GroupPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelEx1
        '
        Me.PanelEx1.CanvasColor = System.Drawing.SystemColors.Control
        Me.PanelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.PanelEx1.Controls.Add(Me.txtManualUpdateURL)
        Me.PanelEx1.Controls.Add(Me.chkAutoUpdate)
        Me.PanelEx1.Controls.Add(Me.chkManualUpdateURL)
        Me.PanelEx1.Controls.Add(Me.GroupPanel3)
        Me.PanelEx1.Controls.Add(Me.GroupPanel2)
        Me.PanelEx1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelEx1.Location = New System.Drawing.Point(0, 0)
        Me.PanelEx1.Name = "PanelEx1"
        Me.PanelEx1.Size = New System.Drawing.Size(517, 349)
        Me.PanelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.PanelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground
        Me.PanelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2
        Me.PanelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.PanelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
        Me.PanelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
        Me.PanelEx1.Style.GradientAngle = 90
        Me.PanelEx1.TabIndex = 0
        '
        'GroupPanel3
        '
        Me.GroupPanel3.CanvasColor = System.Drawing.SystemColors.Control
        Me.GroupPanel3.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.GroupPanel3.Controls.Add(Me.ToolTipHelper4)
        Me.GroupPanel3.Controls.Add(Me.ToolTipHelper3)
        Me.GroupPanel3.Controls.Add(Me.ToolTipHelper2)
        Me.GroupPanel3.Controls.Add(Me.ToolTipHelper1)
        Me.GroupPanel3.Controls.Add(Me.txtGlobalPath)
        Me.GroupPanel3.Controls.Add(Me.LabelX2)
        Me.GroupPanel3.Controls.Add(Me.chkAutoRefresh)
        Me.GroupPanel3.Controls.Add(Me.chkKeepErrors)
        Me.GroupPanel3.Controls.Add(Me.Slider1)
        Me.GroupPanel3.Controls.Add(Me.chkDeleteHistory)
        Me.GroupPanel3.Controls.Add(Me.LabelX1)
        Me.GroupPanel3.Controls.Add(Me.cboPriority)
        Me.GroupPanel3.Controls.Add(Me.chkOneJob)
        Me.GroupPanel3.Controls.Add(Me.tDatabasePath)
        Me.GroupPanel3.Controls.Add(Me.lblDatabase)
        Me.GroupPanel3.Location = New System.Drawing.Point(12, 8)
        Me.GroupPanel3.Name = "GroupPanel3"
        Me.GroupPanel3.Size = New System.Drawing.Size(493, 200)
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
        Me.GroupPanel3.Text = "Globale Einstellungen"
        '
        'txtGlobalPath
        '
        '
        '
        '
        Me.txtGlobalPath.Border.Class = "TextBoxBorder"
        Me.txtGlobalPath.ButtonCustom.Visible = True
        Me.txtGlobalPath.Location = New System.Drawing.Point(97, 31)
        Me.txtGlobalPath.Name = "txtGlobalPath"
        Me.txtGlobalPath.Size = New System.Drawing.Size(353, 20)
        Me.txtGlobalPath.TabIndex = 16
        '
        'LabelX2
        '
        Me.LabelX2.AutoSize = True
        '
        '
        '
        Me.LabelX2.BackgroundStyle.Class = ""
        Me.LabelX2.Location = New System.Drawing.Point(4, 32)
        Me.LabelX2.Name = "LabelX2"
        Me.LabelX2.Size = New System.Drawing.Size(59, 15)
        Me.LabelX2.TabIndex = 15
        Me.LabelX2.Text = "Stammpfad"
        '
        'chkAutoRefresh
        '
        Me.chkAutoRefresh.AutoSize = True
        '
        '
        '
        Me.chkAutoRefresh.BackgroundStyle.Class = ""
        Me.chkAutoRefresh.Location = New System.Drawing.Point(0, 154)
        Me.chkAutoRefresh.Name = "chkAutoRefresh"
        Me.chkAutoRefresh.Size = New System.Drawing.Size(247, 15)
        Me.chkAutoRefresh.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkAutoRefresh.TabIndex = 14
        Me.chkAutoRefresh.Text = "Änderungen im Pool automatisch überwachen"
        '
        'chkKeepErrors
        '
        Me.chkKeepErrors.AutoSize = True
        '
        '
        '
        Me.chkKeepErrors.BackgroundStyle.Class = ""
        Me.chkKeepErrors.Enabled = False
        Me.chkKeepErrors.Location = New System.Drawing.Point(273, 129)
        Me.chkKeepErrors.Name = "chkKeepErrors"
        Me.chkKeepErrors.Size = New System.Drawing.Size(96, 15)
        Me.chkKeepErrors.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkKeepErrors.TabIndex = 13
        Me.chkKeepErrors.Text = "Fehler erhalten"
        '
        'Slider1
        '
        '
        '
        '
        Me.Slider1.BackgroundStyle.Class = ""
        Me.Slider1.Enabled = False
        Me.Slider1.LabelPosition = DevComponents.DotNetBar.eSliderLabelPosition.Right
        Me.Slider1.LabelWidth = 50
        Me.Slider1.Location = New System.Drawing.Point(21, 125)
        Me.Slider1.Minimum = 7
        Me.Slider1.Name = "Slider1"
        Me.Slider1.Size = New System.Drawing.Size(238, 23)
        Me.Slider1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.Slider1.TabIndex = 12
        Me.Slider1.Text = "14 Tage"
        Me.Slider1.Value = 14
        '
        'chkDeleteHistory
        '
        Me.chkDeleteHistory.AutoSize = True
        '
        '
        '
        Me.chkDeleteHistory.BackgroundStyle.Class = ""
        Me.chkDeleteHistory.Location = New System.Drawing.Point(0, 104)
        Me.chkDeleteHistory.Name = "chkDeleteHistory"
        Me.chkDeleteHistory.Size = New System.Drawing.Size(248, 15)
        Me.chkDeleteHistory.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkDeleteHistory.TabIndex = 11
        Me.chkDeleteHistory.Text = "Ereignisse automatisch löschen wenn älter als"
        '
        'LabelX1
        '
        Me.LabelX1.AutoSize = True
        '
        '
        '
        Me.LabelX1.BackgroundStyle.Class = ""
        Me.LabelX1.Location = New System.Drawing.Point(3, 59)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(78, 15)
        Me.LabelX1.TabIndex = 10
        Me.LabelX1.Text = "Prozesspriotität"
        '
        'cboPriority
        '
        Me.cboPriority.DisplayMember = "Text"
        Me.cboPriority.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboPriority.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPriority.FormattingEnabled = True
        Me.cboPriority.ItemHeight = 14
        Me.cboPriority.Location = New System.Drawing.Point(97, 57)
        Me.cboPriority.Name = "cboPriority"
        Me.cboPriority.Size = New System.Drawing.Size(136, 20)
        Me.cboPriority.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.cboPriority.TabIndex = 9
        '
        'chkOneJob
        '
        Me.chkOneJob.AutoSize = True
        '
        '
        '
        Me.chkOneJob.BackgroundStyle.Class = ""
        Me.chkOneJob.Location = New System.Drawing.Point(0, 83)
        Me.chkOneJob.Name = "chkOneJob"
        Me.chkOneJob.Size = New System.Drawing.Size(194, 15)
        Me.chkOneJob.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkOneJob.TabIndex = 2
        Me.chkOneJob.Text = "Aufgaben nacheinander abarbeiten"
        '
        'tDatabasePath
        '
        '
        '
        '
        Me.tDatabasePath.Border.Class = "TextBoxBorder"
        Me.tDatabasePath.ButtonCustom.Visible = True
        Me.tDatabasePath.Location = New System.Drawing.Point(97, 5)
        Me.tDatabasePath.Name = "tDatabasePath"
        Me.tDatabasePath.Size = New System.Drawing.Size(353, 20)
        Me.tDatabasePath.TabIndex = 1
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        '
        '
        '
        Me.lblDatabase.BackgroundStyle.Class = ""
        Me.lblDatabase.Location = New System.Drawing.Point(3, 6)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(77, 15)
        Me.lblDatabase.TabIndex = 0
        Me.lblDatabase.Text = "Datenbankpfad"
        '
        'GroupPanel2
        '
        Me.GroupPanel2.CanvasColor = System.Drawing.SystemColors.Control
        Me.GroupPanel2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.GroupPanel2.Controls.Add(Me.chkLogError)
        Me.GroupPanel2.Controls.Add(Me.chkLogWarning)
        Me.GroupPanel2.Controls.Add(Me.chkLogInfo)
        Me.GroupPanel2.Controls.Add(Me.chkLogDebug)
        Me.GroupPanel2.Location = New System.Drawing.Point(12, 214)
        Me.GroupPanel2.Name = "GroupPanel2"
        Me.GroupPanel2.Size = New System.Drawing.Size(493, 50)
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
        Me.GroupPanel2.Text = "Logging"
        '
        'chkLogError
        '
        '
        '
        '
        Me.chkLogError.BackgroundStyle.Class = ""
        Me.chkLogError.Location = New System.Drawing.Point(296, 3)
        Me.chkLogError.Name = "chkLogError"
        Me.chkLogError.Size = New System.Drawing.Size(70, 23)
        Me.chkLogError.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkLogError.TabIndex = 3
        Me.chkLogError.Text = "Fehler"
        '
        'chkLogWarning
        '
        '
        '
        '
        Me.chkLogWarning.BackgroundStyle.Class = ""
        Me.chkLogWarning.Location = New System.Drawing.Point(198, 3)
        Me.chkLogWarning.Name = "chkLogWarning"
        Me.chkLogWarning.Size = New System.Drawing.Size(81, 23)
        Me.chkLogWarning.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkLogWarning.TabIndex = 2
        Me.chkLogWarning.Text = "Warnungen"
        '
        'chkLogInfo
        '
        Me.chkLogInfo.AutoSize = True
        '
        '
        '
        Me.chkLogInfo.BackgroundStyle.Class = ""
        Me.chkLogInfo.Location = New System.Drawing.Point(81, 7)
        Me.chkLogInfo.Name = "chkLogInfo"
        Me.chkLogInfo.Size = New System.Drawing.Size(90, 15)
        Me.chkLogInfo.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkLogInfo.TabIndex = 1
        Me.chkLogInfo.Text = "Informationen"
        '
        'chkLogDebug
        '
        Me.chkLogDebug.AutoSize = True
        '
        '
        '
        Me.chkLogDebug.BackgroundStyle.Class = ""
        Me.chkLogDebug.Location = New System.Drawing.Point(3, 7)
        Me.chkLogDebug.Name = "chkLogDebug"
        Me.chkLogDebug.Size = New System.Drawing.Size(55, 15)
        Me.chkLogDebug.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkLogDebug.TabIndex = 0
        Me.chkLogDebug.Text = "Debug"
        '
        'btnClose
        '
        Me.btnClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnClose.Location = New System.Drawing.Point(319, 355)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(93, 28)
        Me.btnClose.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "&OK"
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnCancel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnCancel.Location = New System.Drawing.Point(419, 355)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(93, 28)
        Me.btnCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "&Abbrechen"
        '
        'chkManualUpdateURL
        '
        Me.chkManualUpdateURL.AutoSize = True
        '
        '
        '
        Me.chkManualUpdateURL.BackgroundStyle.Class = ""
        Me.chkManualUpdateURL.Location = New System.Drawing.Point(12, 294)
        Me.chkManualUpdateURL.Name = "chkManualUpdateURL"
        Me.chkManualUpdateURL.Size = New System.Drawing.Size(255, 15)
        Me.chkManualUpdateURL.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkManualUpdateURL.TabIndex = 15
        Me.chkManualUpdateURL.Text = "Abweichende Update URL (nur für Testzwecke)"
        '
        'txtManualUpdateURL
        '
        '
        '
        '
        Me.txtManualUpdateURL.Border.Class = "TextBoxBorder"
        Me.txtManualUpdateURL.Location = New System.Drawing.Point(12, 315)
        Me.txtManualUpdateURL.Name = "txtManualUpdateURL"
        Me.txtManualUpdateURL.Size = New System.Drawing.Size(493, 20)
        Me.txtManualUpdateURL.TabIndex = 16
        Me.txtManualUpdateURL.Visible = False
        '
        'ToolTipHelper4
        '
        Me.ToolTipHelper4.BackgroundImage = CType(resources.GetObject("ToolTipHelper4.BackgroundImage"), System.Drawing.Image)
        Me.ToolTipHelper4.Location = New System.Drawing.Point(198, 84)
        Me.ToolTipHelper4.Name = "ToolTipHelper4"
        Me.ToolTipHelper4.Size = New System.Drawing.Size(16, 16)
        Me.ToolTipHelper4.TabIndex = 20
        Me.ToolTip1.SetToolTip(Me.ToolTipHelper4, "Wenn Sie diese Option aktivieren werden Aufgaben nacheinander abgearbeitet." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Andernfalls werden die Aufgaben auch par" & _
                "allel gestartet.")
        Me.ToolTipHelper4.ToolTip = Me.ToolTip1
        Me.ToolTipHelper4.ToolTipText = "Wenn Sie diese Option aktivieren werden Aufgaben nacheinander abgearbeitet." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Andernfalls werden die Aufgaben auch par" & _
            "allel gestartet."
        '
        'ToolTipHelper3
        '
        Me.ToolTipHelper3.BackgroundImage = CType(resources.GetObject("ToolTipHelper3.BackgroundImage"), System.Drawing.Image)
        Me.ToolTipHelper3.Location = New System.Drawing.Point(239, 59)
        Me.ToolTipHelper3.Name = "ToolTipHelper3"
        Me.ToolTipHelper3.Size = New System.Drawing.Size(16, 16)
        Me.ToolTipHelper3.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.ToolTipHelper3, "Mit der angegebenen Prozesspriorität werden die Backups gestartet")
        Me.ToolTipHelper3.ToolTip = Me.ToolTip1
        Me.ToolTipHelper3.ToolTipText = "Mit der angegebenen Prozesspriorität werden die Backups gestartet"
        '
        'ToolTipHelper2
        '
        Me.ToolTipHelper2.BackgroundImage = CType(resources.GetObject("ToolTipHelper2.BackgroundImage"), System.Drawing.Image)
        Me.ToolTipHelper2.Location = New System.Drawing.Point(455, 33)
        Me.ToolTipHelper2.Name = "ToolTipHelper2"
        Me.ToolTipHelper2.Size = New System.Drawing.Size(16, 16)
        Me.ToolTipHelper2.TabIndex = 18
        Me.ToolTip1.SetToolTip(Me.ToolTipHelper2, "Hier können Sie einen globalen Stammpfad für neue Backups eintragen")
        Me.ToolTipHelper2.ToolTip = Me.ToolTip1
        Me.ToolTipHelper2.ToolTipText = "Hier können Sie einen globalen Stammpfad für neue Backups eintragen"
        '
        'ToolTipHelper1
        '
        Me.ToolTipHelper1.BackgroundImage = CType(resources.GetObject("ToolTipHelper1.BackgroundImage"), System.Drawing.Image)
        Me.ToolTipHelper1.Location = New System.Drawing.Point(455, 7)
        Me.ToolTipHelper1.Name = "ToolTipHelper1"
        Me.ToolTipHelper1.Size = New System.Drawing.Size(16, 16)
        Me.ToolTipHelper1.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.ToolTipHelper1, "Der aktuelle Datenbankpfad der Anwendung")
        Me.ToolTipHelper1.ToolTip = Me.ToolTip1
        Me.ToolTipHelper1.ToolTipText = "Der aktuelle Datenbankpfad der Anwendung"
        '
        'chkAutoUpdate
        '
        Me.chkAutoUpdate.AutoSize = True
        '
        '
        '
        Me.chkAutoUpdate.BackgroundStyle.Class = ""
        Me.chkAutoUpdate.Location = New System.Drawing.Point(12, 273)
        Me.chkAutoUpdate.Name = "chkAutoUpdate"
        Me.chkAutoUpdate.Size = New System.Drawing.Size(236, 15)
        Me.chkAutoUpdate.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.chkAutoUpdate.TabIndex = 15
        Me.chkAutoUpdate.Text = "Automatische Updates beim Programmstart"
        '
        'fGeneralConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(517, 388)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.PanelEx1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fGeneralConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Einstellungen"
        Me.PanelEx1.ResumeLayout(False)
        Me.PanelEx1.PerformLayout()
        Me.GroupPanel3.ResumeLayout(False)
        Me.GroupPanel3.PerformLayout()
        Me.GroupPanel2.ResumeLayout(False)
        Me.GroupPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelEx1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents btnClose As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnCancel As DevComponents.DotNetBar.ButtonX
    Friend WithEvents GroupPanel2 As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents chkLogDebug As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents chkLogError As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents chkLogWarning As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents chkLogInfo As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents GroupPanel3 As DevComponents.DotNetBar.Controls.GroupPanel
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents cboPriority As DevComponents.DotNetBar.Controls.ComboBoxEx
    Friend WithEvents chkOneJob As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents tDatabasePath As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents lblDatabase As DevComponents.DotNetBar.LabelX
    Friend WithEvents Slider1 As DevComponents.DotNetBar.Controls.Slider
    Friend WithEvents chkDeleteHistory As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents chkKeepErrors As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents chkAutoRefresh As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents txtGlobalPath As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents FolderBrowserDialog2 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ToolTipHelper1 As ToolTipHelper
    Friend WithEvents ToolTipHelper4 As ToolTipHelper
    Friend WithEvents ToolTipHelper3 As ToolTipHelper
    Friend WithEvents ToolTipHelper2 As ToolTipHelper
    Friend WithEvents txtManualUpdateURL As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents chkManualUpdateURL As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents chkAutoUpdate As DevComponents.DotNetBar.Controls.CheckBoxX
End Class
