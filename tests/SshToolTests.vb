' SSHTool (001) over the SharpSsh stand-in against the local sshd: user xenssh, password Xen-ssh-1 and
' /home writable for it, as .ci/run sets them up. The file dialogs are answered by a timer.
Public Class SshToolTests
    Implements IDisposable

    ''' <summary>
    ''' The sshd runs on this machine, so a download is compared with the local file at StateDb.
    ''' Flags has no Public, so only non-public members are found.
    ''' </summary>
    Const StateDb As String = "/var/xapi/state.db", Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "xbssh-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Data As DataTool
    ''' <summary>
    ''' True only if the file was absent at construction; then this instance creates the file and
    ''' Dispose deletes it, and an existing file is left alone.
    ''' </summary>
    Private ReadOnly OwnStateDb As Boolean = Not File.Exists(StateDb)
    ''' <summary>
    ''' Captions of the non-file dialogs that WithDialogs closed, for the tests to check afterwards.
    ''' </summary>
    Private ReadOnly Dialogs As New List(Of String)
    ''' <summary>
    ''' The file name typed into every file dialog; each test sets it before calling WithDialogs.
    ''' </summary>
    Private Answer As String

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Data = New DataTool(String.Format("Data Source={0};Version=3;", Path.Combine(Folder, "database.db3")))
        Data.CheckUpdate()
        GetType(SSHTool).Assembly.GetType("MainApp").GetField("XenDataTool", Flags).SetValue(Nothing, Data)
        If OwnStateDb Then
            Directory.CreateDirectory(Path.GetDirectoryName(StateDb))
            ' A minimal XML database with one pool table, so a download has known content to
            ' compare byte by byte.
            File.WriteAllText(StateDb, "<database><table name=""pool"" /></database>")
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If OwnStateDb Then File.Delete(StateDb)
        Data.Dispose()
        SQLiteConnection.ClearAllPools()
        Directory.Delete(Folder, True)
    End Sub

    Private Shared Function Host(Optional Password As String = "Xen-ssh-1") As XENServer
        Return New XENServer With {.DisplayName = "Testpool", .ServerName = "127.0.0.1", .ServerUserName = "xenssh", .ServerPassword = Password}
    End Function

    ''' <summary>
    ''' A depth-first flatten that lists each control before its children; c itself is not included.
    ''' </summary>
    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ' Runs Job while a timer puts Answer into each file dialog and confirms it; other dialogs are closed and their captions kept.
    Private Sub WithDialogs(Job As Action)
        ' Using disposes the timer when Job returns, which ends the answering.
        Using T As New Timer With {.Interval = 300}
            AddHandler T.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible).ToList()
                                       ' A form is treated as a file dialog only if it has a
                                       ' DropDown-style combo box and an AcceptButton; any other
                                       ' visible form is recorded and closed.
                                       Dim Name = AllControls(f).OfType(Of ComboBox).FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                       If Name IsNot Nothing AndAlso f.AcceptButton IsNot Nothing Then
                                           Name.Text = Answer : f.AcceptButton.PerformClick()
                                       Else
                                           Dialogs.Add(f.Text) : f.Close()
                                       End If
                                   Next
                               End Sub
            T.Start()
            Job()
        End Using
    End Sub

    <Fact>
    Public Sub PoolMenuDownloadSavesTheStateDbAndRemembersThePath()
        Dim Browser As New XENBrowserControl
        ' The tree and the menu button are non-public properties, so they are read through
        ' reflection.
        Dim Tree = CType(GetType(XENBrowserControl).GetProperty("AdvTree1", Flags).GetValue(Browser), DevComponents.AdvTree.AdvTree)
        Dim Pool As New XENBrowser.XenPoolNode(New XENBrowser.XenServerNode(Host()))
        Tree.Nodes.Add(Pool)
        Tree.SelectedNode = Pool
        ' Invoking the right-click handler on the selected pool node builds the context menu whose
        ' first sub-item the test then reads.
        GetType(XENBrowserControl).GetMethod("XENBrowser_NodeMouseDown", Flags).Invoke(Browser, {Tree, New DevComponents.AdvTree.TreeNodeMouseEventArgs With {.Button = MouseButtons.Right, .Node = Pool}})
        Dim Clone = CType(GetType(XENBrowserControl).GetProperty("btnSSHTools2", Flags).GetValue(Browser), DevComponents.DotNetBar.ButtonItem).SubItems(0)
        Assert.Equal("Pool Datenbank herunterladen...", Clone.Text)
        Answer = Path.Combine(Folder, "pool.db")

        ' ButtonItem.DoClick is non-public, and calling it runs the item's click as a menu click
        ' would.
        WithDialogs(Sub() GetType(DevComponents.DotNetBar.ButtonItem).GetMethod("DoClick", Flags).Invoke(Clone, Nothing))

        Assert.Empty(Dialogs)
        Assert.Equal(File.ReadAllBytes(StateDb), File.ReadAllBytes(Answer))
        ' The saved path is expected under the global setting "LastSavedStateDB".
        Assert.Equal(Answer, Data.GlobalSettingGet("LastSavedStateDB", ""))
        Browser.Dispose()
    End Sub

    <Fact>
    Public Sub DownloadWithAWrongPasswordShowsTheErrorAndKeepsNoPath()
        Answer = Path.Combine(Folder, "pool.db")
        ' With a wrong password, exactly one dialog captioned "SSH" is expected, and nothing is
        ' saved or remembered.
        WithDialogs(Sub() SSHTool.DownloadStateDB(Host("falsch")))
        Assert.Equal({"SSH"}, Dialogs)
        Assert.False(File.Exists(Answer))
        Assert.Equal("", Data.GlobalSettingGet("LastSavedStateDB", ""))
    End Sub

    <Fact>
    Public Sub ForcedRestoreRefusesAFileThatIsNoPoolDatabase()
        Dim Before As Byte() = File.ReadAllBytes(StateDb)
        Answer = Path.Combine(Folder, "other.db")
        ' Well-formed XML but without a pool table, unlike the file the constructor writes.
        File.WriteAllText(Answer, "<?xml version=""1.0""?><database></database>")
        Dim Result As Boolean
        WithDialogs(Sub() Result = SSHTool.UploadStateDB_Force(Host()))
        Assert.False(Result)
        ' The refusal text is read from SSHTool's shared LastRestoreResponse field.
        Assert.Equal("Ungültige Pool Datenbank!", GetType(SSHTool).GetField("LastRestoreResponse", Flags).GetValue(Nothing))
        ' The pool database must be unchanged byte for byte after the refusal.
        Assert.Equal(Before, File.ReadAllBytes(StateDb))
    End Sub
End Class
