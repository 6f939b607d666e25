''' <summary>
''' The brackets only escape the names. Values run from 0 to 4, with StroeProcedure at 3.
''' </summary>
Public Enum EDatabaseObject
    [Table]
    [View]
    [Trigger]
    StroeProcedure
    [Index]
End Enum
