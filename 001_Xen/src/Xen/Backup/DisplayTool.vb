' Shared helpers that turn XenAPI records (VBD, VDI, SR, PIF, Network, VIF, guest metrics) into
' DotNetBar ButtonItems with markup text and an icon, and format byte counts, transfer rates,
' timestamps and Failure messages for display. The button builders call ConvertBytes for every
' size they show, and GetMBSec and CheckFreeSpaceSnapshot use it as well. Each builder puts its
' source object in Tag. The Show*Properties subs open a properties form modally, but only after
' its LoadProperties call succeeds. CheckFreeSpaceSnapshot queries the live session to estimate
' whether each storage repository has room for a snapshot before a backup starts.
Imports XenAPI
Namespace Xen.Backup
Public Class DisplayTool

    Public Shared ReadOnly Property IsInDesignMode() As Boolean
        Get
            ' The comparison is exact and case-sensitive against the current process name.
            Return System.Diagnostics.Process.GetCurrentProcess().ProcessName = "devenv"
        End Get
    End Property

    Public Shared ReadOnly Property InIDE() As Boolean
        Get
            ' True whenever any managed debugger is attached, whether or not the host process is
            ' the IDE.
            Return System.Diagnostics.Debugger.IsAttached
        End Get
    End Property

    Public Shared ReadOnly Property MakeValidFileName(ByVal Name As String) As String
        Get
            ' Each character from GetInvalidFileNameChars becomes "_", so "a/b:c" becomes "a_b_c";
            ' an empty name stays empty.
            Dim NewName As String = Name
            For Each BadChar As Char In System.IO.Path.GetInvalidFileNameChars()
                NewName = NewName.Replace(BadChar.ToString(), "_")
            Next
            Return NewName
        End Get
    End Property

    ''' <summary>
    ''' Every character that is invalid in a file name, including directory separators and the
    ''' drive colon, becomes an underscore, so the result is a single folder name.
    ''' </summary>
    Public Shared ReadOnly Property MakeValidFolderName(ByVal Name As String) As String
        Get
            Dim NewName As String = Name
            For Each BadChar As Char In System.IO.Path.GetInvalidFileNameChars()
                NewName = NewName.Replace(BadChar.ToString(), "_")
            Next
            Return NewName
        End Get
    End Property

    Public Shared Function ConvertBytes(ByVal Bytes As Long) As String
        ' The thresholds are 1024^3, 1024^2 and 1024, and the output has two decimals in the
        ' current culture: 1536 gives 1536/1024 = 1.5, shown as "1.50 KB".
        If Bytes >= 1073741824 Then
            Return Format(Bytes / 1024 / 1024 / 1024, "#0.00") + " GB"
        End If
        If Bytes >= 1048576 Then
            Return Format(Bytes / 1024 / 1024, "#0.00") + " MB"
        End If
        If Bytes >= 1024 Then
            Return Format(Bytes / 1024, "#0.00") + " KB"
        End If
        ' Values from 1 to 1023 are printed as whole bytes, while zero and negative values reach
        ' the "0 Bytes" fallback below.
        If Bytes > 0 And Bytes < 1024 Then
            Return Fix(Bytes) & " Bytes"
        End If
        Return "0 Bytes"
    End Function

    Public Shared Function GetDiskButton(ByVal ThisVBD As VBD, ByVal ThisSR As SR, _
        ByVal ThisVDI As VDI) As DevComponents.DotNetBar.ButtonItem
        Dim b As New DevComponents.DotNetBar.ButtonItem()
        ' An empty device name drops the parenthesised part. The SR name is bold and the VDI's
        ' virtual size sits on its own line.
        b.Text = "Festplatte" & IIf(ThisVBD.device = String.Empty, String.Empty, " (" + ThisVBD.device + ")") & _
            "<br />" & "<b>" & ThisSR.name_label & "</b><br />" & _
            ConvertBytes(ThisVDI.virtual_size)
        b.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        b.Image = My.Resources.Resources.Hard_Drive_24
        Return b
    End Function

    Public Shared Function GetNetworkButton(ByVal ThisPIF As PIF) As DevComponents.DotNetBar.ButtonItem
        Dim b As New DevComponents.DotNetBar.ButtonItem()
        ' The physical flag picks the physical or virtual suffix. IP, gateway and netmask follow
        ' on two further markup lines.
        b.Text = "<b>" + ThisPIF.device + "</b>" & IIf(ThisPIF.physical, " (physikalisch)", " (virtuell)")
        b.Text += "<br />IP: <b>" & ThisPIF.IP & "</b>"
        b.Text += "<br />Gateway: <b>" & ThisPIF.gateway & "</b> Maske: <b>" & ThisPIF.netmask & "</b>"
        b.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        b.Image = My.Resources.Resources.network_24
        b.Tag = ThisPIF
        Return b
    End Function
    Public Shared Function GetNetworkButton(ByVal ThisNet As Network, ByVal VIFRef As XenRef(Of VIF), ByVal gm As VM_guest_metrics, ByVal sender As OVAFormatV2) As DevComponents.DotNetBar.ButtonItem
        Dim b As New DevComponents.DotNetBar.ButtonItem()
        b.Text = "<b>" & ThisNet.name_label & "</b>" + " (" + ThisNet.bridge + ")"
        If ThisNet.name_description <> String.Empty Then
            b.Text += "<br />" + ThisNet.name_description
        End If
        ' Without guest metrics, the button shows only the network name, bridge and description.
        If gm IsNot Nothing Then
            Dim Device As String = String.Empty
            Dim ThisVIF As VIF = Nothing
            Try
                ' Finds the VIF snapshot whose id matches the VIF reference and builds the VIF
                ' from its first snapshot record, taking its device name, such as "0".
                For Each s As OVAFormatV2.XenSnapShotClass In sender.XenObjects("VIF")
                    If s.id = VIFRef.opaque_ref Then
                        ThisVIF = New VIF(s.snapshots(0))
                        Device = ThisVIF.device
                        Exit For
                    End If
                Next
                If Device <> String.Empty Then
                    ' Guest metrics key addresses as "<device>/ip", e.g. "0/ip". Several addresses
                    ' separated by "|" are put on separate lines.
                    If gm.networks IsNot Nothing AndAlso gm.networks.ContainsKey(Device & "/ip") Then
                        b.Text += "<br />IP: " & Replace(gm.networks.Item(Device.ToString() & "/ip"), "|", "<br />")
                    End If
                    If ThisVIF.MAC <> String.Empty Then
                        b.Text += "<br />MAC: " & ThisVIF.MAC
                    End If
                    If ThisVIF.MTU > 0 Then
                        b.Text += "<br />MTU: " & ThisVIF.MTU
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
        b.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        b.Image = My.Resources.Resources.network_24
        b.Tag = ThisNet
        Return b
    End Function

    Public Shared Function GetVDIButton(ByVal ThisVDI As VDI) As DevComponents.DotNetBar.ButtonItem
        Dim b As New DevComponents.DotNetBar.ButtonItem()
        b.Text = "Name: " & ThisVDI.name_label & "<br />" & ConvertBytes(ThisVDI.virtual_size)
        b.Tooltip = ThisVDI.name_description
        b.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        ' System disks get an extra line and bold text. User and suspend disks share the plain
        ' drive icon, and any other VDI type gets the error gear icon.
        Select Case ThisVDI.type
            Case vdi_type.user
                b.Image = My.Resources.Resources.Hard_Drive_24
            Case vdi_type.system
                b.Image = My.Resources.Resources.Hard_Drive_24
                b.Text += "<br />Betriebssystem"
                b.FontBold = True
                b.HotFontBold = True
            Case vdi_type.suspend
                b.Image = My.Resources.Resources.Hard_Drive_24
            Case Else
                b.Image = My.Resources.Resources.gear_error
        End Select
        If ThisVDI.sharable Then
            b.Text += "<br /><b>Sharable</b>"
        End If
        b.Tag = ThisVDI
        Return b
    End Function

    Public Shared Function GetStorageButton(ByVal ThisSR As SR) As DevComponents.DotNetBar.ButtonItem
        ' Free space is size minus utilisation: a 100 GB SR with 40 GB used shows "100.00 GB
        ' (60.00 GB frei)".
        Dim FreeSpace As Long = ThisSR.physical_size - ThisSR.physical_utilisation
        Dim b As New DevComponents.DotNetBar.ButtonItem()
        b.Text = ThisSR.name_label + "<br />" + _
            ConvertBytes(ThisSR.physical_size) + " (" + ConvertBytes(FreeSpace) + " frei)"
        b.Tooltip = ThisSR.name_description
        b.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        ' The SR type string only chooses the icon. Unlisted types fall back to the drive icon.
        Select Case ThisSR.type
            Case "lvm"
                b.Image = My.Resources.Resources.Hard_Drive_24
            Case "iso"
                b.Image = My.Resources.Resources.Drive_CD_24
            Case "udev"
                b.Image = My.Resources.Resources.cpu_24
            Case "lvmoiscsi"
                b.Image = My.Resources.Resources.network_24
            Case Else
                b.Image = My.Resources.Resources.Hard_Drive_24
        End Select
        If ThisSR.shared Then b.Text += "<br /><b>Shared</b>"
        b.Tag = ThisSR
        Return b
    End Function

    Public Shared Function GetMBSec(ByVal TSpan As TimeSpan, _
       ByVal LoadedBytes As Long) As String
        ' A zero or negative duration would divide by zero, so it yields "0 Bytes/sec" instead.
        If TSpan.TotalSeconds <= 0 Then Return ConvertBytes(0) + "/sec"
        ' The Double quotient is rounded to a Long: 10485760 bytes over 4 seconds gives 2621440,
        ' shown as "2.50 MB/sec".
        Dim iByte As Long = LoadedBytes / TSpan.TotalSeconds
        Return ConvertBytes(iByte) + "/sec"
    End Function

    Public Shared Function ConvertDateISO8601(ByVal ss As String) As Date
        Dim res As Date = New Date(0)
        Try
            Dim FormatIn As String = "yyyyMMddTHH:mm:ssZ"
            ' The input must match the compact pattern exactly (date digits, literal T, time with
            ' colons, trailing Z). Any mismatch leaves res at New Date(0), i.e. DateTime.MinValue.
            res = Date.ParseExact(ss, FormatIn, System.Globalization.CultureInfo.InvariantCulture, _
                Globalization.DateTimeStyles.AdjustToUniversal)
        Catch ex As Exception

        End Try
        Return res
    End Function

    Public Shared Function GetStateImage(ByVal State As vm_power_state) As Bitmap
        Select Case State
            ' Paused and Suspended share the pause icon. Unknown and any unlisted state get the
            ' warning icon.
            Case Is = vm_power_state.Running
                Return My.Resources.Resources.gear_run
            Case Is = vm_power_state.Paused
                Return My.Resources.Resources.gear_pause
            Case Is = vm_power_state.Suspended
                Return My.Resources.Resources.gear_pause
            Case Is = vm_power_state.Halted
                Return My.Resources.Resources.gear_stop
            Case Is = vm_power_state.unknown
                Return My.Resources.Resources.gear_warning
            Case Else
                Return My.Resources.Resources.gear_warning
        End Select
    End Function

    Public Shared Sub ShowXenError(ByVal ex As Failure, Optional ByVal Titel As String = "Fehler")
        ' Each ErrorDescription entry goes on its own line. The exception message follows after a
        ' blank line, and the source is prefixed. FormatXENError below builds the same text but
        ' returns it instead of showing it.
        Dim Error_collection As List(Of String) = ex.ErrorDescription
        Dim Meldung As String = String.Empty
        For Each Line As String In Error_collection
            Meldung += Line + vbNewLine
        Next
        If ex.Message <> String.Empty Then
            Meldung += vbNewLine & ex.Message
        End If
        MsgBox("Quelle: " & ex.Source & vbNewLine & vbNewLine & Meldung, _
            MsgBoxStyle.Critical, Titel)
    End Sub


    Public Shared Function FormatXENError(ByVal ex As Failure) As String
        Dim Error_collection As List(Of String) = ex.ErrorDescription
        Dim Meldung As String = String.Empty
        For Each Line As String In Error_collection
            Meldung += Line + vbNewLine
        Next
        If ex.Message <> String.Empty Then
            Meldung += vbNewLine & ex.Message
        End If
        Return "Quelle: " & ex.Source & vbNewLine & vbNewLine & Meldung
    End Function

    Public Shared Sub ShowServerProperties(ByVal Node As XENBrowser.XenServerNode)
        ' The form is shown only when LoadProperties returns True. It is disposed in both cases.
        Dim fServer As New Global.fServerProperties(Node)
        If fServer.LoadProperties = True Then
            Dim res As DialogResult = fServer.ShowDialog
            If res = Windows.Forms.DialogResult.OK Then
            End If
            fServer.Close()
        End If
        fServer.Dispose()
    End Sub

    Public Shared Sub ShowPoolProperties(ByVal Node As XENBrowser.XenPoolNode)
        ' Same flow as ShowServerProperties, for a pool node.
        Dim fPool As New Global.fPoolProperties(Node)
        If fPool.LoadProperties = True Then
            Dim res As DialogResult = fPool.ShowDialog
            If res = Windows.Forms.DialogResult.OK Then
            End If
            fPool.Close()
        End If
        fPool.Dispose()
    End Sub

    Public Shared Sub ShowVMProperties(ByVal ServerNode As XENBrowser.XenServerNode, ByVal VMNode As XENBrowser.XenVMNode)
        ' Same flow, but the form receives both the server node and the VM node.
        Dim fVM As New Global.fMachineProperties(ServerNode, VMNode)
        If fVM.LoadProperties = True Then
            Dim res As DialogResult = fVM.ShowDialog
            If res = Windows.Forms.DialogResult.OK Then
            End If
            fVM.Close()
        End If
        fVM.Dispose()
    End Sub

    ''' <summary>
    ''' Returns False only when the user declines the warning for an SR that looks too small. Every
    ''' other path, including failures, returns True, so errors never block the backup.
    ''' </summary>
    Public Shared Function CheckFreeSpaceSnapshot(ByVal SI As XENServer, _
        ByVal VM_UUID As String) As Boolean
        ' The wait cursor is set here and is not restored within this function.
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Dim CheckResult As Boolean = False
        Dim Space_Estimate As Long = 0
        Dim Disk_size As Long = 0
        Try
            Dim VM_ref As XenRef(Of VM) = VM.get_by_uuid(SI.Session, VM_UUID)
            Dim VBDs As List(Of XenRef(Of VBD)) = VM.get_VBDs(SI.Session, VM_ref.opaque_ref)
            Dim ThisVDI As VDI = Nothing
            Dim VBD_rec As VBD = Nothing
            Dim thisSR As SR = Nothing
            For i As Integer = 0 To VBDs.Count - 1
                VBD_rec = VBD.get_record(SI.Session, VBDs.Item(i).opaque_ref)

                Try
                    ' Empty CD drives and similar VBDs carry the null reference and have no disk
                    ' to snapshot, so they are skipped.
                    If VBD_rec.VDI.opaque_ref <> "OpaqueRef:NULL" Then
                        'liefert nur VDI
                        ThisVDI = XenAPI.VDI.get_record(SI.Session, VBD_rec.VDI.opaque_ref)
                        thisSR = XenAPI.SR.get_record(SI.Session, ThisVDI.SR.opaque_ref)
                        Select Case thisSR.type
                            ' ISO and udev repositories hold no snapshot data and are not checked.
                            ' SRs reporting a physical size of 0 are skipped as well.
                            Case Is = "iso", Is = "udev"

                            Case Else
                                If thisSR.physical_size > 0 Then
                                    'Summe der allocation von allen Vdis in diesem SR
                                    Dim allocation As Long = thisSR.virtual_allocation
                                    ' The estimate subtracts the SR's total virtual allocation and
                                    ' this VDI's full virtual size: 500 GB size, 450 GB allocated
                                    ' and an 80 GB disk give -30 GB, which triggers the prompt.
                                    Dim estimated_free As Long = thisSR.physical_size - allocation - ThisVDI.virtual_size
                                    If estimated_free < 0 Then
                                        If MsgBox("Hinweis:" & vbNewLine & _
                                            "Auf '" & thisSR.name_label & "' (" & thisSR.type & ") scheint nicht ausreichend Speicher für einen Snapshot dieser Maschine zu existieren." & _
                                            vbNewLine & "Soll das Backup dennoch gestartet werden?" & _
                                           vbNewLine & vbNewLine & "Freier Speicher: " & ConvertBytes(thisSR.physical_size - allocation) & _
                                           vbNewLine & "Benötigter Speicher (Maximal): " & _
                                           ConvertBytes(ThisVDI.virtual_size), MsgBoxStyle.YesNo + MsgBoxStyle.Question _
                                           + MsgBoxStyle.Critical, "Storage evtl. zu klein für Snapshot") = MsgBoxResult.No Then
                                            ' A No answer stops the check immediately, and any
                                            ' remaining VBDs are not examined.
                                            Return False
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                Catch ex As Exception

                End Try
            Next
            CheckResult = True
        Catch ex As Failure
            ' Errors in the outer lookup are shown to the user, but the result stays True.
            ShowXenError(ex, "Auf freien Speicher testen")
            CheckResult = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Auf freien Speicher testen")
            CheckResult = True
        End Try
        Return CheckResult
    End Function

End Class
End Namespace
