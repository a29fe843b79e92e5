Imports XenServer
Imports System.Windows.Forms

Public Class AutoUpdate

    ''' <summary>
    ''' Returns True only when the user accepts an update and the updater has been downloaded and
    ''' started. CommandLine receives the current arguments with the marker removed. When auto is
    ''' True, the "already current", "could not check" and error boxes are suppressed, but the
    ''' update prompt itself still appears.
    ''' </summary>
    Public Function checkForNewVersion(ByRef CommandLine As String, ByVal auto As Boolean) As Boolean

        ' Marker placed in the updater's parameter string; finding it on this program's command
        ' line is taken as a relaunch after an update.
        Const F1 As String = "&" & "*" & "*" & "#" & "@" & "!"

        Const KEY_PARENT As String = "HKEY_LOCAL_MACHINE\Software\Evrolor\XENBackup"
        Dim s_Path As String
        Dim ps_Path As String

        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Const ini As String = "update.txt"
        Dim distfile As String
        ' The remote folder comes from the registry value when present, otherwise from the
        ' built-in default; a trailing slash is ensured so that file names can be appended
        ' directly.
        s_Path = CStr(My.Computer.Registry.GetValue(KEY_PARENT, "UpdateRemotePath", Nothing))
        If s_Path Is Nothing Then s_Path = "https://www.evrolor.example/updates/xenbackup/1.0/"
        If Not s_Path.EndsWith("/") Then
            s_Path &= "/"
        End If
        ps_Path = s_Path

        'OK jetzt starten wir das Programm mit der kommandozeile
        CommandLine = Replace(Microsoft.VisualBasic.Command(), F1, String.Empty)

        'Wenn der teil in der Kommandozeile ist, dann kommt nach dem update zurück auf den anfang der Sub
        If InStr(Microsoft.VisualBasic.Command(), F1) > 0 Then
            ' On a relaunch after an update, the downloaded updater is deleted and no server check
            ' is made, so the method returns False at once.
            Try
                If IO.File.Exists(Application.StartupPath & "\Updater.exe") Then
                    IO.File.Delete(Application.StartupPath & "\Updater.exe")
                End If
            Catch ex As Exception
                If Not auto Then
                    MsgBox("There was a problem running the autoupdate." & vbCr & "Please restart application!", _
                           MsgBoxStyle.Critical)
                End If
            End Try
            Return False
        End If

        Dim returnValue As Boolean = False
        Try
            Dim oWClient As New System.Net.WebClient
            ' The whole update.txt is read into memory; any network or read failure falls into the
            ' Catch below.
            Using reader As New IO.StreamReader(oWClient.OpenRead(ps_Path & ini))
                distfile = reader.ReadToEnd
            End Using
            ' An empty file ends the check silently with returnValue still False.
            If distfile <> String.Empty Then
                Dim lines() As String = Split(distfile, vbCr)
                If "PRODUCT" = GetValue(0, lines(0)) And "XENBACKUP" = GetValue(1, lines(0)) Then
                    'Check Version

                    Dim newVersion As New Version(GetValue(1, lines(1), ":"))
                    ' Holding Ctrl during the check forces the prompt even when the remote version
                    ' is not newer.
                    Dim force As Boolean = My.Computer.Keyboard.CtrlKeyDown
                    ' Version compares component by component, so 1.10.0 counts as newer than
                    ' 1.9.0, unlike a string comparison.
                    If newVersion > New Version(Windows.Forms.Application.ProductVersion) Or force Then
                        Dim result As MsgBoxResult
                        result = MsgBox("Es ist ein Update verfügbar" & vbCrLf & vbCrLf & _
                                        "Diese Version: " & vbTab & _
                                        Windows.Forms.Application.ProductVersion & vbCrLf & _
                                        "Aktuelle Version: " & vbTab & _
                                        newVersion.ToString & vbCrLf & vbCrLf & _
                                        "Soll das Update nun installiert werden?", _
                                        MsgBoxStyle.Question Or _
                                        MsgBoxStyle.YesNoCancel, _
                                        "Update verfügbar")
                        ' Only Yes proceeds; No and Cancel both leave returnValue False.
                        If result = MsgBoxResult.Yes Then
                            'Start Updater
                            Dim param As String = Windows.Forms.Application.ExecutablePath & "|" & ps_Path & "|" & F1 & "|" & _
                                                  Microsoft.VisualBasic.Command()
                            ' The updater receives one pipe-separated string holding this
                            ' executable's path, the remote folder, the marker and the original
                            ' arguments.
                            oWClient.DownloadFile(s_Path & "Updater.exe", _
                                                  Application.StartupPath & "\Updater.exe")
                            Diagnostics.Process.Start(Application.StartupPath & "\Updater.exe", param)
                            ' True tells the caller that an updater process was started.
                            returnValue = True
                        End If
                    Else
                        If Not auto Then
                            MsgBox("Sie verwenden bereits die aktuellste Version.", _
                                   MsgBoxStyle.Information, _
                                   My.Application.Info.Title)
                        End If
                    End If
                Else
                    If Not auto Then
                        MsgBox("Die Version konnte nicht überprüft werden." & vbCrLf & _
                               "Bitte versuchen Sie es später normal.", _
                               MsgBoxStyle.Information, _
                               My.Application.Info.Title)
                    End If
                End If
            End If
        Catch ex As Exception
            ' In automatic mode errors are swallowed without a message and False is returned.
            If Not auto Then
                returnValue = False
                MsgBox("There was a problem running the autoupdate." & vbCr & _
                       "Please contact [support@evrolor.example]" & vbCr & _
                       ex.Message, _
                       MsgBoxStyle.Critical)
            End If
        Finally
            ' The cursor is restored on every path through the Try, including exceptions.
            Windows.Forms.Cursor.Current = Cursors.Default
        End Try
        Return returnValue

    End Function

    ''' <summary>
    ''' Splits Line on Separator and returns the field at Index, or an empty string when there are
    ''' too few fields: for "A:B", index 1 gives "B" and index 2 gives "".
    ''' </summary>
    Private Function GetValue(ByVal Index As Short, ByVal Line As String, Optional ByVal Separator As String = ":") As String

        Dim returnValue As String = String.Empty

        Try
            Dim values() As String = Split(Line, Separator)
            returnValue = values(Index)
        Catch ex As Exception

        End Try
        Return returnValue

    End Function

End Class
