' Installs the Windows service under an account chosen from setup parameters, then optionally
' starts it and sets its recovery actions. Install sets the account on ServiceProcessInstaller1
' before the base install runs in its Finally block, so any account change must happen before that
' call. After the service is registered, the ServiceInstaller1 AfterInstall handler starts it when
' AUTORUN is true. OnAfterInstall then writes failure actions through the service control manager.
' Commit, Rollback and Uninstall only wrap the base calls.
Imports System.Configuration.Install
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Windows.Forms

Imports Progress


Public Class ProjectInstaller

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub


    ''' <summary>
    ''' Like Commit and Rollback, an exception from the base call is shown in a message box and not
    ''' rethrown, so the setup process does not see the failure.
    ''' </summary>
    Public Overrides Sub Uninstall(ByVal stateSaver As System.Collections.IDictionary)
        Try
            MyBase.Uninstall(stateSaver)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "UnInstall", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Overrides Sub Commit(ByVal savedState As System.Collections.IDictionary)
        Try
            MyBase.Commit(savedState)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Commit", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Overrides Sub Rollback(ByVal savedState As System.Collections.IDictionary)
        Try
            MyBase.Rollback(savedState)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Rollback", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        Dim i As ShowProgress = Nothing
        Try
            i = New ShowProgress(Nothing, "Dienst wird installiert....")
            i.UpdateProgress(50, "Dienst wird installiert...")
            ' Context.Parameters returns Nothing for a missing key, so ToString throws here; the
            ' empty Catch swallows it and the account set by the designer is installed unchanged.
            Dim ServiceActStart = Context.Parameters("SERVICE_TYPE").ToString

            Dim ServiceType = ServiceActStart

            ' Only "Local" and "User" change the account; any other value leaves
            ' ServiceProcessInstaller1 as InitializeComponent configured it.
            Select Case ServiceType
                Case "Local"
                    i.UpdateProgress(50, "Dienst wird installiert (LOCAL)...")
                    ServiceProcessInstaller1.Account = ServiceAccount.LocalSystem
                Case "User"
                    i.UpdateProgress(50, "Dienst wird installiert (USER)...")
                    ServiceProcessInstaller1.Account = ServiceAccount.User
                    If Context.Parameters.ContainsKey("SERVICE_USER") Then
                        Dim username As String = Context.Parameters("SERVICE_USER").ToString
                        Dim pass As String = Context.Parameters("SERVICE_PASSWORD")

                        If Not username.Contains("\") Then
                            If Not username.Contains("@") Then
                                username = ".\" & username
                            End If
                        End If

                        ServiceProcessInstaller1.Username = username
                        ServiceProcessInstaller1.Password = pass

                    End If
            End Select

        Catch ex As Exception

        Finally
            ' The base install runs even when parameter handling threw, using whatever account
            ' values were set before the exception.
            MyBase.Install(stateSaver)
            If Not i Is Nothing Then
                i.Dispose()
                i = Nothing
            End If
        End Try
    End Sub

    Private Sub ServiceInstaller1_AfterInstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles ServiceInstaller1.AfterInstall
        Try
            ' The comparison ignores case; a missing AUTORUN key makes ToLower throw on Nothing,
            ' and the outer Catch then skips starting the service.
            If Context.Parameters("AUTORUN").ToLower = "true" Then
                Dim i As ShowProgress = Nothing
                Dim sc As ServiceProcess.ServiceController = Nothing
                Try
                    Cursor.Current = Cursors.WaitCursor

                    i = New ShowProgress(Nothing, "Dienst wird gestartet....")
                    i.UpdateProgress(50, "Dienst wird gestartet...")
                    'Services laufen in der Systemsession (dort wird dann auch der Dienst auf Autostart
                    'gesetzt. In der ProjectInstaller Dim, wird also der Dienst im Kontext der 
                    'Systemsession gestartet.
                    sc = New ServiceProcess.ServiceController("XENBackupSrv")

                    If Not sc Is Nothing Then
                        Dim State = sc.Status
                        'started / starting / stopped / stopping
                        If State = ServiceProcess.ServiceControllerStatus.Stopped Then
                            sc.Start()
                        End If
                    End If

                Catch ex As Exception

                Finally
                    If Not sc Is Nothing Then
                        sc.Dispose()
                        sc = Nothing
                    End If
                    If Not i Is Nothing Then
                        i.Dispose()
                        i = Nothing
                    End If
                    System.Windows.Forms.Cursor.Current = Cursors.Default
                End Try
            End If
        Catch ex As Exception

        Finally
        End Try
    End Sub

    Protected Overrides Sub OnAfterInstall(ByVal savedState As System.Collections.IDictionary)

        ' The base call raises this installer's AfterInstall event; the service is already
        ' registered by now, so OpenService below can find it by ServiceInstaller1.ServiceName.
        MyBase.OnAfterInstall(savedState)

        Dim fSucess As Boolean


        Dim SCAction(2) As SC_ACTION

        ' Handles are held as Integer and anything below 1 counts as failure, since the service
        ' control manager returns a null handle on error.
        Dim hSCManager As Integer
        Dim hService As Integer
        Dim hLock As Integer

        Dim fRet As Boolean
        Dim fRet1 As Boolean

        Dim hSCActions As IntPtr = Nothing

        Try

            hSCManager = OpenSCManager(vbNullString, vbNullString, ServiceControlManagerType.SC_MANAGER_ALL_ACCESS)

            If hSCManager < 1 Then
                Exit Sub
            End If

            hLock = LockServiceDatabase(hSCManager)

            If hLock < 1 Then
                Exit Sub
            End If

            hService = OpenService(hSCManager, Me.ServiceInstaller1.ServiceName, ACCESS_TYPE.SERVICE_ALL_ACCESS)

            If hService < 1 Then
            End If

            Dim FailureActions As SERVICE_FAILURE_ACTIONS
            ' dwResetPeriod is in seconds: after 600 seconds without a failure the failure count
            ' resets, so the next failure again gets the first action.
            FailureActions.dwResetPeriod = 600
            FailureActions.lpRebootMsg = "Service failed to start!"
            FailureActions.lpCommand = "SomeCommand.exe Param1 Param2"
            FailureActions.cActions = SCAction.Length

            ' Delays are in milliseconds: the first two failures restart the service after 20
            ' seconds, and the third and all later failures take no action, since the last entry
            ' repeats for further failures.
            SCAction(0).Delay = 20000
            SCAction(0).SCActionType = SC_ACTION_TYPE.SC_ACTION_RESTART
            SCAction(1).Delay = 20000
            SCAction(1).SCActionType = SC_ACTION_TYPE.SC_ACTION_RESTART
            SCAction(2).Delay = 20000
            SCAction(2).SCActionType = SC_ACTION_TYPE.SC_ACTION_NONE

            'An array of type SC_ACTION used in the 
            'SERVICE_FAILURE ACTIONS' Type are to be
            'maversed as a Pointer.  This is done by
            'Allocating unmanaged memory to a pointer
            'via AllocHGlobal and copying the array 
            'To it with the CopyMemory function.

            hSCActions = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(SC_ACTION)) * 3)

            ' The byte count is three SC_ACTION sizes, matching the three-element array and
            ' cActions; resizing the array needs the allocation and this copy changed too.
            CopyMemory(hSCActions, SCAction, Marshal.SizeOf(GetType(SC_ACTION)) * 3)

            FailureActions.lpsaActions = hSCActions.ToInt32

            fSucess = ChangeServiceConfig2(hService, InfoLevel.SERVICE_CONFIG_FAILURE_ACTIONS, FailureActions)

            If fSucess = False Then
            End If

        Catch ex As Exception

        Finally

            Marshal.FreeHGlobal(hSCActions)

            If hService > 0 Then
                fRet = CloseServiceHandle(hService)
            End If

            fRet1 = UnlockServiceDatabase(hLock)

            If hSCManager > 0 Then
                fRet = CloseServiceHandle(hSCManager)
            End If

        End Try
    End Sub

End Class
