' Stand-in for the XenServer .NET SDK (namespace XenAPI): XML-RPC plumbing of the client.
' Calls go as HTTP POST to Session.Url; {Status, Value} answers are converted to the declared .NET types.

Namespace XenAPI

    Friend Module Rpc

        ' Sends one XML-RPC call and returns Value, or throws Failure with ErrorDescription.
        Function Send(s As Session, method As String, args As Object()) As Object
            Dim req As HttpWebRequest = WebRequest.Create(s.Url)
            req.Method = "POST"
            req.ContentType = "text/xml"
            req.Proxy = Nothing
            req.Timeout = s.Timeout
            req.ReadWriteTimeout = s.Timeout
            Dim body As Byte() = Encoding.UTF8.GetBytes(XmlRpcSerializer.SerializeRequest(method, args))
            req.ContentLength = body.Length
            Using st As Stream = req.GetRequestStream()
                st.Write(body, 0, body.Length)
            End Using
            Dim doc As New XmlDocument()
            Using resp As WebResponse = req.GetResponse(), rs As Stream = resp.GetResponseStream()
                doc.Load(rs)
            End Using
            Dim r As Hashtable = New XmlRpcSerializer().DeserializeResponse(doc, Nothing).retVal
            If CStr(r("Status")) = "Success" Then Return r("Value")
            Throw New Failure(Conv(r("ErrorDescription"), GetType(String())))
        End Function

        ' A call with the session reference as first parameter.
        Function [Call](s As Session, method As String, ParamArray args As Object()) As Object
            Dim a As New List(Of Object)(args)
            a.Insert(0, s.opaque_ref)
            Return Send(s, method, a.ToArray())
        End Function

        Function [Get](Of T)(s As Session, method As String, ParamArray args As Object()) As T
            Return Conv([Call](s, method, args), GetType(T))
        End Function

        ' A record read by its ref carries that ref, as the callers of get_record expect.
        Function Record(Of T)(s As Session, method As String, ref As String) As T
            Record = [Get](Of T)(s, method, ref)
            CObj(Record).opaque_ref = ref
        End Function

        ' Wire value (XML-RPC decoded) -> field or result type.
        Function Conv(o As Object, t As Type) As Object
            If o Is Nothing OrElse t Is GetType(Object) Then Return o
            If t.IsEnum Then
                Try
                    Return [Enum].Parse(t, CStr(o), True)
                Catch
                    Return [Enum].Parse(t, "unknown")
                End Try
            End If
            If t.IsPrimitive OrElse t Is GetType(String) OrElse t Is GetType(Date) Then Return Convert.ChangeType(o, t, CultureInfo.InvariantCulture)
            If t.IsArray Then
                Dim src As Object() = o
                Dim a As Array = Array.CreateInstance(t.GetElementType(), src.Length)
                For i As Integer = 0 To src.Length - 1
                    a.SetValue(Conv(src(i), t.GetElementType()), i)
                Next
                Return a
            End If
            Dim g As Type = If(t.IsGenericType, t.GetGenericTypeDefinition(), Nothing)
            Dim ta As Type() = t.GetGenericArguments()
            If g Is GetType(XenRef(Of )) Then Return Activator.CreateInstance(t, CStr(o))
            If g Is GetType(List(Of )) Then
                Dim l As IList = Activator.CreateInstance(t)
                For Each x As Object In CType(o, IEnumerable)
                    l.Add(Conv(x, ta(0)))
                Next
                Return l
            End If
            If g Is GetType(Dictionary(Of ,)) Then
                Dim d As IDictionary = Activator.CreateInstance(t)
                For Each e As DictionaryEntry In CType(o, IDictionary)
                    Dim v As Object = Conv(e.Value, ta(1))
                    If v IsNot Nothing AndAlso v.GetType().GetField("opaque_ref") IsNot Nothing Then v.opaque_ref = CStr(e.Key)
                    d(Conv(e.Key, ta(0))) = v
                Next
                Return d
            End If
            If TypeOf o Is Hashtable Then
                Dim c As Reflection.ConstructorInfo = t.GetConstructor(New Type() {GetType(Hashtable)})
                If c IsNot Nothing Then Return c.Invoke(New Object() {o})
                Dim r As Object = Activator.CreateInstance(t)
                Fill(r, o)
                Return r
            End If
            Return o
        End Function

        ' Fills a record's fields from an XML-RPC struct (keys = xapi field names).
        Sub Fill(r As Object, h As Hashtable)
            If h Is Nothing Then Return
            For Each f As Reflection.FieldInfo In r.GetType().GetFields()
                If h.ContainsKey(f.Name) Then f.SetValue(r, Conv(h(f.Name), f.FieldType))
            Next
        End Sub

        ' A record as XML-RPC struct for the create calls (int64 as strings, refs/enums as names).
        Function ToStruct(r As Object) As XmlRpcStruct
            Dim h As New XmlRpcStruct()
            For Each f As Reflection.FieldInfo In r.GetType().GetFields()
                Dim v As Object = f.GetValue(r)
                If v IsNot Nothing AndAlso f.Name <> "opaque_ref" Then h(f.Name) = If(TypeOf v Is Long, CStr(v), v)
            Next
            Return h
        End Function

    End Module

End Namespace
