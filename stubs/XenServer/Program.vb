' Stand-in for a XenServer pool: a console program that answers on 127.0.0.1:<port> like the pool
' master, XML-RPC on POST / and the HTTP transfers /export, /export_metadata, /pool/xmldbdump,
' /import and /import_metadata (an XVA is a plain tar: ova.xml, then each disk in 1 MiB chunks).
' Usage: XenServerStandIn <port> [database file (default xenserver-db.xml beside it)] [password (default xenroot)] [user (default root)]

Module Program
    ''' <summary>
    ''' The export writes each 1 MiB chunk of a disk as its own tar entry with no checksum entry
    ''' beside it, unlike xapi, whose exports add one for each chunk. The import here also skips any
    ''' entry whose name is neither ova.xml nor Ref:N/NNNNNNNN.
    ''' </summary>
    Const MiB As Integer = 1048576

    Sub Main(args As String())
        Port = CInt(args(0))
        DbFile = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "xenserver-db.xml"))
        If args.Length > 2 Then Password = args(2)
        If args.Length > 3 Then User = args(3)
        Load()
        Dim l As New TcpListener(IPAddress.Loopback, Port)
        l.Start()
        ' The pool's other host (a slave) on 127.0.0.2: its login answers HOST_IS_SLAVE with the master's address.
        Dim l2 As New TcpListener(IPAddress.Parse("127.0.0.2"), Port)
        l2.Start()
        Call New Thread(Sub()
                            Do
                                Call New Thread(AddressOf Serve) With {.IsBackground = True}.Start(l2.AcceptTcpClient())
                            Loop
                        End Sub) With {.IsBackground = True}.Start()
        Console.WriteLine("XenServer stand-in on http://127.0.0.1:" & Port & " (slave 127.0.0.2), user " & User & ", database " & DbFile)
        Do
            Dim th As New Thread(AddressOf Serve) With {.IsBackground = True}
            th.Start(l.AcceptTcpClient())
        Loop
    End Sub

    Function ReadLine(s As Stream) As String
        Dim sb As New StringBuilder(), b As Integer = s.ReadByte()
        While b >= 0 AndAlso b <> 10
            If b <> 13 Then sb.Append(ChrW(b))
            b = s.ReadByte()
        End While
        Return sb.ToString()
    End Function

    Function ReadN(s As Stream, n As Long) As Byte()
        Dim b(CInt(n) - 1) As Byte, o As Integer
        While o < n
            Dim k As Integer = s.Read(b, o, CInt(n) - o)
            If k <= 0 Then Throw New EndOfStreamException()
            o += k
        End While
        Return b
    End Function

    Sub Reply(s As Stream, status As String, Optional body As Byte() = Nothing, Optional head As String = "")
        Dim h As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & head & If(body Is Nothing, "", "Content-Length: " & body.Length & vbCrLf) & "Connection: close" & vbCrLf & vbCrLf)
        s.Write(h, 0, h.Length)
        If body IsNot Nothing Then s.Write(body, 0, body.Length)
    End Sub

    Sub Serve(o As Object)
        Using c As TcpClient = o, s As NetworkStream = c.GetStream()
            Try
                Dim req As String() = Split(ReadLine(s), " "), h As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase), q As New Dictionary(Of String, String)
                Do
                    Dim l As String = ReadLine(s)
                    If l = "" Then Exit Do
                    If InStr(l, ":") > 0 Then h(Trim(Left(l, InStr(l, ":") - 1))) = Trim(Mid(l, InStr(l, ":") + 1))
                Loop
                If req.Length < 2 Then Return
                Dim u As New Uri("http://127.0.0.1" & req(1)), len As Long = If(h.ContainsKey("Content-Length"), CLng(h("Content-Length")), -1)
                For Each kv In Split(Mid(u.Query, 2), "&")
                    If InStr(kv, "=") > 0 Then q(Left(kv, InStr(kv, "=") - 1)) = Uri.UnescapeDataString(Mid(kv, InStr(kv, "=") + 1))
                Next
                If h.ContainsKey("Expect") Then s.Write(Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue" & vbCrLf & vbCrLf), 0, 25)
                If req(0) = "POST" Then
                    Reply(s, "200 OK", Encoding.UTF8.GetBytes(Rpc(Encoding.UTF8.GetString(ReadN(s, len)), Not CType(c.Client.LocalEndPoint, IPEndPoint).Address.Equals(IPAddress.Loopback))), "Content-Type: text/xml" & vbCrLf)
                    Return
                End If
                If Not Authorized(q, h) Then
                    Reply(s, "401 Unauthorized", {}, "WWW-Authenticate: Basic realm=""xapi""" & vbCrLf)
                    Return
                End If
                Dim task As String = If(q.ContainsKey("task_id"), q("task_id"), Nothing)
                Select Case req(0) & " " & u.AbsolutePath
                    Case "GET /pool/xmldbdump"
                        Dim d As String
                        SyncLock Db
                            d = Dump()
                        End SyncLock
                        Reply(s, "200 OK", Encoding.UTF8.GetBytes(d), "Content-Type: text/xml" & vbCrLf)
                        Progress(task, 1, "success")
                    Case "GET /export", "GET /export_metadata"
                        Export(s, If(q.ContainsKey("uuid"), q("uuid"), ""), task, u.AbsolutePath = "/export_metadata")
                    Case "PUT /import", "PUT /import_metadata"
                        Import(s, len, task, If(q.ContainsKey("sr_id"), q("sr_id"), Nothing), u.AbsolutePath = "/import_metadata")
                        Reply(s, "200 OK", {})
                    Case Else
                        Reply(s, "404 Not Found", {})
                End Select
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            Finally
                Save()
            End Try
        End Using
    End Sub

    Function Rpc(body As String, Optional slave As Boolean = False) As String
        Dim m As String = Nothing, v As XmlRpcStruct
        Try
            Dim a As Object() = XmlRpcSerializer.DeserializeRequest(body, m)
            If slave AndAlso m = "session.login_with_password" Then Throw New XenError("HOST_IS_SLAVE", "127.0.0.1")
            v = New XmlRpcStruct From {{"Status", "Success"}, {"Value", Handle(m, a)}}
        Catch e As Exception
            v = New XmlRpcStruct From {{"Status", "Failure"}, {"ErrorDescription", Fault(e, m)}}
        End Try
        Return XmlRpcSerializer.SerializeResponse(v)
    End Function

    ' A valid session_id, or root's name and password by basic authentication.
    Function Authorized(q As Dictionary(Of String, String), h As Dictionary(Of String, String)) As Boolean
        SyncLock Db
            If q.ContainsKey("session_id") AndAlso Table("session").ContainsKey(q("session_id")) Then Return True
        End SyncLock
        Return h.ContainsKey("Authorization") AndAlso Encoding.UTF8.GetString(Convert.FromBase64String(Mid(h("Authorization"), 7))) = User & ":" & Password
    End Function

    Sub Tar(s As Stream, name As String, b As Byte(), o As Integer, n As Integer)
        Dim h(511) As Byte
        Dim put = Sub(at As Integer, v As String) Encoding.ASCII.GetBytes(v).CopyTo(h, at)
        put(0, name)
        put(100, "0000644" & vbNullChar & "0000000" & vbNullChar & "0000000" & vbNullChar & Convert.ToString(n, 8).PadLeft(11, "0"c) & vbNullChar & Convert.ToString(CLng((Date.UtcNow - #1/1/1970#).TotalSeconds), 8).PadLeft(11, "0"c) & vbNullChar & "        0")
        put(257, "ustar" & vbNullChar & "00")
        put(148, Convert.ToString(h.Sum(Function(x) CInt(x)), 8).PadLeft(6, "0"c) & vbNullChar)
        s.Write(h, 0, 512)
        s.Write(b, o, n)
        s.Write(New Byte(511) {}, 0, (512 - n Mod 512) Mod 512)
    End Sub

    ' ova.xml of a VM: its record and those of its guest metrics, VBDs, VDIs, VIFs, networks and SRs,
    ' each with an id Ref:N that the references among them use.
    Function OvaXml(vm As String, ids As Dictionary(Of String, String)) As String
        Dim objs As New List(Of String())
        Dim put = Sub(c As String, r As String)
                      If Table(c).ContainsKey(r) AndAlso Not ids.ContainsKey(r) Then
                          ids(r) = "Ref:" & ids.Count
                          objs.Add({c, r})
                      End If
                  End Sub
        put("VM", vm)
        put("VM_guest_metrics", Row("VM", vm)("guest_metrics"))
        For Each b In Refs("VBD", "VM", vm)
            put("VBD", b)
            put("VDI", Row("VBD", b)("VDI"))
        Next
        For Each v In Refs("VIF", "VM", vm)
            put("VIF", v)
            put("network", Row("VIF", v)("network"))
        Next
        For Each d In (From x In objs Where x(0) = "VDI" Select Row("VDI", x(1))("SR")).ToList()
            put("SR", d)
        Next
        Dim map = Function(o As Object) If(TypeOf o Is String AndAlso ids.ContainsKey(o), ids(o), o)
        Dim l As New List(Of Object)
        For Each x In objs
            Dim snap As New XmlRpcStruct()
            For Each e As DictionaryEntry In Rec(x(0), x(1))
                snap(e.Key) = If(TypeOf e.Value Is Object(), (From o In CType(e.Value, Object()) Select map(o)).ToArray(), map(e.Value))
            Next
            l.Add(New XmlRpcStruct From {{"class", x(0)}, {"id", ids(x(1))}, {"snapshot", snap}})
        Next
        Dim sw As Hashtable = Wire("software_version", Row("host", Master())("software_version"))
        Dim ver As New XmlRpcStruct From {{"hostname", sw("hostname")}, {"date", sw("date")}, {"product_version", sw("product_version")}, {"product_brand", sw("product_brand")}, {"build_number", sw("build_number")}, {"xapi_major", "1"}, {"xapi_minor", "3"}, {"export_vsn", "2"}}
        Return XmlRpcSerializer.SerializeValue(New XmlRpcStruct From {{"version", ver}, {"objects", l}})
    End Function

    Sub Export(s As Stream, uuid As String, task As String, meta As Boolean)
        Dim ids As New Dictionary(Of String, String), xml As String, disks As New List(Of KeyValuePair(Of String, Byte()))
        SyncLock Db
            Dim vm As String = ByUuid("VM", uuid)
            If vm Is Nothing Then
                Reply(s, "404 Not Found", {})
                Progress(task, 0, "failure", "", {"UUID_INVALID", "VM", uuid})
                Return
            End If
            xml = OvaXml(vm, ids)
            If Not meta Then disks = (From k In ids.Keys Where Table("VDI").ContainsKey(k) Select New KeyValuePair(Of String, Byte())(ids(k), Disk(k))).ToList()
        End SyncLock
        Reply(s, "200 OK", Nothing, "Content-Type: application/octet-stream" & vbCrLf)
        Dim x As Byte() = Encoding.UTF8.GetBytes(xml), total As Long = disks.Sum(Function(d) CLng(d.Value.Length)), done As Long
        Tar(s, "ova.xml", x, 0, x.Length)
        For Each d In disks
            For o As Integer = 0 To d.Value.Length - 1 Step MiB
                Tar(s, d.Key & "/" & (o \ MiB).ToString("D8"), d.Value, o, Math.Min(MiB, d.Value.Length - o))
                done += Math.Min(MiB, d.Value.Length - o)
                If Not Progress(task, done / total * 0.99) Then Return
            Next
        Next
        s.Write(New Byte(1023) {}, 0, 1024)
        Progress(task, 1, "success")
    End Sub

    Sub Import(s As Stream, len As Long, task As String, sr As String, meta As Boolean)
        Dim ids As New Dictionary(Of String, String), vm As String = Nothing, done As Long
        Try
            If sr IsNot Nothing Then
                SyncLock Db
                    Row("SR", sr)
                End SyncLock
            End If
            Do
                Dim h As Byte() = ReadN(s, 512)
                done += 512
                If h(0) = 0 Then Exit Do
                Dim name As String = Encoding.ASCII.GetString(h, 0, 100).TrimEnd(ChrW(0)), n As Long = Convert.ToInt64(Encoding.ASCII.GetString(h, 124, 12).Trim(ChrW(0), " "c), 8)
                Dim b As Byte() = ReadN(s, n)
                ReadN(s, (512 - n Mod 512) Mod 512)
                done += n + (512 - n Mod 512) Mod 512
                Dim m As Match = Regex.Match(name, "^(Ref:\d+)/(\d{8})$")
                SyncLock Db
                    If name = "ova.xml" Then vm = Create(Encoding.UTF8.GetString(b), sr, meta, ids)
                    If m.Success AndAlso ids.ContainsKey(m.Groups(1).Value) Then
                        Using f As New FileStream(Path.Combine(DiskDir, Row("VDI", ids(m.Groups(1).Value))("location")), FileMode.OpenOrCreate)
                            f.Seek(CLng(m.Groups(2).Value) * MiB, SeekOrigin.Begin)
                            f.Write(b, 0, b.Length)
                        End Using
                    End If
                End SyncLock
                If Not Progress(task, If(len > 0, done / len, 0.5) * 0.99) Then Return
            Loop
            If len > done Then ReadN(s, len - done)
            If vm Is Nothing Then Throw New XenError("IMPORT_ERROR", "no ova.xml")
            Progress(task, 1, "success", XmlRpcSerializer.SerializeValue(New Object() {vm}))
        Catch ex As Exception
            Progress(task, 1, "failure", "", Fault(ex, "import"))
        End Try
    End Sub

    ' Creates the records of an ova.xml: SRs and networks map to the pool's (sr_id, same uuid, or
    ' the default), VDIs of a metadata import to the existing ones; the rest is new.
    Function Create(xml As String, sr As String, meta As Boolean, ids As Dictionary(Of String, String)) As String
        Dim x As New XmlDocument(), made As New List(Of Hashtable), vm As String = Nothing
        x.LoadXml(xml)
        For Each o As Hashtable In XmlRpcSerializer.ParseValue(x.DocumentElement)("objects")
            Dim c As String = o("class"), r As String = Nothing
            If c = "SR" Then r = If(sr, If(ByUuid("SR", o("snapshot")("uuid")), Table("pool").Values.First()("default_SR")))
            If c = "network" Then r = If(ByUuid("network", o("snapshot")("uuid")), Table("network").Keys.First())
            If c = "VDI" AndAlso meta Then r = ByUuid("VDI", o("snapshot")("uuid"))
            If r Is Nothing Then made.Add(o)
            ids(o("id")) = If(r, "OpaqueRef:" & Guid.NewGuid().ToString())
        Next
        For Each o In made
            Dim c As String = o("class"), d As Dictionary(Of String, String) = FromStruct(c, o("snapshot"), ids)
            If c = "VM" Then
                d("power_state") = "halted"
                d("is_a_snapshot") = "false"
                vm = If(vm, ids(o("id")))
            ElseIf c = "VDI" Then
                d("location") = Guid.NewGuid().ToString()
                d("is_a_snapshot") = "false"
                Directory.CreateDirectory(DiskDir)
                If Not meta Then
                    Using f As FileStream = File.Create(Path.Combine(DiskDir, d("location")))
                        f.SetLength(CLng(d("virtual_size")))
                    End Using
                End If
            End If
            Add(c, d, ids(o("id")))
        Next
        Return vm
    End Function

End Module
