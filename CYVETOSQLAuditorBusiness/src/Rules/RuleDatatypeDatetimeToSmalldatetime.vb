Option Compare Text

Imports CYVETO.SQLAuditor.Common

Namespace Rules

    ''' <summary>
    ''' Reports the datetime columns whose stored values all fit smalldatetime (1900-01-01 to
    ''' 2079-06-06), so they can take the smaller type. The script is RuleDatatypeCheck's, driven by
    ''' the report rows.
    ''' </summary>
    Public Class RuleDatatypeDatetimeToSmalldatetime
        Inherits RuleDatatypeCheck

        Public Overrides Function ReportGenerate() As ReportGenerateResult
            Dim count As Integer = 0
            For Each t As SQLSchemaTable In SQLServerCurr.Databases.Current.Tables
                For Each c As SQLSchemaColumn In t.Columns
                    If c.Datatype.ToLower = "datetime" AndAlso FitsSmallDateTime(t, c.Name) Then
                        count += 1
                        InsertReportRow(t.ID, c.Name, String.Format("Change [{0}].[{1}].[{2}] from datetime to smalldatetime", t.Owner, t.Name, c.Name), t.Name, "smalldatetime")
                    End If
                Next
            Next
            Return New ReportGenerateResult(count)
        End Function

        ''' <summary>True when the table has rows and none of them lies outside the smalldatetime range.</summary>
        Private Function FitsSmallDateTime(ByVal table As SQLSchemaTable, ByVal column As String) As Boolean
            Dim sql As String = String.Format("SELECT COUNT(*) FROM [{0}].[{1}] WHERE [{2}] < '{3:yyyyMMdd}' OR [{2}] > '{4:yyyyMMdd}'", _
                table.Owner.Replace("]", "]]"), table.Name.Replace("]", "]]"), column.Replace("]", "]]"), _
                Configuration.MinValueOfSmallDateTime, Configuration.MaxValueOfSmallDateTime)
            Dim outside As Object = ExecuteScalarOnCurrentSQLServer(sql)
            Return table.RowCount > 0 AndAlso outside IsNot Nothing AndAlso Convert.ToInt32(outside) = 0
        End Function

    End Class

End Namespace
