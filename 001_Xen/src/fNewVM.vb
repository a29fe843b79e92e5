' Builds a new virtual machine on one XenServer host from a template, a virtual disk in a shared
' storage repository and an optional ISO or device drive. The constructor fills the template,
' storage and ISO lists through the server node's session. Choosing a storage repository refills
' the disk list, and choosing a disk updates a label whose Tag holds the machine that already uses
' that disk. OK checks the choices in order, including that Tag, and then CreateVM writes the form
' values into the template's VM record, creates the machine and attaches the disk and drive
' through VBD records. The dialog closes with OK only when creation succeeds.
Imports XENBrowser
Imports XenAPI
Imports Xen.Backup

Public Class fNewVM

    ''' <summary>
    ''' Set once in the constructor, before any loader runs; it supplies the Session and Host used
    ''' by every API call in the form.
    ''' </summary>
    Private ServerNode As XENBrowser.XenServerNode

    ''' <summary>
    ''' Combo entry that shows Text through ToString while keeping the API record. A VM of Nothing
    ''' marks the "(keine Vorlage)" entry, which OK rejects.
    ''' </summary>
    Private Class TemplateItem
        Public Property Text As String
        Public Property VM As VM
        Public Sub New(ByVal Text As String, ByVal VM As VM)
            Me.Text = Text
            Me.VM = VM
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class
    ''' <summary>
    ''' Combo entry for a storage repository. LoadStorages overwrites the SR's opaque_ref with the
    ''' dictionary key so that get_VDIs can use it later.
    ''' </summary>
    Private Class StorageItem
        Public Property Text As String
        Public Property SR As SR
        Public Sub New(ByVal Text As String, ByVal SR As SR)
            Me.Text = Text
            Me.SR = SR
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class
    ''' <summary>
    ''' Disk entry for cboVDI, filled by Storages_SelectedIndexChanged; ValueObject holds the VDI
    ''' record.
    ''' </summary>
    Private Class DummyItem
        Public Property Text As String
        Public Property ValueObject As Object
        Public Sub New(ByVal Text As String, ByVal Value As Object)
            Me.Text = Text
            Me.ValueObject = Value
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class
    ''' <summary>
    ''' Drive entry for ISOItems; a ValueObject of Nothing is the "(keine Auswahl)" entry, and
    ''' CreateVM then attaches no drive.
    ''' </summary>
    Private Class DVDItem
        Public Property Text As String
        Public Property ValueObject As Object
        Public Sub New(ByVal Text As String, ByVal Value As Object)
            Me.Text = Text
            Me.ValueObject = Value
        End Sub
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Private ReadOnly Property Session As Session
        Get
            Return ServerNode.Session
        End Get
    End Property

    ''' <summary>
    ''' Checks run in a fixed order and focus the first control that fails. CreateVM runs only when
    ''' all checks pass, and a False result leaves the dialog open so the user can correct the
    ''' input.
    ''' </summary>
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        If tDisplayName.Text = String.Empty Then
            MessageBox.Show("Bitte geben Sie einen Maschinennamen an.", "Name ungültig", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            tDisplayName.Focus()
        Else

            ' The template placeholder carries no VM, so this check fails while the placeholder is
            ' selected.
            If TryCast(Templates.SelectedItem, TemplateItem).VM Is Nothing Then
                MessageBox.Show("Bitte wählen Sie eine Vorlage aus", "Vorlage ungültig", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Templates.Focus()
            Else
                If Storages.SelectedItem Is Nothing Then
                    MessageBox.Show("Bitte wählen Sie ein 'Storage Repository' aus", "SR ungültig", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Storages.Focus()
                Else
                    If TryCast(Storages.SelectedItem, StorageItem).SR Is Nothing Then
                        MessageBox.Show("Bitte wählen Sie ein 'Storage Repository' aus", "SR ungültig", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Storages.Focus()
                    Else

                        If cboVDI.SelectedItem Is Nothing OrElse TryCast(cboVDI.SelectedItem, DummyItem).ValueObject Is Nothing Then
                            MessageBox.Show("Bitte wählen Sie eine 'Virtual Disk' aus", "Virtuelle Disk", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            cboVDI.Focus()
                        Else

                            ' cboVDI_SelectedIndexChanged sets this Tag to the machine that uses
                            ' the selected disk. A non-Nothing Tag stops creation, so a disk is
                            ' never given to a second machine from this form.
                            If Not lblVMInfo.Tag Is Nothing Then
                                MessageBox.Show("Der aktuellen Virtuellen Disk ist bereits eine Machine zugewiesen!", "Virtuelle Disk", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                cboVDI.Focus()
                            Else

                                If CreateVM() Then
                                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                                    Me.Close()
                                End If

                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The fields are set on the VM record held by the selected template item, and that record is
    ''' passed to VM.create. The result is True only after the machine and every requested VBD have
    ''' been created.
    ''' </summary>
    Private Function CreateVM() As Boolean
        Dim oReturn As Boolean = False
        Cursor.Current = Cursors.WaitCursor
        Dim vmref As XenRef(Of VM) = Nothing

        Try


            Dim ThisVM As VM = TryCast(Templates.SelectedItem, TemplateItem).VM

            ThisVM.name_label = tDisplayName.Text
            ThisVM.name_description = tDescription.Text
            ThisVM.VCPUs_at_startup = VCPUs.Value
            ThisVM.VCPUs_max = VCPUs.Value
            ThisVM.resident_on = New XenRef(Of Host)(ServerNode.Host.opaque_ref)

            ' The Memory control is in MiB and is converted to bytes. For example, 512 becomes 512
            ' * 1024 * 1024 = 536870912. CLng comes first so the product is computed as Long: 4096
            ' MiB gives 4294967296, which exceeds the Integer range.
            ThisVM.memory_dynamic_max = CLng(Memory.Value) * 1024 * 1024
            ThisVM.memory_static_max = CLng(Memory.Value) * 1024 * 1024
            ' The record is copied from a template, so these flags are cleared to make the new
            ' record an ordinary machine.
            ThisVM.is_a_template = False
            ThisVM.is_control_domain = False
            ThisVM.is_a_snapshot = False

            ' The template's allowed operations are replaced by this fixed list.
            ThisVM.allowed_operations.Clear()
            ThisVM.allowed_operations.Add(CType(45, vm_operations))
            ThisVM.allowed_operations.Add(vm_operations.pause)
            ThisVM.allowed_operations.Add(vm_operations.resume)
            ThisVM.allowed_operations.Add(vm_operations.start)
            ThisVM.allowed_operations.Add(vm_operations.unpause)

            ThisVM.other_config.Clear()
            ThisVM.domid = -1

            ' Create VM
            vmref = XenAPI.VM.create(Session, ThisVM)

            ' Create VDI to Machine Reference
            Dim ThisVDI As VDI = TryCast(TryCast(cboVDI.SelectedItem, DummyItem).ValueObject, VDI)
            ' Links the chosen disk to the new machine as device "0", bootable and read-write.
            ' This requires vmref, so it must follow VM.create.
            Dim ThisVBD As New VBD
            ThisVBD.bootable = True
            ThisVBD.type = vbd_type.Disk
            ThisVBD.mode = vbd_mode.RW
            ThisVBD.userdevice = "0"
            ThisVBD.VDI = New XenRef(Of VDI)(ThisVDI.opaque_ref)
            ThisVBD.VM = vmref

            Dim vbdref As XenRef(Of VBD) = VBD.create(Session, ThisVBD)

            ' ISO Laufwerk angefordert?
            If Not TryCast(ISOItems.SelectedItem, DVDItem).ValueObject Is Nothing Then

                ' Create DVD
                Dim DVDVBD As New VBD
                ' The optional drive is attached as device "1", read-only and of CD type, and it
                ' points at the chosen ISO or udev VDI.
                DVDVBD.bootable = True
                DVDVBD.type = vbd_type.CD
                DVDVBD.mode = vbd_mode.RO
                DVDVBD.userdevice = "1"
                DVDVBD.VDI = New XenRef(Of VDI)(TryCast(TryCast(ISOItems.SelectedItem, DVDItem).ValueObject, VDI).opaque_ref)
                DVDVBD.VM = vmref

                Dim dvdvbdref As XenRef(Of VBD) = XenAPI.VBD.create(Session, DVDVBD)

            End If

            ' This line is reached only if every create call succeeds. Any exception leaves the
            ' result False, and OK_Button_Click then keeps the dialog open.
            oReturn = True
        Catch ex As Exception
            ' A machine that was already created goes again, so that OK does not make a second one.
            If vmref IsNot Nothing Then XenAPI.VM.destroy(Session, vmref.opaque_ref)
            MessageBox.Show(ex.Message, "Maschine anlegen", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' This sits after the Try block so the cursor is reset on both paths.
        Cursor.Current = Cursors.Default

        Return oReturn
    End Function

    ''' <summary>
    ''' The placeholder goes in first, followed by each record that is a template and neither a
    ''' snapshot nor a control domain. Because of the placeholder the count is always at least 1, so
    ''' an entry is always selected after sorting; setting the index raises
    ''' Templates_SelectedIndexChanged.
    ''' </summary>
    Public Function LoadTemplates() As Boolean
        Templates.Items.Add(New TemplateItem("(keine Vorlage)", Nothing))
        Dim oVms As Dictionary(Of XenRef(Of VM), VM) = VM.get_all_records(Session)
        For Each oVmKVP As KeyValuePair(Of XenRef(Of VM), VM) In oVms
            Dim thisVM As VM = oVmKVP.Value
            If thisVM.is_a_template = True And thisVM.is_a_snapshot = False And thisVM.is_control_domain = False Then
                Dim NewItem As New TemplateItem(thisVM.name_label, thisVM)
                Templates.Items.Add(NewItem)
            End If
        Next
        If Templates.Items.Count > 0 Then
            Templates.Sorted = True
            Templates.SelectedIndex = 0
        End If

    End Function

    ''' <summary>
    ''' Lists only shared repositories and skips the iso and udev types, which LoadISOs shows
    ''' instead. Selecting index 0 raises Storages_SelectedIndexChanged, which fills the disk list.
    ''' </summary>
    Public Function LoadStorages() As Boolean
        Dim records As Dictionary(Of XenRef(Of SR), SR) = SR.get_all_records(Session)

        For Each kvp As KeyValuePair(Of XenRef(Of SR), SR) In records
            Dim result = kvp.Value
            If result.shared Then
                Select Case result.type
                    Case "iso", "udev"
                        Continue For
                End Select



                Dim NewItem As New StorageItem(result.name_label, result)
                NewItem.SR.opaque_ref = kvp.Key.opaque_ref

                Storages.Items.Add(NewItem)
            End If

        Next
        If Storages.Items.Count > 0 Then
            Storages.Sorted = True
            Storages.SelectedIndex = 0
        End If
    End Function

    ''' <summary>
    ''' Each VDI of every iso or udev repository becomes an entry, and udev entries also show the
    ''' VDI location. This costs one get_record call per VDI.
    ''' </summary>
    Public Function LoadISOs() As Boolean

        ' To spare time, all isos
        Dim records As Dictionary(Of XenRef(Of SR), SR) = SR.get_all_records(Session)

        ISOItems.Items.Clear()

        ' First Add Dummy
        ISOItems.Items.Add(New DVDItem("(keine Auswahl)", Nothing))

        For Each kvp As KeyValuePair(Of XenRef(Of SR), SR) In records
            Dim result = kvp.Value
            Select Case result.type
                Case "iso"
                    For Each vdiRef In result.VDIs
                        Dim RecordVDI As VDI = VDI.get_record(Session, vdiRef)
                        Dim NewItem As New DVDItem(result.name_label & " - " & RecordVDI.name_label, RecordVDI)
                        ISOItems.Items.Add(NewItem)
                    Next
                Case "udev"
                    For Each vdiRef In result.VDIs
                        Dim RecordVDI As VDI = VDI.get_record(Session, vdiRef)
                        Dim NewItem As New DVDItem(result.name_label & " - " & RecordVDI.name_label & " as " & RecordVDI.location, RecordVDI)
                        ISOItems.Items.Add(NewItem)
                    Next
                Case Else

            End Select
        Next

        ' The placeholder makes the count at least 1, so the list ends up enabled with index 0
        ' selected after sorting.
        ISOItems.Sorted = True
        If ISOItems.Items.Count > 0 Then
            ISOItems.Enabled = True
            ISOItems.SelectedIndex = 0
        Else
            ISOItems.Enabled = False
        End If
    End Function

    ''' <summary>
    ''' ServerNode must be assigned before the loaders run, because the Session property reads it.
    ''' LoadStorages then cascades into the disk list and the VM label through the selection events.
    ''' </summary>
    Sub New(ThisServer As XenServerNode)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ServerNode = ThisServer
        tServer.Text = ServerNode.Host.name_label

        ' Load Templates
        LoadTemplates()


        ' Load Storage
        LoadStorages()

        ' Load ISOs
        LoadISOs()

    End Sub

    ''' <summary>
    ''' Rebuilds the disk list for the selected repository, using one get_record call per VDI. Disks
    ''' without any VBD get the suffix "Keine Zuordnung".
    ''' </summary>
    Private Sub Storages_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Storages.SelectedIndexChanged

        Dim oStorage As StorageItem = CType(Storages.SelectedItem, StorageItem)

        Cursor.Current = Cursors.WaitCursor

        ' Lade alle virtuellen Disks zum entsprechenden Storage Repository
        cboVDI.Items.Clear()

        If Not (oStorage Is Nothing) Then
            Dim VDIs As List(Of XenRef(Of VDI)) = XenAPI.SR.get_VDIs(Session, oStorage.SR.opaque_ref)

            For Each vdiRef In VDIs
                Dim thisVDI As VDI = VDI.get_record(Session, vdiRef)

                If thisVDI.VBDs.Count > 0 Then
                    Dim oItem As New DummyItem(thisVDI.name_label & " - " & DisplayTool.ConvertBytes(thisVDI.virtual_size), thisVDI)
                    cboVDI.Items.Add(oItem)
                Else
                    Dim oItem As New DummyItem(thisVDI.name_label & " - " & DisplayTool.ConvertBytes(thisVDI.virtual_size) & " - Keine Zuordnung", thisVDI)
                    cboVDI.Items.Add(oItem)
                End If

            Next
        End If

        ' Selecting index 0 raises cboVDI_SelectedIndexChanged. When the list is empty, the disk
        ' controls are disabled and lblVMInfo keeps its previous text and Tag.
        If cboVDI.Items.Count > 0 Then cboVDI.SelectedIndex = 0

        lblVDI.Enabled = cboVDI.Items.Count > 0
        cboVDI.Enabled = cboVDI.Items.Count > 0

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub fNewVM_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Looks up the machine behind each VBD of the selected disk. When there are several, the label
    ''' and Tag end up holding the last machine in the loop. Red text and a set Tag mark the disk as
    ''' taken; "Nicht zugewiesen" clears the Tag so OK can go ahead.
    ''' </summary>
    Private Sub cboVDI_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboVDI.SelectedIndexChanged
        Dim oVDIItem As DummyItem = TryCast(cboVDI.SelectedItem, DummyItem)
        Dim oVDI As VDI = TryCast(oVDIItem.ValueObject, VDI)

        Cursor.Current = Cursors.WaitCursor

        If oVDI.VBDs.Count > 0 Then
            For Each vbdRef In oVDI.VBDs

                Dim oVMRef As XenAPI.XenRef(Of XenAPI.VM)
                oVMRef = VBD.get_VM(Session, vbdRef.opaque_ref)
                Dim oVM As XenAPI.VM = VM.get_record(Session, oVMRef)

                lblVMInfo.Text = oVM.name_label
                lblVMInfo.Tag = oVM
                lblVMInfo.ForeColor = Color.Red
                lblVMInfo.Enabled = True
            Next
        Else
            lblVMInfo.Text = "Nicht zugewiesen"
            lblVMInfo.Tag = Nothing
            lblVMInfo.ForeColor = SystemColors.ControlText
            lblVMInfo.Enabled = True
        End If

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Copies the template's VCPU count and memory into the controls; the placeholder leaves them
    ''' unchanged. Memory goes from bytes to MiB, so 2147483648 / 1024 / 1024 gives 2048. CPUPrio is
    ''' always reset to 256.
    ''' </summary>
    Private Sub Templates_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Templates.SelectedIndexChanged
        Dim oVM As VM = TryCast(Templates.SelectedItem, TemplateItem).VM
        If Not oVM Is Nothing Then
            VCPUs.Value = CInt(oVM.VCPUs_at_startup)
            Memory.Value = CInt((oVM.memory_dynamic_max / 1024) / 1024)
            CPUPrio.Value = 256
        End If
    End Sub
End Class
