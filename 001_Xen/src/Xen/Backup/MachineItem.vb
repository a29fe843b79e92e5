' Holds a machine's numeric ID and UUID string, which are set together by the Friend constructor;
' only the UUID is exposed publicly.
Imports XenAPI

Namespace Xen.Backup
Public Class MachineItem
    Friend ID As Integer = 0
    Friend _UUID As String = String.Empty
    Public ReadOnly Property UUID() As String
        Get
            Return _UUID
        End Get
    End Property
    Friend Sub New(ByVal MachineID As Integer, ByVal MachineUUID As String)
        ID = MachineID
        _UUID = MachineUUID
    End Sub
End Class
End Namespace
