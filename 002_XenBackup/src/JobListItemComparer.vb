' Orders JobListItem objects by StartDate for a list view sort. It returns the plain comparison
' when SortOrder is Ascending and its negation for any other value. Equal dates give 0.
Imports System.Collections
Imports System.Windows.Forms

''' <summary>
''' Special ListviewComparer der nach Datum sortieren kann
''' </summary>
Public Class JobListItemComparer
    Implements IComparer

    Private _sortOrder As SortOrder

    Public Sub New()

    End Sub

    Public Sub New(ByVal initialSortOrder As SortOrder)
        _sortOrder = initialSortOrder
    End Sub

    ''' <summary>
    ''' Both arguments are cast with CType, so anything but a JobListItem throws. Example: x
    ''' starting later than y gives 1 under Ascending and -1 otherwise. The parameterless
    ''' constructor leaves _sortOrder at None, which takes the descending branches.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Dim xlistview As JobListItem = CType(x, JobListItem)
        Dim ylistview As JobListItem = CType(y, JobListItem)

        If xlistview.StartDate > ylistview.StartDate Then
            If SortOrder = SortOrder.Ascending Then
                Return 1
            Else
                Return -1
            End If
        ElseIf xlistview.StartDate < ylistview.StartDate Then
            If SortOrder = SortOrder.Ascending Then
                Return -1
            Else
                Return 1
            End If
        Else
            Return 0
        End If
    End Function

    Public Property SortOrder() As SortOrder
        Get
            Return _sortOrder
        End Get
        Set(ByVal value As SortOrder)
            _sortOrder = value
        End Set
    End Property

End Class
