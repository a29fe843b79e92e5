' A dialog for maintaining the list of XenServer connections: each saved server becomes a button
' in ItemPanel1, and the button's Tag holds that XENServer object. Selecting a button copies the
' object into the text fields through UpdateView. Leaving a field copies the fields back into the
' selected object through UpdateServerInfo. OK hands every tagged object to
' MainApp.XenDataTool.SaveServers. Deletion goes to XenDataTool immediately and removes the
' server's tasks and VM assignments too, so Cancel cannot undo it.
Imports XenAPI
Imports DevComponents.DotNetBar
Imports Xen.Backup


Public Class fServers
    ''' <summary>
    ''' Set to True by every UpdateView call and by a successful delete. Because LoadSavedServers
    ''' shows the first server, it is already True after construction whenever at least one server
    ''' is stored.
    ''' </summary>
    Public ServerChanged As Boolean = False

    Private Sub fServers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Public Sub New()
        Me.InitializeComponent()
        Me.Icon = My.Resources.file_backup
        ' Runs after InitializeComponent because it adds items to ItemPanel1 and fills text boxes
        ' that must already exist.
        LoadSavedServers()
    End Sub

    ''' <summary>
    ''' Builds one button per stored server in the order LoadServers returns them. With an empty
    ''' list no button is checked and the edit fields keep their designer state.
    ''' </summary>
    Private Sub LoadSavedServers()
        'Server Laden
        Dim XenServers As List(Of XENServer) = MainApp.XenDataTool.LoadServers
        For z As Integer = 0 To XenServers.Count - 1 Step 1
            Dim aButton As New DevComponents.DotNetBar.ButtonItem
            aButton.Text = XenServers(z).GetDisplayName
            aButton.Checked = False
            aButton.Image = My.Resources.data_certificate
            aButton.ButtonStyle = eButtonStyle.ImageAndText
            aButton.Tag = XenServers(z)
            Me.ItemPanel1.Items.Add(aButton)

            ' Only the first server is preselected and shown, so the fields start with a valid
            ' object behind them.
            If z = 0 Then
                aButton.Checked = True
                UpdateView(aButton)
            End If
        Next
        ' Layout is recalculated once after all buttons are added rather than per button.
        Me.ItemPanel1.RecalcLayout()
    End Sub

    ''' <summary>
    ''' Adds an unsaved placeholder server after a license check: Pro refuses when the item count
    ''' equals AnzahlVMS (for example three buttons with AnzahlVMS = 3), Lite allows only one
    ''' server, and any other license type is unlimited.
    ''' </summary>
    Private Sub ButtonX2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Dim aButton As DevComponents.DotNetBar.ButtonItem
        'Lizenzcheck
        Select Case MainApp.XenLicense.LizenzType
            Case cLicense.enVersionType.Pro
                If (Me.ItemPanel1.Items.Count = MainApp.XenLicense.AnzahlVMS) Then
                    System.Windows.Forms.MessageBox.Show("Es können keine weiteren Server hinzugefügt werden, bitte erwerben Sie zusätzliche Lizenzen", "Server hinzufügen nicht möglich", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            Case cLicense.enVersionType.Lite
                If (Me.ItemPanel1.Items.Count >= 1) Then
                    System.Windows.Forms.MessageBox.Show("Es können keine weiteren Server hinzugefügt werden, bitte erwerben Sie zusätzliche Lizenzen", "Server hinzufügen nicht möglich", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
        End Select

        ' Unchecks every existing button so only the new one appears selected; aButton is then
        ' reused for the new item.
        For Each aButton In Me.ItemPanel1.Items
            aButton.Checked = False
        Next
        aButton = New DevComponents.DotNetBar.ButtonItem
        aButton.Text = "Neuer Server"
        aButton.Checked = True
        aButton.Image = My.Resources.data_certificate
        aButton.ButtonStyle = eButtonStyle.ImageAndText
        ' The new server starts with user "root" and empty host and password; it is persisted only
        ' when OK runs SaveServers.
        aButton.Tag = New XENServer("", "root", "")
        Me.ItemPanel1.SuspendLayout()
        Me.ItemPanel1.Items.Add(aButton)
        UpdateView(aButton)
        Me.ItemPanel1.RecalcLayout()
        Me.ItemPanel1.ResumeLayout()
        'Vorher ist es Disabled,
        Me.btnDelete.Enabled = True
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' The dialog closes with OK only when saving succeeds; on False it stays open with all
        ' edits intact.
        If (SaveServers()) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub ButtonX1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Skips SaveServers, but servers already removed by the delete button stay deleted in
        ' XenDataTool.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ItemPanel1_ItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItemPanel1.ItemClick
        ' The sender is the clicked item; it is the only one left checked, and only it is loaded
        ' into the fields.
        For Each aButton As DevComponents.DotNetBar.ButtonItem In Me.ItemPanel1.Items
            If Not (aButton.Equals(sender)) Then
                'Andere unchecked
                aButton.Checked = False
            Else
                aButton.Checked = True
                UpdateView(aButton)
            End If
        Next
        Me.btnDelete.Enabled = True
    End Sub

    ''' <summary>
    ''' Enables the edit fields and loads them from the button's tagged XENServer. The button label
    ''' is refreshed from GetDisplayName so a renamed server shows its new name in the list.
    ''' </summary>
    Private Sub UpdateView(ByVal Button As DevComponents.DotNetBar.ButtonItem)
        Dim aServer As XENServer = CType(Button.Tag, XENServer)
        Me.LabelX1.Enabled = True
        Me.LabelX2.Enabled = True
        Me.LabelX3.Enabled = True
        Me.LabelX4.Enabled = True
        Me.LabelX5.Enabled = True
        Me.txtDisplayName.Enabled = True
        Me.txtServer.Enabled = True
        Me.txtPort.Enabled = True
        Me.txtUser.Enabled = True
        Me.txtPwd.Enabled = True

        If (Button.Text <> aServer.GetDisplayName) Then
            Button.Text = aServer.GetDisplayName
            Me.ItemPanel1.RecalcLayout()
        End If
        Me.txtDisplayName.Text = aServer.DisplayName
        Me.txtServer.Text = aServer.ServerName
        Me.txtPort.Text = CStr(aServer.ServerPort)
        Me.txtUser.Text = aServer.ServerUserName
        Me.txtPwd.Text = aServer.ServerPassword
        ' txtPoolServer is filled here but neither enabled here nor cleared by CloseView.
        Me.txtPoolServer.Text = aServer.PoolServers
        Me.btnTest.Enabled = True
        ServerChanged = True
    End Sub

    ''' <summary>
    ''' Disables and clears the edit fields after a delete, when no server is selected anymore.
    ''' </summary>
    Private Sub CloseView()
        Me.LabelX1.Enabled = False
        Me.LabelX2.Enabled = False
        Me.LabelX3.Enabled = False
        Me.LabelX4.Enabled = False
        Me.LabelX5.Enabled = False
        Me.txtDisplayName.Enabled = False
        Me.txtServer.Enabled = False
        Me.txtPort.Enabled = False
        Me.txtUser.Enabled = False
        Me.txtPwd.Enabled = False
        Me.txtDisplayName.Text = String.Empty
        Me.txtServer.Text = String.Empty
        Me.txtPort.Text = String.Empty
        Me.txtUser.Text = String.Empty
        Me.txtPwd.Text = String.Empty
        Me.btnTest.Enabled = False
    End Sub

    Private Sub ButtonX3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        'aktuellen laden...
        Dim aTaskCount As Integer = 0
        Dim aVMCount As Integer = 0
        Dim aMSG As String = String.Empty
        ' Acts only when exactly one item is selected; otherwise the click does nothing.
        If (Me.ItemPanel1.SelectedItems.Count = 1) Then
            Dim aButton As DevComponents.DotNetBar.ButtonItem = CType(Me.ItemPanel1.SelectedItems(0), ButtonItem)

            'Prüfung ob löschen möglich ist
            aTaskCount = MainApp.XenDataTool.GetServerTaskCount(CType(aButton.Tag, XENServer))
            aVMCount = MainApp.XenDataTool.GetAnzahlVMs(CType(aButton.Tag, XENServer))
            ' The longer warning, listing plan and VM counts, appears only when the server still
            ' has backup tasks; VM assignments alone get the short prompt.
            If (aTaskCount > 0) Then
                aMSG = "Möchten Sie den Eintrag '" & aButton.Text & "' wirklich löschen?"
                aMSG += ControlChars.NewLine & ControlChars.NewLine
                aMSG += "Bitte beachten Sie:" & ControlChars.NewLine & ControlChars.NewLine
                aMSG += String.Format("{0} Sicherungspläne vorhanden", aTaskCount) & ControlChars.NewLine
                aMSG += String.Format("{0} Zuordnungen zu virtuellenmachinen vorhanden", aVMCount) & ControlChars.NewLine
                aMSG += ControlChars.NewLine & ControlChars.NewLine
                aMSG += "Auch diese Informationen werden gelöscht!"
            Else
                aMSG = "Möchten Sie den Eintrag '" & aButton.Text & "' wirklich löschen?"
            End If


            If (MsgBox(aMSG, MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes) Then
                ' The button is removed only if XenDataTool reports the server deleted; on False
                ' the list stays unchanged.
                If (MainApp.XenDataTool.DeleteServer(CType(aButton.Tag, XENServer))) Then
                    Me.ItemPanel1.Items.Remove(aButton)
                    Me.ItemPanel1.RecalcLayout()
                    CloseView()
                    Me.btnDelete.Enabled = False
                    'Alle Sicherungs-aufgaben
                    MainApp.XenDataTool.DeleteServerTasks(CType(aButton.Tag, XENServer))
                    ' Tasks and VM assignments are removed after the server itself; the id is read
                    ' late-bound from the Tag object.
                    MainApp.XenDataTool.DeleteServerVMS(aButton.Tag.id)
                    ServerChanged = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects the tagged servers in panel order and passes the whole list in one call, so removed
    ''' buttons are simply absent from it.
    ''' </summary>
    Private Function SaveServers() As Boolean
        Dim aResult As Boolean = True
        Dim aServerList As New List(Of XENServer)
        Dim aServer As XENServer
        For Each aButton As DevComponents.DotNetBar.ButtonItem In Me.ItemPanel1.Items
            aServer = CType(aButton.Tag, XENServer)
            aServerList.Add(aServer)
        Next
        aResult = MainApp.XenDataTool.SaveServers(aServerList)
        Return aResult
    End Function

    ''' <summary>
    ''' Every edit field funnels into UpdateServerInfo on LostFocus, so values reach the object only
    ''' after focus leaves a field.
    ''' </summary>
    Private Sub txtServer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtServer.LostFocus
        UpdateServerInfo()
    End Sub

    Private Sub txtPort_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPort.LostFocus
        UpdateServerInfo()
    End Sub

    Private Sub txtUser_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUser.LostFocus
        UpdateServerInfo()
    End Sub

    Private Sub txtPwd_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPwd.LostFocus
        UpdateServerInfo()
    End Sub

    ''' <summary>
    ''' Writes the field values into each selected button's server, then calls UpdateView to refresh
    ''' the label and fields. It always returns True.
    ''' </summary>
    Private Function UpdateServerInfo() As Boolean
        Dim aSuccess As Boolean = True
        Dim aButton As DevComponents.DotNetBar.ButtonItem
        For Each aButton In Me.ItemPanel1.SelectedItems
            Dim aServer As XENServer
            aServer = CType(aButton.Tag, XENServer)
            aServer.DisplayName = Me.txtDisplayName.Text
            aServer.ServerName = Me.txtServer.Text
            ' An empty or non-numeric port keeps the stored one, which UpdateView shows again.
            If IsNumeric(Me.txtPort.Text) Then aServer.ServerPort = CInt(Me.txtPort.Text)
            aServer.ServerUserName = Me.txtUser.Text
            aServer.ServerPassword = Me.txtPwd.Text
            aButton.Tag = aServer
            UpdateView(aButton)
        Next
        Return aSuccess
    End Function

    Private Sub txtServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtServer.TextChanged

    End Sub

    ''' <summary>
    ''' Tests the connection using the text box values, not the stored object, after checking that a
    ''' host name and a numeric port are present.
    ''' </summary>
    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Dim aCount As Integer = 0
        If (Me.txtServer.Text = String.Empty) Then
            MsgBox("Bitte geben Sie einen Servernamen oder eine IP ein!", MsgBoxStyle.Exclamation, "Verbindung testen")
            Me.txtServer.Focus()
            Exit Sub
        ElseIf Not (IsNumeric(Me.txtPort.Text)) Then
            MsgBox("Bitte geben Sie einen gültigen Port ein (z.B. 80)!", MsgBoxStyle.Exclamation, "Verbindung testen")
            Me.txtPort.Focus()
            Exit Sub
        Else
            Cursor.Current = Cursors.WaitCursor
            ' The loop allows a second attempt only when the first login is redirected from a pool
            ' member to the master.
            Do
                Try
                    aCount += 1
                    Dim aSession As New Session(Me.txtServer.Text, CInt(Me.txtPort.Text))
                    aSession.login_with_password(Me.txtUser.Text, Me.txtPwd.Text, DisplayToolCommon.SupportedAPI)
                    ' For each pool, all hosts are joined into one string of entries such as
                    ' "addr1 <h1>; addr2 <h2>; ".
                    Dim HostList As Dictionary(Of XenRef(Of Pool), Pool) = Pool.get_all_records(aSession)
                    For Each aHost As KeyValuePair(Of XenRef(Of Pool), Pool) In HostList
                        Dim aPoolServer As String = String.Empty
                        Dim aHosts As Dictionary(Of XenRef(Of Host), Host) = Host.get_all_records(aSession)
                        For Each x As KeyValuePair(Of XenRef(Of Host), Host) In aHosts
                            Dim aHostFromPool As Host = x.Value
                            aPoolServer += aHostFromPool.address & " <" & aHostFromPool.name_label & ">; "
                        Next
                        Try
                            If (Me.ItemPanel1.SelectedItems.Count = 1) Then
                                Dim aButton As ButtonItem = CType(Me.ItemPanel1.SelectedItems(0), ButtonItem)
                                Dim server As XENServer = CType(aButton.Tag, XENServer)
                                ' The host list is stored on the selected server only, and
                                ' txtPoolServer shows it only after the next UpdateView.
                                server.PoolServers = aPoolServer
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                    aSession.logout()
                    MsgBox("Die Verbindung war erfolgreich!", MsgBoxStyle.Information, "Verbindung testen")
                Catch XenEx As XenAPI.Failure
                    ' The check for more than one entry is needed because ErrorDescription(1) is
                    ' read for the master's address.
                    If XenEx.ErrorDescription.Count > 1 Then
                        Dim ex As String = XenEx.ErrorDescription(0)
                        If ex = "HOST_IS_SLAVE" Then
                            Dim NewMasterIP As String = XenEx.ErrorDescription(1)
                            ' txtServer is replaced with the master's address; the tagged server
                            ' picks it up only when UpdateServerInfo next runs.
                            Me.txtServer.Text = NewMasterIP
                            ' aCount < 2 limits redirection to one retry; a second HOST_IS_SLAVE
                            ' falls through to the failure message.
                            If (aCount < 2) Then
                                'Neuer Versuch
                                Continue Do
                            End If
                        End If
                    End If

                    MsgBox("Die Verbindung ist fehlgeschlagen: " & ControlChars.NewLine & ControlChars.NewLine & DisplayTool.FormatXENError(XenEx), MsgBoxStyle.Exclamation, "Verbindung testen")
                Catch ex As Exception
                    MsgBox("Die Verbindung ist fehlgeschlagen!" & ControlChars.NewLine & ControlChars.NewLine & ex.Message, MsgBoxStyle.Exclamation, "Verbindung testen")
                End Try
                ' Ends the loop after a success or a reported failure; only the redirect retry
                ' skips this line.
                Exit Do
            Loop
            ' Restores the cursor once the test is finished, whichever way it ended.
            Cursor.Current = Cursors.Default
        End If
    End Sub

    Private Sub txtDisplayName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDisplayName.LostFocus
        UpdateServerInfo()
    End Sub

    Private Sub txtDisplayName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDisplayName.TextChanged

    End Sub
End Class
