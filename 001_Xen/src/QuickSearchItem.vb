''' <summary>
''' Holds a display text with an integer ID; ToString returns the text, so controls that show items
''' through ToString list the text while the ID travels with each entry.
''' </summary>
Public Class QuickSearchItem
    Private _Text As String = String.Empty
    Private _ID As Integer = 0

    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property
    Public Overrides Function ToString() As String

        Return Text
    End Function

    Public Sub New(ByVal Text As String, ByVal ID As Integer)
        _Text = Text
        _ID = ID

    End Sub
End Class
