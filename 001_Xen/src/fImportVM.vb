''' <summary>
''' A dialog that turns an exported VM description held by `_Importer` into a waiting import job in
''' the local SQLite Jobs table. The constructor fills in the VM details, then selects a server,
''' which fires `Servers_SelectedIndexChanged`. That handler logs in and calls `LoadStorages`, which
''' groups storage repositories by host in `KnownSRItems` and fills `ImportHost`. Selecting a host
''' in turn fires `ShowStorages`, which lists that host's storage targets. `OK_Button_Click` warns
''' when free space is below `lSR.Tag`, then `GenerateJob` writes the job row. The dialog closes
''' with OK only when a positive row id comes back.
''' </summary>
Public Class fImportVM
    ''' <summary>
    ''' Assigned once in the constructor. It supplies the OVA metadata shown in the dialog, the file
    ''' name stored in the job and the XML written by the save button.
    ''' </summary>
    Private _Importer As Xen.Restore.XENImporter

    ''' <summary>
    ''' Per-user registry key that holds the folder and name of the last saved ova.xml, read and
    ''' written through `LastSavedOVAFile`.
    ''' </summary>
    Private Const m_RegRootCU As String = "HKEY_CURRENT_USER\Software\Evrolor\XENBackup"
    Private Const m_RegRootLM As String = "HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup"

    ''' <summary>
    ''' Opaque reference of the host from the tree node passed to the constructor, or empty when the
    ''' node has no host. `LoadStorages` preselects this host only while the form handle does not
    ''' exist yet.
    ''' </summary>
    Private ImportFirstChoiceOpaque As String

    Private Class TemplateItem
        Private m_Text As String
        Private m_VM As XenAPI.VM
        Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = value
            End Set
        End Property
        Property VM() As XenAPI.VM
            Get
                Return m_VM
            End Get
            Set(ByVal value As XenAPI.VM)
                m_VM = value
            End Set
        End Property

        Public Sub New(ByVal Text As String, ByVal VM As XenAPI.VM)
            m_Text = Text
            m_VM = VM
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Friend Class HostItem
        Public IsDefault As Boolean = False
        Private m_Text As String
        Private m_Host As XenAPI.Host
        Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = value
            End Set
        End Property
        Property Host() As XenAPI.Host
            Get
                Return m_Host
            End Get
            Set(ByVal value As XenAPI.Host)
                m_Host = value
            End Set
        End Property

        Public Sub New(ByVal Text As String, ByVal Host As XenAPI.Host)
            m_Text = Text
            m_Host = Host
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' Entry in the `Storages` combo box. `Key` is the SR opaque reference, or empty for the
    ''' "(Default Storage)" placeholder. `SR` stays Nothing on the placeholder unless the pool
    ''' default SR is found among the host's repositories, in which case `IsDefault` is also set.
    ''' </summary>
    Friend Class StorageItem
        Public IsDefault As Boolean = False
        Private m_Text As String
        Private m_Key As String
        Private m_SR As XenAPI.SR
        Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = value
            End Set
        End Property
        Property Key() As String
            Get
                Return m_Key
            End Get
            Set(ByVal value As String)
                m_Key = value
            End Set
        End Property
        Property SR() As XenAPI.SR
            Get
                Return m_SR
            End Get
            Set(ByVal value As XenAPI.SR)
                m_SR = value
            End Set
        End Property

        Public Sub New(ByVal Text As String, ByVal SR As XenAPI.SR)
            m_Text = Text
            m_SR = SR
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Private Class DummyItem
        Private m_Text As String
        Private m_Object As Object
        Property Text() As String
            Get
                Return m_Text
            End Get
            Set(ByVal value As String)
                m_Text = value
            End Set
        End Property
        Property ValueObject() As Object
            Get
                Return m_Object
            End Get
            Set(ByVal value As Object)
                m_Object = value
            End Set
        End Property

        Public Sub New(ByVal Text As String, ByVal Value As Object)
            m_Text = Text
            m_Object = Value
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' Entry in the `ImportHost` combo box. `opaque_ref` is the key into `KnownSRItems`, and
    ''' `Host.address` becomes the IMPORTHOST job parameter.
    ''' </summary>
    Friend Class ImportHostItem
        Public Text As String
        Public opaque_ref As String
        Public Host As XenAPI.Host = Nothing

        Public Sub New(ByVal Text As String, ByVal opaque_ref As String, ByVal Host As XenAPI.Host)
            Me.Text = Text
            Me.opaque_ref = opaque_ref
            Me.Host = Host
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

#Region "Variables"

    ''' <summary>
    ''' Maps a host opaque reference to the SR records reached through that host's PBDs. It is
    ''' rebuilt by `LoadStorages` and read by `ShowStorages`. A repository attached to several hosts
    ''' appears once under each host, as a separately fetched record.
    ''' </summary>
    Private KnownSRItems As New Dictionary(Of String, List(Of XenAPI.SR))
#End Region

#Region "Functions"
#Region "Properties"
    ''' <summary>
    ''' Returns Nothing when no server is selected, but the storage methods and `GenerateJob` use
    ''' `Server.Session` and `Server.ID` without checking.
    ''' </summary>
    Private ReadOnly Property Server() As Xen.Backup.XENServer
        Get
            If Servers.SelectedItem Is Nothing Then Return Nothing
            Return CType(Servers.SelectedItem, Xen.Backup.XENServer)
        End Get
    End Property
#End Region

#Region "Controls"
    ''' <summary>
    ''' The space check runs only when the selected entry carries an SR with a positive physical
    ''' size. Free space is physical_size minus virtual_allocation, compared with the byte total
    ''' kept in `lSR.Tag`. For example, 100 GB physical with 80 GB allocated gives 20 GB free;
    ''' against 30 GB needed, 20 − 30 &lt; 0 raises the warning, and answering No cancels. The
    ''' placeholder without an SR skips the check entirely.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Not Storages.SelectedItem Is Nothing Then
            Dim SI As fImportVM.StorageItem = TryCast(Storages.SelectedItem, fImportVM.StorageItem)
            If Not SI Is Nothing Then
                If Not SI.SR Is Nothing Then
                    If SI.SR.physical_size > 0 Then
                        If (SI.SR.physical_size - SI.SR.virtual_allocation) - lSR.Tag < 0 Then
                            If MsgBox("Warnung!" & vbNewLine & "Auf '" & SI.SR.name_label & "' scheint nicht ausreichend Speicher für diese Maschine zu existieren." & vbNewLine & "Soll der Import dennoch gestartet werden?" & vbNewLine & vbNewLine & "Freier Speicher: " & Xen.Backup.DisplayTool.ConvertBytes(SI.SR.physical_size - SI.SR.virtual_allocation) & vbNewLine & "Benötigter Speicher: " & Xen.Backup.DisplayTool.ConvertBytes(CLng(lSR.Tag)), MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "Storage zu klein") = MsgBoxResult.No Then Exit Sub
                        End If
                    End If
                End If
            End If
        End If

        ' On failure `GenerateJob` has already shown the error and returned 0, so the dialog stays
        ' open and the user can retry.
        Dim intJobID As Integer = GenerateJob()
        If intJobID > 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Inserts one Jobs row with status Waiting and returns its row id, or 0 after showing any
    ''' exception.
    ''' </summary>
    Private Function GenerateJob() As Integer
        Dim intJobID As Integer = 0
        ' A non-local path in drive-letter form (characters 1–2 are ":\") is replaced by its UNC
        ' path. This happens only when the lookup returns a non-empty result; otherwise the path
        ' is kept unchanged.
        If Not cTools.IsLocalPath(_Importer.ImportFileName) Then
            If _Importer.ImportFileName.Substring(1, 2) = ":\" Then
                Dim strFile As String = cTools.GetUncFromMappedDrive(_Importer.ImportFileName)
                If strFile <> String.Empty Then
                    _Importer.ImportFileName = strFile
                End If
            End If
        End If
        Try
            Dim SqlCmd As New SQLite.SQLiteCommand

            SqlCmd.Connection = MainApp.XenDataTool.Connection

            With SqlCmd.Parameters
                ' The whole parameter collection is passed to `Build_SQL_INSERT_Command` below,
                ' which builds the insert statement from it.
                .Add("TaskID", DbType.Int32).Value = 0
                .Add("UUID", DbType.String).Value = _Importer.OVA.VM.uuid
                .Add("ServerID", DbType.Int32).Value = Server.ID
                .Add("MachineID", DbType.Int32).Value = MainApp.XenDataTool.GetMachineIDByUUID(_Importer.OVA.VM.uuid)
                ' Date part from the first picker (set to midnight in the constructor) plus the
                ' time of day from the second. For example, midnight of the chosen day plus a
                ' 14:30 time-of-day value gives that day at 14:30.
                .Add("StartDatum", DbType.DateTime).Value = New Date((DateTimeInput1.Value).Ticks + (DateTimeInput2.Value).TimeOfDay.Ticks)
                .Add("EndDatum", DbType.DateTime).Value = DBNull.Value
                .Add("Compress", DbType.Int32).Value = 0
                .Add("JobType", DbType.Int32).Value = 1
                .Add("JobStatus", DbType.Int32).Value = Xen.Backup.DataTool.eJobStatus.Waiting
                .Add("FileName", DbType.String).Value = _Importer.ImportFileName
                .Add("MachineName", DbType.String).Value = tDisplayName.Text
                .Add("ServerName", DbType.String).Value = Server.DisplayName
                .Add("DisplayName", DbType.String).Value = _Importer.OVA.VM.name_label

                ' Key=value pairs, each ending in "||", in this order: TARGET_SR, TARGET_SR_UUID,
                ' DESC, NAME, POWERON, IMPORTHOST, CLONE. A typical result is
                ' "TARGET_SR=…||TARGET_SR_UUID=…||NAME=web||POWERON=1||CLONE=1||". DESC is omitted
                ' when the description box is empty; NAME and POWERON are always written.
                Dim strParameters As String = String.Empty
                If Not Storages.SelectedItem Is Nothing Then
                    Dim SI As fImportVM.StorageItem = CType(Storages.SelectedItem, fImportVM.StorageItem)
                    ' The placeholder entry without an SR adds no TARGET_SR keys to the string.
                    If Not SI.SR Is Nothing Then
                        strParameters &= "TARGET_SR=" & SI.SR.opaque_ref & "||"
                        strParameters &= "TARGET_SR_UUID=" & SI.SR.uuid & "||"
                    End If
                End If
                If tDescription.Text <> String.Empty Then strParameters &= "DESC=" & tDescription.Text & "||"
                strParameters &= "NAME=" & tDisplayName.Text & "||"
                strParameters &= "POWERON=" & IIf(chkRestart.Checked, "1", "0") & "||"
                ' The host's network address is stored here, not its opaque reference.
                If Not ImportHost.SelectedItem Is Nothing Then strParameters &= "IMPORTHOST=" & CType(ImportHost.SelectedItem, ImportHostItem).Host.address & "||"
                If chkCloneVM.Checked Then strParameters &= "CLONE=1||"

                .Add("Parameters", DbType.String).Value = strParameters
            End With

            SqlCmd.CommandText = MainApp.XenDataTool.Build_SQL_INSERT_Command("Jobs", SqlCmd.Parameters)
            ' The shared connection is opened only if it is not already open, and it is left open
            ' afterwards.
            If MainApp.XenDataTool.Connection.State <> ConnectionState.Open Then MainApp.XenDataTool.Connection.Open()

            SqlCmd.ExecuteNonQuery()

            ' `last_insert_rowid()` on the same connection returns the id of the row just
            ' inserted, which the caller treats as success when it is above 0.
            SqlCmd.CommandText = "SELECT last_insert_rowid();"
            intJobID = CType(SqlCmd.ExecuteScalar, Integer)

        Catch ex As Exception
            intJobID = 0
            MessageBox.Show(ex.Message, "Import", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
        End Try

        Return intJobID
    End Function

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function CreateVM() As Boolean
        Dim blnResult As Boolean = False
        Return blnResult
    End Function

    ''' <summary>
    ''' Rebuilds the host and storage lists for the selected server. It fetches every PBD, then one
    ''' SR record per PBD and one host record per newly seen host. Errors from these calls propagate
    ''' to `Servers_SelectedIndexChanged`, which shows them. Clearing `ImportHost` and then setting
    ''' its `SelectedIndex` fires `ImportHost_SelectedIndexChanged`, which fills `Storages`.
    ''' </summary>
    Public Function LoadStorages() As Boolean
        Dim SelectedIndex As Integer = -1
        Dim SelectionFirstChoiceIndex As Integer = -1

        KnownSRItems.Clear()
        Storages.Items.Clear()
        ImportHost.Items.Clear()

        Dim PBDList As Dictionary(Of XenAPI.XenRef(Of XenAPI.PBD), XenAPI.PBD) = XenAPI.PBD.get_all_records(Server.Session)
        Dim SRList As New Dictionary(Of XenAPI.XenRef(Of XenAPI.SR), XenAPI.SR)
        For Each PBD As KeyValuePair(Of XenAPI.XenRef(Of XenAPI.PBD), XenAPI.PBD) In PBDList
            Dim NewSR As XenAPI.SR = XenAPI.SR.get_record(Server.Session, PBD.Value.SR)
            ' The reference is copied onto the record because `ShowStorages` uses `SR.opaque_ref`
            ' as the item key and `GenerateJob` writes it as TARGET_SR.
            NewSR.opaque_ref = PBD.Value.SR.opaque_ref
            SRList.Add(New XenAPI.XenRef(Of XenAPI.SR)(PBD.Key), NewSR)

            ' The first PBD seen for a host creates both its SR list and its `ImportHost` entry.
            ' Later PBDs of the same host only append to that list.
            If Not KnownSRItems.ContainsKey(PBD.Value.host.opaque_ref) Then
                KnownSRItems.Add(PBD.Value.host.opaque_ref.ToString, New List(Of XenAPI.SR))

                Dim NewHost As XenAPI.Host = XenAPI.Host.get_record(Server.Session, PBD.Value.host.opaque_ref)

                Dim HItem As New ImportHostItem(NewHost.name_label, PBD.Value.host.opaque_ref, NewHost)
                Dim intIndex As Integer = ImportHost.Items.Add(HItem)
                ' Remembers the index of the host the session is connected to, used for selections
                ' made after the form handle exists.
                If Server.Session.this_host = PBD.Value.host.opaque_ref Then
                    SelectedIndex = intIndex
                End If
                If ImportFirstChoiceOpaque = PBD.Value.host.opaque_ref Then
                    SelectionFirstChoiceIndex = intIndex
                End If
            End If
            KnownSRItems.Item(PBD.Value.host.opaque_ref).Add(NewSR)
        Next
        Try
            ' When the constructor selects a server, the form handle normally does not exist yet,
            ' so the tree node's host is preselected then. Later server changes select the
            ' session's own host instead. An index of -1 leaves the list without a selection, and
            ' any exception from the selection change is ignored.
            If Me.IsHandleCreated = False Then
                ImportHost.SelectedIndex = SelectionFirstChoiceIndex
            Else
                ImportHost.SelectedIndex = SelectedIndex
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Fills `Storages` for one host. The "(Default Storage)" placeholder is added first. Pools are
    ''' scanned for a default SR: the first real reference appends its name label and ends the scan.
    ''' A null reference or a failed lookup removes the placeholder.
    ''' </summary>
    Private Sub ShowStorages(ByVal HostItem As ImportHostItem)
        Dim hIDR As XenAPI.XenRef(Of XenAPI.SR) = Nothing
        Dim hDefSR As XenAPI.SR = Nothing

        Storages.Items.Clear()
        Dim dItem As New fImportVM.StorageItem("(Default Storage)", Nothing)
        dItem.Key = String.Empty
        Storages.Items.Add(dItem)

        ' A Nothing `HostItem`, as when the host selection is cleared, throws here after the
        ' placeholder was already added. The caller swallows the exception.
        Dim strHost As String = XenAPI.Host.get_name_label(Server.Session, HostItem.opaque_ref)
        Dim PoolList As Dictionary(Of XenAPI.XenRef(Of XenAPI.Pool), XenAPI.Pool) = XenAPI.Pool.get_all_records(Server.Session)
        For Each pool As KeyValuePair(Of XenAPI.XenRef(Of XenAPI.Pool), XenAPI.Pool) In PoolList
            Dim _pool As XenAPI.Pool = pool.Value
            hIDR = _pool.default_SR
            Try
                If hIDR.opaque_ref <> "OpaqueRef:NULL" Then
                    hDefSR = XenAPI.SR.get_record(Server.Session, hIDR)
                    dItem.Text &= " - " & hDefSR.name_label
                    Exit For
                Else
                    Storages.Items.Remove(dItem)
                End If
            Catch ex As Exception
                Storages.Items.Remove(dItem)
            End Try
        Next

        ' Only the host's repositories from `KnownSRItems` are listed. ISO and udev types are
        ' skipped, and types not named in the cases get no entry.
        For Each NewSR As XenAPI.SR In KnownSRItems.Item(HostItem.opaque_ref)
            Select Case LCase(NewSR.type)
                Case "udev", "iso"
                    ' CD/DVD-Laufwerke ignorieren
                Case "lvmohba", "lvmoiscsi", "ext", "nfs", "netapp"
                    Dim NewTemplateItem As New fImportVM.StorageItem(NewSR.name_label & " (" & Xen.Backup.DisplayTool.ConvertBytes(NewSR.physical_size) & ")", NewSR)
                    NewTemplateItem.Key = NewSR.opaque_ref
                    Storages.Items.Add(NewTemplateItem)
                    ' If the pool default SR is among this host's repositories, the placeholder
                    ' takes that SR. The space labels, the space check and TARGET_SR then use it;
                    ' otherwise they all see Nothing.
                    If Not hDefSR Is Nothing Then
                        If NewSR.uuid = hDefSR.uuid Then
                            dItem.SR = NewSR
                            dItem.IsDefault = True
                        End If
                    End If
                Case "lvm"
                    ' Plain lvm entries differ only by the host name added to their caption.
                    Dim NewTemplateItem As New fImportVM.StorageItem(NewSR.name_label & " auf " & strHost & " (" & Xen.Backup.DisplayTool.ConvertBytes(NewSR.physical_size) & ")", NewSR)
                    NewTemplateItem.Key = NewSR.opaque_ref
                    Storages.Items.Add(NewTemplateItem)
                    If Not hDefSR Is Nothing Then
                        If NewSR.uuid = hDefSR.uuid Then
                            dItem.SR = NewSR
                            dItem.IsDefault = True
                        End If
                    End If
                Case Else
                    System.Diagnostics.Debug.Print("")
            End Select
        Next
        ' Sorting reorders all entries, including the placeholder, before index 0 is selected. The
        ' selection fires `Storages_SelectedIndexChanged`, which updates the size labels.
        If Storages.Items.Count > 0 Then
            Storages.Sorted = True
            Storages.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. The first-choice host must be set before a server is selected, because
    ''' the selection synchronously logs in and runs `LoadStorages`. All of that happens before
    ''' `_Importer` is assigned, which those steps do not use.
    ''' </summary>
    Public Sub New(ByVal ThisServerNode As XENBrowser.XenServerNode, ByVal Importer As Xen.Restore.XENImporter)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = My.Resources.file_backup

        ImportFirstChoiceOpaque = If(ThisServerNode.Host Is Nothing, String.Empty, ThisServerNode.Host.opaque_ref)


        Dim ServerList As List(Of Xen.Backup.XENServer) = MainApp.XenDataTool.LoadServers
        For i As Integer = 0 To ServerList.Count - 1
            Dim intIndex As Integer = Servers.Items.Add(ServerList(i))
            ' Selects the server whose ID matches the tree node's server. If none matches, the
            ' first server in the list is used instead.
            If ThisServerNode.Server.ID = ServerList(i).ID Then
                Servers.SelectedIndex = intIndex
            End If
        Next
        If Servers.SelectedItem Is Nothing And Servers.Items.Count > 0 Then
            Servers.SelectedItem = Servers.Items(0)
        End If

        _Importer = Importer
        ' Checked by default, so jobs carry CLONE=1 unless the user clears it.
        chkCloneVM.Checked = True

        tOldName.Text = _Importer.OVA.VM.name_label
        tDisplayName.Text = _Importer.OVA.VM.name_label
        tDescription.Text = _Importer.OVA.VM.name_description
        tUUID.Text = _Importer.OVA.VM.uuid
        ' Arbeitsspeicher
        lMemory.Text = Xen.Backup.DisplayTool.ConvertBytes(_Importer.OVA.VM.memory_static_max)
        ' Netzwerkkarten
        lVI.Text = _Importer.OVA.NetworkList.Count
        ' Festplattensumme
        If _Importer.OVA.SRList.Count > 0 Then
            ' The first required-size estimate sums SR virtual allocation from the export.
            Dim lngTotallSize As Long = 0
            For i As Integer = 0 To _Importer.OVA.SRList.Count - 1
                lngTotallSize += _Importer.OVA.SRList(i).virtual_allocation
            Next
            lSR.Text = Xen.Backup.DisplayTool.ConvertBytes(lngTotallSize)
            lSR.Tag = lngTotallSize
        Else
            lSR.Text = "-"
            lSR.Tag = 0
        End If
        ' OS
        If _Importer.OVA.VDIList.Count > 0 Then
            ' When the export lists VDIs, their virtual sizes replace the SR total in both the
            ' label and `lSR.Tag`. For example, disks of 20 GB and 40 GB give 60 GB, the value
            ' `OK_Button_Click` compares against free space.
            Dim lngTotallSize As Long = 0
            For i As Integer = 0 To _Importer.OVA.VDIList.Count - 1
                lngTotallSize += _Importer.OVA.VDIList(i).virtual_size
            Next
            lSR.Text = Xen.Backup.DisplayTool.ConvertBytes(lngTotallSize)
            lSR.Tag = lngTotallSize
            ' HDD's anzeigen
            For i As Integer = 0 To _Importer.OVA.VDIList.Count - 1
                ItemPanelVDI.Items.Add(Xen.Backup.DisplayTool.GetVDIButton(_Importer.OVA.VDIList(i)))
            Next
        End If
        ' Netzwerkkarten anzeigen
        If _Importer.OVA.NetworkList.Count > 0 Then
            For j As Integer = 0 To _Importer.OVA.NetworkList.Count - 1
                For Each VIF As XenAPI.XenRef(Of XenAPI.VIF) In _Importer.OVA.NetworkList(j).VIFs
                    ItemPanelNetwork.Items.Add(Xen.Backup.DisplayTool.GetNetworkButton(_Importer.OVA.NetworkList(j), VIF, _Importer.OVA.VM_guest_metrics, _Importer.OVA))
                Next
            Next
        End If
        ' The start defaults to today's date plus the current time of day, combined in
        ' `GenerateJob`.
        DateTimeInput1.Value = Today.Date
        DateTimeInput2.Value = Now
        ' Storages anzeigen
        For i As Integer = 0 To _Importer.OVA.SRList.Count - 1
            ItemPanel1.Items.Add(Xen.Backup.DisplayTool.GetStorageButton(_Importer.OVA.SRList(i)))
        Next
        ' OS
        If _Importer.OVA.VM_guest_metrics.os_version Is Nothing Then
            lSystem.Text = "(unbekannt)"
        Else
            lSystem.Text = _Importer.OVA.VM_guest_metrics.os_version("name")
        End If
        ' LastShutdown
        Try
            ' A missing "last_shutdown_time" key or an unparsable value raises an exception, and
            ' the catch shows the "never" text instead.
            lLastShutdown.Text = Xen.Backup.DisplayTool.ConvertDateISO8601(_Importer.OVA.VM.other_config("last_shutdown_time"))
        Catch ex As Exception
            lLastShutdown.Text = "(nie)"
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same free-space formula as the OK check. The placeholder with no resolved SR shows
    ''' "not available" in red.
    ''' </summary>
    Private Sub Storages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Storages.SelectedIndexChanged
        If Storages.SelectedItem Is Nothing Then
            lblFullSpace.Text = "nicht verfügbar"
            lblFreeSpace.Text = "nicht verfügbar"
        Else
            Dim SI As fImportVM.StorageItem = CType(Storages.SelectedItem, fImportVM.StorageItem)
            If Not SI.SR Is Nothing Then
                lblFullSpace.Text = Xen.Backup.DisplayTool.ConvertBytes(SI.SR.physical_size)
                lblFullSpace.ForeColor = SystemColors.ControlText

                lblFreeSpace.Text = Xen.Backup.DisplayTool.ConvertBytes(SI.SR.physical_size - SI.SR.virtual_allocation)
                lblFreeSpace.ForeColor = SystemColors.ControlText
            Else
                lblFullSpace.Text = "nicht verfügbar"
                lblFullSpace.ForeColor = Color.Red

                lblFreeSpace.Text = "nicht verfügbar"
                lblFreeSpace.ForeColor = Color.Red
            End If
        End If
    End Sub

    Private Sub Servers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Servers.SelectedIndexChanged
        ' The wait cursor covers login plus the PBD, SR and host lookups in `LoadStorages`, and it
        ' is reset even when an error was shown.
        Cursor.Current = Cursors.WaitCursor

        Try
            If Not Server Is Nothing Then
                ' Login and lookup errors are shown to the user. The dialog stays open with whatever lists
                ' were already loaded.
                If Not Server.LoggedIn Then Server.Login()
                Me.LoadStorages()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Import", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ImportHost_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImportHost.SelectedIndexChanged
        Try
            ' Every exception from `ShowStorages` is ignored, so a failed lookup leaves `Storages`
            ' in whatever state it had reached.
            ShowStorages(CType(ImportHost.SelectedItem, ImportHostItem))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub chkCloneVM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCloneVM.CheckedChanged
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        mnuTools.Show(Cursor.Position)
    End Sub

    ''' <summary>
    ''' Writes the export's base XML to a user-chosen file. The dialog starts in the folder of the
    ''' last saved file, or in the application folder when none is remembered. An existing file is
    ''' deleted before `SaveBaseXML` writes it. The remembered path is updated before writing, so it
    ''' changes even if the save then fails. `Exit Sub` still passes through `Finally`, which
    ''' disposes the dialog.
    ''' </summary>
    Private Sub btnSaveOva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveOva.Click
        Dim ofd As New SaveFileDialog
        Try
            ofd.Filter = "XVA (ova.xml)|ova.xml|Alle Dateien (*.*)|*.*"
            ofd.FilterIndex = 1
            ofd.FileName = "ova.xml"
            If LastSavedOVAFile = String.Empty Then
                ofd.InitialDirectory = Application.StartupPath
            Else
                ofd.FileName = IO.Path.GetFileName(LastSavedOVAFile)
                ofd.InitialDirectory = IO.Path.GetDirectoryName(LastSavedOVAFile)
            End If
            ofd.Title = "ova.xml speichern..."
            ofd.OverwritePrompt = True

            If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
                LastSavedOVAFile = ofd.FileName
                If IO.File.Exists(ofd.FileName) Then IO.File.Delete(ofd.FileName)
                _Importer.OVA.SaveBaseXML(ofd.FileName)
            Else
                Exit Sub
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ova.xml", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ofd.Dispose()
        End Try
    End Sub

    Private Property LastSavedOVAFile() As String
        Get
            ' `Registry.GetValue` returns Nothing when the key itself is missing. VB treats
            ' Nothing as equal to `String.Empty`, so the first use falls back to the application
            ' folder.
            Return CType(My.Computer.Registry.GetValue(m_RegRootCU, "LastSavedOVAFile", String.Empty), String)
        End Get
        Set(ByVal value As String)
            My.Computer.Registry.SetValue(m_RegRootCU, "LastSavedOVAFile", value)
        End Set
    End Property

#End Region
#End Region


End Class
