' Shows and edits one XenServer host in a dialog. The caller passes a server node to the
' constructor and then calls LoadProperties. LoadProperties reads the host record over the XenAPI
' session and fills the name, description, status, version, storage, management-network and task
' panels. It keeps that record in LastHostData, so that SaveChanges, run by the OK button, sends
' only the name and description that differ from it. Each task button stores its task's opaque
' reference in Tag, which the task-menu handlers use to cancel or destroy server tasks and then
' remove the matching buttons.
Imports Xen
Imports XenAPI
Imports System.Threading
Imports XENBrowser

Public Class fServerProperties

    ''' <summary>
    ''' Set only by the constructor. Every member reaches the host reference and API sessions
    ''' through it, either directly or through the Server property.
    ''' </summary>
    Dim ServerNode As XenServerNode

    ''' <summary>
    ''' Gives the node's server object, whose Session is used for most API calls and whose
    ''' DisplayName titles the error boxes.
    ''' </summary>
    Private ReadOnly Property Server() As Xen.Backup.XENServer
        Get
            Return ServerNode.Server
        End Get
    End Property


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' The dialog result is set to OK only when the save succeeded. On failure SaveChanges has
        ' already shown the error, and the result is left unchanged.
        If (Me.SaveChanges) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Host record from the last LoadProperties run. SaveChanges compares against it and uses its
    ''' opaque_ref, so it is Nothing until LoadProperties has fetched the host.
    ''' </summary>
    Dim LastHostData As XenAPI.Host = Nothing

    ''' <summary>
    ''' Returns True even when nothing changed, and keeps its initial False when any call throws.
    ''' Each field goes to the server only when its text differs from the loaded record, so
    ''' unchanged fields cause no API call.
    ''' </summary>
    Private Function SaveChanges() As Boolean
        SaveChanges = False
        Try
            Cursor.Current = Cursors.WaitCursor
            If LastHostData.name_label <> tDisplayName.Text Then
                Host.set_name_label(ServerNode.Session, LastHostData.opaque_ref, tDisplayName.Text)
            End If

            If LastHostData.name_description <> tDescription.Text Then
                Host.set_name_description(ServerNode.Session, LastHostData.opaque_ref, tDescription.Text)
            End If
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Server.DisplayName)

        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Function

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub Dialog1_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Loading is left to LoadProperties. The debug tab is removed unless DisplayTool.InIDE is
    ''' true.
    ''' </summary>
    Public Sub New(ByVal ThisServer As XENBrowser.XenServerNode)

        InitializeComponent()
        Me.ServerNode = ThisServer

        If Not Xen.Backup.DisplayTool.InIDE Then
            Me.TabControl1.TabPages.Remove(TabDebug)
        End If
    End Sub

    ''' <summary>
    ''' Clears all three item panels first, so repeated calls (the refresh button calls this again)
    ''' do not duplicate buttons. An exception stops filling at that point, leaving panels partly
    ''' filled, and the function returns its default False after showing the error.
    ''' </summary>
    Public Function LoadProperties() As Boolean
        Cursor.Current = Cursors.WaitCursor
        ItemPanelStorage.Items.Clear()
        ItemPanelNetwork.Items.Clear()
        ItemPanelTasks.Items.Clear()

        Try


            Dim MenuItem As DevComponents.DotNetBar.ButtonItem
            ' Reads the full host record from the server using only the opaque_ref of the node's
            ' Host. The record also becomes the baseline that SaveChanges compares against.
            Dim Host As XenAPI.Host = XenAPI.Host.get_record(Server.Session, ServerNode.Host.opaque_ref)
            LastHostData = Host
            tServer.Text = Host.address
            If Not ServerNode.PoolNode Is Nothing Then
                tServer.Text &= " (" & ServerNode.PoolNode.Pool.name_label & ")"
            End If
            Me.tDisplayName.Text = Host.name_label
            Me.tDescription.Text = Host.name_description
            Me.txtuuid.Text = Host.uuid
            If Host.enabled Then
                Me.tStatus.Text = "Aktiviert"
            Else
                Me.tStatus.Text = "Deaktiviert"
            End If

            ' Storage is found through PBDs. Every PBD record is fetched, and each PBD attached to
            ' this host adds its SR record, fetched one at a time. XENSortTool then orders the
            ' collected SRs before one button is made per SR.
            Dim allpbds As Dictionary(Of XenRef(Of PBD), PBD) = PBD.get_all_records(Server.Session)
            Dim WorkOutList As New Dictionary(Of XenAPI.XenRef(Of XenAPI.SR), XenAPI.SR)
            For Each PBDItem As KeyValuePair(Of XenRef(Of PBD), PBD) In allpbds
                If PBDItem.Value.host.opaque_ref = ServerNode.Host.opaque_ref Then
                    Dim ThisSR As XenAPI.SR = XenAPI.SR.get_record(Server.Session, PBDItem.Value.SR)
                    WorkOutList.Add(New XenRef(Of XenAPI.SR)(PBDItem.Key), ThisSR)
                End If
            Next
            Dim SortList As List(Of KeyValuePair(Of XenRef(Of XenAPI.SR), XenAPI.SR)) = XENSortTool.SortDictionary_SR(WorkOutList)

            For Each SRItem In SortList
                Dim ThisSR As XenAPI.SR = SRItem.Value
                MenuItem = Xen.Backup.DisplayTool.GetStorageButton(ThisSR)
                ItemPanelStorage.Items.Add(MenuItem)
            Next


            ' All PIFs are fetched and sorted. Only PIFs on this host with the management flag set
            ' get a button; other interfaces are not listed.
            Dim allpifs As Dictionary(Of XenRef(Of PIF), PIF) = PIF.get_all_records(Server.Session)
            Dim SortListPIF As List(Of KeyValuePair(Of XenRef(Of PIF), PIF)) = XENSortTool.SortDictionary_PIF(allpifs)

            For Each pifitem As KeyValuePair(Of XenRef(Of PIF), PIF) In SortListPIF
                Dim ThisPIF As XenAPI.PIF = pifitem.Value
                If ThisPIF.host.opaque_ref = ServerNode.Host.opaque_ref Then
                    If ThisPIF.management Then
                        MenuItem = Xen.Backup.DisplayTool.GetNetworkButton(ThisPIF)
                        ItemPanelNetwork.Items.Add(MenuItem)
                    End If
                End If
            Next

            'Alle Tasks ueber alle ROllen
            Dim alltasks = XenAPI.Task.get_all_records(Server.Session)
            ' Tasks are fetched for the whole session and sorted, then kept only when resident_on
            ' is this host.
            Dim SortListTask As List(Of KeyValuePair(Of XenRef(Of XenAPI.Task), XenAPI.Task)) = XENSortTool.SortDictionary_Task(alltasks)
            For Each TaskItem In SortListTask
                Dim ThisTask As XenAPI.Task = TaskItem.Value
                'Alle Tasks welche unserer SR gehoeren abfragen
                If ThisTask.resident_on.opaque_ref = ServerNode.Host.opaque_ref Then
                    MenuItem = New DevComponents.DotNetBar.ButtonItem
                    MenuItem.Tooltip = TaskItem.Value.name_description
                    ' Text uses the panel's HTML-like markup: the name in bold, then progress,
                    ' status and finished lines.
                    MenuItem.Text = "<b>" & TaskItem.Value.name_label & "</b>"
                    MenuItem.Text &= "<br />Progress: <b>" & TaskItem.Value.progress & "</b>"
                    MenuItem.Text &= "<br />Status: <b>" & TaskItem.Value.status.ToString & "</b>"
                    ' IIf evaluates both branches and returns an Object. A finished value equal to
                    ' the date literal is shown as "-" instead of a timestamp.
                    MenuItem.Text &= "<br />Finished: <b>" & IIf(TaskItem.Value.finished = #1/1/1970#, "-", TaskItem.Value.finished) & "</b>"
                    MenuItem.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
                    ' Each error_info entry is appended to the tooltip on its own line, after the
                    ' description.
                    If TaskItem.Value.error_info.Length > 0 Then
                        For Each errorstr As String In TaskItem.Value.error_info
                            MenuItem.Tooltip &= vbNewLine & errorstr
                        Next
                    End If
                    MenuItem.Image = My.Resources.earth_time
                    ' The task menu handlers pass this reference string back to the Task API to
                    ' read, cancel or destroy the task.
                    MenuItem.Tag = TaskItem.Key.opaque_ref   'Work around um Task-OBJ spaeter wieder zu bekommen
                    ItemPanelTasks.Items.Add(MenuItem)
                End If
            Next

            ' The version text is built from whichever software_version keys exist, and a missing
            ' key drops only its part. For example, brand "X", version "7.1" and hostname "h1"
            ' give "X 7.1 (h1)".
            Dim OSVersion As String = String.Empty
            If Host.software_version.ContainsKey("product_brand") Then
                OSVersion &= Host.software_version("product_brand") & " "
            End If
            If Host.software_version.ContainsKey("product_version") Then
                OSVersion &= Host.software_version("product_version")
            End If
            If Host.software_version.ContainsKey("hostname") Then
                OSVersion &= " (" & Host.software_version("hostname") & ")"
            End If
            tVersion.Text = OSVersion

            If Host.software_version.ContainsKey("linux") Then
                tLinux.Text = Host.software_version("linux")
            Else
                tLinux.Text = "unbekannt"
            End If

            ' True is returned only when every step succeeded. A Failure shows the formatted
            ' server error, any other exception its message.
            LoadProperties = True

        Catch eX As XenAPI.Failure
            MsgBox(Backup.DisplayTool.FormatXENError(eX), MsgBoxStyle.Critical, Server.DisplayName)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Server.DisplayName)

        Finally

        End Try
        ' Placed after the Try block, so it runs on success and failure alike; partly filled
        ' panels are still laid out.
        Me.ItemPanelTasks.RecalcLayout()
        Me.ItemPanelStorage.RecalcLayout()
        Me.ItemPanelNetwork.RecalcLayout()

        Cursor.Current = Cursors.Default
    End Function

    Private Sub ItemPanelTasks_ItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemPanelTasks.ItemClick

    End Sub

    Private Sub ItemPanelTasks_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ItemPanelTasks.MouseDown
        ' The button under the pointer is marked Checked and every other button is cleared. Where
        ' HitTest finds no button, all buttons end up unchecked. A right click on a button also
        ' opens the task menu at the cursor.
        If e.Button = MouseButtons.Right = True Or e.Button = MouseButtons.Left Then
            Dim ThisItem As DevComponents.DotNetBar.ButtonItem = ItemPanelTasks.HitTest(e.X, e.Y)
            For Each ITEM As DevComponents.DotNetBar.ButtonItem In ItemPanelTasks.Items
                ITEM.Checked = ITEM.Equals(ThisItem)
            Next
            If e.Button = MouseButtons.Right Then
                If ThisItem Is Nothing = False Then
                    mnu_Tasks.Popup(Cursor.Position)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only when exactly one task is selected. A pending task is cancelled before it is
    ''' destroyed; tasks in other states are destroyed directly. The button is removed only after
    ''' destroy returns, so a failed call leaves it listed and shows the message.
    ''' </summary>
    Private Sub ButtonItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonItem2.Click
        Try
            If ItemPanelTasks.SelectedItems.Count = 1 Then
                Cursor.Current = Cursors.WaitCursor
                Dim XenTask As XenAPI.Task = XenAPI.Task.get_record(Server.Session, ItemPanelTasks.SelectedItems(0).Tag)
                If Not XenTask Is Nothing Then
                    Select Case XenTask.status
                        Case task_status_type.pending
                            XenAPI.Task.cancel(Server.Session, ItemPanelTasks.SelectedItems(0).Tag)
                    End Select
                End If
                XenAPI.Task.destroy(Server.Session, ItemPanelTasks.SelectedItems(0).Tag)
                ItemPanelTasks.Items.Remove(ItemPanelTasks.SelectedItems(0))
                ItemPanelTasks.RecalcLayout()
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Server.DisplayName)

        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Reloads everything; LoadProperties clears the panels first, so buttons are not duplicated.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        LoadProperties()
    End Sub

    ''' <summary>
    ''' After confirmation, walks the task buttons from last to first so that removals do not shift
    ''' indexes still to be visited. Only buttons whose text contains "xenbackup", in any case, are
    ''' cancelled if pending and then destroyed. A failure on one task is shown, and the loop goes
    ''' on with the next.
    ''' </summary>
    Private Sub ButtonItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem1.Click
        If MsgBox("Der Vorgang kann ein paar Minuten dauern, möchten Sie dennoch fortfahren?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Cursor.Current = Cursors.WaitCursor
            Try
                For i As Integer = ItemPanelTasks.Items.Count - 1 To 0 Step -1
                    Dim Item As DevComponents.DotNetBar.ButtonItem = TryCast(ItemPanelTasks.Items(i), DevComponents.DotNetBar.ButtonItem)
                    If Not Item Is Nothing Then
                        Try
                            Dim XenTask As XenAPI.Task = XenAPI.Task.get_record(Server.Session, Item.Tag)
                            If Not XenTask Is Nothing Then
                                If Item.Text.ToLower.Contains("xenbackup") Then
                                    Select Case XenTask.status
                                        Case task_status_type.pending
                                            XenAPI.Task.cancel(Server.Session, Item.Tag)
                                    End Select
                                    XenAPI.Task.destroy(Server.Session, Item.Tag)
                                    ItemPanelTasks.Items.Remove(Item)
                                    ItemPanelTasks.RecalcLayout()
                                End If
                            End If
                        Catch ex As Exception
                            MsgBox(ex.Message, MsgBoxStyle.Critical, Server.DisplayName)
                        End Try

                    End If
                Next

            Catch ex As Exception

            Finally
                Cursor.Current = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub mnu_Tasks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Tasks.Click
    End Sub

    ''' <summary>
    ''' Calls the plugin function on this host with function=freediskspace and expects a byte count
    ''' as text. A numeric reply is shown after conversion by ConvertBytes, a non-numeric non-empty
    ''' reply shows nothing, and an empty reply shows a notice.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim Result As String
        Dim plugin_name As String = "xenbackup"
        Dim plugin_function As String = "xeninfo"
        Dim plugin_params As New Dictionary(Of String, String)
        plugin_params.Add("function", "freediskspace")
        Try
            Result = XenAPI.Host.call_plugin(ServerNode.Session, ServerNode.Host.opaque_ref, plugin_name, plugin_function, plugin_params)
            If Result <> String.Empty Then
                If IsNumeric(Result) Then
                    Dim intresult As Int64 = CType(Result, Int64)
                    MsgBox("Freier Speicher auf dem XenServer: " & Xen.Backup.DisplayTool.ConvertBytes(intresult), MsgBoxStyle.Information)
                End If
            Else
                MsgBox("Keine Rückmeldung vom Plugin", MsgBoxStyle.Information)
            End If
        Catch ex As Failure
            ' The first ErrorDescription entry is the error code. For a missing plugin, the second
            ' entry supplies the name shown to the user.
            Dim errorid As String = ex.ErrorDescription.Item(0)
            Select Case errorid
                Case "XENAPI_MISSING_PLUGIN"
                    MsgBox("Die Erweiterung '" & ex.ErrorDescription.Item(1) & "' ist auf diesem XenServer nicht installiert.", MsgBoxStyle.Exclamation)
                Case Else
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Select

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Sends a task.get_progress XML-RPC call through XENTools.SendToXen and shows the returned
    ''' value only when Success is true. There is no Try here, so exceptions from the call are not
    ''' caught in this handler.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim sRef As String = ""
        Dim ReturnValue As Xen.Backup.Xen_XMLRPCResponse = Xen.Backup.XENTools.SendToXen(Server, "task.get_progress", New Object() {sRef})
        If ReturnValue.Success = True Then
            MessageBox.Show(ReturnValue.Value, "Hosts ermitteln", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

    ''' <summary>
    ''' Removes every task whose status, read fresh from the server, is failure. Iterating backwards
    ''' keeps the remaining indexes valid as buttons are removed. Any exception ends the loop with
    ''' no message and leaves the remaining buttons in place.
    ''' </summary>
    Private Sub ButtonItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem3.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            For i As Integer = ItemPanelTasks.Items.Count - 1 To 0 Step -1
                Dim Item As DevComponents.DotNetBar.ButtonItem = TryCast(ItemPanelTasks.Items(i), DevComponents.DotNetBar.ButtonItem)
                If Not Item Is Nothing Then
                    Dim XenTask As XenAPI.task_status_type = XenAPI.Task.get_status(Server.Session, Item.Tag)
                    If XenTask = task_status_type.failure Then
                        XenAPI.Task.destroy(Server.Session, Item.Tag)
                        ItemPanelTasks.Items.Remove(Item)
                        ItemPanelTasks.RecalcLayout()
                    End If
                End If
            Next
        Catch ex As Exception

        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Works like the failure cleanup above, but destroys and removes tasks whose current status is
    ''' success.
    ''' </summary>
    Private Sub ButtonItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem4.Click
        Cursor.Current = Cursors.WaitCursor
        Try
            For i As Integer = ItemPanelTasks.Items.Count - 1 To 0 Step -1
                Dim Item As DevComponents.DotNetBar.ButtonItem = TryCast(ItemPanelTasks.Items(i), DevComponents.DotNetBar.ButtonItem)
                If Not Item Is Nothing Then
                    Dim XenTask As XenAPI.task_status_type = XenAPI.Task.get_status(Server.Session, Item.Tag)
                    If XenTask = task_status_type.success Then
                        XenAPI.Task.destroy(Server.Session, Item.Tag)
                        ItemPanelTasks.Items.Remove(Item)
                        ItemPanelTasks.RecalcLayout()
                    End If
                End If
            Next
        Catch ex As Exception

        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
End Class
