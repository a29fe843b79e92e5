' A dialog that schedules a single, one-off backup run for the machine held in the XENBackup
' passed to the constructor. On OK, the handler first checks the target directory and subfolder
' name. It then logs in to the server to check free space for a snapshot and, where the path is
' not local, swaps a mapped drive letter for its UNC path. CreateJob then inserts a SchedulerOnce
' row into the Scheduler table on the shared database connection. The dialog closes with OK only
' when that insert succeeds.
Imports System.Data.SQLite
Imports System.IO

Imports System.ComponentModel
Imports DevComponents.Editors


Imports DevComponents.DotNetBar.Controls

Imports Xen

Imports DevComponents.DotNetBar

Public Class fManualBackup
    ''' <summary>
    ''' Set in the constructor before any other member reads it; every handler and the Machine
    ''' property go through it.
    ''' </summary>
    Private Backup As XENBackup

    Private ReadOnly Property Machine() As Xen.Backup.XENMachine
        Get
            Return Backup.Machine
        End Get
    End Property

    ''' <summary>
    ''' Returns False as soon as any character from GetInvalidFileNameChars occurs in the name, so a
    ''' subfolder name containing a path separator such as "\" is rejected. An empty string returns
    ''' True, which is why OK_Button_Click tests for empty text separately.
    ''' </summary>
    Public Function IsFileNameValid(ByVal sFileName As String) As Boolean
        Dim ch As Char

        For Each ch In System.IO.Path.GetInvalidFileNameChars
            If ((sFileName.IndexOf(ch) >= 0)) Then
                Return False
            End If
        Next

        Return True
    End Function


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If tExportPath.Text = String.Empty Then
            MessageBox.Show("Bitte geben Sie einen gültigen Sicherungspfad an.", "Sicherungspfad ungültig", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If tExportPathSub.Text = String.Empty Then
            MessageBox.Show("Bitte geben Sie einen gültigen Verzeichnisnamen an.", "Verzeichnisname ungültig", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'Check Directory-Name
        If Not IsFileNameValid(tExportPathSub.Text) Then
            MessageBox.Show("Ungültiger Verzeichnisname." & vbCrLf & vbCrLf & "Bitte überprüfen Sie die Eingabe.", "Verzeichnisname ungültig", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            tExportPathSub.Focus()
            Exit Sub
        End If

        'Check ob Verzeichnis existiert
        If IO.Directory.Exists(tExportPath.Text) = False Then
            MessageBox.Show("Bitte geben Sie einen gültigen Sicherungspfad an.", "Sicherungspfad ungültig", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The server record is loaded by ID and logged in only for the snapshot space check. It is
        ' logged out on both outcomes, and if space is short the dialog stays open.
        Dim xenServ As Xen.Backup.XENServer = MainApp.XenDataTool.GetServerInfo(Backup.Server.ID)
        xenServ.Login()

        Dim free As Boolean = Xen.Backup.DisplayTool.CheckFreeSpaceSnapshot(xenServ, Backup.Machine.UUID)
        If Not free Then
            xenServ.Logout()
            Return
        End If

        xenServ.Logout()

        ' This only applies to non-local paths in drive-letter form: "Z:\Backups" passes because
        ' Substring(1, 2) is ":\". If no UNC path is found, the text stays as typed. The text box
        ' itself is overwritten, so CreateJob stores the converted path.
        If Not cTools.IsLocalPath(tExportPath.Text) Then
            If tExportPath.Text.Length >= 3 AndAlso tExportPath.Text.Substring(1, 2) = ":\" Then
                Dim sDrive As String
                sDrive = cTools.GetUncFromMappedDrive(tExportPath.Text)
                If Not sDrive = String.Empty Then
                    tExportPath.Text = sDrive
                End If
            End If
        End If

        ' On failure CreateJob has already shown the error, so the dialog stays open for another
        ' try.
        Dim erg As Boolean = CreateJob()
        If erg = True Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the insert ran without an exception. A machine ID of 0 from the UUID
    ''' lookup means no row exists yet, so the machine is saved first and its new ID is used.
    ''' </summary>
    Private Function CreateJob() As Boolean
        Dim back As Boolean = False

        Dim VirtualMachineID As Integer = MainApp.XenDataTool.GetMachineIDByUUID(Backup.Machine.UUID)

        If VirtualMachineID = 0 Then
            VirtualMachineID = MainApp.XenDataTool.SaveVirtualMachine(Backup.Server.ID, Backup.Machine.UUID, Backup.Machine.DisplayName)
        End If

        Dim BackupDate As DateTime

        BackupDate = New DateTime(Me.DateTimeInput1.Value.Ticks + Me.DateTimeInput2.Value.TimeOfDay.Ticks)

        Dim cmd As SQLiteCommand

        Try
            cmd = New SQLiteCommand

            cmd.Connection = MainApp.XenDataTool.Connection

            cmd.Parameters.Add("VirtualMachineID", DbType.Int32).Value = VirtualMachineID
            cmd.Parameters.Add("UUID", DbType.String).Value = Backup.Machine.UUID
            cmd.Parameters.Add("ScheduleType", DbType.Int32).Value = Xen.Backup.SchedulerItem.eSchedulerType.SchedulerOnce
            cmd.Parameters.Add("Pattern", DbType.String).Value = String.Empty
            ' The date field's ticks plus the time picker's time of day. Because the constructor
            ' sets the date field to midnight, a time of 14:30 gives that day at 14:30; a date
            ' value carrying its own time would be shifted further.
            cmd.Parameters.Add("StartDatum", DbType.Date).Value = New DateTime(Me.DateTimeInput1.Value.Ticks + Me.DateTimeInput2.Value.TimeOfDay.Ticks)
            cmd.Parameters.Add("NextBackupDate", DbType.Date).Value = New DateTime(Me.DateTimeInput1.Value.Ticks + Me.DateTimeInput2.Value.TimeOfDay.Ticks)
            cmd.Parameters.Add("LastBackupDate", DbType.Date).Value = System.DBNull.Value
            cmd.Parameters.Add("ServerID", DbType.Int32).Value = Backup.Server.ID
            cmd.Parameters.Add("Enabled", DbType.Boolean).Value = True
            cmd.Parameters.Add("FileSavePath", DbType.String).Value = Me.tExportPath.Text
            cmd.Parameters.Add("FileSavePathSub", DbType.String).Value = Me.tExportPathSub.Text
            cmd.Parameters.Add("VersionCount", DbType.Int32).Value = 0
            cmd.Parameters.Add("Compress", DbType.Boolean).Value = Me.chkCompress.Checked
            ' The stored level is the zero-based index, so "3 - Normal" is saved as 2. It is
            ' written even when compression is unchecked.
            cmd.Parameters.Add("CompressLevel", DbType.Int32).Value = Me.cmbCompressLevel.SelectedIndex
            cmd.Parameters.Add("BackupType", DbType.Int32).Value = Backup.BackupType
            cmd.Parameters.Add("DisplayName", DbType.String).Value = "Schnell-Backup"

            ' The INSERT text is built from the table name and the parameter collection, so the
            ' parameters must be added before this call.
            cmd.CommandText = MainApp.XenDataTool.Build_SQL_INSERT_Command("Scheduler", cmd.Parameters)

            ' The connection is shared, so it is opened only if needed and left open afterwards.
            If Not (MainApp.XenDataTool.Connection.State = ConnectionState.Open) Then
                MainApp.XenDataTool.Connection.Open()
            End If

            cmd.ExecuteNonQuery()

            back = True

        Catch ex As Exception
            back = False
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

        Return back
    End Function

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Dialog1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Fills nine compression levels, with the first one selected. Defaults the path to the last
    ''' used backup path and the subfolder to the machine's folder name, and defaults the start to
    ''' today at the current time.
    ''' </summary>
    Sub New(ByVal ThisBackup As XENBackup)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.
        Backup = ThisBackup

        Me.cmbCompressLevel.Items.Add("1 - Minimal")
        Me.cmbCompressLevel.Items.Add("2")
        Me.cmbCompressLevel.Items.Add("3 - Normal")
        Me.cmbCompressLevel.Items.Add("4")
        Me.cmbCompressLevel.Items.Add("5")
        Me.cmbCompressLevel.Items.Add("6")
        Me.cmbCompressLevel.Items.Add("7")
        Me.cmbCompressLevel.Items.Add("8")
        Me.cmbCompressLevel.Items.Add("9 - Maximal")
        Me.cmbCompressLevel.SelectedIndex = 0

        Me.tExportPath.Text = Xen.Backup.XENBackupSettings.LastBackupPath
        Me.tExportPathSub.Text = Backup.Machine.GetFolderName

        Me.tServer.Text = Backup.Server.DisplayName
        Me.tDisplayName.Text = Backup.Machine.DisplayName

        Me.DateTimeInput1.Value = Today.Date
        Me.DateTimeInput2.Value = Now

    End Sub

    ''' <summary>
    ''' Seeds the browser with the current text; the chosen path is copied back only when the
    ''' browser returns OK.
    ''' </summary>
    Private Sub tExportPath_ButtonCustomClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tExportPath.ButtonCustomClick
        Backup.ExportPath = tExportPath.Text
        If Backup.BrowseForExportPath() = Windows.Forms.DialogResult.OK Then tExportPath.Text = Backup.ExportPath
    End Sub


    ''' <summary>
    ''' Keeps the level list usable only while compression is checked.
    ''' </summary>
    Private Sub chkCompress_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCompress.CheckedChanged
        cmbCompressLevel.Enabled = chkCompress.Checked
    End Sub
End Class
