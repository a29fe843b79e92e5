' Handlers for the main form's menu buttons and its Shown event. Most read the first selected row
' of DgvTasks or DgvJobsDone, or the selected node of XenBrowser1, and pass it to
' MainApp.XenDataTool, a service controller or the Xen backup and restore classes. The handlers
' keep no state of their own; they share MainApp's data tool, its license object and the
' form-level ServiceControl, though the ping-timing handler builds its own controller. The license
' check in fMain_Shown runs when the form first appears and can close it. Other handlers run file
' rotation, tar and OVA parsing, VDI image export and SQLite queries against fixed paths or IDs.
Imports System.Threading
Imports System.Data.SQLite
Imports DevComponents.DotNetBar
Imports System.ServiceProcess
Imports ICSharpCode.SharpZipLib.Tar
Imports ICSharpCode.SharpZipLib.Core
Imports Xen
Imports Xen.Backup

Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works out the next backup date for the first selected task. The row's Tag holds the
    ''' MachineItem, and its ID loads a SchedulerItem from the data tool. cNextBackupDate then
    ''' combines the item's start date, pattern and scheduler type with the current time. With no
    ''' row selected the handler returns silently.
    ''' </summary>
    Private Sub ButtonItem19_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem19.Click
        If DgvTasks.SelectedRows.Count = 0 Then Return
        Dim item As Backup.MachineItem = DirectCast(DgvTasks.SelectedRows(0).Tag, Backup.MachineItem)
        Dim xMachineID = item.ID
        Dim schItem As New Backup.SchedulerItem(xMachineID, MainApp.XenDataTool)
        ' Now() is the reference point, so the date shown depends on the moment of the click.
        Dim Dlg As New Backup.cNextBackupDate(schItem.StartDate, Now(), schItem.Pattern, schItem.SchedulerType)
        Dim nDate As DateTime = Dlg.GetNextBackupDate()
        MsgBox("Nächstes Sicherungsdatum: " & nDate)
    End Sub

    ''' <summary>
    ''' Pings only when the form-level ServiceControl has been assigned; while it is Nothing the
    ''' click does nothing.
    ''' </summary>
    Private Sub ButtonItem20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem20.Click
        If Not ServiceControl Is Nothing Then
            ServiceControl.Ping()
        End If
    End Sub

    ''' <summary>
    ''' Shows fServiceCommand modally and swallows any exception from showing or closing it, so the
    ''' main form stays usable.
    ''' </summary>
    Private Sub ButtonItem22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem22.Click
        Dim Dlg As New fServiceCommand

        Try
            Dlg.ShowDialog(Me)
            Dlg.Close()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Relabels the registration dialog's cancel button before showing it; the ampersand makes "A"
    ''' its access key. The dialog is closed and disposed once ShowDialog returns.
    ''' </summary>
    Private Sub btnLicenseModus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLicenseModus.Click
        Const STR_CLOSE_TEXT_2 As String = "&Abbrechen"
        Dim Dlg As New fRegistrieren()
        Dlg.btnCancel.Text = STR_CLOSE_TEXT_2
        Dlg.ShowDialog()

        Dlg.Close()
        Dlg.Dispose()

        Dlg = Nothing
    End Sub

    ''' <summary>
    ''' License gate for the first display. With an invalid license, fRegistrieren is shown only if
    ''' LicenseExists reports that no license exists, and cancelling it closes the main form. A
    ''' valid non-free license returns at once, while a free license goes on to ShowTooManyTasks.
    ''' </summary>
    Private Sub fMain_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown

        If Not MainApp.XenLicense.ISValid Then
            'Lizenz ungültig!
            Dim Dlg As New fRegistrieren

            Try
                ' tmp is only the argument that LicenseExists requires; nothing here reads it
                ' afterwards.
                Dim tmp As cLicense = Nothing
                If Not Dlg.LicenseExists(tmp) Then
                    If Dlg.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                        Close()
                    End If
                End If
            Catch ex As Exception

            Finally
                ' Finally disposes the dialog on every path, including when LicenseExists or
                ' ShowDialog throws and the empty Catch swallows the error.
                Dlg.Dispose()
                Dlg = Nothing
            End Try
        Else
            If Not MainApp.XenLicense.IsFreeLicense Then
                Return
            End If

            If ShowTooManyTasks() Then
                Return
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes the job behind the selected task after a Yes/No prompt whose default button is No
    ''' (Button2). The prompt shows the row's "Bezeichnung" cell. The job ID comes from the
    ''' TaskRestoreItem in the "TASKID" cell's Tag, and the VM UUID from the MachineItem in the
    ''' row's Tag.
    ''' </summary>
    Private Sub ButtonItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem4.Click
        If DgvTasks.SelectedRows.Count > 0 Then
            'Get row
            Dim item As Backup.MachineItem = DirectCast(DgvTasks.SelectedRows(0).Tag, Backup.MachineItem)
            If MessageBoxEx.Show("Soll diese Rücksicherung wirklich gelöscht werden?" & vbNewLine & vbNewLine & DgvTasks.SelectedRows(0).Cells("Bezeichnung").Value, "Sicherungsplan löschen", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Dim TaskData As TaskGridUpdater.TaskRestoreItem = DirectCast(DgvTasks.SelectedRows(0).Cells("TASKID").Tag, TaskGridUpdater.TaskRestoreItem)
                If Not MainApp.XenDataTool.DeleteJobByID(TaskData.JobID) Then
                    MessageBox.Show("Es trat ein Fehler beim Löschen des Eomtrags auf", "Fehler beim Löschen", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    ' The VM record is deleted only when CheckUUID returns 0 for its UUID; any
                    ' other result leaves it in place.
                    If MainApp.XenDataTool.CheckUUID(item.UUID) = 0 Then
                        MainApp.XenDataTool.DeleteVM(item.UUID)
                    Else

                    End If

                    ' The grid is reloaded only after a successful delete; when deletion fails it
                    ' keeps its current rows.
                    LoadTasks()
                End If

            Else

            End If
        Else

        End If
        'Löschen
    End Sub

    Private Sub ButtonItem24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem24.Click
        ' Forwards with the same sender and args, so this item acts exactly like the
        ' open-backup-folder button.
        btnOpenBackupFolder_Click(sender, e)
    End Sub

    Private Sub ButtonItem23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem23.Click
        ' Forwards to the refresh handler with the same sender and args.
        btnRefresh_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Rotates archives under a fixed backup folder. It first moves any .xva or .zip files already
    ''' in the Current subfolder up into the backup folder. It then moves the new file into Current.
    ''' Finally it deletes the archives that sort first in the backup folder until only
    ''' KeepFileCount remain.
    ''' </summary>
    Private Sub ButtonItem25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem25.Click
        'Current-Folder Erstellene Dateien dort auflisten

        'Historie durchgehen verschieben nach Datum. Jüngste als erstes, dann weiter gehen
        'Zielnamen bestimmen, Datei verschieben

        Dim BackupFolder As String = "C:\VersionCountTest\Backup"

        Dim CurrentFolderName As String = "Current"

        Dim FileName As String = "C:\VersionCountTest\Backup\201009261330_Test.xva"
        Dim BackupPath As String = "C:\VersionCountTest\Backup"
        Dim KeepFileCount As Integer = 3


        ' Copies a seed file into place so the rotation below always has a file to move.
        If Not IO.File.Exists(FileName) Then
            IO.File.Copy("C:\VersionCountTest\Temp_bak.dat", FileName)
        End If


        ' The Current step runs only when a subfolder name is set; with an empty name only the
        ' pruning below runs.
        If CurrentFolderName <> String.Empty Then
            Dim BP As String = BackupPath
            Dim CurrentPath As String = IO.Path.Combine(BP, CurrentFolderName)

            ' If Current cannot be created, the error is logged and the whole handler returns, so
            ' pruning is skipped too.
            If Not IO.Directory.Exists(CurrentPath) Then
                Try
                    IO.Directory.CreateDirectory(CurrentPath)
                Catch ex As Exception
                    Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 0, "File removing failed (HistoryKeep)", String.Concat("SubFolder not exists: ", CurrentPath, vbNewLine, ex.Message), 0)
                    Return
                End Try
            End If


            Dim currentFile As String = IO.Path.Combine(CurrentPath, IO.Path.GetFileName(FileName))


            Try
                Dim files As String() = IO.Directory.GetFiles(CurrentPath)

                ' Sorting the full paths puts the files in name order before they are moved.
                Array.Sort(files)

                For i As Integer = 0 To files.Length - 1

                    Dim fInfo As New IO.FileInfo(files(i))

                    If fInfo.Extension = ".xva" Or fInfo.Extension = ".zip" Then
                        Dim nName As String = IO.Path.Combine(BP, IO.Path.GetFileName(fInfo.FullName))

                        Try

                            ' An archive of the same name already in the backup folder is never
                            ' overwritten; the copy in Current then stays where it is.
                            If Not IO.File.Exists(nName) Then
                                IO.File.Move(fInfo.FullName, nName)
                                Logging.LogEvent(Logging.enLogState.enLogState_Info, "Backup", 0, "File moving succeeded (HistoryKeep)", String.Concat(fInfo.FullName, " moved.", vbNewLine, "Target: ", nName), 0)
                            End If

                        Catch ex As Exception
                            Logging.LogEvent(Logging.enLogState.enLogState_Warning, "Backup", 0, "File moving failed (HistoryKeep)", String.Concat("Could not move file: ", fInfo.FullName, vbNewLine, "Target: ", nName, vbNewLine, ex.Message), 0)
                        End Try
                    End If
                Next

                ' The new file moves into Current only when no file of that name is there;
                ' otherwise it stays in the backup folder.
                If Not IO.File.Exists(currentFile) Then

                    IO.File.Move(FileName, currentFile)

                Else
                    'File exists --> no archive flag!
                End If
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Warning, "Backup", 0, "File moving failed (HistoryKeep)", String.Concat("Could not move file: ", FileName, vbNewLine, "Target: ", currentFile, vbNewLine, ex.Message), 0)
            End Try
        End If


        Dim lst As New List(Of String)
        ' Builds the pruning list: only .xva and .zip files directly in the backup folder, in
        ' sorted name order, so the names that sort first are the ones deleted.
        Dim imaFiles() As String = IO.Directory.GetFiles(BackupFolder)
        Array.Sort(imaFiles)

        For i As Integer = 0 To UBound(imaFiles) 'Hier ist es richtig! 0 based!
            Dim fInfo As New IO.FileInfo(imaFiles(i))
            If fInfo.Extension = ".xva" Or fInfo.Extension = ".zip" Then
                lst.Add(fInfo.FullName)
            End If

        Next
        ' The upper bound is Count − KeepFileCount − 1. With 5 archives and a KeepFileCount of 3
        ' it runs for i = 0 To 1 and deletes the first two names. With 3 or fewer archives the
        ' bound is negative and nothing is deleted.
        For i As Integer = 0 To lst.Count - KeepFileCount - 1
            Try
                IO.File.Delete(lst(i))
                Logging.LogEvent(Logging.enLogState.enLogState_Info, "Backup", 0, "File removed (HistoryKeep)", lst(i), 0)
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Backup", 0, "File removing failed (HistoryKeep)", String.Concat("File: ", lst(i), vbNewLine, ex.Message), 0)
            End Try
        Next


    End Sub

    ''' <summary>
    ''' Times the service with its own controller, since this local shadows the form-level
    ''' ServiceControl. It connects, sends PING 100 times, counts the PONG replies and shows the
    ''' elapsed seconds rounded to two decimals.
    ''' </summary>
    Private Sub ButtonItem18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem18.Click
        Dim ServiceControl As New XenBackupController(False)
        Try
            If ServiceControl.Connect Then

                Dim success As Integer = 0
                Dim stw As New Stopwatch
                stw.Start()
                For i As Integer = 1 To 100
                    Dim ret As String = String.Empty
                    ' A call that returns False is skipped silently. Only a reply other than
                    ' "PONG" throws, with the success count in the message. Nothing here catches
                    ' that exception, but Finally still disconnects before it leaves the handler.
                    If ServiceControl.ExecuteCommandStr("PING", ret) Then
                        If ret = "PONG" Then
                            success += 1
                        Else
                            Throw New Exception("Der Dienst hat nach " & success & " erfolgreichen Versuchen nicht mehr reagiert.")
                        End If

                    End If
                Next
                stw.Stop()
                MessageBox.Show("Reaktionszeit für 100 Versuche:" & vbNewLine & Math.Round(stw.Elapsed.TotalSeconds, 2) & " Sekunde/n.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Finally
        ServiceControl.Disconnect()
        End Try

    End Sub

    ''' <summary>
    ''' Loads a pool configuration from a fixed XML file. It prints to the debug output the labels
    ''' of non-snapshot VMs that start with "IP: ", then shows the schema version.
    ''' </summary>
    Private Sub ButtonItem21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem21.Click
        Dim pCon As New PoolConfiguration("F:\state_db_ESH.xml")
        Dim pbds As List(Of XenAPI.PBD) = pCon.PBD
        Dim vifs As List(Of XenAPI.VIF) = pCon.VIF
        Dim vms As List(Of XenAPI.VM) = pCon.VM
        For Each itm In vms
            If itm.name_label.StartsWith("IP: ") Then
                If Not itm.is_a_snapshot Then
                    Debug.Print(itm.name_label)
                End If
            End If
        Next
        Dim vv As String = pCon.VersionSchema.ToString

        MsgBox(vv)
    End Sub

    Private Sub ButtonItem26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem26.Click
        ' Parses ova.xml by file name and builds a XenAPI.VBD from the first snapshot entry of
        ' each VBD object.
        Dim ova As New OVAFormatV2("F:\ova.xml", OVAFormatV2.InputData.FileName)


        For Each vbd As OVAFormatV2.XenSnapShotClass In ova.XenObjects("VBD")
            Dim v As New XenAPI.VBD(vbd.snapshots(0))
            Select Case v.type
                Case XenAPI.vbd_type.Disk

            End Select
            Debug.Print("")
        Next

    End Sub

    ''' <summary>
    ''' Walks the tar entries of a fixed export until it finds one named "ova.xml". After
    ''' GetNextEntry, Read returns only that entry's bytes, and they are copied to a file in chunks.
    ''' </summary>
    Private Sub ButtonItem27_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem27.Click
        Dim FILENAME As String = "C:\XENBackups\IP_ 253 - IPCop_2\Current\Export.xva.tar"
        Dim inStream As New TarInputStream(IO.File.OpenRead(FILENAME))

        Try
            Dim entry As TarEntry = inStream.GetNextEntry()
            Dim bFound As Boolean = False

            While Not entry Is Nothing


                If entry.Name = "ova.xml" Then
                    bFound = True
                    Exit While
                End If


                entry = inStream.GetNextEntry()
            End While

            If bFound Then
                Using FS As New IO.FileStream("F:\testova.xml", IO.FileMode.Create)
                    Dim size As Integer = 2048
                    ' Dim data(size) sets the upper bound to 2048, so the buffer holds 2049 bytes;
                    ' Read is given data.Length.
                    Dim data(size) As Byte

                    While True
                        ' Read returns 0 at the end of the current entry, which ends the copy
                        ' loop.
                        size = inStream.Read(data, 0, data.Length)
                        If size > 0 Then
                            FS.Write(data, 0, size)
                        Else
                            Exit While
                        End If
                    End While
                    FS.Flush()
                    FS.Close()
                    FS.Dispose()
                End Using
            End If


            inStream.Close()
        Catch ex As Exception

        Finally
            ' Finally closes and disposes the stream on every path; errors from the scan or the
            ' copy are swallowed by the empty Catch.
            If Not inStream Is Nothing Then
                inStream.Close()
                inStream.Dispose()

            End If


        End Try

        Debug.Print("")
    End Sub

    Private Sub XenBackupServiceController1_ServiceConnect() Handles XenBackupServiceController1.ServiceConnect

    End Sub

    Private Sub ButtonItem28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem28.Click
        ' Delegates to XenBrowser1's virtual connect helper; the next handler calls the matching
        ' disconnect.
        XenBrowser1.Debug_VirtualConnect()
    End Sub

    Private Sub ButtonItem29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem29.Click
        XenBrowser1.Debug_VirtualDisconnect()
    End Sub

    ''' <summary>
    ''' Opens a XenBackup file and writes each VDI in its OVA to its own .img file. The chosen path
    ''' is saved under "XenBackup_Import", so the next dialog opens in that folder with that file
    ''' name preselected.
    ''' </summary>
    Private Sub ButtonItem31_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem31.Click
        Dim Dlg As New OpenFileDialog()
        Dlg.Title = "XenBackup Sicherungsdatei öffnen..."
        Dim sDir As String = MainApp.XenDataTool.GlobalSettingGet("XenBackup_Import", String.Empty)
        If sDir = String.Empty Then
            Dlg.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            Dlg.FileName = ""
        Else
            Dlg.InitialDirectory = IO.Path.GetDirectoryName(sDir)
            Dlg.FileName = IO.Path.GetFileName(sDir)
        End If


        Dlg.Filter = "XenBackup Sicherungsdatei (*.xva.zip;*.xva) |*.xva.zip;*.xva|Alle Dateien (*.*) |*.*"

        Dlg.FilterIndex = 1
        Dlg.RestoreDirectory = True

        If Dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            MainApp.XenDataTool.GlobalSettingSet("XenBackup_Import", Dlg.FileName)
            Dim Img As New ImageMaker(Dlg.FileName)
            Dim t As System.Threading.Thread
            If Img.Open() Then

                For Each vdi As OVAFormatV2.XenSnapShotClass In Img.OVA.XenObjects("VDI")

                    ' Colons in the VDI id become underscores because ':' is not allowed in
                    ' Windows file names.
                    Dim params As New ImageMaker.VDIExportParameters(vdi, "F:\ImageExport_" & Replace(vdi.id, ":", "_") & ".img")
                    t = Img.WriteVDI(params)
                    ' WriteVDI returns a running thread. This loop waits for it while DoEvents
                    ' keeps the UI responsive, so the VDIs are exported strictly one after
                    ' another. If params.Cancel is set during an export, the remaining VDIs are
                    ' skipped.
                    Do While t.IsAlive
                        Application.DoEvents()
                    Loop
                    If params.Cancel Then
                        Exit For
                    End If


                Next


                Img.Close()
            End If
        End If

        Dlg.Dispose()
        Dlg = Nothing
    End Sub

    Private Sub ButtonItem32_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem32.Click
        Dim iCount As Integer = 100

        ' TryCast yields Nothing for any node that is not a XenServerNode, which leads to the
        ' error message below.
        Dim SelectedNode As XENBrowser.XenServerNode = TryCast(XenBrowser1.AdvTree1.SelectedNode, XENBrowser.XenServerNode)

        If Not SelectedNode Is Nothing Then
            Cursor.Current = Cursors.WaitCursor

            For i As Integer = 1 To iCount

                ' Each pass asks GetServerInfo for a new server object and logs it in, so iCount
                ' separate sessions are opened.
                Dim itm As Backup.XENServer = MainApp.XenDataTool.GetServerInfo(SelectedNode.Server.ID)

                itm.Login()


                If itm.LoggedIn Then

                End If

            Next
            Cursor.Current = Cursors.Default
            ' sender.text is resolved late-bound, so the clicked item's caption becomes the
            ' message box title.
            MsgBox("Es wurden erfolgreich " & iCount & " Xen-Sitzungen geöffnet!", MsgBoxStyle.Information, sender.text)
        Else
            MsgBox("Bitte wählen Sie im Browser einen XenServer an!", MsgBoxStyle.Critical, sender.text)
        End If



    End Sub

    Private Sub Bar1_ItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bar1.ItemClick

    End Sub

    ''' <summary>
    ''' Opens the PDF manual from the application folder with the shell's default handler. The file
    ''' must exist and a .pdf handler must be registered.
    ''' </summary>
    Private Sub ButtonItem33_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem33.Click
        Const FILE_NAME As String = "XenBackup_Manual.pdf"
        Dim Path As String = IO.Path.Combine(Application.StartupPath, FILE_NAME)

        If IO.File.Exists(Path) Then
            Cursor.Current = Cursors.WaitCursor
            Try

                If PDFViewerAvailable() Then
                    Process.Start(Path)
                Else
                    MessageBox.Show(
                        "Es konnte kein Programm für die Anzeige von PDF Dateien gefunden werden." & vbNewLine & vbNewLine &
                        "Bitte installieren Sie zunächst ein Programm um PDF Dateien anzuzeigen.",
                        sender.text,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning)
                End If


            Catch ex As Exception

            Finally
                Cursor.Current = Cursors.Default
            End Try


        Else
            MessageBox.Show(
                                    "Die Hilfedatei ist nicht installiert." & vbNewLine & vbNewLine &
                                    "Bitte installieren Sie die Anwendung neu.",
                                    sender.text,
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning)
        End If


    End Sub
    ''' <summary>
    ''' Reports a viewer as present when HKEY_CLASSES_ROOT has a ".pdf" key; only the key's
    ''' existence is tested, not what it points to.
    ''' </summary>
    Public Shared Function PDFViewerAvailable() As Boolean
        Using pdfApplications As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(".pdf")
            If pdfApplications Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Using

    End Function

    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click

    End Sub

    Private Sub ButtonItem34_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem34.Click
        'IMPORT
    End Sub

    ''' <summary>
    ''' Imports a fixed .xva as a VM named "Test" with description "DeleteMe" and autostart off. The
    ''' import thread starts only when ExcludeOVA returns True.
    ''' </summary>
    Private Sub ButtonItem35_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem35.Click
        'IMPORTIREN
        Dim importer As New Xen.Restore.XENImporter(21)
        importer.ImportFileName = "C:\XENBackups\6.0.2\IP_ 253 - IPCop_2.5\Current\Export.xva"
        importer.VM_AutoRun = False
        importer.VM_NewName = "Test"
        importer.VM_NewDescription = "DeleteMe"
        If importer.ExcludeOVA Then
            importer.StartImport_Thread()
        End If
    End Sub

    Private Sub ButtonItem36_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem36.Click
        ' The VNC viewer needs a VM node; any other selection shows the message instead.
        If TypeOf XenBrowser1.AdvTree1.SelectedNode Is XENBrowser.XenVMNode Then
            Dim Dlg As New fVNCViewer(DirectCast(XenBrowser1.AdvTree1.SelectedNode, XENBrowser.XenVMNode))

            If Dlg.ShowDialog(Me) = -1 Then

            End If
            Dlg.Close()


            Dlg.Dispose()


        Else
            MessageBox.Show("Bitte wählen Sie zuerst einen XenServer aus.", "VNC Viewer")

        End If


    End Sub

    Private Sub ButtonItem37_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem37.Click

        ' Four calls in a row exercise the shared data tool connection repeatedly.
        DBTest_TryConnect()
        DBTest_TryConnect()
        DBTest_TryConnect()
        DBTest_TryConnect()

    End Sub
    ''' <summary>
    ''' Reads JobType from the Jobs row with ID 100 over MainApp.XenDataTool's shared connection,
    ''' opening it first if it is not open. Errors are swallowed, and the reader and command are
    ''' released in Finally.
    ''' </summary>
    Private Sub DBTest_TryConnect()
        Dim jt As Integer = 0
        Dim cmd As SQLiteCommand
        Dim dr As SQLiteDataReader

        Try
            cmd = New SQLiteCommand("SELECT * FROM Jobs WHERE ID=?", MainApp.XenDataTool.Connection)
            ' The positional "?" placeholder is bound to this single parameter.
            cmd.Parameters.Add("ID", DbType.Int32).Value = 100

            If Not MainApp.XenDataTool.Connection.State = ConnectionState.Open Then
                MainApp.XenDataTool.Connection.Open()
            End If

            dr = cmd.ExecuteReader()

            If dr.HasRows Then
                If dr.Read() Then

                    jt = dr("JobType")
                End If
            End If

        Catch ex As Exception

        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Jumps from the first selected task to its first entry in the event log. The log row whose
    ''' TaskID matches the machine ID is selected, its "Datum" cell becomes current so the grid
    ''' scrolls to it, and the TaskLog tab is shown. Both branches return inside the loop, so only
    ''' the first selected row is examined.
    ''' </summary>
    Private Sub ButtonItem38_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem38.Click
        Try
            If DgvTasks.SelectedRows.Count > 0 Then
                For Each r As DataGridViewRow In DgvTasks.SelectedRows
                    'Get row
                    Dim machine As MachineItem = DirectCast(r.Tag, MachineItem)

                    Dim id As Integer = machine.ID
                    For Each rLog As DataGridViewRow In DgVEventLog.Rows
                        If rLog.Cells("TaskID").Value = id Then
                            DgVEventLog.ClearSelection()
                            rLog.Selected = True

                            DgVEventLog.CurrentCell = rLog.Cells("Datum")
                            TabControl1.SelectedTab = TaskLog
                            Return
                        End If
                    Next
                    ' Reached only when no log row matches this task's ID.
                    MessageBox.Show("Es konnten keine Ereignisse zu diesem Sicherungsauftrag im Ereignisprotokoll gefunden werden.", sender.text, MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Return
                Next

            End If


        Catch ex As Exception

        End Try
    End Sub

    Private Sub ButtonItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem9.Click

    End Sub

    ''' <summary>
    ''' Same lookup as for tasks, but the finished job's ID comes from the Tag of its "ID" cell
    ''' rather than from a row Tag.
    ''' </summary>
    Private Sub ButtonItem39_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem39.Click
        Try
            If DgvJobsDone.SelectedRows.Count > 0 Then
                For Each r As DataGridViewRow In DgvJobsDone.SelectedRows

                    Dim id As Integer = r.Cells("ID").Tag
                    For Each rLog As DataGridViewRow In DgVEventLog.Rows
                        If rLog.Cells("TaskID").Value = id Then
                            DgVEventLog.ClearSelection()
                            rLog.Selected = True

                            DgVEventLog.CurrentCell = rLog.Cells("Datum")
                            TabControl1.SelectedTab = TaskLog
                            Return
                        End If
                    Next
                    MessageBox.Show("Es konnten keine Ereignisse zu diesem Autrag im Ereignisprotokoll gefunden werden.", sender.text, MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Return
                Next

            End If


        Catch ex As Exception

        End Try

    End Sub
End Class
