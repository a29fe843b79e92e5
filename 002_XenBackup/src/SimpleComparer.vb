''' <summary>
''' Compares two objects by the value of the property named in PropertyToSort, read through
''' reflection. The PropertyInfo is taken from x's type on every call and applied to y as well, so
''' both objects must expose that property. SortOrder None or equal values give 0. Otherwise the
''' late-bound &gt; test decides: Ascending returns 1 when x is larger, and Descending reverses the
''' sign. Example: values 5 and 3 give 1 ascending, so 3 sorts first, and -1 descending. The
''' property values must support = and &gt; comparison.
''' </summary>
Public Class SimpleComparer
    Implements System.Collections.IComparer

    Private _propertyToSort As String
    Private _sortOrder As System.Windows.Forms.SortOrder


    Public Sub New(ByVal propertyToSort As String)
        Me.New(propertyToSort, System.Windows.Forms.SortOrder.Ascending)
    End Sub 'New

    Public Sub New(ByVal propertyToSort As String, ByVal sortOrder As System.Windows.Forms.SortOrder)
        MyBase.New()
        Me._propertyToSort = propertyToSort
        Me._sortOrder = sortOrder
    End Sub 'New

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim meClass As Type = x.GetType
        Dim myProperty As System.Reflection.PropertyInfo = meClass.GetProperty(Me.PropertyToSort)

        If Me.SortOrder = System.Windows.Forms.SortOrder.None OrElse myProperty.GetValue(x, Nothing) = myProperty.GetValue(y, Nothing) Then
            Return 0
        End If

        If myProperty.GetValue(x, Nothing) > myProperty.GetValue(y, Nothing) Then
            If Me.SortOrder = System.Windows.Forms.SortOrder.Ascending Then
                Return 1
            Else
                Return -1
            End If
        Else
            If Me.SortOrder = System.Windows.Forms.SortOrder.Ascending Then
                Return -1
            Else
                Return 1
            End If
        End If
    End Function 'Compare

    Public Property SortOrder() As System.Windows.Forms.SortOrder
        Get
            Return _sortOrder
        End Get
        Set(ByVal value As System.Windows.Forms.SortOrder)
            _sortOrder = value
        End Set
    End Property 'SortOrder

    Public Property PropertyToSort() As String
        Get
            Return _propertyToSort
        End Get
        Set(ByVal value As String)
            _propertyToSort = value
        End Set
    End Property 'PropertyToSort
End Class
