' Lets the user pick how the program is licensed: keep the trial, switch to the free edition, or
' import a license file. On construction, CheckLicense works out the trial days left from the
' stored install date. It then reads any License.xlf in the startup folder and enables, disables
' or preselects the trial and free check boxes. The close button either writes the built-in free
' key to License.xlf or gives the shared XenLicense a parameterless cLicense. The import button
' copies a valid chosen file over License.xlf. Both buttons call UpdateText on the shared
' XenLicense before closing with OK.
Imports Xen
Imports Xen.Backup
Imports DevComponents.DotNetBar
Imports System.IO

Friend Class fRegistrieren

    ''' <summary>Initializes a new instance of the <see cref="fRegistrieren"/> class.</summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.DialogResult = Windows.Forms.DialogResult.None
        ' LabelX3's designer text serves as the format string, and its first placeholder receives
        ' XenLicense.AnzahlVMS.
        LabelX3.Text = String.Format(LabelX3.Text, XenLicense.AnzahlVMS)

        ' Preselects the same License.xlf path in the startup folder that LicenseExists and the
        ' close button use.
        Me.OpenFileDialog1.InitialDirectory = Application.StartupPath
        Me.OpenFileDialog1.FileName = "License.xlf"

        ' Runs after InitializeComponent because it sets the label and check box state.
        Call CheckLicense()
    End Sub

    ''' <summary>
    ''' Sets the trial-days label and check boxes, then lets an existing valid license file override
    ''' the trial choice.
    ''' </summary>
    Private Sub CheckLicense()
        Dim AnzTage As Integer
        Dim InstallDate As Date = New Date
        Dim LicFree As cLicense = Nothing

        InstallDate = XENBackupSettings.InstallDate
        AnzTage = 60

        ' An install date equal to Date.MinValue counts as unset. If server tasks already exist,
        ' the trial counts as used (0 days); otherwise today is stored and the full 60 days apply.
        If InstallDate.CompareTo(Date.MinValue) = 0 Then
            Dim cnt As Integer = XenDataTool.GetServerTaskCount()
            If cnt > 0 Then
                AnzTage = 0
            Else
                XENBackupSettings.InstallDate = Today
            End If
        Else
            ' DateDiff from Today to a past InstallDate is negative, so adding 60 gives the days
            ' left. Installed 45 days ago gives -45 + 60 = 15; installed 70 days ago gives -10,
            ' shown in red.
            AnzTage = DateDiff(DateInterval.Day, Today, InstallDate)
            AnzTage += 60
        End If
        If AnzTage <= 0 Then
            lblAnzTage.Text = String.Format("{0} Tage", AnzTage)
            lblAnzTage.ForeColor = Drawing.Color.Red
        Else
            lblAnzTage.Text = String.Format("{0} Tage", AnzTage)
            lblAnzTage.ForeColor = System.Drawing.SystemColors.ControlText
        End If
        ' Testzeitraum abgelaufen
        If AnzTage <= 0 Then
            ChkDemoversion.Checked = False
            ChkDemoversion.Enabled = False
            ChkFreeversion.Checked = True
        End If
        ' A free license locks the trial and shows 0 days. Any other valid license disables both
        ' check boxes.
        If LicenseExists(LicFree) Then
            If Not LicFree Is Nothing Then
                If LicFree.IsFreeLicense Then
                    ChkFreeversion.Checked = True
                    ChkDemoversion.Checked = False
                    ChkDemoversion.Enabled = False
                    lblAnzTage.Text = String.Format("{0} Tage", 0)
                Else
                    ChkFreeversion.Checked = False
                    ChkDemoversion.Checked = False
                    ChkFreeversion.Enabled = False
                    ChkDemoversion.Enabled = False
                End If
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub BtnBuy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnBuy.Click
        Process.Start("http://www.vendor.example/shop")
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Dim LicensePath As String
        Dim sw As StreamWriter
        Dim LicKey As String

        ' Without a valid license, the count of known servers must not exceed AnzahlVMS. For
        ' example, a limit of 2 with 3 known servers shows the warning and keeps the dialog open.
        If ChkFreeversion.Checked Then
            If XenLicense.ISValid AndAlso XenLicense.IsFreeLicense Then

            ElseIf XenLicense.ISValid = False Then
                ' Zählen der XenServer, in der kostenlosen Version ist die Anzahl begrenzt
                Dim ServerCount As Integer = XenDataTool.GetKnowServersCount()
                If ServerCount > XenLicense.AnzahlVMS Then
                    MessageBox.Show("In der kostenlosen Version können Sie maximal " & XenLicense.AnzahlVMS & " XenServer verwalten, es sind jedoch bereits " & ServerCount & " vorhanden." & vbCrLf & vbCrLf & _
                                    "Bitte verwenden Sie die Vollversion." & vbCrLf & "Weitere Informationen finden Sie unter http://www.vendor.example", "XenBackup Lizenz", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If
            Try

                LicensePath = IO.Path.Combine(Application.StartupPath, "License.xlf")
                ' An existing License.xlf is left untouched. Only a missing file gets the free key
                ' written and loaded into the shared XenLicense.
                If IO.File.Exists(LicensePath) = False Then
                    sw = New StreamWriter(LicensePath, False)
                    LicKey = My.Resources.LicenseKeyKostenloseVersion & vbCrLf
                    sw.Write(LicKey)
                    sw.Close()
                    XenLicense = New cLicense(LicensePath)
                    XenLicense.UpdateText(True)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, Me.Text, Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        ElseIf ChkDemoversion.Checked Then
            ' The trial choice replaces the shared license with a parameterless cLicense.
            XenLicense = New cLicense
        End If
        ' Reached on every path above, including when neither check box is ticked.
        XenLicense.UpdateText(True)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' Returns True only when License.xlf exists and reports ISValid. lic is assigned whenever the
    ''' file exists, even if it is invalid, and is left unchanged when the file is missing.
    ''' </summary>
    Public Function LicenseExists(ByRef lic As cLicense) As Boolean
        Dim LicensePath As String
        Dim res As Boolean = False
        LicensePath = IO.Path.Combine(Application.StartupPath, "License.xlf")
        If IO.File.Exists(LicensePath) Then
            lic = New cLicense(LicensePath)
            If lic.ISValid Then
                res = True
            Else
                res = False
            End If
        Else
            res = False
        End If
        Return res
    End Function

    Private Sub LabelX3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelX3.Click

    End Sub

    Private Sub fRegistrieren_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing from the window frame without a chosen result reports Cancel to the caller.
        If e.CloseReason = Windows.Forms.CloseReason.UserClosing Then
            If Me.DialogResult = Windows.Forms.DialogResult.None Then
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        End If
    End Sub

    Private Sub fRegistrieren_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub ButtonX1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonX1.Click
        Dim lic As cLicense
        If Me.OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The chosen file is validated before FileCopy overwrites License.xlf, and the shared
            ' license is reloaded from the copy. Errors while reading the selected file leave the
            ' dialog open without a message.
            Try
                lic = New cLicense(OpenFileDialog1.FileName)
                If lic.ISValid Then
                    Try
                        FileCopy(OpenFileDialog1.FileName, IO.Path.Combine(Application.StartupPath, "License.xlf"))
                        XenLicense = New cLicense(IO.Path.Combine(Application.StartupPath, "License.xlf"))
                        XenLicense.UpdateText(True)
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "Lizenzdatei öffnen", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Else
                    MessageBox.Show("Ungültige Lizenzdatei", "Lizenzdatei öffnen", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
