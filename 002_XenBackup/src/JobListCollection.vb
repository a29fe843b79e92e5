' Holds job list entries in an ArrayList, with wrappers typed to JobListItem for adding, indexing
' and lookup. Lookups by job ID and by task ID are linear scans, and Sort orders the entries
' ascending with JobListItemComparer.
Imports System.ComponentModel
Imports System.Windows.Forms

<ToolboxItem(False)> _
<DesignTimeVisible(False)> _
Public Class JobListCollection
    Inherits ArrayList

    Public Overloads Sub Clear()
        If Me.Count > 0 Then
            MyBase.Clear()
        End If
    End Sub

    Public Function Add(ByVal Item As JobListItem) As Integer
        Return MyBase.Add(Item)
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As JobListItem
        Get
            Return MyBase.Item(Index)
        End Get
    End Property
    ''' <summary>
    ''' Returns the first entry with the given job ID, or Nothing when none matches.
    ''' </summary>
    ReadOnly Property ItemByJobID(ByVal JobID As Integer) As JobListItem
        Get
            For i As Integer = 0 To Me.Count - 1
                If MyBase.Item(i).JobID = JobID Then
                    Return MyBase.Item(i)
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Function IndexOf(ByVal value As JobListItem) As Integer
        Return MyBase.IndexOf(CType(value, Object))
    End Function

    Public Sub New()
    End Sub

    Public Function ContainsJobsID(ByVal JobID As Integer) As Boolean
        Dim C As JobListItem
        For i As Integer = 0 To Me.Count - 1
            C = CType(MyBase.Item(i), JobListItem)
            If C.JobID = JobID Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' A task ID of zero or below means no task, so it never counts as a match. For example, two
    ''' planned jobs that both have TaskID 0 are not treated as duplicates.
    ''' </summary>
    Public Function ContainsTaskID(ByVal TaskID As Integer) As Boolean
        If TaskID > 0 Then
            Dim C As JobListItem
            For i As Integer = 0 To Me.Count - 1
                C = CType(MyBase.Item(i), JobListItem)
                If C.TaskID = TaskID Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function
    ''' <summary>
    ''' Exceptions thrown while sorting are caught here, so callers always go on with the list; an
    ''' empty list skips the sort.
    ''' </summary>
    Public Overloads Sub Sort()
        If Me.Count > 0 Then
            Try
                MyBase.Sort(New JobListItemComparer(SortOrder.Ascending))
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
