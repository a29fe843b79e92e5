<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fRegistrieren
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fRegistrieren))
        Me.btnCancel = New DevComponents.DotNetBar.ButtonX
        Me.btnClose = New DevComponents.DotNetBar.ButtonX
        Me.ChkDemoversion = New DevComponents.DotNetBar.Controls.CheckBoxX
        Me.ButtonX1 = New DevComponents.DotNetBar.ButtonX
        Me.LabelX5 = New DevComponents.DotNetBar.LabelX
        Me.BtnBuy = New DevComponents.DotNetBar.ButtonX
        Me.lblAnzTage = New DevComponents.DotNetBar.LabelX
        Me.lblinfo = New DevComponents.DotNetBar.LabelX
        Me.ChkFreeversion = New DevComponents.DotNetBar.Controls.CheckBoxX
        Me.LabelX3 = New DevComponents.DotNetBar.LabelX
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX
        Me.LabelX4 = New DevComponents.DotNetBar.LabelX
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.btnCancel.Location = New System.Drawing.Point(371, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(89, 24)
        Me.btnCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "&Beenden"
        '
        'btnClose
        '
        Me.btnClose.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.btnClose.Location = New System.Drawing.Point(276, 6)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(89, 24)
        Me.btnClose.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "&OK"
        '
        'ChkDemoversion
        '
        Me.ChkDemoversion.AutoSize = True
        '
        '
        '
        Me.ChkDemoversion.BackgroundStyle.Class = ""
        Me.ChkDemoversion.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton
        Me.ChkDemoversion.Checked = True
        Me.ChkDemoversion.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkDemoversion.CheckValue = "Y"
        Me.ChkDemoversion.FocusCuesEnabled = False
        Me.ChkDemoversion.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkDemoversion.Location = New System.Drawing.Point(17, 95)
        Me.ChkDemoversion.Name = "ChkDemoversion"
        Me.ChkDemoversion.Size = New System.Drawing.Size(251, 21)
        Me.ChkDemoversion.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ChkDemoversion.TabIndex = 3
        Me.ChkDemoversion.Text = "Demoversion weiterverwenden"
        '
        'ButtonX1
        '
        Me.ButtonX1.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ButtonX1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonX1.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.ButtonX1.Location = New System.Drawing.Point(305, 52)
        Me.ButtonX1.Name = "ButtonX1"
        Me.ButtonX1.Size = New System.Drawing.Size(138, 24)
        Me.ButtonX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ButtonX1.TabIndex = 18
        Me.ButtonX1.Text = "Lizenschlüssel öffnen..."
        '
        'LabelX5
        '
        Me.LabelX5.AutoSize = True
        '
        '
        '
        Me.LabelX5.BackgroundStyle.Class = ""
        Me.LabelX5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelX5.Location = New System.Drawing.Point(38, 15)
        Me.LabelX5.Name = "LabelX5"
        Me.LabelX5.Size = New System.Drawing.Size(158, 21)
        Me.LabelX5.TabIndex = 17
        Me.LabelX5.Text = "Vollversion erwerben"
        Me.LabelX5.WordWrap = True
        '
        'BtnBuy
        '
        Me.BtnBuy.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.BtnBuy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnBuy.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground
        Me.BtnBuy.Location = New System.Drawing.Point(305, 22)
        Me.BtnBuy.Name = "BtnBuy"
        Me.BtnBuy.Size = New System.Drawing.Size(138, 24)
        Me.BtnBuy.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.BtnBuy.TabIndex = 5
        Me.BtnBuy.Text = "Jetzt kaufen..."
        '
        'lblAnzTage
        '
        '
        '
        '
        Me.lblAnzTage.BackgroundStyle.Class = ""
        Me.lblAnzTage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAnzTage.Location = New System.Drawing.Point(127, 174)
        Me.lblAnzTage.Name = "lblAnzTage"
        Me.lblAnzTage.Size = New System.Drawing.Size(59, 17)
        Me.lblAnzTage.TabIndex = 14
        Me.lblAnzTage.Text = "60 Tage"
        Me.lblAnzTage.WordWrap = True
        '
        'lblinfo
        '
        '
        '
        '
        Me.lblinfo.BackgroundStyle.Class = ""
        Me.lblinfo.Location = New System.Drawing.Point(39, 174)
        Me.lblinfo.Name = "lblinfo"
        Me.lblinfo.Size = New System.Drawing.Size(82, 17)
        Me.lblinfo.TabIndex = 13
        Me.lblinfo.Text = "Lauffähig noch: "
        Me.lblinfo.WordWrap = True
        '
        'ChkFreeversion
        '
        Me.ChkFreeversion.AutoSize = True
        '
        '
        '
        Me.ChkFreeversion.BackgroundStyle.Class = ""
        Me.ChkFreeversion.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton
        Me.ChkFreeversion.FocusCuesEnabled = False
        Me.ChkFreeversion.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkFreeversion.Location = New System.Drawing.Point(17, 211)
        Me.ChkFreeversion.Name = "ChkFreeversion"
        Me.ChkFreeversion.Size = New System.Drawing.Size(166, 21)
        Me.ChkFreeversion.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ChkFreeversion.TabIndex = 9
        Me.ChkFreeversion.Text = "Kostenlose Version"
        '
        'LabelX3
        '
        '
        '
        '
        Me.LabelX3.BackgroundStyle.Class = ""
        Me.LabelX3.Location = New System.Drawing.Point(39, 227)
        Me.LabelX3.Name = "LabelX3"
        Me.LabelX3.Size = New System.Drawing.Size(395, 46)
        Me.LabelX3.TabIndex = 12
        Me.LabelX3.Text = "Keine zeitliche Limitierung." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Es kann maximal {0} XenServer verwaltet werden."
        Me.LabelX3.WordWrap = True
        '
        'LabelX2
        '
        '
        '
        '
        Me.LabelX2.BackgroundStyle.Class = ""
        Me.LabelX2.Location = New System.Drawing.Point(39, 109)
        Me.LabelX2.Name = "LabelX2"
        Me.LabelX2.Size = New System.Drawing.Size(345, 70)
        Me.LabelX2.TabIndex = 11
        Me.LabelX2.Text = resources.GetString("LabelX2.Text")
        Me.LabelX2.WordWrap = True
        '
        'LabelX4
        '
        '
        '
        '
        Me.LabelX4.BackgroundStyle.Class = ""
        Me.LabelX4.Location = New System.Drawing.Point(39, 36)
        Me.LabelX4.Name = "LabelX4"
        Me.LabelX4.Size = New System.Drawing.Size(249, 40)
        Me.LabelX4.TabIndex = 16
        Me.LabelX4.Text = "Keine zeitliche Limitierung." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Keine Limitierung der Sicherungsauftr" & _
            "äge."
        Me.LabelX4.WordWrap = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnClose)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 281)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(472, 36)
        Me.Panel1.TabIndex = 17
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "Lizenzdateien (*.xlf) |*.xlf|Alle Dateien (*.*)|*.*"
        Me.OpenFileDialog1.Title = "Lizenzdatei öffnen..."
        '
        'fRegistrieren
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(472, 317)
        Me.Controls.Add(Me.ButtonX1)
        Me.Controls.Add(Me.LabelX5)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.BtnBuy)
        Me.Controls.Add(Me.LabelX4)
        Me.Controls.Add(Me.lblAnzTage)
        Me.Controls.Add(Me.lblinfo)
        Me.Controls.Add(Me.ChkFreeversion)
        Me.Controls.Add(Me.ChkDemoversion)
        Me.Controls.Add(Me.LabelX3)
        Me.Controls.Add(Me.LabelX2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fRegistrieren"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Lizenzmodus wählen"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnCancel As DevComponents.DotNetBar.ButtonX
    Friend WithEvents btnClose As DevComponents.DotNetBar.ButtonX
    Friend WithEvents ChkDemoversion As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ChkFreeversion As DevComponents.DotNetBar.Controls.CheckBoxX
    Friend WithEvents lblAnzTage As DevComponents.DotNetBar.LabelX
    Friend WithEvents lblinfo As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX3 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents BtnBuy As DevComponents.DotNetBar.ButtonX
    Friend WithEvents LabelX5 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX4 As DevComponents.DotNetBar.LabelX
    Friend WithEvents ButtonX1 As DevComponents.DotNetBar.ButtonX
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
