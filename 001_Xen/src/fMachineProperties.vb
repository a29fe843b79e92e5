' Shows and edits the properties of one XenServer virtual machine in a dialog, talking to the host
' through the server node's XenAPI session. The constructor only stores the server and VM nodes
' and fills the status list, so LoadProperties must be called before the dialog is useful.
' LoadProperties reads the VM record, keeps it in LastVMData, and fills the text boxes, device,
' disk and snapshot panels, the guest-metric list and the BIOS text. The edit handlers set
' DataChanged, and OK calls SaveChanges only when that flag is set. Right-click menus start a disk
' move or copy on a worker thread, or delete a snapshot, and a button streams the VM's metadata
' export to a file.
Imports XenAPI
Imports Xen
Imports XENBrowser
Imports System.Threading
Imports DevComponents.DotNetBar

Public Class fMachineProperties
    ''' <summary>
    ''' Supplies the XenAPI session used by every call in this dialog, and the host and pool names
    ''' shown in the server field.
    ''' </summary>
    Private ServerNode As XENBrowser.XenServerNode
    Private MachineNode As XENBrowser.XenVMNode
    ''' <summary>
    ''' Set by every edit handler and cleared at the end of LoadProperties. Filling the controls
    ''' during loading raises those same handlers, so the flag must be reset after loading or OK
    ''' would always save.
    ''' </summary>
    Private DataChanged As Boolean
    ''' <summary>
    ''' The VM record read by the last successful LoadProperties. SaveChanges compares the edited
    ''' fields against it, so it stays Nothing until a load has read the record.
    ''' </summary>
    Private LastVMData As VM = Nothing
    ''' <summary>
    ''' All storage repositories on the server in the order given by XENSortTool. GetSharedSRs fills
    ''' it, and the disk context menu reads it to build its move and copy targets.
    ''' </summary>
    Private SRList As List(Of KeyValuePair(Of XenRef(Of SR), SR))

    Private ReadOnly Property Machine() As Xen.Backup.XENMachine
        Get
            Return Me.MachineNode.Machine
        End Get
    End Property


    ''' <summary>
    ''' The one session through which every XenAPI call in this form is made.
    ''' </summary>
    Private ReadOnly Property Session() As XenAPI.Session
        Get
            Return Me.ServerNode.Server.Session
        End Get
    End Property

    ''' <summary>
    ''' Setting DialogResult closes the modal dialog. A failed save leaves it unset, so the dialog
    ''' stays open and the user can correct the values.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If (Me.DataChanged) Then
            If (Me.SaveChanges() = True) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

    ''' <summary>
    ''' Writes only the fields that differ from LastVMData, then turns the chosen status into a
    ''' power call based on the VM's live state. The method returns True when no XenAPI.Failure was
    ''' raised. The power requests are asynchronous and their tasks are not awaited, so True means
    ''' the requests were accepted, not that the VM has reached the new state.
    ''' </summary>
    Private Function SaveChanges() As Boolean
        Dim oRes As Boolean = False
        Try
            Cursor.Current = Cursors.WaitCursor
            ' The power state is read from the server before any edits, not taken from LastVMData,
            ' so the transition is chosen from the VM's current state.
            Dim oldPower As XenAPI.vm_power_state = XenAPI.VM.get_power_state(Session, Machine.MachineRef)
            If (Not LastVMData.name_label = Me.tDisplayName.Text) Then
                XenAPI.VM.set_name_label(Session, Machine.MachineRef, Me.tDisplayName.Text)
            End If

            If (Not LastVMData.name_description = Me.tDescription.Text) Then
                XenAPI.VM.set_name_description(Session, Machine.MachineRef, Me.tDescription.Text)
            End If

            If (Not LastVMData.PCI_bus = Me.txtPCIBus.Text) Then
                XenAPI.VM.set_PCI_bus(Session, Machine.MachineRef, Me.txtPCIBus.Text)
            End If

            ' The selected item is compared to the same literals that the constructor adds and
            ' LoadProperties selects, so all three places must use matching spelling. If
            ' "Unbekannt" is selected, no branch matches and no power call is made.
            Dim newStatus As Object = Me.tStatus.SelectedItem
            ' For example, a running VM gets a clean shutdown, while a halted one is left alone
            ' because no case matches.
            If (newStatus = "Heruntergefahren") Then
                Select Case oldPower
                    Case vm_power_state.Running
                        XenAPI.VM.async_clean_shutdown(Me.Session, Me.MachineNode.Machine.MachineRef)
                    Case vm_power_state.Paused
                        XenAPI.VM.async_unpause(Me.Session, Me.MachineNode.Machine.MachineRef)
                End Select
            ElseIf (newStatus = "Pausiert") Then
                Select Case oldPower
                    Case vm_power_state.Running
                        XenAPI.VM.async_pause(Me.Session, Me.MachineNode.Machine.MachineRef)
                End Select
            ElseIf (newStatus = "Läuft") Then
                Select Case oldPower
                    Case vm_power_state.Paused
                        XenAPI.VM.async_unpause(Me.Session, Me.MachineNode.Machine.MachineRef)
                    Case vm_power_state.Suspended
                        ' The arguments are start_paused = False and force = True, so a suspended
                        ' VM resumes straight into the running state.
                        XenAPI.VM.async_resume(Me.Session, Me.MachineNode.Machine.MachineRef, False, True)
                    Case vm_power_state.Halted
                        ' Uses the same argument pattern as the resume call: start_paused = False
                        ' and force = True. A halted VM is therefore started and left running, not
                        ' started in the paused state.
                        XenAPI.VM.async_start(Me.Session, Me.MachineNode.Machine.MachineRef, False, True)
                End Select
            ElseIf (newStatus = "Angehalten") Then
                ' Unlike the other branches, this call is synchronous and only skips a VM that is already suspended.
                ' A XenAPI.Failure from it lands in the Catch below, and the dialog stays open.
                If (oldPower <> vm_power_state.Suspended) Then
                    XenAPI.VM.suspend(Me.Session, Me.MachineNode.Machine.MachineRef)
                End If
            End If


            ' This line is reached only when none of the calls above threw. Exceptions other than
            ' XenAPI.Failure are not caught here and propagate to the OK handler.
            oRes = True

        Catch ex As XenAPI.Failure
            Backup.DisplayTool.ShowXenError(ex, "Fehler")
        Finally
            ' The wait cursor is restored whether the save succeeded or failed.
            Cursor.Current = Cursors.Default
        End Try

        Return oRes
    End Function


    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Cancel discards the edits without calling SaveChanges.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Dialog1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub


    ''' <summary>
    ''' The order of the status entries is fixed here, and SaveChanges and LoadProperties match them
    ''' by text.
    ''' </summary>
    Sub New(ByVal _ServerNode As XENBrowser.XenServerNode, ByVal _VMNode As XENBrowser.XenVMNode)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Me.tStatus.Items.Clear()
        Me.tStatus.Items.Add("Heruntergefahren")
        Me.tStatus.Items.Add("Pausiert")
        Me.tStatus.Items.Add("Läuft")
        Me.tStatus.Items.Add("Angehalten")
        ' Items.Add returns the new entry's index, which is 4 here, so "Unbekannt" starts
        ' selected. Selecting it raises SelectedIndexChanged and sets DataChanged, which
        ' LoadProperties later clears.
        Me.tStatus.SelectedIndex = Me.tStatus.Items.Add("Unbekannt")
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.ServerNode = _ServerNode
        Me.MachineNode = _VMNode
    End Sub

    ''' <summary>
    ''' Returns True when everything loaded, and False after showing the error of any exception. All
    ''' four lists are cleared first, so repeated calls from the refresh button or after a disk move
    ''' do not duplicate entries.
    ''' </summary>
    Public Function LoadProperties() As Boolean
        Dim oRes As Boolean
        Cursor.Current = Cursors.WaitCursor
        Me.ItemPanel1.Items.Clear()
        Me.ItemPanel2.Items.Clear()
        Me.ItemPanelVDI.Items.Clear()
        Me.LVGuestMetrics.Items.Clear()
        Me.txtBIOS.Clear()
        Dim oButton As ButtonItem
        Try
            ' The storage list is read first so that the disk context menu has targets even when
            ' the rest of loading fails.
            GetSharedSRs()

            Dim vm_Ref As XenRef(Of VM) = Nothing
            ' The VM reference is looked up again by UUID on each load instead of reusing
            ' Machine.MachineRef.
            vm_Ref = XenAPI.VM.get_by_uuid(Me.Session, Me.Machine.UUID)

            Dim oBiosStrings As Dictionary(Of String, String) = Nothing

            Dim oidx As Integer
            Dim sName As String = Nothing
            Dim guest_Ref As XenRef(Of VM_guest_metrics) = Nothing

            If (vm_Ref IsNot Nothing) Then

                '##################
                ' Sichern der aktuellen Daten, um später feststellen zu können, ob was geändert wurde
                '##################

                Dim oVM As XenAPI.VM = XenAPI.VM.get_record(Me.Session, vm_Ref)
                Me.LastVMData = oVM

                '##################
                ' Basis Daten anzeigen
                '##################
                If Me.ServerNode.Host Is Nothing Then
                    Me.tServer.Text = Me.ServerNode.Text
                Else
                    Me.tServer.Text = Me.ServerNode.Host.name_label
                    If (Me.ServerNode.PoolNode IsNot Nothing) Then
                        Me.tServer.Text &= " (" & Me.ServerNode.PoolNode.Pool.name_label & ")"
                    End If
                End If

                tDisplayName.Text = oVM.name_label
                tDescription.Text = oVM.name_description
                txtPCIBus.Text = oVM.PCI_bus
                ' The UUID is shown in lowercase.
                Me.tUUID.Text = oVM.uuid.ToLower
                ' These are the strings that SaveChanges maps back to power calls. A state not
                ' listed here keeps the previous selection.
                Select Case oVM.power_state
                    Case vm_power_state.Halted
                        Me.tStatus.SelectedItem = "Heruntergefahren"
                    Case vm_power_state.Paused
                        Me.tStatus.SelectedItem = "Pausiert"
                    Case vm_power_state.Running
                        Me.tStatus.SelectedItem = "Läuft"
                    Case vm_power_state.Suspended
                        Me.tStatus.SelectedItem = "Angehalten"
                    Case vm_power_state.unknown
                        Me.tStatus.SelectedItem = "Unbekannt"
                End Select

                '##################
                ' Gerätebus
                ' Laufwerke / Festplatten
                '##################
                Dim vdbs As List(Of XenRef(Of VBD))
                vdbs = XenAPI.VM.get_VBDs(Me.Session, vm_Ref)


                Dim oVBD As XenAPI.VBD
                Dim oVDI As XenAPI.VDI
                Dim oSR As XenAPI.SR
                Dim vdi_ref As XenRef(Of VDI)
                Dim sr_ref As XenRef(Of SR)

                ' Disk devices go to the disk panel, and CD drives and unknown devices go to the
                ' device panel. Only disk buttons carry a tag, which is what the right-click menu
                ' looks for.
                For oidx = 0 To vdbs.Count - 1 Step 1
                    oVBD = XenAPI.VBD.get_record(Me.Session, vdbs(oidx))

                    Select Case oVBD.type
                        Case vbd_type.Disk

                            vdi_ref = oVBD.VDI
                            ' The disk's repository is reached through its VDI, not through the
                            ' VBD record.
                            sr_ref = XenAPI.VDI.get_SR(Me.Session, vdi_ref)

                            oVDI = XenAPI.VDI.get_record(Me.Session, vdi_ref)

                            oSR = XenAPI.SR.get_record(Me.Session, sr_ref)

                            oButton = Backup.DisplayTool.GetDiskButton(oVBD, oSR, oVDI)
                            ' The VDI reference is stored in the tag. ItemPanelVDI_MouseDown
                            ' checks for this type, and MoveVDI and CopyVDI read it back as the
                            ' disk to act on.
                            oButton.Tag = vdi_ref
                            Me.ItemPanelVDI.Items.Add(oButton)

                        Case vbd_type.CD
                            oButton = New ButtonItem
                            oButton.Text = "CD/DVD Laufwerk (" & oVBD.userdevice & ")"
                            oButton.ButtonStyle = eButtonStyle.ImageAndText
                            oButton.Image = My.Resources.Drive_CD_24
                            Me.ItemPanel1.Items.Add(oButton)
                        Case vbd_type.unknown
                            oButton = New ButtonItem
                            oButton.Text = "Unbekanntes Gerät"
                            oButton.ButtonStyle = eButtonStyle.ImageAndText
                            oButton.Image = My.Resources.cpu
                            Me.ItemPanel1.Items.Add(oButton)
                    End Select
                Next

                '##################
                ' RAM-Speicher
                '##################
                oButton = New ButtonItem
                ' The amount shown is the VM's static maximum memory, formatted by ConvertBytes.
                oButton.Text = "Arbeitsspeicher" & vbNewLine & Backup.DisplayTool.ConvertBytes(XenAPI.VM.get_memory_static_max(Me.Session, vm_Ref))
                oButton.ButtonStyle = eButtonStyle.ImageAndText
                oButton.Image = My.Resources.cpu_24
                Me.ItemPanel1.Items.Add(oButton)

                '##################
                ' Netzwerkkarten
                '##################
                Dim vifs As List(Of XenRef(Of VIF))
                vifs = XenAPI.VM.get_VIFs(Me.Session, vm_Ref)
                Dim oVIF As XenAPI.VIF
                ' Each virtual network card becomes one button labelled with its MAC address.
                For oidx = 0 To vifs.Count - 1 Step 1
                    oVIF = XenAPI.VIF.get_record(Me.Session, vifs(oidx))
                    oButton = New ButtonItem()
                    oButton.Text = "Netzwerkkarte" & vbNewLine & "Mac: " & oVIF.MAC
                    oButton.ButtonStyle = eButtonStyle.ImageAndText
                    oButton.Image = My.Resources.network_24
                    Me.ItemPanel1.Items.Add(oButton)
                Next

            End If

            '##################
            ' Snapshots
            '##################
            Dim lstSnap As List(Of XenRef(Of VM)) = XenAPI.VM.get_snapshots(Me.Session, vm_Ref)
            Dim oSnap As VM
            Dim osnap_Ref As XenRef(Of VM)

            For oidx = 0 To lstSnap.Count - 1 Step 1
                osnap_Ref = lstSnap(oidx)
                oSnap = XenAPI.VM.get_record(Me.Session, osnap_Ref)
                oButton = New ButtonItem()
                oButton.Text = "Snapshot vom " & oSnap.snapshot_time & vbNewLine & oSnap.name_label
                oButton.ButtonStyle = eButtonStyle.ImageAndText
                oButton.Image = My.Resources.network_24
                oButton.Tag = osnap_Ref
                Me.ItemPanel2.Items.Add(oButton)
            Next

            '##################
            ' Guest-Metrics
            '##################
            guest_Ref = XenAPI.VM.get_guest_metrics(Me.Session, vm_Ref)
            ' "OpaqueRef:NULL" is the XenAPI null reference. When the VM has no guest-metrics
            ' object, the whole metrics section is skipped and the list stays empty.
            If (Not guest_Ref.opaque_ref = "OpaqueRef:NULL") Then
                Dim gm As VM_guest_metrics
                Dim gm_OS_Details As Dictionary(Of String, String)
                Dim gm_network As Dictionary(Of String, String)
                Dim gm_mem As Dictionary(Of String, String)
                Dim gm_disks As Dictionary(Of String, String)

                Dim strKey As String
                Dim strValue As String
                Dim idxGroup1 As Integer
                Dim ossubs() As String
                gm = VM_guest_metrics.get_record(Me.Session, guest_Ref)


                '########
                ' Betriebsystem Details
                '########
                gm_OS_Details = gm.os_version
                strValue = String.Empty

                idxGroup1 = AddGuestMetricGroup("Betriebssystem")

                For Each kvp As KeyValuePair(Of String, String) In gm_OS_Details

                    strKey = kvp.Key()
                    If (strKey = "name") Then

                        ' The "name" value is split on "|", and up to three parts are shown in
                        ' order. For example, "A|B|C" gives OS = A, System = B and Partition = C,
                        ' while "A" alone gives only OS.
                        ossubs = Split(kvp.Value(), "|")
                        If (ossubs.Length > 0) Then AddGuestMetric("OS", ossubs(0), idxGroup1)
                        If (ossubs.Length > 1) Then AddGuestMetric("System", ossubs(1), idxGroup1)
                        If (ossubs.Length > 2) Then AddGuestMetric("Partition", ossubs(2), idxGroup1)

                    End If

                Next kvp

                ' The version appears only when both keys exist. For example, major "6" and minor
                ' "1" are shown as "6.1".
                If (gm_OS_Details.ContainsKey("major") And gm_OS_Details.ContainsKey("minor")) Then

                    AddGuestMetric("Version", gm_OS_Details("major") & "." & gm_OS_Details("minor"), idxGroup1)

                End If
                '########
                ' Arbeitsspeicher
                '########
                gm_mem = gm.memory
                For Each kvp As KeyValuePair(Of String, String) In gm_mem
                    ' Memory and disk entries are added with the default group index -1, so they
                    ' appear without a group header.
                    AddGuestMetric("Speicher", kvp.Value())
                Next kvp

                '########
                ' Netzwerkkarten
                '########
                gm_network = gm.networks
                ' Every network entry is added to the "Netzwerk" group under the label IP,
                ' whatever its key.
                idxGroup1 = AddGuestMetricGroup("Netzwerk")
                For Each kvp As KeyValuePair(Of String, String) In gm_network
                    AddGuestMetric("IP", kvp.Value(), idxGroup1)
                Next kvp

                '########
                ' Festplatten
                '########
                gm_disks = gm.disks
                For Each kvp As KeyValuePair(Of String, String) In gm_disks
                    AddGuestMetric("Festplatte", kvp.Value())
                Next kvp

            End If

            '##################
            ' BIOS-Werte ermitteln
            '##################
            oBiosStrings = New Dictionary(Of String, String)
            ' Any failure while reading the BIOS strings is swallowed by this inner handler, so
            ' the load still counts as successful. Entries with an empty value are not written.
            Try
                oBiosStrings = XenAPI.VM.get_bios_strings(Me.Session, vm_Ref)
                For Each kvp As KeyValuePair(Of String, String) In oBiosStrings
                    If (Not kvp.Value = String.Empty) Then
                        Me.txtBIOS.AppendText(kvp.Key & " = " & kvp.Value & vbNewLine)
                    End If
                Next kvp

            Catch ex As Exception
            End Try

            oRes = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            ' Relayout runs even after an error, so buttons already added before the failure are
            ' still displayed.
            ItemPanel1.RecalcLayout()
            ItemPanel2.RecalcLayout()
            ItemPanelVDI.RecalcLayout()
        End Try

        Cursor.Current = Cursors.Default
        ' The control updates above raised the edit handlers, so the flag is cleared only after
        ' all of them.
        Me.DataChanged = False
        Return oRes
    End Function

    Private Sub GetSharedSRs()

        ' Reads every repository on the server, including ISO and device repositories. The context
        ' menu filters those out later.
        Dim Storages As Dictionary(Of XenRef(Of SR), SR) = SR.get_all_records(Me.Session)
        Me.SRList = XENSortTool.SortDictionary_SR(Storages)

    End Sub

    ''' <summary>
    ''' Adds one list row with the subject in the first column and the value in the second. A group
    ''' index of -1 leaves the row ungrouped; any other value must be an index returned by
    ''' AddGuestMetricGroup.
    ''' </summary>
    Private Sub AddGuestMetric(ByVal Subject As String, ByVal Value As String, Optional ByVal GroupIndex As Integer = -1)
        Dim olvsi As ListViewItem = Me.LVGuestMetrics.Items.Add(Subject)
        If (GroupIndex > -1) Then olvsi.Group = Me.LVGuestMetrics.Groups(GroupIndex)
        Dim olSubItem As ListViewItem.ListViewSubItem = olvsi.SubItems.Add("")
        olSubItem.Text = Value

    End Sub
    ''' <summary>
    ''' Returns the new group's position in the list's group collection, which AddGuestMetric uses
    ''' as its group index.
    ''' </summary>
    Private Function AddGuestMetricGroup(ByVal Subject As String) As Integer
        Dim olvg As ListViewGroup = New ListViewGroup()
        olvg.Header = Subject
        olvg.HeaderAlignment = HorizontalAlignment.Center
        Return Me.LVGuestMetrics.Groups.Add(olvg)

    End Function

    ''' <summary>
    ''' Asks for a target file, then streams the server's export_metadata response for this VM into
    ''' that file in 32 KB blocks until the stream ends. Any error is shown as a warning. The file
    ''' stream and the response are released in the Finally block whether or not the transfer
    ''' finished.
    ''' </summary>
    Private Sub btnExportMetaData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExportMeta.Click
        Dim VDIName As String = String.Empty
        Dim TransferredBytes As Long = 0
        Dim fsTarget As System.IO.FileStream = Nothing
        Dim rs_get As System.Net.WebResponse = Nothing
        Try
            Dim saveMetaFileDialog As New System.Windows.Forms.SaveFileDialog()
            saveMetaFileDialog.Filter = "Xen Virtual Appliance (Metadata.xva)|Metadata.xva|Alle Dateien (*.*)|*.*"
            saveMetaFileDialog.FilterIndex = 1
            saveMetaFileDialog.FileName = "Metadata.xva"
            ' The last chosen export path is remembered in the backup settings and offered as the
            ' starting file and folder next time.
            If (Backup.XENBackupSettings.LastMetaExportFile = String.Empty) Then
                saveMetaFileDialog.InitialDirectory = Application.StartupPath
            Else

                saveMetaFileDialog.FileName = System.IO.Path.GetFileName(Backup.XENBackupSettings.LastMetaExportFile)
                saveMetaFileDialog.InitialDirectory = System.IO.Path.GetDirectoryName(Backup.XENBackupSettings.LastMetaExportFile)
            End If
            saveMetaFileDialog.Title = "Metadaten exportieren"
            saveMetaFileDialog.OverwritePrompt = True
            If saveMetaFileDialog.ShowDialog() = DialogResult.OK Then
                Backup.XENBackupSettings.LastMetaExportFile = saveMetaFileDialog.FileName
                ' The existing file is deleted because FileMode.CreateNew throws when the file
                ' already exists. The overwrite prompt has already asked the user to confirm.
                If System.IO.File.Exists(saveMetaFileDialog.FileName) Then
                    System.IO.File.Delete(saveMetaFileDialog.FileName)
                End If
                fsTarget = New System.IO.FileStream(saveMetaFileDialog.FileName, System.IO.FileMode.CreateNew)
            Else
                Return
            End If

            Dim v_url As String = Nothing

            ' The URL combines the session's host URL, its session id and the VM UUID as query
            ' parameters, and the server's user name and password are sent as credentials.
            v_url = Machine.Server.Session.Url & "/export_metadata?session_id=" & Machine.Server.Session.uuid & "&uuid=" & Machine.UUID.ToString
            Dim wr_get As System.Net.WebRequest = System.Net.WebRequest.Create(v_url)
            ' A timeout of 5000 ms applies to obtaining the response.
            wr_get.Timeout = 5000
            Dim nc As New System.Net.NetworkCredential(Machine.Server.ServerUserName, Machine.Server.ServerPassword)

            wr_get.Credentials = nc
            rs_get = wr_get.GetResponse
            Dim GetStream As System.IO.Stream = rs_get.GetResponseStream
            Dim myReadStream As New System.IO.BinaryReader(GetStream)

            Dim read As Long = 0
            ' The buffer holds 32768 bytes, since 32768 + 1 - 1 = 32768.
            Dim data As Byte() = New Byte(32768 + 1 - 1) {}
            Dim count As Integer = 0

            Dim total As Long = rs_get.ContentLength
            While True
                read = myReadStream.Read(data, 0, data.Length)
                ' A read returning 0 means the response stream has ended.
                If read = 0 Then Exit While
                fsTarget.Write(data, 0, read)
                TransferredBytes += read

            End While

            fsTarget.Close()
            fsTarget.Dispose()

        Catch ex0 As Exception
            MessageBox.Show(ex0.Message, "Metadaten exportieren", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            If fsTarget IsNot Nothing Then fsTarget.Dispose()
            If rs_get IsNot Nothing Then rs_get.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the whole text was written. Any exception is swallowed and the result
    ''' is False.
    ''' </summary>
    Public Function SaveTextToFile(ByVal strData As String, ByVal FullPath As String) As Boolean
        Dim bAns As Boolean = False
        Dim objReader As System.IO.StreamWriter
        Try
            objReader = New System.IO.StreamWriter(FullPath)
            objReader.Write(strData)
            objReader.Close()
            bAns = True
        Catch Ex As Exception
        End Try
        Return bAns
    End Function

    ''' <summary>
    ''' A left or right click checks only the clicked disk button. A right click on a disk button
    ''' rebuilds the move and copy submenus with one entry per repository, skipping ISO and device
    ''' repositories and disabling the disk's current repository, and then shows the menu.
    ''' </summary>
    Private Sub ItemPanelVDI_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ItemPanelVDI.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Or e.Button = Windows.Forms.MouseButtons.Left Then

            Dim oItem As ButtonItem = Me.ItemPanelVDI.HitTest(e.X, e.Y)
            For Each oSelItem As ButtonItem In Me.ItemPanelVDI.Items
                oSelItem.Checked = oSelItem.Equals(oItem)
            Next

            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                If oItem IsNot Nothing Then
                    If TypeOf (oItem.Tag) Is XenRef(Of VDI) Then

                        Dim vdi_ref As XenRef(Of VDI) = oItem.Tag

                        ' Both submenus are cleared on every right click, so entries and their
                        ' click handlers do not build up across clicks.
                        Me.btn_MoveVDI.SubItems.Clear()
                        Me.btn_CopyVDI.SubItems.Clear()
                        Dim oVDI As XenAPI.VDI = XenAPI.VDI.get_record(Me.Session, vdi_ref)

                        For Each kvp As KeyValuePair(Of XenRef(Of SR), SR) In Me.SRList
                            Select Case kvp.Value.type
                                Case "iso", "udev"
                                    ' Unterstütze SR nicht
                                Case Else

                                    Dim btnMove As New ButtonItem
                                    ' The free space is physical_size minus physical_utilisation.
                                    ' For example, 500 GiB total with 120 GiB used shows
                                    ' ConvertBytes of 380 GiB.
                                    btnMove.Text = kvp.Value.name_label & " (" & Backup.DisplayTool.ConvertBytes(kvp.Value.physical_size - kvp.Value.physical_utilisation) & " frei)"
                                    If (oVDI.SR.opaque_ref = kvp.Key.opaque_ref) Then
                                        btnMove.Enabled = False
                                    Else
                                        btnMove.Enabled = True
                                    End If
                                    ' The tag holds the whole key/value pair. MoveVDI and CopyVDI
                                    ' pass it on as the target and read its Value to get the
                                    ' repository name.
                                    btnMove.Tag = kvp
                                    AddHandler btnMove.Click, AddressOf Me.MoveVDI
                                    Me.btn_MoveVDI.SubItems.Add(btnMove)

                                    Dim btnCopy As New ButtonItem
                                    btnCopy.Text = kvp.Value.name_label & " (" & Backup.DisplayTool.ConvertBytes(kvp.Value.physical_size - kvp.Value.physical_utilisation) & " frei)"
                                    If (oVDI.SR.opaque_ref = kvp.Key.opaque_ref) Then
                                        btnCopy.Enabled = False
                                    Else
                                        btnCopy.Enabled = True
                                    End If
                                    btnCopy.Tag = kvp
                                    AddHandler btnCopy.Click, AddressOf Me.CopyVDI
                                    Me.btn_CopyVDI.SubItems.Add(btnCopy)

                            End Select

                        Next kvp


                        Me.mnuVDI.Popup(Cursor.Position)

                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Asks for confirmation, then gives the selected disk, the target pair and the VM to a
    ''' XENMoveVDI and runs Move on a background thread. The move's ProgressSuccessful event reloads
    ''' this dialog.
    ''' </summary>
    Private Sub MoveVDI(ByVal Button As ButtonItem, ByVal e As System.EventArgs)
        Dim oXenMoveVDI As XENMoveVDI = New XENMoveVDI(Me.Session)

        Dim TargetSR As XenAPI.SR = Button.Tag.value

        If (MessageBox.Show("Soll die gewählte 'Virtual Disc' nach '" & TargetSR.name_label & "' verschoben werden?", "Virtual Disc verschieben", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes) Then

            ' The disk to move is taken from the tag of the first selected item in the disk panel.
            oXenMoveVDI.VDIRef = Me.ItemPanelVDI.SelectedItems(0).Tag
            oXenMoveVDI.TargetSR = Button.Tag
            oXenMoveVDI.VM = Me.Machine.MachineRef
            oXenMoveVDI.ShowProgress = True

            AddHandler oXenMoveVDI.ProgressSuccessful, AddressOf Me.OnProgressSuccessful

            Dim oThreadVMView As System.Threading.Thread = New System.Threading.Thread(AddressOf oXenMoveVDI.Move)
            ' A background thread does not keep the process alive on exit, and starting the work
            ' on a thread leaves the dialog responsive.
            oThreadVMView.IsBackground = True
            oThreadVMView.Start()

        End If
    End Sub


    ''' <summary>
    ''' Does the same setup as MoveVDI but runs Copy. No ProgressSuccessful handler is attached, so
    ''' the dialog is not reloaded after a copy. Errors during setup are shown in a message box.
    ''' </summary>
    Private Sub CopyVDI(ByVal Button As ButtonItem, ByVal e As System.EventArgs)
        Dim oXENMoveVDI As XENMoveVDI = New XENMoveVDI(Me.Session)

        Dim TargetSR As XenAPI.SR = Button.Tag.value
        Try
            oXENMoveVDI.VDIRef = Me.ItemPanelVDI.SelectedItems(0).Tag
            oXENMoveVDI.TargetSR = Button.Tag
            oXENMoveVDI.VM = Me.Machine.MachineRef
            oXENMoveVDI.ShowProgress = True
            If (MessageBox.Show("Soll die gewählte 'Virtual Disc' nach '" & TargetSR.name_label & "' kopiert werden?", "Virtual Disc kopieren", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes) Then


                Dim osluView As System.Threading.Thread = New System.Threading.Thread(AddressOf oXENMoveVDI.Copy)
                osluView.IsBackground = True
                osluView.Start()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Reloads the dialog after a move, and any exception from the reload is swallowed.
    ''' </summary>
    Private Sub OnProgressSuccessful()
        Try
            Me.LoadProperties()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Re-reads everything from the server, which also discards unsaved edits because
        ' DataChanged is cleared.
        Me.LoadProperties()
    End Sub

    Private Sub tUUID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tUUID.TextChanged

    End Sub

    ''' <summary>
    ''' Each edit handler only sets the flag. SaveChanges later decides per field whether to write,
    ''' by comparing against LastVMData.
    ''' </summary>
    Private Sub tDisplayName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tDisplayName.TextChanged
        Me.DataChanged = True
    End Sub

    Private Sub tDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tDescription.TextChanged
        Me.DataChanged = True
    End Sub

    Private Sub txtPCIBus_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPCIBus.TextChanged
        Me.DataChanged = True
    End Sub

    Private Sub tStatus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tStatus.SelectedIndexChanged
        Me.DataChanged = True
    End Sub

    Private Sub btn_MoveVDI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_MoveVDI.Click

    End Sub

    Private Sub ItemPanel2_ItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemPanel2.ItemClick

    End Sub

    ''' <summary>
    ''' Deletes the selected snapshot after confirmation, with No as the default button. The button
    ''' is removed from the panel only when DestroyVM returns True, and any exception is shown in a
    ''' message box.
    ''' </summary>
    Private Sub ButtonItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonItem2.Click
        Try
            Dim oButton As ButtonItem = Me.ItemPanel2.SelectedItems(0)

            Dim vm_Ref As XenRef(Of VM) = oButton.Tag
            Dim oSnapVM As XenAPI.VM = XenAPI.VM.get_record(Me.Session, vm_Ref)


            If (MsgBox("Soll der Snapshot '" & oSnapVM.name_label & "' wirklich gelöscht werden?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Critical Or MsgBoxStyle.Question) = MsgBoxResult.Yes) Then

                If (XENBackupTool.DestroyVM(Me.Session, vm_Ref) = True) Then
                    Me.ItemPanel2.Items.Remove(oButton)
                    Me.ItemPanel2.RecalcLayout()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ItemPanelVDI_ItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemPanelVDI.ItemClick

    End Sub

    ''' <summary>
    ''' On a right click, only the clicked snapshot button is checked, and the snapshot menu opens
    ''' only when that button's tag is a VM reference.
    ''' </summary>
    Private Sub ItemPanel2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ItemPanel2.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Right Then

            Dim oItem As ButtonItem = Me.ItemPanel2.HitTest(e.X, e.Y)
            For Each oSelItem As ButtonItem In Me.ItemPanel2.Items
                oSelItem.Checked = oSelItem.Equals(oItem)
            Next

            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                If oItem IsNot Nothing Then
                    If TypeOf (oItem.Tag) Is XenRef(Of VM) Then
                        Me.mnuSnap.Popup(Cursor.Position)
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub btn_CopyVDI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_CopyVDI.Click

    End Sub
End Class
