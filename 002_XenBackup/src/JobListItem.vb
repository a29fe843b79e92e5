' Describes one entry of the job list: its job and task IDs, fixed at construction, a settable
' start date, its kind, and for running jobs the live backup or restore object.
Imports System.ComponentModel, System.Reflection, System.Windows.Forms

Public Class JobListItem
    Enum JobListItemType
        Backup
        Restore
        PlannedBackup
        PlannedRestore
    End Enum
    Friend JobType As JobListItemType = JobListItemType.Backup
    ''' <summary>
    ''' Nothing for planned jobs; otherwise the running XENBackup or XENImporter.
    ''' </summary>
    Friend Instance As Object

    Private _JobID As Integer
    Private _TaskID As Integer
    Private _StartDate As DateTime

    ReadOnly Property JobID() As Integer
        Get
            Return _JobID
        End Get
    End Property
    ReadOnly Property TaskID() As Integer
        Get
            Return _TaskID
        End Get
    End Property
    Property StartDate() As DateTime
        Get
            Return _StartDate
        End Get
        Set(ByVal value As DateTime)
            _StartDate = value
        End Set
    End Property

    Sub New(ByVal JobID As Integer, ByVal TaskID As Integer)
        _JobID = JobID
        _TaskID = TaskID
    End Sub
End Class
