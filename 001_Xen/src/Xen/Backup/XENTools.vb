' Performs one XenServer XML-RPC call over a raw HTTP POST. SendToXen logs in with the server's
' stored credentials, sends the command with the new session ID as its only parameter, and logs
' out again. BuildMethodCall produces each request body as a string, and SendRequest posts it to
' the server's download URI and collects the whole reply text. Xen_XMLRPCResponse parses each
' reply, and its OpaqueRef supplies the session ID for the follow-up calls.
Imports XenAPI
Imports System.Xml
Imports System.Net
Imports System.IO

Namespace Xen.Backup
Public Class XENTools

    ''' <summary>
    ''' Builds the request by string concatenation. Only String arguments get a typed string
    ''' element, escaped so characters such as &lt; and &amp; survive; any other argument yields an
    ''' empty value element. An empty Args array gives an empty params block.
    ''' </summary>
    Private Shared Function BuildMethodCall(Command As String, Args() As Object) As String
        Dim XMLString As String
        Dim Arg As Object
        XMLString = "<?xml version='1.0'?>"
        XMLString += "<methodCall>"
        XMLString += "<methodName>" & Command & "</methodName>"
        XMLString += "<params>"

        For Each Arg In Args
            XMLString += "<param>"
            XMLString += "<value>"
            Select Case True
                Case TypeOf Arg Is String
                    XMLString += "<string>" & System.Security.SecurityElement.Escape(Arg.ToString) & "</string>"
                Case Else
                    'Do Nothing
            End Select
            XMLString += "</value>"
            XMLString += "</param>"
        Next
        XMLString += "</params>"
        XMLString += "</methodCall>"
        Return XMLString
    End Function

    ''' <summary>
    ''' Returns True with the full reply in Result, or False with Result empty when any step throws,
    ''' so callers must check the return value before parsing.
    ''' </summary>
    Private Shared Function SendRequest(Server As XENServer, MethodCall As String, ByRef Result As String) As Boolean
        Dim Stream As Stream
        Dim TotalBytesRead As Long
        Dim BytesRead As Integer
        Dim SendBuffer() As Byte
        Dim Buffer() As Byte
        Dim BinReader As BinaryReader
        Dim XENRequest As HttpWebRequest
        Dim XENResponse As HttpWebResponse
        Dim ContentLength As Long
        Dim ResultBuffer As String
        Dim Str As String
        Try
            XENRequest = WebRequest.Create(Server.GetDownloadURI)
            XENRequest.Method = "POST"

            SendBuffer = System.Text.Encoding.UTF8.GetBytes(MethodCall)
            XENRequest.ContentLength = SendBuffer.Length

            Stream = XENRequest.GetRequestStream()
            Stream.Write(SendBuffer, 0, SendBuffer.Length)
            Stream.Close()

            XENResponse = XENRequest.GetResponse
            Stream = XENResponse.GetResponseStream
            BinReader = New BinaryReader(Stream)
            ResultBuffer = String.Empty
            TotalBytesRead = 0
            ' Reads in chunks of up to 32769 bytes, because ReDim takes an upper bound and not a
            ' length. Each converted chunk is appended until the stream ends or, when the server
            ' sent a Content-Length, until that many bytes have arrived; ContentLength is -1 when
            ' the header is absent.
            ReDim Buffer(32768)
            ContentLength = XENResponse.ContentLength
            While True
                BytesRead = BinReader.Read(Buffer, 0, Buffer.Length)
                TotalBytesRead += BytesRead
                If BytesRead <= 0 Then
                    Exit While
                End If
                Str = BinaryTool.GetStringFromBytes(Buffer, 0, BytesRead)
                ResultBuffer &= Str

                If ContentLength > -1 AndAlso TotalBytesRead >= ContentLength Then
                    Exit While
                End If
            End While
            BinReader.Close()
            XENResponse.Close()
            Result = ResultBuffer
            Return True
        Catch ex As Exception
            If BinReader IsNot Nothing Then BinReader.Close()
            If XENResponse IsNot Nothing Then XENResponse.Close()
        End Try
        Result = String.Empty
        Return False
    End Function

    Public Shared Function SendToXen(Server As XENServer, Command As String, Args() As Object) As Xen_XMLRPCResponse
        Dim MethodCall As String
        Dim RetVal As String
        Dim Sess As Xen_XMLRPCResponse
        Dim RetV As Xen_XMLRPCResponse
        Dim SessionID As String
        Try
            MethodCall = String.Empty
            ' MethodCall is reused as the output buffer for every reply. Nothing is returned when
            ' the login or command request fails, or when the login reply lacks Success.
            If SendRequest(Server, BuildMethodCall("session.login_with_password", {Server.ServerUserName, Server.ServerPassword}), MethodCall) Then
                Sess = New Xen_XMLRPCResponse(MethodCall)
                If Sess.Success Then ' Yes, you are logged in on the server and can do whatever
                    SessionID = Sess.OpaqueRef
                    Try
                        If SendRequest(Server, BuildMethodCall(Command, {SessionID}), MethodCall) Then
                            Return New Xen_XMLRPCResponse(MethodCall)
                        End If
                    Catch UhOh As Exception
                        MessageBox.Show(UhOh.Message, "SendToXen", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Finally
                        ' Runs even after the Return above, so the session is closed whenever
                        ' login succeeded; the logout reply is discarded.
                        SendRequest(Server, BuildMethodCall("session.logout", {SessionID}), MethodCall)
                    End Try
                Else
                    ' No, you didn't
                End If
            Else
                ' We don't know if you succeeded
            End If
            Return Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SendToXen", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
        End Try
    End Function

End Class
End Namespace
