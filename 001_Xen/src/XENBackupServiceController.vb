Imports System.ServiceProcess

''' <summary>This Class monitors the XENBackup-Service and makes some Service controls for the User available.</summary>
<System.ComponentModel.DefaultEvent("ServiceConnect"), _
System.ComponentModel.DefaultProperty("Owner")> _
Public Class XENBackupServiceController
    Inherits System.ComponentModel.Component

    'Holds the Name of the Service
    Private Const ServiceName As String = "XenBackup Dienst"
    'This is the Node that is displaying the Status and the Menu
    Private WithEvents _RootNode As DevComponents.AdvTree.Node
    'This timer checks the Status of the Service on a regular Basis
    Private WithEvents Timer As Timers.Timer
    'The Menu is stored here
    Private ContextMenu As DevComponents.DotNetBar.ContextMenuBar
    Private mnu_Service As DevComponents.DotNetBar.ButtonItem
    Private WithEvents mnu_ServiceStart As DevComponents.DotNetBar.ButtonItem
    Private WithEvents mnu_ServiceStop As DevComponents.DotNetBar.ButtonItem
    'Events 
    Public Event ServiceConnect()
    Public Event ServiceDisconnect()

    Dim _Owner As System.ComponentModel.IComponent
    ''' <summary>IComponent to which component is added. This is the Parent for this Component</summary>
    Public Property Owner() As System.ComponentModel.IComponent
        Get
            Return _Owner
        End Get
        Set(ByVal value As System.ComponentModel.IComponent)
            _Owner = value
        End Set
    End Property

    ''' <summary>Creates a new Instance of the <c>XENBackupServiceController</c></summary>
    Public Sub New()
    End Sub

    ''' <summary>Creates a new Instance of the <c>XENBackupServiceController</c></summary>
    ''' <param name="Owner">The Parent of this Control</param>
    Public Sub New(ByVal Owner As System.ComponentModel.IComponent)
        _Owner = Owner
    End Sub

    ''' <summary>Creates a new Instance of the <c>XENBackupServiceController</c></summary>
    ''' <param name="RootNode">RootNode for displayed Nodes</param>
    ''' <param name="ServiceContentMenu">Node in the RootNode for Menu</param>
    Public Sub New(ByVal RootNode As DevComponents.AdvTree.Node, ByVal ServiceContentMenu As DevComponents.DotNetBar.ButtonItem)
        ' Only this constructor sets the node and menu that CheckStatus and the right-click
        ' handler use.
        _RootNode = RootNode

        ContextMenu = New DevComponents.DotNetBar.ContextMenuBar
        ContextMenu.AutoHide = True

        CreateContextMenu(ServiceContentMenu)
    End Sub

#Region "Timermanagement"
    ''' <summary>Starts the Timer for automatic Refresh of Service Status. the Timer gets refreshed with a rate of 5 seconds.</summary>
    Friend Sub StartTimer()
        ' Elapsed runs on a thread-pool thread; it hands CheckStatus to the tree's UI thread once
        ' the node belongs to a tree.
        Timer = New Timers.Timer(5000)
        Timer.Start()

        ' Checks once right away so the icon does not wait for the first 5-second tick.
        CheckStatus()
    End Sub

    Private Sub CheckStatus()

        Dim objController As ServiceController = Nothing

        ' -1 is no ServiceControllerStatus value, so the first successful read always counts as a
        ' change and sets the icon.
        Dim CurrentStatus As ServiceControllerStatus = -1

        ' Static keeps the last seen status between calls on this instance. Only a change redraws
        ' the icon or raises an event.
        Static LastStatus As ServiceControllerStatus = -1

        ' The first matching Catch wins. These three exceptions leave the icon unchanged; only
        ' other exceptions show the error icon. Keep Exception last.
        Try
            objController = New ServiceController(ServiceName)
            CurrentStatus = objController.Status
            If Not LastStatus = CurrentStatus Then
                Select Case CurrentStatus
                    Case ServiceControllerStatus.PausePending, _
                         ServiceControllerStatus.Paused
                        _RootNode.Image = My.Resources.gear_pause
                    Case ServiceControllerStatus.StartPending
                        _RootNode.Image = My.Resources.gear_find
                    Case ServiceControllerStatus.Running
                        _RootNode.Image = My.Resources.gear_run
                    Case ServiceControllerStatus.Stopped, _
                         ServiceControllerStatus.StopPending
                        _RootNode.Image = My.Resources.gear_stop
                    Case ServiceControllerStatus.ContinuePending
                        _RootNode.Image = My.Resources.gear_find
                End Select
            End If
        Catch ee As InvalidOperationException
        Catch eee As Reflection.TargetInvocationException
        Catch eeee As Threading.ThreadStartException
        Catch eeeee As Exception
            _RootNode.Image = My.Resources.gear_error
        Finally
            If objController IsNot Nothing Then objController.Dispose()
            ' After a failure CurrentStatus is still -1, so LastStatus goes back to -1 and the
            ' next successful read redraws the icon.
            If Not LastStatus = CurrentStatus Then
                LastStatus = CurrentStatus
                ' Only Running and Stopped raise events. Pending states only update LastStatus, so
                ' Running, then StopPending, then Stopped raises ServiceDisconnect once, at
                ' Stopped.
                Select Case CurrentStatus
                    Case ServiceControllerStatus.Running
                        RaiseEvent ServiceConnect()
                    Case ServiceControllerStatus.Stopped
                        RaiseEvent ServiceDisconnect()

                End Select
            End If
        End Try

    End Sub
#End Region

#Region "Eventhandlings"
    ''' <summary>This is the Timer Event that gets thrown, when the Timer is expired</summary>
    Private Sub Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer.Elapsed
        Dim Tree As Windows.Forms.Control = _RootNode.TreeControl
        If Tree IsNot Nothing AndAlso Tree.InvokeRequired Then
            Tree.BeginInvoke(New Windows.Forms.MethodInvoker(AddressOf CheckStatus))
        Else
            CheckStatus()
        End If
    End Sub

    Private Sub _RootNode_NodeMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _RootNode.NodeMouseDown

        If e.Button = Windows.Forms.MouseButtons.Right Then
            'Right Mouse Button is Pressed, so show the ContextMenu
            'get the Status of the Service to enable the Menuitems
            Dim Service As New ServiceController(ServiceName)

            Try
                ' Other states keep the enabled flags from the previous right-click.
                Select Case Service.Status
                    Case ServiceControllerStatus.Running
                        mnu_ServiceStart.Enabled = False
                        mnu_ServiceStop.Enabled = True
                    Case ServiceControllerStatus.Stopped
                        mnu_ServiceStart.Enabled = True
                        mnu_ServiceStop.Enabled = False
                End Select
            Catch ex As Exception
                ' If the status cannot be read, neither action is offered.
                mnu_ServiceStart.Enabled = False
                mnu_ServiceStop.Enabled = False
            End Try
            Service.Dispose()

            mnu_Service.Popup(Windows.Forms.Cursor.Position)

        End If
    End Sub
#End Region

#Region "ContextMenu"
    Private Sub CreateContextMenu(ByVal btn As DevComponents.DotNetBar.ButtonItem)
        ContextMenu.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        ' Clearing first leaves the passed button with just the two service items, even if it
        ' already had entries.
        btn.SubItems.Clear()
        mnu_Service = btn
        'create the Menuitem
        mnu_ServiceStart = New DevComponents.DotNetBar.ButtonItem("StartService")
        mnu_ServiceStart.Text = "Dienst starten"
        mnu_ServiceStop = New DevComponents.DotNetBar.ButtonItem("StopService")
        mnu_ServiceStop.Text = "Dienst stoppen"

        'add all subItems to the MainItem
        mnu_Service.SubItems.Add(mnu_ServiceStart)
        mnu_Service.SubItems.Add(mnu_ServiceStop)
    End Sub

    Private Sub mnu_ServiceStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_ServiceStart.Click
        Dim Service As New ServiceController(ServiceName, Environment.MachineName)
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Try
            ' Start and Stop only send the request and do not wait. The icon follows on a later
            ' timer tick.
            Service.Start()
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, ServiceName, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
        Service.Dispose()
        ' The Catch takes every exception, so the cursor is always reset.
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub

    Private Sub mnu_ServiceStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_ServiceStop.Click
        Dim Service As New ServiceController(ServiceName, Environment.MachineName)
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Try
            Service.Stop()
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, ServiceName, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
        Service.Dispose()
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub
#End Region

End Class
