''' <summary>
''' The cancel flag that the builders test between their steps. A host sets HasCanceled to stop
''' a build that is under way, and sets it back to False before it starts the next one.
''' </summary>
Public NotInheritable Class MSSQL

    Public Shared Property HasCanceled() As Boolean

End Class
