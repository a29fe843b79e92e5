' Restores a VM to a XenServer pool by streaming an exported image (.xva, a zipped .xva, or a
' metadata file) to the server's HTTP import handler. A job comes either from a stored restore
' job, which runs unattended, or from a server ID plus choices made in the import dialog.
' ExcludeOVA must run first: it inspects the file, sets the import type and loads the OVA
' description that StartImport_Thread needs for the task label and the rename checks.
' StartImport_Thread logs in, creates a XenAPI task and PUTs the data in buffer-sized chunks while
' polling that task. It then reads the new VM reference from the task result, renames the VM,
' optionally copies BIOS strings and starts it. Progress goes to a progress form through Invoke in
' interactive mode, and to the Job events otherwise.
Imports System.IO
Imports XenAPI
Imports Tamir.SharpSsh
Imports Xen
Imports Xen.Backup.XENBackupSettings
Imports Xen.Backup
Imports DevComponents.DotNetBar
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip

Namespace Xen.Restore
	''' <summary>
	''' Each instance runs one import. StartImport_Thread sets m_Server to Nothing in its Finally,
	''' so a second run on the same object fails at the server check with code 1029.
	''' </summary>
	Public Class XENImporter
		Implements Backup.Interface.IThreadInstance


		''' <summary>
		''' Content length of the PUT and divisor for the percentage. It is the file length,
		''' replaced by the uncompressed size of the first entry for zip imports.
		''' </summary>
		Private m_FullSize As Long
		''' <summary>
		''' Running sum of bytes read from the import stream and written to the request. It is reset
		''' to 0 at the start of each run.
		''' </summary>
		Private _BytesDone As Long = 0
		Private _TotalBytes As Long = 0
		Private ByteBuffer As Integer = 0
		''' <summary>
		''' Checked before each chunk is sent. It is set by Progress_Cancel, by callers, or by the
		''' loop itself on a read or write error. After the upload it alone decides Success.
		''' </summary>
		Public Cancel As Boolean = False
		Public IsAlive As Boolean = True
		Public Event JobCompleted As JobCompletedEventHandler
		Public Event JobStarted As JobStartedEventHandler
		Public Event JobException As JobExceptionEventHandler
		Public Event JobAborted As JobAbortedEventHandler
		Public Event JobDebugMessage As JobDebugMessageEventHandler
		Private WithEvents XenListener As XenEventListener
		Private _ImportStart As Date
		''' <summary>
		''' Both Finally blocks in StartImport_Thread set this to Finished. The first one does so
		''' even on success, and the second Try then sets Working again.
		''' </summary>
		Private _Status As Backup.Interface.ThreadInstanceStatus = 0
		''' <summary>
		''' Filled only after the server task succeeds and its result resolves to a VM reference.
		''' </summary>
		Private _VM_NewUUID As String = String.Empty
		Private _JobID As Integer = 0
		Private _TaskID As Integer = 0

		Public ReadOnly Property StartDate() As DateTime Implements Backup.Interface.IThreadInstance.StartDate
			Get
				Return _ImportStart
			End Get
		End Property

		Public Sub SetStartDate(Value As DateTime) Implements Backup.Interface.IThreadInstance.SetStartDate
			_ImportStart = Value
		End Sub

		Public ReadOnly Property Status() As Backup.Interface.ThreadInstanceStatus Implements Backup.Interface.IThreadInstance.Status
			Get
				Return _Status
			End Get
		End Property

		Public ReadOnly Property BytesDone() As Long
			Get
				Return _BytesDone
			End Get
		End Property

		Public ReadOnly Property TotalBytes() As Long
			Get
				Return _TotalBytes
			End Get
		End Property

		Public ReadOnly Property VM_Name() As String
			Get
				Return VM_NewName
			End Get
		End Property

		Public ReadOnly Property VM_UUID() As String
			Get
				Return _VM_NewUUID
			End Get
		End Property

		''' <summary>
		''' Each UI helper below has a matching delegate, so the worker thread can marshal the call
		''' through Control.Invoke onto the form's thread.
		''' </summary>
		Private Delegate Sub DlgUpdateProgress(ByVal Progress As fImportProgress, ByVal Value As Integer)
		Private Delegate Sub DlgUpdateInfo(ByVal Progress As fImportProgress, ByVal Text As String)
		Private Delegate Sub DlgUpdateStatus(ByVal Progress As fImportProgress, ByVal Value As String)
		Private Delegate Sub DlgUpdateMDIForm(ByVal Progress As fImportProgress)
		Private Delegate Sub DlgDoCloseProgress(ByVal Progress As fImportProgress)

		''' <summary>
		''' Runs on the main form's thread when invoked. Owning the progress form by the main window
		''' keeps it on top of it. Exceptions are swallowed so that a closing UI cannot end the
		''' import.
		''' </summary>
		Private Sub UpdateMDIForm(ByVal Progress As fImportProgress)
			Try
				Progress.Owner = MainApp.MainForm
				Progress.Show()
			Catch ex As Exception
			End Try
		End Sub

		Public Property JobID() As Integer Implements Backup.Interface.IThreadInstance.JobID
			Get
				Return _JobID
			End Get
			Set(ByVal value As Integer)
				_JobID = value
			End Set
		End Property

		Public Property TaskID() As Integer Implements Backup.Interface.IThreadInstance.TaskID
			Get
				Return _TaskID
			End Get
			Set(ByVal value As Integer)
				_TaskID = value
			End Set
		End Property


		''' <summary>
		''' Closes and disposes the progress form on its own thread. Exceptions from a form that is
		''' already gone are ignored.
		''' </summary>
		Private Sub DoCloseProgress(ByVal Progress As fImportProgress)
			Try
				Progress.Close()
				Progress.Dispose()
			Catch ex As Exception
			End Try
		End Sub


		''' <summary>
		''' A boxed Guid created once per instance; the Guid property unboxes it. It tags events and
		''' debug log lines so that concurrent import threads can be told apart.
		''' </summary>
		Private _Guid As Object = System.Guid.NewGuid

		Public ReadOnly Property [Guid]() As System.Guid Implements Backup.Interface.IThreadInstance.Guid
			Get
				Return _Guid
			End Get
		End Property

		''' <summary>
		''' Opaque reference of the XenAPI task created for the upload. It stays set after the task
		''' is destroyed.
		''' </summary>
		Private _CurrentXENTaskID As String = String.Empty
		Public ReadOnly Property CurrentXenTaskID() As String Implements Backup.Interface.IThreadInstance.XenTaskRef
			Get
				Return _CurrentXENTaskID
			End Get
		End Property

		Private m_Server As Backup.XENServer

		Public ReadOnly Property Server() As Backup.XENServer
			Get
				Return m_Server
			End Get
		End Property

		''' <summary>
		''' Logs in only when no session is active and reports the resulting state. Any exception
		''' reads as False.
		''' </summary>
		Public Function Logon() As Boolean
			Try
				If Not Server.LoggedIn Then
					Server.Login()
				End If
				Return Server.LoggedIn
			Catch ex As Exception
				Return False
			End Try
		End Function

		Public Sub Logout()
			Try
				If Server.LoggedIn Then
					Server.Logout()
				End If
			Catch ex As Exception
			End Try
		End Sub

		''' <summary>
		''' Writes the bar only when the value changes, which avoids a repaint for every chunk.
		''' </summary>
		Private Sub DoUpdateProgress(ByVal Progress As fImportProgress, ByVal Value As Integer)
			Try
				If Progress.ProgressBar1.Value <> Value Then
					Progress.ProgressBar1.Value = Value
					Progress.ProgressBar1.Refresh()
				End If
			Catch ex As Exception
			End Try
		End Sub

		''' <summary>
		''' Refreshes and re-lays out the label only when the text actually differs.
		''' </summary>
		Private Sub DoUpdateStatus(ByVal Progress As fImportProgress, ByVal Value As String)
			Try
				If Progress.lblStatus.Text <> Value Then
					Progress.lblStatus.Text = Value
					Progress.lblStatus.Refresh()
					Progress.lblStatus.RecalcLayout()
				End If
			Catch ex As Exception
			End Try
		End Sub

		Private Sub DoUpdateInfo(ByVal Progress As fImportProgress, ByVal Text As String)
			Try
				Progress.lblVMName.Text = Text
				Progress.lblVMName.RecalcLayout()
			Catch ex As Exception
			End Try
		End Sub


		Private m_ImportFileName As String = String.Empty
		''' <summary>
		''' Decides how StartImport_Thread opens the source. Tar_Uncompressed streams the file
		''' unchanged, Zip decompresses the first archive entry, and Unknown streams the raw file
		''' through the system proxy when one applies.
		''' </summary>
		Public Enum XenImportType
			Unknown = 0
			Tar_Uncompressed = 1
			Zip = 2
		End Enum

		Private _ImportType As XenImportType
		Public ReadOnly Property ImportType() As XenImportType
			Get
				Return _ImportType
			End Get
		End Property

		Public Property ImportFileName() As String
			Get
				Return m_ImportFileName
			End Get
			Set(ByVal value As String)
				m_ImportFileName = value
			End Set
		End Property

		''' <summary>
		''' Used for interactive imports. The file name is set through ImportFileName, and the type
		''' is detected later by ExcludeOVA.
		''' </summary>
		Public Sub New(ByVal ServerID As Integer)
			m_Server = MainApp.XenDataTool.GetServerInfo(ServerID)
		End Sub

		''' <summary>
		''' Builds an unattended job from a stored restore job and fills the shared data tool when
		''' it is still empty.
		''' </summary>
		Public Sub New(ByVal Job As TaskRestoreJob, ByVal XenDataTool As Backup.DataTool)
			_JobID = Job.ID
			_TaskID = Job.TaskID
			If MainApp.XenDataTool Is Nothing Then
				MainApp.XenDataTool = XenDataTool
			End If
			m_Server = XenDataTool.GetServerInfo(Job.ServerID)
			m_ImportFileName = Job.ImportFile
			_ImportType = XenImportType.Unknown
			' Both suffix checks run. "vm.xva.zip" ends in ".zip" but not ".xva", so it becomes
			' Zip. "vm.xva" becomes Tar_Uncompressed, and "vm.meta" stays Unknown.
			If Job.ImportFile.ToLower.EndsWith(".zip") Then
				_ImportType = XenImportType.Zip
			End If
			If Job.ImportFile.ToLower.EndsWith(".xva") Then
				_ImportType = XenImportType.Tar_Uncompressed
			End If
			' Empty job values leave the defaults empty, which selects the session URL and omits
			' sr_id in the import URL.
			If Job.Target_SR <> String.Empty Then
				_SR_Target_Opaqueref = Job.Target_SR
			End If
			If Job.Target_SR_UUID <> String.Empty Then
				_SR_Target_UUID = Job.Target_SR_UUID
			End If
			If Job.TargetImportHost <> String.Empty Then
				_Host_Target_Address = Job.TargetImportHost
			End If
			VM_NewName = Job.NewName
			VM_NewDescription = Job.Description
			VM_AutoRun = Job.AutoPowerOn
			VM_Clone = Job.CloneVM
			Interactive = False
		End Sub

		''' <summary>
		''' OVA description loaded by ExcludeOVA_Multi. StartImport_Thread reads its VM name for the
		''' task label and compares the new name and description against it.
		''' </summary>
		Private _OVAFile As OVAFormatV2 = Nothing
		Public ReadOnly Property OVA() As OVAFormatV2
			Get
				Return _OVAFile
			End Get
		End Property

		''' <summary>
		''' Marks the run as interactive and shows the storage dialog, which fills the SR reference,
		''' name and description. The upload itself is done by StartImport_Thread.
		''' </summary>
		Public Sub StartImport(ByVal Servernode As XENBrowser.XenServerNode)
			Interactive = True
			If m_ImportFileName <> String.Empty Then
				If SelectSR(Servernode) Then
				End If
			End If
		End Sub

		''' <summary>
		''' Host and SR targets for the import URL. An empty host means the session URL is used.
		''' </summary>
		Private _Host_Target_Address As String = String.Empty
		Private _SR_Target_Opaqueref As String = String.Empty
		Private _SR_Target_UUID As String = String.Empty

		''' <summary>
		''' Target name, description and post-import actions, taken from the job or from the dialog.
		''' </summary>
		Friend VM_NewName As String = String.Empty
		Friend VM_NewDescription As String = String.Empty
		Friend VM_AutoRun As Boolean = False
		Friend VM_Clone As Boolean = False

		''' <summary>
		''' Returns True only when the dialog ends with OK. A storage item without an SR clears the
		''' opaque ref, so no sr_id is added to the import URL.
		''' </summary>
		Private Function SelectSR(ByVal ServerNode As XENBrowser.XenServerNode) As Boolean
			Dim Result As Boolean = False
			Dim Form As fImportVM = New fImportVM(ServerNode, Me)
			If Form.ShowDialog(MainApp.MainForm) = DialogResult.OK Then
				Dim SR As fImportVM.StorageItem = TryCast(Form.Storages.SelectedItem, fImportVM.StorageItem)
				If Not SR.SR Is Nothing Then
					_SR_Target_Opaqueref = SR.SR.opaque_ref
				Else
					_SR_Target_Opaqueref = String.Empty
				End If
				VM_NewName = Form.tDisplayName.Text
				VM_NewDescription = Form.tDescription.Text
				Result = True
			End If
			Form.Close()
			Form.Dispose()
			Return Result
		End Function

		Private _ImportTaskProgress As Integer = 0
		Public ReadOnly Property ImportTaskProgress() As Integer
			Get
				Return _ImportTaskProgress
			End Get
		End Property

		Private _Interactive As Boolean = False
		Public Property Interactive() As Boolean
			Get
				Return _Interactive
			End Get
			Set(ByVal value As Boolean)
				_Interactive = value
			End Set
		End Property

		Private Function CancellingDelegate() As Boolean
			Return False
		End Function


		Private Sub DlgUpdateProgressHTTPAction(ByVal progess As Double)
		End Sub

		''' <summary>
		''' Runs the whole import on the calling thread and returns the success flag. The first Try
		''' covers setup and login, and the second covers upload, completion and cleanup. Its
		''' Finally logs out the session and releases m_Server.
		''' </summary>
		Public Function StartImport_Thread() As Boolean
			IsAlive = True
			_Status = Backup.Interface.ThreadInstanceStatus.Working
			Dim ErrorCode As Integer = 0
			Dim Progress As fImportProgress = Nothing
			Dim Success As Boolean = True
			Dim ZipStream As ICSharpCode.SharpZipLib.Zip.ZipFile = Nothing
			Cancel = False
			_ImportStart = Now
			_BytesDone = 0
			_TotalBytes = 0
			_ImportTaskProgress = 0

			Try
				' The file length is read before the server check. A missing file throws here and
				' ends in the catch below, with code 1029.
				Me.m_FullSize = (New FileInfo(m_ImportFileName)).Length
				Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Restore", 0, "Thread loop created", "Thread: " & Me.Guid.ToString, 0)

				If m_Server Is Nothing Then
					Throw New System.Exception("Restore server no longer exists <JobID:" & JobID & ">!")
				End If
				If Not m_Server.LoggedIn Then
					If Not m_Server.Login Then
						Throw New System.Exception("Login Failed to Server '" & m_Server.DisplayName & "'")
					End If
				End If
			Catch ex As System.Exception
				' Any setup failure marks the job Failed and raises JobAborted, then JobCompleted
				' with error 1029.
				MainApp.XenDataTool.SetJobStatus(Me.JobID, DataTool.eJobStatus.Failed, m_ImportFileName, VM_NewName)
				RaiseEvent JobAborted(Me)
				RaiseEvent JobCompleted(Me, New ImportCompletedEventArgs(Me.Guid, Me, Me.Cancel, 1029))
				Return False
			Finally
				_Status = Backup.Interface.ThreadInstanceStatus.Finished
			End Try
			Try
				_Status = Backup.Interface.ThreadInstanceStatus.Working
				Dim ImportTaskRef As XenRef(Of XenAPI.Task)
				' Only interactive runs create a progress form. Every later UI access is guarded
				' by Interactive, because Progress stays Nothing otherwise.
				If Interactive Then
					Progress = New fImportProgress
					AddHandler Progress.Cancel, AddressOf Progress_Cancel
					Progress.ProgressBar1.Minimum = 0
					Progress.ProgressBar1.Maximum = 100
					Progress.ProgressBar1.Value = 0

					' A freshly created form has no handle yet, so this normally takes the direct
					' branch. The Invoke path covers a form that already lives on another thread.
					If Progress.InvokeRequired Then
						Dim DlgUpdate As New DlgUpdateInfo(AddressOf DoUpdateInfo)
						Progress.Invoke(DlgUpdate, New Object() {Progress, VM_NewName})
					Else
						Progress.lblVMName.Text = VM_NewName
					End If
					If MainApp.MainForm.InvokeRequired Then
						Dim DlgUpdateMDI As New DlgUpdateMDIForm(AddressOf UpdateMDIForm)
						MainApp.MainForm.Invoke(DlgUpdateMDI, New Object() {Progress})
					Else
						Progress.Owner = MainApp.MainForm
						Progress.Show()
					End If
				End If

				'Lege Taskhandle an
				ImportTaskRef = XenAPI.Task.create(Server.Session, "Import", "Import von '" & _OVAFile.VM.name_label & "' als '" & VM_NewDescription & "'")
				' The task created just above is labelled with _OVAFile.VM.name_label, so
				' ExcludeOVA must have loaded the OVA first. With it Nothing, the exception
				' reaches the outer catch and reports code 1028.
				_CurrentXENTaskID = ImportTaskRef.opaque_ref
				Dim Request As IO.Stream = Nothing
				Dim ImportStream As IO.Stream = Nothing
				Try
					' Cancelled in the Finally below whether the import succeeds or not.
					Me.XenListener = New XenEventListener(m_Server.ID)
					'Verbindung aufbauen
					Dim SourceURL As String = String.Empty
					' The ".meta.zip" case needs an explicit check, because FileInfo.Extension of
					' "vm.meta.zip" is only ".zip". Metadata imports go to import_metadata and
					' send no host, SR or task parameters.
					Select Case If(ImportFileName.ToLower().EndsWith(".meta.zip"), ".meta.zip", New IO.FileInfo(ImportFileName).Extension.ToLower())
						Case ".meta", ".meta.zip"
							SourceURL = Server.Session.Url & "/import_metadata?session_id=" & Server.Session.uuid

						Case Else
							If _Host_Target_Address = String.Empty Then
								SourceURL = Server.Session.Url & "/import?session_id=" & Server.Session.uuid
							Else
								' A target host replaces the session URL and is addressed over
								' plain http with the same session ID.
								SourceURL = "http://" & _Host_Target_Address & "/import?session_id=" & Server.Session.uuid
							End If
							If _SR_Target_Opaqueref <> String.Empty Then
								SourceURL &= "&sr_id=" & _SR_Target_Opaqueref
							End If

							If Not ImportTaskRef Is Nothing Then
								' Passing task_id ties the server-side import to the task, so its
								' status and result can be polled and read after the upload.
								SourceURL &= "&task_id=" & ImportTaskRef.opaque_ref
							End If
					End Select
					'进行传输
					Select Case ImportType
						Case XenImportType.Tar_Uncompressed
							Dim Proxy As System.Net.WebProxy = Nothing
							Request = XenAPI.HTTP.PUT(New Uri(SourceURL), Proxy, m_FullSize, 10000)
							ImportStream = New FileStream(m_ImportFileName, FileMode.Open, FileAccess.Read)
						Case XenImportType.Zip
							Dim Proxy As System.Net.WebProxy = Nothing
							' Only the first zip entry is sent. Its uncompressed size becomes the
							' content length, and the input stream decompresses while it is read.
							' For example, a 1 GB archive holding a 3 GB image is announced as 3
							' GB.
							ZipStream = New Zip.ZipFile(m_ImportFileName)
							Dim FileEntry As ZipEntry = ZipStream.EntryByIndex(0)
							m_FullSize = FileEntry.Size
							Request = XenAPI.HTTP.PUT(New Uri(SourceURL), Proxy, m_FullSize, 10000)
							ImportStream = ZipStream.GetInputStream(FileEntry)
						Case Else
							' Only this branch honours the system proxy, and only when it does not
							' bypass the import URL.
							Dim DefaultProxy As System.Net.IWebProxy = System.Net.WebRequest.DefaultWebProxy
							Dim Proxy As System.Net.WebProxy = Nothing
							If Not DefaultProxy Is Nothing AndAlso Not DefaultProxy.IsBypassed(New Uri(SourceURL)) Then
								Proxy = New System.Net.WebProxy(DefaultProxy.GetProxy(New Uri(SourceURL)))
								Proxy.Credentials = DefaultProxy.Credentials
							End If
							Request = XenAPI.HTTP.PUT(New Uri(SourceURL), Proxy, m_FullSize, 10000)
							ImportStream = New FileStream(m_ImportFileName, FileMode.Open, FileAccess.Read)
					End Select

					' Raised before the first byte is sent, carrying the byte count the server
					' will expect.
					RaiseEvent JobStarted(Me, New ImportStartedEventArgs(Me.Guid, Me, Me.ImportFileName, m_FullSize))


					Dim CurProgress As Integer = 0
					' The array's upper bound is 131072, so each read asks for up to 131073 bytes.
					Dim myBuffer(65536 * 2) As Byte
					Dim BufferedBytes As Integer = 0
					Dim bytesSent As Long = 0
					Dim CurrentTask As XenAPI.Task = XenAPI.Task.get_record(Server.Session, ImportTaskRef.opaque_ref)
					_TotalBytes = m_FullSize
					' The upload starts only once the server reports the task's state. The task is
					' polled every 500 ms until then; a task the server already failed ends the
					' upload in the loop below.
					While CurrentTask.status = task_status_type.unknown
						CurrentTask = XenAPI.Task.get_record(Server.Session, ImportTaskRef.opaque_ref)
						System.Threading.Thread.Sleep(500)
					End While
					While True
						' A task that is pending means the server is still accepting data. Any
						' other state ends the upload in the Else branch.
						If CurrentTask.status = task_status_type.pending Then
							Try
								' A cancel, or a missing request, cancels and destroys the task
								' and clears ImportTaskRef. The Finally then treats the run as
								' failed.
								If Me.Cancel Or (Request Is Nothing) Then
									XenAPI.Task.cancel(Server.Session, ImportTaskRef)
									XenAPI.Task.destroy(Server.Session, ImportTaskRef)
									ImportTaskRef = Nothing
									Exit While
								End If
								' Read returns 0 at the end of the stream, which is the normal end
								' of the upload.
								bytesSent = ImportStream.Read(myBuffer, 0, myBuffer.Length)
								If bytesSent <= 0 Then
									Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Restore", 0, "No more data from xenserver", "Thread: " & Me.Guid.ToString, 0)
									Exit While
								End If
							Catch ex As Exception
								' A read error sets both Cancel and Success to False, so the later
								' Cancel check keeps the run failed.
								Cancel = True
								Success = False
								If Interactive Then
									MsgBox(ex.Message, MsgBoxStyle.Critical, "Import (Upload)")
								Else
									RaiseEvent JobException(Me, New XENRestoreException(ex.Message, Me))
								End If
								Exit While
							End Try
							Try
								If Not Request Is Nothing Then
									Request.Write(myBuffer, 0, CInt(bytesSent))
								End If
							Catch ex As Exception
								' A write error also cancels and destroys the server task. Errors
								' from that cleanup are ignored, so the original message is the
								' one reported.
								Try
									XenAPI.Task.cancel(Server.Session, ImportTaskRef)
									XenAPI.Task.destroy(Server.Session, ImportTaskRef)
									ImportTaskRef = Nothing
								Catch ex2 As Exception
								End Try
								Cancel = True
								Success = False
								If Interactive Then
									MsgBox(ex.Message, MsgBoxStyle.Critical, "Import (Upload)")
								Else
									RaiseEvent JobException(Me, New XENRestoreException(ex.Message, Me))
								End If
								Exit While
							End Try
							_BytesDone += bytesSent
							'Progress
							Dim ActualPercent As Integer
							Dim StepToDisply As Double = 4
							' Progress is throttled to about every 4 MiB (4194304 bytes). With
							' full 131073-byte reads, BufferedBytes reaches 4194336 after 32
							' reads, so the 33rd read triggers the update. That read's bytes are
							' not added, and the counter restarts at 0.
							If (BufferedBytes < (StepToDisply * 1024 * 1024)) Then
								BufferedBytes += bytesSent
							Else
								Try
									' For example, 1,572,864,000 of 3,145,728,000 bytes gives 50.
									' The value is clamped so that a count above m_FullSize never
									' passes the bar's maximum of 100.
									ActualPercent = Int(CDbl(BytesDone) / CDbl(m_FullSize) * 100)
									If ActualPercent > 100 Then
										ActualPercent = 100
									End If
									_ImportTaskProgress = ActualPercent
									If Interactive Then
										If Progress.InvokeRequired Then
											Dim DlgUpdate As New DlgUpdateStatus(AddressOf DoUpdateStatus)
											Progress.Invoke(DlgUpdate, New Object() {Progress, DisplayTool.ConvertBytes(BytesDone) & " gesendet."})
										Else
											Progress.lblStatus.Text = DisplayTool.ConvertBytes(BytesDone) & " gesendet."
										End If
									End If
									BufferedBytes = 0
								Catch ex As Exception
									RaiseEvent JobException(Me, New XENRestoreException(ex.Message, Me))
									Exit While
								End Try
								' The task record is refreshed only at each update, so a
								' server-side cancel or failure is noticed within about 4 MiB of
								' data.
								CurrentTask = XenAPI.Task.get_record(Server.Session, ImportTaskRef.opaque_ref)
							End If
							' ActualPercent has no initializer inside the loop, so VB keeps its
							' value from the previous pass. Reads between updates compare against
							' the last computed percent and leave the bar unchanged.
							If Interactive Then
								If Not Progress.ProgressBar1.Value = ActualPercent Then
									If Progress.InvokeRequired Then
										Dim DlgUpdate As New DlgUpdateProgress(AddressOf DoUpdateProgress)
										Progress.Invoke(DlgUpdate, New Object() {Progress, ActualPercent})
									Else
										Progress.ProgressBar1.Value = ActualPercent
									End If
								End If
							End If
						Else
							' Any final state other than success sets ErrorCode 11. Cancelling and
							' cancelled also set Cancel, and failure is logged with the task's
							' details.
							If CurrentTask.status <> task_status_type.success Then ErrorCode = 11
							Select Case CurrentTask.status
								Case task_status_type.cancelling
									Cancel = True
								Case task_status_type.cancelled
									Cancel = True
								Case task_status_type.failure
									Logging.LogTaskEvent(Logging.enLogState.enLogState_Error, CurrentTask)
								Case task_status_type.pending
								Case task_status_type.success
								Case task_status_type.unknown
							End Select
							Exit While
						End If
					End While
					'Cleanup
					Try
						' Flushing and closing the request finishes the HTTP PUT, after which the
						' server completes the import on its side.
						If Not Request Is Nothing Then
							Try
								Request.Flush()
								Request.Close()
							Catch ex As Exception
							End Try
						End If
						ImportStream.Close()
						'Prüfen ob auf dem Server der Import noch fehlgeschlagen ist, alle anderen Fehler sollten hier nicht mehr auftreten!
					Catch ex As Exception
					End Try
					' Success follows Cancel only. A task that ended in failure leaves Cancel
					' false, so it is the status check in the Finally that detects it.
					If Cancel Then
						Success = False
					Else
						Success = True
					End If

				Catch ex2 As XenAPI.Failure
					Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 0, "Import error <" & ex2.Message & ">", DisplayTool.FormatXENError(ex2), 0)
					ErrorCode = 1028
					Success = False
				Catch ex As Exception
					If Not ZipStream Is Nothing Then
						ZipStream.Close()
					End If
					If Interactive Then
						MsgBox(ex.Message, MsgBoxStyle.Critical, "Import")
					Else
						RaiseEvent JobException(Me, New XENRestoreException(ex.Message, Me))
					End If
					ErrorCode = 1028
					Success = False
				Finally
					' Streams are closed again here because the earlier cleanup is skipped when an
					' exception leaves the upload early.
					If Not XenListener Is Nothing Then
						XenListener.Cancel()
					End If
					Try
						If Not Request Is Nothing Then
							Request.Close()
						End If
					Catch ex As Exception
					End Try
					If Not ImportStream Is Nothing Then
						ImportStream.Close()
					End If
					If Not ZipStream Is Nothing Then
						ZipStream.Close()
					End If
					' A cleared ImportTaskRef means the loop cancelled the task, so the run counts
					' as failed.
					If Not ImportTaskRef Is Nothing Then
						If Success Then
							' Waits up to 10 seconds, polling once a second, for success, failure
							' or cancelled. Pending and unknown keep waiting, and on timeout the
							' record below decides.
							Dim MaximumSecondsToWait As Integer = 10
							Dim SecondsWaiting As Integer = 0
							While SecondsWaiting < MaximumSecondsToWait
								Select Case XenAPI.Task.get_status(Server.Session, ImportTaskRef)
									Case task_status_type.unknown
									Case task_status_type.pending
									Case task_status_type.success
										Exit While
									Case task_status_type.failure
										' A server-side failure is logged with its first error
										' description and sets ErrorCode 15.
										Dim Fail As New XenAPI.Failure(XenAPI.Task.get_error_info(Server.Session, ImportTaskRef))
										Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 0, "Import error <" & Fail.ErrorDescription(0) & ">", DisplayTool.FormatXENError(Fail), 0)
										ErrorCode = 15
										Exit While
									Case task_status_type.cancelling
									Case task_status_type.cancelled
										Exit While
								End Select
								System.Threading.Thread.Sleep(1000)
								SecondsWaiting += 1
							End While
							' The record is read again so that only a task in the success state
							' yields a VM.
							Dim T As XenAPI.Task = XenAPI.Task.get_record(Server.Session, ImportTaskRef)
							If T.status = task_status_type.success Then
								Try
									' The task result holds the new VM reference wrapped in
									' XML-RPC tags.
									' "<value><array><data><value>OpaqueRef:x</value></data></array></value>"
									' becomes "OpaqueRef:x".
									Dim Result As String = T.result
									Result = Result.Replace("<value>", String.Empty)
									Result = Result.Replace("</value>", String.Empty)
									Result = Result.Replace("<array>", String.Empty)
									Result = Result.Replace("</array>", String.Empty)
									Result = Result.Replace("<data>", String.Empty)
									Result = Result.Replace("</data>", String.Empty)
									Dim NewVM_Ref As XenRef(Of VM) = New XenRef(Of VM)(Result)
									_VM_NewUUID = VM.get_uuid(Server.Session, NewVM_Ref)
									' The name and description are changed only when given and
									' when they differ from the values stored in the OVA.
									If VM_NewName <> String.Empty Then
										If VM_NewName <> OVA.VM.name_label Then
											VM.set_name_label(Server.Session, NewVM_Ref, VM_NewName)
										End If
									End If
									If VM_NewDescription <> String.Empty Then
										If VM_NewDescription <> OVA.VM.name_description Then
											VM.set_name_description(Server.Session, NewVM_Ref, VM_NewDescription)
										End If
									End If
									' Cloning copies the BIOS strings of the session's current
									' host onto the new VM, through CloneVM.
									If VM_Clone Then
										Try
											Logging.LogEvent(Logging.enLogState.enLogState_Info, "Restore", 0, "Copy BIOS strings...", "New VM: " & VM_UUID, 0)
										Catch ex As Exception
										End Try
										CloneVM(NewVM_Ref)
									End If

									' The start is asynchronous, so its outcome does not affect
									' this run's result.
									If VM_AutoRun Then
										Try
											Logging.LogEvent(Logging.enLogState.enLogState_Info, "Restore", 0, "Starting VM...", "New VM: " & VM_UUID, 0)
										Catch ex As Exception
										End Try
										VM.async_start(Server.Session, NewVM_Ref, False, False)
									End If
								Catch ex As Exception
									' A failure after the import sets code 1028 but leaves Success
									' as it was, because the VM already exists on the server.
									ErrorCode = 1028
									If Interactive Then
										MsgBox(ex.Message, MsgBoxStyle.Critical, "Import")
									Else
										Logging.LogEvent(Logging.enLogState.enLogState_Error, "Restore", 0, "Import error <" & ex.Message & ">", ex.Message, 0)
									End If
								End Try
							End If
						End If
						' The task is destroyed even when the wait timed out or the post-import
						' steps failed.
						Try
							XenAPI.Task.destroy(Server.Session, ImportTaskRef)
						Catch ex As XenAPI.Failure
							'Something went wrong finishing / destroying the task
						Catch ex As System.Exception
							'Something went wrong finishing / destroying the task
						End Try
					Else
						Success = False
					End If
					If Interactive Then
						If Progress.InvokeRequired Then
							Dim DlgUpdate As New DlgDoCloseProgress(AddressOf DoCloseProgress)
							Progress.Invoke(DlgUpdate, New Object() {Progress})
						Else
							Progress.Close()
							Progress.Dispose()
						End If
					End If
				End Try
				' Only unattended runs raise events. Success and cancel raise JobCompleted alone,
				' and any other failure raises JobAborted first.
				If Not Interactive Then
					If Success Then
						RaiseEvent JobCompleted(Me, New ImportCompletedEventArgs(Me.Guid, Me, Me.Cancel, ErrorCode))
					Else
						If Cancel Then
							RaiseEvent JobCompleted(Me, New ImportCompletedEventArgs(Me.Guid, Me, Me.Cancel, ErrorCode))
						Else
							RaiseEvent JobAborted(Me)
							RaiseEvent JobCompleted(Me, New ImportCompletedEventArgs(Me.Guid, Me, Me.Cancel, ErrorCode))
						End If
					End If
				End If
				Try
					Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Restore", 0, "Importer Thread finished (Result: " & Success.ToString & ")", "Thread: " & Me.Guid.ToString, 0)
				Catch ex As XenAPI.Failure
				Catch ex As System.Exception
				End Try
				IsAlive = False
				Return Success
			Catch ex As System.Exception
				MainApp.XenDataTool.SetJobStatus(Me.JobID, DataTool.eJobStatus.Failed, m_ImportFileName, VM_NewName)
				RaiseEvent JobAborted(Me)
				RaiseEvent JobCompleted(Me, New ImportCompletedEventArgs(Me.Guid, Me, Me.Cancel, If(ErrorCode = 0, 1028, ErrorCode)))
				Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Restore", 0, "Importer Thread finished (Result: " & Success.ToString & ")", "Thread: " & Me.[Guid].ToString, 0)
				IsAlive = False
				Return False
			Finally
				' Logging out and clearing m_Server here ends this instance's use of the server.
				_Status = Backup.Interface.ThreadInstanceStatus.Finished
				If Not m_Server Is Nothing Then
					Try
						If m_Server.LoggedIn() Then
							m_Server.Session.logout()
						End If
					Catch ex As Exception
						Debug.Print("")
					Finally
						m_Server = Nothing
					End Try
				End If
			End Try
		End Function

		''' <summary>
		''' Copies the BIOS strings of the session's current host onto the imported VM. Errors are
		''' rethrown to the post-import handler in StartImport_Thread.
		''' </summary>
		Private Sub CloneVM(ByVal NewVMRef As XenRef(Of VM))
			Try
				Dim HostRef As String = Server.Session.this_host
				VM.copy_bios_strings(Server.Session, NewVMRef, HostRef)
			Catch ex As Exception
				Throw
			End Try
		End Sub

		''' <summary>
		''' Opens in the folder of the last chosen file, or the startup folder if none, and
		''' remembers the new choice. It returns an empty string when the dialog is cancelled.
		''' </summary>
		Friend Function GetFileName() As String
			Dim Result As String = String.Empty
			Dim FileDialog_Image As New OpenFileDialog
			FileDialog_Image.Title = "Virtuelle Maschine importieren..."
			If LastImportFile <> String.Empty Then
				FileDialog_Image.InitialDirectory = Path.GetDirectoryName(LastImportFile)
				FileDialog_Image.FileName = Path.GetFileName(LastImportFile)
			Else
				FileDialog_Image.InitialDirectory = Application.StartupPath
			End If
			FileDialog_Image.Filter = "XenServer Virtual Appliance (*.xva)|*.xva*|XenServer Virtual Appliance Compressed(*.xva.zip)|*.xva.zip|VM Meta database (*.META)|*.meta|All Files (*.*)|*.*"
			FileDialog_Image.FilterIndex = 1
			FileDialog_Image.RestoreDirectory = True
			If FileDialog_Image.ShowDialog = DialogResult.OK Then
				Result = FileDialog_Image.FileName
				LastImportFile = Result
			End If
			Return Result
		End Function

		''' <summary>
		''' Resets the type to Unknown and returns ExcludeOVA_Multi's result. It falls back to the
		''' function default of False for an empty name, a missing file or a caught exception.
		''' </summary>
		Public Function ExcludeOVA() As Boolean
			Try
				_ImportType = XenImportType.Unknown
				If m_ImportFileName <> String.Empty Then
					If IO.File.Exists(m_ImportFileName) Then
						If ExcludeOVA_Multi(m_ImportFileName) Then
							Return True
						Else
							Return False
						End If
					End If
				End If
			Catch ex As XenAPI.Failure
			Catch ex As Exception
			End Try

		End Function

		''' <summary>
		''' Opens the zip entry at FileIndex and skips its first 512 bytes as a header. It then
		''' appends BinaryTool.GetOffset of each following 32K chunk until a read returns 0.
		''' </summary>
		Public Shared Function GetOvaXmlAsString(ByVal FileIndex As Integer, ByVal ArchivePath As String, ByVal Header() As Byte) As String
			Dim Result As String = String.Empty
			Dim FileArchive As New ZipFile(ArchivePath)
			Dim FileEntry As ZipEntry = FileArchive.EntryByIndex(FileIndex)
			Dim FileStream = FileArchive.GetInputStream(FileEntry)
			Dim FileBuffer(32768) As Byte '32K Buffer
			Dim ReadedBytes As Integer = 0
			Dim FirstChunk As Boolean = True

			ReadedBytes = FileStream.Read(FileBuffer, 0, 512) 'Ersten 512 Bytes als Header nehmen
			Dim INFO_Filesize As String = BinaryTool.GetOffset(FileBuffer, 124, True)
			While True
				ReadedBytes = FileStream.Read(FileBuffer, 0, FileBuffer.Length)
				If ReadedBytes = 0 Or Not FirstChunk Then
					Exit While
				End If
				Result &= BinaryTool.GetOffset(FileBuffer, 0, FirstChunk)
			End While
			FileStream.Close()
			FileArchive.Close()
			Return Result
		End Function

		''' <summary>
		''' Sets the import type from the detected input format and stores the OVA description.
		''' Formats other than Plane and Zip leave the type Unknown.
		''' </summary>
		Private Function ExcludeOVA_Multi(ByVal Filename As String) As Boolean
			Try
				Dim Image As New ImageMaker(Filename)
				If Image.Open Then
					Select Case Image.InputFormat
						Case ImageMaker.eInputFormat.Plane
							_ImportType = XenImportType.Tar_Uncompressed
						Case ImageMaker.eInputFormat.Zip
							_ImportType = XenImportType.Zip
					End Select
					_OVAFile = Image.OVA
					Return True
				Else
					Return False
				End If
			Catch ex As Exception
			End Try
		End Function

		''' <summary>
		''' Writes the text to the path and returns True, or returns False on any exception.
		''' </summary>
		Private Function SaveTextToFile(ByVal strData As String, ByVal FullPath As String) As Boolean
			Dim Result As Boolean = False
			Try
				Dim objReader As StreamWriter
				objReader = New StreamWriter(FullPath)
				objReader.Write(strData)
				objReader.Close()
				Result = True
			Catch Ex As Exception
			End Try
			Return Result
		End Function

		''' <summary>
		''' Raised by the progress form. The flag is checked before the next chunk, which then
		''' cancels the server task.
		''' </summary>
		Private Sub Progress_Cancel(ByVal ByUser As Boolean)
			Cancel = True
		End Sub

#Region " Delegates "
		Public Delegate Sub JobCompletedEventHandler(ByVal sender As Object, ByVal e As ImportCompletedEventArgs)
		Public Delegate Sub JobStartedEventHandler(ByVal sender As Object, ByVal e As ImportStartedEventArgs)
		Public Delegate Sub JobExceptionEventHandler(ByVal sender As Object, ByVal e As XENRestoreException)
		Public Delegate Sub JobAbortedEventHandler(ByVal sender As Object)
		Public Delegate Sub JobDebugMessageEventHandler(ByVal sender As Object, ByVal Message As String)
#End Region
#Region " Classes "
		''' <summary>
		''' Reports the end of a run. Error is 0 on success, 11 when the task ended otherwise, 15
		''' when the server task failed, 1028 for upload or post-import errors, and 1029 for setup
		''' failures.
		''' </summary>
		Public Class ImportCompletedEventArgs
			Inherits EventArgs

			Private _TaskGuid As Object = System.Guid.NewGuid
			Public ReadOnly Property TaskGuid() As System.Guid
				Get
					Return _TaskGuid
				End Get
			End Property
			Private _restore As XENImporter

			Public ReadOnly Property Restore() As XENImporter
				Get
					Return _restore
				End Get
			End Property

			Private _Cancel As Boolean

			Public ReadOnly Property Cancel() As Boolean
				Get
					Return _Cancel
				End Get
			End Property
			Private _Error As Integer

			Public ReadOnly Property [Error]() As Integer
				Get
					Return _Error
				End Get
			End Property

			Public Sub New(ByVal TaskGuid As System.Guid, ByVal MyRestore As XENImporter, ByVal Cancel As Boolean, ByVal [Error] As Integer)
				_TaskGuid = TaskGuid
				_restore = MyRestore
				_Cancel = Cancel
				_Error = [Error]
			End Sub
		End Class
		''' <summary>
		''' Raised once the request is open. FullSize is the byte count announced to the server.
		''' </summary>
		Public Class ImportStartedEventArgs
			Inherits EventArgs

			Private _TaskGuid As Object = System.Guid.NewGuid
			Public ReadOnly Property TaskGuid() As System.Guid
				Get
					Return _TaskGuid
				End Get
			End Property

			Private _restore As XENImporter
			Public ReadOnly Property Restore() As XENImporter
				Get
					Return _restore
				End Get
			End Property
			Private _FullSize As Long
			Public ReadOnly Property FullSize() As Long
				Get
					Return _FullSize
				End Get
			End Property
			Private _FileName As String
			Public ReadOnly Property FileName() As String
				Get
					Return _FileName
				End Get
			End Property

			Public Sub New(ByVal TaskGuid As System.Guid, ByVal MyRestore As XENImporter, ByVal FileName As String, ByVal FullSize As Long)
				_TaskGuid = TaskGuid
				_restore = MyRestore
				_FullSize = FullSize
				_FileName = FileName
			End Sub
		End Class
		''' <summary>
		''' Carries the message of an upload or setup error, together with the importer that raised
		''' it, in unattended runs.
		''' </summary>
		Public Class XENRestoreException
			Inherits System.Exception

			Private _Restore As XENImporter

			Public ReadOnly Property Restore() As XENImporter
				Get
					Return _Restore
				End Get
			End Property

			Sub New(ByVal Message As String)
				MyBase.New(Message)
			End Sub

			Sub New(ByVal Message As String, ByVal Restore As XENImporter)
				MyBase.New(Message)
				_Restore = Restore
			End Sub
		End Class
#End Region

	End Class

End Namespace
