''' <summary>
''' Interfaces für Featureklassen zur Festlegung der Funktionsklasse
''' </summary>
''' <remarks></remarks>
Public Interface IScheduleMode

    ''' <summary>
    ''' Browsable(False) hides SchedulePattern from property grids.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Property SchedulePattern() As String

    Function IsValid() As Boolean

    Event DataChanged()

End Interface
