' The Progress namespace that ProjectInstaller imports: its ShowProgress window and the Win32
' service manager declarations (advapi32, Windows only) that set the service's recovery actions.
Namespace Global.Progress

    ''' <summary>
    ''' Modeless window with a text and a progress bar, shown while the installer works.
    ''' </summary>
    Public Class ShowProgress
        Inherits Windows.Forms.Form

        ''' <summary>
        ''' Info is added before Bar, so it sits at the front of the z-order; Windows Forms docks
        ''' from the back, so the bar takes the bottom strip and the label fills the rest.
        ''' </summary>
        Private Bar As New Windows.Forms.ProgressBar With {.Dock = Windows.Forms.DockStyle.Bottom}
        Private Info As New Windows.Forms.Label With {.Dock = Windows.Forms.DockStyle.Fill}

        Public Sub New(ByVal Owner As Windows.Forms.IWin32Window, ByVal Text As String)
            Me.Text = Text
            Info.Text = Text
            FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            ControlBox = False
            StartPosition = Windows.Forms.FormStartPosition.CenterScreen
            ClientSize = New Drawing.Size(320, 70)
            Controls.AddRange(New Windows.Forms.Control() {Info, Bar})
            ' Show returns at once, and Refresh paints the window straight away, so it appears
            ' even while the installer keeps the same thread busy.
            Show(Owner)
            Refresh()
        End Sub

        Public Sub UpdateProgress(ByVal Percent As Integer, ByVal Text As String)
            ' Percent must stay within the bar's default 0 to 100 range, or ProgressBar.Value
            ' throws ArgumentOutOfRangeException.
            Bar.Value = Percent
            Info.Text = Text
            Refresh()
        End Sub
    End Class

    Friend Module ServiceManager
        Declare Function OpenSCManager Lib "advapi32.dll" (ByVal MachineName As String, ByVal DatabaseName As String, ByVal Access As ServiceControlManagerType) As Integer
        Declare Function OpenService Lib "advapi32.dll" (ByVal SCManager As Integer, ByVal ServiceName As String, ByVal Access As ACCESS_TYPE) As Integer
        Declare Function LockServiceDatabase Lib "advapi32.dll" (ByVal SCManager As Integer) As Integer
        Declare Function UnlockServiceDatabase Lib "advapi32.dll" (ByVal Lock As Integer) As Boolean
        ''' <summary>
        ''' A Declare without Ansi or Unicode marshals strings as ANSI, so this binds to
        ''' ChangeServiceConfig2A and the two strings in the structure are passed as ANSI.
        ''' </summary>
        Declare Function ChangeServiceConfig2 Lib "advapi32.dll" (ByVal Service As Integer, ByVal Level As InfoLevel, ByRef Info As SERVICE_FAILURE_ACTIONS) As Boolean
        Declare Function CloseServiceHandle Lib "advapi32.dll" (ByVal Handle As Integer) As Boolean
        ''' <summary>
        ''' Copies the SC_ACTION array into unmanaged memory whose address goes into lpsaActions;
        ''' Length is in bytes, eight per action (two 4-byte fields), so two actions take 16.
        ''' </summary>
        Declare Sub CopyMemory Lib "kernel32.dll" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByVal Source As SC_ACTION(), ByVal Length As Integer)
    End Module

    Public Enum ServiceControlManagerType
        SC_MANAGER_ALL_ACCESS = &HF003F
    End Enum

    Public Enum ACCESS_TYPE
        SERVICE_ALL_ACCESS = &HF01FF
    End Enum

    Public Enum InfoLevel
        SERVICE_CONFIG_FAILURE_ACTIONS = 2
    End Enum

    Public Enum SC_ACTION_TYPE
        SC_ACTION_NONE = 0
        SC_ACTION_RESTART = 1
    End Enum

    Public Structure SC_ACTION
        Public SCActionType As SC_ACTION_TYPE
        Public Delay As Integer
    End Structure

    ''' <summary>
    ''' Laid out like the Win32 structure: dwResetPeriod is in seconds, and cActions counts the
    ''' SC_ACTION entries that lpsaActions points to.
    ''' </summary>
    Public Structure SERVICE_FAILURE_ACTIONS
        Public dwResetPeriod As Integer
        Public lpRebootMsg As String
        Public lpCommand As String
        Public cActions As Integer
        Public lpsaActions As Integer
    End Structure

End Namespace
