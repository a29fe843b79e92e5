<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JobListControl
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.ContextMenuBar1 = New DevComponents.DotNetBar.ContextMenuBar
        Me.mnu_Backup = New DevComponents.DotNetBar.ButtonItem
        Me.btnStartNow = New DevComponents.DotNetBar.ButtonItem
        Me.btnCancelThreadSocket = New DevComponents.DotNetBar.ButtonItem
        Me.btnTaskProperties = New DevComponents.DotNetBar.ButtonItem
        Me.mnu_Restore = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem1 = New DevComponents.DotNetBar.ButtonItem
        Me.ButtonItem2 = New DevComponents.DotNetBar.ButtonItem
        Me.DataGridView1 = New DevComponents.DotNetBar.Controls.DataGridViewX
        Me.Label1 = New System.Windows.Forms.Label
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContextMenuBar1
        '
        Me.ContextMenuBar1.AntiAlias = True
        Me.ContextMenuBar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.mnu_Backup, Me.mnu_Restore})
        Me.ContextMenuBar1.Location = New System.Drawing.Point(109, 85)
        Me.ContextMenuBar1.Name = "ContextMenuBar1"
        Me.ContextMenuBar1.Size = New System.Drawing.Size(453, 25)
        Me.ContextMenuBar1.Stretch = True
        Me.ContextMenuBar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.ContextMenuBar1.TabIndex = 2
        Me.ContextMenuBar1.TabStop = False
        Me.ContextMenuBar1.Text = "ContextMenuBar1"
        '
        'mnu_Backup
        '
        Me.mnu_Backup.AutoExpandOnClick = True
        Me.mnu_Backup.Name = "mnu_Backup"
        Me.mnu_Backup.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnStartNow, Me.btnCancelThreadSocket, Me.btnTaskProperties})
        Me.mnu_Backup.Text = "Backup"
        '
        'btnStartNow
        '
        Me.btnStartNow.Image = Global.My.Resources.Resources.element_run
        Me.btnStartNow.Name = "btnStartNow"
        Me.btnStartNow.Text = "Jetzt starten..."
        '
        'btnCancelThreadSocket
        '
        Me.btnCancelThreadSocket.Image = Global.My.Resources.Resources.element_delete
        Me.btnCancelThreadSocket.Name = "btnCancelThreadSocket"
        Me.btnCancelThreadSocket.Text = "Diesen Auftrag abbrechen"
        '
        'btnTaskProperties
        '
        Me.btnTaskProperties.BeginGroup = True
        Me.btnTaskProperties.Name = "btnTaskProperties"
        Me.btnTaskProperties.Text = "Sicherungsplan bearbeiten..."
        '
        'mnu_Restore
        '
        Me.mnu_Restore.AutoExpandOnClick = True
        Me.mnu_Restore.Name = "mnu_Restore"
        Me.mnu_Restore.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem1, Me.ButtonItem2})
        Me.mnu_Restore.Text = "Restore"
        '
        'ButtonItem1
        '
        Me.ButtonItem1.Image = Global.My.Resources.Resources.element_run
        Me.ButtonItem1.Name = "ButtonItem1"
        Me.ButtonItem1.Text = "Jetzt starten..."
        '
        'ButtonItem2
        '
        Me.ButtonItem2.BeginGroup = True
        Me.ButtonItem2.Image = Global.My.Resources.Resources.element_delete
        Me.ButtonItem2.Name = "ButtonItem2"
        Me.ButtonItem2.Text = "Diesen Auftrag abbrechen"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.White
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridView1.GridColor = System.Drawing.Color.FromArgb(CType(CType(208, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(229, Byte), Integer))
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.ShowCellErrors = False
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.ShowEditingIcon = False
        Me.DataGridView1.ShowRowErrors = False
        Me.DataGridView1.Size = New System.Drawing.Size(641, 295)
        Me.DataGridView1.StandardTab = True
        Me.DataGridView1.TabIndex = 0
        Me.DataGridView1.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(285, 26)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Zur Zeit besteht keine Verbindung zum XenBackup Dienst." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Bitte prüfen Sie ob der Dienst g" & _
            "estartet ist." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'JobListControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.ContextMenuBar1)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Label1)
        Me.Name = "JobListControl"
        Me.Size = New System.Drawing.Size(641, 295)
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ContextMenuBar1 As DevComponents.DotNetBar.ContextMenuBar
    Friend WithEvents mnu_Backup As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnCancelThreadSocket As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnStartNow As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnTaskProperties As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents mnu_Restore As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem1 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents DataGridView1 As DevComponents.DotNetBar.Controls.DataGridViewX
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
