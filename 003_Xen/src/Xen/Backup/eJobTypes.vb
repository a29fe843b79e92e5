Namespace Xen.Backup
    ''' <summary>
    ''' Members are numbered 0, 1, 2 by order, so inserting one renumbers those after it.
    ''' </summary>
    Public Enum eJobTypes
        Backup
        Restore
        MoveVDI
        ' Names the callers use for the same values (fMain's menu lists the jobs that are neither backup nor restore as ImportLocalBackupFile).
        eBackup = Backup
        Move = MoveVDI
        ImportLocalBackupFile = MoveVDI
        ''' <summary>
        ''' Every job type; DataTool's DeleteRunningJobs and ChangeRunningJobs then drop the JobType filter.
        ''' </summary>
        eAll = -1
        AlleJobs = eAll
    End Enum
End Namespace
