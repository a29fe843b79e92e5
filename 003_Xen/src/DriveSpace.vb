' Reads a drive's free and total space once, at construction, through IO.DriveInfo, turns the byte
' counts into whole megabytes and derives used space and free and used fractions from them. When
' the lookup fails the constructor only leaves IsValid False and every figure at zero. After
' construction the figures are fixed; only DriveName can still be changed.
Imports System.Runtime.InteropServices

Public Class DriveSpace
#Region "Win32 Call"
    ' kernel32 is not there under Mono: IO.DriveInfo gives the same figures, 0 on a bad drive.
    Private Function GetDiskFreeSpaceEx(ByVal Drive As String, ByRef FreeBytesAvailableToCaller As ULong, _
        ByRef TotalNumberOfBytes As ULong, ByRef TotalNumberOfFreeBytes As ULong) As Integer
        Try
            Dim Info As New IO.DriveInfo(Drive)
            FreeBytesAvailableToCaller = Info.AvailableFreeSpace
            TotalNumberOfBytes = Info.TotalSize
            TotalNumberOfFreeBytes = Info.TotalFreeSpace
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function
#End Region

    Private mDriveName As String
    Private mFreeSpace As Long
    Private mUsedSpace As Long
    Private mFreePercent As Double
    Private mUsedPercent As Double
    Private mTotalSpace As Long
    Private _Valid As Boolean = False

    Public Sub New(ByVal driveName As String)
        Dim lSuccess As Integer
        Dim FreeBytesAvailableToCaller As ULong
        Dim TotalNumberOfBytes As ULong
        Dim TotalNumberOfFreeBytes As ULong

        lSuccess = GetDiskFreeSpaceEx(driveName, FreeBytesAvailableToCaller, TotalNumberOfBytes, TotalNumberOfFreeBytes)
        If lSuccess = 1 Then
            mDriveName = driveName
            ' This is not integer division: / gives a Double, and assigning it to a Long rounds to
            ' nearest with ties to even, so 1,572,864 bytes (1.5 MB) becomes 2 and 2,621,440 bytes
            ' (2.5 MB) also becomes 2.
            mFreeSpace = Convert.ToInt64(FreeBytesAvailableToCaller) / 1024 / 1024 'fix to MB
            mTotalSpace = Convert.ToInt64(TotalNumberOfBytes) / 1024 / 1024 ' fix to MB
            mUsedSpace = mTotalSpace - mFreeSpace
            ' The ratios are fractions between 0 and 1, not percentages: 25,600 MB free of 102,400
            ' gives 0.25, and a zero total gives NaN.
            mFreePercent = mFreeSpace / mTotalSpace
            mUsedPercent = mUsedSpace / mTotalSpace
            _Valid = True
        Else
            _Valid = False
        End If
    End Sub

    Public ReadOnly Property IsValid() As Boolean
        Get
            Return _Valid
        End Get
    End Property
    Public Property DriveName() As String
        Get
            Return mDriveName
        End Get
        Set(ByVal Value As String)
            mDriveName = Value
        End Set
    End Property

    Public ReadOnly Property FreeSpace() As Long
        Get
            Return mFreeSpace
        End Get
    End Property
    Public ReadOnly Property UsedSpace() As Long
        Get
            Return mUsedSpace
        End Get
    End Property
    Public ReadOnly Property TotalSpace() As Long
        Get
            Return mTotalSpace
        End Get
    End Property
    Public ReadOnly Property FreePercent() As Double
        Get
            Return mFreePercent
        End Get
    End Property
    Public ReadOnly Property UsedPercent() As Double
        Get
            Return mUsedPercent
        End Get
    End Property
End Class
