<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fServers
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
    Me.components = New System.ComponentModel.Container
    Me.ItemPanel1 = New DevComponents.DotNetBar.ItemPanel
    Me.Panel1 = New DevComponents.DotNetBar.PanelEx
    Me.btnCancel = New DevComponents.DotNetBar.ButtonX
    Me.btnOK = New DevComponents.DotNetBar.ButtonX
    Me.PanelEx1 = New DevComponents.DotNetBar.PanelEx
    Me.btnDelete = New DevComponents.DotNetBar.ButtonX
    Me.btnNew = New DevComponents.DotNetBar.ButtonX
    Me.TabControl1 = New DevComponents.DotNetBar.TabControl
    Me.TabControlPanel1 = New DevComponents.DotNetBar.TabControlPanel
    Me.txtPoolServer = New DevComponents.DotNetBar.Controls.TextBoxX
    Me.LabelX6 = New DevComponents.DotNetBar.LabelX
    Me.LabelX5 = New DevComponents.DotNetBar.LabelX
    Me.txtDisplayName = New DevComponents.DotNetBar.Controls.TextBoxX
    Me.btnTest = New DevComponents.DotNetBar.ButtonX
    Me.txtPwd = New DevComponents.DotNetBar.Controls.TextBoxX
    Me.txtUser = New DevComponents.DotNetBar.Controls.TextBoxX
    Me.LabelX4 = New DevComponents.DotNetBar.LabelX
    Me.LabelX3 = New DevComponents.DotNetBar.LabelX
    Me.txtPort = New DevComponents.DotNetBar.Controls.TextBoxX
    Me.LabelX2 = New DevComponents.DotNetBar.LabelX
    Me.txtServer = New DevComponents.DotNetBar.Controls.TextBoxX
    Me.LabelX1 = New DevComponents.DotNetBar.LabelX
    Me.TabItem1 = New DevComponents.DotNetBar.TabItem(Me.components)
    Me.Panel1.SuspendLayout()
    Me.PanelEx1.SuspendLayout()
    CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.TabControl1.SuspendLayout()
    Me.TabControlPanel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'ItemPanel1
    '
    '
    '
    '
    Me.ItemPanel1.BackgroundStyle.BackColor = System.Drawing.Color.White
    Me.ItemPanel1.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
    Me.ItemPanel1.BackgroundStyle.BorderBottomWidth = 1
    Me.ItemPanel1.BackgroundStyle.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
    Me.ItemPanel1.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
    Me.ItemPanel1.BackgroundStyle.BorderLeftWidth = 1
    Me.ItemPanel1.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
    Me.ItemPanel1.BackgroundStyle.BorderRightWidth = 1
    Me.ItemPanel1.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
    Me.ItemPanel1.BackgroundStyle.BorderTopWidth = 1
    Me.ItemPanel1.BackgroundStyle.Class = ""
    Me.ItemPanel1.ContainerControlProcessDialogKey = True
    Me.ItemPanel1.Dock = System.Windows.Forms.DockStyle.Top
    Me.ItemPanel1.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
    Me.ItemPanel1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
    Me.ItemPanel1.Location = New System.Drawing.Point(0, 0)
    Me.ItemPanel1.Name = "ItemPanel1"
    Me.ItemPanel1.Size = New System.Drawing.Size(200, 281)
    Me.ItemPanel1.TabIndex = 6
    Me.ItemPanel1.Text = "ItemPanel1"
    '
    'Panel1
    '
    Me.Panel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
    Me.Panel1.Controls.Add(Me.btnCancel)
    Me.Panel1.Controls.Add(Me.btnOK)
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.Panel1.Location = New System.Drawing.Point(0, 346)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(548, 42)
    Me.Panel1.Style.Alignment = System.Drawing.StringAlignment.Center
    Me.Panel1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
    Me.Panel1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
    Me.Panel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
    Me.Panel1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
    Me.Panel1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
    Me.Panel1.Style.GradientAngle = 90
    Me.Panel1.TabIndex = 1
    '
    'btnCancel
    '
    Me.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
    Me.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.Location = New System.Drawing.Point(451, 6)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(89, 31)
    Me.btnCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
    Me.btnCancel.TabIndex = 9
    Me.btnCancel.Text = "&Abbrechen"
    '
    'btnOK
    '
    Me.btnOK.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
    Me.btnOK.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
    Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btnOK.Location = New System.Drawing.Point(356, 6)
    Me.btnOK.Name = "btnOK"
    Me.btnOK.Size = New System.Drawing.Size(89, 31)
    Me.btnOK.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
    Me.btnOK.TabIndex = 10
    Me.btnOK.Text = "&OK"
    '
    'PanelEx1
    '
    Me.PanelEx1.CanvasColor = System.Drawing.SystemColors.Control
    Me.PanelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
    Me.PanelEx1.Controls.Add(Me.btnDelete)
    Me.PanelEx1.Controls.Add(Me.btnNew)
    Me.PanelEx1.Controls.Add(Me.ItemPanel1)
    Me.PanelEx1.Dock = System.Windows.Forms.DockStyle.Left
    Me.PanelEx1.Location = New System.Drawing.Point(0, 0)
    Me.PanelEx1.Name = "PanelEx1"
    Me.PanelEx1.Size = New System.Drawing.Size(200, 346)
    Me.PanelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
    Me.PanelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
    Me.PanelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground
    Me.PanelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
    Me.PanelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder
    Me.PanelEx1.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
                Or DevComponents.DotNetBar.eBorderSide.Top), DevComponents.DotNetBar.eBorderSide)
    Me.PanelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText
    Me.PanelEx1.Style.GradientAngle = 90
    Me.PanelEx1.TabIndex = 2
    '
    'btnDelete
    '
    Me.btnDelete.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
    Me.btnDelete.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
    Me.btnDelete.Enabled = False
    Me.btnDelete.Location = New System.Drawing.Point(12, 316)
    Me.btnDelete.Name = "btnDelete"
    Me.btnDelete.Size = New System.Drawing.Size(165, 23)
    Me.btnDelete.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
    Me.btnDelete.TabIndex = 8
    Me.btnDelete.Text = "XenServer / Pool entfernen"
    '
    'btnNew
    '
    Me.btnNew.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
    Me.btnNew.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
    Me.btnNew.Location = New System.Drawing.Point(12, 287)
    Me.btnNew.Name = "btnNew"
    Me.btnNew.Size = New System.Drawing.Size(165, 23)
    Me.btnNew.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
    Me.btnNew.TabIndex = 7
    Me.btnNew.Text = "Neuer XenServer / Pool"
    '
    'TabControl1
    '
    Me.TabControl1.CanReorderTabs = True
    Me.TabControl1.Controls.Add(Me.TabControlPanel1)
    Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TabControl1.Location = New System.Drawing.Point(200, 0)
    Me.TabControl1.Name = "TabControl1"
    Me.TabControl1.SelectedTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
    Me.TabControl1.SelectedTabIndex = 0
    Me.TabControl1.Size = New System.Drawing.Size(348, 346)
    Me.TabControl1.Style = DevComponents.DotNetBar.eTabStripStyle.Office2007Dock
    Me.TabControl1.TabIndex = 3
    Me.TabControl1.TabLayoutType = DevComponents.DotNetBar.eTabLayoutType.FixedWithNavigationBox
    Me.TabControl1.Tabs.Add(Me.TabItem1)
    Me.TabControl1.Text = "TabControl1"
    '
    'TabControlPanel1
    '
    Me.TabControlPanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
    Me.TabControlPanel1.Controls.Add(Me.txtPoolServer)
    Me.TabControlPanel1.Controls.Add(Me.LabelX6)
    Me.TabControlPanel1.Controls.Add(Me.LabelX5)
    Me.TabControlPanel1.Controls.Add(Me.txtDisplayName)
    Me.TabControlPanel1.Controls.Add(Me.btnTest)
    Me.TabControlPanel1.Controls.Add(Me.txtPwd)
    Me.TabControlPanel1.Controls.Add(Me.txtUser)
    Me.TabControlPanel1.Controls.Add(Me.LabelX4)
    Me.TabControlPanel1.Controls.Add(Me.LabelX3)
    Me.TabControlPanel1.Controls.Add(Me.txtPort)
    Me.TabControlPanel1.Controls.Add(Me.LabelX2)
    Me.TabControlPanel1.Controls.Add(Me.txtServer)
    Me.TabControlPanel1.Controls.Add(Me.LabelX1)
    Me.TabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TabControlPanel1.Location = New System.Drawing.Point(0, 22)
    Me.TabControlPanel1.Name = "TabControlPanel1"
    Me.TabControlPanel1.Padding = New System.Windows.Forms.Padding(1)
    Me.TabControlPanel1.Size = New System.Drawing.Size(348, 324)
    Me.TabControlPanel1.Style.BackColor1.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
    Me.TabControlPanel1.Style.BackColor2.Color = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(254, Byte), Integer))
    Me.TabControlPanel1.Style.BorderColor.Color = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
    Me.TabControlPanel1.Style.BorderSide = CType(((DevComponents.DotNetBar.eBorderSide.Left Or DevComponents.DotNetBar.eBorderSide.Right) _
                Or DevComponents.DotNetBar.eBorderSide.Bottom), DevComponents.DotNetBar.eBorderSide)
    Me.TabControlPanel1.Style.GradientAngle = 90
    Me.TabControlPanel1.TabIndex = 1
    Me.TabControlPanel1.TabItem = Me.TabItem1
    Me.TabControlPanel1.UseCustomStyle = True
    '
    'txtPoolServer
    '
    Me.txtPoolServer.Border.Class = "TextBoxBorder"
    Me.txtPoolServer.Enabled = False
    Me.txtPoolServer.Location = New System.Drawing.Point(86, 115)
    Me.txtPoolServer.Name = "txtPoolServer"
    Me.txtPoolServer.ReadOnly = True
    Me.txtPoolServer.Size = New System.Drawing.Size(254, 20)
    Me.txtPoolServer.TabIndex = 12
    Me.txtPoolServer.Visible = False
    '
    'LabelX6
    '
    Me.LabelX6.AutoSize = True
    Me.LabelX6.BackColor = System.Drawing.Color.Transparent
    '
    '
    '
    Me.LabelX6.BackgroundStyle.Class = ""
    Me.LabelX6.Enabled = False
    Me.LabelX6.Location = New System.Drawing.Point(6, 116)
    Me.LabelX6.Name = "LabelX6"
    Me.LabelX6.Size = New System.Drawing.Size(60, 15)
    Me.LabelX6.TabIndex = 11
    Me.LabelX6.Text = "Pool Server"
    Me.LabelX6.Visible = False
    '
    'LabelX5
    '
    Me.LabelX5.AutoSize = True
    Me.LabelX5.BackColor = System.Drawing.Color.Transparent
    '
    '
    '
    Me.LabelX5.BackgroundStyle.Class = ""
    Me.LabelX5.Location = New System.Drawing.Point(6, 295)
    Me.LabelX5.Name = "LabelX5"
    Me.LabelX5.Size = New System.Drawing.Size(73, 15)
    Me.LabelX5.TabIndex = 10
    Me.LabelX5.Text = "Anzeigename:"
    Me.LabelX5.Visible = False
    '
    'txtDisplayName
    '
    Me.txtDisplayName.Border.Class = "TextBoxBorder"
    Me.txtDisplayName.Enabled = False
    Me.txtDisplayName.Location = New System.Drawing.Point(86, 294)
    Me.txtDisplayName.Name = "txtDisplayName"
    Me.txtDisplayName.Size = New System.Drawing.Size(250, 20)
    Me.txtDisplayName.TabIndex = 0
    Me.txtDisplayName.Visible = False
    '
    'btnTest
    '
    Me.btnTest.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
    Me.btnTest.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
    Me.btnTest.Enabled = False
    Me.btnTest.Location = New System.Drawing.Point(86, 84)
    Me.btnTest.Name = "btnTest"
    Me.btnTest.Size = New System.Drawing.Size(138, 23)
    Me.btnTest.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
    Me.btnTest.TabIndex = 5
    Me.btnTest.Text = "Verbindung testen"
    '
    'txtPwd
    '
    Me.txtPwd.Border.Class = "TextBoxBorder"
    Me.txtPwd.Enabled = False
    Me.txtPwd.Location = New System.Drawing.Point(86, 58)
    Me.txtPwd.Name = "txtPwd"
    Me.txtPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
    Me.txtPwd.Size = New System.Drawing.Size(159, 20)
    Me.txtPwd.TabIndex = 4
    '
    'txtUser
    '
    Me.txtUser.Border.Class = "TextBoxBorder"
    Me.txtUser.Enabled = False
    Me.txtUser.Location = New System.Drawing.Point(86, 32)
    Me.txtUser.Name = "txtUser"
    Me.txtUser.Size = New System.Drawing.Size(159, 20)
    Me.txtUser.TabIndex = 3
    '
    'LabelX4
    '
    Me.LabelX4.AutoSize = True
    Me.LabelX4.BackColor = System.Drawing.Color.Transparent
    '
    '
    '
    Me.LabelX4.BackgroundStyle.Class = ""
    Me.LabelX4.Enabled = False
    Me.LabelX4.Location = New System.Drawing.Point(6, 59)
    Me.LabelX4.Name = "LabelX4"
    Me.LabelX4.Size = New System.Drawing.Size(51, 15)
    Me.LabelX4.TabIndex = 5
    Me.LabelX4.Text = "Passwort:"
    '
    'LabelX3
    '
    Me.LabelX3.AutoSize = True
    Me.LabelX3.BackColor = System.Drawing.Color.Transparent
    '
    '
    '
    Me.LabelX3.BackgroundStyle.Class = ""
    Me.LabelX3.Enabled = False
    Me.LabelX3.Location = New System.Drawing.Point(6, 33)
    Me.LabelX3.Name = "LabelX3"
    Me.LabelX3.Size = New System.Drawing.Size(50, 15)
    Me.LabelX3.TabIndex = 4
    Me.LabelX3.Text = "Benutzer:"
    '
    'txtPort
    '
    Me.txtPort.Border.Class = "TextBoxBorder"
    Me.txtPort.Enabled = False
    Me.txtPort.Location = New System.Drawing.Point(283, 6)
    Me.txtPort.Name = "txtPort"
    Me.txtPort.Size = New System.Drawing.Size(57, 20)
    Me.txtPort.TabIndex = 2
    Me.txtPort.Text = "80"
    '
    'LabelX2
    '
    Me.LabelX2.AutoSize = True
    Me.LabelX2.BackColor = System.Drawing.Color.Transparent
    '
    '
    '
    Me.LabelX2.BackgroundStyle.Class = ""
    Me.LabelX2.Enabled = False
    Me.LabelX2.Location = New System.Drawing.Point(251, 8)
    Me.LabelX2.Name = "LabelX2"
    Me.LabelX2.Size = New System.Drawing.Size(26, 15)
    Me.LabelX2.TabIndex = 2
    Me.LabelX2.Text = "Port:"
    '
    'txtServer
    '
    Me.txtServer.Border.Class = "TextBoxBorder"
    Me.txtServer.Enabled = False
    Me.txtServer.Location = New System.Drawing.Point(86, 6)
    Me.txtServer.Name = "txtServer"
    Me.txtServer.Size = New System.Drawing.Size(159, 20)
    Me.txtServer.TabIndex = 1
    '
    'LabelX1
    '
    Me.LabelX1.AutoSize = True
    Me.LabelX1.BackColor = System.Drawing.Color.Transparent
    '
    '
    '
    Me.LabelX1.BackgroundStyle.Class = ""
    Me.LabelX1.Enabled = False
    Me.LabelX1.Location = New System.Drawing.Point(6, 7)
    Me.LabelX1.Name = "LabelX1"
    Me.LabelX1.Size = New System.Drawing.Size(58, 15)
    Me.LabelX1.TabIndex = 0
    Me.LabelX1.Text = "XenServer:"
    '
    'TabItem1
    '
    Me.TabItem1.AttachedControl = Me.TabControlPanel1
    Me.TabItem1.Name = "TabItem1"
    Me.TabItem1.Text = "XenServer"
    '
    'fServers
    '
    Me.AcceptButton = Me.btnOK
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.btnCancel
    Me.ClientSize = New System.Drawing.Size(548, 388)
    Me.Controls.Add(Me.TabControl1)
    Me.Controls.Add(Me.PanelEx1)
    Me.Controls.Add(Me.Panel1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "fServers"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "XenServer verwalten"
    Me.Panel1.ResumeLayout(False)
    Me.PanelEx1.ResumeLayout(False)
    CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.TabControl1.ResumeLayout(False)
    Me.TabControlPanel1.ResumeLayout(False)
    Me.TabControlPanel1.PerformLayout()
    Me.ResumeLayout(False)

End Sub
    Friend WithEvents ItemPanel1 As DevComponents.DotNetBar.ItemPanel
    Friend WithEvents Panel1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents PanelEx1 As DevComponents.DotNetBar.PanelEx
    Friend WithEvents TabControl1 As DevComponents.DotNetBar.TabControl
    Friend WithEvents TabControlPanel1 As DevComponents.DotNetBar.TabControlPanel
    Friend WithEvents TabItem1 As DevComponents.DotNetBar.TabItem
    Friend WithEvents btnCancel As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnOK As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnDelete As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnNew As DevComponents.DotNetBar.ButtonX
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents txtServer As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents txtPort As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtPwd As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtUser As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX4 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX3 As DevComponents.DotNetBar.LabelX
    Friend WithEvents btnTest As DevComponents.DotNetBar.ButtonX
    Friend WithEvents LabelX5 As DevComponents.DotNetBar.LabelX
    Friend WithEvents txtDisplayName As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents txtPoolServer As DevComponents.DotNetBar.Controls.TextBoxX
    Friend WithEvents LabelX6 As DevComponents.DotNetBar.LabelX

End Class
