' Stand-in for the XenServer .NET SDK (namespace XenAPI): the record classes with the fields the project uses,
' and their API calls (each one an XML-RPC call under the xapi method name, session reference first).

Namespace XenAPI

    Public Enum vm_power_state
        Halted
        Paused
        Running
        Suspended
        unknown
    End Enum

    Public Enum task_status_type
        pending
        success
        failure
        cancelling
        cancelled
        unknown
    End Enum

    Public Enum vbd_type
        CD
        Disk
        unknown
    End Enum

    Public Enum vbd_mode
        RO
        RW
        unknown
    End Enum

    ''' <summary>
    ''' Holds only some of the SDK's vdi_type values; ephemeral, crashdump, ha_statefile and
    ''' metadata, among others, are absent.
    ''' </summary>
    Public Enum vdi_type
        system
        user
        suspend
        unknown
    End Enum

    ''' <summary>
    ''' Holds only destroy and unknown, whereas the SDK's vdi_operations also lists clone, copy,
    ''' resize, snapshot, forget and others.
    ''' </summary>
    Public Enum vdi_operations
        destroy
        unknown
    End Enum

    ''' <summary>
    ''' Lists only some of the SDK's vm_operations values; clean_shutdown, hard_shutdown,
    ''' clean_reboot, hard_reboot and migrate_send, among others, are absent.
    ''' </summary>
    Public Enum vm_operations
        start
        copy
        provision
        snapshot
        snapshot_with_quiesce
        clone
        start_on
        suspend
        power_state_reset
        send_trigger
        unpause
        pause
        [resume]
        unknown
    End Enum

    Public Enum vif_operations
        attach
        plug
        unplug
        unknown
    End Enum

    Public Class VM
        Inherits XenObject(Of VM)
        Public uuid, name_label, name_description, PCI_bus, PV_args, PV_bootloader, PV_bootloader_args, PV_kernel, PV_legacy_args, PV_ramdisk As String
        Public allowed_operations As List(Of vm_operations)
        Public power_state As vm_power_state
        Public is_a_template, is_a_snapshot, is_control_domain, is_snapshot_from_vmpp As Boolean
        Public domid, memory_overhead, memory_target, memory_static_max, memory_dynamic_max, memory_dynamic_min, memory_static_min, VCPUs_max, VCPUs_at_startup As Long
        Public other_config, platform, VCPUs_params As Dictionary(Of String, String)
        Public resident_on As XenRef(Of Host)
        Public metrics As XenRef(Of VM_metrics)
        Public guest_metrics As XenRef(Of VM_guest_metrics)
        Public VBDs As List(Of XenRef(Of VBD))
        Public snapshot_time As Date

        Public Sub New()
        End Sub

        Public Sub New(table As Hashtable)
            Fill(Me, table)
        End Sub

        Public Shared Function get_all_records(s As Session) As Dictionary(Of XenRef(Of VM), VM)
            Return [Get](Of Dictionary(Of XenRef(Of VM), VM))(s, "VM.get_all_records")
        End Function

        Public Shared Function get_record(s As Session, _vm As String) As VM
            Return Record(Of VM)(s, "VM.get_record", _vm)
        End Function

        Public Shared Function get_by_uuid(s As Session, _uuid As String) As XenRef(Of VM)
            Return [Get](Of XenRef(Of VM))(s, "VM.get_by_uuid", _uuid)
        End Function

        Public Shared Function get_uuid(s As Session, _vm As String) As String
            Return [Get](Of String)(s, "VM.get_uuid", _vm)
        End Function

        Public Shared Function get_name_label(s As Session, _vm As String) As String
            Return [Get](Of String)(s, "VM.get_name_label", _vm)
        End Function

        Public Shared Function get_name_description(s As Session, _vm As String) As String
            Return [Get](Of String)(s, "VM.get_name_description", _vm)
        End Function

        Public Shared Function get_power_state(s As Session, _vm As String) As vm_power_state
            Return [Get](Of vm_power_state)(s, "VM.get_power_state", _vm)
        End Function

        Public Shared Function get_memory_static_max(s As Session, _vm As String) As Long
            Return [Get](Of Long)(s, "VM.get_memory_static_max", _vm)
        End Function

        Public Shared Function get_VBDs(s As Session, _vm As String) As List(Of XenRef(Of VBD))
            Return [Get](Of List(Of XenRef(Of VBD)))(s, "VM.get_VBDs", _vm)
        End Function

        Public Shared Function get_VIFs(s As Session, _vm As String) As List(Of XenRef(Of VIF))
            Return [Get](Of List(Of XenRef(Of VIF)))(s, "VM.get_VIFs", _vm)
        End Function

        Public Shared Function get_snapshots(s As Session, _vm As String) As List(Of XenRef(Of VM))
            Return [Get](Of List(Of XenRef(Of VM)))(s, "VM.get_snapshots", _vm)
        End Function

        Public Shared Function get_guest_metrics(s As Session, _vm As String) As XenRef(Of VM_guest_metrics)
            Return [Get](Of XenRef(Of VM_guest_metrics))(s, "VM.get_guest_metrics", _vm)
        End Function

        Public Shared Function get_bios_strings(s As Session, _vm As String) As Dictionary(Of String, String)
            Return [Get](Of Dictionary(Of String, String))(s, "VM.get_bios_strings", _vm)
        End Function

        Public Shared Sub set_name_label(s As Session, _vm As String, _label As String)
            [Call](s, "VM.set_name_label", _vm, _label)
        End Sub

        Public Shared Sub set_name_description(s As Session, _vm As String, _description As String)
            [Call](s, "VM.set_name_description", _vm, _description)
        End Sub

        Public Shared Sub set_PCI_bus(s As Session, _vm As String, _pci_bus As String)
            [Call](s, "VM.set_PCI_bus", _vm, _pci_bus)
        End Sub

        Public Shared Sub set_is_a_template(s As Session, _vm As String, _is_a_template As Boolean)
            [Call](s, "VM.set_is_a_template", _vm, _is_a_template)
        End Sub

        Public Shared Sub add_tags(s As Session, _vm As String, _value As String)
            [Call](s, "VM.add_tags", _vm, _value)
        End Sub

        Public Shared Function snapshot(s As Session, _vm As String, _new_name As String) As XenRef(Of VM)
            Return [Get](Of XenRef(Of VM))(s, "VM.snapshot", _vm, _new_name)
        End Function

        Public Shared Function create(s As Session, _record As VM) As XenRef(Of VM)
            Return [Get](Of XenRef(Of VM))(s, "VM.create", ToStruct(_record))
        End Function

        Public Shared Sub destroy(s As Session, _vm As String)
            [Call](s, "VM.destroy", _vm)
        End Sub

        Public Shared Sub copy_bios_strings(s As Session, _vm As String, _host As String)
            [Call](s, "VM.copy_bios_strings", _vm, _host)
        End Sub

        Public Shared Sub power_state_reset(s As Session, _vm As String)
            [Call](s, "VM.power_state_reset", _vm)
        End Sub

        Public Shared Sub clean_reboot(s As Session, _vm As String)
            [Call](s, "VM.clean_reboot", _vm)
        End Sub

        Public Shared Sub suspend(s As Session, _vm As String)
            [Call](s, "VM.suspend", _vm)
        End Sub

        Public Shared Function async_start(s As Session, _vm As String, _start_paused As Boolean, _force As Boolean) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "Async.VM.start", _vm, _start_paused, _force)
        End Function

        Public Shared Function async_start_on(s As Session, _vm As String, _host As String, _start_paused As Boolean, _force As Boolean) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "Async.VM.start_on", _vm, _host, _start_paused, _force)
        End Function

        Public Shared Function async_resume(s As Session, _vm As String, _start_paused As Boolean, _force As Boolean) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "Async.VM.resume", _vm, _start_paused, _force)
        End Function

        Public Shared Function async_pause(s As Session, _vm As String) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "Async.VM.pause", _vm)
        End Function

        Public Shared Function async_unpause(s As Session, _vm As String) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "Async.VM.unpause", _vm)
        End Function

        Public Shared Function async_clean_shutdown(s As Session, _vm As String) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "Async.VM.clean_shutdown", _vm)
        End Function

        Public Shared Function async_hard_shutdown(s As Session, _vm As String) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "Async.VM.hard_shutdown", _vm)
        End Function

        Public Shared Function async_destroy(s As Session, _vm As String) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "Async.VM.destroy", _vm)
        End Function
    End Class

    ''' <summary>
    ''' Has no fields and no calls here, so it serves only as a type argument for XenRef, whereas
    ''' the SDK's VM_metrics carries fields such as memory_actual and VCPUs_number.
    ''' </summary>
    Public Class VM_metrics
        Inherits XenObject(Of VM_metrics)
    End Class

    ''' <summary>
    ''' Empty here as well, whereas the SDK's VIF_metrics holds fields such as io_read_kbs and
    ''' io_write_kbs.
    ''' </summary>
    Public Class VIF_metrics
        Inherits XenObject(Of VIF_metrics)
    End Class

    Public Class VM_guest_metrics
        Inherits XenObject(Of VM_guest_metrics)
        Public os_version, networks, memory, disks As Dictionary(Of String, String)

        Public Sub New()
        End Sub

        Public Sub New(table As Hashtable)
            Fill(Me, table)
        End Sub

        Public Shared Function get_record(s As Session, _vm_guest_metrics As String) As VM_guest_metrics
            Return Record(Of VM_guest_metrics)(s, "VM_guest_metrics.get_record", _vm_guest_metrics)
        End Function
    End Class

    Public Class Host
        Inherits XenObject(Of Host)
        Public uuid, name_label, name_description, address As String
        Public enabled As Boolean
        Public software_version As Dictionary(Of String, String)

        Public Shared Function get_all_records(s As Session) As Dictionary(Of XenRef(Of Host), Host)
            Return [Get](Of Dictionary(Of XenRef(Of Host), Host))(s, "host.get_all_records")
        End Function

        Public Shared Function get_record(s As Session, _host As String) As Host
            Return Record(Of Host)(s, "host.get_record", _host)
        End Function

        Public Shared Function get_name_label(s As Session, _host As String) As String
            Return [Get](Of String)(s, "host.get_name_label", _host)
        End Function

        Public Shared Function get_uuid(s As Session, _host As String) As String
            Return [Get](Of String)(s, "host.get_uuid", _host)
        End Function

        Public Shared Function get_resident_VMs(s As Session, _host As String) As List(Of XenRef(Of VM))
            Return [Get](Of List(Of XenRef(Of VM)))(s, "host.get_resident_VMs", _host)
        End Function

        Public Shared Sub set_name_label(s As Session, _host As String, _label As String)
            [Call](s, "host.set_name_label", _host, _label)
        End Sub

        Public Shared Sub set_name_description(s As Session, _host As String, _description As String)
            [Call](s, "host.set_name_description", _host, _description)
        End Sub

        Public Shared Sub evacuate(s As Session, _host As String)
            [Call](s, "host.evacuate", _host)
        End Sub

        Public Shared Sub destroy(s As Session, _host As String)
            [Call](s, "host.destroy", _host)
        End Sub

        Public Shared Function async_reboot(s As Session, _host As String) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "Async.host.reboot", _host)
        End Function

        Public Shared Function call_plugin(s As Session, _host As String, _plugin As String, _fn As String, _args As Dictionary(Of String, String)) As String
            Return [Get](Of String)(s, "host.call_plugin", _host, _plugin, _fn, _args)
        End Function
    End Class

    Public Class Pool
        Inherits XenObject(Of Pool)
        Public uuid, name_label, name_description As String
        Public master As XenRef(Of Host)
        Public default_SR As XenRef(Of SR)

        Public Shared Function get_all_records(s As Session) As Dictionary(Of XenRef(Of Pool), Pool)
            Return [Get](Of Dictionary(Of XenRef(Of Pool), Pool))(s, "pool.get_all_records")
        End Function

        Public Shared Function get_record(s As Session, _pool As String) As Pool
            Return Record(Of Pool)(s, "pool.get_record", _pool)
        End Function

        Public Shared Sub set_name_label(s As Session, _pool As String, _label As String)
            [Call](s, "pool.set_name_label", _pool, _label)
        End Sub

        Public Shared Sub set_name_description(s As Session, _pool As String, _description As String)
            [Call](s, "pool.set_name_description", _pool, _description)
        End Sub
    End Class

    Public Class SR
        Inherits XenObject(Of SR)
        Public uuid, name_label, name_description, type As String
        Public physical_size, physical_utilisation, virtual_allocation As Long
        Public [shared] As Boolean
        Public PBDs As List(Of XenRef(Of PBD))
        Public VDIs As List(Of XenRef(Of VDI))

        ''' <summary>
        ''' SR declares only this Hashtable constructor, so unlike the SDK's SR it has no
        ''' parameterless constructor and cannot be created empty.
        ''' </summary>
        Public Sub New(table As Hashtable)
            Fill(Me, table)
        End Sub

        Public Shared Function get_all_records(s As Session) As Dictionary(Of XenRef(Of SR), SR)
            Return [Get](Of Dictionary(Of XenRef(Of SR), SR))(s, "SR.get_all_records")
        End Function

        Public Shared Function get_record(s As Session, _sr As String) As SR
            Return Record(Of SR)(s, "SR.get_record", _sr)
        End Function

        Public Shared Function get_VDIs(s As Session, _sr As String) As List(Of XenRef(Of VDI))
            Return [Get](Of List(Of XenRef(Of VDI)))(s, "SR.get_VDIs", _sr)
        End Function

        Public Shared Sub forget(s As Session, _sr As String)
            [Call](s, "SR.forget", _sr)
        End Sub

        Public Shared Sub destroy(s As Session, _sr As String)
            [Call](s, "SR.destroy", _sr)
        End Sub
    End Class

    Public Class VDI
        Inherits XenObject(Of VDI)
        Public name_label, name_description, location As String
        Public virtual_size As Long
        Public type As vdi_type
        Public sharable As Boolean
        Public SR As XenRef(Of SR)
        Public VBDs As List(Of XenRef(Of VBD))
        Public allowed_operations As List(Of vdi_operations)

        ''' <summary>
        ''' VDI likewise has only the Hashtable constructor, whereas the SDK's VDI also has a
        ''' parameterless one.
        ''' </summary>
        Public Sub New(table As Hashtable)
            Fill(Me, table)
        End Sub

        Public Shared Function get_record(s As Session, _vdi As String) As VDI
            Return Record(Of VDI)(s, "VDI.get_record", _vdi)
        End Function

        Public Shared Function get_SR(s As Session, _vdi As String) As XenRef(Of SR)
            Return [Get](Of XenRef(Of SR))(s, "VDI.get_SR", _vdi)
        End Function

        Public Shared Function get_VBDs(s As Session, _vdi As String) As List(Of XenRef(Of VBD))
            Return [Get](Of List(Of XenRef(Of VBD)))(s, "VDI.get_VBDs", _vdi)
        End Function

        Public Shared Function get_virtual_size(s As Session, _vdi As String) As Long
            Return [Get](Of Long)(s, "VDI.get_virtual_size", _vdi)
        End Function

        Public Shared Sub set_name_description(s As Session, _vdi As String, _description As String)
            [Call](s, "VDI.set_name_description", _vdi, _description)
        End Sub

        Public Shared Sub add_tags(s As Session, _vdi As String, _value As String)
            [Call](s, "VDI.add_tags", _vdi, _value)
        End Sub

        Public Shared Sub destroy(s As Session, _vdi As String)
            [Call](s, "VDI.destroy", _vdi)
        End Sub

        Public Shared Function async_copy(s As Session, _vdi As String, _sr As String) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "Async.VDI.copy", _vdi, _sr)
        End Function
    End Class

    Public Class VBD
        Inherits XenObject(Of VBD)
        Public device, userdevice As String
        Public bootable As Boolean
        Public mode As vbd_mode
        Public type As vbd_type
        Public VDI As XenRef(Of VDI)
        Public VM As XenRef(Of VM)

        Public Sub New()
        End Sub

        Public Sub New(table As Hashtable)
            Fill(Me, table)
        End Sub

        Public Shared Function get_record(s As Session, _vbd As String) As VBD
            Return Record(Of VBD)(s, "VBD.get_record", _vbd)
        End Function

        Public Shared Function get_type(s As Session, _vbd As String) As vbd_type
            Return [Get](Of vbd_type)(s, "VBD.get_type", _vbd)
        End Function

        Public Shared Function get_VDI(s As Session, _vbd As String) As XenRef(Of VDI)
            Return [Get](Of XenRef(Of VDI))(s, "VBD.get_VDI", _vbd)
        End Function

        Public Shared Function get_VM(s As Session, _vbd As String) As XenRef(Of VM)
            Return [Get](Of XenRef(Of VM))(s, "VBD.get_VM", _vbd)
        End Function

        Public Shared Function create(s As Session, _record As VBD) As XenRef(Of VBD)
            Return [Get](Of XenRef(Of VBD))(s, "VBD.create", ToStruct(_record))
        End Function
    End Class

    Public Class VIF
        Inherits XenObject(Of VIF)
        Public uuid, device, MAC, qos_algorithm_type As String
        Public allowed_operations As List(Of vif_operations)
        Public currently_attached, MAC_autogenerated As Boolean
        Public MTU, status_code As Long
        Public metrics As XenRef(Of VIF_metrics)
        Public other_config, qos_algorithm_params, runtime_properties As Dictionary(Of String, String)

        Public Sub New()
        End Sub

        Public Sub New(table As Hashtable)
            Fill(Me, table)
        End Sub

        Public Shared Function get_record(s As Session, _vif As String) As VIF
            Return Record(Of VIF)(s, "VIF.get_record", _vif)
        End Function
    End Class

    Public Class Network
        Inherits XenObject(Of Network)
        Public name_label, name_description, bridge As String
        Public VIFs As List(Of XenRef(Of VIF))

        ''' <summary>
        ''' Network has only the Hashtable constructor and no API calls, whereas the SDK's Network
        ''' also has a parameterless constructor and static calls such as get_all_records.
        ''' </summary>
        Public Sub New(table As Hashtable)
            Fill(Me, table)
        End Sub
    End Class

    Public Class PIF
        Inherits XenObject(Of PIF)
        Public device, IP, netmask, gateway As String
        Public physical, management As Boolean
        Public host As XenRef(Of Host)

        Public Shared Function get_all_records(s As Session) As Dictionary(Of XenRef(Of PIF), PIF)
            Return [Get](Of Dictionary(Of XenRef(Of PIF), PIF))(s, "PIF.get_all_records")
        End Function
    End Class

    Public Class PBD
        Inherits XenObject(Of PBD)
        Public uuid As String
        Public host As XenRef(Of Host)
        Public SR As XenRef(Of SR)
        Public device_config, other_config As Dictionary(Of String, String)
        Public currently_attached As Boolean

        Public Shared Function get_all(s As Session) As List(Of XenRef(Of PBD))
            Return [Get](Of List(Of XenRef(Of PBD)))(s, "PBD.get_all")
        End Function

        Public Shared Function get_all_records(s As Session) As Dictionary(Of XenRef(Of PBD), PBD)
            Return [Get](Of Dictionary(Of XenRef(Of PBD), PBD))(s, "PBD.get_all_records")
        End Function

        Public Shared Function get_record(s As Session, _pbd As String) As PBD
            Return Record(Of PBD)(s, "PBD.get_record", _pbd)
        End Function

        Public Shared Function get_SR(s As Session, _pbd As String) As XenRef(Of SR)
            Return [Get](Of XenRef(Of SR))(s, "PBD.get_SR", _pbd)
        End Function
    End Class

    Public Class SM
        Inherits XenObject(Of SM)
        Public name_label, vendor, copyright, version, driver_filename As String

        Public Shared Function get_all_records(s As Session) As Dictionary(Of XenRef(Of SM), SM)
            Return [Get](Of Dictionary(Of XenRef(Of SM), SM))(s, "SM.get_all_records")
        End Function
    End Class

    Public Class Task
        Inherits XenObject(Of Task)
        Public name_label, name_description, result As String
        Public status As task_status_type
        Public progress As Double
        Public finished As Date
        Public error_info As String()
        Public resident_on As XenRef(Of Host)

        Public Shared Function create(s As Session, _label As String, _description As String) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "task.create", _label, _description)
        End Function

        Public Shared Function get_all_records(s As Session) As Dictionary(Of XenRef(Of Task), Task)
            Return [Get](Of Dictionary(Of XenRef(Of Task), Task))(s, "task.get_all_records")
        End Function

        Public Shared Function get_record(s As Session, _task As String) As Task
            Return Record(Of Task)(s, "task.get_record", _task)
        End Function

        Public Shared Function get_status(s As Session, _task As String) As task_status_type
            Return [Get](Of task_status_type)(s, "task.get_status", _task)
        End Function

        Public Shared Function get_progress(s As Session, _task As String) As Double
            Return [Get](Of Double)(s, "task.get_progress", _task)
        End Function

        Public Shared Function get_error_info(s As Session, _task As String) As String()
            Return [Get](Of String())(s, "task.get_error_info", _task)
        End Function

        Public Shared Sub cancel(s As Session, _task As String)
            [Call](s, "task.cancel", _task)
        End Sub

        Public Shared Function async_cancel(s As Session, _task As String) As XenRef(Of Task)
            Return [Get](Of XenRef(Of Task))(s, "Async.task.cancel", _task)
        End Function

        Public Shared Sub destroy(s As Session, _task As String)
            [Call](s, "task.destroy", _task)
        End Sub
    End Class

End Namespace
