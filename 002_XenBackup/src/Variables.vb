''' <summary>
''' Holds a shared Date for the service start and defines scheduler kinds and weekday bit flags.
''' </summary>
Module Variables

    Public ServiceStartDate As Date

End Module

Public Enum eSchedulerType As Integer
    SchedulerOnce = 0
    SchedulerDaily = 1
    SchedulerWeekly = 2
    SchedulerMonthly = 3
End Enum

Public Enum eWeeklyBits As Integer
    Monday = 1
    Tuesday = 2
    Wednesday = 4
    Thursday = 8
    Friday = 16
    Saturday = 32
    Sunday = 64
End Enum
