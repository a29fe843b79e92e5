' Builds an indented XML report for a client of the jobs that are running now and of planned jobs
' still marked new in the SQLite Jobs table. GetCurrentJobList first takes a snapshot of the
' running thread instances under a lock. It then appends planned rows whose job ID or task ID is
' not already listed, and sorts the whole collection. SendJobListXML walks the sorted list and
' hands each item, by its JobType, to a writer that emits one JobItem element with nested
' ServerItem and, where relevant, VMItem elements. Running items are written from live instance
' state with Status 1, and planned items are read again from the database by job ID with Status 0.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Xml

Friend Class ClientTool
    Private Function CancelTaskUUID(ByVal ServerID As Integer, ByVal UUID As String) As Boolean
        Dim bReturn As Boolean = False

        Try
            Dim NumIts As Integer = 0

            If NumIts > 0 Then
                If ServerID > 0 Then
                    Dim Server As Xen.Backup.XENServer

                    Server = MainServiceDebug.XenDataTool.GetServerInfo(ServerID)
                    If Server.Login() Then
                        Try
                            XenAPI.Task.async_cancel(Server.Session, UUID)
                        Catch ex As Exception

                        End Try

                        Server.Logout()
                    End If
                End If
            End If

            bReturn = True
        Catch ex As Exception

        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Returns the JobList document as a string, or an empty string when building it fails; the
    ''' failure is only logged at debug level. Each item writer opens and closes its own elements,
    ''' so this loop only opens and closes the JobList root.
    ''' </summary>
    Public Shared Function SendJobListXML(ByVal Worker As XenBackupServerWorker) As String
        Dim strXML As String = String.Empty
        Try
            Dim JobList As JobListCollection = GetCurrentJobList()
            Dim MS As New System.IO.MemoryStream()
            Dim SR As System.IO.StreamReader
            ' The writer targets an in-memory stream so that the finished document can be read
            ' back as text below.
            Dim XmlDoc As System.Xml.XmlTextWriter = New System.Xml.XmlTextWriter(MS, Nothing)
            XmlDoc.Formatting = Formatting.Indented
            XmlDoc.Indentation = 4
            XmlDoc.WriteStartDocument()
            XmlDoc.WriteStartElement("JobList")
            For i As Integer = 0 To JobList.Count - 1
                Select Case JobList.Item(i).JobType
                    Case JobListItem.JobListItemType.Backup
                        With JobList.Item(i)
                            SendJobList_Backup(XmlDoc, .Instance)
                        End With
                    Case JobListItem.JobListItemType.PlannedBackup, JobListItem.JobListItemType.PlannedRestore
                        SendJobListPlanned(XmlDoc, JobList.Item(i).JobID)
                    Case JobListItem.JobListItemType.Restore
                        With JobList.Item(i)
                            SendJobList_Restore(XmlDoc, .Instance)
                        End With
                End Select
            Next
            XmlDoc.WriteEndElement()
            ' Flush pushes the writer's buffered output into the stream; without it the reader
            ' could see an incomplete document.
            XmlDoc.Flush()
            SR = New System.IO.StreamReader(MS)
            ' Writing leaves the stream position at its end, so it is rewound before ReadToEnd;
            ' the reader was created on the line above but only reads now.
            MS.Seek(0, System.IO.SeekOrigin.Begin)
            strXML = SR.ReadToEnd
            MS.Close()
            MS.Dispose() : MS = Nothing
            SR.Close()
            XmlDoc.Close() : XmlDoc = Nothing
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Service", 3439, "SendJobListXML", ex.Message)
        End Try
        Try

            Return strXML
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Service", 3440, "SendJobListXML", "Failed to send data!" & vbCrLf & ex.Message)
        Finally

        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Collects the list in two phases, running instances first and then planned database jobs.
    ''' This order lets the duplicate checks in GetCurrentJobList_Planned see every running job
    ''' before a planned one is added.
    ''' </summary>
    Private Shared Function GetCurrentJobList() As JobListCollection
        Dim JobList As New JobListCollection

        If True Then
            Dim TE As System.Collections.DictionaryEntry
            Dim TI As Xen.Backup.ThreadInstance

            ' TaskThreads is enumerated under a SyncLock on the collection itself, so code locking
            ' the same object cannot change it mid-loop; the database query runs only after the
            ' lock is released.
            SyncLock Xen.Backup.ThreadingTool.TaskThreads
                For Each TE In Xen.Backup.ThreadingTool.TaskThreads
                    TI = CType(TE.Value, Xen.Backup.ThreadInstance)
                    Dim J As JobListItem
                    J = New JobListItem(TI.Instance.JobID, TI.Instance.TaskID)
                    J.Instance = TI.Instance

                    ' An instance of any other type keeps the JobListItem defaults: JobType Backup
                    ' and an unset StartDate.
                    Select Case True
                        Case TypeOf TI.Instance Is XENBackup
                            J.JobType = JobListItem.JobListItemType.Backup
                            J.StartDate = TryCast(TI.Instance, XENBackup).StartDate
                        Case TypeOf TI.Instance Is Xen.Restore.XENImporter 'Import/Export
                            J.JobType = JobListItem.JobListItemType.Restore
                            J.StartDate = TryCast(TI.Instance, Xen.Restore.XENImporter).StartDate
                    End Select

                    JobList.Add(J)
                Next
            End SyncLock

            GetCurrentJobList_Planned(JobList)

            ' Sorting runs after the planned jobs are appended, so running and planned items end
            ' up in one order set by JobListItemComparer.
            JobList.Sort()
        End If

        Return JobList
    End Function

    ''' <summary>
    ''' Writes one JobItem for a running backup. Each nested element is opened and closed inside its
    ''' own Try/Finally. A failing property read still ends that element, so the JobItem stays
    ''' correctly nested; the error is logged and the element's remaining attributes are skipped.
    ''' </summary>
    Private Shared Function SendJobList_Backup(ByRef XmlDoc As System.Xml.XmlTextWriter, ByRef Instance As XENBackup) As Boolean
        Dim bReturn As Boolean = False
        Dim BackupJob As XENBackup = Instance
        Try
            XmlDoc.WriteStartElement("JobItem")

            XmlDoc.WriteAttributeString("ID", BackupJob.JobID)
            XmlDoc.WriteAttributeString("TaskGuid", BackupJob.Guid.ToString)
            XmlDoc.WriteAttributeString("TaskID", BackupJob.TaskID)
            XmlDoc.WriteAttributeString("JobType", JobListItem.JobListItemType.Backup)  '0 = Backup
            XmlDoc.WriteAttributeString("TaskUUID", BackupJob.CurrentXenTaskID)
            XmlDoc.WriteAttributeString("StartDate", BackupJob.StartDate)
            XmlDoc.WriteAttributeString("BytesDone", BackupJob.BytesDone)
            XmlDoc.WriteAttributeString("BytesReceived", BackupJob.BytesReceived)
            XmlDoc.WriteAttributeString("SavedBytes", BackupJob.SavedBytes)
            XmlDoc.WriteAttributeString("Type", BackupJob.GetDisplayName)
            ' Status 1 marks a job that is running now; SendJobListPlanned writes 0 for jobs that
            ' are only planned.
            XmlDoc.WriteAttributeString("Status", 1)
            Try
                XmlDoc.WriteStartElement("ServerItem")

                XmlDoc.WriteAttributeString("ID", BackupJob.Server.ID)
                XmlDoc.WriteAttributeString("Name", BackupJob.Server.DisplayName)
                XmlDoc.WriteAttributeString("URL", BackupJob.Server.GetDownloadURI)
                ' Without an open session the Ref attribute is still written, empty, so readers
                ' can rely on it being present.
                If BackupJob.Server.Session Is Nothing Then
                    XmlDoc.WriteAttributeString("Ref", String.Empty)
                Else
                    XmlDoc.WriteAttributeString("Ref", BackupJob.Server.Session.opaque_ref)
                End If
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 16342, "SendJobList_Backup", ex.Message)
            Finally
                XmlDoc.WriteEndElement()
            End Try

            ' Only VM and metadata backups are tied to a single machine, so pool and other backup
            ' types get no VMItem.
            Dim bNeedVMSection As Boolean = False
            Select Case BackupJob.BackupType
                Case XENBackup.eXenBackupType.BackupType_VM, XENBackup.eXenBackupType.BackupType_MetaData
                    bNeedVMSection = True
            End Select

            If bNeedVMSection Then
                Try
                    XmlDoc.WriteStartElement("VMItem")
                    ' Live machine info is preferred because it also carries the opaque reference;
                    ' the fallback writes only the name and UUID from the stored machine data.
                    ' Otherwise the VMItem is closed without attributes.
                    If BackupJob.Machine.MachineInfo Is Nothing = False Then
                        XmlDoc.WriteAttributeString("Name", BackupJob.Machine.MachineInfo.name_label)
                        XmlDoc.WriteAttributeString("UUID", BackupJob.Machine.MachineInfo.uuid)
                        XmlDoc.WriteAttributeString("Ref", BackupJob.Machine.MachineInfo.opaque_ref)
                    ElseIf BackupJob.Machine Is Nothing = False Then
                        XmlDoc.WriteAttributeString("Name", BackupJob.Machine.DisplayName)
                        XmlDoc.WriteAttributeString("UUID", BackupJob.Machine.UUID)
                    End If
                Catch ex As Exception
                    Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 16343, "SendJobList_Backup", ex.Message)
                Finally
                    XmlDoc.WriteEndElement()
                End Try
            End If


            XmlDoc.WriteEndElement()

            bReturn = True
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 16344, "SendJobList_Backup", ex.Message)
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Writes one JobItem for a running restore, following the backup writer's element layout. The
    ''' VM name and UUID come straight from the importer, and TotalBytes is written both as
    ''' TotalBytes and as VMSize.
    ''' </summary>
    Private Shared Function SendJobList_Restore(ByRef XmlDoc As System.Xml.XmlTextWriter, ByRef Instance As Xen.Restore.XENImporter) As Boolean
        Dim bReturn As Boolean = False
        Dim ImportJob As Xen.Restore.XENImporter = Instance

        Try
            ' iStep records which ServerItem attribute was being written, and its number is added
            ' to the logged method name. Example: if GetDownloadURI throws, iStep is already 3, so
            ' the log shows "SendJobList_Restore(#3)".
            Dim iStep As Integer = 0
            XmlDoc.WriteStartElement("JobItem")

            XmlDoc.WriteAttributeString("ID", ImportJob.JobID)
            XmlDoc.WriteAttributeString("TaskGuid", ImportJob.Guid.ToString)
            XmlDoc.WriteAttributeString("TaskID", 0)
            XmlDoc.WriteAttributeString("JobType", JobListItem.JobListItemType.Restore) '1 = Restore
            XmlDoc.WriteAttributeString("TaskUUID", ImportJob.CurrentXenTaskID)
            XmlDoc.WriteAttributeString("StartDate", ImportJob.StartDate)
            XmlDoc.WriteAttributeString("BytesDone", ImportJob.BytesDone)
            XmlDoc.WriteAttributeString("TotalBytes", ImportJob.TotalBytes)
            XmlDoc.WriteAttributeString("SavedBytes", ImportJob.BytesDone)
            XmlDoc.WriteAttributeString("Type", ImportJob.VM_Name)
            XmlDoc.WriteAttributeString("VMSize", ImportJob.TotalBytes)
            XmlDoc.WriteAttributeString("Status", 1)
            Try
                XmlDoc.WriteStartElement("ServerItem")
                iStep = 1
                XmlDoc.WriteAttributeString("ID", ImportJob.Server.ID)
                iStep = 2
                XmlDoc.WriteAttributeString("Name", ImportJob.Server.DisplayName)
                iStep = 3
                XmlDoc.WriteAttributeString("URL", ImportJob.Server.GetDownloadURI)
                iStep = 4
                If ImportJob.Server.Session Is Nothing Then
                    iStep = 5
                    XmlDoc.WriteAttributeString("Ref", String.Empty)
                Else
                    iStep = 6
                    XmlDoc.WriteAttributeString("Ref", String.Empty)
                End If
                iStep = 7
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 16342, "SendJobList_Restore(#" & iStep & ")", ex.Message)
            Finally
                XmlDoc.WriteEndElement()
            End Try

            Try
                XmlDoc.WriteStartElement("VMItem")

                XmlDoc.WriteAttributeString("Name", ImportJob.VM_Name)
                XmlDoc.WriteAttributeString("UUID", ImportJob.VM_UUID)
            Catch ex As Exception
                Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 16343, "SendJobList_Restore", ex.Message)
            Finally
                XmlDoc.WriteEndElement()
            End Try

            XmlDoc.WriteEndElement()
            bReturn = True
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Error, "Service", 16344, "SendJobList_Restore", ex.Message)
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Writes a JobItem for the Jobs row with the given ID. The row is read back from the database
    ''' because planned list items carry no instance. Every row gets Status 0 and takes its
    ''' StartDate from the StartDatum column.
    ''' </summary>
    Private Shared Sub SendJobListPlanned(ByVal XmlDoc As System.Xml.XmlTextWriter, ByVal JobID As Integer)
        Dim strTemp As String = String.Empty
        Dim strAnzeige As String = String.Empty

        Try

            If True Then
                Dim SQLCmd As SQLite.SQLiteCommand
                Dim SQLReader As SQLite.SQLiteDataReader
                Dim iTaskType As Integer

                SQLCmd = New SQLite.SQLiteCommand("SELECT * FROM Jobs WHERE (ID=?)", MainServiceDebug.XenDataTool.Connection)
                ' The backup type stays BackupType_Unkown unless the row has a positive TaskID, in
                ' which case it is looked up from that task.
                iTaskType = XENBackup.eXenBackupType.BackupType_Unkown

                SQLCmd.Parameters.Add("ID", DbType.Int32).Value = JobID
                ' The connection is shared through XenDataTool, so its state is checked rather
                ' than assumed before the reader is executed.
                If MainServiceDebug.XenDataTool.Connection.State <> ConnectionState.Open Then
                    MainServiceDebug.XenDataTool.Connection.Open()
                End If

                SQLReader = SQLCmd.ExecuteReader()
                If SQLReader.HasRows Then
                    Do While SQLReader.Read
                        Try

                            If SQLReader("TaskID") > 0 Then
                                iTaskType = MainServiceDebug.XenDataTool.GetTaskBackupType(SQLReader("TaskID"))
                            End If

                            XmlDoc.WriteStartElement("JobItem")

                            XmlDoc.WriteAttributeString("ID", SQLReader("ID"))
                            XmlDoc.WriteAttributeString("TaskID", SQLReader("TaskID"))
                            XmlDoc.WriteAttributeString("JobType", SQLReader("JobType")) '0 = Backup
                            XmlDoc.WriteAttributeString("StartDate", SQLReader("StartDatum"))
                            XmlDoc.WriteAttributeString("Status", 0)
                            If SQLReader("TaskID") > 0 Then
                                ' The Type label gets a prefix from the task's backup type. For
                                ' example, a VM task with DisplayName "Web01" gives "(VM) -
                                ' Web01". Rows without a task, or of another type, get the bare
                                ' display name.
                                Select Case iTaskType
                                    Case XENBackup.eXenBackupType.BackupType_VM
                                        XmlDoc.WriteAttributeString("Type", "(VM) - " & MainServiceDebug.XenDataTool.CheckNull(SQLReader("DisplayName"), "(unbekannt)"))
                                    Case XENBackup.eXenBackupType.BackupType_MetaData
                                        XmlDoc.WriteAttributeString("Type", "(VM Meta) - " & MainServiceDebug.XenDataTool.CheckNull(SQLReader("DisplayName"), "(unbekannt)"))
                                    Case XENBackup.eXenBackupType.BackupType_Pool
                                        XmlDoc.WriteAttributeString("Type", "(Pool) - " & MainServiceDebug.XenDataTool.CheckNull(SQLReader("DisplayName"), "(unbekannt)"))

                                    Case Else
                                        XmlDoc.WriteAttributeString("Type", MainServiceDebug.XenDataTool.CheckNull(SQLReader("DisplayName"), "(unbekannt)"))
                                End Select
                            Else
                                XmlDoc.WriteAttributeString("Type", MainServiceDebug.XenDataTool.CheckNull(SQLReader("DisplayName"), "(unbekannt)"))
                            End If
                            XmlDoc.WriteAttributeString("Parameters", MainServiceDebug.XenDataTool.CheckNull(SQLReader("Parameters"), String.Empty))

                            Dim srv As Xen.Backup.XENServer
                            srv = MainServiceDebug.XenDataTool.GetServerInfo(SQLReader("ServerID"))

                            ' ServerItem is opened only when the server lookup returned an object,
                            ' and the Finally repeats that test so an end element is written only
                            ' for an element that was actually started.
                            Try
                                If srv Is Nothing = False Then
                                    XmlDoc.WriteStartElement("ServerItem")
                                    XmlDoc.WriteAttributeString("ID", srv.ID)
                                    XmlDoc.WriteAttributeString("Name", srv.DisplayName)
                                    XmlDoc.WriteAttributeString("URL", srv.GetDownloadURI)
                                End If
                            Catch ex As Exception
                            Finally
                                If srv Is Nothing = False Then XmlDoc.WriteEndElement()
                            End Try


                            Dim bNeedVMSection As Boolean = False
                            Select Case iTaskType
                                Case XENBackup.eXenBackupType.BackupType_VM, XENBackup.eXenBackupType.BackupType_MetaData
                                    bNeedVMSection = True
                            End Select

                            If bNeedVMSection Then
                                Try
                                    XmlDoc.WriteStartElement("VMItem")

                                    ' A stored MachineName wins; when the column is DBNull, the
                                    ' name is looked up by MachineID instead.
                                    If IsDBNull(SQLReader("MachineName")) Then
                                        XmlDoc.WriteAttributeString("Name", MainServiceDebug.XenDataTool.GetVMNamebyMachineID(SQLReader("MachineID")))
                                    Else
                                        XmlDoc.WriteAttributeString("Name", SQLReader("MachineName"))
                                    End If
                                    XmlDoc.WriteAttributeString("UUID", SQLReader("UUID"))
                                Catch ex As Exception
                                Finally
                                    XmlDoc.WriteEndElement()
                                End Try
                            End If


                        Catch ex As Exception
                        Finally
                            ' Closes this row's JobItem even when writing its contents failed
                            ' part-way, so the rest of the document stays nested; the error itself
                            ' is discarded.
                            XmlDoc.WriteEndElement()
                        End Try
                    Loop

                End If


                SQLReader.Close()
                SQLCmd.Dispose()
            End If
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Service", 5233, "GetPlannedJobs", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Appends jobs whose JobStatus is JobStatus_New as planned items with no instance. Each item
    ''' keeps its database ID and task ID so that SendJobListPlanned can read the row again later.
    ''' </summary>
    Private Shared Sub GetCurrentJobList_Planned(ByRef CurrentJobList As JobListCollection)
        Dim strTemp As String = String.Empty
        Dim strAnzeige As String = String.Empty

        Try
            Dim SQLCmd As SQLite.SQLiteCommand
            Dim SQLReader As SQLite.SQLiteDataReader

            SQLCmd = New SQLite.SQLiteCommand("SELECT * FROM Jobs WHERE (JobStatus=?)", MainServiceDebug.XenDataTool.Connection)

            SQLCmd.Parameters.Add("JobStatus", DbType.Int32).Value = DataTool.eJobStatus.JobStatus_New
            If MainServiceDebug.XenDataTool.Connection.State <> ConnectionState.Open Then
                MainServiceDebug.XenDataTool.Connection.Open()
            End If

            SQLReader = SQLCmd.ExecuteReader()
            If SQLReader.HasRows Then
                Do While SQLReader.Read
                    ' A row is skipped when its job ID or task ID is already in the list, so a
                    ' planned job that is already running is reported only once. A null TaskID
                    ' becomes 0, which ContainsTaskID never matches, so such rows are compared by
                    ' job ID alone.
                    If CurrentJobList.ContainsJobsID(SQLReader("ID")) = True Or
                       CurrentJobList.ContainsTaskID(MainServiceDebug.XenDataTool.CheckNull(SQLReader("TaskID"), 0)) = True Then
                        Continue Do
                    End If

                    Dim JobListItem As JobListItem
                    JobListItem = New JobListItem(SQLReader("ID"), MainServiceDebug.XenDataTool.CheckNull(SQLReader("TaskID"), 0))
                    JobListItem.StartDate = SQLReader("StartDatum")
                    ' In the table, JobType 0 means a backup and 1 a restore; they are mapped here
                    ' to the planned variants.
                    Select Case SQLReader("JobType")
                        Case 0
                            JobListItem.JobType = Global.Xen.Backup.JobListItem.JobListItemType.PlannedBackup
                        Case 1
                            JobListItem.JobType = Global.Xen.Backup.JobListItem.JobListItemType.PlannedRestore
                    End Select

                    JobListItem.Instance = Nothing
                    CurrentJobList.Add(JobListItem)
                Loop

            End If


            SQLReader.Close()
            SQLCmd.Dispose()
        Catch ex As Exception
            Logging.LogEvent(Logging.enLogState.enLogState_Debug, "Service", 5233, "GetPlannedJobs", ex.Message)
        End Try
    End Sub
End Class
