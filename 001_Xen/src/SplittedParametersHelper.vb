''' <summary>
''' Wraps a string of key=value pairs joined by a delimiter, which is "||" unless the two-argument
''' constructor supplies another, and answers lookups by splitting that stored string again on every
''' call. Nothing is cached, so each lookup scans the pairs in order and the first entry that begins
''' with the key plus "=" wins.
''' </summary>
Public Class SplittedParametersHelper
    Private _Collection As String
    Private _Delimiter As String = "||"
    Public ReadOnly Property Delimiter() As String
        Get
            Return _Delimiter
        End Get
    End Property
    Public Sub New(ByVal Parameters As String)
        Me._Collection = Parameters
    End Sub
    Public Sub New(ByVal Parameters As String, ByVal Delimiter As String)
        Me.New(Parameters)
        Me._Delimiter = Delimiter
    End Sub
    Default Public ReadOnly Property ContainsKey(ByVal Key As String) As String
        Get
            'Gibt true zurück wenn der Key existiert
            Dim _Splitted As String() = Split(Me._Collection, Me.Delimiter)
            For i As Integer = 0 To _Splitted.Length - 1
                If _Splitted(i).StartsWith(Key + "=") Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property
    Public ReadOnly Property Value(ByVal Key As String, ByVal DefaultValue As String) As String
        Get
            Dim _ReturnValue As String = DefaultValue
            Dim _Splitted As String() = Split(Me._Collection, Me.Delimiter)
            For i As Integer = 0 To _Splitted.Length - 1
                If _Splitted(i).StartsWith(Key + "=") Then
                    ' Limiting the split to two parts keeps any further equals signs in the value,
                    ' so "NAME=a=b" yields "a=b".
                    Return Split(_Splitted(i), "=", 2, CompareMethod.Text)(1)
                End If
            Next
            Return _ReturnValue
        End Get
    End Property
End Class
