#Region "Imports"

Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

#End Region

Namespace Xen.Backup

    Public Class Security

        ''' <summary>
        ''' Nimmt das verschlüsselte Passwort
        ''' Testet ob es sich um ein verschlüsseltes Passwort handelt
        ''' und gibt das entschlüsselte Passwort zurück
        ''' </summary>
        ''' <param name="CryptedPassword"></param>
        ''' <returns>String</returns>
        ''' <remarks>
        ''' - Testet ob es sich um ein verschlüsseltes Passwort handelt
        ''' - Gibt das entschlüsselte Passwort zurück
        ''' </remarks>
        Public Shared Function DecryptPassword(ByVal CryptedPassword As String) As String
            Dim Password As String = String.Empty
            If CryptedPassword <> String.Empty Then
                Try
                    Dim alg As New RijndaelManaged()
                    Dim BLKSZ As Integer = 16
                    ' Passwort
                    Dim HashedPassword As String = "<PASSWORD-KEY-PLACEHOLDER>"
                    ' HASH erstellen
                    Dim Parr() As Byte
                    Dim MD5 As New MD5CryptoServiceProvider()
                    ' hash $password
                    Parr = MD5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(HashedPassword))
                    MD5.Clear()

                    ' decode $ciphertext
                    Dim ciphertext As Byte()
                    ciphertext = Convert.FromBase64String(CryptedPassword)

                    ' create memory stream ( to the encoded blob )
                    Dim ciphertextStream As New IO.MemoryStream(ciphertext)

                    ' iv, first 16 bytes of the encrypted blob
                    Dim iv(15) As Byte
                    ciphertextStream.Read(iv, 0, BLKSZ)

                    ' set the IV and key
                    alg.IV = iv
                    ' key is the hashed password
                    alg.Key = Parr

                    ' create decryptor
                    Dim decryptor As ICryptoTransform = alg.CreateDecryptor
                    Dim DecryptStream As New CryptoStream(ciphertextStream, decryptor, CryptoStreamMode.Read)

                    ' create byte array
                    Dim decrypted(CInt(ciphertextStream.Length - BLKSZ)) As Byte

                    ' read the decrypted data
                    Dim Clength As Integer = DecryptStream.Read(decrypted, 0, decrypted.Length)
                    ' output to string !
                    Password = System.Text.Encoding.UTF8.GetString(decrypted, 0, Clength)
                    DecryptStream.Close()
                    alg.Clear()
                Catch ex As Exception
                    Password = String.Empty
                End Try
            End If
            Return Password
        End Function

        ''' <summary>
        ''' Nimmt das Passwort und gibt es verschlüsselt zurück
        ''' </summary>
        ''' <param name="Password"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function EncryptPassword(ByVal Password As String) As String
            Dim EncryptedPassword As String = String.Empty
            If Password <> String.Empty Then
                Dim alg As New RijndaelManaged()
                ' Passwort
                Dim HashedPassword As String = "<PASSWORD-KEY-PLACEHOLDER>"
                ' HASH erstellen
                Dim Parr() As Byte
                Dim MD5 As New MD5CryptoServiceProvider()
                ' hash $password
                Parr = MD5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(HashedPassword))
                MD5.Clear()

                alg.Key = Parr
                alg.GenerateIV()

                Dim IV As Byte() = alg.IV
                Dim outStream As New IO.MemoryStream()
                ' pass the IV without encrypting it
                outStream.Write(IV, 0, IV.Length)

                Dim encryptor As ICryptoTransform = alg.CreateEncryptor
                Dim encryptStream As New CryptoStream(outStream, encryptor, CryptoStreamMode.Write)

                Dim inData() As Byte = System.Text.Encoding.UTF8.GetBytes(Password)
                encryptStream.Write(inData, 0, inData.Length)

                encryptStream.FlushFinalBlock()

                Dim outData() As Byte = outStream.ToArray
                ' convert to base64 string
                EncryptedPassword = Convert.ToBase64String(outData)
                encryptStream.Close()
                alg.Clear()
            End If
            Return EncryptedPassword
        End Function

    End Class

End Namespace
