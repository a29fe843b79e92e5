' Loads an XML database dump from a file and turns its contents into XenAPI objects. The
' constructor parses the file once into BaseDoc, and every other member reads that shared
' document. If loading fails, BaseDoc stays Nothing and each reader returns an empty string, a 0.0
' version or an empty list. Version and VersionSchema read key/value pair elements under the first
' manifest element. PBD, VIF and VM each find the first table element with a given name and build
' one object per row from its attributes. TryGetValue, TryGetDicString and GetSubValue turn
' attribute text into defaults, numbers, flags and dictionaries.
Imports System.Xml
Imports XenAPI

Public Class PoolConfiguration

    ''' <summary>
    ''' Parsed document shared by every reader. It is set only by the constructor and stays Nothing
    ''' when loading fails.
    ''' </summary>
    Private _BaseDoc As XmlDocument
    Public ReadOnly Property BaseDoc() As XmlDocument
        Get
            Return _BaseDoc
        End Get
    End Property

    ''' <summary>
    ''' Builds a display string from the first manifest element's pairs, using a default for each
    ''' missing key. For example, brand B, version 1.2.3 and schema 5 and 63 give "B 1.2.3 (Schema:
    ''' 5.63)". With no document or no manifest element it returns an empty string.
    ''' </summary>
    Public ReadOnly Property Version() As String
        Get

            If _BaseDoc IsNot Nothing Then
                Dim Nodes As XmlNodeList = _BaseDoc.GetElementsByTagName("manifest")
                For Each RootNode As XmlElement In Nodes
                    ' GetElementsByTagName searches all descendants, so pair elements nested at
                    ' any depth under the manifest are counted.
                    Dim PairNodes As XmlNodeList = RootNode.GetElementsByTagName("pair")

                    Dim v As String = XMLHelper.GetSingleKeyAttibute(PairNodes, "product_brand", "Unknown Version")
                    Dim s As String = XMLHelper.GetSingleKeyAttibute(PairNodes, "product_version", "0.0.0")
                    Dim s_mj As String = XMLHelper.GetSingleKeyAttibute(PairNodes, "schema_major_vsn", "0")
                    Dim s_mn As String = XMLHelper.GetSingleKeyAttibute(PairNodes, "schema_minor_vsn", "0")

                    ' Returning inside the loop means only the first manifest element is ever
                    ' read.
                    Return v & " " & s & " (Schema: " & s_mj & "." & s_mn & ")"

                Next
            End If

            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Reads the same schema pairs as Version but parses them into a System.Version holding only
    ''' major and minor.
    ''' </summary>
    Public ReadOnly Property VersionSchema() As System.Version
        Get
            Try
                If _BaseDoc IsNot Nothing Then
                    Dim Nodes As XmlNodeList = _BaseDoc.GetElementsByTagName("manifest")
                    For Each RootNode As XmlElement In Nodes
                        Dim PairNodes As XmlNodeList = RootNode.GetElementsByTagName("pair")

                        Dim s_mj As String = XMLHelper.GetSingleKeyAttibute(PairNodes, "schema_major_vsn", "0")
                        Dim s_mn As String = XMLHelper.GetSingleKeyAttibute(PairNodes, "schema_minor_vsn", "0")
                        ' CInt throws on non-numeric text; the exception is swallowed below and
                        ' the property falls through to 0.0.
                        Return New System.Version(CInt(s_mj), CInt(s_mn))

                    Next
                End If
            Catch ex As Exception

            End Try

            ' New System.Version with no arguments is 0.0, returned when there is no document, no
            ' manifest element, or non-numeric schema numbers.
            Return New System.Version

        End Get
    End Property

    ''' <summary>
    ''' Any load or parse error is swallowed, leaving _BaseDoc Nothing so that callers get empty
    ''' results instead of an exception.
    ''' </summary>
    Public Sub New(ByVal Filename As String)
        Try
            Dim myDoc As New System.Xml.XmlDocument
            myDoc.Load(Filename)
            ' Assigned only after Load succeeds, so a partly read document is never kept.
            _BaseDoc = myDoc
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates a single instance of t per matching table and copies every attribute of every row
    ''' onto a writable property of the same name. Later rows therefore overwrite earlier ones, and
    ''' at most one object is added per table. SetValue passes the raw string, so a property of
    ''' another type throws. That error bypasses Exit For, nothing is added for that table, and the
    ''' scan moves on to any later table with the same name.
    ''' </summary>
    Private Function GetXenObjects(ByVal Table_Name As String, ByVal t As Type) As List(Of Object)
        Dim Results As New List(Of Object)

        If _BaseDoc IsNot Nothing Then
            Dim Tables As XmlNodeList = _BaseDoc.GetElementsByTagName("table")
            For Each tableNode As XmlElement In Tables

                If tableNode.HasAttribute("name") AndAlso tableNode.GetAttribute("name") = Table_Name Then

                    Try
                        Dim PBD As Object = Activator.CreateInstance(t)
                        Dim Rows As XmlNodeList = tableNode.GetElementsByTagName("row")
                        For Each rowNode As XmlElement In Rows
                            For Each q As XmlAttribute In rowNode.Attributes
                                Dim proertyanme As String = q.Name
                                Dim values As String = q.Value

                                Dim p As System.Reflection.PropertyInfo = PBD.GetType().GetProperty(proertyanme)
                                If Not p Is Nothing Then
                                    If p.CanWrite Then
                                        p.SetValue(PBD, values, Nothing)
                                    End If
                                End If

                            Next
                        Next
                        Results.Add(PBD)
                        ' Stops after the first table with this name once it has been read without
                        ' error.
                        Exit For
                    Catch ex As Exception

                    End Try
                End If
            Next
        End If

        Return Results

    End Function

    ''' <summary>
    ''' Builds one PBD per row of the first table named PBD. Missing or empty attributes fall back
    ''' to the defaults passed to TryGetValue. If a conversion throws, rows already added are kept
    ''' and the scan goes on to any later table with the same name, because the catch bypasses Exit
    ''' For.
    ''' </summary>
    Public Function PBD() As List(Of XenAPI.PBD)
        Dim results As New List(Of XenAPI.PBD)
        If _BaseDoc IsNot Nothing Then
            Dim Tables As XmlNodeList = _BaseDoc.GetElementsByTagName("table")
            For Each tableNode As XmlElement In Tables

                If tableNode.HasAttribute("name") AndAlso tableNode.GetAttribute("name") = "PBD" Then

                    Try
                        Dim Rows As XmlNodeList = tableNode.GetElementsByTagName("row")
                        For Each rowNode As XmlElement In Rows


                            Dim tPBD As New XenAPI.PBD()
                            tPBD.uuid = TryGetValue(rowNode, "uuid", String.Empty)
                            tPBD.opaque_ref = TryGetValue(rowNode, "ref", String.Empty)
                            ' CBool accepts the text true or false; other text throws and ends the
                            ' reading of this table.
                            tPBD.currently_attached = CBool(TryGetValue(rowNode, "currently_attached", "false"))
                            ' Map fields are stored as nested, parenthesised, quoted pairs and
                            ' decoded by TryGetDicString; "()" decodes to an empty dictionary.
                            tPBD.device_config = TryGetDicString(TryGetValue(rowNode, "device_config", "()"))
                            ' A missing host still yields a reference built from an empty string
                            ' rather than Nothing.
                            tPBD.host = New XenRef(Of Host)(TryGetValue(rowNode, "host", String.Empty))
                            tPBD.SR = New XenRef(Of SR)(TryGetValue(rowNode, "SR", String.Empty))
                            tPBD.other_config = TryGetDicString(TryGetValue(rowNode, "other_config", "()"))
                            results.Add(tPBD)

                        Next
                        Exit For
                    Catch ex As Exception

                    End Try
                End If
            Next
        End If

        Return results
    End Function

    ''' <summary>
    ''' Builds one VIF per row of the first table named VIF, following the same lookup, default and
    ''' error rules as PBD.
    ''' </summary>
    Public Function VIF() As List(Of XenAPI.VIF)
        Dim results As New List(Of XenAPI.VIF)
        If _BaseDoc IsNot Nothing Then
            Dim Tables As XmlNodeList = _BaseDoc.GetElementsByTagName("table")
            For Each tableNode As XmlElement In Tables

                If tableNode.HasAttribute("name") AndAlso tableNode.GetAttribute("name") = "VIF" Then

                    Try
                        Dim Rows As XmlNodeList = tableNode.GetElementsByTagName("row")
                        For Each rowNode As XmlElement In Rows


                            Dim _VIF As New XenAPI.VIF()
                            _VIF.uuid = TryGetValue(rowNode, "uuid", String.Empty)
                            _VIF.opaque_ref = TryGetValue(rowNode, "ref", String.Empty)
                            _VIF.currently_attached = CBool(TryGetValue(rowNode, "currently_attached", "false"))
                            _VIF.device = TryGetValue(rowNode, "device", "0")
                            _VIF.metrics = New XenRef(Of VIF_metrics)(TryGetValue(rowNode, "metrics", String.Empty))
                            _VIF.qos_algorithm_type = TryGetValue(rowNode, "qos_algorithm_type", "")
                            _VIF.qos_algorithm_params = TryGetDicString(TryGetValue(rowNode, "qos_algorithm_params", "()"))
                            ' CLng throws on non-numeric text, which abandons the rest of this
                            ' table.
                            _VIF.status_code = CLng(TryGetValue(rowNode, "status_code", "0"))
                            _VIF.MTU = CLng(TryGetValue(rowNode, "MTU", "0"))

                            _VIF.allowed_operations = New List(Of vif_operations)
                            ' Each operation is found by a substring search for its quoted name.
                            ' The list therefore follows this check order, not the order in the
                            ' attribute, and names other than these three are ignored.
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'attach'") Then _VIF.allowed_operations.Add(vif_operations.attach)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'plug'") Then _VIF.allowed_operations.Add(vif_operations.plug)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'unplug'") Then _VIF.allowed_operations.Add(vif_operations.unplug)
                            _VIF.MAC = TryGetValue(rowNode, "MAC", String.Empty)
                            _VIF.MAC_autogenerated = CBool(TryGetValue(rowNode, "MAC_autogenerated", "true"))
                            _VIF.MAC_autogenerated = CBool(TryGetValue(rowNode, "MAC_autogenerated", "true"))

                            _VIF.runtime_properties = TryGetDicString(TryGetValue(rowNode, "runtime_properties", "()"))
                            _VIF.other_config = TryGetDicString(TryGetValue(rowNode, "other_config", "()"))

                            results.Add(_VIF)

                        Next
                        Exit For
                    Catch ex As Exception

                    End Try
                End If
            Next
        End If

        Return results
    End Function

    ''' <summary>
    ''' Builds one VM per row of the first table named VM, with the same lookup, default and error
    ''' rules as PBD and VIF.
    ''' </summary>
    Public Function VM() As List(Of XenAPI.VM)
        Dim results As New List(Of XenAPI.VM)
        If _BaseDoc IsNot Nothing Then
            Dim Tables As XmlNodeList = _BaseDoc.GetElementsByTagName("table")
            For Each tableNode As XmlElement In Tables

                If tableNode.HasAttribute("name") AndAlso tableNode.GetAttribute("name") = "VM" Then

                    Try
                        Dim Rows As XmlNodeList = tableNode.GetElementsByTagName("row")
                        For Each rowNode As XmlElement In Rows


                            Dim TVM As New XenAPI.VM()
                            TVM.uuid = TryGetValue(rowNode, "uuid", String.Empty)
                            TVM.opaque_ref = TryGetValue(rowNode, "ref", String.Empty)
                            ' Attribute names use a double underscore where the property has a
                            ' single one; for example, name__label fills name_label.
                            TVM.name_description = TryGetValue(rowNode, "name__description", String.Empty)
                            TVM.name_label = TryGetValue(rowNode, "name__label", String.Empty)
                            TVM.metrics = New XenRef(Of VM_metrics)(TryGetValue(rowNode, "metrics", String.Empty))
                            TVM.memory_target = CLng(TryGetValue(rowNode, "memory__target", "0"))
                            TVM.memory_static_min = CLng(TryGetValue(rowNode, "memory__static_min", "0"))
                            TVM.memory_static_max = CLng(TryGetValue(rowNode, "memory__static_max", "0"))
                            TVM.memory_overhead = CLng(TryGetValue(rowNode, "memory__overhead", "0"))
                            TVM.memory_dynamic_min = CLng(TryGetValue(rowNode, "memory__dynamic_min", "0"))
                            TVM.memory_dynamic_max = CLng(TryGetValue(rowNode, "memory__dynamic_max", "0"))
                            TVM.PCI_bus = TryGetValue(rowNode, "PCI_bus", "")
                            TVM.resident_on = New XenRef(Of Host)(TryGetValue(rowNode, "resident_on", ""))

                            TVM.is_a_snapshot = CBool(TryGetValue(rowNode, "is_a_snapshot", "false"))
                            TVM.is_a_template = CBool(TryGetValue(rowNode, "is_a_template", "false"))
                            TVM.is_control_domain = CBool(TryGetValue(rowNode, "is_control_domain", "false"))
                            TVM.is_snapshot_from_vmpp = CBool(TryGetValue(rowNode, "is_snapshot_from_vmpp", "false"))

                            TVM.allowed_operations = New List(Of vm_operations)
                            ' The quotes in the search text keep 'start' from matching inside
                            ' 'start_on' and 'snapshot' from matching inside
                            ' 'snapshot_with_quiesce'. Only the eleven operations checked here can
                            ' appear in the list.
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'start'") Then TVM.allowed_operations.Add(vm_operations.start)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'copy'") Then TVM.allowed_operations.Add(vm_operations.copy)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'provision'") Then TVM.allowed_operations.Add(vm_operations.provision)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'snapshot'") Then TVM.allowed_operations.Add(vm_operations.snapshot)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'snapshot_with_quiesce'") Then TVM.allowed_operations.Add(vm_operations.snapshot_with_quiesce)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'clone'") Then TVM.allowed_operations.Add(vm_operations.clone)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'start_on'") Then TVM.allowed_operations.Add(vm_operations.start_on)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'suspend'") Then TVM.allowed_operations.Add(vm_operations.suspend)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'power_state_reset'") Then TVM.allowed_operations.Add(vm_operations.power_state_reset)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'send_trigger'") Then TVM.allowed_operations.Add(vm_operations.send_trigger)
                            If TryGetValue(rowNode, "allowed_operations", String.Empty).Contains("'unpause'") Then TVM.allowed_operations.Add(vm_operations.unpause)

                            ' Only the four lowercase names below are mapped; the default "false",
                            ' or any other text, leaves power_state unassigned by this code.
                            Dim w As String = TryGetValue(rowNode, "power_state", "false")
                            If w = "halted" Then
                                TVM.power_state = vm_power_state.Halted
                            ElseIf w = "paused" Then
                                TVM.power_state = vm_power_state.Paused
                            ElseIf w = "running" Then
                                TVM.power_state = vm_power_state.Running
                            ElseIf w = "suspended" Then
                                TVM.power_state = vm_power_state.Suspended
                            End If

                            TVM.platform = TryGetDicString(TryGetValue(rowNode, "platform", "()"))

                            TVM.PV_args = TryGetValue(rowNode, "PV__args", "")
                            TVM.PV_bootloader = TryGetValue(rowNode, "PV__bootloader", "")
                            TVM.PV_bootloader_args = TryGetValue(rowNode, "PV__bootloader_args", "")
                            TVM.PV_kernel = TryGetValue(rowNode, "PV__kernel", "")
                            TVM.PV_legacy_args = TryGetValue(rowNode, "PV__legacy_args", "")
                            TVM.PV_ramdisk = TryGetValue(rowNode, "PV__ramdisk", "")
                            ' Missing VCPU counts default to 1 rather than 0.
                            TVM.VCPUs_at_startup = CLng(TryGetValue(rowNode, "VCPUs_at_startup", "1"))
                            TVM.VCPUs_max = CLng(TryGetValue(rowNode, "VCPUs_max", "1"))
                            TVM.VCPUs_params = TryGetDicString(TryGetValue(rowNode, "VCPUs_params", "()"))

                            TVM.other_config = TryGetDicString(TryGetValue(rowNode, "other_config", "()"))

                            results.Add(TVM)

                        Next
                        Exit For
                    Catch ex As Exception

                    End Try
                End If
            Next
        End If

        Return results
    End Function

    ''' <summary>
    ''' Parses text such as "(('a' 'b')('c' 'd'))". Removing the outer characters gives "('a'
    ''' 'b')('c' 'd')". Splitting on ")" gives "('a' 'b'", "('c' 'd'" and an empty piece. Each
    ''' non-empty piece, with its parentheses removed, gives its first quoted token as the key and
    ''' its second as the value, here a→b and c→d.
    ''' </summary>
    Private Function TryGetDicString(ByVal Value As String) As Dictionary(Of String, String)

        Dim returnValues As New Dictionary(Of String, String)

        ' Shorter text cannot hold the outer pair of characters, so an empty dictionary is
        ' returned.
        If Value.Length < 2 Then Return returnValues

        'Strip First and Last
        Value = Mid(Value, 2, Len(Value) - 2)

        Try
            Dim Vals As String() = Split(Value, ")")
            For Each x As String In Vals
                If x <> String.Empty Then
                    x = x.Replace("(", String.Empty)
                    x = x.Replace(")", String.Empty)
                    Try
                        ' A duplicate key makes Add throw; the error is swallowed, so the first
                        ' value for a key is kept and parsing continues.
                        returnValues.Add(GetSubValue(x, "'", 1), GetSubValue(x, "'", 2))
                    Catch ex As Exception

                    End Try
                End If
            Next
        Catch ex As Exception

        End Try

        Return returnValues

    End Function

    ''' <summary>
    ''' Splits on the single quote and returns the Index-th piece that is not blank, trimmed. For
    ''' "'a' 'b'" the pieces are "", "a", " ", "b" and "", so index 1 gives a and index 2 gives b.
    ''' Blank quoted values are skipped, so a later token shifts down, and an index past the end
    ''' returns an empty string.
    ''' </summary>
    Private Function GetSubValue(ByVal Value As String, ByVal Delimiter As String, Optional ByVal Index As Integer = 1) As String
        Dim i As Integer
        Dim Results As String = String.Empty

        Dim Vals As String() = Split(Value, "'")
        i = 0
        For Each x As String In Vals
            If Not Trim(x) = String.Empty Then
                i += 1
                If i = Index Then Return Trim(x)
            End If
        Next
        Return Results
    End Function

    ''' <summary>
    ''' GetAttribute returns an empty string for a missing attribute, so a missing attribute and an
    ''' empty one both yield DefaultValue.
    ''' </summary>
    Private Function TryGetValue(ByVal Node As XmlElement, ByVal Key As String, ByVal DefaultValue As String) As String
        Try

            Dim r As String = Node.GetAttribute(Key)
            If r = String.Empty Then Return DefaultValue
            Return r
        Catch ex As Exception

        End Try
        Return DefaultValue
    End Function

End Class
