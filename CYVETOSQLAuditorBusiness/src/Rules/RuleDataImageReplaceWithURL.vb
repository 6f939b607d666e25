Option Compare Text

Imports CYVETO.SQLAuditor.Business.Schema

Namespace Rules
	''' <summary>
	''' Flags every column whose declared data type is image, working only from the cached schema of
	''' the current database, without querying the server.
	''' </summary>
	Public Class RuleDataImageReplaceWithURL
		Inherits SQLAuditorRuleBase

		''' <summary>
		''' Adds one report row per image column, keyed by the owning table's ID, and returns the
		''' number of such columns, so three image columns spread over two tables give a result of
		''' 3.
		''' </summary>
		Public Overrides Function ReportGenerate() As CYVETO.SQLAuditor.Common.ReportGenerateResult

			Dim Count As Integer = 0

			With SQLServerCurr.Databases.Current
				For Each tbl As SQLSchemaTable In .Tables
					For Each col As SQLSchemaColumn In tbl.Columns
						' ToLower together with Option Compare Text makes this match
						' case-insensitive, so "Image" and "IMAGE" are caught too.
						If (col.Datatype.ToLower = "image") Then
							Count += 1
                            Dim strSummary = String.Format("[{0}].[{1}] is image data type, use a URL instead.", tbl.Name, col.Name)
                            InsertReportRow(tbl.ID, tbl.Name, strSummary)
						End If
					Next
				Next
			End With

			Return New CYVETO.SQLAuditor.Common.ReportGenerateResult(Count)

		End Function

		''' <summary>
		''' The script holds only PRINT statements repeating the report's advice; nothing in the
		''' data or schema is changed by it.
		''' </summary>
		Public Overrides Function ScriptGenerate() As String

			Dim scriptBuilder As SQLScript = GetSQLScirptBuilder()
			scriptBuilder.AppendHeader(RuleTitle, ScriptActionDescription, Nothing, True)

			With SQLServerCurr.Databases.Current
				For Each tbl As SQLSchemaTable In .Tables
					For Each col As SQLSchemaColumn In tbl.Columns
						If (col.Datatype.ToLower = "image") Then
							scriptBuilder.AppendPrintStatement(String.Format("[{0}].[{1}] is image data type, use a URL instead.", tbl.Name, col.Name))
						End If
					Next
				Next
			End With

			Return scriptBuilder.ToString

		End Function

	End Class
End Namespace
