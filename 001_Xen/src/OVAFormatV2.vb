' Parses an XML-RPC style document, read from a file or a string, whose root value struct holds a
' "version" struct and an "objects" array. Each object entry's class, id and snapshot values are
' gathered into XenSnapShotClass records grouped by class name. Each snapshot is first wrapped
' into a methodResponse so the XML-RPC serializer can deserialize it. The typed properties then
' build XenAPI objects from the first snapshot of each record of one class. Parsing happens only
' in the constructor; if nothing was loaded, the properties see empty collections.
Imports CookComputing.XmlRpc

Public Class OVAFormatV2
    Public Enum InputData As Integer
        FileName
        XMLString
    End Enum

    ''' <summary>
    ''' Set only by the constructor; stays Nothing when a file name is given for a file that does
    ''' not exist.
    ''' </summary>
    Friend innerdoc As Xml.XmlDocument = Nothing
    Private serializer As New XmlRpcSerializer()
    Private _FileName As String
    ''' <summary>
    ''' Name-to-text map built from the "version" struct; stays Nothing if the document has no such
    ''' member.
    ''' </summary>
    Private _version As Hashtable = Nothing
    ''' <summary>
    ''' Keyed by the class name exactly as written in the document, using case-sensitive matching
    ''' such as "VM" or "network"; each list keeps its records in document order.
    ''' </summary>
    Private _Objects As New Generic.Dictionary(Of String, Generic.List(Of XenSnapShotClass))

    Public ReadOnly Property FileName As String
        Get
            Return _FileName
        End Get
    End Property

    Public ReadOnly Property Xenversion As Hashtable
        Get
            Return _version
        End Get
    End Property

    Public ReadOnly Property XenObjects As Generic.Dictionary(Of String, Generic.List(Of XenSnapShotClass))
        Get
            Return _Objects
        End Get
    End Property

    Public ReadOnly Property VM As XenAPI.VM
        Get
            If _Objects.ContainsKey("VM") Then
                ' Only the first VM record's first snapshot is used; any further VM records are
                ' ignored.
                Return New XenAPI.VM(CType(_Objects("VM")(0).snapshots(0), Hashtable))
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property VM_guest_metrics As XenAPI.VM_guest_metrics
        Get
            Dim VMGMList As New Generic.List(Of XenAPI.VM_guest_metrics)

            ' Any exception while converting is swallowed, so the list keeps whatever was added
            ' before the failure.
            Try
                If _Objects.ContainsKey("VM_guest_metrics") Then
                    For Each item As XenSnapShotClass In _Objects("VM_guest_metrics")
                        VMGMList.Add(New XenAPI.VM_guest_metrics(CType(item.snapshots(0), Hashtable)))
                    Next
                End If
            Catch ex As Exception

            End Try

            ' When nothing could be built, a default-constructed object is returned instead of
            ' Nothing.
            If VMGMList.Count = 0 Then
                VMGMList.Add(New XenAPI.VM_guest_metrics)
            End If
            ' Every record is converted, but only the first one is returned.
            Return VMGMList(0)
        End Get
    End Property

    Public ReadOnly Property SRList As Generic.List(Of XenAPI.SR)
        Get
            Dim IList As New Generic.List(Of XenAPI.SR)

            ' Same pattern as the VDI, VIF and network lists: the list is empty when the class is
            ' absent, and it is partial if a conversion throws.
            Try
                If _Objects.ContainsKey("SR") Then
                    For Each item As XenSnapShotClass In _Objects("SR")
                        IList.Add(New XenAPI.SR(CType(item.snapshots(0), Hashtable)))
                    Next
                End If
            Catch ex As Exception

            End Try

            Return IList
        End Get
    End Property

    Public ReadOnly Property VDIList As Generic.List(Of XenAPI.VDI)
        Get
            Dim IList As New Generic.List(Of XenAPI.VDI)

            Try
                If _Objects.ContainsKey("VDI") Then
                    For Each item As XenSnapShotClass In _Objects("VDI")
                        IList.Add(New XenAPI.VDI(CType(item.snapshots(0), Hashtable)))
                    Next
                End If
            Catch ex As Exception

            End Try

            Return IList
        End Get
    End Property

    Public ReadOnly Property VIFList As Generic.List(Of XenAPI.VIF)
        Get
            Dim IList As New Generic.List(Of XenAPI.VIF)

            Try
                If _Objects.ContainsKey("VIF") Then
                    For Each item As XenSnapShotClass In _Objects("VIF")
                        IList.Add(New XenAPI.VIF(CType(item.snapshots(0), Hashtable)))
                    Next
                End If
            Catch ex As Exception

            End Try

            Return IList
        End Get
    End Property

    Public ReadOnly Property NetworkList As Generic.List(Of XenAPI.Network)
        Get
            Dim NList As New Generic.List(Of XenAPI.Network)

            Try
                ' The lowercase key matches the class name as the document spells it, unlike the
                ' other classes.
                If _Objects.ContainsKey("network") Then
                    For Each item As XenSnapShotClass In _Objects("network")
                        NList.Add(New XenAPI.Network(CType(item.snapshots(0), Hashtable)))
                    Next
                End If
            Catch ex As Exception

            End Try
            Return NList
        End Get
    End Property

    ''' <summary>
    ''' One entry of the objects array. The snapshots list collects every "snapshot" member in
    ''' order, but the properties read only its first element.
    ''' </summary>
    Public Class XenSnapShotClass
        Public [Class] As String = String.Empty
        Public id As String = String.Empty
        Public snapshots As New Generic.List(Of Object)
    End Class

    Public Sub SaveBaseXML(ByVal Filename As String)
        innerdoc.Save(Filename)
    End Sub

    ''' <summary>
    ''' For a file name, the name is stored even when the file is missing, and then nothing is
    ''' parsed. An XML string is parsed at once, and malformed XML throws from LoadXml.
    ''' </summary>
    Public Sub New(ByVal Value As String, ByVal valuetype As InputData)
        Select Case valuetype
            Case InputData.FileName
                _FileName = Value

                If IO.File.Exists(Value) Then
                    Dim serializer As New XmlRpcSerializer()

                    innerdoc = New Xml.XmlDocument
                    innerdoc.Load(Value)
                    LoadXML()
                End If
            Case InputData.XMLString
                innerdoc = New Xml.XmlDocument
                innerdoc.LoadXml(Value)
                LoadXML()
        End Select
    End Sub

    Private Sub LoadXML()
        ' The document's first child must be the value element itself, so a leading XML
        ' declaration or comment makes this check fail and nothing is loaded.
        If innerdoc.FirstChild.Name = "value" Then
            For Each TopLevelNode As Xml.XmlElement In innerdoc.FirstChild.ChildNodes
                Select Case TopLevelNode.Name
                    Case "struct"
                        For Each ChildMemberNode As Xml.XmlElement In TopLevelNode.ChildNodes
                            If ChildMemberNode.Name = "member" Then
                                ' In each member, the first child is its name and the second child
                                ' is its value, whose first child is the struct or array that is
                                ' passed on.
                                Dim StructName As String = ChildMemberNode.FirstChild.InnerText

                                If StructName = "version" Then
                                    _version = GetCollection(ChildMemberNode.ChildNodes(1).FirstChild)

                                ElseIf StructName = "objects" Then
                                    GetObjects(ChildMemberNode.ChildNodes(1).FirstChild)
                                End If
                            End If
                        Next
                End Select
            Next
        End If
    End Sub

    Private Sub GetObjects(ByVal MemberNode As Xml.XmlNode)
        Dim objList As New Hashtable
        If MemberNode.Name = "array" Then
            ' The array's first child is its data element, and each child of that element is a
            ' value wrapping one struct.
            For Each elementitem As Xml.XmlNode In MemberNode.FirstChild.ChildNodes
                Dim structData As Xml.XmlNode = elementitem.SelectSingleNode("struct")
                Dim newSnap As New XenSnapShotClass

                'get class, id, and snapshot information
                For Each dataitem As Xml.XmlNode In structData.ChildNodes
                    Dim memberName As Xml.XmlNode = dataitem.SelectSingleNode("name")
                    Dim memberDataItem As Xml.XmlNode = dataitem.SelectSingleNode("value")

                    'assign to correct property
                    If Not (memberName Is Nothing) Then
                        ' Members other than class, id and snapshot are ignored. Repeated snapshot
                        ' members are all appended.
                        Select Case memberName.InnerText
                            Case "class"
                                newSnap.Class = memberDataItem.InnerText

                            Case "id"
                                newSnap.id = memberDataItem.InnerText

                            Case "snapshot"
                                'need to convert result into singular XenAPI response
                                '   build response structure and deserialize as response.
                                Dim NewServer As New Xml.XmlDocument
                                ' Wrapping the raw value as a method response lets the XML-RPC
                                ' library turn it into .NET objects. Passing Nothing as the
                                ' expected type lets the serializer infer the type from the XML.
                                NewServer.LoadXml(ConvertToResponse(memberDataItem.OuterXml))
                                Dim tmp As XmlRpcResponse = serializer.DeserializeResponse(NewServer, Nothing)
                                newSnap.snapshots.Add(tmp.retVal)

                        End Select
                    End If
                Next

                'update object list
                If Not (newSnap.Class = String.Empty) Then
                    If _Objects.ContainsKey(newSnap.Class) Then
                        _Objects(newSnap.Class).Add(newSnap)
                    Else
                        Dim x As New Generic.List(Of XenSnapShotClass)
                        x.Add(newSnap)
                        _Objects.Add(newSnap.Class, x)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Flattens one struct level, mapping each member name to the InnerText of its value, so nested
    ''' content collapses to text; for example, a member whose value is a string 6 maps to "6".
    ''' Duplicate member names make Hashtable.Add throw.
    ''' </summary>
    Private Function GetCollection(ByVal StructNode As Xml.XmlNode) As Hashtable
        Dim Values As New Hashtable

        If StructNode.Name = "struct" Then
            For Each Node As Xml.XmlNode In StructNode.ChildNodes
                Dim macName As Xml.XmlNode = Node.SelectSingleNode("name")
                Dim macAddress As Xml.XmlNode = Node.SelectSingleNode("value")

                If Not (macName Is Nothing) Then
                    Values.Add(macName.InnerText, IIf(macAddress Is Nothing, Nothing, macAddress.InnerText))
                End If
            Next
        End If
        Return Values
    End Function

    ''' <summary>
    ''' Makes a single value fragment the only param of a methodResponse, so a fragment holding an
    ''' int of 1 becomes a full response whose return value is 1.
    ''' </summary>
    Public Function ConvertToResponse(ByVal Value As String) As String
        Dim tmp As String = ""

        tmp &= "<?xml version=""1.0""?>" & vbNewLine
        tmp &= "<methodResponse>" & vbNewLine
        tmp &= "<params>" & vbNewLine
        tmp &= "<param>" & vbNewLine
        tmp &= Value & vbNewLine
        tmp &= "</param>" & vbNewLine
        tmp &= "</params>" & vbNewLine
        tmp &= "</methodResponse>" & vbNewLine

        Return tmp
    End Function

End Class
