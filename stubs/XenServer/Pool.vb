' Stand-in for a XenServer pool (the xapi toolstack): its database of records, sessions, tasks,
' events and the XML-RPC methods that the XenAPI stand-in and the project's raw client call.
' Rows keep xapi's state.db text: booleans true/false, dates yyyyMMddTHH:mm:ssZ, sets ('a' 'b'),
' maps (('k' 'v')); records go out as xapi sends them (int64 as strings, refs OpaqueRef:<guid>).

Public Class XenError
    Inherits Exception
    Public Info As String()
    Sub New(ParamArray info As String())
        MyBase.New(Join(info, " "))
        Me.Info = info
    End Sub
End Class

Public Module Pool
    Public Const NULL As String = "OpaqueRef:NULL"
    Public Db As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))(StringComparer.OrdinalIgnoreCase)
    Public DbFile As String, User As String = "root", Password As String = "xenroot", Port As Integer
    Private Manifest As XmlNode, Dirty As Boolean
    ' Set fields xapi derives from the other end of a relation; computed, never stored.
    Private ReadOnly Derived As String() = Split("VM.VBDs=VBD.VM VM.VIFs=VIF.VM VM.snapshots=VM.snapshot_of VDI.VBDs=VBD.VDI VDI.snapshots=VDI.snapshot_of SR.VDIs=VDI.SR SR.PBDs=PBD.SR host.PBDs=PBD.host host.PIFs=PIF.host host.resident_VMs=VM.resident_on network.PIFs=PIF.network network.VIFs=VIF.network")
    Private Const Maps As String = " other_config software_version bios_strings networks os_version memory disks device_config platform VCPUs_params sm_config xenstore_data "
    Private Const PowerOps As String = " start:halted>running start_on:halted>running resume:suspended>running unpause:paused>running pause:running>paused suspend:running>suspended clean_shutdown:running>halted hard_shutdown:running,paused,suspended>halted clean_reboot:running>running power_state_reset:halted,running,paused,suspended>halted"

    Private Class Ev
        Public Id As Long, Cls, Op, Ref As String, Snap As Hashtable
    End Class
    Private Class Reg
        Public Classes As New List(Of String), Last As Long
    End Class
    Private Events As New List(Of Ev), EvId As Long, Regs As New Dictionary(Of String, Reg)

    Sub Load()
        Dim x As New XmlDocument()
        x.Load(DbFile)
        Manifest = x.SelectSingleNode("/database/manifest")
        For Each t As XmlElement In x.SelectNodes("/database/table")
            For Each r As XmlElement In t.SelectNodes("row")
                Dim d As New Dictionary(Of String, String)
                For Each at As XmlAttribute In r.Attributes
                    If at.Name <> "ref" Then d(at.Name.Replace("__", "_")) = at.Value
                Next
                Table(t.GetAttribute("name"))(r.GetAttribute("ref")) = d
            Next
        Next
        For Each h In Table("host")
            h.Value("address") = If(h.Key = Master(), "127.0.0.1:", "127.0.0.2:") & Port
        Next
    End Sub

    ' The database as xapi's /pool/xmldbdump gives it (tasks and sessions live in memory only).
    Function Dump() As String
        Dim sb As New StringBuilder()
        Using w As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings With {.OmitXmlDeclaration = True, .Indent = True})
            w.WriteStartElement("database")
            If Manifest IsNot Nothing Then Manifest.WriteTo(w)
            For Each t In Db
                If t.Key = "task" OrElse t.Key = "session" Then Continue For
                w.WriteStartElement("table")
                w.WriteAttributeString("name", t.Key)
                For Each r In t.Value
                    w.WriteStartElement("row")
                    w.WriteAttributeString("ref", r.Key)
                    For Each f In r.Value
                        w.WriteAttributeString(Regex.Replace(f.Key, "^(name|memory|PV)_", "$1__"), f.Value)
                    Next
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        End Using
        Return sb.ToString()
    End Function

    Sub Save()
        SyncLock Db
            If Dirty Then File.WriteAllText(DbFile, Dump())
            Dirty = False
        End SyncLock
    End Sub

    Function Table(cls As String) As Dictionary(Of String, Dictionary(Of String, String))
        If Not Db.ContainsKey(cls) Then Db(cls) = New Dictionary(Of String, Dictionary(Of String, String))
        Return Db(cls)
    End Function

    Function Row(cls As String, ref As String) As Dictionary(Of String, String)
        If ref Is Nothing OrElse Not Table(cls).ContainsKey(ref) Then Throw New XenError("HANDLE_INVALID", cls, ref)
        Return Table(cls)(ref)
    End Function

    Function Refs(cls As String, f As String, v As String) As List(Of String)
        Return (From kv In Table(cls) Where kv.Value.ContainsKey(f) AndAlso kv.Value(f) = v Select kv.Key).ToList()
    End Function

    Function ByUuid(cls As String, uuid As String) As String
        Return Refs(cls, "uuid", uuid).FirstOrDefault()
    End Function

    Function Master() As String
        Return Table("pool").Values.First()("master")
    End Function

    Function Stamp(d As Date) As String
        Return d.ToString("yyyyMMdd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture)
    End Function

    ' Records every change as an event and wakes the waiting event.next calls.
    Sub Changed(cls As String, ref As String, op As String, Optional snap As Hashtable = Nothing)
        EvId += 1
        Events.Add(New Ev With {.Id = EvId, .Cls = LCase(cls), .Op = op, .Ref = ref, .Snap = If(snap, Rec(cls, ref))})
        If Events.Count > 1000 Then Events.RemoveRange(0, 500)
        If cls <> "task" AndAlso cls <> "session" Then Dirty = True
        Monitor.PulseAll(Db)
    End Sub

    Function Add(cls As String, r As Dictionary(Of String, String), Optional ref As String = Nothing) As String
        ref = If(ref, "OpaqueRef:" & Guid.NewGuid().ToString())
        r("uuid") = Guid.NewGuid().ToString()
        Table(cls)(ref) = r
        Changed(cls, ref, "add")
        Return ref
    End Function

    Sub SetF(cls As String, ref As String, f As String, v As String)
        Row(cls, ref)(f) = v
        Changed(cls, ref, "mod")
    End Sub

    Sub Del(cls As String, ref As String)
        Dim s As Hashtable = Rec(cls, ref)
        Table(cls).Remove(ref)
        Changed(cls, ref, "del", s)
    End Sub

    Function Items(s As String) As List(Of String)
        Dim l As New List(Of String), sb As StringBuilder = Nothing, i As Integer
        While i < s.Length
            If sb Is Nothing Then
                If s(i) = "'"c Then sb = New StringBuilder()
            ElseIf s(i) = "\"c Then
                i += 1
                sb.Append(s(i))
            ElseIf s(i) = "'"c Then
                l.Add(sb.ToString())
                sb = Nothing
            Else
                sb.Append(s(i))
            End If
            i += 1
        End While
        Return l
    End Function

    ' A stored value as xapi sends it.
    Function Wire(f As String, s As String) As Object
        If f = "progress" Then Return Val(s)
        If f = "power_state" Then Return StrConv(s, VbStrConv.ProperCase)
        If f.StartsWith("name_") Then Return s
        If s = "true" OrElse s = "false" Then Return s = "true"
        Dim d As Date
        If Date.TryParseExact(s, "yyyyMMdd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, d) Then Return d
        If Not Regex.IsMatch(s, "^\([(')]") Then Return s
        Dim l As List(Of String) = Items(s)
        If Not Maps.Contains(" " & f & " ") Then Return l.ToArray()
        Dim h As New XmlRpcStruct()
        For i As Integer = 0 To l.Count - 2 Step 2
            h(l(i)) = l(i + 1)
        Next
        Return h
    End Function

    ' A value from the wire in the stored form.
    Function Store(f As String, v As Object) As String
        Dim q = Function(o As Object) "'" & CStr(o).Replace("\", "\\").Replace("'", "\'") & "'"
        If v Is Nothing Then Return ""
        If TypeOf v Is Boolean Then Return LCase(v.ToString())
        If TypeOf v Is Date Then Return Stamp(v)
        If TypeOf v Is Double Then Return CDbl(v).ToString(CultureInfo.InvariantCulture)
        If TypeOf v Is IDictionary Then Return "(" & Join((From e As DictionaryEntry In CType(v, IDictionary) Select "(" & q(e.Key) & " " & q(e.Value) & ")").ToArray()) & ")"
        If TypeOf v Is IEnumerable AndAlso Not TypeOf v Is String Then Return "(" & Join((From o As Object In CType(v, IEnumerable) Select q(o)).ToArray()) & ")"
        Return If(f = "power_state", LCase(v), CStr(v))
    End Function

    Function Rec(cls As String, ref As String) As XmlRpcStruct
        Dim h As New XmlRpcStruct()
        For Each kv In Row(cls, ref)
            h(kv.Key) = Wire(kv.Key, kv.Value)
        Next
        For Each d In Derived
            Dim a As String() = Split(Split(d, "=")(0), "."), b As String() = Split(Split(d, "=")(1), ".")
            If String.Equals(a(0), cls, StringComparison.OrdinalIgnoreCase) Then h(a(1)) = Refs(b(0), b(1), ref).ToArray()
        Next
        Return h
    End Function

    ' Fields of a struct from the wire; with ids (an import) refs are mapped and unknown ones cleared.
    Function FromStruct(cls As String, h As Hashtable, ids As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim r As New Dictionary(Of String, String)
        Dim map = Function(o As Object) If(ids Is Nothing OrElse Not TypeOf o Is String, o, If(ids.ContainsKey(o), ids(o), If(o Like "OpaqueRef:*" OrElse o Like "Ref:*", NULL, o)))
        For Each e As DictionaryEntry In h
            If Derived.Any(Function(d) d.StartsWith(cls & "." & e.Key & "=", StringComparison.OrdinalIgnoreCase)) Then Continue For
            Dim v As Object = e.Value
            If TypeOf v Is Object() Then v = (From o In CType(v, Object()) Let y = map(o) Where ids Is Nothing OrElse y <> NULL Select y).ToArray()
            r(e.Key) = Store(e.Key, map(v))
        Next
        Return r
    End Function

    Function NewTask(label As String, desc As String) As String
        Return Add("task", New Dictionary(Of String, String) From {{"name_label", label}, {"name_description", desc}, {"status", "pending"}, {"progress", "0"}, {"result", ""}, {"error_info", "()"}, {"created", Stamp(Date.UtcNow)}, {"finished", Stamp(#1/1/1970#)}, {"resident_on", Master()}, {"allowed_operations", "('cancel')"}, {"other_config", "()"}})
    End Function

    ' Moves a pending task on; False once it is no longer pending (cancelled, destroyed or done).
    Function Progress(t As String, p As Double, Optional status As String = Nothing, Optional result As String = "", Optional err As String() = Nothing) As Boolean
        If t Is Nothing Then Return True
        SyncLock Db
            If Not Table("task").ContainsKey(t) OrElse Table("task")(t)("status") <> "pending" Then Return False
            Dim r As Dictionary(Of String, String) = Table("task")(t)
            r("progress") = Store("", p)
            If status IsNot Nothing Then
                r("status") = status
                r("result") = result
                r("error_info") = Store("", If(err, {}))
                r("finished") = Stamp(Date.UtcNow)
                r("allowed_operations") = "()"
            End If
            Changed("task", t, "mod")
            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' Extra parameters are ignored. Too few show up only as MESSAGE_PARAMETER_COUNT_MISMATCH when
    ''' an index runs past the array, whereas xapi checks the parameter count before it runs a call.
    ''' </summary>
    Function Fault(e As Exception, method As String) As String()
        If TypeOf e Is XenError Then Return CType(e, XenError).Info
        If TypeOf e Is IndexOutOfRangeException Then Return {"MESSAGE_PARAMETER_COUNT_MISMATCH", method}
        Return {"INTERNAL_ERROR", e.Message}
    End Function

    Function Handle(method As String, a As Object()) As Object
        SyncLock Db
            If method = "session.login_with_password" Then
                ' The credentials are compared with the fixed User and Password fields, unlike
                ' xapi, which authenticates against the host's user accounts.
                If a(0) <> User OrElse a(1) <> Password Then Throw New XenError("SESSION_AUTHENTICATION_FAILED", a(0), "Authentication failure")
                Return Add("session", New Dictionary(Of String, String) From {{"this_host", Master()}, {"auth_user_name", a(0)}, {"last_active", Stamp(Date.UtcNow)}})
            End If
            If a.Length = 0 OrElse Not Table("session").ContainsKey(a(0)) Then Throw New XenError("SESSION_INVALID", If(a.Length = 0, "", a(0)))
            Dim p As String() = Split(method, ".")
            If p.Length = 3 AndAlso p(0) = "Async" Then
                Dim t As String = NewTask(method, "")
                ' An Async call is delayed by two fixed 300 ms sleeps, with progress jumping from
                ' 0 to 0.5 and then to 1, before the synchronous code runs. xapi adds no such
                ' fixed delays.
                Dim th As New Thread(Sub()
                                         Thread.Sleep(300)
                                         Progress(t, 0.5)
                                         Thread.Sleep(300)
                                         Dim res As Object = Nothing, er As String() = Nothing
                                         SyncLock Db
                                             Try
                                                 res = Exec(p(1), p(2), a)
                                             Catch e As Exception
                                                 er = Fault(e, method)
                                             End Try
                                         End SyncLock
                                         Progress(t, 1, If(er Is Nothing, "success", "failure"), If(res Is Nothing, "", XmlRpcSerializer.SerializeValue(res)), er)
                                         Save()
                                     End Sub)
                th.Start()
                Return t
            End If
            If p.Length <> 2 Then Throw New XenError("MESSAGE_METHOD_UNKNOWN", method)
            Return Exec(p(0), p(1), a)
        End SyncLock
    End Function

    Function Exec(cls As String, m As String, a As Object()) As Object
        Dim s As String = a(0), r As String = If(a.Length > 1, TryCast(a(1), String), Nothing)
        Select Case LCase(cls) & "." & m
            Case "session.logout"
                Regs.Remove(s)
                Del("session", s)
                Return Nothing
            Case "event.register", "event.unregister"
                If Not Regs.ContainsKey(s) Then Regs(s) = New Reg With {.Last = EvId}
                For Each c As String In a(1)
                    If m = "register" Then Regs(s).Classes.Add(LCase(c)) Else Regs(s).Classes.Remove(LCase(c))
                Next
                Return Nothing
            Case "event.next"
                If Not Regs.ContainsKey(s) Then Throw New XenError("SESSION_NOT_REGISTERED", s)
                ' This waits at most five seconds and then returns an empty array, whereas xapi's
                ' event.next blocks until a matching event arrives.
                Dim g As Reg = Regs(s), until As Date = Now.AddSeconds(5), l As New List(Of Object)
                Do
                    If Not Table("session").ContainsKey(s) Then Throw New XenError("SESSION_INVALID", s)
                    If Events.Count > 0 AndAlso Events(0).Id > g.Last + 1 Then
                        g.Last = EvId
                        Throw New XenError("EVENTS_LOST")
                    End If
                    For Each e In Events
                        If e.Id > g.Last AndAlso (g.Classes.Contains("*") OrElse g.Classes.Contains(e.Cls)) Then l.Add(New XmlRpcStruct From {{"id", CStr(e.Id)}, {"timestamp", Stamp(Date.UtcNow)}, {"class", e.Cls}, {"operation", e.Op}, {"ref", e.Ref}, {"obj_uuid", e.Snap("uuid")}, {"snapshot", e.Snap}})
                    Next
                    g.Last = EvId
                    If l.Count > 0 OrElse Now >= until Then Return l.ToArray()
                    Monitor.Wait(Db, until - Now)
                Loop
            Case "task.create"
                Return NewTask(a(1), a(2))
            Case "task.cancel"
                ' The task goes straight to cancelled and keeps its progress, with no cancelling
                ' phase as in xapi. A running Async call still does its work, and only its later
                ' Progress updates are refused.
                Progress(r, Val(Row("task", r)("progress")), "cancelled")
                Return Nothing
            Case "vm.snapshot"
                Return Snapshot(r, a(2))
            Case "vbd.create"
                If a(1)("VDI") <> NULL Then Row("VDI", a(1)("VDI")) ' xapi refuses a VBD for a VDI that is gone
                Return Add("VBD", FromStruct("VBD", a(1), Nothing))
            Case "vdi.copy"
                Row("SR", a(2))
                Return CopyVdi(r, a(2), False)
            Case "vm.copy_bios_strings"
                SetF("VM", r, "bios_strings", Row("host", a(2))("bios_strings"))
                Return Nothing
            Case "host.call_plugin"
                Row("host", r)
                If a(2) <> "xenbackup" Then Throw New XenError("XENAPI_MISSING_PLUGIN", a(2))
                ' Only the xenbackup plugin's xeninfo call with function freediskspace is served.
                ' It reports the free bytes of the local drive that holds DbFile, not of the
                ' pool's storage.
                If a(3) <> "xeninfo" OrElse a(4)("function") <> "freediskspace" Then Throw New XenError("XENAPI_PLUGIN_FAILURE", a(3), "unknown function", "")
                Return CStr(New DriveInfo(Path.GetPathRoot(Path.GetFullPath(DbFile))).AvailableFreeSpace)
            Case "host.evacuate", "host.reboot"
                Row("host", r)
                Dim other As String = (From h In Table("host") Where h.Key <> r AndAlso h.Value("enabled") = "true" Select h.Key).FirstOrDefault()
                If m = "evacuate" AndAlso other Is Nothing Then Throw New XenError("NO_HOSTS_AVAILABLE")
                For Each v In Refs("VM", "resident_on", r)
                    If Row("VM", v)("is_control_domain") = "true" Then Continue For
                    If m = "reboot" Then Row("VM", v)("power_state") = "halted"
                    SetF("VM", v, "resident_on", If(m = "reboot", NULL, other))
                Next
                Return Nothing
            Case "host.destroy"
                Row("host", r)
                For Each c In {"PBD", "PIF"}
                    For Each x In Refs(c, "host", r)
                        Del(c, x)
                    Next
                Next
                Del("host", r)
                Return Nothing
            Case "sr.forget", "sr.destroy"
                Row("SR", r)
                For Each x In Refs("VDI", "SR", r)
                    DelVdi(x, m = "destroy")
                Next
                For Each x In Refs("PBD", "SR", r)
                    Del("PBD", x)
                Next
                Del("SR", r)
                Return Nothing
            Case "vdi.destroy"
                For Each x In Refs("VBD", "VDI", r) ' xapi drops the VBDs of a destroyed VDI
                    Del("VBD", x)
                Next
                DelVdi(r, True)
                Return Nothing
            Case "vm.destroy"
                Dim v As Dictionary(Of String, String) = Row("VM", r)
                If v("power_state") <> "halted" Then Throw New XenError("VM_BAD_POWER_STATE", r, "halted", v("power_state"))
                For Each c In {"VBD", "VIF"}
                    For Each x In Refs(c, "VM", r)
                        Del(c, x)
                    Next
                Next
                Del("VM", r)
                If Table("VM_guest_metrics").ContainsKey(v("guest_metrics")) AndAlso Refs("VM", "guest_metrics", v("guest_metrics")).Count = 0 Then Del("VM_guest_metrics", v("guest_metrics"))
                Return Nothing
        End Select
        Dim pm As Match = Regex.Match(PowerOps, " " & m & ":([a-z,]+)>(\w+)")
        If LCase(cls) = "vm" AndAlso pm.Success Then
            Dim v As Dictionary(Of String, String) = Row("VM", r), st As String = v("power_state")
            If m = "start_on" Then Row("host", a(2))
            If Not Split(pm.Groups(1).Value, ",").Contains(st) Then Throw New XenError("VM_BAD_POWER_STATE", r, pm.Groups(1).Value, st)
            v("power_state") = pm.Groups(2).Value
            v("resident_on") = If(v("power_state") = "halted" OrElse v("power_state") = "suspended", NULL, If(m = "start_on", a(2), If(v("resident_on") = NULL, Master(), v("resident_on"))))
            Changed("VM", r, "mod")
            Return Nothing
        End If
        Select Case m
            Case "get_all_records"
                Dim h As New XmlRpcStruct()
                For Each k In Table(cls).Keys
                    h(k) = Rec(cls, k)
                Next
                Return h
            Case "get_all"
                Return Table(cls).Keys.ToArray()
            Case "get_record"
                Return Rec(cls, r)
            Case "get_by_uuid"
                If ByUuid(cls, r) Is Nothing Then Throw New XenError("UUID_INVALID", cls, r)
                Return ByUuid(cls, r)
            Case "create"
                Return Add(cls, FromStruct(cls, a(1), Nothing))
            Case "destroy"
                Del(cls, r)
                Return Nothing
        End Select
        ' Accessors are derived from the record's field names, so every field, read-only ones
        ' included, gets a setter, and add_ appends to an array field. Map calls such as add_to_
        ' and remove_from_, and remove_ on sets, fail here as MESSAGE_METHOD_UNKNOWN, although
        ' xapi provides them.
        Dim f As String = Mid(m, 5)
        Dim rc As XmlRpcStruct = Rec(cls, r)
        If Not rc.ContainsKey(f) Then Throw New XenError("MESSAGE_METHOD_UNKNOWN", cls & "." & m)
        If m.StartsWith("get_") Then Return rc(f)
        If m.StartsWith("set_") Then
            SetF(cls, r, f, Store(f, a(2)))
        ElseIf m.StartsWith("add_") Then
            SetF(cls, r, f, Store(f, CType(rc(f), Object()).Concat({a(2)}).Distinct()))
        Else
            Throw New XenError("MESSAGE_METHOD_UNKNOWN", cls & "." & m)
        End If
        Return Nothing
    End Function

    Function Clone(cls As String, ref As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String)(Row(cls, ref))
    End Function

    Function Snapshot(vm As String, name As String) As String
        Dim s As Dictionary(Of String, String) = Clone("VM", vm)
        s("name_label") = name
        s("is_a_snapshot") = "true"
        s("is_a_template") = "true"
        s("snapshot_of") = vm
        s("snapshot_time") = Stamp(Date.UtcNow)
        s("power_state") = "halted"
        s("resident_on") = NULL
        If Table("VM_guest_metrics").ContainsKey(s("guest_metrics")) Then s("guest_metrics") = Add("VM_guest_metrics", Clone("VM_guest_metrics", s("guest_metrics")))
        Dim n As String = Add("VM", s)
        For Each c In {"VBD", "VIF"}
            For Each x In Refs(c, "VM", vm)
                Dim b As Dictionary(Of String, String) = Clone(c, x)
                b("VM") = n
                If c = "VBD" AndAlso b("VDI") <> NULL Then b("VDI") = CopyVdi(b("VDI"), Nothing, True)
                Add(c, b)
            Next
        Next
        Return n
    End Function

    ' A new VDI with the same content, as a snapshot of it or as a copy on the given SR.
    Function CopyVdi(vdi As String, sr As String, snap As Boolean) As String
        Dim d As Dictionary(Of String, String) = Clone("VDI", vdi)
        If sr IsNot Nothing Then d("SR") = sr
        d("is_a_snapshot") = LCase(snap.ToString())
        d("snapshot_of") = If(snap, vdi, NULL)
        d("location") = Guid.NewGuid().ToString()
        Directory.CreateDirectory(DiskDir)
        File.WriteAllBytes(Path.Combine(DiskDir, d("location")), Disk(vdi))
        Return Add("VDI", d)
    End Function

    Sub DelVdi(vdi As String, wipe As Boolean)
        Dim p As String = Path.Combine(DiskDir, Row("VDI", vdi)("location"))
        If wipe AndAlso File.Exists(p) Then File.Delete(p)
        Del("VDI", vdi)
    End Sub

    Function DiskDir() As String
        Return Path.ChangeExtension(Path.GetFullPath(DbFile), "disks")
    End Function

    ' A disk's content: its file if it has one, else a pattern made from its location.
    Function Disk(vdi As String) As Byte()
        Dim r As Dictionary(Of String, String) = Row("VDI", vdi), p As String = Path.Combine(DiskDir, r("location"))
        If File.Exists(p) Then Return File.ReadAllBytes(p)
        Dim b(CInt(r("virtual_size")) - 1) As Byte
        For o As Integer = 0 To b.Length - 1 Step 4096
            Encoding.ASCII.GetBytes(r("location") & " block " & o \ 4096 & vbLf).CopyTo(b, o)
        Next
        Return b
    End Function

End Module
