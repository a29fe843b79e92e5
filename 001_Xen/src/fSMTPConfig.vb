''' <summary>
''' A dialog for editing the backup program's SMTP mail settings, held in XENBackupSettings. The
''' constructor copies the stored values into the controls, and SaveData copies them back. The close
''' button saves and returns OK only when the port text parses as an integer. The cancel button
''' writes nothing itself. The test button saves the form first and then sends a test message, so
''' the message uses whatever is on screen.
''' </summary>
Public Class fSMTPConfig

    Private Sub LabelX1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelX1.Click

    End Sub

    Private Sub fSMTPConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub New()
        InitializeComponent()
        Me.Icon = My.Resources.file_backup
        ' LoadData fills the controls, so it has to run after InitializeComponent has created
        ' them.
        Me.LoadData()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' If the save fails, the dialog stays open with no message and DialogResult is left unset.
        If SaveData() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub
    Private Function SaveData() As Boolean
        Dim ret = False
        Dim port As Integer
        ' The port is checked before any setting is written, so a bad port such as "25a" leaves
        ' every setting unchanged.
        If Not Integer.TryParse(tSMTPPort.Text, port) Then
            Return ret
        End If
        Xen.Backup.XENBackupSettings.SMTPRecipients = txtRecipients.Text
        Xen.Backup.XENBackupSettings.SMTPEnabled = chkSMTPEnabled.Checked
        Xen.Backup.XENBackupSettings.SMTPServer = tSMTPServer.Text
        Xen.Backup.XENBackupSettings.SMTPPort = port
        Xen.Backup.XENBackupSettings.SMTPSender = tSMTPSender.Text
        Xen.Backup.XENBackupSettings.SMTPSenderDisplayName = tSMTPSenderDisplayname.Text
        Xen.Backup.XENBackupSettings.SMTPUserName = tSMTPUser.Text
        Xen.Backup.XENBackupSettings.SMTPPassword = tSMTPPassword.Text
        ret = True
        Return ret
    End Function

    Private Function LoadData() As Boolean
        Dim ret = False
        txtRecipients.Text = Xen.Backup.XENBackupSettings.SMTPRecipients
        chkSMTPEnabled.Checked = Xen.Backup.XENBackupSettings.SMTPEnabled
        tSMTPServer.Text = Xen.Backup.XENBackupSettings.SMTPServer
        tSMTPPort.Text = CStr(Xen.Backup.XENBackupSettings.SMTPPort)
        tSMTPSender.Text = Xen.Backup.XENBackupSettings.SMTPSender
        tSMTPSenderDisplayname.Text = Xen.Backup.XENBackupSettings.SMTPSenderDisplayName
        tSMTPUser.Text = Xen.Backup.XENBackupSettings.SMTPUserName
        tSMTPPassword.Text = Xen.Backup.XENBackupSettings.SMTPPassword
        ret = True
        Return ret
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ButtonX1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonX1.Click
        Cursor.Current = Cursors.WaitCursor
        ' The result of SaveData is ignored here. With a bad port, the test sends with the
        ' previously stored settings.
        Me.SaveData()
        Dim x As New Xen.Backup.MailSytem.XENBackupMail("XenBackup Testnachricht")
        x.Body = "Dies ist ein Test!"
        Dim Sent As Boolean = x.Send()
        ' The cursor is restored before any failure message box appears.
        Cursor.Current = Cursors.Default
        If Not Sent Then MsgBox("Die Testnachricht konnte nicht gesendet werden.", MsgBoxStyle.Critical)
    End Sub

    Private Sub btnEinmal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
