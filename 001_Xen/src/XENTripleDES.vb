Imports System
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

''' <summary>
''' Wraps TripleDES with one key and IV fixed at construction; each call builds a fresh encryptor or
''' decryptor, so calls share no cipher state.
''' </summary>
Friend Class XENTripleDES
    Private m_des As New TripleDESCryptoServiceProvider()
    Private m_utf8 As New UTF8Encoding()

    Private m_key() As Byte
    Private m_iv() As Byte

    Public Enum EnTags As Integer
        enDatumTag = 1
        enCompanyTag = 2
        enLizenzTypeTag = 3
        enAnzahlVMSTag = 4

    End Enum

    ''' <summary>
    ''' The arrays are kept as given; the key must be 16 or 24 bytes and the IV 8 bytes, or creating
    ''' the transform throws.
    ''' </summary>
    Public Sub New(ByVal key() As Byte, ByVal iv() As Byte)
        Me.m_key = key
        Me.m_iv = iv
    End Sub

    ''' <summary>
    ''' Provider defaults apply (CBC, PKCS7), so output is always padded to whole 8-byte blocks: 5
    ''' input bytes give 8, and 8 give 16 because a full padding block is added.
    ''' </summary>
    Public Function Encrypt(ByVal input() As Byte) As Byte()
        Return Transform(input, m_des.CreateEncryptor(m_key, m_iv))
    End Function

    Public Function Decrypt(ByVal input() As Byte) As Byte()
        Return Transform(input, m_des.CreateDecryptor(m_key, m_iv))
    End Function

    ''' <summary>
    ''' Text goes UTF-8, then encrypt, then Base64; Decrypt(String) reverses exactly these steps, so
    ''' only strings produced this way round-trip.
    ''' </summary>
    Public Function Encrypt(ByVal text As String) As String
        Dim input() As Byte = m_utf8.GetBytes(text)
        Dim output() As Byte = Transform(input, _
       m_des.CreateEncryptor(m_key, m_iv))
        Return Convert.ToBase64String(output)
    End Function

    Public Function Decrypt(ByVal text As String) As String
        Dim input() As Byte = Convert.FromBase64String(text)
        Dim output() As Byte = Transform(input, _
           m_des.CreateDecryptor(m_key, m_iv))
        Return m_utf8.GetString(output)
    End Function

    Private Function Transform(ByVal input() As Byte, ByVal _
       CryptoTransform As ICryptoTransform) As Byte()
        Dim OutputArray() As Byte

        ' create the necessary streams
        Dim memStream As New MemoryStream()
        Dim cryptStream As New CryptoStream(memStream, _
            CryptoTransform, CryptoStreamMode.Write)
        ' transform the bytes as requested
        cryptStream.Write(input, 0, input.Length)
        ' FlushFinalBlock emits the last, padded block; without it the final block would be
        ' missing from the memory stream.
        cryptStream.FlushFinalBlock()
        ' Read the memory stream and convert it back into byte array
        memStream.Position = 0
        ' Upper bound Length - 1 sizes the array to exactly the bytes written.
        ReDim OutputArray(memStream.Length - 1)
        memStream.Read(OutputArray, 0, OutputArray.Length)
        ' clean up
        memStream.Close()
        cryptStream.Close()
        ' return the result
        Return OutputArray
    End Function
    ''' <summary>
    ''' Returns the text between the first start tag and the first end tag, both found with 1-based
    ''' InStr; e.g. "&lt;Company&gt;Demo&lt;/Company&gt;": start at 1, content from 1+9=10, end tag
    ''' at 14, length 14-10=4 gives "Demo". The end tag is looked up from the beginning of the text,
    ''' so it must follow the start tag. On False, DestinationText is left unchanged.
    ''' </summary>
    Public Function GetTagText(ByVal Tag As EnTags, ByVal SuchText As String, ByRef DestinationText As String) As Boolean
        Dim Result As Boolean = True
        Dim iStartPos As Integer
        Dim StartTag As String = String.Empty
        Dim EndTag As String = String.Empty
        Dim iEndPos As Integer
        iStartPos = 0
        iEndPos = 0
        Select Case Tag
            Case EnTags.enDatumTag
                StartTag = "<Datum>"
                EndTag = "</Datum>"
            Case EnTags.enCompanyTag
                StartTag = "<Company>"
                EndTag = "</Company>"
            Case EnTags.enLizenzTypeTag
                StartTag = "<LizenzType>"
                EndTag = "</LizenzType>"
            Case EnTags.enAnzahlVMSTag
                StartTag = "<AnzahlVMS>"
                EndTag = "</AnzahlVMS>"
        End Select
        iStartPos = InStr(SuchText, StartTag, CompareMethod.Binary)

        If iStartPos > 0 Then
            iEndPos = InStr(SuchText, EndTag, CompareMethod.Binary)
            If iEndPos > 0 Then
                DestinationText = Mid(SuchText, iStartPos + Len(StartTag), iEndPos - (iStartPos + Len(StartTag)))
            Else
                Result = False
            End If

        Else
            Result = False
        End If
        Return Result
    End Function
End Class
