''' <summary>
''' What a rule's ReportGenerate found: the number of problems and a summary text. The rule
''' collection keeps both in tblRule (RecordAffected, ProcessSummary).
''' </summary>
Public Class ReportGenerateResult

    Public Sub New()
    End Sub

    Public Sub New(ByVal recordsAffected As Integer)
        Me.RecordsAffected = recordsAffected
    End Sub

    ''' <summary>Takes the count a COUNT(*) query returned.</summary>
    Public Sub New(ByVal recordsAffected As Object)
        If recordsAffected IsNot Nothing AndAlso Not IsDBNull(recordsAffected) Then Me.RecordsAffected = CInt(recordsAffected)
    End Sub

    Public Sub New(ByVal recordsAffected As Integer, ByVal summary As String)
        Me.RecordsAffected = recordsAffected
        Me.Summary = summary
    End Sub

    Public Property RecordsAffected() As Integer

    Public Property Summary() As String = String.Empty

End Class
