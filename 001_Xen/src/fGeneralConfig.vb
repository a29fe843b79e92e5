' Dialog that edits the backup program's general options: LoadData fills the controls from
' XENBackupSettings, the data tool's global setting store and the registry key in _regRoot, and
' SaveData writes them back the same way. Close succeeds only when SaveData returns True, so a
' rejected update URL keeps the dialog open. The update URL is stored as a registry value and is
' shown as a manual entry only when it differs from _standardUpdateURL.
Imports Xen.Backup

Public Class fGeneralConfig

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Me.Icon = My.Resources.file_backup

        LoadData()
        Me.cboPriority.Items.Add("Lowest")
        Me.cboPriority.Items.Add("BelowNormal")
        Me.cboPriority.Items.Add("Normal")
        Me.cboPriority.Items.Add("AboveNormal")
        Me.cboPriority.Items.Add("Highest")
        ' The order of the Add calls maps index to stored value, and SaveData writes SelectedIndex
        ' straight back, e.g. a stored 3 selects "AboveNormal".
        Me.cboPriority.SelectedIndex = CInt(XENBackupSettings.TaskPriority)
    End Sub
    ''' <summary>
    ''' Registry key that holds UpdateRemotePath and AutoUpdate.
    ''' </summary>
    Private _regRoot As String = "HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup"
    ''' <summary>
    ''' Default update location; LoadData treats a stored value equal to this as "no manual URL".
    ''' </summary>
    Private _standardUpdateURL = "https://www.evrolor.example/updates/xenbackup/1.0/"
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' On False the dialog result stays unset, so the form stays open for correction.
        If SaveData() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Exit Sub
        End If
    End Sub

    Private Function SaveData() As Boolean
        ' Stays False on the early exit for an invalid URL; all assignments made before that exit
        ' have already taken effect.
        SaveData = False

        XENBackupSettings.DatabasePath = Me.tDatabasePath.Text
#Disable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Boolean".
        XENBackupSettings.DatabasePath = Me.tDatabasePath.Text
        ' SingleTask is kept as 1 or 0 rather than as a Boolean.
        XENBackupSettings.SingleTask = CInt(IIf(chkOneJob.Checked, 1, 0))
        XENBackupSettings.LoggingDebug = chkLogDebug.Checked
        XENBackupSettings.LoggingInfo = chkLogInfo.Checked
        XENBackupSettings.LoggingWarning = chkLogWarning.Checked
        XENBackupSettings.LoggingError = chkLogError.Checked
        XENBackupSettings.TaskPriority = cboPriority.SelectedIndex
        XENBackupSettings.XenEventListener = chkAutoRefresh.Checked
        XENBackupSettings.DeleteEventLog = chkDeleteHistory.Checked
        XENBackupSettings.DeleteEventLogDays = Me.Slider1.Value
        XENBackupSettings.DeleteEventLogKeepErrors = Me.chkKeepErrors.Checked

        MainApp.XenDataTool.GlobalSettingSet("GlobalBasePath", Me.txtGlobalPath.Text)
        If Me.chkManualUpdateURL.Checked Then
            If Trim(Me.txtManualUpdateURL.Text) <> String.Empty And Me.txtManualUpdateURL.Text.ToUpper.Contains("HTTP") Then
                My.Computer.Registry.SetValue(_regRoot, "UpdateRemotePath", Trim(Me.txtManualUpdateURL.Text))
            Else
                MsgBox("Update URL entspricht nicht dem richtigen Format", MsgBoxStyle.Critical)
                Exit Function
            End If
        Else
            ' Unchecking the manual option resets the stored path to the default.
            My.Computer.Registry.SetValue(_regRoot, "UpdateRemotePath", _standardUpdateURL)

        End If
        My.Computer.Registry.SetValue(_regRoot, "AutoUpdate", Me.chkAutoUpdate.Checked)

#Enable Warning BC42016 ' Implizite Konvertierung von "Integer" in "Boolean".
        SaveData = True
    End Function
    Private Function LoadData() As Boolean
        LoadData = False
        Me.tDatabasePath.Text = XENBackupSettings.DatabasePath

        ' Only the value 1 counts as checked; any other stored number shows unchecked.
        Me.chkOneJob.Checked = (XENBackupSettings.SingleTask = 1)
        Me.chkLogDebug.Checked = XENBackupSettings.LoggingDebug
        Me.chkLogInfo.Checked = XENBackupSettings.LoggingInfo
        Me.chkLogWarning.Checked = XENBackupSettings.LoggingWarning
        Me.chkLogError.Checked = XENBackupSettings.LoggingError
        Me.chkAutoRefresh.Checked = XENBackupSettings.XenEventListener
        Me.chkDeleteHistory.Checked = XENBackupSettings.DeleteEventLog
        Me.Slider1.Value = XENBackupSettings.DeleteEventLogDays
        Me.chkKeepErrors.Checked = XENBackupSettings.DeleteEventLogKeepErrors

        Me.txtGlobalPath.Text = CStr(MainApp.XenDataTool.GlobalSettingGet("GlobalBasePath", String.Empty))
        ' Tag keeps the raw stored value for the comparison below; Registry.GetValue returns
        ' Nothing when the key itself is missing, which the next line covers.
        Me.txtManualUpdateURL.Tag = My.Computer.Registry.GetValue(_regRoot, "UpdateRemotePath", _standardUpdateURL)
        If Me.txtManualUpdateURL.Tag Is Nothing Then Me.txtManualUpdateURL.Tag = _standardUpdateURL
        ' Object-to-String comparison, resolved at run time.
        If Me.txtManualUpdateURL.Tag = _standardUpdateURL Then
            Me.txtManualUpdateURL.Text = String.Empty
            Me.chkManualUpdateURL.Checked = False

        Else
            Me.txtManualUpdateURL.Text = CStr(Me.txtManualUpdateURL.Tag)
            Me.chkManualUpdateURL.Checked = True
        End If
        ' Called directly because assigning Checked its current value raises no CheckedChanged, so
        ' visibility would otherwise not match the loaded state.
        chkManualUpdateURL_CheckedChanged(Nothing, Nothing)
        ' If(…, True) turns a missing value into True before CBool converts the stored text.
        Me.chkAutoUpdate.Checked = CBool(If(My.Computer.Registry.GetValue(_regRoot, "AutoUpdate", True), True))
        LoadData = True
    End Function
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ButtonX1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Cursor.Current = Cursors.WaitCursor
        ' Saves first so the mail is built from the settings currently shown; the cursor is reset
        ' on both the success and failure path.
        SaveData()
        Try
            Dim mail As New Xen.Backup.MailSytem.XENBackupMail("XenBackup Testnachricht")
            mail.Body = "Dies ist eine Testnachricht von Evrolor XenBackup"
            mail.Send()
        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MsgBox("Testnachricht konnte nicht gesendet werden: " & ex.Message, MsgBoxStyle.Critical)
        End Try
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub Slider1_ValueChanged(sender As Object, e As EventArgs) Handles Slider1.ValueChanged
        ' Label shows the retention period, e.g. 30 becomes "30 Tage".
        Me.Slider1.Text = Me.Slider1.Value & " Tage"
    End Sub

    Private Sub chkDeleteHistory_CheckedChanged(sender As Object, e As EventArgs) Handles chkDeleteHistory.CheckedChanged
        ' Retention days and error keeping only apply while history deletion is on.
        Me.Slider1.Enabled = Me.chkDeleteHistory.Checked
        Me.chkKeepErrors.Enabled = Me.chkDeleteHistory.Checked
    End Sub

    Private Sub txtGlobalPath_ButtonCustomClick(sender As Object, e As EventArgs) Handles txtGlobalPath.ButtonCustomClick
        ' Starts the browser at the current path when one is set; cancelling leaves the text
        ' unchanged.
        If Me.txtGlobalPath.Text <> String.Empty Then
            Me.FolderBrowserDialog1.SelectedPath = Me.txtGlobalPath.Text
        End If

        If Me.FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.txtGlobalPath.Text = Me.FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub tDatabasePath_ButtonCustomClick(ByVal sender As Object, ByVal e As EventArgs) Handles tDatabasePath.ButtonCustomClick
        If Me.tDatabasePath.Text <> String.Empty Then
            Me.FolderBrowserDialog1.SelectedPath = Me.tDatabasePath.Text
        End If

        If Me.FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.tDatabasePath.Text = Me.FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub tDatabasePath_TextChanged(sender As Object, e As EventArgs) Handles tDatabasePath.TextChanged

    End Sub

    ''' <summary>
    ''' Also runs for chkAutoUpdate changes, but visibility depends only on chkManualUpdateURL.
    ''' </summary>
    Private Sub chkManualUpdateURL_CheckedChanged(sender As Object, e As EventArgs) Handles chkManualUpdateURL.CheckedChanged, chkAutoUpdate.CheckedChanged
        If chkManualUpdateURL.Checked Then
            txtManualUpdateURL.Visible = True
        Else
            txtManualUpdateURL.Visible = False
        End If
    End Sub


End Class
