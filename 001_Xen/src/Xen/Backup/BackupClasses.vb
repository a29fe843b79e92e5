' Keeps the progress counters of one backup task and turns them into display text, and shows the
' service connection state on the main form. JobProgressItem is filled by the caller through
' public fields, and StartDatum plus Running decide which text it produces. ServiceControlLabel
' takes its connected flag once, at construction. RefreshData then applies that flag to the form's
' status label and service button on the form's UI thread.
Imports XenOvf.Utilities

Namespace Xen.Backup

#Region "Jobs und Logging"
    Public Class JobProgressItem

        Public Typ As String = String.Empty
        Public ThreadGUID As String = String.Empty
        Public TaskUUID As String = String.Empty
        ''' <summary>
        ''' When Running is false this is shown as the scheduled start; when Running is true it is
        ''' the base for elapsed time and throughput.
        ''' </summary>
        Public StartDatum As DateTime
        Public TotalSize As Long = 0
        Public CurrentSize As Long = 0
        Public SavedSize As Long = 0
        Public Progress As Integer = 0
        Public JobID As Integer
        Public TaskID As Integer
        Public MachineID As Integer
        Public MachineName As String = String.Empty
        Public ServerID As Integer
        Public ServerName As String = String.Empty
        Public Running As Boolean = False

        Public Sub New(ByVal ServerID As Integer, ByVal MachineID As Integer, ByVal JobID As Integer, ByVal TaskID As Integer)
            Me.ServerID = ServerID
            Me.MachineID = MachineID
            Me.JobID = JobID
            Me.TaskID = TaskID
        End Sub

        ''' <summary>
        ''' While running, shows saved versus total bytes plus the rate from CurrentSize over the
        ''' elapsed time; otherwise shows the start date and time.
        ''' </summary>
        Public Function GetInfoText() As String
            If Running Then
                ' Elapsed time is the tick difference between now and StartDatum.
                Dim dauer As New TimeSpan(Now.Ticks - StartDatum.Ticks)
                Return DisplayTool.ConvertBytes(SavedSize) & " von " & DisplayTool.ConvertBytes(TotalSize) & " (" & DisplayTool.GetMBSec(dauer, CurrentSize) & ")"
            Else
                Return "Startet am " & Format(StartDatum, "short date") & " um " & Format(StartDatum, "short time") & " Uhr"
            End If
        End Function

        ''' <summary>
        ''' Returns the elapsed run time as hours:minutes:seconds, or "-" when the task is not
        ''' running.
        ''' </summary>
        Public Function GetDauerInfo() As String

            If Not Running Then Return "-"
            Dim ETASeconds As New TimeSpan
            Dim Uhrzeit As Date = Now
            Dim TotalSeconds As Long
            Dim Dauer As New TimeSpan(Uhrzeit.Ticks - StartDatum.Ticks)
            ' Hours come from the truncated TotalHours so they are not capped at 23: 26 h 5 min 3
            ' s gives 26, 5 and 3.
            Dim hs As Integer = CInt(Fix(Dauer.TotalHours))
            Dim ms As Integer = Dauer.Minutes
            Dim ss As Integer = Dauer.Seconds

            Dim tsize As Long = TotalSize
            Dim csize As Long = CurrentSize

            Dim bytesec As Long = 0
            ' Guarded so zero elapsed time gives a rate of 0 instead of a division by zero; 600 MB
            ' after 60 s gives 10 MB per second.
            If Dauer.TotalSeconds > 0 Then bytesec = CLng(csize / Dauer.TotalSeconds)
            If bytesec > 0 Then
                ' Remaining bytes divided by the rate gives the seconds left: 400 MB remaining at
                ' 10 MB/s gives 40 s.
                Dim berechnungssekunden As Double = (tsize - csize) / bytesec
                If berechnungssekunden > 0 Then
                    ETASeconds = New TimeSpan(0, 0, CInt(berechnungssekunden))
                Else
                    ETASeconds = New TimeSpan
                End If
            Else
                ETASeconds = New TimeSpan
            End If

            Dim duration As TimeSpan = ETASeconds.Duration
            Dim h As Integer = CInt(duration.TotalHours)
            Dim m As Integer = duration.Minutes
            Dim s As Integer = duration.Seconds

            ' "#00" pads each part to at least two digits, so the 26 h example above becomes
            ' "26:05:03".
            Dim tx As String = Format(hs, "#00") & ":" & Format(ms, "#00") & ":" & Format(ss, "#00")
            Return tx
        End Function
    End Class

#End Region

End Namespace

#Region "Labels"

Public Class ServiceControlLabel

    Private _EventLogCounter As Integer = 0
    Private _LastLogDate As DateTime
    Private _Conntected As Boolean
    Private _Control As fMain

    Public ReadOnly Property Control() As fMain
        Get
            Return _Control
        End Get
    End Property

    ''' <summary>
    ''' The connection state is fixed here, so showing a different state needs a new instance.
    ''' </summary>
    Public Sub New(ByVal Control As fMain, ByVal Connected As Boolean)
        _Control = Control
        _Conntected = Connected
    End Sub

    ''' <summary>
    ''' Invoke runs the update on the form's UI thread and blocks the caller until it finishes, so
    ''' the form's window handle must already exist.
    ''' </summary>
    Public Sub RefreshData()
        _Control.Invoke(New MethodInvoker(AddressOf ThreadSafeRefreshControl))
    End Sub

    ''' <summary>
    ''' RecalcSize comes before Refresh so the label is sized for the new text and image before it
    ''' is redrawn; any exception is swallowed.
    ''' </summary>
    Private Sub ThreadSafeRefreshControl()
        Try
            Select Case _Conntected
                Case False
                    Control.lblServiceStatus.Text = "Nicht verbunden"
                    Control.lblServiceStatus.Image = My.Resources.gear_find
                    Control.lblServiceStatus.RecalcSize()
                    Control.lblServiceStatus.Refresh()
                    Control.btnServiceControl.Enabled = False
                Case True
                    Control.lblServiceStatus.Text = "Verbunden"
                    Control.lblServiceStatus.Image = My.Resources.gear_ok
                    Control.lblServiceStatus.RecalcSize()
                    Control.lblServiceStatus.Refresh()
                    Control.btnServiceControl.Enabled = True
            End Select
        Catch ex As Exception

        Finally

        End Try
    End Sub

End Class

#End Region
