Option Compare Text

Imports System.Data.SqlClient

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema

Namespace Wizards
	''' <summary>
	''' Wizard strategy for tables without a primary key; it scores columns like the clustered-index
	''' strategy but marks a column as a candidate only when its values come out 100 percent unique.
	''' </summary>
	Public Class PrimaryKeyStrategy : Inherits IndexStrategy
		Sub New()

			Title(0) = "Primary Key"
			Title(1) = "Primary Key Columns"
			Title(2) = "Primary Key"

			Description(0) = "Select tables to generate Primary Key script"
			Description(1) = "Select a Column from the '{0}' table on which to generate Primary Key"
			Description(2) = "Run the script in Query Analyzer to create Primary Key on the table"
			Note(0) = "The aim of this assistant is to show you the tables that don't have Primary Key and give you some recommendations on possible appropriate primary keys. "
			Note(1) = "Note: Primary Key should be on an appropriate field. Column 'Is Candidate' is checked, if 'Unique %' column is 100%"

			ShowTablesMissingText = "Tables without Primary Key"
			ColumnToFilterHeader = "Has Primary Key"
			ColumnToFilter = "HasPrimaryKey"
			' Keeps only the table-list rows whose HasPrimaryKey value is 'No'.
			TableListRowFilter = "HasPrimaryKey='No'"

		End Sub

		Public Overrides Sub GetTableList(ByRef tableList As DataTable)
			tableList = SQLServerCurr.Databases.Current.Tables.GetTables()
		End Sub

		Public Overrides Sub GetColumnList(ByRef columnList As DataTable, ByVal strTableName As String)

			Dim myTable As SQLSchemaTable = SQLServerCurr.Databases.Current.Tables(strTableName)
			myTable.Columns.TableNameOwner = myTable.Name
			' Uses the same candidate-column query as the clustered-index strategy, so only the
			' rule below differs between the two.
			columnList = myTable.Columns.GetClusteredIndexCandidateColumns

			Dim currentRow As DataRow
			For Each currentRow In columnList.Rows
				Dim recordCount As Integer = IntegerHelper.Parse(currentRow("RecCount"), 0)
				Dim uniqueCount As Integer = IntegerHelper.Parse(currentRow("UniqueCount"), 0)
				Dim uniquePercentage As Integer
				' An empty table counts as 100 percent unique, so every one of its columns is
				' marked as a candidate.
				If recordCount = 0 Then
					uniquePercentage = 100
				Else
					' CInt rounds the Double result; a column with a repeated value stays below 100,
					' so 1,999 unique values in 2,000 rows give 99 and are not marked as a candidate.
					uniquePercentage = CInt(uniqueCount/recordCount*100)
					If uniquePercentage = 100 AndAlso uniqueCount < recordCount Then uniquePercentage = 99
				End If

				If uniquePercentage = 100 Then
					currentRow("IsCandidate") = True
				Else
					currentRow("IsCandidate") = False
				End If

				currentRow("UniquePercentage") = uniquePercentage
			Next
		End Sub

	End Class
End Namespace
