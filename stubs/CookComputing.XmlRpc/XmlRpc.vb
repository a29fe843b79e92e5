' Stand-in for XML-RPC.NET (CookComputing.XmlRpc): the one XML-RPC codec of the project,
' used by OVAFormatV2 (ova.xml), the XenAPI stand-in client and the stand-in server.

Namespace CookComputing.XmlRpc

    Public Class XmlRpcStruct
        Inherits Hashtable
    End Class

    Public Class XmlRpcResponse
        Public retVal As Object
        Public Sub New(retVal As Object)
            Me.retVal = retVal
        End Sub
    End Class

    Public Class XmlRpcSerializer

        ''' <summary>
        ''' The returnType argument is ignored here, and the value comes back as parsed, whereas
        ''' XML-RPC.NET maps it to that type.
        ''' </summary>
        Public Function DeserializeResponse(doc As XmlDocument, returnType As Type) As XmlRpcResponse
            Dim fault As XmlNode = doc.SelectSingleNode("/methodResponse/fault/value")
            If fault IsNot Nothing Then
                Dim f As Hashtable = TryCast(ParseValue(fault), Hashtable)
                If f Is Nothing Then Throw New Exception("XML-RPC fault")
                ' A fault throws a plain Exception with code and text only in its message, where
                ' XML-RPC.NET throws XmlRpcFaultException carrying FaultCode and FaultString.
                Throw New Exception("XML-RPC fault " & CStr(f("faultCode")) & ": " & CStr(f("faultString")))
            End If
            Dim v As XmlNode = doc.SelectSingleNode("/methodResponse/params/param/value")
            If v Is Nothing Then Throw New Exception("XML-RPC response without value")
            Return New XmlRpcResponse(ParseValue(v))
        End Function

        Public Shared Function SerializeRequest(methodName As String, params As Object()) As String
            Dim sb As New StringBuilder("<?xml version=""1.0""?><methodCall><methodName>")
            sb.Append(SecurityElement.Escape(methodName)).Append("</methodName><params>")
            If params IsNot Nothing Then
                For Each p As Object In params
                    sb.Append("<param>").Append(SerializeValue(p)).Append("</param>")
                Next
            End If
            Return sb.Append("</params></methodCall>").ToString()
        End Function

        Public Shared Function DeserializeRequest(xml As String, ByRef methodName As String) As Object()
            Dim doc As New XmlDocument()
            doc.LoadXml(xml)
            methodName = doc.SelectSingleNode("/methodCall/methodName").InnerText.Trim()
            Dim l As New List(Of Object)
            For Each v As XmlNode In doc.SelectNodes("/methodCall/params/param/value")
                l.Add(ParseValue(v))
            Next
            Return l.ToArray()
        End Function

        Public Shared Function SerializeResponse(value As Object) As String
            Return "<?xml version=""1.0""?><methodResponse><params><param>" & SerializeValue(value) & "</param></params></methodResponse>"
        End Function

        Public Shared Function SerializeValue(value As Object) As String
            Dim sb As New StringBuilder()
            WriteValue(sb, value)
            Return sb.ToString()
        End Function

        Private Shared Sub WriteValue(sb As StringBuilder, v As Object)
            sb.Append("<value>")
            If v Is Nothing Then
            ElseIf TypeOf v Is String Then
                sb.Append(SecurityElement.Escape(v))
            ElseIf TypeOf v Is Boolean Then
                sb.Append("<boolean>").Append(If(v, "1", "0")).Append("</boolean>")
            ElseIf TypeOf v Is Integer OrElse TypeOf v Is Long Then
                ' Long values are written as i4 here, even outside the Integer range, while
                ' XML-RPC.NET writes Int64 as i8.
                sb.Append("<i4>").Append(CLng(v).ToString(CultureInfo.InvariantCulture)).Append("</i4>")
            ElseIf TypeOf v Is Double Then
                sb.Append("<double>").Append(CDbl(v).ToString("R", CultureInfo.InvariantCulture)).Append("</double>")
            ElseIf TypeOf v Is Date Then
                sb.Append("<dateTime.iso8601>").Append(CDate(v).ToUniversalTime().ToString("yyyyMMdd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture)).Append("</dateTime.iso8601>")
            ElseIf TypeOf v Is Byte() Then
                sb.Append("<base64>").Append(Convert.ToBase64String(v)).Append("</base64>")
            ElseIf TypeOf v Is IDictionary Then
                sb.Append("<struct>")
                For Each e As DictionaryEntry In CType(v, IDictionary)
                    sb.Append("<member><name>").Append(SecurityElement.Escape(CStr(e.Key))).Append("</name>")
                    WriteValue(sb, e.Value)
                    sb.Append("</member>")
                Next
                sb.Append("</struct>")
            ElseIf TypeOf v Is IEnumerable Then
                sb.Append("<array><data>")
                For Each o As Object In CType(v, IEnumerable)
                    WriteValue(sb, o)
                Next
                sb.Append("</data></array>")
            Else
                ' Any other object becomes the text of its ToString here, whereas XML-RPC.NET maps
                ' the public members of a class or structure to a struct.
                sb.Append(SecurityElement.Escape(v.ToString()))
            End If
            sb.Append("</value>")
        End Sub

        Public Shared Function ParseValue(valueNode As XmlNode) As Object
            Dim t As XmlElement = Nothing
            For Each n As XmlNode In valueNode.ChildNodes
                If n.NodeType = XmlNodeType.Element Then t = n : Exit For
            Next
            If t Is Nothing Then Return valueNode.InnerText
            Dim s As String = t.InnerText
            Select Case t.Name
                Case "string" : Return s
                Case "i4", "int" : Return Integer.Parse(s.Trim(), CultureInfo.InvariantCulture)
                Case "i8" : Return Long.Parse(s.Trim(), CultureInfo.InvariantCulture)
                Case "boolean" : Return s.Trim() = "1" OrElse s.Trim().ToLower() = "true"
                Case "double" : Return Double.Parse(s.Trim(), CultureInfo.InvariantCulture)
                Case "base64" : Return Convert.FromBase64String(s.Trim())
                Case "dateTime.iso8601"
                    Dim d As Date
                    Dim st As DateTimeStyles = DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal
                    If Date.TryParseExact(s.Trim(), New String() {"yyyyMMdd'T'HH:mm:ss'Z'", "yyyyMMdd'T'HH:mm:ss", "yyyyMMdd'T'HH:mm:ssK", "yyyy-MM-dd'T'HH:mm:ssK", "yyyy-MM-dd'T'HH:mm:ss"}, CultureInfo.InvariantCulture, st, d) Then Return d
                    Return Date.Parse(s.Trim(), CultureInfo.InvariantCulture, st)
                Case "struct"
                    Dim h As New XmlRpcStruct()
                    For Each m As XmlNode In t.SelectNodes("member")
                        Dim v As XmlNode = m.SelectSingleNode("value")
                        h(m.SelectSingleNode("name").InnerText) = If(v Is Nothing, Nothing, ParseValue(v))
                    Next
                    Return h
                Case "array"
                    Dim l As New List(Of Object)
                    For Each v As XmlNode In t.SelectNodes("data/value")
                        l.Add(ParseValue(v))
                    Next
                    Return l.ToArray()
            End Select
            Throw New Exception("XML-RPC: unknown type " & t.Name)
        End Function

    End Class

End Namespace
