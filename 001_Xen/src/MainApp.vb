''' <summary>
''' The GUI's start and its shared state: the database, the licence and the main window.
''' </summary>
Friend Module MainApp
    Friend XenDataTool As Xen.Backup.DataTool
    Friend XenLicense As cLicense
    ''' <summary>Title text that cLicense.UpdateText builds.</summary>
    Friend Company As String
    ''' <summary>TaskIDs of the running jobs, rebuilt by JobListControl.</summary>
    Friend RunningTasks As New List(Of Integer)
    Friend MainForm As fMain

    Friend Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Setup()
        MainForm = New fMain
        Application.Run(MainForm)
    End Sub

    ''' <summary>Opens the database (as a database switch in fMain does) and loads License.xlf, else the demo licence.</summary>
    Friend Sub Setup()
        Dim Database As String = Xen.Backup.XENBackupSettings.DatabaseForcedFile
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Database))
        XenDataTool = New Xen.Backup.DataTool(String.Format("Data Source={0};Version=3;", Database))
        XenDataTool.CheckUpdate()
        Dim LicenseFile As String = IO.Path.Combine(Application.StartupPath, "License.xlf")
        If IO.File.Exists(LicenseFile) Then XenLicense = New cLicense(LicenseFile) Else XenLicense = New cLicense()
    End Sub
End Module
