Imports Microsoft.Win32
Imports System.Threading
Imports System.Windows.Forms

Namespace Xen.Backup
''' <summary>
''' Each setting is a shared property that reads or writes the Windows registry on every access, so
''' nothing is cached and a value written by one caller shows up on the next read. Registry.GetValue
''' returns the given default when the value name is missing and Nothing when the whole key is
''' missing. Registry.SetValue creates the key when it does not exist.
''' </summary>
Public Class XENBackupSettings
    ''' <summary>
    ''' Per-user root. It holds paths remembered between sessions, such as the last backup folder
    ''' and the last import or export files.
    ''' </summary>
    Private Const m_RegRootCU As String = "HKEY_CURRENT_USER\Software\Evrolor\XENBackup"
    ''' <summary>
    ''' Machine-wide root shared by every user. Writing under HKEY_LOCAL_MACHINE needs write access
    ''' to that hive, otherwise the setters throw.
    ''' </summary>
    Private Const m_RegRootLM As String = "HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup"

    Public Shared Property LastBackupPath() As String
        Get
            ' Falls back to the user's Documents folder until a path has been stored.
            Return CStr(My.Computer.Registry.GetValue(m_RegRootCU, "LastBackupPath", System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)))
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue(m_RegRootCU, "LastBackupPath", Value)
        End Set
    End Property

    Public Shared Property TaskPriority() As Threading.ThreadPriority
        Get
            ' The setter stores the enum as its integer value, and the boxed Integer read back is
            ' cast to ThreadPriority. Normal is returned when the value name is missing.
            Return CType(My.Computer.Registry.GetValue(m_RegRootLM, "TaskPriority", ThreadPriority.Normal), ThreadPriority)
        End Get
        Set(ByVal Value As Threading.ThreadPriority)
            ' CInt stores the numeric enum value rather than its name, which is what the cast in
            ' the getter expects.
            My.Computer.Registry.SetValue(m_RegRootLM, "TaskPriority", CInt(Value))
        End Set
    End Property

    Public Shared Property InstallDate() As Date
        Get
            ' The date is stored encrypted with XENTripleDES under the value name Connection. The
            ' setter builds the same key and IV arrays, so a stored value can only be decrypted
            ' while both places stay identical.
            Dim cle As New XENTripleDES _
            (New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}, _
            New Byte() {8, 7, 6, 5, 4, 3, 2, 1})

            Try
                Dim dt As String
                ' A missing value yields the empty default, so the decrypt branch is skipped.
                dt = CStr(My.Computer.Registry.GetValue(m_RegRootLM, "Connection", String.Empty))
                If dt <> String.Empty Then
                    ' A failure to decrypt, or to turn the text into a Date, is caught below and
                    ' returns Nothing, which for a Date is its default value.
                    Dim strDecrypt As String = cle.Decrypt(dt)
                    ' CDate parses with the current culture, as CStr did when writing. The text
                    ' therefore round-trips only when both run under a compatible date format.
                    If IsDate(CDate(strDecrypt)) Then
                        Return CDate(strDecrypt)
                    Else
                        Return Nothing
                    End If
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As Date)
            Dim cle As New XENTripleDES _
            (New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}, _
            New Byte() {8, 7, 6, 5, 4, 3, 2, 1})

            ' CStr formats the date with the current culture before encryption. The getter depends
            ' on parsing this exact text back.
            Dim strCrypted As String = cle.Encrypt(CStr(Value))
            My.Computer.Registry.SetValue(m_RegRootLM, "Connection", strCrypted)
        End Set
    End Property

    Public Shared Property LastImportFile() As String
        Get
            ' Returns an empty string when nothing has been remembered yet, so callers treat empty
            ' as no previous file.
            Return CStr(My.Computer.Registry.GetValue(m_RegRootCU, "LastImportFile", String.Empty))
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue(m_RegRootCU, "LastImportFile", Value)
        End Set
    End Property

    Public Shared Property LastMetaExportFile() As String
        Get
            ' Same pattern as LastImportFile: an empty string means there was no earlier export.
            Return CStr(My.Computer.Registry.GetValue(m_RegRootCU, "LastMetaExportFile", String.Empty))
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue(m_RegRootCU, "LastMetaExportFile", Value)
        End Set
    End Property

    Public Shared Property LastMetaPoolExportFile() As String
        Get
            Return CStr(My.Computer.Registry.GetValue(m_RegRootCU, "LastMetaPoolExportFile", String.Empty))
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue(m_RegRootCU, "LastMetaPoolExportFile", Value)
        End Set
    End Property


    Public Shared Property DatabasePath() As String
        Get
            ' The default is a data folder next to the executable. For example, an application
            ' started from C:\App gets C:\App\data.
            Dim _result As Object = My.Computer.Registry.GetValue(m_RegRootLM, "DatabasePath", System.IO.Path.Combine(Application.StartupPath, "data"))
            ' GetValue returns Nothing, not the default, when the key itself is missing, so the
            ' same fallback is applied again here.
            If _result Is Nothing Then _result = System.IO.Path.Combine(Application.StartupPath, "data")
            Return CStr(_result)
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue(m_RegRootLM, "DatabasePath", Value)
        End Set
    End Property

    Public Shared Property DeleteEventLog() As Boolean
        Get
            ' The stored text is compared with "1", so only the exact string "1" reads as True and
            ' any other text reads as False. With no stored value, the default "1" makes the
            ' result True.
            Dim _result As Object = My.Computer.Registry.GetValue(m_RegRootLM, "DeleteEventLog", "1") = "1"
            If _result Is Nothing Then
                Return True
            Else
                Return CBool(_result)
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' Stored as the string "1" or "0", matching the comparison in the getter.
            My.Computer.Registry.SetValue(m_RegRootLM, "DeleteEventLog", IIf(Value = True, "1", "0"))
        End Set
    End Property

    Public Shared Property XenEventListener() As Boolean
        Get
            ' Uses the same encoding as DeleteEventLog: the string "1" means on, anything else
            ' means off, and a missing value means on.
            Dim _result As Object = My.Computer.Registry.GetValue(m_RegRootLM, "XenEventListener", "1") = "1"
            If _result Is Nothing Then
                Return True
            Else
                Return CBool(_result)
            End If
        End Get
        Set(ByVal Value As Boolean)
            My.Computer.Registry.SetValue(m_RegRootLM, "XenEventListener", IIf(Value = True, "1", "0"))
        End Set
    End Property

    Public Shared Property DeleteEventLogDays() As Integer
        Get
            ' Stored as text, because the setter uses CStr, and converted back with CInt. With no
            ' value, the default "50" gives 50 days. Stored text that is not a number makes CInt
            ' throw.
            Dim _result As Object = My.Computer.Registry.GetValue(m_RegRootLM, "DeleteEventLogDays", "50")
            If _result Is Nothing Then
                Return 50
            Else
                Return CInt(_result)
            End If
        End Get
        Set(ByVal Value As Integer)
            My.Computer.Registry.SetValue(m_RegRootLM, "DeleteEventLogDays", CStr(Value))
        End Set
    End Property


    Public Shared Property DeleteEventLogKeepErrors() As Boolean
        Get
            ' Uses the same "1"/"0" string encoding as DeleteEventLog and reads as True when the
            ' value is missing.
            Dim _result As Object = My.Computer.Registry.GetValue(m_RegRootLM, "DeleteEventLogKeepErrors", "1") = "1"
            If _result Is Nothing Then
                Return True
            Else
                Return CBool(_result)
            End If
        End Get
        Set(ByVal Value As Boolean)
            My.Computer.Registry.SetValue(m_RegRootLM, "DeleteEventLogKeepErrors", IIf(Value = True, "1", "0"))
        End Set
    End Property




    Public Shared Property DatabaseForcedFile() As String
        Get
            Dim db As String
            db = CStr(My.Computer.Registry.GetValue(m_RegRootLM, "DatabaseForcedFile", String.Empty))
            ' A Nothing result, possible when the key is missing, is turned into an empty string
            ' so the empty check below covers both cases.
            If db Is Nothing Then db = String.Empty
            ' An empty or unset value falls back to database.db3 inside DatabasePath. With the
            ' default path C:\App\data this gives C:\App\data\database.db3.
            If db = String.Empty Then
                db = System.IO.Path.Combine(DatabasePath, "database.db3")
            End If
            Return db
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue(m_RegRootLM, "DatabaseForcedFile", Value)
        End Set
    End Property

    Public Shared Property SingleTask() As Integer
        Get
            ' Reads as 0 when the value is missing.
            Return CInt(My.Computer.Registry.GetValue(m_RegRootLM, "SingleTask", 0))
        End Get
        Set(ByVal Value As Integer)
            My.Computer.Registry.SetValue(m_RegRootLM, "SingleTask", Value)
        End Set
    End Property
    Public Shared Property ServicePort() As Integer
        Get
            Dim DefaultValue As Integer = 5000
            ' Both a missing key and a stored 0 fall back to port 5000. Any other stored number is
            ' returned as it is, for example 8080 stays 8080.
            Dim _result As Object = My.Computer.Registry.GetValue(m_RegRootLM, "ServicePort", DefaultValue)
            If _result Is Nothing Then
                Return DefaultValue
            Else
                If _result = 0 Then Return DefaultValue
                Return CInt(_result)
            End If
        End Get
        Set(ByVal Value As Integer)
            My.Computer.Registry.SetValue(m_RegRootLM, "ServicePort", Value)
        End Set
    End Property

    Public Shared Property ServiceHost() As String
        Get
            Dim DefaultValue As String = "127.0.0.1"
            Dim _result As Object = My.Computer.Registry.GetValue(m_RegRootLM, "ServiceHost", DefaultValue)
            If _result Is Nothing Then
                Return DefaultValue
            Else
                ' A stored value that is empty or only whitespace also falls back to the loopback
                ' address 127.0.0.1. Non-blank values are returned untrimmed.
                If _result.ToString.Trim = String.Empty Then Return DefaultValue
                Return CStr(_result)
            End If
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue(m_RegRootLM, "ServiceHost", Value)
        End Set
    End Property

    ' --------------------------------------------
    ' SMTP
    ' --------------------------------------------

    Public Shared Property SMTPEnabled() As Boolean
        Get
            ' SMTP settings live in an SMTP subkey of the machine root. Enabled is a DWORD: any
            ' nonzero number reads as True, and a missing value reads as False.
            Return CBool(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Enabled", 0))
        End Get
        Set(ByVal Value As Boolean)
            ' The explicit DWord kind keeps the value numeric, which suits the CBool conversion in
            ' the getter.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Enabled", IIf(Value = True, 1, 0), RegistryValueKind.DWord)
        End Set
    End Property

    Public Shared Property SMTPServer() As String
        Get
            Return CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Server", String.Empty))
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Server", Value, RegistryValueKind.String)
        End Set
    End Property

    Public Shared Property SMTPPort() As Integer
        Get
            ' Port 25 is returned when no port has been stored.
            Return CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Port", 25))
        End Get
        Set(ByVal Value As Integer)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Port", Value, RegistryValueKind.DWord)
        End Set
    End Property

    Public Shared Property SMTPRecipients() As String
        Get
            ' Recipients are kept as one string exactly as written, and no splitting happens here.
            Return CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Recipients", String.Empty))
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Recipients", Value, RegistryValueKind.String)
        End Set
    End Property

    Public Shared Property SMTPSender() As String
        Get
            Return CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Sender", String.Empty))
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Sender", Value, RegistryValueKind.String)
        End Set
    End Property


    Public Shared Property SMTPSenderDisplayName() As String
        Get
            ' This display name is returned until another one has been stored.
            Return CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "SenderDisplayName", "Evrolor XENBackup"))
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "SenderDisplayName", Value, RegistryValueKind.String)
        End Set
    End Property

    Public Shared Property SMTPPassword() As String
        Get
            Dim Message As String = String.Empty
            ' The stored value is Base64 of a 16-byte IV followed by the Rijndael ciphertext, as
            ' the setter writes it. An empty value skips decryption and returns an empty string.
            Dim Base64CryptedString As String = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Password", String.Empty))
            If Base64CryptedString <> String.Empty Then

                Dim des As New System.Security.Cryptography.RijndaelManaged
                ' RijndaelManaged uses a 128-bit block by default, so the IV takes exactly the
                ' first 16 bytes of the stored data.
                Dim desIV As Byte() = New Byte(15) {}
                Dim desKEY As Byte()
                Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
                ' The MD5 hash of the fixed passphrase gives 16 bytes, which is a 128-bit key. The
                ' setter derives its key the same way, so both must use the same passphrase text.
                desKEY = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes("YOUR_ENCRYPTION_PASSPHRASE"))
                md5.Clear()

                ' Daten einlesen
                Dim byteMessage() As Byte = Convert.FromBase64String(Base64CryptedString)

                Dim memDecryptionStream As New System.IO.MemoryStream(byteMessage)
                Dim cryptDecryptionStream As System.Security.Cryptography.CryptoStream

                ' IV einlesen
                memDecryptionStream.Read(desIV, 0, desIV.Length)

                ' Once the 16 IV bytes have been read, the memory stream is positioned at the
                ' ciphertext, which is what the CryptoStream below decrypts.
                des.IV = desIV
                des.Key = desKEY

                ' Verschlüsselten Stream erzeugen
                cryptDecryptionStream = New System.Security.Cryptography.CryptoStream(memDecryptionStream, des.CreateDecryptor(), System.Security.Cryptography.CryptoStreamMode.Read)

                ' Alle Bytes einem String zuweisen

                Dim bytesMessage() As Byte = New Byte(byteMessage.Length - desIV.Length) {}

                ' The buffer holds the ciphertext length plus one byte, because VB array bounds
                ' are inclusive. Padding makes the plaintext shorter than the ciphertext, so it
                ' fits. Example: "abc" is 3 UTF-8 bytes padded to one 16-byte block, so the stored
                ' data is 32 bytes, the buffer is 17 bytes and count is 3.
                Dim count As Integer = cryptDecryptionStream.Read(bytesMessage, 0, bytesMessage.Length)
                ' Only count bytes are decoded, so the unused tail of the buffer does not end up
                ' in the password.
                Message = System.Text.Encoding.UTF8.GetString(bytesMessage, 0, count)

                cryptDecryptionStream.Close()
                des.Clear()
            End If
            Return Message
        End Get
        Set(ByVal Value As String)
            ' An empty Value skips encryption and stores an empty string, which the getter returns
            ' as an empty password.
            Dim Base64CryptedString As String = String.Empty
            If Value <> String.Empty Then
                Dim des As New System.Security.Cryptography.RijndaelManaged
                Dim desIV As Byte()
                Dim desKey As Byte()
                Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
                desKey = md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes("YOUR_ENCRYPTION_PASSPHRASE"))
                md5.Clear()
                des.Key = desKey
                ' A fresh random IV is generated for each write, so saving the same password twice
                ' stores different text. The IV is kept with the ciphertext so the getter can
                ' recover it.
                des.GenerateIV()
                desIV = des.IV

                Dim memEncryptionStream As New System.IO.MemoryStream
                Dim cryptEncryptionStream As System.Security.Cryptography.CryptoStream
                ' The IV is written in plain form before the CryptoStream is attached, so it forms
                ' the first 16 bytes of the stored data.
                memEncryptionStream.Write(desIV, 0, desIV.Length)
                cryptEncryptionStream = New System.Security.Cryptography.CryptoStream(memEncryptionStream, des.CreateEncryptor(), System.Security.Cryptography.CryptoStreamMode.Write)
                Dim stringBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(Value)
                cryptEncryptionStream.Write(stringBytes, 0, stringBytes.Length)
                ' FlushFinalBlock writes the padded last block. ToArray has to follow it, or the
                ' stored data would lack that block.
                cryptEncryptionStream.FlushFinalBlock()
                Base64CryptedString = Convert.ToBase64String(memEncryptionStream.ToArray)
                cryptEncryptionStream.Close()
                des.Clear()
            End If
            ' The value is written even when empty, so clearing the password overwrites any
            ' earlier encrypted value.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "Password", Base64CryptedString, RegistryValueKind.String)
        End Set
    End Property


    Public Shared Property SMTPUserName() As String ' User
        Get
            Return CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "UserName", String.Empty))
        End Get
        Set(ByVal Value As String)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\SMTP", "UserName", Value, RegistryValueKind.String)
        End Set
    End Property

    ' --------------------------------------------
    ' LOGGING FLAGS
    ' --------------------------------------------

    Public Shared Property LoggingDebug() As Boolean
        Get
            ' Logging flags live in a Logging subkey as DWORDs, and only a stored 1 counts as
            ' enabled. Debug and Info are off when their values are missing.
            Return CBool(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\Logging", "Debug", 0) = 1)
        End Get
        Set(ByVal Value As Boolean)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\Logging", "Debug", IIf(Value = True, 1, 0), RegistryValueKind.DWord)
        End Set
    End Property

    Public Shared Property LoggingInfo() As Boolean
        Get
            Return CBool(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\Logging", "Info", 0) = 1)
        End Get
        Set(ByVal Value As Boolean)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\Logging", "Info", IIf(Value = True, 1, 0), RegistryValueKind.DWord)
        End Set
    End Property

    Public Shared Property LoggingWarning() As Boolean
        Get
            ' Warnings are logged by default when no value is stored.
            Return CBool(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\Logging", "Warning", 1) = 1)
        End Get
        Set(ByVal Value As Boolean)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\Logging", "Warning", IIf(Value = True, 1, 0), RegistryValueKind.DWord)
        End Set
    End Property

    Public Shared Property LoggingError() As Boolean
        Get
            ' The value name is Errors, not Error. Error logging is on by default when no value is
            ' stored.
            Return CBool(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\Logging", "Errors", 1) = 1)
        End Get
        Set(ByVal Value As Boolean)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\Logging", "Errors", IIf(Value = True, 1, 0), RegistryValueKind.DWord)
        End Set
    End Property

    ' --------------------------------------------
    ' JOBLISTVIEW COLUMN WIDTH
    ' --------------------------------------------

    Public Shared Property ColumnTypeWidth() As Integer
        Get
            ' Column widths live in a JobListView subkey. Each getter has its own default width,
            ' and a stored number replaces it.
            Return CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnTypeWidth", 100))
        End Get
        Set(ByVal Value As Integer)
            ' SetValue without a kind stores an Integer as a DWORD, which the CInt in the getter
            ' reads back.
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnTypeWidth", Value)
        End Set
    End Property

    Public Shared Property ColumnServerWidth() As Integer
        Get
            Return CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnServerWidth", 172))
        End Get
        Set(ByVal Value As Integer)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnServerWidth", Value)
        End Set
    End Property

    Public Shared Property ColumnMachineWidth() As Integer
        Get
            Return CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnMachineWidth", 200))
        End Get
        Set(ByVal Value As Integer)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnMachineWidth", Value)
        End Set
    End Property

    Public Shared Property ColumnProgressWidth() As Integer
        Get
            Return CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnProgressWidth", 150))
        End Get
        Set(ByVal Value As Integer)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnProgressWidth", Value)
        End Set
    End Property

    Public Shared Property ColumnDurationWidth() As Integer
        Get
            Return CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnDurationWidth", 200))
        End Get
        Set(ByVal Value As Integer)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnDurationWidth", Value)
        End Set
    End Property

    Public Shared Property ColumnInfoWidth() As Integer
        Get
            Return CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnInfoWidth", 500))
        End Get
        Set(ByVal Value As Integer)
            My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup\JobListView", "ColumnInfoWidth", Value)
        End Set
    End Property
End Class
End Namespace
