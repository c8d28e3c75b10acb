''' <summary>
''' Three plain enums with implicit values from zero, so reordering members changes their numbers.
''' </summary>
Public Enum ConnectionStateEnum
    Unknown
    Available
    Unavailable
    Connected
End Enum

Public Enum ContestantState
    Normal
    DNF
    DNS
    DQ
End Enum

Public Enum ClockStates
    Stopped
    ShowDateTime
    Running
End Enum
