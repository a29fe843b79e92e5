' 003's XENServer, XENMachine(s) and XENBackup through the XenAPI stand-in against the stand-in XenServer.
Public Class XenServerTests
    Implements IClassFixture(Of StandInServer), IDisposable

    ''' <summary>
    ''' The class fixture's server is shared by all tests here, while each test gets its own folder.
    ''' </summary>
    Private ReadOnly Server As StandInServer
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "xbtest-" & Guid.NewGuid.ToString("N"))

    Public Sub New(Server As StandInServer)
        Me.Server = Server
        Directory.CreateDirectory(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    Private Function Login(Optional Password As String = StandInServer.Password) As XENServer
        Return New XENServer("127.0.0.1", Server.Port, StandInServer.User, Password)
    End Function

    Private Shared Function VMNames(Xen As XENServer) As List(Of String)
        ' Sorted by name, so the lists compare regardless of the server's record order.
        Return (From vm In XenAPI.VM.get_all_records(Xen.Session).Values Select vm.name_label Order By name_label).ToList()
    End Function

    ' The entries of an uncompressed tar file: name and content, in order.
    Private Shared Function TarEntries(FileName As String) As List(Of KeyValuePair(Of String, Byte()))
        ' Each tar header block is 512 bytes, with the name in bytes 0–99 padded with NUL and the
        ' size as octal ASCII in bytes 124–134. The data follows, padded to a multiple of 512.
        ' Reading stops at the end of the file or at a block whose first byte is 0.
        Dim b As Byte() = File.ReadAllBytes(FileName), Result As New List(Of KeyValuePair(Of String, Byte())), o As Integer
        While o + 512 <= b.Length AndAlso b(o) <> 0
            ' Example: "00000001750" in octal is 1000 bytes; a size of 0 gives Data(-1), an empty
            ' array.
            Dim n As Integer = Convert.ToInt32(Text.Encoding.ASCII.GetString(b, o + 124, 11), 8), Data(n - 1) As Byte
            Array.Copy(b, o + 512, Data, 0, n)
            Result.Add(New KeyValuePair(Of String, Byte())(Text.Encoding.ASCII.GetString(b, o, 100).TrimEnd(ChrW(0)), Data))
            ' For n = 1000, the data takes (1000 + 511) \ 512 = 2 blocks, so the next header is at
            ' o + 512 + 1024.
            o += 512 + ((n + 511) \ 512) * 512
        End While
        Return Result
    End Function

    ' Field of the VM record in the ova.xml that a backup file starts with.
    Private Shared Function OvaVM(Entry As KeyValuePair(Of String, Byte()), Field As String) As String
        Assert.Equal("ova.xml", Entry.Key)
        Dim x As New Xml.XmlDocument()
        x.LoadXml(Text.Encoding.UTF8.GetString(Entry.Value))
        ' Finds the struct whose class member is VM, then reads the named member of its snapshot
        ' struct.
        Return x.SelectSingleNode("//struct[member[name='class' and value='VM']]/member[name='snapshot']/value/struct/member[name='" & Field & "']/value").InnerText
    End Function

    ' Backs up the named VM into the temp folder and returns the machine; the file is the folder's only one.
    Private Function Backup(Name As String, BackupType As XENBackup.eXenBackupType) As XENMachine
        Dim Xen As XENServer = Login()
        Assert.True(Xen.Login())
        ' Single throws unless exactly one machine has this name.
        Dim Machine As XENMachine = Xen.GetMachines(False).Cast(Of XENMachine).Single(Function(m) m.DisplayName = Name)
        Dim Job As New XENBackup(Xen, Machine, BackupType) With {.ExportPath = Folder}
        Dim Done As XENBackup.BackupCompletedEventArgs = Nothing, Errors As New List(Of String)
        ' Done is read as soon as StartBackup returns, so BackupCompleted must have fired by then;
        ' otherwise Done is Nothing and reading Cancel throws.
        AddHandler Job.BackupCompleted, Sub(s, e) Done = e
        AddHandler Job.BackupException, Sub(s, e) Errors.Add(e.Message)
        Job.StartBackup()
        Assert.Empty(Errors)
        Assert.False(Done.Cancel)
        Return Machine
    End Function

    <Fact>
    Public Sub LoginListsTheMachinesAndAWrongPasswordFails()
        Dim Xen As XENServer = Login()
        Assert.True(Xen.Login())
        Assert.True(Xen.LoggedIn)
        Dim Machines As XENMachines = Xen.GetMachines(False)
        ' The expected order is by name, so Machines(2) is web01 (running) and Machines(1) is
        ' test01 (halted).
        Assert.Equal({"db01", "test01", "web01"}, Machines.Cast(Of XENMachine).Select(Function(m) m.DisplayName))
        Assert.Equal(XenAPI.vm_power_state.Running, Machines(2).PowerState)

        ' The machine is built from its UUID alone; RefreshData has to load its name and power
        ' state.
        Dim Machine As New XENMachine(Xen, Machines(1).UUID, Nothing)
        Assert.True(Machine.RefreshData(False))
        Assert.Equal("test01", Machine.DisplayName)
        Assert.Equal(XenAPI.vm_power_state.Halted, Machine.PowerState)
        Assert.True(Xen.Logout())

        Dim Wrong As XENServer = Login("falsch")
        Assert.False(Wrong.Login())
        Assert.False(Wrong.LoggedIn)
        ' Without a login, GetMachines is expected to return Nothing.
        Assert.Null(Wrong.GetMachines(False))
        ' The session object still exists after the failed login, so calling login_with_password
        ' on it directly exposes XenAPI's failure code.
        Dim Failure As XenAPI.Failure = Assert.Throws(Of XenAPI.Failure)(Sub() Wrong.Session.login_with_password(StandInServer.User, "falsch"))
        Assert.Equal("SESSION_AUTHENTICATION_FAILED", Failure.ShortMessage)
    End Sub

    ' A running VM goes out as a snapshot of it, which is removed afterwards; a halted one goes out as itself.
    <Theory>
    <InlineData("web01", True)>
    <InlineData("test01", False)>
    Public Sub BackupLeavesAnXvaOfTheVMAndNoSnapshot(Name As String, Running As Boolean)
        Dim Xen As XENServer = Login()
        Assert.True(Xen.Login())
        Dim Before As List(Of String) = VMNames(Xen)

        Dim Machine As XENMachine = Backup(Name, XENBackup.eXenBackupType.VMBackupComplete)
        ' The file must be the only one matching "*_" plus the name plus ".xva".
        Dim Entries = TarEntries(Assert.Single(Directory.GetFiles(Folder, "*_" & Name & ".xva")))
        Assert.Equal(Name, OvaVM(Entries(0), "name_label"))
        ' A running VM is exported from a snapshot whose uuid differs from the machine's, while a
        ' halted VM is exported as itself.
        Assert.Equal(Running, OvaVM(Entries(0), "uuid") <> Machine.UUID)
        Assert.True(Entries.Count > 1)

        ' An unchanged VM list shows the snapshot was removed.
        Assert.Equal(Before, VMNames(Xen))
    End Sub

    <Fact>
    Public Sub MetaBackupLeavesTheVMRecordWithoutDisks()
        Backup("db01", XENBackup.eXenBackupType.VMBackupMeta)
        ' A meta backup is a tar with a single entry, ova.xml, and no disk data.
        Dim Entry = Assert.Single(TarEntries(Assert.Single(Directory.GetFiles(Folder, "*_db01.meta"))))
        Assert.Equal("db01", OvaVM(Entry, "name_label"))
    End Sub

    ' A backup cancelled as soon as it starts reports the cancel and leaves no file behind.
    <Fact>
    Public Sub BackupCancelledAtItsStartLeavesNoFile()
        Dim Xen As XENServer = Login()
        Assert.True(Xen.Login())
        Dim Machine As XENMachine = Xen.GetMachines(False).Cast(Of XENMachine).Single(Function(m) m.DisplayName = "web01")
        Dim Job As New XENBackup(Xen, Machine, XENBackup.eXenBackupType.VMBackupComplete) With {.ExportPath = Folder}
        Dim Done As XENBackup.BackupCompletedEventArgs = Nothing
        ' Cancelling from the BackupStarted handler stops the backup before any file is written.
        AddHandler Job.BackupStarted, Sub(s, e) Job.CancelBackup()
        AddHandler Job.BackupCompleted, Sub(s, e) Done = e
        Job.StartBackup()
        Assert.True(Done.Cancel)
        Assert.Empty(Directory.GetFiles(Folder))
    End Sub

    ' A "/" in the VM name becomes "_" in the file name, so the file lands in the target folder.
    <Fact>
    Public Sub BackupOfAVMWithASlashInItsNameLeavesOneFileInTheFolder()
        Dim Xen As XENServer = Login()
        Assert.True(Xen.Login())
        ' get_by_uuid returns the reference that set_name_label needs.
        Dim VM As String = XenAPI.VM.get_by_uuid(Xen.Session, Xen.GetMachines(False).Cast(Of XENMachine).Single(Function(m) m.DisplayName = "test01").UUID)
        XenAPI.VM.set_name_label(Xen.Session, VM, "a/b")
        Try
            ' The name is restored in Finally because the fixture's server, and so this VM, is
            ' shared with the class's other tests.
            Backup("a/b", XENBackup.eXenBackupType.VMBackupComplete)
            Assert.Single(Directory.GetFiles(Folder, "*_a_b.xva"))
            Assert.Single(Directory.GetFileSystemEntries(Folder))
        Finally
            XenAPI.VM.set_name_label(Xen.Session, VM, "test01")
        End Try
    End Sub
End Class
