' Polls a backup service about once a second on a background thread for an XML job list and
' mirrors it in DataGridView1, where each row carries a JobContainerItem in its Tag. UpdateView
' fetches the list and hands it to UpdateView_XML on the UI thread. That method builds a fresh
' item per job, matches it to an existing row by JobID through GetMyOwner, then adds or updates
' the row, and finally removes rows whose JobID was not kept and raises ViewUpdated. UpdateRow
' writes only changed cells, reads live progress from a per-server session, and repaints and
' re-sorts the grid. A mouse-down copies the clicked row into the SelectedItem fields, which the
' context-menu handlers use to cancel a job, start it early or edit its task.
Imports System.Threading
Imports Xen.Backup

Public Class JobListControl

    ''' <summary>
    ''' Holds one job from a single poll: UpdateData fills the fields from a JobItem element, and
    ''' the text for the Dauer and Info columns is computed from them against the current time. A
    ''' new instance is built on every poll and replaces the row's Tag.
    ''' </summary>
    Private Class JobContainerItem

        Friend JobID As Integer
        Friend JobType As Xen.Backup.eJobTypes
        Friend TaskID As Integer
        Friend TaskGuid As String
        Friend TaskUUID As String
        Friend Parameters As String
        Friend StartDate As DateTime
        Friend BytesDone As Long
        ''' <summary>
        ''' A value of -1 means the size was not reported. GetDauerInfo estimates remaining time
        ''' only when TotalBytes is above zero, and UpdateRow asks the session for VMSize, and
        ''' copies it into TotalBytes, whenever VMSize is zero or less.
        ''' </summary>
        Friend TotalBytes As Long = -1
        Friend SavedBytes As Long = -1
        Friend ServerID As Integer
        Friend ServerName As String
        Friend ServerURL As String
        Friend ServerRef As String
        Friend VMName As String
        Friend VMUUID As String
        Friend VMSize As Long = -1

        Private DauerLabel As New DevComponents.DotNetBar.LabelItem
        Private InfoLabel As New DevComponents.DotNetBar.LabelItem

        ''' <summary>
        ''' Stays True when the element has no Status attribute; UpdateData sets it from Status,
        ''' where only the value 1 counts as running.
        ''' </summary>
        Friend Running As Boolean = True
        Friend BackupType As String = String.Empty

        ''' <summary>
        ''' Set on every poll by comparing JobID with SelectedItemJobID, so the selection follows
        ''' the job rather than the row object.
        ''' </summary>
        Friend _Selected As Boolean = False

        Public Property Selected() As Boolean
            Get
                Return _Selected
            End Get
            Set(ByVal value As Boolean)
                _Selected = value
            End Set
        End Property

        ''' <summary>
        ''' Span from now until StartDate. For a start 90 minutes ahead this gives "01:30:00". Once
        ''' StartDate has passed, the span is negative and DisplaySpan returns "00:00:00", which
        ''' UpdateRow uses to switch the progress cell to running.
        ''' </summary>
        Friend Function RemainingTime() As String
            Dim RemainTimeSpan As New TimeSpan(StartDate.Ticks - Now.Ticks)
            Dim sRemainingTime As String = DisplaySpan(RemainTimeSpan)

            Return sRemainingTime
        End Function

        ''' <summary>
        ''' Only a JobItem element is read: its attributes first, then its ServerItem and VMItem
        ''' child elements. Unknown attributes are skipped and unknown element names go to debug
        ''' output. A malformed number or date makes the conversion throw; the exception leaves
        ''' UpdateView_XML and is caught in UpdateView, so the rest of that poll is not processed.
        ''' </summary>
        Public Sub UpdateData(ByVal Job As Xml.XmlElement)
            Select Case Job.Name
                Case "JobItem"
                    For Each Attrib As Xml.XmlAttribute In Job.Attributes
                        Select Case Attrib.Name
                            Case "ID"
                                JobID = CInt(Attrib.Value)
                            Case "Status"
                                ' Any Status other than 1 marks the job as planned or waiting.
                                Running = CInt(Attrib.Value) = 1
                            Case "Type"
                                BackupType = Attrib.Value
                            Case "JobType"
                                JobType = CInt(Attrib.Value)
                            Case "Parameters"
                                Parameters = Attrib.Value
                            Case "TaskGuid"
                                TaskGuid = Attrib.Value
                            Case "TaskID"
                                TaskID = CInt(Attrib.Value)
                            Case "TaskUUID"
                                TaskUUID = Attrib.Value
                            Case "StartDate"
                                StartDate = CDate(Attrib.Value)
                            Case "BytesDone"
                                BytesDone = CLng(Attrib.Value)
                            Case "TotalBytes"
                                TotalBytes = CLng(Attrib.Value)
                            Case "VMSize"
                                VMSize = CLng(Attrib.Value)
                            Case "SavedBytes"
                                SavedBytes = CLng(Attrib.Value)
                        End Select
                    Next
                    ' Only element children are read; the NodeType check passes over text and
                    ' comment nodes.
                    If Job.HasChildNodes Then
                        For Each SubJob As Xml.XmlNode In Job.ChildNodes
                            Select Case SubJob.NodeType
                                Case Xml.XmlNodeType.Element
                                    Select Case SubJob.Name
                                        Case "ServerItem"
                                            For Each Attrib As Xml.XmlAttribute In SubJob.Attributes
                                                Select Case Attrib.Name
                                                    Case "ID"
                                                        ServerID = CInt(Attrib.Value)
                                                    Case "Name"
                                                        ServerName = Attrib.Value
                                                    Case "URL"
                                                        ServerURL = Attrib.Value
                                                    Case "Ref"
                                                        ServerRef = Attrib.Value
                                                End Select
                                            Next
                                        Case "VMItem"
                                            For Each Attrib As Xml.XmlAttribute In SubJob.Attributes
                                                Select Case Attrib.Name
                                                    Case "Name"
                                                        VMName = Attrib.Value
                                                    Case "UUID"
                                                        VMUUID = Attrib.Value
                                                End Select
                                            Next
                                        Case Else
                                            Debug.Print(SubJob.Name)
                                    End Select
                            End Select
                        Next
                    End If
                Case Else
                    Debug.Print(Job.Name)
            End Select
        End Sub
        ''' <summary>
        ''' Formats the absolute hours, minutes and seconds as hh:mm:ss and puts whole days in front
        ''' with "T ". For example, 1 day 2 h 3 min 4 s gives "1T 02:03:04". Any negative span gives
        ''' "00:00:00", so a start time that has passed never shows a minus sign.
        ''' </summary>
        Friend Function DisplaySpan(ByVal TSpan As TimeSpan) As String
            Dim sTime As String = String.Empty

            Dim Hour As Integer = TSpan.Duration.Hours
            Dim Min As Integer = TSpan.Duration.Minutes
            Dim Sec As Integer = TSpan.Duration.Seconds
            If TSpan.Ticks >= 0 Then
                If TSpan.Duration.Days > 0 Then
                    sTime &= TSpan.Duration.Days & "T "
                End If

                If TSpan.Ticks = 0 Then
                    sTime &= "00:00:00"
                Else
                    sTime &= Format(Hour, "#00") & ":" & Format(Min, "#00") & ":" & Format(Sec, "#00")
                End If
            Else
                sTime = "00:00:00"
            End If

            Return sTime
        End Function
        ''' <summary>
        ''' A running job gets size, compression and speed text that depends on its job type, and a
        ''' job type not listed here gets an empty string. A job that is not running gets start text
        ''' instead.
        ''' </summary>
        Public Function GetInfoText() As String
            If Me.Running Then
                Dim InfoText As String = String.Empty
                Select Case CType(JobType, Xen.Backup.eJobTypes)
                    Case Xen.Backup.eJobTypes.Backup
                        ' SavedBytes is the size written so far and BytesDone the amount
                        ' processed. The rate is 100 minus the whole percent of saved over done;
                        ' for example, 400 MB saved from 1000 MB done gives 100 - 40 = 60%.
                        InfoText &= "Dateigröße: " & DisplayTool.ConvertBytes(SavedBytes)
                        If VMSize > 0 Then
                            InfoText &= " von " & DisplayTool.ConvertBytes(VMSize)
                        End If
                        If BytesDone <> SavedBytes Then
                            If SavedBytes > 0 Then
                                InfoText &= " (Kompressionsrate: " & (100 - Int(SavedBytes / BytesDone * 100)) & "%)"
                            End If
                        End If
                        ' Speed appears only after 5 MiB (5,242,880 bytes) are done. It is the
                        ' bytes done divided by the seconds since StartDate, so 600 MiB after 120
                        ' s shows 5 MiB/s.
                        If BytesDone >= 5 * 1024 * 1024 Then
                            Dim NowTicks As DateTime = Now
                            Dim RemainTime As New TimeSpan(NowTicks.Ticks - StartDate.Ticks)
                            InfoText &= " bei " & DisplayTool.ConvertBytes(CLng(BytesDone / RemainTime.TotalSeconds)) & "/s "
                        End If
                    ' A restore shows the bytes done against the machine size and the same speed
                    ' rule as a backup, with no compression rate.
                    Case Xen.Backup.eJobTypes.Restore
                        InfoText = DisplayTool.ConvertBytes(BytesDone)
                        If VMSize > 0 Then
                            InfoText &= " von " & DisplayTool.ConvertBytes(VMSize)
                        End If
                        If BytesDone >= 5 * 1024 * 1024 Then
                            Dim NowTicks As DateTime = Now
                            Dim RemainTime As New TimeSpan(NowTicks.Ticks - StartDate.Ticks)
                            InfoText &= " bei " & DisplayTool.ConvertBytes(CLng(BytesDone / RemainTime.TotalSeconds)) & "/s "
                        End If
                    Case Xen.Backup.eJobTypes.Move
                        ' Compression is shown only when both counts are positive and differ;
                        ' otherwise only the size is shown.
                        If BytesDone = SavedBytes OrElse SavedBytes <= 0 OrElse BytesDone <= 0 Then
                            InfoText &= "Dateigröße: " & DisplayTool.ConvertBytes(SavedBytes)
                        Else
                            InfoText &= "Dateigröße: " & DisplayTool.ConvertBytes(SavedBytes) & " (Kompressionsrate: " & (100 - Int(SavedBytes / BytesDone * 100)) & " %)"
                        End If

                End Select
                Return InfoText
            Else
                ' A real start date (year after 1900) that lies in the past means the job is due
                ' but not yet running. A date in the future, or an unset DateTime whose year is 1,
                ' gets the formatted date and time instead.
                If Me.StartDate.Year > 1900 AndAlso StartDate < Now Then
                    Return "Startet..."
                Else
                    Return "Startet am " & Format(StartDate, "short date") & " um " & Format(StartDate, "short time") & " Uhr"
                End If
            End If
        End Function
        ''' <summary>
        ''' The elapsed time is written as hh:mm:ss with days folded into the hours, so 1 day 3 h
        ''' reads 27. A remaining-time estimate comes from the average rate so far. Progress is the
        ''' cell's percent, or -1 when the row has no progress cell, and is used only to pick a
        ''' status phrase when there is no estimate.
        ''' </summary>
        Public Function GetDauerInfo(ByVal Progress As Decimal) As String
            Dim DauerSpan As TimeSpan = New TimeSpan(Now.Ticks - StartDate.Ticks)
            Dim BackupDuration As New TimeSpan(0)

            Dim DurH As Integer = DauerSpan.Hours
            If DauerSpan.Days > 0 Then
                DurH = DurH + (DauerSpan.Days * 24)
            End If
            Dim DurM As Integer = DauerSpan.Minutes
            Dim DurS As Integer = DauerSpan.Seconds

            ' The estimate needs a known total. The rate is the bytes done per elapsed minute, and
            ' the remaining minutes are the bytes still left divided by that rate.
            If TotalBytes > 0 Then
                Dim dBytesPerMin As Decimal = CDec(BytesDone / DauerSpan.TotalMinutes)
                If dBytesPerMin > Decimal.Zero Then
                    Dim dTotalMins As Decimal = CDec(TotalBytes - BytesDone) / dBytesPerMin
                    ' Keeps only the fraction of a minute and turns it into seconds. Example: 650
                    ' MB left at 40 MB per minute gives 16.25 minutes, so 15 seconds and an
                    ' estimate of 00:16:15. When no time is left, BackupDuration stays
                    ' at zero and the text below is used instead.
                    Dim dTotalSeconds As Decimal = (Math.Round(dTotalMins, 2) - Fix(Math.Round(dTotalMins, 2))) * 60
                    ' When BytesDone has reached or passed TotalBytes, the remaining minutes are
                    ' zero or negative and no estimate is made.
                    If dTotalMins > Decimal.Zero Then
                        ' Minutes over 59 roll into hours in the TimeSpan, so 125.50 minutes
                        ' become 02:05:30. Days are folded back into hours below.
                        BackupDuration = New TimeSpan(0, CInt(Fix(Math.Round(dTotalMins, 2))), CInt(dTotalSeconds))
                    End If

                End If
            End If
            Dim sInfo As String
            If Running Then
                sInfo = Format(DurH, "#00") & ":" & Format(DurM, "#00") & ":" & Format(DurS, "#00")
                If BackupDuration.Ticks > 0 Then
                    Dim BackupDurationAbs As TimeSpan = BackupDuration.Duration
                    Dim BackupDurH As Integer = BackupDurationAbs.Hours
                    If BackupDurationAbs.Days > 0 Then
                        BackupDurH = BackupDurH + (BackupDurationAbs.Days * 24)
                    End If
                    Dim BackupDurM As Integer = BackupDurationAbs.Minutes
                    Dim BackupDurS As Integer = BackupDurationAbs.Seconds
                    sInfo &= " (noch " & Format(BackupDurH, "#00") & ":" & Format(BackupDurM, "#00") & ":" & Format(BackupDurS, "#00") & ")"
                Else
                    ' Reached only without an estimate. A Progress of -1 or up to 1 percent shows
                    ' the calculating text. Values between 1 and 40 show zero remaining time.
                    If Progress >= 40 Then
                        'Wenn über 40% kann es sein das es noch'n paar Minuten dauert bis das Ziel wieder 
                        ' reagiert, wenn es z.B. ein CIFS Share ist.
                        sInfo &= " (Abschließen...)"
                    ElseIf Progress <= 1 Then
                        sInfo &= " (berechne Dauer...)"
                    Else
                        sInfo &= " (noch 00:00:00)"
                    End If
                End If
                Return sInfo
            Else
                ' Uses the same date test as GetInfoText: a start date that has passed without the
                ' job running means it waits for the server, and anything else counts as planned.
                If Me.StartDate.Year > 1900 AndAlso StartDate < Now Then
                    Return "Warte auf XenServer..."
                Else
                    Return "Geplant"
                End If
            End If

        End Function

    End Class

    ''' <summary>
    ''' Raised after each processed job list. A running job counts only when it has a non-empty
    ''' TaskGuid, and a planned job only when its JobID is positive.
    ''' </summary>
    Public Event ViewUpdated(ByVal RunningTasks As Integer, ByVal PlannedTasks As Integer)
    ''' <summary>
    ''' The polling thread. It is a background thread, so it does not keep the process alive on
    ''' exit.
    ''' </summary>
    Private UpdateThread As Thread

    ''' <summary>
    ''' Raised by the task-properties menu with the selected row's TaskID.
    ''' </summary>
    Public Event EditTask(ByVal ID As Integer)

    ''' <summary>
    ''' The controller is created on the new thread inside UpdateView, so nothing is fetched before
    ''' this is called.
    ''' </summary>
    Public Sub StartUpdate()
        UpdateThread = New Thread(AddressOf UpdateView)
        UpdateThread.IsBackground = True
        UpdateThread.Start()
    End Sub

    ''' <summary>
    ''' Aborts the polling loop first and then disconnects and clears the controller. Any exception
    ''' from the disconnect is ignored.
    ''' </summary>
    Public Sub StopUpdate()
        If UpdateThread IsNot Nothing Then
            UpdateThread.Abort()
            UpdateThread = Nothing
        End If
        Try
            If ServiceControl IsNot Nothing Then
                ServiceControl.Disconnect()
                ServiceControl = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates the controller and reconnects it whenever it is not connected. When it stays
    ''' unconnected while running in the IDE, the loop ends. Only text that starts with an XML
    ''' declaration is passed on, so other replies leave the grid as it was, and any exception is
    ''' swallowed so that polling continues.
    ''' </summary>
    Private Sub UpdateView()
        ServiceControl = New XenBackupController(False)
        Do While True
            If ServiceControl IsNot Nothing Then
                If Not ServiceControl.IsConnected Then
                    ServiceControl.EnsureConnected()
                    If Not ServiceControl.IsConnected AndAlso DisplayTool.InIDE Then
                        Return
                    End If
                End If

                Try
                    Dim XMLData As String = String.Empty
                    XMLData = ServiceControl.GetJobList
                    ' The UI grid may only be changed on its own thread, so the parse is
                    ' marshalled with Invoke when called from the polling thread. Invoke waits, so
                    ' an exception thrown there lands in the Catch below.
                    If XMLData.StartsWith("<?xml") Then
                        If Me.InvokeRequired Then
                            Dim dlg As New UpdateViewDelegate(AddressOf UpdateView_XML)
                            Me.Invoke(dlg, XMLData)
                        Else
                            UpdateView_XML(XMLData)
                        End If
                    End If
                Catch ex As Exception
                End Try
            Else
                ' Reached when the controller has been cleared, as StopUpdate does, while the loop
                ' is still running; the text goes to the UI thread the same way as a job list.
                Dim sData As String = "ERR"
                If Me.InvokeRequired Then
                    Dim dlg As New UpdateViewDelegate(AddressOf UpdateView_XML)
                    Me.Invoke(dlg, sData)
                Else
                    UpdateView_XML(sData)
                End If
            End If

            ' A pause of 980 ms plus the fetch time gives roughly one poll per second.
            Thread.Sleep(980)
        Loop
    End Sub
    Private Delegate Sub dglShowGrid(ByVal Value As Boolean)
    ''' <summary>
    ''' Calls itself again through Invoke when used off the grid's thread, so visibility is always
    ''' set on the UI thread.
    ''' </summary>
    Private Sub ShowGrid(ByVal Value As Boolean)
        If DataGridView1.InvokeRequired Then
            Dim dgl As New dglShowGrid(AddressOf ShowGrid)
            DataGridView1.Invoke(dgl, Value)
        Else
            DataGridView1.Visible = Value
        End If
    End Sub

    Private Delegate Sub UpdateViewDelegate(ByVal XMLDocument As String)
    ''' <summary>
    ''' Both counters are reset and recounted on each parse and then passed with ViewUpdated.
    ''' </summary>
    Private _RunningTasks As Integer
    Private _PlannedTasks As Integer
    ''' <summary>
    ''' Returns without changes for empty text or text that fails to parse. Otherwise it reconciles
    ''' the grid with the JobList element: each job row is added or updated, and afterwards every
    ''' tagged row whose JobID was not collected in JobIDs is removed.
    ''' </summary>
    Private Sub UpdateView_XML(ByVal XMLData As String)
        Dim RunningTaskIDs As New List(Of String)
        Dim JobIDs As New List(Of Integer)
        If XMLData.Length = 0 Then
            Return
        End If
        Dim XMLDoc As New Xml.XmlDocument
        Try
            XMLDoc.LoadXml(XMLData)
        Catch ex As Exception
            Return
        End Try
        Dim Table As New DataTable
        Table.Columns.Add("Typ", GetType(String))
        Table.Columns.Add("Server", GetType(String))
        Table.Columns.Add("Was", GetType(String))
        Table.Columns.Add("Fortschritt", GetType(String))
        Table.Columns.Add("Dauer", GetType(String))
        Table.Columns.Add("Info", GetType(String))
        _RunningTasks = 0
        _PlannedTasks = 0
        If XMLData.Length <= 3 Then
            'Keine Daten
            If DataGridView1.Rows.Count > 0 Then
                DataGridView1.Rows.Clear()
            End If
            If ServiceControl Is Nothing Then
                DataGridView1.Visible = False
            ElseIf Not DataGridView1.Visible Then
                DataGridView1.Visible = True
            End If
        Else
            ' Daten!
            If Not DataGridView1.Visible Then
                DataGridView1.Visible = True
            End If
            ' Rebuilt on every poll with the TaskIDs of the running jobs that have a positive
            ' TaskID.
            MainApp.RunningTasks.Clear()
            With XMLDoc
                For Each xNode As Xml.XmlNode In XMLDoc.ChildNodes
                    Select Case xNode.NodeType
                        Case Xml.XmlNodeType.Element
                            Select Case xNode.Name
                                Case "JobList"

                                    ' Each child of JobList is cast to XmlElement, so the children
                                    ' must be elements; a comment node here throws and ends this
                                    ' poll's update.
                                    For Each Job As Xml.XmlElement In xNode.ChildNodes
                                        Dim ItemJob As New JobContainerItem

                                        ItemJob.UpdateData(Job)
                                        ' Restores the selection flag for the job last clicked,
                                        ' even though the item object is new on every poll.
                                        ItemJob.Selected = ItemJob.JobID = SelectedItemJobID
                                        If Not ItemJob Is Nothing Then
                                            If ItemJob.TaskID > 0 And ItemJob.Running Then
                                                MainApp.RunningTasks.Add(ItemJob.TaskID)
                                            End If

                                            ' Rows are found by JobID. A job without a matching
                                            ' row gets a new row, and an existing row is updated
                                            ' in place so that its progress cell keeps its value.
                                            Dim MyOwner As DataGridViewRow = GetMyOwner(ItemJob)
                                            If MyOwner Is Nothing Then
                                                AddRow(ItemJob)
                                            Else
                                                UpdateRow(MyOwner, ItemJob)
                                            End If
                                            ' Only JobIDs added here survive the removal pass
                                            ' below. A running job needs a non-empty TaskGuid and
                                            ' a positive JobID, and a planned job needs a positive
                                            ' JobID. A row for any other job is added or updated
                                            ' above and then removed again in the same pass.
                                            If ItemJob.Running And ItemJob.TaskGuid <> String.Empty Then
                                                RunningTaskIDs.Add(ItemJob.TaskGuid)
                                                If ItemJob.JobID > 0 Then JobIDs.Add(ItemJob.JobID)
                                                _RunningTasks += 1
                                            ElseIf ItemJob.JobID > 0 And Not ItemJob.Running Then
                                                JobIDs.Add(ItemJob.JobID)
                                                _PlannedTasks += 1
                                            End If
                                        End If
                                    Next
                            End Select
                    End Select
                Next
                ' Alle nicht mehr vorhandenen aus dem DataGrid löschen
                Dim RowPos As Integer = DataGridView1.Rows.Count - 1
                ' The loop walks backwards, so removing a row does not shift the indexes still to
                ' be visited. Rows whose Tag is not a JobContainerItem are kept.
                Do While RowPos >= 0
                    Dim dgRow As DataGridViewRow = DataGridView1.Rows(RowPos)
                    Dim DataRow As JobContainerItem = TryCast(dgRow.Tag, JobContainerItem)
                    If DataRow IsNot Nothing Then
                        If Not JobIDs.Contains(DataRow.JobID) Then
                            DataGridView1.Rows.Remove(dgRow)
                        End If
                    End If
                    RowPos -= 1
                Loop
                ' Runs on the UI thread, because this method is reached through Invoke.
                RaiseEvent ViewUpdated(_RunningTasks, _PlannedTasks)
            End With
        End If

    End Sub
    ''' <summary>
    ''' Adds an empty row and registers one session per ServerID the first time that server appears.
    ''' It tags the row and then fills it through UpdateRow, so new and existing rows are filled the
    ''' same way.
    ''' </summary>
    Private Sub AddRow(ByVal Item As JobContainerItem)
        Dim NewRowIndex As Integer = DataGridView1.Rows.Add
        If Not Sessions.ContainsServerID(Item.ServerID) Then
            Sessions.Add(New SessionItem(Item.ServerID))
        End If

        With DataGridView1.Rows(NewRowIndex)
            .Tag = Item
        End With
        UpdateRow(DataGridView1.Rows(NewRowIndex), Item)

    End Sub
    ''' <summary>
    ''' Each cell is compared with its new value and written only when it differs, and DirtyView
    ''' records whether anything changed. Column names used as keys here must match the ones added
    ''' in New.
    ''' </summary>
    Private Sub UpdateRow(ByVal Row As DataGridViewRow, ByVal Item As JobContainerItem)
        Dim DirtyView As Boolean = False
        With Row
            Select Case CType(Item.JobType, Xen.Backup.eJobTypes)
                Case Xen.Backup.eJobTypes.Backup
                    If (.Cells("Typ").Value = "Backup") = False Then
                        .Cells("Typ").Value = "Backup"
                        DirtyView = True
                    End If
                Case Xen.Backup.eJobTypes.Move
                    If (.Cells("Typ").Value = "Verschieben") = False Then
                        .Cells("Typ").Value = "Verschieben"
                        DirtyView = True
                    End If
                Case Xen.Backup.eJobTypes.Restore
                    If (.Cells("Typ").Value = "Restore") = False Then
                        .Cells("Typ").Value = "Restore"
                        DirtyView = True
                    End If
            End Select

            If (.Cells("Server").Value = Item.ServerName) = False Then
                .Cells("Server").Value = Item.ServerName
                DirtyView = True
            End If
            If (.Cells("Was").Value = Item.BackupType) = False Then
                .Cells("Was").Value = Item.BackupType
                DirtyView = True
            End If

            ' Null when the cell is not a progress cell. Then the progress steps are skipped and
            ' Dauer is computed with -1.
            Dim pcProgress As DataGridViewProgressCell = TryCast(.Cells("Fortschritt"), DataGridViewProgressCell)

            If Item.Running Then
                Dim NewProgress As Decimal

                .DefaultCellStyle.ForeColor = Color.Green

                If pcProgress IsNot Nothing Then
                    ' The sort value is StartDate minus now: negative for a job whose start has
                    ' passed, and positive for one still ahead.
                    pcProgress.ValueSort = New TimeSpan(Item.StartDate.Ticks - Now.Ticks)
                    If pcProgress.NotRunningText <> String.Empty Then
                        pcProgress.NotRunningText = String.Empty
                        DirtyView = True
                    End If

                    If pcProgress.Running = False Then
                        pcProgress.Running = True
                        DirtyView = True
                    End If

                    ' Live progress is read only for a server that has a session and a job with a
                    ' TaskUUID. A failed login is ignored and the progress query is made anyway.
                    If Sessions.ContainsServerID(Item.ServerID) Then
                        If Item.TaskUUID <> String.Empty Then
                            Dim Session As SessionItem = Sessions.ItemByServerID(Item.ServerID)
                            If Not Session.loggedin Then
                                Try
                                    Session.Server.Login()
                                Catch ex As Exception

                                End Try
                            End If

                            NewProgress = Session.TaskProgress(Item.TaskUUID, Item.VMUUID)

                            ' A value of -1 from the session returns at once. Dauer, Info, the
                            ' repaint and the Tag then keep their values from the previous poll.
                            If NewProgress = -1 Then
                                Return
                            End If

                            ' The shown progress only grows; a lower reading is ignored.
                            If NewProgress > pcProgress.ValueDec Then
                                pcProgress.ValueDec = NewProgress
                                pcProgress.Value = pcProgress.ValueDec
                            End If
                            ' Also copies the size into TotalBytes, so GetDauerInfo can make an
                            ' estimate for this item.
                            If Item.VMSize <= 0 Then
                                Item.VMSize = Session.HostVirtualSize(Item.TaskUUID)
                                Item.TotalBytes = Item.VMSize
                            End If
                        End If
                    End If
                End If
            Else
                .DefaultCellStyle.ForeColor = SystemColors.WindowText
                If pcProgress IsNot Nothing Then
                    pcProgress.ValueSort = New TimeSpan(Item.StartDate.Ticks - Now.Ticks)
                    ' A planned row shows its countdown. When the countdown reaches "00:00:00",
                    ' meaning the start has passed but the job is not yet reported running, the
                    ' cell switches to its running display with a value of 0.
                    If (pcProgress.NotRunningText = Item.RemainingTime) = False Then
                        pcProgress.NotRunningText = Item.RemainingTime
                        DirtyView = True
                    End If
                    If pcProgress.NotRunningText = "00:00:00" Then
                        If pcProgress.Running = False Then
                            pcProgress.Running = True
                            DirtyView = True
                        End If
                    Else
                        If pcProgress.Running Then
                            pcProgress.Running = False
                            DirtyView = True
                        End If
                    End If
                    pcProgress.Value = 0
                End If
            End If

            If pcProgress IsNot Nothing Then
                ' Passes the cell's current percent, so GetDauerInfo can choose a status phrase
                ' when it has no estimate.
                If (.Cells("Dauer").Value = Item.GetDauerInfo(pcProgress.ValueDec)) = False Then
                    .Cells("Dauer").Value = Item.GetDauerInfo(pcProgress.ValueDec)
                    DirtyView = True
                End If
            Else
                If (.Cells("Dauer").Value = Item.GetDauerInfo(-1)) = False Then
                    .Cells("Dauer").Value = Item.GetDauerInfo(-1)
                    DirtyView = True
                End If
            End If
            If (.Cells("Info").Value = Item.GetInfoText) = False Then
                .Cells("Info").Value = Item.GetInfoText
                DirtyView = True
            End If

            ' Repainting and re-sorting happen only when a value changed. ResumeLayout runs in
            ' Finally, so layout is resumed even when the invalidation throws.
            If DirtyView Then
                Try
                    DataGridView1.SuspendLayout()
                    DataGridView1.InvalidateRow(Row.Index)
                Catch ex As Exception

                Finally
                    DataGridView1.ResumeLayout()
                End Try
                ' Changed cell values do not re-sort the grid by themselves, so the current column
                ' and direction are applied again. Mono sorts without SortCompare and fails on the
                ' progress cells; the rows then keep their order.
                If DataGridView1.SortedColumn IsNot Nothing Then
                    Try
                        Select Case DataGridView1.SortOrder
                            Case SortOrder.Ascending
                                DataGridView1.Sort(DataGridView1.SortedColumn, System.ComponentModel.ListSortDirection.Ascending)
                            Case SortOrder.Descending
                                DataGridView1.Sort(DataGridView1.SortedColumn, System.ComponentModel.ListSortDirection.Descending)
                        End Select
                    Catch ex As InvalidOperationException
                    End Try
                End If

            End If

            ' Replaces the Tag with the newest item, so the removal pass and MouseDown see this
            ' poll's data.
            .Tag = Item
        End With

    End Sub

    ''' <summary>
    ''' Linear search that returns the first row with the same JobID, or Nothing. The DirectCast
    ''' requires every Tag to be a JobContainerItem or Nothing.
    ''' </summary>
    Private Function GetMyOwner(ByVal JobContainerItem As JobContainerItem) As DataGridViewRow

        For Each Row As DataGridViewRow In DataGridView1.Rows
            Dim RowItem As JobContainerItem = DirectCast(Row.Tag, JobContainerItem)
            If RowItem IsNot Nothing Then
                If RowItem.JobID = JobContainerItem.JobID Then
                    Return Row
                End If
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' A copy of the row last clicked, set in DataGridView1_MouseDown and read by the menu
    ''' handlers. A JobID of 0 means no row has been clicked yet. The values stay after the row
    ''' disappears from the grid.
    ''' </summary>
    Private SelectedItemJobID As Integer = 0
    Private SelectedItemRunning As Boolean = False
    Private SelectedItemVMName As String = String.Empty
    Private SelectedItemServerName As String = String.Empty
    Private SelectedItemServerID As Integer = 0
    Private SelectedItemTaskID As Integer = 0
    Private SelectedItemTaskGUID As String
    Private SelectedItemTaskUUID As String

    ''' <summary>
    ''' After the user confirms, a separate controller is opened for this call only. For a running
    ''' job, the stored progress is deleted only when CancelJob2 returns True; for a job that is not
    ''' running, it is deleted whatever CancelJob2 returns. Disconnect runs in Finally. When no
    ''' connection is made, nothing happens, and errors are shown in a message box.
    ''' </summary>
    Private Sub btnCancelThreadSocket_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelThreadSocket.Click
        If SelectedItemJobID > 0 Then
            If MsgBox("Möchten Sie die gewählte Aufgabe abbrechen?" & vbCrLf & vbCrLf & "Server: " & SelectedItemServerName & vbCrLf & "Maschine: " & SelectedItemVMName, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                Try
                    Dim ServiceControl As New XenBackupController(True)
                    If ServiceControl.IsConnected Then
                        Try
                            If SelectedItemRunning Then
                                If ServiceControl.CancelJob2(SelectedItemServerID, SelectedItemTaskGUID, SelectedItemTaskUUID, SelectedItemJobID) Then
                                    MainApp.XenDataTool.DeleteJobProgressByJobID(SelectedItemJobID)
                                End If
                            Else
                                ServiceControl.CancelJob2(SelectedItemServerID, SelectedItemTaskGUID, SelectedItemTaskUUID, SelectedItemJobID)
                                MainApp.XenDataTool.DeleteJobProgressByJobID(SelectedItemJobID)
                            End If
                        Finally
                            ServiceControl.Disconnect()
                        End Try
                    End If
                    ServiceControl = Nothing
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a row with a positive TaskID can be edited.
    ''' </summary>
    Private Sub btnTaskProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTaskProperties.Click
        If SelectedItemTaskID > 0 Then
            RaiseEvent EditTask(SelectedItemTaskID)
        End If
    End Sub

    ''' <summary>
    ''' Only for a job that is not running: the start date is moved to one minute before now. Errors
    ''' are ignored.
    ''' </summary>
    Private Sub btnStartNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartNow.Click
        If SelectedItemJobID > 0 Then
            If SelectedItemRunning = False Then
                Try
                    MainApp.XenDataTool.SetJobStartDate(SelectedItemJobID, Now.AddMinutes(-1))
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same steps as btnStartNow_Click; the mouse-down handler shows this button for restore rows
    ''' that are not running.
    ''' </summary>
    Private Sub ButtonItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem1.Click
        If SelectedItemJobID > 0 Then
            If SelectedItemRunning = False Then
                Try
                    MainApp.XenDataTool.SetJobStartDate(SelectedItemJobID, Now.AddMinutes(-1))
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same steps as btnCancelThreadSocket_Click; the mouse-down handler shows this button for
    ''' restore rows.
    ''' </summary>
    Private Sub ButtonItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem2.Click
        If SelectedItemJobID > 0 Then
            If MsgBox("Möchten Sie die gewählte Aufgabe abbrechen?" & vbCrLf & vbCrLf & "Server: " & SelectedItemServerName & vbCrLf & "Maschine: " & SelectedItemVMName, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                Try
                    Dim ServiceControl As New XenBackupController(True)
                    If ServiceControl.IsConnected Then
                        Try
                            If SelectedItemRunning Then
                                If ServiceControl.CancelJob2(SelectedItemServerID, SelectedItemTaskGUID, SelectedItemTaskUUID, SelectedItemJobID) Then
                                    MainApp.XenDataTool.DeleteJobProgressByJobID(SelectedItemJobID)
                                End If
                            Else
                                ServiceControl.CancelJob2(SelectedItemServerID, SelectedItemTaskGUID, SelectedItemTaskUUID, SelectedItemJobID)
                                MainApp.XenDataTool.DeleteJobProgressByJobID(SelectedItemJobID)
                            End If
                        Finally
                            ServiceControl.Disconnect()
                        End Try
                    End If
                    ServiceControl = Nothing
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves each column's width under its name. Changes made while the control is not visible,
    ''' such as the widths set in New, are not saved.
    ''' </summary>
    Private Sub DataGridView1_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DataGridView1.ColumnWidthChanged
        If Not Me.Visible Then
            Exit Sub
        End If


        Select Case e.Column.Name
            Case "Typ"
                XENBackupSettings.ColumnTypeWidth = e.Column.Width
            Case "Server"
                XENBackupSettings.ColumnServerWidth = e.Column.Width
            Case "Was"
                XENBackupSettings.ColumnMachineWidth = e.Column.Width
            Case "Fortschritt"
                XENBackupSettings.ColumnProgressWidth = e.Column.Width
            Case "Dauer"
                XENBackupSettings.ColumnDurationWidth = e.Column.Width
            Case "Info"
                XENBackupSettings.ColumnInfoWidth = e.Column.Width
        End Select
    End Sub

    ''' <summary>
    ''' Clicks outside a tagged row are ignored. A click on a row selects it, copies its data into
    ''' the SelectedItem fields and, on a right click, opens the menu for backup or restore jobs.
    ''' Move jobs get no menu.
    ''' </summary>
    Private Sub DataGridView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseDown
        Dim HitInfo As DataGridView.HitTestInfo = DataGridView1.HitTest(e.X, e.Y)

        If HitInfo.RowIndex > -1 Then
            Dim rowitem As JobContainerItem = TryCast(DataGridView1.Rows(HitInfo.RowIndex).Tag, JobContainerItem)

            If rowitem IsNot Nothing Then
                DataGridView1.Rows(HitInfo.RowIndex).Selected = True
                If HitInfo.ColumnIndex > -1 Then
                    DataGridView1.CurrentCell = DataGridView1.Rows(HitInfo.RowIndex).Cells(HitInfo.ColumnIndex)
                End If

            SelectedItemJobID = rowitem.JobID
            SelectedItemRunning = rowitem.Running
            SelectedItemVMName = rowitem.VMName
            SelectedItemServerName = rowitem.ServerName
            SelectedItemTaskID = rowitem.TaskID
            SelectedItemServerID = rowitem.ServerID
            SelectedItemTaskGUID = rowitem.TaskGuid
            SelectedItemTaskUUID = rowitem.TaskUUID

            Select Case e.Button
                Case Windows.Forms.MouseButtons.Right
                    If HitInfo.RowIndex > -1 Then
                        Select Case CType(rowitem.JobType, Xen.Backup.eJobTypes)
                            Case Xen.Backup.eJobTypes.Backup
                                btnStartNow.Visible = Not rowitem.Running
                                ' Cancel is offered for a running job or for any job with a
                                ' positive JobID.
                                btnCancelThreadSocket.Visible = (rowitem.Running Or rowitem.JobID > 0)
                                btnTaskProperties.Enabled = (rowitem.TaskID > 0)
                                btnTaskProperties.Visible = True
                                mnu_Backup.Popup(Cursor.Position)
                            Case Xen.Backup.eJobTypes.Restore
                                ButtonItem1.Visible = Not rowitem.Running
                                ButtonItem2.Visible = (rowitem.Running Or rowitem.JobID > 0)
                                mnu_Restore.Popup(Cursor.Position)

                        End Select
                    End If
                Case Windows.Forms.MouseButtons.Left
            End Select
            End If
        End If
    End Sub


    ''' <summary>
    ''' The columns are added in code using the saved widths. The Fortschritt column is the custom
    ''' progress column, and the grid starts sorted ascending on it, which UpdateRow reapplies after
    ''' changes.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        DataGridView1.Columns.Add("Typ", "Typ")
        DataGridView1.Columns("Typ").Width = XENBackupSettings.ColumnTypeWidth
        DataGridView1.Columns.Add("Server", "Server")
        DataGridView1.Columns("Server").Width = XENBackupSettings.ColumnServerWidth
        DataGridView1.Columns.Add("Was", "Betrifft")
        DataGridView1.Columns("Was").Width = XENBackupSettings.ColumnMachineWidth
        Dim ProgColumn As New DataGridViewProgressColumn(DataGridView1)
        ProgColumn.Name = "Fortschritt"
        ProgColumn.HeaderText = "Fortschritt"
        ProgColumn.Width = XENBackupSettings.ColumnProgressWidth
        DataGridView1.Columns.Add(ProgColumn)
        DataGridView1.Columns.Add("Dauer", "Dauer")
        DataGridView1.Columns("Dauer").Width = XENBackupSettings.ColumnDurationWidth
        DataGridView1.Columns.Add("Info", "Info")
        DataGridView1.Columns("Info").Width = XENBackupSettings.ColumnInfoWidth
        DataGridView1.Sort(DataGridView1.Columns("Fortschritt"), System.ComponentModel.ListSortDirection.Ascending)

    End Sub

    ''' <summary>
    ''' Declared WithEvents, so the Connected and Disconnected handlers below are attached. It is
    ''' assigned on the polling thread in UpdateView and cleared in StopUpdate.
    ''' </summary>
    Private WithEvents ServiceControl As XenBackupController
    ''' <summary>
    ''' Holds one SessionItem per ServerID, added in AddRow and used by UpdateRow for live progress
    ''' and machine size.
    ''' </summary>
    Private Sessions As New SessionCollection
    ''' <summary>
    ''' Shows the grid once the controller connects; any error is ignored.
    ''' </summary>
    Private Sub ServiceControl_Connected() Handles ServiceControl.Connected
        Try
            ShowGrid(True)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Hides the grid when the controller disconnects; any error is ignored.
    ''' </summary>
    Private Sub ServiceControl_Disconnected() Handles ServiceControl.Disconnected
        Try
            ShowGrid(False)
        Catch ex As Exception

        End Try
    End Sub
End Class
