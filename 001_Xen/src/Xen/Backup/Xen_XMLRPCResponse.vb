' Parses the text of one XML-RPC methodResponse into a flat name-to-value dictionary. The
' constructor loads the XML and, when the response's first child is params, hands it to
' LoadParams, which walks each struct member and stores its value; a fault response leaves the
' dictionary empty. Success, Status and Value then read the Status and Value members, Values
' splits an array result back into items, and OpaqueRef holds a reference found in Value.
Imports XenAPI
Imports System.Collections.Generic
Imports System.Xml


Namespace Xen.Backup
Public Class Xen_XMLRPCResponse

    ' Private Fields
    Private _OpaqueRef As String
    ''' <summary>
    ''' Filled only by LoadParams during construction; keys are the member names exactly as sent, so
    ''' lookups are case-sensitive.
    ''' </summary>
    Private _Params As Dictionary(Of String, Object)
    Private _XML As String

    ' Public Properties
    Public ReadOnly Property OpaqueRef As String
        Get
            Return _OpaqueRef
        End Get
    End Property

    Public ReadOnly Property Params As Dictionary(Of String, Object)
        Get
            Return _Params
        End Get
    End Property

    Public ReadOnly Property Success As Boolean
        Get
            ' Requires a Status member whose value equals Success; a fault or unparsed reply has
            ' no Status and so counts as failure.
            Return Params.ContainsKey("Status") AndAlso Params("Status") = "Success"
        End Get
    End Property

    Public ReadOnly Property Status As String
        Get
            If Params.ContainsKey("Status") Then
                Return Params("Status")
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property Value As String
        Get
            If Params.ContainsKey("Value") Then
                Return Params("Value")
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property XML As String
        Get
            Return _XML
        End Get
    End Property

    Public ReadOnly Property Values As List(Of String)
        Get
            Dim RtnVal As List(Of String)
            Dim Parts() As String
            Dim Kijk As String
            RtnVal = New List(Of String)
            If Params.ContainsKey("Value") Then
                ' Undoes the newline join done for array results. For an array of references A and
                ' B, Value holds A, newline, B, newline, and Values returns the two items A and B
                ' with the trailing empty piece dropped. A plain text Value comes back as a single
                ' item.
                Parts = Split(Params("Value"), vbNewLine)
                For Each Kijk In Parts
                    If Kijk <> String.Empty Then
                        RtnVal.Add(Kijk)
                    End If
                Next
            End If

            Return RtnVal
        End Get
    End Property

    ' Methods
    Public Sub New(Response As String)
        _OpaqueRef = String.Empty
        _Params = New Dictionary(Of String, Object)
        _XML = Response


        Dim XMLDoc As XmlDocument
        XMLDoc = New XmlDocument
        ' LoadXml throws on text that is not well-formed XML, such as the empty string left by a
        ' failed request, so the object cannot be built from it.
        XMLDoc.LoadXml(Response)

        For Each Node As XmlNode In XMLDoc.ChildNodes
            Select Case Node.Name
                Case "methodResponse"
                    Dim s As String
                    s = Node.ChildNodes(0).Name
                    Select Case s
                        Case "params"
                            LoadParams(Node.ChildNodes(0))
                        Case "fault"
                            Debug.Print("")
                        Case Else
                            Debug.Print("")
                    End Select
                Case Else

            End Select
        Next
    End Sub

    Private Function LoadParams(Params As XmlNode) As Boolean
        ' <params> element
        For Each X1 As XmlNode In Params
            ' <param> element
            For Each X2 As XmlNode In X1.ChildNodes
                ' <value> element
                Select Case X2.Name
                    Case "value"
                        For Each X3 As XmlNode In X2.ChildNodes
                            Select Case X3.Name
                                Case "struct"
                                    Dim Name As String
                                    Dim Value As Object
                                    ' Each member resets Name and Value, and the value is stored
                                    ' only once a name has been seen, so a name element must come
                                    ' before its value. A member with a repeated name makes
                                    ' Dictionary.Add throw.
                                    For Each X4 As XmlNode In X3.ChildNodes
                                        'member element
                                        If X4.Name = "member" Then
                                            Name = String.Empty
                                            Value = Nothing
                                            For Each X5 As XmlNode In X4.ChildNodes
                                                'value element
                                                Select Case X5.Name
                                                    Case "name"
                                                        Name = X5.InnerText
                                                    Case "value"
                                                        If X5.HasChildNodes Then
                                                            Select Case X5.ChildNodes(0).Name
                                                                ' Array items are concatenated, each followed by a
                                                                ' newline, which Values later splits apart; the &=
                                                                ' on a Nothing Object starts from an empty string.
                                                                Case "array"
                                                                    Select Case X5.ChildNodes(0).ChildNodes(0).Name
                                                                        Case "data"
                                                                            For Each X6 As XmlNode In X5.ChildNodes(0).ChildNodes(0)
                                                                                Value &= X6.InnerText & vbNewLine
                                                                            Next
                                                                    End Select
                                                                ' Untyped text is taken as a string. When the member
                                                                ' is named Value and its text starts with
                                                                ' OpaqueRef:, it is also kept as OpaqueRef, which is
                                                                ' how a login reply exposes its session ID.
                                                                Case "#text"
                                                                    Value &= X5.InnerText
                                                                    If Name = "Value" AndAlso TypeOf Value Is String AndAlso X5.InnerText.StartsWith("OpaqueRef:") Then
                                                                        _OpaqueRef = X5.InnerText
                                                                    End If
                                                                Case "struct"
                                                                    ' A nested struct is kept as the raw XML of its
                                                                    ' first child element only and is not parsed
                                                                    ' further.
                                                                    Value = X5.ChildNodes(0).InnerXml
                                                                ' Typed children such as string or int get no value
                                                                ' here, so their member is stored with Nothing.
                                                                Case Else
                                                                    Debug.Print("")
                                                            End Select
                                                        End If
                                                        If Name <> String.Empty Then
                                                            _Params.Add(Name, Value)
                                                        End If
                                                    Case Else
                                                        Debug.Print("")
                                                End Select
                                            Next
                                        Else
                                            Debug.Print("")
                                        End If
                                    Next
                                Case Else
                                    Debug.Print("")
                            End Select
                        Next
                    Case Else
                        Debug.Print("")
                End Select
            Next
        Next
    End Function

End Class
End Namespace
