Imports System.io
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Loads a licence from a hex-encoded, TripleDES-encrypted file and exposes its fields; the
''' parameterless constructor yields an invalid demo licence instead.
''' </summary>
Friend Class cLicense
    Enum enVersionType
        Enterprise = 1
        ProServer = 2
        ProVMs = 3
        DemoVersion = 4
        ' Names the callers use: the same values, and types that no licence file carries.
        Pro = ProServer
        VersionLimited = ProVMs
        VersionCompleteTrial = DemoVersion
        Lite = 5
        VersionFree = 6
        VersionFreeExpired = 7
    End Enum

    Private m_AnzahlVMS As Integer
    Private m_Companyname As String
    Private m_LizenzType As enVersionType
    Private m_Datum As DateTime
    Private m_ISValid As Boolean
    Private m_ISEnterprise As Boolean
    Private m_encryptedLicensecode As String

    'Platzhalter: hier den 24 Byte langen Lizenzschlüssel eintragen
    Private ReadOnly key() As Byte = New Byte(23) {}
    Private ReadOnly iv() As Byte = {8, 7, 6, 5, 4, 3, 2, 1}


    ''' <summary>
    ''' Created only by the file constructor; a licence built with New() has none.
    ''' </summary>
    Private des As XENTripleDES

    Public ReadOnly Property encryptedLicensecode() As String
        Get
            Return m_encryptedLicensecode
        End Get
    End Property

    Public ReadOnly Property ISValid() As Boolean
        Get
            Return m_ISValid
        End Get
    End Property

    Public ReadOnly Property ISEnterprise() As Boolean
        Get
            Return m_ISEnterprise
        End Get
    End Property


    Public ReadOnly Property Datum() As DateTime
        Get
            Return m_Datum
        End Get
    End Property

    Public ReadOnly Property AnzahlVMS() As Integer
        Get
            Return m_AnzahlVMS
        End Get
    End Property

    Public ReadOnly Property Companyname() As String
        Get
            Return m_Companyname
        End Get
    End Property


    Public ReadOnly Property LizenzType() As enVersionType
        Get
            Return m_LizenzType
        End Get
    End Property

    ''' <summary>
    ''' Errors from opening or reading the file propagate to the caller; everything after reading is
    ''' caught inside GetLicense and ends as an invalid licence.
    ''' </summary>
    Public Sub New(ByVal Filename As String)
        des = New XENTripleDES(key, iv)
        GetLicense(Filename)
    End Sub

    ''' <summary>
    ''' Demo defaults: not valid, not enterprise, one VM; Companyname and Datum stay at their
    ''' defaults.
    ''' </summary>
    Public Sub New()
        m_ISValid = False
        m_ISEnterprise = False
        m_AnzahlVMS = 1
        m_LizenzType = enVersionType.DemoVersion
    End Sub


    Friend Const FriendlyNameFreeLicense As String = "Kostenlose Version"
    ''' <summary>
    ''' A licence counts as free only when its company name equals the constant exactly.
    ''' </summary>
    Friend Function IsFreeLicense() As Boolean
        Return (Companyname = FriendlyNameFreeLicense)

    End Function
    Private Sub GetLicense(ByVal Filename As String)
        Dim Datum As String = String.Empty
        Dim Kunde As String = String.Empty
        Dim LString As String = String.Empty
        Dim AnzahlVMS As String = String.Empty

        Dim LizenzType As String = String.Empty


        Dim strBytes As Byte()
        Dim sr As StreamReader
        Dim DecodedText As String = String.Empty
        'Einlesen der Lizenzdatei
        sr = File.OpenText(Filename)
        LString = sr.ReadToEnd
        sr.Close()

        Dim c As Integer = 0
        Dim temp As String = String.Empty
        Dim I As Integer = 0
        Dim y As Integer = 0

        Try

            'byte-array für die enthaltenen Bytes des Strings 
            strBytes = New Byte(0) {}
            ' Each two characters become one byte in base 16, e.g. "1F" gives 31. The last
            ' character is never converted, so the hex digits must be followed by one or two
            ' trailing characters such as a line break, or the final byte is lost.
            For Each digit As String In LString
                c += 1
                temp += digit
                I += 1
                If I = Len(LString) Then
                    Exit For

                End If

                If c = 2 Then
                    ReDim Preserve strBytes(y)
                    Dim hex As Integer
                    Dim output As String = String.Empty

                    ' A non-hex pair throws FormatException, caught below as an invalid licence.
                    hex = Convert.ToInt32(temp, 16)
                    hex = Convert.ToUInt32(temp, 16)
                    strBytes(y) = hex
                    c = 0
                    temp = String.Empty
                    y += 1
                End If
            Next
            ' Trims to the y bytes actually converted.
            ReDim Preserve strBytes(y - 1)

            strBytes = des.Decrypt(strBytes)
            ' The plain text is read as UTF-16 (Encoding.Unicode), unlike the UTF-8 that
            ' XENTripleDES uses for its string overloads.
            DecodedText = Encoding.Unicode.GetString(strBytes)

            ' All four tags must be present; a missing one marks the licence invalid and leaves
            ' the other fields unset.
            If des.GetTagText(XENTripleDES.EnTags.enCompanyTag, DecodedText, Kunde) = False Then m_ISValid = False : Exit Sub
            If des.GetTagText(XENTripleDES.EnTags.enLizenzTypeTag, DecodedText, LizenzType) = False Then m_ISValid = False : Exit Sub
            If des.GetTagText(XENTripleDES.EnTags.enAnzahlVMSTag, DecodedText, AnzahlVMS) = False Then m_ISValid = False : Exit Sub
            If des.GetTagText(XENTripleDES.EnTags.enDatumTag, DecodedText, Datum) = False Then m_ISValid = False : Exit Sub

            ' AnzahlVMS holds count|company|date: the company part must equal the Company tag and
            ' the date part the Datum tag text exactly, e.g. "5|Demo|" followed by the Datum text.
            ' Fewer than three parts or a non-numeric count throw and end in the Catch.
            Dim vr() As String = AnzahlVMS.Split(New Char() {"|"c})
            If vr(1) <> Kunde Then m_ISValid = False : Exit Sub

            If (vr(2) <> Datum) Then m_ISValid = False : Exit Sub

            m_Companyname = Kunde
            m_AnzahlVMS = CInt(vr(0))
            ' CDate parses with the current culture; text it cannot read throws and ends in the
            ' Catch.
            m_Datum = CDate(Datum)
            m_encryptedLicensecode = LString
            ' A type text matching none of the cases leaves LizenzType and ISEnterprise at their
            ' prior values while the licence is still marked valid.
            Select Case LizenzType
                Case "Enterprise (unlimited)"
                    m_LizenzType = enVersionType.Enterprise
                    m_ISEnterprise = True
                Case "Pro XEN-Server"
                    m_LizenzType = enVersionType.ProServer
                    m_ISEnterprise = False
                Case "Anzahl VM's"
                    m_LizenzType = enVersionType.ProVMs
                    m_ISEnterprise = False
            End Select


            m_ISValid = True


        Catch ex As Exception
            ' Fields assigned before the failure keep their values; only these three are reset.
            m_ISValid = False
            m_ISEnterprise = False
            m_LizenzType = enVersionType.DemoVersion

        End Try

    End Sub

    ''' <summary>
    ''' Builds the window title into MainApp.Company for the free, registered or demo case; with
    ''' UpdateMainForm it also copies it to the main form if one exists.
    ''' </summary>
    Public Sub UpdateText(ByVal UpdateMainForm As Boolean)
        'Form Titel updaten
        If ISValid Then
            If m_Companyname = FriendlyNameFreeLicense Then

                MainApp.Company = Application.ProductName & " " & My.Application.Info.Version.ToString & " [Kostenlose Version]"
            Else
                MainApp.Company = String.Format(Application.ProductName & " " & My.Application.Info.Version.ToString & " [Registriert auf: {0}]", MainApp.XenLicense.Companyname)
            End If
        Else
            MainApp.Company = Application.ProductName & " " & My.Application.Info.Version.ToString & " [Demoversion]"
        End If

        If UpdateMainForm = True Then
            If Not MainApp.MainForm Is Nothing Then
                'Titelzeile updaten
                MainApp.MainForm.Text = MainApp.Company

                ' These checks read MainApp.XenLicense rather than this instance, so they match
                ' the title only when this instance is the one stored there. The licence-mode
                ' button shows for invalid or free licences, the register button only for invalid
                ' ones.
                MainApp.MainForm.btnLicenseModus.Visible = Not MainApp.XenLicense.ISValid Or MainApp.XenLicense.IsFreeLicense
                If MainApp.XenLicense.ISValid = False Then
                    MainApp.MainForm.BtnRegistrieren.Visible = True
                Else
                    MainApp.MainForm.BtnRegistrieren.Visible = False
                End If
            End If
        End If
    End Sub


    Public Function CheckServerCount() As Boolean

        ' True while fewer servers are known than the licence allows: with AnzahlVMS 5, four known
        ' servers give True and five give False; the demo default of 1 allows only while none is
        ' known.
        Return CBool(MainApp.XenDataTool.GetKnowServersCount() < AnzahlVMS)

    End Function
End Class
