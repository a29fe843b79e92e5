' Models the virtual machines on one Xen server and keeps them in a list ordered by display name.
' XENMachines makes one get_all_records call, drops snapshots, the control domain, disk-less VMs
' and, optionally, built-in templates, and wraps each remaining record in a XENMachine whose
' cached fields RefreshData fills. Each machine reaches the API through its owning XENServer's
' session, and its identity properties prefer the attached record over the cached copies.
Imports System.IO

Namespace Xen.Backup
    Public Class XENMachine
        Implements IComparable
        Private m_ServerInfo As XENServer = Nothing
#Region "Private Var"
        Private m_UUID As String
        Private m_DisplayName As String
        Private m_Description As String
        Private m_PowerState As XenAPI.vm_power_state
        Private m_DiskSize As Long
        Private m_MemorySize As Long
#End Region
        Private ReadOnly Property Session() As XenAPI.Session
            Get
                Return m_ServerInfo.Session
            End Get
        End Property
        Private _MachineRef As XenAPI.XenRef(Of XenAPI.VM) = Nothing

        Public ReadOnly Property MachineRef() As XenAPI.XenRef(Of XenAPI.VM)
            Get
                Return _MachineRef
            End Get
        End Property
        ''' <summary>
        ''' Reads the cached m_DisplayName, which only RefreshData sets, rather than DisplayName,
        ''' and replaces each character that file names may not contain with an underscore, so a VM
        ''' named db/prod gives the folder db_prod.
        ''' </summary>
        Public ReadOnly Property GetFolderName() As String
            Get
                Dim lReturn As String = String.Empty
                Dim lC As Char

                lReturn = Me.m_DisplayName
                For Each lC In Path.GetInvalidFileNameChars()
                    lReturn = lReturn.Replace(lC.ToString, "_")
                Next
                Return lReturn
            End Get
        End Property
        Private _MachineInfo As XenAPI.VM = Nothing
        Public Property MachineInfo() As XenAPI.VM
            Get
                Return _MachineInfo
            End Get
            Set(ByVal value As XenAPI.VM)
                _MachineInfo = value
            End Set
        End Property
        Public ReadOnly Property Server() As XENServer
            Get
                Return Me.m_ServerInfo
            End Get
        End Property
        Public ReadOnly Property UUID() As String
            Get
                If MachineInfo Is Nothing Then
                    Return m_UUID
                Else
                    Return MachineInfo.uuid
                End If
            End Get

        End Property

        Public ReadOnly Property DisplayName() As String
            Get
                If MachineInfo Is Nothing Then
                    Return m_DisplayName
                Else
                    Return MachineInfo.name_label
                End If

            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                If MachineInfo Is Nothing Then
                    Return m_Description
                Else
                    Return MachineInfo.name_description
                End If

            End Get
        End Property
        Public ReadOnly Property PowerState() As XenAPI.vm_power_state
            Get
                If MachineInfo Is Nothing Then
                    Return m_PowerState
                Else
                    Return MachineInfo.power_state
                End If
            End Get
        End Property
        Public ReadOnly Property DiskSize() As Long
            Get
                If m_DiskSize <= 0 Then
                    m_DiskSize = 0
                    Return m_DiskSize
                End If

            End Get
        End Property
        Public ReadOnly Property MemorySize() As Long
            Get

                Return m_MemorySize
            End Get
        End Property
        Public Sub New(ByVal ServerInfo As XENServer, ByVal MachineUUID As String, ByVal ChosenRef As XenAPI.XenRef(Of XenAPI.VM))
            m_ServerInfo = ServerInfo

            m_UUID = MachineUUID
            _MachineRef = ChosenRef

        End Sub
        ''' <summary>
        ''' Orders by DisplayName using VB's string operators, so the order follows the project's
        ''' Option Compare setting; anything that is not a XENMachine, Nothing included, throws
        ''' ArgumentException.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

            If Not TypeOf obj Is XENMachine Then
                Throw New ArgumentException
            End If
            Dim Compare As XENMachine = CType(obj, XENMachine)

            ' Display_name has name of the machine
            If Me.DisplayName < Compare.DisplayName Then
                Return -1
            ElseIf Me.DisplayName > Compare.DisplayName Then
                Return 1
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Reloads the record from the server only when none is attached, when FullLoad is set, or
        ''' when the attached record has no opaque_ref, then copies the name, description, power
        ''' state and memory into the cached fields. Without a session it returns False and makes no
        ''' server call. On any API or other failure it returns False, unless RaiseError asks for
        ''' the exception to be rethrown.
        ''' </summary>
        Public Function RefreshData(ByVal FullLoad As Boolean, Optional ByVal RaiseError As Boolean = False) As Boolean
            Dim lResult As Boolean = False
            Dim lvDiskSize As Long
            Dim lvMemSize As Long
            Dim lMachineInfo As XenAPI.VM
            Dim lRef As XenAPI.XenRef(Of XenAPI.VM)

            Try
                If Me.Session IsNot Nothing Then

                    If MachineInfo Is Nothing Then
                        lRef = XenAPI.VM.get_by_uuid(Me.Session, Me.UUID)
                        lMachineInfo = XenAPI.VM.get_record(Me.Session, lRef)
                        ' Stamping the reference's opaque_ref onto the record is what lets a later
                        ' call with FullLoad False reuse it instead of fetching it again.
                        lMachineInfo.opaque_ref = lRef.opaque_ref
                        MachineInfo = lMachineInfo
                    Else
                        ' Or evaluates both sides, and VB's = treats a Nothing string as equal to
                        ' String.Empty, so a record whose opaque_ref is Nothing is refetched as
                        ' well.
                        If FullLoad Or MachineInfo.opaque_ref = String.Empty Then
                            lRef = XenAPI.VM.get_by_uuid(Me.Session, Me.UUID)
                            lMachineInfo = XenAPI.VM.get_record(Me.Session, lRef)
                            lMachineInfo.opaque_ref = lRef.opaque_ref
                            MachineInfo = lMachineInfo
                        Else
                            lMachineInfo = MachineInfo
                        End If
                    End If
                    lvMemSize = lMachineInfo.memory_static_max
                    m_DisplayName = lMachineInfo.name_label
                    m_Description = lMachineInfo.name_description
                    m_PowerState = lMachineInfo.power_state
                    m_DiskSize = lvDiskSize
                    m_MemorySize = lvMemSize
                    lResult = True
                End If

            Catch ex2 As XenAPI.Failure
                lResult = False
                If RaiseError Then Throw ex2
            Catch lex As Exception
                lResult = False
                If RaiseError Then Throw lex
            End Try

            Return lResult
        End Function
        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    ''' <summary>
    ''' Sorted collection of one server's VMs, filled once from the server when it is constructed.
    ''' </summary>
    Public Class XENMachines
        Inherits CollectionBase
        Private _ServerInfo As XENServer
#Region "Constructor"
        Public Sub New(ByVal Server As XENServer, ByVal AddTemplates As Boolean)
            _ServerInfo = Server
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            LoadServers(Server.Session, AddTemplates)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Sub
#End Region
        ''' <summary>
        ''' Walks every VM record returned by a single call, keeping each record's key as the
        ''' machine's reference; skipped records are only written to the debug output.
        ''' </summary>
        Private Sub LoadServers(ByVal Session As XenAPI.Session, ByVal AddTemplates As Boolean)
            Dim lRef As XenAPI.XenRef(Of XenAPI.VM) = Nothing

            For Each kp_vm As KeyValuePair(Of XenAPI.XenRef(Of XenAPI.VM), XenAPI.VM) In XenAPI.VM.get_all_records(Session)
                Dim lTotalGB As Long = 0
                Dim lMemory As Long = 0

                Dim vm_record As XenAPI.VM = kp_vm.Value


                ' don't include snapshot vm or any template
                If vm_record.is_a_snapshot OrElse vm_record.is_control_domain _
                OrElse (vm_record.VBDs.Count <= 0) Then
                    System.Diagnostics.Debug.Print(vm_record.name_label)
                Else

                    lRef = kp_vm.Key
                    ' AddTemplates filters only built-in templates, which carry a default_template
                    ' key in other_config; a template without that key is always added.
                    If vm_record.is_a_template AndAlso vm_record.other_config.ContainsKey("default_template") AndAlso Not AddTemplates Then
                        System.Diagnostics.Debug.Print(vm_record.other_config.ToString)
                    Else
                        Dim lInfo As XenAPI.VM = vm_record
                        Dim lMachine As New XENMachine(_ServerInfo, lInfo.uuid, lRef)
                        ' Attaching the fetched record first lets RefreshData(False) fill the
                        ' cached fields from it without another server call, unless its opaque_ref
                        ' is empty. The result of RefreshData is ignored, so a failed refresh
                        ' still adds the machine.
                        lMachine.MachineInfo = vm_record
                        lMachine.RefreshData(False)
                        Me.Add(lMachine)
                    End If
                End If

            Next

        End Sub

        ''' <summary>
        ''' Every add re-sorts the whole list, so the index returned is where the item was appended,
        ''' which can differ from where it sits after sorting.
        ''' </summary>
        Public Function Add(ByVal value As XENMachine) As Integer
            Dim l As Integer
            l = Me.List.Add(value)
            Sort()
            Return l
        End Function

        Default Public Property Item(ByVal index As Integer) As XENMachine
            Get
                Return CType(Me.List(index), XENMachine)
            End Get
            Set(ByVal value As XENMachine)
                List(index) = value
            End Set
        End Property
        ''' <summary>
        ''' Copies the items out, sorts them through XENMachine.CompareTo, then refills the list
        ''' with List.Add rather than Add, which would call Sort again. An empty collection gives a
        ''' zero-length array and stays empty, and Array.Sort may reorder machines that have equal
        ''' names.
        ''' </summary>
        Public Sub Sort()
            Dim ch As ICollection = Me

            Dim chars(Me.Count - 1) As XENMachine
            Dim ci As XENMachine
            ch.CopyTo(chars, 0)
            System.Array.Sort(chars)
            Me.Clear()
            For Each ci In chars
                Me.List.Add(ci)
            Next

        End Sub
    End Class
End Namespace
