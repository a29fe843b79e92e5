Option Explicit On
Option Strict On

Imports System
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

Public Class XENTripleDES
    ' Use TripleDES provider
    Private m_des As New TripleDESCryptoServiceProvider
    Private m_utf8 As New UTF8Encoding
    Private m_key As Byte()
    Private m_iv As Byte()

    Public Sub New(ByVal key() As Byte, ByVal iv() As Byte)
        m_key = key   ' Store key
        m_iv = iv     ' Store initialization vector
    End Sub

    ' Provide encryption by overload
    Public Function Encrypt(ByVal input() As Byte) As Byte()
        Return Transform(input, m_des.CreateEncryptor(m_key, m_iv))
    End Function

    ' Provide decryption by overload
    Public Function Decrypt(ByVal input() As Byte) As Byte()
        Return Transform(input, m_des.CreateDecryptor(m_key, m_iv))
    End Function

    ' Encrypt specified string
    Public Function Encrypt(ByVal text As String) As String
        ' Translate text to input binary array
        Dim input As Byte() = m_utf8.GetBytes(text)
        ' Encrypt
        Dim output As Byte() = Transform(input, m_des.CreateEncryptor(m_key, m_iv))
        ' Translate output binary array to Base64
        Dim result As String = Convert.ToBase64String(output)
        Return result
    End Function

    ' Decrypt specified Base64 string
    Public Function Decrypt(ByVal text As String) As String
        ' Translate Base64 to input binary array
        Dim input As Byte() = Convert.FromBase64String(text)
        ' Decrypt
        Dim output As Byte() = Transform(input, m_des.CreateDecryptor(m_key, m_iv))
        ' Translate output binary array to string
        Dim result As String = m_utf8.GetString(output)
        Return result
    End Function

    ' This is where real encryption and decryption takes place
    Private Function Transform(ByVal input() As Byte, _
    ByVal CryptoTransform As ICryptoTransform) As Byte()
        ' Create memory stream and use it to create crypto stream
        Dim memStream As MemoryStream = New MemoryStream()
        Dim cryptStream As CryptoStream = New CryptoStream(memStream, _
        CryptoTransform, CryptoStreamMode.Write)
        ' Encrypt or decrypt
        cryptStream.Write(input, 0, input.Length)
        cryptStream.FlushFinalBlock()
        ' Extract encrypted or decrypted data from memory stream
        memStream.Position = 0
        Dim result(CInt(memStream.Length - 1)) As Byte
        memStream.Read(result, 0, result.Length)
        ' Release resources
        memStream.Close()
        cryptStream.Close()
        ' Return output array
        Return result
    End Function

    Public Enum EnTags As Integer
        enDatumTag = 1
        enCompanyTag = 2
        enLizenzTypeTag = 3
        enAnzahlVMSTag = 4
    End Enum

    Public Function GetTagText(ByVal Tag As EnTags, ByVal SuchText As String, _
                    ByRef DestinationText As String) As Boolean
        Dim bRet As Boolean = True
        Dim iVonPos As Integer
        Dim iBisPos As Integer
        Dim strStartText As String = String.Empty
        Dim strEndText As String = String.Empty
        Select Case Tag
            Case EnTags.enDatumTag
                strStartText = "<Datum>"
                strEndText = "</Datum>"
            Case EnTags.enCompanyTag
                strStartText = "<Company>"
                strEndText = "</Company>"
            Case EnTags.enLizenzTypeTag
                strStartText = "<LizenzType>"
                strEndText = "</LizenzType>"
            Case EnTags.enAnzahlVMSTag
                strStartText = "<AnzahlVMS>"
                strEndText = "</AnzahlVMS>"
        End Select
        iVonPos = InStr(SuchText, strStartText)
        If iVonPos > 0 Then
            iBisPos = InStr(SuchText, strEndText)
            If iBisPos > 0 Then
                DestinationText = Mid(SuchText, iVonPos + Len(strStartText), iBisPos - (iVonPos + Len(strStartText)))
            Else
                bRet = False
            End If
        Else
            bRet = False
        End If
        Return bRet
    End Function

End Class
