Namespace Schema
    ''' <summary>
    ''' Integer-backed kinds of script statement: create, alter or drop.
    ''' </summary>
    Public Enum SQLScriptType As Integer
        Create = 0
        Alter = 1
        Drop = 2
        Update = 3
    End Enum
End Namespace
