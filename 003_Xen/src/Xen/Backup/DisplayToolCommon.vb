Imports XenAPI

Namespace Xen.Backup

    Public Class DisplayToolCommon

        ''' <summary>
        ''' ist das Proggie gerade im Designer?
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property IsInDesignMode() As Boolean
            Get
                If Process.GetCurrentProcess().ProcessName = "devenv" Then
                    Return True
                End If
                Return False
            End Get
        End Property


        Public Shared ReadOnly Property InIDE() As Boolean
            Get
                Return Debugger.IsAttached
            End Get
        End Property

        ''' <summary>
        ''' Liefert einen Dateiname / Ordnername
        ''' Verbitet Zeichen die die Windows API untersagt
        ''' </summary>
        ''' <param name="Name">Der String welcher als Dateiname verwendet werden soll</param>
        ''' <value>Ein String mit geänderten Dateinamen</value>
        ''' <returns>Ein string mit geändertem Dateinamen</returns>
        ''' <remarks>
        ''' Korrigiert den Dateinamen / Ordnernamen auf gültige Zeichen 
        ''' für die Windows API
        ''' </remarks>
        Public Shared ReadOnly Property MakeValidFileName(ByVal Name As String) As String
            Get
                ' Datei: Ersetze alle gefunden zeichen Path.GetInvalidFileNameChars() ungültige Zeichen für Datein
                Dim InvalidChar As Char
                Dim FileName As String = Name
                For Each InvalidChar In IO.Path.GetInvalidFileNameChars()
                    FileName = FileName.Replace(InvalidChar.ToString, "_")
                Next
                Return FileName
            End Get
        End Property

        ''' <summary>
        ''' Liefert einen Dateiname / Ordnername
        ''' Verbitet Zeichen die die Windows API untersagt
        ''' </summary>
        ''' <param name="Name">Der String welcher als Ordnername verwendet werden soll</param>
        ''' <value>Ein String mit geänderten Ordnernamen</value>
        ''' <returns>Ein string mit geändertem Ordnernamen</returns>
        ''' <remarks>
        ''' Korrigiert den Dateinamen / Ordnernamen auf gültige Zeichen 
        ''' für die Windows API
        ''' </remarks>
        Public Shared ReadOnly Property MakeValidFolderName(ByVal Name As String) As String
            Get
                Dim InvalidChar As Char
                Dim FolderName As String = Name
                For Each InvalidChar In IO.Path.GetInvalidFileNameChars()
                    FolderName = FolderName.Replace(InvalidChar.ToString, "_")
                Next
                Return FolderName
            End Get
        End Property


        ''' <summary>
        ''' wandelt Bytes in ein lesbares Format um
        ''' </summary>
        ''' <param name="Bytes">Größe in Bytes</param>
        ''' <returns>Größenangabe</returns>
        ''' <remarks>
        ''' wandelt Bytes in ein lesbares Format um
        ''' </remarks>
        Public Shared Function ConvertBytes(ByVal Bytes As Long) As String
            If Bytes >= (1024 * 1024 * 1024) Then
                Return Format((Bytes / 1024 / 1024 / 1024), "#0.00") & " GB"
            End If
            If Bytes >= (1024 * 1024) Then
                Return Format((Bytes / 1024 / 1024), "#0.00") & " MB"
            End If
            If Bytes >= 1024 Then
                Return Format((Bytes / 1024), "#0.00") & " KB"
            End If
            If Bytes > 0 And Bytes < 1024 Then
                Return Fix(Bytes) & " Bytes"
            End If
            Return "0 Bytes"
        End Function

        Public Shared Function GetMBSec(ByVal TSpan As TimeSpan, ByVal LoadedBytes As Long) As String
            If TSpan.TotalSeconds <= 0 Then Return ConvertBytes(0) & "/sec"
            Dim Speed As Long = CLng(LoadedBytes / TSpan.TotalSeconds)
            Return ConvertBytes(Speed) & "/sec"
        End Function

        ''' <summary>
        ''' nimmt einen String im Windows DateTime-Format und wandelt diesen in ein DateTime-Objekt um 
        ''' </summary>
        ''' <param name="ss">String im Format version: yyyyMMddTHH:mm:ssZ</param>
        ''' <returns>System.Datetime</returns>
        ''' <remarks>
        ''' yyyyMMdd = Jahr + Monat + Tag
        ''' T = Spearator für die Uhrzeit
        ''' HH:mm:ss = Stunden:Minuten:Sekunden
        ''' Z = UTC 
        ''' </remarks>
        Public Shared Function ConvertDateISO8601(ByVal ss As String) As Date
            Dim d As New Date(0)
            Try
                d = Date.ParseExact(ss, "yyyyMMddTHH:mm:ssZ", System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AdjustToUniversal)
            Catch ex As Exception
            End Try
            Return d
        End Function

        ''' <summary>
        ''' zeigt einen Fehler in einer MessageBox an
        ''' </summary>
        ''' <param name="ex">XenAPI.Failure - Ein Fehler der durch die BackupSuite geworfen wird</param>
        ''' <param name="Titel">String - Titel des MessageBox-Dialogs 
        ''' </param>
        ''' <remarks>
        ''' - formatiert den Fehler und zeigt ihn in einer MessageBox an
        ''' </remarks>
        Public Shared Sub ShowXenError(ByVal ex As XenAPI.Failure, Optional ByVal Titel As String = "Fehler")
            ' Gelieferte Fehler-Nachricht setzen
            Dim OutStr As String = String.Empty
            For Each st As String In ex.ErrorDescription
                OutStr += st & ControlChars.CrLf
            Next
            ' Add exception message if required
            If Not ex.Message = String.Empty Then
                OutStr += ControlChars.CrLf & ex.Message
            End If
            MsgBox("Quelle: " & ex.Source & ControlChars.CrLf & ControlChars.CrLf & OutStr, MsgBoxStyle.Critical, Titel)
        End Sub

        Public Shared Function FormatXENError(ByVal ex As XenAPI.Failure) As String
            ' Gelieferte Fehler-Nachricht setzen
            Dim OutStr As String = String.Empty
            For Each st As String In ex.ErrorDescription
                OutStr += st & ControlChars.CrLf
            Next
            ' Add exception message if required
            If Not ex.Message = String.Empty Then
                OutStr += ControlChars.CrLf & ex.Message
            End If
            Return "Quelle: " & ex.Source & ControlChars.CrLf & ControlChars.CrLf & OutStr
        End Function

        Public Shared SupportedAPI As XenAPI.API_Version = API_Version.API_2_0

    End Class

End Namespace
