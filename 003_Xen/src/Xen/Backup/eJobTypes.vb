Namespace Xen.Backup
    ''' <summary>
    ''' Members are numbered 0, 1, 2 by order, so inserting one renumbers those after it.
    ''' </summary>
    Public Enum eJobTypes
        Backup
        Restore
        MoveVDI
    End Enum
End Namespace
