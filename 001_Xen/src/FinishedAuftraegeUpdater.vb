' Keeps a grid of finished jobs in step with the SQLite Jobs table. Start launches a background
' thread that first loads every job that is neither running nor paused, newest first. After that,
' every five seconds it asks for finished jobs above a moving ID bound and puts the ones not yet
' shown on top. Each pass runs on the grid's UI thread through Invoke, so the grid and the shared
' set of shown job IDs are touched only there. UpdateGridRow fills one row per job, and Stop
' aborts the thread.
Imports Xen.Backup
Imports System.Threading
Imports System.Windows.Forms
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar
Imports System.Data
Imports System.Data.SQLite
Imports System.Drawing
Imports System.IO
Imports System.Math

Public Class FinishedAuftraegeUpdater
    ''' <summary>
    ''' Set by Start and cleared by Stop; Stop does nothing while it is Nothing.
    ''' </summary>
    Private UpdateThread As System.Threading.Thread = Nothing
    Private _FinishedJobsGrid As DataGridViewX
    Private _FinishedJobsCounter As Integer = 0
    ''' <summary>
    ''' Lower bound for the periodic query, which fetches only IDs strictly above it. It starts at
    ''' 0, so the first pass asks for every finished job; afterwards it holds one less than the
    ''' lowest running or paused job's ID.
    ''' </summary>
    Private LastDataRequestID As Integer = 0
    ''' <summary>
    ''' Filled by UpdateGridRow. The periodic pass skips jobs found here, so a job that is fetched
    ''' again because its ID is still above the bound is not shown twice.
    ''' </summary>
    Private ShownJobIDs As New HashSet(Of Integer)

    ReadOnly Property FinishedJobsGrid() As DataGridViewX
        Get
            Return _FinishedJobsGrid
        End Get
    End Property

    ''' <summary>
    ''' The grid must already have the named columns UpdateGridRow writes to, and its handle must
    ''' exist before Start, because every pass reaches it through Invoke.
    ''' </summary>
    Public Sub New(ByVal EventLogGrid As DataGridViewX)
        Me._FinishedJobsGrid = EventLogGrid
    End Sub

    Public Sub Start()
        UpdateThread = New Threading.Thread(AddressOf UpdateLoop)
        ' A background thread does not keep the process alive once the foreground threads have
        ' ended.
        UpdateThread.IsBackground = True
        UpdateThread.Start()
    End Sub

    Private Sub UpdateLoop()
        ' Invoke blocks until the full load has finished on the UI thread, so the first periodic
        ' pass sees the IDs that load recorded.
        FinishedJobsGrid.Invoke(New MethodInvoker(AddressOf ThreadSafeRefreshGrid))
        Thread.Sleep(5000)
        Do
            Try
                ' Exceptions from the marshalled update are swallowed here, and the loop keeps
                ' polling until Stop aborts the thread.
                FinishedJobsGrid.Invoke(New MethodInvoker(AddressOf ThreadSafeRefreshGridUpdate))
            Catch ex As Exception
            Finally
                Thread.Sleep(5000)
            End Try
        Loop

    End Sub

    Private Sub ThreadSafeRefreshGrid()
        Dim ThrowOutData As New DataTable
        Dim Result As Boolean = False
        Dim DataAdapter As SQLiteDataAdapter
        Dim SqlCommand As SQLiteCommand


        ' Layout stays suspended during the bulk insert and is resumed in Finally even when the
        ' load fails.
        _FinishedJobsGrid.SuspendLayout()
        ' The scroll position is saved for restoring afterwards; it is -1 when the grid has no
        ' rows, and only positive values are restored.
        Dim FirstDisplayedRow As Integer = _FinishedJobsGrid.FirstDisplayedScrollingRowIndex

        Dim SelectedJobIDs As New List(Of Integer)
        For SelectionCounter As Integer = 0 To _FinishedJobsGrid.SelectedRows.Count - 1
            SelectedJobIDs.Add(_FinishedJobsGrid.SelectedRows(SelectionCounter).Cells("ID").Value)
        Next

        Try
            SqlCommand = New SQLiteCommand
            SqlCommand.Connection = MainApp.XenDataTool.Connection
            ' Both ? placeholders are bound by position in the order the parameters are added, so
            ' their names play no part; results come newest start date first.
            SqlCommand.CommandText = "SELECT * FROM Jobs " & _
                                     "WHERE NOT ((JobStatus=?) OR (JobStatus=?)) " & _
                                     "ORDER BY StartDatum DESC, EndDatum DESC"
            SqlCommand.Parameters.Add("JobStatus1", DbType.Int32).Value = DataTool.eJobStatus.Running
            SqlCommand.Parameters.Add("JobStatus2", DbType.Int32).Value = DataTool.eJobStatus.Paused
            DataAdapter = New SQLiteDataAdapter(SqlCommand)
            ' Fill opens the connection when it is closed and closes it again afterwards.
            DataAdapter.Fill(ThrowOutData)

            Result = ThrowOutData.Rows.Count > 0

            If Result Then

                ' With an empty grid, Add makes one row at index 0. Inserting N rows at the top
                ' moves it to index N, and RemoveAt(N) below takes it out again. For N = 3, rows 0
                ' to 2 hold jobs and the extra row sits at index 3.
                Dim NewRowIndex As Integer = _FinishedJobsGrid.Rows.Add()
                _FinishedJobsGrid.Rows.Insert(0, ThrowOutData.Rows.Count) ' blank rows like the blank row: Mono's InsertCopies puts the row itself into the first cell

                ' The inserted rows are filled in query order, so the newest job ends up in row 0.
                For CopyCounter As Integer = 0 To ThrowOutData.Rows.Count - 1
                    UpdateGridRow(ThrowOutData.Rows(CopyCounter), _FinishedJobsGrid.Rows(CopyCounter))
                Next

                _FinishedJobsGrid.Rows.RemoveAt(ThrowOutData.Rows.Count)

            End If

        Catch ex As Exception
            ' A failed load leaves the grid empty so that the periodic update fills it from the start.
            _FinishedJobsGrid.Rows.Clear()
            ShownJobIDs.Clear()
        Finally
            _FinishedJobsGrid.ResumeLayout()
            ' Restores the saved scroll position after the layout has been resumed.
            If FirstDisplayedRow > 0 Then _FinishedJobsGrid.FirstDisplayedScrollingRowIndex = FirstDisplayedRow

        End Try
    End Sub

    ''' <summary>
    ''' Adds only jobs that are not already shown.
    ''' </summary>
    Private Sub ThreadSafeRefreshGridUpdate()
        Dim ThrowOutData As New DataTable
        Dim DataAdapter As SQLiteDataAdapter
        Dim SqlCommand As SQLiteCommand

        Try
            Try
                ' The lowest running or planned job is read first. Every job below it has
                ' finished by now and is fetched in this pass, so the next pass starts there; with
                ' no such job, it starts after the newest job.
                SqlCommand = New SQLiteCommand("SELECT IFNULL(MIN(ID), (SELECT MAX(ID) + 1 FROM Jobs)) FROM Jobs WHERE (JobStatus=?) OR (JobStatus=?)", MainApp.XenDataTool.Connection)
                SqlCommand.Parameters.Add("JobStatus1", DbType.Int32).Value = DataTool.eJobStatus.Running
                SqlCommand.Parameters.Add("JobStatus2", DbType.Int32).Value = DataTool.eJobStatus.Paused
                If MainApp.XenDataTool.Connection.State <> ConnectionState.Open Then MainApp.XenDataTool.Connection.Open()
                ' If a job with ID 7 is running, this gives 7. With no open job and a newest ID of
                ' 10, it gives 11. On an empty table MAX(ID)+1 is NULL too, so the result is
                ' DBNull.
                Dim LowestOpenID As Object = SqlCommand.ExecuteScalar
                SqlCommand.Dispose()

                SqlCommand = New SQLiteCommand
                SqlCommand.Connection = MainApp.XenDataTool.Connection
                ' Results are sorted oldest first and each one is inserted at row 0, so the newest
                ' ends on top, matching the order of the full load.
                SqlCommand.CommandText = "SELECT * FROM Jobs " & _
                                         "WHERE (NOT ((JobStatus=?) OR (JobStatus=?))) AND (ID > ?) " & _
                                         "ORDER BY StartDatum, EndDatum"
                SqlCommand.Parameters.Add("JobStatus1", DbType.Int32).Value = DataTool.eJobStatus.Running
                SqlCommand.Parameters.Add("JobStatus2", DbType.Int32).Value = DataTool.eJobStatus.Paused
                ' For example, a bound of 6 fetches finished jobs with ID 7 and up.
                SqlCommand.Parameters.Add("ID", DbType.Int32).Value = LastDataRequestID
                DataAdapter = New SQLiteDataAdapter(SqlCommand)
                DataAdapter.Fill(ThrowOutData)

                If ThrowOutData.Rows.Count > 0 Then
                    For CopyCounter As Integer = 0 To ThrowOutData.Rows.Count - 1
                        ' Finished jobs above a still-open job are fetched again on every pass
                        ' until that job ends; the check keeps them from being added twice.
                        If ShownJobIDs.Contains(CInt(ThrowOutData.Rows(CopyCounter).Item("ID"))) Then Continue For
                        'Eine neue Zeile einfügen
                        _FinishedJobsGrid.Rows.Insert(0)
                        'In die neue Zeile die Daten übertragen
                        UpdateGridRow(ThrowOutData.Rows(CopyCounter), _FinishedJobsGrid.Rows(0))
                    Next
                End If
                ' A lowest open ID of 7 sets the bound to 6. A DBNull result from an empty table
                ' leaves the bound unchanged.
                If Not IsDBNull(LowestOpenID) Then LastDataRequestID = CInt(LowestOpenID) - 1

                DataAdapter.Dispose()

            Catch ex As Exception
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Adding an ID that is already in the set does nothing, so refilling a shown job is harmless.
    ''' </summary>
    Private Sub UpdateGridRow(ByVal DataRow As DataRow, ByVal GridRow As DataGridViewRow)
        ' Shown IDs are recorded so that the periodic query adds each finished job to the grid
        ' only once.
        ShownJobIDs.Add(CInt(DataRow.Item("ID")))

        'Serverinformationen
        GridRow.Cells("Server").Value = DataRow.Item("ServerName")

        'Namen mit Backup oder Restore einleiten
        Select Case DataRow.Item("JobType")

            ' JobType 0 is prefixed "Backup: ", 1 "Restore: ", and any other type shows the bare
            ' display name.
            Case 0
                GridRow.Cells("Type").Value = "Backup: " & DataRow.Item("DisplayName")

            Case 1
                GridRow.Cells("Type").Value = "Restore: " & DataRow.Item("DisplayName")

            Case Else
                GridRow.Cells("Type").Value = DataRow.Item("DisplayName")

        End Select


        'Bearbeitungsdaten
        GridRow.Cells("ID").Value = DataRow.Item("ID")
        ' The ID cell's Tag carries the task ID, while the row's Tag further down carries the job
        ' ID.
        GridRow.Cells("ID").Tag = DataRow.Item("TaskID")

        'Statusinformationen
        GridRow.Cells("Status").Value = MainApp.XenDataTool.TranslateJobState(CType(CInt(DataRow.Item("JobStatus")), DataTool.eJobStatus))
        ' Only Failed, Canceled and Done get colors; other statuses keep the grid's default style.
        Select Case CType(CInt(DataRow.Item("JobStatus")), DataTool.eJobStatus)
            Case DataTool.eJobStatus.Failed, DataTool.eJobStatus.Canceled
                GridRow.Cells("Status").Style.ForeColor = Color.LightPink
                GridRow.Cells("Status").Style.BackColor = Color.Maroon
            Case DataTool.eJobStatus.Done
                GridRow.Cells("Status").Style.ForeColor = Color.GreenYellow
                GridRow.Cells("Status").Style.BackColor = Color.OliveDrab
        End Select

        'Dateigrößenangabe
        If DataRow.Item("JobStatus") = DataTool.eJobStatus.Done Then
            'Dateiname, wird zum Berechnen der Größe benötigt

            If IsDBNull(DataRow.Item("JobExportFileName")) Then
                ' A Done job with no recorded export file gets an empty size.
                GridRow.Cells("Size").Value = String.Empty
            Else
                Dim FileName As String = CStr(DataRow.Item("JobExportFileName"))

                'Korrekten Pfad ermitteln
                If Not File.Exists(FileName) Then
                    'evtl wurde es mit Auftrag kopiert.

                    Dim SubFolderName As String = MainApp.XenDataTool.GetTaskSubFolderName(CInt(DataRow.Item("TaskID")))

                    If Not SubFolderName = String.Empty Then
                        'ja wurden wir. => Ordnername mit Auftrag hinzufügen. 
                        Dim NewDirectoryName As String = Path.Combine(Path.GetDirectoryName(FileName), SubFolderName)
                        ' For example, D:\Export\vm.xva with task subfolder Task5 becomes
                        ' D:\Export\Task5\vm.xva, and it is used only if that file exists.
                        NewDirectoryName = Path.Combine(NewDirectoryName, Path.GetFileName(FileName))
                        If File.Exists(NewDirectoryName) Then FileName = NewDirectoryName
                    End If
                End If

                ' This holds the resolved path, or the stored path when the file exists at neither
                ' place.
                GridRow.Cells("FileName").Value = FileName

                If File.Exists(FileName) Then

                    Dim FileInfo As New FileInfo(FileName)

                    ' The extension is lowercased before the check, so ".ZIP" also gets the
                    ' "(Compressed)" suffix.
                    If FileInfo.Extension.ToLower = ".zip" Then
                        GridRow.Cells("Size").Value = DisplayTool.ConvertBytes(FileInfo.Length) & " (Compressed)"
                    Else
                        GridRow.Cells("Size").Value = DisplayTool.ConvertBytes(FileInfo.Length)
                    End If

                Else
                    ' When the export file is found at neither location, the size reads as deleted
                    ' and the whole row is grayed.
                    GridRow.Cells("Size").Value = "Gelöscht"
                    GridRow.DefaultCellStyle.ForeColor = Drawing.Color.Gray
                End If
            End If
        Else
            GridRow.Cells("Size").Value = String.Empty
        End If

        'Auftrag
        GridRow.Cells("Auftragsbezeichnung").Value = MainApp.XenDataTool.CheckNull(DataRow.Item("MachineName"), "(unbekannt)")

        'Startdatum
        GridRow.Cells("StartDatum").Value = MainApp.XenDataTool.CheckNull(DataRow.Item("Startdatum"), "(unbekannt)")

        'Endzeit
        If IsDBNull(DataRow.Item("EndDatum")) Then
            GridRow.Cells("EndDatum").Value = "-"
            GridRow.Cells("Dauer").Value = "-"
        Else
            GridRow.Cells("EndDatum").Value = MainApp.XenDataTool.CheckNull(DataRow.Item("Enddatum"), "(unbekannt)")
            ' The duration is the tick difference between end and start, so 1 day, 2 hours, 3
            ' minutes and 4 seconds formats as "26:03:04".
            GridRow.Cells("Dauer").Value = FormatDauer(New TimeSpan(CDate(DataRow.Item("Enddatum")).Ticks - CDate(DataRow.Item("Startdatum")).Ticks))
        End If

        'Zugehörige Auftragsnummer in Tag vermerken. Achtung, hierbei handelt es sich um die ID der
        'jeweiligen Zeile und nicht um die TabellenID
        GridRow.Tag = DataRow.Item("ID")

        Select Case CInt(DataRow.Item("JobStatus"))
            Case DataTool.eJobStatus.Done
                GridRow.Cells("IMG").Value = My.Resources.data_ok

            Case DataTool.eJobStatus.Failed
                GridRow.Cells("IMG").Value = My.Resources.server_warning

            Case DataTool.eJobStatus.Canceled
                GridRow.Cells("IMG").Value = My.Resources.data_delete

            Case Else
                ' Statuses other than Done, Failed and Canceled get the same image as Canceled.
                GridRow.Cells("IMG").Value = My.Resources.data_delete
        End Select

    End Sub

    ''' <summary>
    ''' Builds hours:minutes:seconds from the parts of the TimeSpan.
    ''' </summary>
    Private Function FormatDauer(ByVal Value As TimeSpan) As String
        Dim Result As String = String.Empty

        ' Days are folded into hours, and "#00" pads to two digits but allows more, so 100 hours
        ' prints as "100".
        Result &= Format((Value.Hours) + Value.Days * 24, "#00") & ":"
        Result &= Format(Value.Minutes, "#00") & ":"
        Result &= Format(Value.Seconds, "#00")

        Return Result
    End Function

    Public Sub [Stop]()
        If UpdateThread IsNot Nothing Then
            Try
                ' Abort raises ThreadAbortException in the loop; its Catch cannot keep it, because
                ' the runtime rethrows it at the end of the handler, so the thread ends.
                UpdateThread.Abort()
                UpdateThread = Nothing
            Catch ex As Exception
            End Try
        End If
    End Sub
End Class
