' Reads XenServer exports, either a .xva tar file or a .zip that holds one, parses the archive's
' ova.xml into an OVAFormatV2 and writes a chosen disk as a raw image file. Open sets InputFormat
' from the extension, reads the metadata and closes every stream again. WriteVDI later reopens the
' source through CreateTarStream on a worker thread, because the archive streams can only be read
' forward. Blocks missing from the archive are written as zeros. The same file also holds a
' ListView column sorter and a module that writes log rows into a SQLite SchedulerLog table.
Imports XenAPI
Imports System.IO
Imports System.Threading
Imports ICSharpCode.SharpZipLib.Tar
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Holds the source path plus one chain of open streams (file, optional zip, tar) in fields shared
''' by Open, CreateTarStream and CloseAll; a single instance should run only one export at a time.
''' </summary>
Public Class ImageMaker
#Region "Klassendefinitionen"
    Public Class VDIExportParameters
        Public Property ShowProgress As Boolean = True
        Public Property ExportFormat As VDIExportFormat = VDIExportFormat.Raw
        ''' <summary>
        ''' Friend so that writeVDI_RawASync can flag a cancelled export, which callers read back
        ''' through Cancel after the thread ends.
        ''' </summary>
        Friend _Cancel As Boolean = False
        Public ReadOnly Property Cancel As Boolean
            Get
                Return _Cancel
            End Get
        End Property
        Private _Disk As OVAFormatV2.XenSnapShotClass = Nothing
        Public ReadOnly Property Disk As OVAFormatV2.XenSnapShotClass
            Get
                Return _Disk
            End Get
        End Property
        Private _Outputfilename As String = String.Empty
        Public ReadOnly Property Outputfilename As String
            Get
                Return _Outputfilename
            End Get
        End Property
        ''' <summary>
        ''' Disk must carry at least one entry in snapshots, since the export builds its VDI from
        ''' snapshots(0) and finds blocks by Disk.id.
        ''' </summary>
        Public Sub New(Disk As OVAFormatV2.XenSnapShotClass, Outputfilename As String)
            _Disk = Disk
            _Outputfilename = Outputfilename
        End Sub

    End Class
    Public Enum VDIExportFormat
        Raw
    End Enum
    Public Class VDIExportProgressEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' -1 marks a value that was never set; the export always passes both sizes in bytes.
        ''' </summary>
        Private _VDISize As Long = -1
        Private _SavedSize As Long = -1
        Public ReadOnly Property VDISize As Long
            Get
                Return _VDISize
            End Get
        End Property
        Public ReadOnly Property SavedSize As Long
            Get
                Return _SavedSize
            End Get
        End Property
        Public Sub New(FullSize As Long, SavedSize As Long)
            _VDISize = FullSize
            _SavedSize = SavedSize
        End Sub
    End Class
    Enum eInputFormat
        [Default]
        ZIP
        ''' <summary>
        ''' Plane has the same value as Default, so both select the plain .xva tar path.
        ''' </summary>
        Plane = [Default] ' name XENImporter uses
    End Enum
#End Region
    Dim _SourceFile As String
    ReadOnly Property SourceFile As String
        Get
            Return _SourceFile
        End Get
    End Property
    ''' <summary>
    ''' Only stores the path; nothing is opened until Open or WriteVDI is called.
    ''' </summary>
    Sub New(Filename As String)
        _SourceFile = Filename
    End Sub
    ''' <summary>
    ''' Progress is raised with a VDIExportProgressEventArgs, so handlers must cast e. All three
    ''' events are raised on the export thread, not the caller's thread.
    ''' </summary>
    Event VDIExportStart(sender As Object, e As EventArgs)
    Event VDIExportProgress(sender As Object, e As EventArgs)
    Event VDIExportDone(sender As Object, e As EventArgs)
    ''' <summary>
    ''' Set by the Create*InputStream methods and reset by CloseAll; CreateZipInputStream returns
    ''' it, so it stays False when no .xva entry is found.
    ''' </summary>
    Private _StreamOpened As Boolean = False
    Private BaseStream As Stream
    Private TarInputStream As TarInputStream = Nothing
    Private ZipInputStream As ZipInputStream = Nothing
    Private _InputFormat As eInputFormat = eInputFormat.Default
    Public Property InputFormat As eInputFormat
        Get
            Return _InputFormat
        End Get
        Set(value As eInputFormat)
            _InputFormat = value
        End Set
    End Property
    ReadOnly Property ZipStream As ZipInputStream
        Get
            Return ZipInputStream
        End Get
    End Property
    ReadOnly Property TarStream As TarInputStream
        Get
            Return TarInputStream
        End Get
    End Property
    Dim TarArchive As TarArchive = Nothing
    Dim _OVA As OVAFormatV2 = Nothing
    ReadOnly Property OVA As OVAFormatV2
        Get
            Return _OVA
        End Get
    End Property
    ''' <summary>
    ''' Returns True only when ova.xml was found and parsed into OVA. It throws on a missing file or
    ''' on an extension other than .zip or .xva, and it leaves all streams closed on every return
    ''' path.
    ''' </summary>
    Function Open() As Boolean
        If File.Exists(SourceFile) Then
            Dim FI As New FileInfo(SourceFile)
            Select Case FI.Extension.ToLower
                Case ".zip"
                    InputFormat = eInputFormat.ZIP
                    If CreateBaseStream(SourceFile) Then
                        If CreateZipInputStream() Then
                            If ExtractFileOVA_Tar() Then
                                CloseAll()
                                Return True
                            End If
                        End If
                    End If
                Case ".xva"
                    InputFormat = eInputFormat.Default
                    If CreateBaseStream(SourceFile) Then
                        If CreateTarInputStream() Then
                            If ExtractFileOVA_Tar() Then
                                CloseAll()
                                Return True
                            End If
                        End If
                    End If
                Case Else
                    Throw New Exception("Unknown file format!")
            End Select
            CloseAll()
            Return False
        Else
            CloseAll()
            Throw New Exception("SourceFile does not exists!")
        End If
    End Function
    ''' <summary>
    ''' Closes any earlier chain and reopens from the start of the file according to InputFormat, so
    ''' Open should run first for .zip sources. When opening fails it falls through and returns the
    ''' default False.
    ''' </summary>
    Private Function CreateTarStream() As Boolean
        CloseAll()
        Select Case InputFormat
            Case eInputFormat.Default
                If CreateBaseStream(SourceFile) Then
                    If CreateTarInputStream() Then
                        Return True
                    Else
                    End If
                Else
                End If
            Case eInputFormat.ZIP
                If CreateBaseStream(SourceFile) Then
                    If CreateZipInputStream() Then
                        Return True
                    Else
                    End If
                Else
                End If
        End Select
    End Function
    Public Sub Close()
        CloseAll()
    End Sub
    ''' <summary>
    ''' Reads forward from the current tar position to the next entry named
    ''' "&lt;folder&gt;/&lt;number&gt;" (folder compared case-insensitively) with a size above zero.
    ''' Skipped entries cannot be revisited, and Nothing means the archive ended.
    ''' </summary>
    Private Function GetNextBlock(VDI_FolderName As String) As TarEntry
        Dim Block As TarEntry = Nothing
        Block = TarStream.GetNextEntry()
        While Block IsNot Nothing
            If Block.Name.ToLower.StartsWith(VDI_FolderName.ToLower & "/") AndAlso IsNumeric(Block.Name.Split("/"c)(1)) Then
                If Block.Size > 0 Then
                    Return Block
                Else
                    Debug.Print("")
                End If
            End If
            Block = TarStream.GetNextEntry()
        End While
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the started worker thread, or Nothing for an unknown format; the caller can Join it
    ''' and then check Params.Cancel.
    ''' </summary>
    Function WriteVDI(Params As VDIExportParameters) As Thread
        Select Case Params.ExportFormat
            Case VDIExportFormat.Raw
                Return writeVDI_Raw(Params)
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Writes the disk image sequentially. Counter i is the expected block number, and each tar
    ''' block whose name ends in i as eight digits is copied whole. Any other block number gets a
    ''' zero run of up to 1 MiB, capped by what remains of virtual_size.
    ''' </summary>
    Sub writeVDI_RawASync(Params As VDIExportParameters)
        Dim VDI As VDI = New VDI(Params.Disk.snapshots(0))
        Dim cancel As Boolean = False

        If Not CreateTarStream() Then
            Exit Sub
        End If
        ' The dialog lives on this worker thread, which is why the loop below pumps messages
        ' itself with Application.DoEvents.
        Dim PForm As ShowProgressDlg = Nothing
        If Params.ShowProgress Then
            PForm = ShowProgressDlg
            PForm.Text = "Exportiere VDI... (" & VDI.name_label & ")"
            PForm.Marque.Minimum = 0
            PForm.Marque.Maximum = 100
            PForm.Marque.Value = 0
            PForm.TopMost = True
            PForm.MessageLabel.Text = "0 MB von " & Xen.Backup.DisplayTool.ConvertBytes(VDI.virtual_size)
            PForm.Show()
        End If
        RaiseEvent VDIExportStart(Me, EventArgs.Empty)
        ' The output file is created before the type check, so VDI types other than system and
        ' user leave an empty file behind.
        Dim fs As New FileStream(Params.Outputfilename, FileMode.Create)
        Dim writer As New BinaryWriter(fs)
        Select Case VDI.type
            Case vdi_type.system, vdi_type.user
                If TarStream IsNot Nothing Then
                    Dim full_size As Int64 = VDI.virtual_size
                    Dim saved_size As Int64 = 0
                    Dim i As Int32 = 0
                    ' Block names have the form "<Disk.id>/<eight-digit number>", and the wanted
                    ' entries are expected to appear in ascending order after ova.xml.
                    Dim Block_Entry As TarEntry = GetNextBlock(Params.Disk.id)
                    ' "2ad7041a-40fe-4039-9a9d-a499147beaab/00000000"
                    While saved_size < full_size
                        Dim ReadBufferSize As Int64
                        ' TarStream.Read returns 0 at the end of the current entry, so the inner
                        ' loop copies exactly one block. The next GetNextBlock then moves to the
                        ' following numbered entry.
                        If Block_Entry IsNot Nothing AndAlso Block_Entry.Name.EndsWith(Format(i, "#00000000")) Then
                            Dim ms As New MemoryStream
                            Dim buffer1(1024 * 1024) As Byte
                            While True
                                Dim hole1 As Int32 = TarStream.Read(buffer1, 0, buffer1.Length)
                                If hole1 = 0 Then Exit While
                                writer.Write(buffer1, 0, hole1)
                                saved_size += hole1
                            End While
                            Block_Entry = GetNextBlock(Params.Disk.id)
                        Else
                            ' Example: with full_size 2,621,440, block 0 present at 1 MiB and
                            ' blocks 1 and 2 missing, i=1 writes 1,048,576 zeros. i=2 is cut to
                            ' 524,288 bytes, saved_size reaches full_size and the loop ends.
                            ReadBufferSize = 1024 * 1024
                            If saved_size + ReadBufferSize > full_size Then
                                ReadBufferSize = full_size - saved_size
                            End If
                            ' An array declared with upper bound n has n+1 elements, so writing
                            ' Length - 1 bytes outputs exactly ReadBufferSize zeros.
                            Dim Buffer1(ReadBufferSize) As Byte
                            writer.Write(Buffer1, 0, Buffer1.Length - 1)
                            saved_size += Buffer1.Length - 1
                        End If
                        ' Checked before i is incremented, so progress fires on blocks 0, 50, 100
                        ' and so on; the dialog below updates after the increment, on every tenth
                        ' pass.
                        If i Mod 50 = 0 Then
                            RaiseEvent VDIExportProgress(Me, New VDIExportProgressEventArgs(full_size, saved_size))
                        End If
                        i += 1
                        If PForm IsNot Nothing Then
                            ' A dialog closed with Cancel stops the loop at the next block; the
                            ' partial file is removed after the streams are closed.
                            If PForm.DialogResult = DialogResult.Cancel Then
                                cancel = True
                                Exit While
                            ElseIf PForm.IsHandleCreated AndAlso i Mod 10 = 0 Then
                                Dim ProzentSaved As Double
                                ' Example: 536,870,912 of 2,147,483,648 bytes saved gives 25,
                                ' which fits the bar's 0 to 100 range.
                                ProzentSaved = (CDbl(saved_size) / CDbl(full_size)) * 100.0
                                PForm.MessageLabel.Text = Xen.Backup.DisplayTool.ConvertBytes(saved_size) & " von " & Xen.Backup.DisplayTool.ConvertBytes(full_size) & "..."
                                PForm.Marque.Value = CInt(ProzentSaved)
                                PForm.Show()
                                Application.DoEvents()
                            End If
                        End If
                    End While
                End If
        End Select
        ' Writer and file must be closed before the Kill below, or the open handle would block
        ' deleting the partial output.
        writer.Flush()
        writer.Close()
        fs.Close()
        If PForm IsNot Nothing Then
            PForm.Close()
            PForm.Dispose()
            PForm = Nothing
        End If
        If cancel Then
            Params._Cancel = True
            Try
                ' Delete errors are ignored, so a cancelled export may still leave a file.
                FileSystem.Kill(Params.Outputfilename)
            Catch ex As Exception

            End Try
        End If
        RaiseEvent VDIExportDone(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Params reaches writeVDI_RawASync as the thread start argument.
    ''' </summary>
    Function writeVDI_Raw(Params As VDIExportParameters) As Thread
        Dim th As New Thread(AddressOf writeVDI_RawASync)
        th.Start(Params)
        Return th
    End Function
    ''' <summary>
    ''' Scans the tar for an entry named exactly ova.xml (any case) and reads it in 32 KiB chunks
    ''' into one string for OVAFormatV2. Returns False when no tar stream exists or no such entry is
    ''' found. The tar position then sits past ova.xml.
    ''' </summary>
    Private Function ExtractFileOVA_Tar() As Boolean
        If TarStream IsNot Nothing Then
            Dim ItemEntry As ICSharpCode.SharpZipLib.Tar.TarEntry = TarStream.GetNextEntry()
            While ItemEntry IsNot Nothing
                If ItemEntry.Name.ToLower = "ova.xml" Then
                    Exit While
                Else
                    ItemEntry = TarStream.GetNextEntry
                End If
            End While
            If ItemEntry IsNot Nothing Then
                Dim ms As New MemoryStream
                Dim buffer(32 * 1024) As Byte
                Dim XMLString As String = String.Empty
                While True
                    Dim hole As Int32 = TarStream.Read(buffer, 0, buffer.Length)
                    If hole = 0 Then Exit While
                    XMLString &= Xen.Backup.BinaryTool.GetStringFromBytes(buffer, 0, hole)
                End While
                _OVA = New OVAFormatV2(XMLString, OVAFormatV2.InputData.XMLString)
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Closes the wrapping streams before the file stream and sets each field to Nothing, so the
    ''' Create* methods can build a fresh chain afterwards.
    ''' </summary>
    Private Sub CloseAll()
        If TarInputStream IsNot Nothing Then
            TarInputStream.Close()
            TarInputStream = Nothing
        End If
        If ZipInputStream IsNot Nothing Then
            ZipInputStream.Close()
            ZipInputStream = Nothing
        End If
        If BaseStream IsNot Nothing Then
            BaseStream.Close()
            BaseStream = Nothing
        End If
        _StreamOpened = False
    End Sub
    ''' <summary>
    ''' Swallows any open error and reports it only as False.
    ''' </summary>
    Private Function CreateBaseStream(SourceFile As String) As Boolean
        Try
            BaseStream = File.OpenRead(SourceFile)
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Wraps BaseStream directly, which is the chain used for .xva sources.
    ''' </summary>
    Private Function CreateTarInputStream() As Boolean
        Try
            TarInputStream = New TarInputStream(BaseStream)
            _StreamOpened = True
        Catch ex As Exception
            _StreamOpened = True
        Finally
        End Try
        Return _StreamOpened
    End Function
    ''' <summary>
    ''' The tar reader wraps the zip stream, which is positioned at the chosen .xva entry, so tar
    ''' reads the contents of that entry; the Zip argument is not used.
    ''' </summary>
    Private Function CreateTarInputStream(Stream As ZipInputStream, Zip As ZipEntry) As Boolean
        Try
            TarInputStream = New TarInputStream(Stream)
            _StreamOpened = True
        Catch ex As Exception
            _StreamOpened = True
        Finally

        End Try
        Return _StreamOpened
    End Function
    ''' <summary>
    ''' Moves forward through the zip to the first entry whose name ends in ".xva" (case-sensitive)
    ''' and opens the tar reader on it. Entries after that one are never seen, and any error during
    ''' the scan returns False.
    ''' </summary>
    Private Function CreateZipInputStream() As Boolean
        Try
            Try
                ZipInputStream = New ZipInputStream(BaseStream)
                Dim ItemEntry As ZipEntry = ZipInputStream.GetNextEntry()
                While ItemEntry IsNot Nothing
                    If ItemEntry.Name.EndsWith(".xva") Then
                        Exit While
                    Else
                        ItemEntry = ZipInputStream.GetNextEntry
                    End If
                End While
                If ItemEntry IsNot Nothing Then
                    CreateTarInputStream(ZipInputStream, ItemEntry)
                End If
            Catch ex As Exception
                _StreamOpened = False
            End Try
        Finally
        End Try
        Return _StreamOpened
    End Function
End Class

''' <summary>
''' Sorts ListView rows by the text of one column. When both values parse as numbers they are
''' compared as Double, when both parse as dates they are compared as DateTime, and otherwise they
''' are compared as strings.
''' </summary>
Class ListViewComparer
    Implements IComparer
    Private m_ColumnNumber As Integer
    Private m_SortOrder As SortOrder

    Public Sub New(ByVal column_number As Integer, ByVal sort_order As SortOrder)
        m_ColumnNumber = column_number
        m_SortOrder = sort_order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim item_x As ListViewItem = DirectCast(x, ListViewItem)
        Dim item_y As ListViewItem = DirectCast(y, ListViewItem)

        Dim string_x As String
        ' Rows with fewer subitems than the column index count as an empty string, which is
        ' neither numeric nor a date and falls to string comparison.
        If item_x.SubItems.Count <= m_ColumnNumber Then
            string_x = ""
        Else
            string_x = item_x.SubItems(m_ColumnNumber).Text
        End If

        Dim string_y As String
        If item_y.SubItems.Count <= m_ColumnNumber Then
            string_y = ""
        Else
            string_y = item_y.SubItems(m_ColumnNumber).Text
        End If

        If m_SortOrder = SortOrder.Ascending Then
            ' Example: "9" and "10" compare as 9 < 10 here, while plain string order would put
            ' "10" first; "5" against "abc" uses string order.
            If IsNumeric(string_x) And IsNumeric(string_y) Then
                Dim v As Double = CDbl(string_x)
                Return v.CompareTo(CDbl(string_y))
            Else
                If IsDate(string_x) And IsDate(string_y) Then
                    Dim v As DateTime = DateTime.Parse(string_x)
                    Return v.CompareTo(DateTime.Parse(string_y))
                Else
                    Return String.Compare(string_x, string_y)
                End If
            End If
        Else
            ' Descending order swaps the operands instead of negating the result.
            If IsNumeric(string_x) And IsNumeric(string_y) Then
                Dim v As Double = CDbl(string_y)
                Return v.CompareTo(CDbl(string_x))
            Else
                If IsDate(string_x) And IsDate(string_y) Then
                    Dim v As DateTime = DateTime.Parse(string_y)
                    Return v.CompareTo(DateTime.Parse(string_x))
                Else
                    Return String.Compare(string_y, string_x)
                End If
            End If
        End If

    End Function
End Class

''' <summary>
''' Writes log entries to the SchedulerLog table through MainApp.XenDataTool's connection. Each
''' level is filtered by its own setting, and LogEvent also prunes old rows from time to time.
''' </summary>
Module Logging
    Enum enLogState
        enLogState_Info
        enLogState_Warning
        enLogState_Error
        ''' <summary>
        ''' Debug is 4, so its value is not 3; any state outside these four skips filtering and is
        ''' stored with an empty level.
        ''' </summary>
        enLogState_Debug = 4
    End Enum
    ''' <summary>
    ''' Returns False when the level is disabled, the data tool is missing or the insert throws.
    ''' Otherwise ret stays True whatever ExecuteNonQuery reports.
    ''' </summary>
    Public Function LogEvent(State As enLogState, EventName As String, ErrCode As Int32, ShortMsg As String, LongMsg As String, Optional TaskID As Int32 = 0) As Boolean
        ' Prints to the debug output before the level filter, so disabled messages still show
        ' there.
        Debug.Print(EventName & " " & ShortMsg)
        Dim level As String = ""

        Select Case State
            Case enLogState.enLogState_Debug
                If Xen.Backup.XENBackupSettings.LoggingDebug = False Then Return False
                level = "DBG"
            Case enLogState.enLogState_Info
                If Xen.Backup.XENBackupSettings.LoggingInfo = False Then Return False
                level = "INF"
            Case enLogState.enLogState_Warning
                If Xen.Backup.XENBackupSettings.LoggingWarning = False Then Return False
                level = "WRN"
            Case enLogState.enLogState_Error
                If Xen.Backup.XENBackupSettings.LoggingError = False Then Return False
                level = "ERR"
        End Select
        ' Exit Function here returns the default False without writing anything.
        If MainApp.XenDataTool Is Nothing Then Exit Function

        Dim ret As Boolean = True
        ' Static keeps the count across all calls for the life of the process.
        Static cnt As Int32 = 0

        Dim cmd As SQLite.SQLiteCommand = Nothing
        Try
            cmd = New SQLite.SQLiteCommand
            cmd.Connection = MainApp.XenDataTool.Connection

            ' The parameter names double as the column names used in AutoDeleteEventLog's query,
            ' such as LoggingDate and ErrorLevel.
            cmd.Parameters.Add("TaskID", DbType.Int32).Value = TaskID
            cmd.Parameters.Add("EventName", DbType.String).Value = EventName
            cmd.Parameters.Add("LoggingDate", Data.DbType.DateTime).Value = Now
            cmd.Parameters.Add("Subject", Data.DbType.String, 255).Value = ShortMsg
            cmd.Parameters.Add("Message", Data.DbType.String).Value = LongMsg
            cmd.Parameters.Add("ErrorCode", Data.DbType.Int32).Value = ErrCode
            cmd.Parameters.Add("ErrorLevel", Data.DbType.String).Value = level

            cmd.CommandText = MainApp.XenDataTool.Build_SQL_INSERT_Command("SchedulerLog", cmd.Parameters)
            ' The shared connection is opened on demand and left open afterwards.
            If MainApp.XenDataTool.Connection.State <> ConnectionState.Open Then MainApp.XenDataTool.Connection.Open()
            If cmd.ExecuteNonQuery > 0 Then ret = True
            cmd.Dispose()
            cnt += 1
            ' The first prune runs after the 11th successful insert, and because cnt restarts at
            ' 1, later prunes run after every 10 more.
            If cnt > 10 Then
                AutoDeleteEventLog()
                cnt = 1
            End If
        Catch ex As Exception
            ret = False
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Returns the number of rows deleted, or 0 when the setting is off or the delete throws.
    ''' </summary>
    Friend Function AutoDeleteEventLog() As Int32
        Dim cmd As SQLite.SQLiteCommand = Nothing
        Try
            If Xen.Backup.XENBackupSettings.DeleteEventLog Then
                cmd = New SQLite.SQLiteCommand
                cmd.Connection = MainApp.XenDataTool.Connection
                ' Cutoff is midnight today minus DeleteEventLogDays, so with 30 days every row
                ' logged before midnight thirty days back is deleted.
                cmd.Parameters.Add("LoggingDate", Data.DbType.DateTime).Value = Today.AddDays(-Xen.Backup.XENBackupSettings.DeleteEventLogDays)
                cmd.CommandText = "DELETE FROM SchedulerLog WHERE LoggingDate<@LoggingDate"
                ' Appending to the WHERE clause keeps ERR rows of any age when errors are to be
                ' kept.
                If Xen.Backup.XENBackupSettings.DeleteEventLogKeepErrors Then
                    cmd.CommandText &= " AND (NOT ERRORLEVEL='ERR')"
                End If
                If MainApp.XenDataTool.Connection.State <> ConnectionState.Open Then MainApp.XenDataTool.Connection.Open()
                Dim Ret As Int32 = cmd.ExecuteNonQuery
                cmd.Dispose()
                Return Ret
            End If
        Catch ex As Exception
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Logs a XenAPI task with the same level filtering as LogEvent. Unlike LogEvent it has no null
    ''' check on the data tool, adds no EventName and never triggers pruning.
    ''' </summary>
    Public Function LogTaskEvent(State As enLogState, Task As XenAPI.Task) As Boolean
        Dim level As String = String.Empty
        Select Case State
            Case enLogState.enLogState_Debug
                If Xen.Backup.XENBackupSettings.LoggingDebug = False Then Return False
                level = "DBG"
            Case enLogState.enLogState_Info
                If Xen.Backup.XENBackupSettings.LoggingInfo = False Then Return False
                level = "INF"
            Case enLogState.enLogState_Warning
                If Xen.Backup.XENBackupSettings.LoggingWarning = False Then Return False
                level = "WRN"
            Case enLogState.enLogState_Error
                If Xen.Backup.XENBackupSettings.LoggingError = False Then Return False
                level = "ERR"
        End Select

        Dim ret As Boolean = True
        Dim cmd As SQLite.SQLiteCommand = Nothing
        Try
            cmd = New SQLite.SQLiteCommand
            cmd.Connection = MainApp.XenDataTool.Connection

            ' TaskID is always 0 and ErrorCode always 888 for task entries.
            cmd.Parameters.Add("TaskID", Data.DbType.Int32).Value = 0
            cmd.Parameters.Add("LoggingDate", Data.DbType.DateTime).Value = Now
            cmd.Parameters.Add("Subject", Data.DbType.String, 255).Value = Task.name_label
            Dim msg As String = "Task Description: " & Task.name_label & vbNewLine
            ' The message is the task's name label followed by each error_info entry on its own
            ' line.
            For cnt As Int32 = 0 To Task.error_info.Length - 1
                msg &= Task.error_info(cnt) & vbNewLine
            Next
            cmd.Parameters.Add("Message", Data.DbType.String).Value = msg
            cmd.Parameters.Add("ErrorCode", Data.DbType.Int32).Value = 888
            cmd.Parameters.Add("ErrorLevel", Data.DbType.String).Value = level

            cmd.CommandText = MainApp.XenDataTool.Build_SQL_INSERT_Command("SchedulerLog", cmd.Parameters)
            If MainApp.XenDataTool.Connection.State <> ConnectionState.Open Then MainApp.XenDataTool.Connection.Open()
            If cmd.ExecuteNonQuery > 0 Then ret = True
            cmd.Dispose()
        Catch ex As Exception
            ret = False
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try
        Return ret
    End Function
End Module
