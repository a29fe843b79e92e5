<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Scheduler_Woche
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
        Me.IntegerInput1 = New DevComponents.Editors.IntegerInput
        Me.LabelX1 = New DevComponents.DotNetBar.LabelX
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX
        Me.cmbWochentag = New DevComponents.DotNetBar.Controls.ComboBoxEx
        CType(Me.IntegerInput1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'IntegerInput1
        '
        Me.IntegerInput1.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.IntegerInput1.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.IntegerInput1.Location = New System.Drawing.Point(39, 5)
        Me.IntegerInput1.MaxValue = 365
        Me.IntegerInput1.MinValue = 1
        Me.IntegerInput1.Name = "IntegerInput1"
        Me.IntegerInput1.ShowUpDown = True
        Me.IntegerInput1.Size = New System.Drawing.Size(54, 20)
        Me.IntegerInput1.TabIndex = 3
        Me.IntegerInput1.Value = 1
        '
        'LabelX1
        '
        Me.LabelX1.AutoSize = True
        Me.LabelX1.BackgroundStyle.Class = ""
        Me.LabelX1.Location = New System.Drawing.Point(9, 6)
        Me.LabelX1.Name = "LabelX1"
        Me.LabelX1.Size = New System.Drawing.Size(26, 15)
        Me.LabelX1.TabIndex = 2
        Me.LabelX1.Text = "Jede"
        '
        'LabelX2
        '
        Me.LabelX2.AutoSize = True
        Me.LabelX2.BackgroundStyle.Class = ""
        Me.LabelX2.Location = New System.Drawing.Point(102, 7)
        Me.LabelX2.Name = "LabelX2"
        Me.LabelX2.Size = New System.Drawing.Size(55, 15)
        Me.LabelX2.TabIndex = 4
        Me.LabelX2.Text = "Woche am"
        '
        'cmbWochentag
        '
        Me.cmbWochentag.DisplayMember = "Text"
        Me.cmbWochentag.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbWochentag.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWochentag.FormattingEnabled = True
        Me.cmbWochentag.ItemHeight = 14
        Me.cmbWochentag.Location = New System.Drawing.Point(163, 5)
        Me.cmbWochentag.Name = "cmbWochentag"
        Me.cmbWochentag.Size = New System.Drawing.Size(121, 20)
        Me.cmbWochentag.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.cmbWochentag.TabIndex = 8
        '
        'Scheduler_Woche
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmbWochentag)
        Me.Controls.Add(Me.LabelX2)
        Me.Controls.Add(Me.IntegerInput1)
        Me.Controls.Add(Me.LabelX1)
        Me.Name = "Scheduler_Woche"
        Me.Size = New System.Drawing.Size(391, 95)
        CType(Me.IntegerInput1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents IntegerInput1 As DevComponents.Editors.IntegerInput
    Friend WithEvents LabelX1 As DevComponents.DotNetBar.LabelX
    Friend WithEvents LabelX2 As DevComponents.DotNetBar.LabelX
    Friend WithEvents cmbWochentag As DevComponents.DotNetBar.Controls.ComboBoxEx

End Class
