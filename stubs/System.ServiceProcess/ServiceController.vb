' Stand-in for Windows' service manager (System.ServiceProcess.ServiceController): controls the backup
' service as mono-service runs it. Settings: XENBACKUP_SERVICE_EXE (default XenBackup.exe beside this
' program) and XENBACKUP_SERVICE_LOCK (mono-service's lock file, default /tmp/XenBackup.lock).
Namespace System.ServiceProcess
    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Public Class ServiceController
        Inherits ComponentModel.Component

        Private Shared ReadOnly LockFile As String = If(Environment.GetEnvironmentVariable("XENBACKUP_SERVICE_LOCK"), "/tmp/XenBackup.lock")
        Private ReadOnly Name, Machine As String

        Public Sub New(ByVal name As String)
            Me.New(name, ".")
        End Sub

        Public Sub New(ByVal name As String, ByVal machineName As String)
            Me.Name = name
            Machine = machineName
        End Sub

        ''' <summary>The pid in mono-service's lock file while that process lives, else 0.</summary>
        Private Function Pid() As Integer
            If Not {"XENBACKUPSRV", "XENBACKUP DIENST"}.Contains(UCase(Name)) OrElse Not {".", UCase(Environment.MachineName)}.Contains(UCase(Machine)) Then
                Throw New InvalidOperationException("Service " & Name & " was not found on computer '" & Machine & "'.")
            End If
            Dim p As Integer
            If File.Exists(LockFile) AndAlso Integer.TryParse(File.ReadAllText(LockFile).Trim, p) AndAlso File.Exists("/proc/" & p & "/cmdline") AndAlso
               File.ReadAllText("/proc/" & p & "/cmdline").Contains("mono-service") Then Return p
            Return 0
        End Function

        Public ReadOnly Property Status() As ServiceControllerStatus
            Get
                ' Reads the lock file anew on each access and gives only Stopped or Running,
                ' whereas the real ServiceController caches status until Refresh and reports
                ' pending states.
                Return If(Pid() = 0, ServiceControllerStatus.Stopped, ServiceControllerStatus.Running)
            End Get
        End Property

        Public Sub Start()
            If Pid() <> 0 Then Throw New InvalidOperationException("An instance of the service is already running.")
            Dim exe As String = If(Environment.GetEnvironmentVariable("XENBACKUP_SERVICE_EXE"), Path.Combine(Path.GetDirectoryName(GetType(ServiceController).Assembly.Location), "XenBackup.exe"))
            Diagnostics.Process.Start("mono-service", String.Format("-l:""{0}"" -d:""{1}"" -m:XenBackup ""{2}""", LockFile, Path.GetDirectoryName(exe), exe)).WaitForExit()
        End Sub

        ''' <summary>Sends SIGTERM (mono-service then runs OnStop) and waits up to 60 s for the process to end.</summary>
        Public Sub [Stop]()
            Dim p As Integer = Pid()
            If p = 0 Then Throw New InvalidOperationException("Cannot stop service " & Name & ": it is not running.")
            Diagnostics.Process.Start("kill", "-TERM " & p).WaitForExit()
            ' Polls up to 600 times at 100 ms, unlike the real Stop, which returns without
            ' waiting.
            For i As Integer = 1 To 600
                If Pid() <> p Then Exit For
                Threading.Thread.Sleep(100)
            Next
        End Sub
    End Class
End Namespace
