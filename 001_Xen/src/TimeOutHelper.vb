''' <summary>
''' Exposes a read-only Result object and a TryGetValue method whose optional millisecond timeout
''' defaults to 5000.
''' </summary>
Public Class TimeOutHelper

  Private _Result As Object = Nothing
  Public ReadOnly Property Result() As Object
    Get
      Return _Result
    End Get
  End Property


  Private Delegate Function MyFunction() As Object

  Public Function TryGetValue(Optional ByVal timeoutms As Long = 5000) As Boolean


  End Function

End Class
