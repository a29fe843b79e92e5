' Downloads one HTTP export from XenAPI.HTTP.GET into a temporary file and reports progress
' through events. The file holds either the raw bytes or a zip archive with those bytes as the
' Export.xva entry. StartDownload drives the whole path: it resets counters, fixes the output
' name, checks free space and opens the HTTP stream. It then calls CreateOutputStream to open the
' sink and copies chunks until the stream ends, Cancel is set or WaitForEndString is seen. Its
' Finally block closes the reader, calls DownloadFileStreamClose and then renames or deletes the
' temporary file. The helpers report failures back through _OpenError and _CloseError, and
' _StreamOpened tells the close step whether a stream is open.
Imports System.Net
Imports XenAPI
Imports System.IO

''' <summary>
''' Streams one export from the host into OutputFileName. Data goes to a ".tmp" file first, which is
''' renamed on success and deleted on failure, except that a failed rename keeps it.
''' </summary>
Public Class XENExporter
    Private _VirtualMode As Boolean
    Private _VirtualModeURL As String = String.Empty
    Private DownloadFileStream As FileStream
    Private username, password As String
    ''' <summary>
    ''' Total bytes read from the HTTP stream in the current StartDownload; it is reset to 0 at the
    ''' start and passed to Downloading.
    ''' </summary>
    Friend BytesDone As Int64 = 0
    ''' <summary>
    ''' Length of the output stream, measured only at each progress report, so it lags BytesDone
    ''' between reports.
    ''' </summary>
    Friend BytesSaved As Int64 = 0
    Dim ByteBuffer As Integer = 0
    Private m_ExportFileName As String = String.Empty
    ''' <summary>
    ''' Text gathered by BinaryTool.GetOffset from the start of the export when UUID is set; in
    ''' compressed mode a non-empty value is stored as an ova.xml entry on a successful close.
    ''' </summary>
    Private XMLInfo As String = String.Empty

    Event Downloading(ByVal Size As Int64, ByVal SizeSaved As Int64)
    Event DownloadStarted(ByVal FileName As String, ByVal DownloadSize As Int64)
    Event DownloadDone(ByVal FileName As String)
    Event DownloadCancel(ByVal ByUser As Boolean, ByVal ex As System.Exception)

    Dim crc As New ICSharpCode.SharpZipLib.Checksum.Crc32
    Dim ZipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
    Public ZipOutputStream As ICSharpCode.SharpZipLib.Zip.ZipOutputStream
    ''' <summary>
    ''' Polled after every read; setting it ends the copy loop before the next chunk is written and
    ''' makes the download fail with no exception as reason.
    ''' </summary>
    Public Cancel As Boolean = False
    Private _StreamOpened As Boolean
    Public _UUID As String = String.Empty
    Private _ExportStart As Date
    Private m_OutputFileName As String
    Private m_CompressLevel As Integer
    Private m_Compress As Boolean = False
    Private _Session As Session
    ''' <summary>
    ''' When non-empty, the copy loop stops as soon as the text of a single chunk ends with this
    ''' string.
    ''' </summary>
    Public WaitForEndString As String = String.Empty
    ''' <summary>
    ''' Set by DownloadFileStreamClose and CreateOutputStream, and read by StartDownload to turn a
    ''' failure inside them into the reason passed to DownloadCancel.
    ''' </summary>
    Private _CloseError As System.Exception
    Private _OpenError As System.Exception

    Property UUID() As String
        Get
            Return _UUID
        End Get
        Set(ByVal value As String)
            _UUID = value
        End Set
    End Property

    Property VirtualModeURL() As String
        Get
            Return _VirtualModeURL
        End Get
        Set(ByVal value As String)
            _VirtualModeURL = value
        End Set
    End Property

    Property ExportStart() As Date
        Get
            Return _ExportStart
        End Get
        Friend Set(ByVal value As Date)
            _ExportStart = value
        End Set
    End Property

    ''' <summary>
    ''' Measured from _ExportStart, which StartDownload resets, so it covers the current or most
    ''' recent download.
    ''' </summary>
    ReadOnly Property ExportDauer() As System.TimeSpan
        Get
            Return Now.Subtract(Me._ExportStart)
        End Get
    End Property

    Public ReadOnly Property OutputFileName() As String
        Get
            Return m_OutputFileName
        End Get
    End Property

    Public Property CompressLevel() As Integer
        Get
            Return m_CompressLevel
        End Get
        Set(ByVal value As Integer)
            m_CompressLevel = value
        End Set
    End Property

    Public Property Compress() As Boolean
        Get
            Return m_Compress
        End Get
        Set(ByVal value As Boolean)
            m_Compress = value
        End Set
    End Property

    Friend ReadOnly Property Session() As Session
        Get
            Return _Session
        End Get
    End Property

    Public Sub New(ByVal Session As Session, ByVal userNameValue As String, ByVal passWordValue As String)
        username = userNameValue
        password = passWordValue
        _Session = Session
        _ExportStart = Now
        CompressLevel = 1
    End Sub

    Public ReadOnly Property DownloadFileName() As String
        Get
            Return m_ExportFileName
        End Get
    End Property

    ''' <summary>
    ''' Copied to the HTTP stream's ReadTimeout and WriteTimeout, which are in milliseconds, so the
    ''' default is about 11.6 days.
    ''' </summary>
    Private _ReadTimeOut As Integer = 999999999
    Private _WriteTimeOut As Integer = 999999999
    ''' <summary>
    ''' When True, a WebException with status Timeout counts as success, so whatever was written so
    ''' far is kept and renamed to the target.
    ''' </summary>
    Private _AllowTimeOut As Boolean = False

    Public Property ReadTimeOut() As Integer
        Get
            Return _ReadTimeOut
        End Get
        Set(ByVal value As Integer)
            _ReadTimeOut = value
        End Set
    End Property

    Public Property WriteTimeOut() As Integer
        Get
            Return _WriteTimeOut
        End Get
        Set(ByVal value As Integer)
            _WriteTimeOut = value
        End Set
    End Property

    Public Property AllowTimeOut() As Boolean
        Get
            Return _AllowTimeOut
        End Get
        Set(ByVal value As Boolean)
            _AllowTimeOut = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the copy ended without error or cancel, the sink closed cleanly and
    ''' the rename worked; once the Try is entered, the Finally block raises either DownloadDone or
    ''' DownloadCancel.
    ''' </summary>
    Public Function StartDownload(ByVal url As String, ByVal TargetFileName As String, Optional ByVal UseCredentials As Boolean = True) As Boolean
        Dim Erg As Boolean = True
        Dim _Reason As System.Exception = Nothing
        _ExportStart = Now
        Cancel = False
        BytesDone = 0
        BytesSaved = 0

        ' With Compress on, "backup" becomes "backup.zip"; TargetFileName itself is reassigned, so
        ' the temp file is "backup.zip.tmp" and the rename target also ends in ".zip".
        If Me.Compress Then
            If System.IO.Path.GetExtension(TargetFileName) <> ".zip" Then
                TargetFileName = TargetFileName & ".zip"
            End If
            m_OutputFileName = TargetFileName
        Else
            m_OutputFileName = TargetFileName
        End If
        m_ExportFileName = m_OutputFileName

        Dim swThroughput As Stopwatch = New Stopwatch()
        swThroughput.Start()
        Dim httpStream As Stream = Nothing
        Dim reader As BinaryReader = Nothing

        Try

            Dim pfad = System.IO.Path.GetPathRoot(OutputFileName)

            Dim Aktuell As New DriveSpace(pfad)
            ' This first check always runs, while the recheck inside the loop runs only when
            ' Aktuell.IsValid.
            If Aktuell.FreeSpace < 50 Then
                Throw New Exception("Free space on target folder < 50 megabyte! (Aborting)")
            End If

            Dim proxy As WebProxy = Nothing

            httpStream = XenAPI.HTTP.GET(New Uri(url), proxy, 10000)

            XMLInfo = String.Empty

            httpStream.ReadTimeout = Me.ReadTimeOut
            httpStream.WriteTimeout = Me.WriteTimeOut
            reader = New BinaryReader(httpStream)
            ' Daten laden

            If CreateOutputStream() Then

                Dim WertDone As Int64

                Dim BytesToRead As Integer = 0

                Dim ByteArray As Byte()
                ' ReDim takes an upper bound, so the buffer holds 128*1024+1 = 131073 bytes, and
                ' each Read asks for that many.
                ReDim ByteArray(128 * 1024)
                Dim ByteDone As Int32 = 0
                ' Length is never updated, so DownloadStarted always receives -1 as the size.
                Dim Length As Int64 = -1
                Dim doSearchOffset As Boolean = True
                Dim OffSetSearchCounter As Integer = 512

                RaiseEvent DownloadStarted(TargetFileName, Length)
                While True

                    WertDone = CType(reader.Read(ByteArray, 0, ByteArray.Length), Int64)
                    If Me.BytesDone = 0 Then
                    End If

                    ' A zero-byte read means the stream ended; because Cancel is checked before
                    ' writing, the chunk read when Cancel is seen is dropped.
                    If WertDone = 0 Or Cancel = True Then Exit While

                    If Me.BytesDone = 0 Then

                    End If


                    ' The first offset search gets 512 as its counter and later ones get 0, each
                    ' appending its result to XMLInfo while doSearchOffset stays True.
                    If Not Me.UUID = String.Empty Then
                        If doSearchOffset Then

                            XMLInfo = XMLInfo & Xen.Backup.BinaryTool.GetOffset(ByteArray, OffSetSearchCounter, doSearchOffset)
                            OffSetSearchCounter = 0
                        End If
                    End If
                    ' Only WertDone bytes are written, since a read may fill just part of the
                    ' buffer.
                    If Compress Then
                        ZipOutputStream.Write(ByteArray, 0, CInt(WertDone))
                    Else
                        DownloadFileStream.Write(ByteArray, 0, CInt(WertDone))
                    End If

                    Me.BytesDone = Me.BytesDone + WertDone

                    ' Restarting the stopwatch after each recheck limits free-space checks to
                    ' about one per 5 seconds; a failed check throws into the general handler.
                    If Aktuell.IsValid Then

                        If swThroughput.IsRunning AndAlso swThroughput.ElapsedMilliseconds > 5000 Then
                            Dim Neu As New DriveSpace(pfad)
                            If Neu.FreeSpace < 50 Then
                                Throw New Exception("Available space on target drive is less than 50 megabyte! (Aborting)")
                            End If
                            swThroughput = New Stopwatch()
                            swThroughput.Start()
                        End If

                    End If

                    Dim ReportAfterMegs As Double = 5
                    ' ByteDone counts bytes since the last report; the chunk read once it reaches
                    ' 5242880 is not added, and the counter restarts at 0. If every read fills the
                    ' buffer, 40 chunks bring it to 5242920, so the 41st triggers a flush and a
                    ' Downloading event.
                    If ByteDone < (ReportAfterMegs * 1024 * 1024) Then
                        ByteDone = CInt(ByteDone + WertDone)
                    Else

                        If Compress Then
                            ZipOutputStream.Flush()
                            BytesSaved = ZipOutputStream.Length
                        Else

                            DownloadFileStream.Flush()
                            BytesSaved = DownloadFileStream.Length
                        End If

                        RaiseEvent Downloading(BytesDone, BytesSaved)
                        ByteDone = 0
                    End If

                    If Not Me.WaitForEndString = String.Empty Then
                        ' Only the current chunk's text is tested, so a marker split across two
                        ' reads, or followed by more bytes in the same read, does not stop the
                        ' loop.
                        Dim txt As String = Xen.Backup.BinaryTool.GetStringFromBytes(ByteArray, 0, CInt(WertDone))
                        If txt.EndsWith(WaitForEndString) Then Exit While
                    End If


                End While
                ' Ending through Cancel returns False with _Reason still Nothing.
                If Cancel Then Erg = False
            Else
                ' CreateOutputStream caught its own exception, and that exception becomes the
                ' reason.
                _Reason = _OpenError
                Erg = False
            End If


        Catch ex As TimeoutException

            _Reason = ex
            Erg = False
        Catch ex As WebException

            ' Only a timeout status can be excused, and only when AllowTimeOut is set; any other
            ' web error fails the download.
            Select Case ex.Status
                Case WebExceptionStatus.Timeout
                    If Me.AllowTimeOut Then
                        Erg = True
                    Else
                        _Reason = ex
                        Erg = False
                    End If
                Case Else
                    _Reason = ex
                    Erg = False
            End Select
        Catch ex As System.Exception
            _Reason = ex
            Erg = False
        Finally
            If Not swThroughput Is Nothing Then
                If swThroughput.IsRunning Then
                    swThroughput.Stop()
                    swThroughput = Nothing
                End If
            End If

            Try
                ' Closing the BinaryReader also closes httpStream, so the stream is closed
                ' directly only when no reader was created.
                If Not reader Is Nothing Then
                    reader.Close()
                ElseIf Not httpStream Is Nothing Then
                    httpStream.Close()
                End If
            Catch ex As System.Exception
            End Try

            If Not OutputFileName = String.Empty Then
                ' The sink is aborted when the download has already failed; after a success, an
                ' error while closing turns the result into a failure.
                DownloadFileStreamClose(Not Erg)
                If Erg AndAlso Not _CloseError Is Nothing Then
                    _Reason = _CloseError
                    Erg = False
                End If
            End If

            If Erg = True Then
                Try
                    ' Errors from Rename, such as an existing target, fail the download, and the
                    ' ".tmp" file stays in place.
                    If System.IO.File.Exists(TargetFileName & ".tmp") = True Then
                        Rename(TargetFileName & ".tmp", TargetFileName)
                    End If
                Catch ex As System.Exception
                    _Reason = ex
                    Erg = False
                End Try
                If Erg Then
                    RaiseEvent DownloadDone(TargetFileName)
                Else
                    ' Here the rename failed, and _Reason holds its exception.
                    RaiseEvent DownloadCancel(Erg, _Reason)
                End If
            Else
                Try
                    If System.IO.File.Exists(TargetFileName & ".tmp") Then
                        Kill(TargetFileName & ".tmp")
                    End If
                Catch ex As System.Exception

                End Try
                ' The first argument is Erg, which is False on this branch, whether the loop ended
                ' by Cancel or by an error.
                RaiseEvent DownloadCancel(Erg, _Reason)
            End If
        End Try
        Return Erg
    End Function

    ''' <summary>
    ''' Opens OutputFileName plus ".tmp" and returns whether it opened; a failure is stored in
    ''' _OpenError instead of being thrown, and _StreamOpened records the outcome for
    ''' DownloadFileStreamClose.
    ''' </summary>
    Private Function CreateOutputStream() As Boolean
        _OpenError = Nothing
        Try
            If Me.Compress Then
                ZipOutputStream = New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(System.IO.File.Create(OutputFileName & ".tmp"))
                ZipOutputStream.SetLevel(CompressLevel)

                ' The export entry is opened before the copy loop, so the loop can write straight
                ' into ZipOutputStream.
                ZipEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry("Export.xva")
                ZipEntry.Comment = "XENBackup File"
                ZipEntry.DateTime = Now
                ZipEntry.ZipFileIndex = 1
                ZipEntry.CompressionMethod = ICSharpCode.SharpZipLib.Zip.CompressionMethod.Deflated

                ZipOutputStream.PutNextEntry(ZipEntry)
                _StreamOpened = True
            Else
                DownloadFileStream = New System.IO.FileStream(OutputFileName & ".tmp", System.IO.FileMode.Create)
                _StreamOpened = True
            End If

        Catch ex As Exception
            _StreamOpened = False
            _OpenError = ex
        Finally

        End Try
        Return _StreamOpened
    End Function

    ''' <summary>
    ''' Closes whichever sink CreateOutputStream opened; Abort skips the ova.xml entry and the zip
    ''' Finish step, and any error is stored in _CloseError rather than thrown.
    ''' </summary>
    Friend Sub DownloadFileStreamClose(ByVal Abort As Boolean)
        _CloseError = Nothing
        Try
            If _StreamOpened Then

                If Me.Compress Then
                    If Not Abort Then
                        Try
                            ' Errors while adding ova.xml are swallowed, so a missing info entry
                            ' does not fail the download.
                            If Not XMLInfo = String.Empty Then
                                ZipEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry("ova.xml")
                                ZipEntry.Comment = "XENBackup Info File"
                                ZipEntry.DateTime = Now
                                ZipEntry.ZipFileIndex = 2
                                ZipEntry.Size = XMLInfo.Length
                                ZipOutputStream.PutNextEntry(ZipEntry)
                                Dim bytes As Byte() = Xen.Backup.BinaryTool.GetBytesFromString(XMLInfo)
                                ZipOutputStream.Write(bytes, 0, bytes.Length)
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    If Not ZipOutputStream Is Nothing Then
                        If Not Abort Then
                            ' Finish completes the zip archive; an aborted archive is closed
                            ' without it, and StartDownload deletes it anyway.
                            ZipOutputStream.Finish()
                        End If
                        ZipOutputStream.Close()

                    End If
                Else
                    If Not DownloadFileStream Is Nothing Then
                        DownloadFileStream.Flush()
                        DownloadFileStream.Close()
                    End If
                End If

            End If
        Catch ex As Exception
            _CloseError = ex
        Finally
            ' Reset in every case, so a second call does nothing until CreateOutputStream opens a
            ' stream again.
            _StreamOpened = False
        End Try
    End Sub

End Class
