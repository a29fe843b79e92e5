' Keeps one SessionItem per XenServer, in a typed list that can be searched by server ID. Each
' SessionItem starts a background login as soon as it is constructed and stores the server info on
' success; loggedin stays false until that completes. Task progress is tracked lazily. The first
' TaskProgress call for a task reference creates and starts a XenTaskListener and caches it by
' reference, and later calls read its progress. The listener's TaskGone event removes it from the
' cache again. HostVirtualSize only reads listeners that TaskProgress has already registered.
Imports System.Threading
Imports XenAPI

#Region "Session Pool"
''' <summary>
''' Keeps the collection out of the designer toolbox and design surface.
''' </summary>
<System.ComponentModel.ToolboxItem(False)>
<System.ComponentModel.DesignTimeVisible(False)>
Public Class SessionCollection
    Inherits ArrayList

    Public Shadows Sub Clear()
        If Count > 0 Then
            MyBase.Clear()
        End If
    End Sub

    Public Shadows Function Add(ByVal Item As SessionItem) As Integer
        Return MyBase.Add(Item)
    End Function

    ''' <summary>
    ''' The cast fails with InvalidCastException if a non-SessionItem reached the list through the
    ''' untyped base methods.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As SessionItem
        Get
            Return CType(MyBase.Item(Index), SessionItem)
        End Get
    End Property

    ''' <summary>
    ''' Linear scan that returns the first item with a matching ID, or Nothing; with duplicate IDs
    ''' later items are never found.
    ''' </summary>
    Public ReadOnly Property ItemByServerID(ByVal ServerID As Integer) As SessionItem
        Get
            For i As Integer = 0 To Count - 1
                If MyBase.Item(i).ServerID = ServerID Then
                    Return MyBase.Item(i)
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Overloads Function IndexOf(ByVal value As SessionItem) As Integer
        Return MyBase.IndexOf(value)
    End Function

    Public Function ContainsServerID(ByVal ServerID As Integer) As Boolean

        For i As Integer = 0 To Count - 1
            If MyBase.Item(i).ServerID = ServerID Then Return True
        Next

        Return False
    End Function
End Class

Public Class SessionItem

    Friend Server As Xen.Backup.XENServer = Nothing
    ''' <summary>
    ''' Listeners keyed by task opaque reference; entries are added by listentask and removed by
    ''' TaskGone.
    ''' </summary>
    Private knowntasks As New Dictionary(Of String, XenTaskListener)
    Private _ServerID As Integer
    Public ReadOnly Property ServerID() As Integer
        Get
            Return _ServerID
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 for an empty reference, for a task not yet registered through TaskProgress, or
    ''' when the listener has no "virtualsize" host property.
    ''' </summary>
    Friend Function HostVirtualSize(ByVal Task As String) As Long
        If Task = String.Empty Then
            Return 0
        Else
            Try
                If knowntasks.ContainsKey(Task) Then
                    Dim t As XenTaskListener = knowntasks(Task)
                    If t.HostProperties.ContainsKey("virtualsize") Then
                        Return CLng(t.HostProperties("virtualsize"))
                    Else
                        Return 0
                    End If
                Else
                    Return 0
                End If
            Catch ex As Exception
            End Try
        End If
    End Function

    ''' <summary>
    ''' For an unknown task, the first call starts a listener and returns 0; later calls return the
    ''' listener's Progress; any exception yields -1.
    ''' </summary>
    Friend Function TaskProgress(ByVal Task As String, ByVal VMUUID As String) As Double

        If Task = String.Empty Then
            Return 0
        Else
            Try
                If knowntasks.ContainsKey(Task) Then
                    Dim t As XenTaskListener = knowntasks(Task)
                    Return t.Progress
                Else
                    listentask(Task, VMUUID)
                    Return 0
                End If
            Catch ex As XenAPI.Failure
                Return -1
            Catch ex1 As Exception
                Return -1
            End Try
        End If

    End Function

    Private Sub listentask(ByVal TaskRef As String, ByVal VMUUID As String)

        Dim Taskobj As New XenRef(Of XenAPI.Task)(TaskRef)
        Dim Task As New XenTaskListener(ServerID, "Task", "", Taskobj, False)
        Task.HostUUID = VMUUID
        Task.AutoResolveHostProperties = True
        ' The task belongs to the service, which destroys it itself.
        Task.DestroyWhenDone = False
        AddHandler Task.TaskGone, AddressOf TaskGone
        ' Registered before Start, so the task is already in the cache whenever TaskGone fires.
        knowntasks.Add(TaskRef, Task)
        Task.Start()
    End Sub

    Private Sub TaskGone(ByVal Sender As Object, ByVal e As EventArgs)
        Dim t As XenTaskListener = TryCast(Sender, XenTaskListener)
        If Not t Is Nothing Then
            ' Unsubscribing drops this item's reference from the listener's event.
            RemoveHandler t.TaskGone, AddressOf TaskGone
            If knowntasks.ContainsKey(t.Task.opaque_ref) Then
                Try
                    knowntasks.Remove(t.Task.opaque_ref)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Public ReadOnly Property loggedin() As Boolean
        Get
            If Not Server Is Nothing Then
                Return Server.LoggedIn
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns at once; Server stays Nothing until the background login thread assigns it.
    ''' </summary>
    Sub New(ByVal ServerID As Integer)
        _ServerID = ServerID
        Dim login As New Thread(AddressOf AsyncLogin)
        login.IsBackground = True
        login.Start()
    End Sub

    Private Sub AsyncLogin()
        Try
            ' If the lookup throws, Server stays Nothing and loggedin keeps returning false.
            Server = MainApp.XenDataTool.GetServerInfo(ServerID)
        Catch ex As Exception

        End Try
    End Sub
End Class
#End Region
