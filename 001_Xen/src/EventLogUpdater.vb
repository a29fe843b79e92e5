Imports System.Threading

Public Class EventLogUpdater
    Private _EventLogCounter As Integer
    Private _LastLogDate As Date

    Private WithEvents _EventLogGrid As DevComponents.DotNetBar.Controls.DataGridViewX
    ''' <summary>
    ''' Row is Nothing when no log row applies.
    ''' </summary>
    Public Event LogChanged(ByVal Row As DataGridViewRow)

    Private Image_OK As Bitmap
    Private Image_Warning As Bitmap
    Private Image_Error As Bitmap
    Private Image_Info As Bitmap
    Private Image_Debug As Bitmap

    Private UpdateThread As Thread

    Public Sub New(ByVal EventLogGrid As DevComponents.DotNetBar.Controls.DataGridViewX)
        _EventLogGrid = EventLogGrid
        Image_OK = My.Resources.gear_ok
        Image_Warning = My.Resources.gear_warning
        Image_Error = My.Resources.gear_error
        Image_Info = My.Resources.gear_information
        Image_Debug = My.Resources.gear_find
    End Sub

    Public ReadOnly Property EventLogGrid() As DevComponents.DotNetBar.Controls.DataGridViewX
        Get
            Return _EventLogGrid
        End Get
    End Property

    Public Sub Start()
        StartUpdateThread()
    End Sub

    Private Sub StartUpdateThread()
        ' Start has no effect while a thread already exists.
        If UpdateThread Is Nothing Then
            UpdateThread = New Threading.Thread(AddressOf UpdateLoop)
            ' A background thread does not keep the process alive on exit.
            UpdateThread.IsBackground = True
            UpdateThread.Start()
        End If
    End Sub

    Private Sub UpdateLoop()
        Do
            Try
                ' Invoke runs the refresh on the UI thread and blocks this thread until it
                ' finishes. Its exceptions are swallowed, for example when the grid's handle is
                ' not yet created, and the next attempt comes after the sleep.
                EventLogGrid.Invoke(
                    New System.Windows.Forms.MethodInvoker(AddressOf ThreadSafeRefreshGrid)
                )
            Catch ex As Exception

            Finally
                ' Sleeping in Finally keeps a failing refresh from turning into a tight loop.
                System.Threading.Thread.Sleep(5 * 1000)
            End Try
        Loop
    End Sub

    Private Sub ThreadSafeRefreshGrid()
        Dim Command As SQLite.SQLiteCommand = Nothing
        Dim DataReader As SQLite.SQLiteDataReader = Nothing
        Dim TaskName As String = String.Empty
        Dim ErrorText As String = String.Empty
        Dim i As Integer = 0
        Dim Counter As Integer = 0
        Dim EventText As String = String.Empty
        Dim SortMode As String

        ' Counts only the rows added in this pass.
        _EventLogCounter = 0

        ' The first pass is detected by the unset cut-off. It reads newest first and appends, and
        ' later passes read oldest first and insert at index 0, so the newest entry ends up at the
        ' top either way.
        Dim OldestFirst As Boolean = _LastLogDate = Date.MinValue
        Dim NewLastLogDate As Date = _LastLogDate

        SortMode = IIf(OldestFirst, "DESC", "ASC")

        ' Try to save scroll state 
        Dim ScrollRow As Integer = -1
        Dim ScrollColumn As Integer = -1

        Try
            ' We load all events that we missed so far until we're now
            Command = New SQLite.SQLiteCommand("SELECT * FROM SchedulerLog WHERE LoggingDate > ? ORDER BY LoggingDate " & SortMode, XenDataTool.Connection)

            ' Set the LastLogDate as cut off date we need for the WHERE clause
            With Command.Parameters.Add("LastLogDate", DbType.DateTime)
                .Value = _LastLogDate
            End With

            If XenDataTool.Connection.State <> ConnectionState.Open Then
                XenDataTool.Connection.Open()
            End If

            ' the cut off for further inclusion of new logs is taken from the newest log actually read
            ' to get a reliable result set!

            DataReader = Command.ExecuteReader

            If DataReader.HasRows Then

                If Not EventLogGrid.FirstDisplayedCell Is Nothing Then
                    ' The position is saved by index, not by row. After inserts at 0, the same
                    ' index is restored, so a view at the top keeps showing the newest entries.
                    ScrollRow = EventLogGrid.FirstDisplayedCell.RowIndex
                    ScrollColumn = EventLogGrid.FirstDisplayedCell.ColumnIndex
                End If

                Do While DataReader.Read

                    If OldestFirst Then
                        ' Add row at end of grid
                        Counter = EventLogGrid.Rows.Add()
                    Else
                        ' It is a new log item

                        ' -> Insert it at "0" position so we can see it first
                        Dim NewRow As DataGridViewRow = DirectCast(EventLogGrid.RowTemplate.Clone(), DataGridViewRow)
                        ' Rows.Insert needs a row object, so the template is cloned. The new row
                        ' is always at index 0.
                        EventLogGrid.Rows.Insert(0, NewRow)
                        Counter = 0

                    End If

                    If IsDBNull(DataReader("EventName")) Then

                        ' no event name was specified in log => check whether it was task related
                        If IsDBNull(DataReader("TaskID")) Then
                            ' no task specified
                            EventText = String.Empty
                        ElseIf DataReader("TaskID") = 0 Then
                            ' no task specified
                            EventText = String.Empty
                        Else
                            'fetch task name and display it in log rather than 'null" for some kind of value
                            EventText = XenDataTool.GetTaskNameByTaskID(DataReader("TaskID"))
                        End If

                    Else
                        ' get eventname from log
                        EventText = DataReader("EventName").ToString
                    End If

                    ' set values for log row
                    Me._EventLogGrid.Rows(Counter).Cells("Datum").Value = DataReader("LoggingDate")
                    Me._EventLogGrid.Rows(Counter).Cells("Task").Value = EventText
                    Me._EventLogGrid.Rows(Counter).Cells("Text").Value = DataReader("Subject").ToString
                    Me._EventLogGrid.Rows(Counter).Cells("ErrorCode").Value = DataReader("ErrorCode")
                    Me._EventLogGrid.Rows(Counter).Cells("TaskID").Value = DataReader("TaskID")
                    ' A NULL or unknown level falls to Case Else and gets the info image. Only ERR
                    ' and WRN change the row colour.
                    Select Case XenDataTool.CheckNull(DataReader("ErrorLevel"), String.Empty)
                        Case "ERR"
                            Me._EventLogGrid.Rows(Counter).Cells("IMG").Value = Image_Error
                            Me._EventLogGrid.Rows(Counter).DefaultCellStyle.ForeColor = Color.Red
                        Case "INF"
                            Me._EventLogGrid.Rows(Counter).Cells("IMG").Value = Image_Info
                        Case "WRN"
                            Me._EventLogGrid.Rows(Counter).Cells("IMG").Value = Image_Warning
                            Me._EventLogGrid.Rows(Counter).DefaultCellStyle.ForeColor = Color.DarkOrange
                        Case "DBG"
                            Me._EventLogGrid.Rows(Counter).Cells("IMG").Value = Image_OK
                        Case Else
                            Me._EventLogGrid.Rows(Counter).Cells("IMG").Value = Image_Info
                    End Select
                    ' The full message is kept only in the row's Tag, so listeners read it from
                    ' the row they receive.
                    Me._EventLogGrid.Rows(Counter).Tag = DataReader("Message").ToString

                    ' increase event log counter
                    _EventLogCounter += 1

                    If CDate(DataReader("LoggingDate")) > NewLastLogDate Then
                        NewLastLogDate = CDate(DataReader("LoggingDate"))
                    End If
                    If Not OldestFirst Then _LastLogDate = NewLastLogDate


                Loop

                _LastLogDate = NewLastLogDate

                'scroll to first loaded log entry
                If OldestFirst Then

                    If _EventLogGrid.RowCount > 0 Then

                        'ugly way to select first and only row in grid view... 
                        ' but i don't like loops in that case (but it won't harm as long as the list
                        ' is max. the loading number (minimum is 25 i think)
                        _EventLogGrid.Rows(0).Selected = True

                        'manually invoke a select event so a row is selected if loaded the first time.
                        RaiseEvent LogChanged(_EventLogGrid.Rows(0))
                    Else
                        RaiseEvent LogChanged(Nothing)
                    End If
                End If

            End If

            DataReader.Close()
            Command.Dispose()

            ' restore scroll state of the grid
            If ScrollRow > -1 AndAlso ScrollColumn > -1 Then
                Try
                    ' The saved index may no longer be valid, so a failed restore is ignored.
                    Me._EventLogGrid.FirstDisplayedCell = Me._EventLogGrid.Rows(ScrollRow).Cells(ScrollColumn)
                Catch ex As Exception

                End Try
            End If

        Catch ex As Exception

        Finally
            If Not DataReader Is Nothing Then DataReader.Close()
            If Not Command Is Nothing Then Command.Dispose()
        End Try

    End Sub

    Private Sub _EventLogGrid_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _EventLogGrid.MouseDown
        ' Typed as Object, so HitTest, Rows and CurrentCell are late-bound calls.
        Dim Grid As Object = sender
        Dim pt As New Point(e.X, e.Y)
        Dim hti As DataGridView.HitTestInfo = Grid.HitTest(e.X, e.Y)

        If hti.Type = DataGridViewHitTestType.Cell And hti.RowIndex >= 0 Then

            If Not Grid.Rows(hti.RowIndex).Selected = True AndAlso Grid.SelectedRows.Count > 0 Then
                Grid.CurrentCell = _
                Grid.Rows(Grid.SelectedRows(0).Index). _
                Cells(hti.ColumnIndex)
            End If

            ' A click raises LogChanged for the clicked row. SelectionChanged can raise it again
            ' for the same click.
            RaiseEvent LogChanged(Me._EventLogGrid.Rows(hti.RowIndex))
        Else
            RaiseEvent LogChanged(Nothing)
        End If
    End Sub

    Private Sub _EventLogGrid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _EventLogGrid.SelectionChanged
        ' Raise event with current row
        If Me._EventLogGrid.SelectedRows.Count > 0 Then
            RaiseEvent LogChanged(Me._EventLogGrid.SelectedRows(0))
        Else
            RaiseEvent LogChanged(Nothing)
        End If

    End Sub

    Public Sub [Stop]()
        If Not UpdateThread Is Nothing Then
            Try
                UpdateThread.Abort()
                ' Clearing the reference lets Start create a new thread.
                UpdateThread = Nothing
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
