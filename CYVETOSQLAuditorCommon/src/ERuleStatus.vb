''' <summary>
''' Implicit values: RedCross is 0, GreenTick 1, Skipped 2 and Disabled 3.
''' </summary>
Public Enum ERuleStatus
    RedCross
    GreenTick
    Skipped
    Disabled
End Enum
