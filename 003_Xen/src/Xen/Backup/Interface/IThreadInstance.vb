' Declares the job-thread status values and the contract a running job thread exposes: writable
' job and task IDs, a read-only identity and Xen task reference, and a start date that is set only
' through SetStartDate.
Namespace Xen.Backup.Interface
    Public Enum ThreadInstanceStatus
        Unknown
        WaitingForStart
        InProgress
        Done
        ' Names XENImporter uses for the same values.
        Working = InProgress
        Finished = Done
    End Enum

    Public Interface IThreadInstance
        Property JobID() As Integer
        Property TaskID() As Integer

        ReadOnly Property StartDate() As DateTime
        ReadOnly Property Guid() As Guid
        ReadOnly Property XenTaskRef() As String
        ReadOnly Property Status() As ThreadInstanceStatus

        Sub SetStartDate(ByVal Value As DateTime)
    End Interface
End Namespace
