''' <summary>The collation names that Configuration offers as its defaults.</summary>
Public Module Collations

    Public Const SQL_Latin1_General_CP1_CI_AS As String = "SQL_Latin1_General_CP1_CI_AS"
    Public Const SQL_Latin1_General_CP1_CS_AS As String = "SQL_Latin1_General_CP1_CS_AS"

End Module
