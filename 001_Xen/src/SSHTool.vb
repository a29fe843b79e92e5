' Runs maintenance tasks on a XenServer host over SSH with the SharpSsh SshExec and Scp clients,
' each connected with the server's name, user name and password. One routine reads the df output
' for /dev/sda1 and reports how full it is in a message box. Another copies /var/xapi/state.db to
' a local temp file and then to a path the user picks. The two upload routines copy a chosen local
' database to /home/statedb_backup.tmp and apply it, either with xe pool-restore-database or by
' stopping xapi and overwriting the file, then delete the remote temp file. The LastSavedStateDB
' global setting carries the last chosen path between all three dialogs, and an upload leaves its
' outcome text in LastRestoreResponse for the caller.
#Region "Imports"

Imports System
Imports System.IO
Imports Tamir.SharpSsh
Imports System.ComponentModel
Imports Xen.Backup
Imports MainApp

#End Region

Public Class SSHTool

	''' <summary>
	''' Holds the outcome of the last upload. It is emptied when an upload starts and set to a
	''' generic error text once a file is chosen. It then takes the host's command output, an
	''' exception message or the invalid-database text, and callers read it after the upload
	''' returns.
	''' </summary>
	Friend Shared LastRestoreResponse As String = String.Empty

	Public Shared Function ShowFreeSize(ByVal server As XENServer) As Boolean

		Try
			Dim ProzPer As Decimal
			Dim SSHClient As SshExec
			Dim drivePath As String
			Dim sizeStr As String
			Dim usedStr As String
			Dim availStr As String
			Dim useStr As String
			Try
				SSHClient = New SshExec(server.ServerName, server.ServerUserName)
				SSHClient.Password = server.ServerPassword
				SSHClient.Connect()

				' Each column comes from a separate df, grep and awk run on the same connection.
				' If grep finds no line, every string ends up empty, no percent sign is found and
				' the information box shows blank values.
				drivePath = Trim(SSHClient.RunCommand("df -h | grep /dev/sda1 | awk '{print $1}'"))
				sizeStr = Trim(SSHClient.RunCommand("df -h | grep /dev/sda1 | awk '{print $2}'"))
				usedStr = Trim(SSHClient.RunCommand("df -h | grep /dev/sda1 | awk '{print $3}'"))
				availStr = Trim(SSHClient.RunCommand("df -h | grep /dev/sda1 | awk '{print $4}'"))
				useStr = Trim(SSHClient.RunCommand("df -h | grep /dev/sda1 | awk '{print $5}'"))

				' The Visual Basic Trim removes spaces only, so the line feed that ends each
				' command's output is stripped here instead.
				drivePath = Replace(drivePath, Chr(10), String.Empty)
				sizeStr = Replace(sizeStr, Chr(10), String.Empty)
				usedStr = Replace(usedStr, Chr(10), String.Empty)
				availStr = Replace(availStr, Chr(10), String.Empty)
				useStr = Replace(useStr, Chr(10), String.Empty)

				SSHClient.Close()

				ProzPer = 0D
				' Only a value with a percent sign is parsed, and otherwise the level stays 0. For
				' example, "82%" gives 82 and a warning, and "100%" gives the full-disk error.
				' "75%" is not above 75, so it gets the plain information box.
				If InStr(useStr, "%", CompareMethod.Text) > 0 Then
					ProzPer = CDec(CDbl(Replace(useStr, "%", String.Empty)))
				End If
				Select Case True
					Case ProzPer > 75D AndAlso ProzPer < 100D
						MessageBox.Show("Warnung:" & ControlChars.CrLf & "Auf dem System-Laufwerk /dev/sda1 von XenServer '" & server.DisplayName & "' sind noch " & availStr & " von " & sizeStr & " frei (" & useStr & " belegt).", server.DisplayName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
					Case ProzPer = 100D
						MessageBox.Show("Achtung!" & ControlChars.CrLf & "Das System-Laufwerk /dev/sda1 auf dem XenServer '" & server.DisplayName & "' ist voll!", server.DisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
					Case Else
						MessageBox.Show("Auf dem System-Laufwerk /dev/sda1 von XenServer '" & server.DisplayName & "' sind noch " & availStr & " von " & sizeStr & " frei (" & useStr & " belegt).", server.DisplayName, MessageBoxButtons.OK, MessageBoxIcon.Information)
				End Select
			Catch ex As Exception
				MessageBox.Show(ex.Message, "SSH", MessageBoxButtons.OK, MessageBoxIcon.Error)
				' SSHClient has no value if the constructor threw, so Close is only called on an
				' existing client.
				If SSHClient IsNot Nothing Then SSHClient.Close()
			End Try
		Finally

		End Try
	End Function

	Public Shared Function DownloadStateDB(ByVal server As XENServer) As Boolean

		' The outer Finally resets the cursor however the inner code exits.
		Cursor.Current = Cursors.WaitCursor
		Try
			Try
				Dim SSHClient As Scp = New Scp(server.ServerName, server.ServerUserName)
				SSHClient.Password = server.ServerPassword
				'/var/xapi/state.db
				Dim tmpFile As String = Path.GetTempFileName
				Try
					SSHClient.Connect()
					SSHClient.From("/var/xapi/state.db", tmpFile)
				Catch
					Try
						Kill(tmpFile)
					Catch
					End Try
					Throw
				Finally
					SSHClient.Close()
				End Try

				Dim saveDlg As New SaveFileDialog()
				' Both upload routines use the same setting, so every dialog starts at the last
				' saved or opened database. With no setting stored, it starts in My Documents with
				' the name state.db.
				Dim dlgFileName As String = CStr(XenDataTool.GlobalSettingGet("LastSavedStateDB", String.Empty))
				If Not dlgFileName = String.Empty Then
					saveDlg.InitialDirectory = Path.GetDirectoryName(dlgFileName)
					saveDlg.FileName = Path.GetFileName(dlgFileName)
				Else
					saveDlg.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
					saveDlg.FileName = "state.db"
				End If

				saveDlg.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
				' FilterIndex counts from 1, so 2 preselects All files.
				saveDlg.FilterIndex = 2
				saveDlg.OverwritePrompt = True
				saveDlg.RestoreDirectory = True
				Try
					If saveDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
						XenDataTool.GlobalSettingSet("LastSavedStateDB", saveDlg.FileName)
						FileCopy(tmpFile, saveDlg.FileName)
					End If
				Finally
					' The temp file is deleted whether the user saved, cancelled or the copy
					' threw. In the last case the exception still reaches the outer message box.
					Try
						Kill(tmpFile)
					Catch ex As Exception
					End Try
				End Try

				saveDlg.Dispose()

			Catch ex As Exception
				System.Windows.Forms.MessageBox.Show(ex.Message, "SSH", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			End Try
		Finally
			Cursor.Current = Cursors.Default
		End Try
	End Function

	''' <summary>
	''' Restores a chosen local database through xe with --force. The result is True only when the
	''' command output contains the restored-database phrase, and a cancelled dialog leaves it
	''' False.
	''' </summary>
	Public Shared Function UploadStateDB(ByVal server As XENServer) As Boolean

		Cursor.Current = Cursors.WaitCursor
		Try
			Try
				LastRestoreResponse = String.Empty
				Dim openDlg As New OpenFileDialog()
				Dim dlgFileName As String = CStr(XenDataTool.GlobalSettingGet("LastSavedStateDB", String.Empty))
				If Not dlgFileName = String.Empty Then
					openDlg.InitialDirectory = Path.GetDirectoryName(dlgFileName)
					openDlg.FileName = Path.GetFileName(dlgFileName)
				Else
					openDlg.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
					openDlg.FileName = "state.db"
				End If

				openDlg.Filter = "state.db (*.xml, *.db)|*.txt;*.db|All files (*.*)|*.*"
				openDlg.FilterIndex = 2
				openDlg.CheckFileExists = True
				openDlg.RestoreDirectory = True
				If openDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
					' This is set before any remote work. An Scp failure has no local Catch and
					' goes to the outer message box, and the response still holds this text.
					LastRestoreResponse = "Es ist ein unbekannter Fehler aufgetreten!"
					Dim SSHClient As Scp = New Scp(server.ServerName, server.ServerUserName)
					SSHClient.Password = server.ServerPassword
					Try
						SSHClient.Connect()
						' The remote temp path is fixed, so every upload to a host writes to the
						' same file.
						SSHClient.To(openDlg.FileName, "/home/statedb_backup.tmp")
					Finally
						SSHClient.Close()
					End Try

					Dim SSHClientCMD As SshExec = New SshExec(server.ServerName, server.ServerUserName)
					SSHClientCMD.Password = server.ServerPassword
					Dim response As String
					Try
						SSHClientCMD.Connect()
						'directly restore
						'Operation succeeded with restored database.
						response = Trim(SSHClientCMD.RunCommand("xe pool-restore-database file-name=/home/statedb_backup.tmp --force"))
						LastRestoreResponse = response
						If response.Contains("with restored database") Then
							UploadStateDB = True
						End If
						' The temp file is removed whether or not the restore succeeded.
						response = Trim(SSHClientCMD.RunCommand("/bin/rm /home/statedb_backup.tmp"))
					Catch ex As Exception
						LastRestoreResponse = ex.Message
						Try
							' Cleanup reuses the same connection. If the connect itself failed,
							' this call fails too and is ignored.
							SSHClientCMD.RunCommand("/bin/rm /home/statedb_backup.tmp")
						Catch
						End Try
					Finally
						SSHClientCMD.Close()
					End Try
				End If

				openDlg.Dispose()

			Catch ex As Exception
				System.Windows.Forms.MessageBox.Show(ex.Message, "SSH", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			End Try
		Finally
			Cursor.Current = Cursors.Default
		End Try
	End Function

	''' <summary>
	''' Follows the same dialog and upload flow as UploadStateDB. It checks the file's content
	''' first, then replaces /var/xapi/state.db directly while xapi is stopped instead of calling
	''' xe.
	''' </summary>
	Public Shared Function UploadStateDB_Force(ByVal server As XENServer) As Boolean

		Cursor.Current = Cursors.WaitCursor
		Try
			Try
				LastRestoreResponse = String.Empty
				Dim openDlg As New OpenFileDialog()
				Dim dlgFileName As String = CStr(XenDataTool.GlobalSettingGet("LastSavedStateDB", String.Empty))
				If Not dlgFileName = String.Empty Then
					openDlg.InitialDirectory = Path.GetDirectoryName(dlgFileName)
					openDlg.FileName = Path.GetFileName(dlgFileName)
				Else
					openDlg.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
					openDlg.FileName = "state.db"
				End If

				openDlg.Filter = "state.db (*.xml, *.db)|*.txt;*.db|All files (*.*)|*.*"
				openDlg.FilterIndex = 2
				openDlg.CheckFileExists = True
				openDlg.RestoreDirectory = True
				If openDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
					' A file that fails the check returns False before any connection is made. The
					' reason is kept in LastRestoreResponse, and the outer Finally still resets
					' the cursor.
					If Not IsValidStateDb(openDlg.FileName) Then
						LastRestoreResponse = "Ungültige Pool Datenbank!"
						Return False
					End If

					LastRestoreResponse = "Es ist ein unbekannter Fehler aufgetreten!"
					Dim SSHClient As Scp = New Scp(server.ServerName, server.ServerUserName)
					SSHClient.Password = server.ServerPassword
					Try
						SSHClient.Connect()
						SSHClient.To(openDlg.FileName, "/home/statedb_backup.tmp")
					Finally
						SSHClient.Close()
					End Try

					Dim SSHClientCMD As SshExec = New SshExec(server.ServerName, server.ServerUserName)
					SSHClientCMD.Password = server.ServerPassword
					Dim response As String
					Try
						SSHClientCMD.Connect()
						' The database file is copied only between stopping and starting xapi. The
						' stop output is never checked; the copy echoes a marker only when cp succeeds.
						response = Trim(SSHClientCMD.RunCommand("/etc/init.d/xapi stop"))
						response = Trim(SSHClientCMD.RunCommand("cp /home/statedb_backup.tmp /var/xapi/state.db && echo copied"))
						Dim copied As Boolean = response.Contains("copied")
						response = Trim(SSHClientCMD.RunCommand("/etc/init.d/xapi start"))
						LastRestoreResponse = response
						' Success needs the copy marker and this exact text from the xapi start
						' output. Any other output leaves the result False, with that output kept in
						' LastRestoreResponse.
						If copied AndAlso response.Contains("Starting xapi: OK[  OK  ]") Then
							UploadStateDB_Force = True
						End If
						response = Trim(SSHClientCMD.RunCommand("/bin/rm /home/statedb_backup.tmp"))
					Catch ex As Exception
						LastRestoreResponse = ex.Message
						Try
							' After an exception xapi is started again, since the failure may have
							' come after the stop command. The exception message stays in
							' LastRestoreResponse.
							SSHClientCMD.RunCommand("/etc/init.d/xapi start")
						Catch
						End Try
						Try
							SSHClientCMD.RunCommand("/bin/rm /home/statedb_backup.tmp")
						Catch
						End Try
					Finally
						SSHClientCMD.Close()
					End Try
				End If

				openDlg.Dispose()

			Catch ex As Exception
				System.Windows.Forms.MessageBox.Show(ex.Message, "SSH", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			End Try
		Finally
			Cursor.Current = Cursors.Default
		End Try
	End Function

	''' <summary>
	''' Reads the whole file as text and accepts it only if it begins exactly with &lt;database&gt;.
	''' Leading whitespace or an XML declaration makes it fail. An error opening the file goes up to
	''' the caller's outer handler, which shows it in a message box.
	''' </summary>
	Private Shared Function IsValidStateDb(ByVal Filename As String) As Boolean
		Dim strm As StreamReader
		Dim filecontent As String = String.Empty
		strm = File.OpenText(Filename)
		filecontent = strm.ReadToEnd
		strm.Close()
		If filecontent.StartsWith("<database>") Then Return True
		Return False
	End Function

End Class
