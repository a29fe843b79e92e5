' Shows and edits a XenAPI pool in a dialog. LoadProperties reads the pool, its hosts, storage
' repositories, management interfaces, storage managers and version data through the server node's
' session, and fills the panels and tree with them. It keeps the pool record it read, and
' SaveChanges compares against that record so that OK sends back only a changed name or
' description. LoadStorageInfo builds a plain-text storage listing grouped by host. Other handlers
' forget or destroy a storage repository picked from a context menu, and download the pool
' database dump over HTTP into a file the user chooses.
Imports XenAPI
Imports XENBrowser

Public Class fPoolProperties

#Region "Private Members"

    ''' <summary>
    ''' Pool node passed to the constructor; the session, server and host used by every call below
    ''' are reached through it.
    ''' </summary>
    Private PoolNode As XenPoolNode

    Private ReadOnly Property ServerNode() As XenServerNode
        Get
            Return PoolNode.ServerNode
        End Get
    End Property

    Private ReadOnly Property Server() As Xen.Backup.XENServer
        Get
            Return ServerNode.Server
        End Get
    End Property

    ''' <summary>
    ''' Snapshot of the pool record taken by LoadProperties. SaveChanges compares the text boxes
    ''' against it, so LoadProperties must run first; before that it is Nothing, and SaveChanges
    ''' fails inside its Try and returns False.
    ''' </summary>
    Private LastPoolData As Pool

#End Region


#Region "  Methods "

    ''' <summary>
    ''' The dialog stays open when saving fails, because DialogResult is set only on success.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Me.SaveChanges() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If

    End Sub

    ''' <summary>
    ''' Sends the display name and the description as two separate calls, and each call is made only
    ''' when its text differs from the loaded snapshot. With no edits it makes no server call and
    ''' returns True.
    ''' </summary>
    Private Function SaveChanges() As Boolean
        Dim b As Boolean = False
        Try
            Cursor.Current = Cursors.WaitCursor

            If LastPoolData.name_label <> Me.tDisplayName.Text Then
                Pool.set_name_label(ServerNode.Session, Me.LastPoolData.opaque_ref, Me.tDisplayName.Text)
            End If
            If LastPoolData.name_description <> Me.tDescription.Text Then
                Pool.set_name_description(ServerNode.Session, Me.LastPoolData.opaque_ref, Me.tDescription.Text)
            End If

            ' Any exception skips this line and is shown to the user, so the method returns False. A name
            ' change already sent stays on the server even if the description fails.
            b = True

        Catch ex As Exception
            MsgBox(ex.Message, , "Error")
        Finally
            Cursor.Current = Cursors.Default
        End Try

        Return b
    End Function

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#End Region


    ''' <summary>
    ''' Stores the node only; server data is not read until LoadProperties is called, either by the
    ''' caller or by Button1.
    ''' </summary>
    Public Sub New(ByVal ThisServer As XenPoolNode)
        InitializeComponent()
        Me.AdvTree1.DragDropEnabled = False

        Me.PoolNode = ThisServer
    End Sub

    Private Sub Dialog1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Returns True only when the main Try block completes. The storage text is filled in a
    ''' separate Try afterwards, so a failure there changes neither the result nor the panels
    ''' already built.
    ''' </summary>
    Public Function LoadProperties() As Boolean
        Dim Result As Boolean

        ' Taken before the Try, so SaveChanges has a snapshot even if a later server call fails.
        Me.LastPoolData = Me.PoolNode.Pool

        Cursor.Current = Cursors.WaitCursor

        ' Clears every list before refilling, so repeated calls from Button1 don't duplicate
        ' items.
        Me.ItemPanelHosts.Items.Clear()
        Me.ItemPanelStorage.Items.Clear()
        Me.ItemPanelNetwork.Items.Clear()
        Me.AdvTree1.Nodes.Clear()

        Try
            ' Fetches the master host's record and copies the master reference onto it, so that
            ' the loop below can compare references to find the master.
            Dim ThisHost As XenAPI.Host = XenAPI.Host.get_record(Me.Server.Session, Me.PoolNode.Pool.master)
            ThisHost.opaque_ref = Me.PoolNode.Pool.master.opaque_ref
            Dim ActHost As DevComponents.DotNetBar.ButtonItem
            ' Hosts
            Dim Hosts As Dictionary(Of XenRef(Of Host), Host) = Host.get_all_records(Me.Server.Session)
            ' One button per host. Each button's Tag holds the host reference, and only the
            ' master, whose reference matches ThisHost, is shown in bold.
            For Each ThisHostKey As KeyValuePair(Of XenRef(Of Host), Host) In Hosts
                ActHost = New DevComponents.DotNetBar.ButtonItem

                ActHost.Text = ThisHostKey.Value.name_label & " (" & ThisHostKey.Value.address & ")"
                ActHost.Tooltip = ThisHostKey.Value.name_description

                ActHost.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
                ActHost.Tag = ThisHostKey.Key.opaque_ref

                ActHost.Image = My.Resources.server_from_client
                ActHost.FontBold = (ThisHost.opaque_ref = ThisHostKey.Key.opaque_ref)
                ActHost.HotFontBold = ActHost.FontBold

                Me.ItemPanelHosts.Items.Add(ActHost)
            Next

            ' Master
            Me.tServer.Text = ThisHost.address & " (" & ThisHost.name_label & ")"
            Me.tDisplayName.Text = Me.PoolNode.Pool.name_label
            Me.tDescription.Text = Me.PoolNode.Pool.name_description

            ' Storages
            Dim lSRs As Dictionary(Of XenRef(Of SR), SR) = SR.get_all_records(Me.Server.Session)
            Dim lSortSRList As List(Of KeyValuePair(Of XenRef(Of SR), SR)) = XENSortTool.SortDictionary_SR(lSRs)
            Dim ThisSR As XenAPI.SR
            Dim ActSR As DevComponents.DotNetBar.ButtonItem
            For Each ThisSRKey As KeyValuePair(Of XenRef(Of SR), SR) In lSortSRList
                ThisSR = ThisSRKey.Value
                ActSR = New DevComponents.DotNetBar.ButtonItem
                ActSR.Text = ThisSR.name_label
                ActSR.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText

                ' The icon is chosen by SR type: "lvm" and unknown types get a disk, "iso" and
                ' "udev" get a CD drive, and "lvmoiscsi" gets a network icon.
                Select Case ThisSR.type
                    Case "lvm"
                        ActSR.Image = My.Resources.Hard_Drive_24
                    Case "iso"
                        ActSR.Image = My.Resources.Drive_CD_24
                    Case "udev"
                        ActSR.Image = My.Resources.Drive_CD_24
                    Case "lvmoiscsi"
                        ActSR.Image = My.Resources.network_24
                    Case Else
                        ActSR.Image = My.Resources.Hard_Drive_24
                End Select
                ' Appends the name of each host attached through a PBD on its own markup line. An
                ' SR with two PBDs shows three lines: its name and both host names. With no PBDs,
                ' a red marker line is added instead.
                If ThisSR.PBDs.Count > 0 Then
                    For Each ThisPdbRef As XenRef(Of PBD) In ThisSR.PBDs
                        Dim ThisPDB As PBD = PBD.get_record(Me.Server.Session, ThisPdbRef.opaque_ref)

                        ActSR.Text &= "<br />" & XenAPI.Host.get_name_label(Me.Server.Session, ThisPDB.host)
                    Next
                Else
                    ActSR.Text &= "<br /><font color=""#ff0000"">Unzugeordnet</font>"
                End If
                ' The SR reference stored here is what ButtonItem3_Click passes to SR.get_record.
                ActSR.Tag = ThisSRKey.Key.opaque_ref

                Me.ItemPanelStorage.Items.Add(ActSR)
            Next

            ' Netzwerk
            Dim lPIFs As Dictionary(Of XenRef(Of PIF), PIF) = PIF.get_all_records(Me.Server.Session)
            Dim lSortPIFList As List(Of KeyValuePair(Of XenRef(Of PIF), PIF)) = XENSortTool.SortDictionary_PIF(lPIFs)

            Dim ThisPIF As XenAPI.PIF
            Dim ActPIF As DevComponents.DotNetBar.ButtonItem
            For Each ThisPIFKey As KeyValuePair(Of XenRef(Of PIF), PIF) In lSortPIFList
                ThisPIF = ThisPIFKey.Value
                ' Only management interfaces are listed; all other PIFs are skipped. The Tag holds
                ' the whole PIF record rather than a reference.
                If ThisPIF.management Then
                    ActPIF = New DevComponents.DotNetBar.ButtonItem
                    ' IIf evaluates both of its branch values and returns an Object, which is then
                    ' concatenated as text.
                    ActPIF.Text = "<b>" & ThisPIF.device & "</b>" & IIf(ThisPIF.physical, " (physikalisch)", " (virtuell)")
                    With ActPIF
                        .Text &= "<br />IP: <b>" & ThisPIF.IP & "</b>"
                        .Text &= "<br />Gateway: <b>" & ThisPIF.gateway & "</b> Maske: <b>" & ThisPIF.netmask & "</b>"
                        .Text &= "<br />Host: <b>" & XenAPI.Host.get_name_label(Me.Server.Session, ThisPIF.host) & "</b>"
                        .ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
                        .Image = My.Resources.network_24
                        .Tag = ThisPIF
                        Me.ItemPanelNetwork.Items.Add(ActPIF)
                    End With
                End If
            Next

            ' Storage Managment
            Dim SMs As Dictionary(Of XenRef(Of SM), SM) = SM.get_all_records(Me.Server.Session)
            Dim lSortSMList As List(Of KeyValuePair(Of XenRef(Of SM), SM)) = XENSortTool.SortDictionary_SM(SMs)

            Dim ActSMGroup As New DevComponents.AdvTree.Node
            ActSMGroup.Text = "Storage Management"
            ActSMGroup.Image = My.Resources.server_preferences

            Me.AdvTree1.Nodes.Add(ActSMGroup)
            For Each ThisSMKey As KeyValuePair(Of XenRef(Of SM), SM) In lSortSMList
                Dim SMNode As New DevComponents.AdvTree.Node
                SMNode.Image = My.Resources.gear_ok
                SMNode.Text = "<b>" & ThisSMKey.Value.name_label & "</b>"
                ActSMGroup.Nodes.Add(SMNode)

                Dim bTooltip As New DevComponents.DotNetBar.SuperTooltipInfo
                bTooltip.HeaderVisible = True
                bTooltip.HeaderText = "Treiber: " & ThisSMKey.Value.driver_filename
                bTooltip.BodyText = ThisSMKey.Value.vendor & vbCrLf & ThisSMKey.Value.copyright & vbCrLf & "Version: " & ThisSMKey.Value.version
                bTooltip.BodyImage = My.Resources.gear_information

                bTooltip.Color = DevComponents.DotNetBar.eTooltipColor.Lemon
                Dim superTooltip1 As New DevComponents.DotNetBar.SuperTooltip
                superTooltip1.SetSuperTooltip(SMNode, bTooltip)
            Next


            ActSMGroup.Expanded = True

            ' Sorted after all children are added. The root collection is sorted again after the
            ' Version group is appended, which orders the two top-level groups as well.
            ActSMGroup.Nodes.Sort()


            Me.LoadPropertiesVersion(Me.AdvTree1.Nodes)
            Me.AdvTree1.Nodes.Sort()


            Result = True
        Catch ex As Exception
            MsgBox(ex.Message, , "Error")
        Finally

        End Try

        ' Any error while building the storage text is ignored, and the text box keeps its
        ' previous content.
        Try
            Me.txtStorageInfo.Text = Me.LoadStorageInfo()
        Catch ex2 As Exception

        End Try

        Me.ItemPanelStorage.RecalcLayout()
        Me.ItemPanelNetwork.RecalcLayout()

        Cursor.Current = Cursors.Default

        Return Result
    End Function

    ''' <summary>
    ''' Groups SRs by host through the PBD list. An SR attached to several hosts appears under each
    ''' of them, because each PBD adds one entry.
    ''' </summary>
    Public Function LoadStorageInfo() As String
        Dim sStorageInfo As String = String.Empty

        Dim lHostFromIds As New Dictionary(Of String, List(Of SR))
        Dim ThisHostID As String = String.Empty
        Dim sDefaultSR_UUID As String = String.Empty

        ' Each SR record gets its reference copied onto it, so that the listing below can print
        ' it.
        Dim PBDList As Dictionary(Of XenRef(Of PBD), PBD) = PBD.get_all_records(Me.Server.Session)
        Dim SRList As New Dictionary(Of XenRef(Of SR), SR)
        For Each ThisPBDData As KeyValuePair(Of XenRef(Of PBD), PBD) In PBDList
            Dim d As SR = XenAPI.SR.get_record(Me.Server.Session, ThisPBDData.Value.SR.opaque_ref)
            d.opaque_ref = ThisPBDData.Value.SR.opaque_ref
            SRList.Add(New XenRef(Of SR)(ThisPBDData.Key), d)


            ' A host's list is created on its first PBD. If that host is the session's own host,
            ' the SR of that first PBD becomes the fallback default.
            If Not lHostFromIds.ContainsKey(ThisPBDData.Value.host.opaque_ref) Then
                lHostFromIds.Add(ThisPBDData.Value.host.opaque_ref.ToString, New List(Of SR))
                ' Only the SR of the first PBD found for the session's own host is kept as a fallback;
                ' the pool default SR, when set, replaces it for the "Default" marker below.
                If Me.Server.Session.this_host = ThisPBDData.Value.host.opaque_ref Then
                    sDefaultSR_UUID = d.uuid
                End If
            End If
            lHostFromIds(ThisPBDData.Value.host.opaque_ref).Add(d)
        Next

        Dim lDefaultSRRef As XenAPI.XenRef(Of XenAPI.SR) = Nothing
        Dim lDefaultSR As XenAPI.SR = Nothing

        ' The first pool whose default SR is set overrides the fallback UUID. A failed lookup is
        ' ignored and the next pool is tried.
        Dim lPoolList As Dictionary(Of XenRef(Of Pool), Pool) = Pool.get_all_records(Me.Server.Session)
        For Each ThisPoolData As KeyValuePair(Of XenRef(Of Pool), Pool) In lPoolList
            Dim lPool As XenAPI.Pool = ThisPoolData.Value

            lDefaultSRRef = lPool.default_SR
            Try
                ' "OpaqueRef:NULL" is XenAPI's empty reference, meaning no default SR is set.
                If lDefaultSRRef.opaque_ref <> "OpaqueRef:NULL" Then
                    lDefaultSR = SR.get_record(Me.Server.Session, lDefaultSRRef)
                    sDefaultSR_UUID = lDefaultSR.uuid
                    Exit For
                End If
            Catch

            End Try
        Next


        ' Each host produces a name banner followed by three lines per SR: name with its type in
        ' lower case, reference, and UUID. "Default" is added when the UUID matches the one chosen
        ' above.
        For Each ThisHostFromIds As KeyValuePair(Of String, List(Of SR)) In lHostFromIds
            Dim ThisHostName As String = XenAPI.Host.get_name_label(Me.Server.Session, ThisHostFromIds.Key)

            sStorageInfo &= "======================================" & vbCrLf
            sStorageInfo &= "Storages at " & ThisHostName & vbCrLf
            sStorageInfo &= "======================================" & vbCrLf

            For Each ThisSR As SR In lHostFromIds(ThisHostFromIds.Key)
                sStorageInfo &= ThisSR.name_label & " (" & LCase(ThisSR.type) & ")" & vbCrLf
                sStorageInfo &= "   " & ThisSR.opaque_ref & vbCrLf
                sStorageInfo &= "   uuid:" & ThisSR.uuid & vbCrLf

                If sDefaultSR_UUID = ThisSR.uuid Then
                    sStorageInfo &= "   Default" & vbCrLf
                End If
            Next

        Next
        Return sStorageInfo

    End Function


    ''' <summary>
    ''' Adds a Version group under the given nodes, with one "key=value" child per entry of the
    ''' server node's host software_version map. The children are sorted by that text.
    ''' </summary>
    Private Sub LoadPropertiesVersion(ByVal ParentNodes As DevComponents.AdvTree.NodeCollection)

        Dim VersionNode As New DevComponents.AdvTree.Node
        VersionNode.Text = "Version"
        VersionNode.Image = My.Resources.server_preferences
        ParentNodes.Add(VersionNode)

        For Each ThisVersion As KeyValuePair(Of String, String) In Me.ServerNode.Host.software_version
            Dim ActNode As New DevComponents.AdvTree.Node
            ActNode.Image = My.Resources.gear_ok
            ActNode.Text = "<b>" & ThisVersion.Key & "=" & ThisVersion.Value & "</b>"
            VersionNode.Nodes.Add(ActNode)
        Next

        VersionNode.Expanded = True

        VersionNode.Nodes.Sort()
    End Sub

    ''' <summary>
    ''' Reloads every panel from the server on demand.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.LoadProperties()
    End Sub

    Private Sub ItemPanelStorage_ItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItemPanelStorage.ItemClick

    End Sub

    ''' <summary>
    ''' A left or right click checks only the item under the pointer and unchecks all others;
    ''' clicking empty space unchecks all of them. The SR context menu opens only on a right click
    ''' that hits an item.
    ''' </summary>
    Private Sub ItemPanelStorage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ItemPanelStorage.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Or e.Button = Windows.Forms.MouseButtons.Left Then
            Dim HoverItem As DevComponents.DotNetBar.ButtonItem = CType(Me.ItemPanelStorage.HitTest(e.X, e.Y), DevComponents.DotNetBar.ButtonItem)
            For Each item As DevComponents.DotNetBar.ButtonItem In Me.ItemPanelStorage.Items
                ' Look for the control checked previously and uncheck
                item.Checked = item.Equals(HoverItem)
            Next

            If e.Button = Windows.Forms.MouseButtons.Right Then
                If HoverItem IsNot Nothing Then
                    Me.mnu_SR.Popup(Windows.Forms.Cursor.Position)
                End If
            End If
        End If
    End Sub

    Private Sub ButtonItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonItem3.Click
        Try
            ' Acts only when exactly one storage item is selected. The item's Tag is the SR
            ' reference set in LoadProperties.
            If Me.ItemPanelStorage.SelectedItems.Count = 1 Then
                Cursor.Current = Cursors.WaitCursor

                Dim SRData As XenAPI.SR = XenAPI.SR.get_record(Me.Server.Session, Me.ItemPanelStorage.SelectedItems(0).Tag)
                Dim msg As String = "Soll die gewählte Storage Repository (" & SRData.name_label & ") gelöscht werden?"
                ' When hosts are still attached, the prompt adds a warning with the PBD count and
                ' shows an exclamation icon. Both prompts default to No.
                If SRData.PBDs.Count > 0 Then
                    msg &= vbCrLf & vbCrLf & "Achtung: Es sind noch Hosts (" & SRData.PBDs.Count & ") mit dem SR verbunden!"
                    If MessageBox.Show(msg, "Storage Reporitory löschen", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                Else
                    If MessageBox.Show(msg, "Storage Reporitory löschen", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If

                End If

                ' An SR with no PBDs is forgotten; one with attached hosts is destroyed. The
                ' choice depends only on the PBD count read just above.
                If SRData.PBDs.Count = 0 Then
                    XenAPI.SR.forget(Me.Server.Session, SRData.opaque_ref)
                Else
                    XenAPI.SR.destroy(Me.Server.Session, SRData.opaque_ref)
                End If
                ' The item is removed only after the server call returns, because an exception
                ' jumps to the Catch and leaves the list unchanged.
                Me.ItemPanelStorage.Items.Remove(Me.ItemPanelStorage.SelectedItems(0))

                Me.ItemPanelStorage.RecalcLayout()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, , "Error")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub


    Private Sub ItemPanelNetwork_ItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItemPanelNetwork.ItemClick

    End Sub

    Private Sub PoolTab_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PoolTab.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Exports the pool database dump. The file is opened first, then a task is created and its
    ''' reference is passed in the download URL. The task is destroyed on both the success path and
    ''' the error path, and the response and file are closed in Finally.
    ''' </summary>
    Private Sub btnExportMeta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportMeta.Click
        Dim DownloadUrl As String = String.Empty
        Dim lTotalSize As Long = 0L
        Dim fs As System.IO.FileStream = Nothing
        Dim myWebResp As System.Net.WebResponse = Nothing
        Dim TaskId As XenRef(Of XenAPI.Task) = Nothing
        Try
            Dim SFD As New System.Windows.Forms.SaveFileDialog
            SFD.Filter = "Xen Pool Configuration (*.pool)|*.pool|Alle Dateien (*.*)|*.*"
            SFD.FilterIndex = 1
            SFD.FileName = "xen.pool"

            ' Reuses the last export path's folder and file name when one is stored; otherwise it
            ' starts in the application folder with "xen.pool".
            If Xen.Backup.XENBackupSettings.LastMetaPoolExportFile = String.Empty Then
                SFD.InitialDirectory = Application.StartupPath
            Else
                SFD.FileName = System.IO.Path.GetFileName(Xen.Backup.XENBackupSettings.LastMetaPoolExportFile)
                SFD.InitialDirectory = System.IO.Path.GetDirectoryName(Xen.Backup.XENBackupSettings.LastMetaPoolExportFile)
            End If
            SFD.Title = "Export Xen Pool Configuration"
            SFD.OverwritePrompt = True

            If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
                Xen.Backup.XENBackupSettings.LastMetaPoolExportFile = SFD.FileName

                ' The existing file is deleted so that CreateNew can be used; the overwrite was
                ' already confirmed through OverwritePrompt.
                If System.IO.File.Exists(SFD.FileName) Then
                    System.IO.File.Delete(SFD.FileName)
                End If
                fs = New IO.FileStream(SFD.FileName, IO.FileMode.CreateNew)
            Else
                Exit Sub
            End If

            TaskId = XenAPI.Task.create(Me.Server.Session, "Pool Configuration Backup", "by XenBackup")

            ' The URL combines the session URL, the session uuid and the task reference, for
            ' example ".../pool/xmldbdump?session_id=<uuid>&task_id=<ref>".
            DownloadUrl = Me.Server.Session.Url & "/pool/xmldbdump?session_id=" & Me.Server.Session.uuid & "&task_id=" & TaskId.opaque_ref

            Dim MyReq As System.Net.WebRequest = System.Net.WebRequest.Create(DownloadUrl)

            ' A timeout of 5000 milliseconds, 5 seconds, for getting the response.
            MyReq.Timeout = 5000

            Dim myCred As New System.Net.NetworkCredential(Me.Server.ServerUserName, Me.Server.ServerPassword)
            MyReq.Credentials = myCred

            myWebResp = MyReq.GetResponse()
            Dim myResponseStream As System.IO.Stream = myWebResp.GetResponseStream()

            Dim myStreamReader As System.IO.BinaryReader = New System.IO.BinaryReader(myResponseStream)

            Dim ReadBytes As Integer = 0
            ' In VB the array bound is inclusive, so the buffer has 32769 bytes and each read asks
            ' for up to that many.
            Dim myData(32768) As Byte
            Dim CheckedForSize As Integer = 0

            Dim ContentLength As Long = myWebResp.ContentLength

            Dim ReadSize As Long
            Dim ReadString As String
            ' Writes each chunk as it arrives and stops when a read returns 0 or the current
            ' chunk's text ends with the closing "</database>" tag.
            While True
                ReadSize = myStreamReader.Read(myData, 0, myData.Length)
                If ReadSize <= 0 Then
                    Exit While
                End If
                ReadString = Xen.Backup.BinaryTool.GetStringFromBytes(myData, 0, ReadSize)

                fs.Write(myData, 0, ReadSize)

                fs.Flush()

                lTotalSize += ReadSize

                If ReadString.EndsWith("</database>") Then
                    Exit While
                End If
            End While

            myStreamReader.Close()

            ' A failure to destroy the task after a successful download is ignored, so the export
            ' still counts as done.
            Try
                XenAPI.Task.destroy(Me.Server.Session, TaskId)
            Catch ex As Exception

            End Try

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Metadaten exportieren (Pool)", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' TaskId is still Nothing when the failure happened before Task.create, so no cleanup
            ' call is made in that case.
            If TaskId IsNot Nothing Then
                Try
                    XenAPI.Task.destroy(Me.Server.Session, TaskId)
                Catch
                End Try
            End If
        Finally
            ' Runs on every path, including the early Exit Sub; both objects may still be Nothing
            ' at that point.
            If myWebResp IsNot Nothing Then
                myWebResp.Close()
            End If
            If fs IsNot Nothing Then
                fs.Close()
            End If

        End Try
    End Sub
End Class
