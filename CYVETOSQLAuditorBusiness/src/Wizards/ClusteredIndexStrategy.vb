Option Compare Text

Imports System.Data.SqlClient

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema

Namespace Wizards
	''' <summary>
	''' Wizard strategy for tables that have no clustered index; for a chosen table it marks as
	''' candidates the columns whose share of unique values lies inside a percentage band.
	''' </summary>
	Public Class ClusteredIndexStrategy : Inherits IndexStrategy

		''' <summary>
		''' The band runs from 10 to 40 percent inclusive by default; the setters do not check the
		''' values, so a minimum above the maximum marks no column as a candidate.
		''' </summary>
		Private _clusteredExcandidateMin As Integer = 10
		Private _clusteredExcandidateMax As Integer = 40

		Public Property ClusteredExcandidateMin() As Integer
			Get
				Return (_clusteredExcandidateMin)
			End Get
			Set(ByVal Value As Integer)
				_clusteredExcandidateMin = Value
			End Set
		End Property

		Public Property ClusteredExcandidateMax() As Integer
			Get
				Return (_clusteredExcandidateMax)
			End Get
			Set(ByVal Value As Integer)
				_clusteredExcandidateMax = Value
			End Set
		End Property

		Sub New()

			' Index 0 to 2 holds the text for three successive wizard steps; Description(1)
			' carries a {0} placeholder that must be formatted with a table name before it is
			' shown.
			Title(0) = "Clustered Index"
			Title(1) = "Clustered Index Columns"
			Title(2) = "Clustered Index"

			Description(0) = "Select tables to generate Clustered Index script"
			Description(1) = "Select a Column from the '{0}' table on which to generate Clustered Index"
			Description(2) = "Run the script in Query Analyzer to create clustered index on the table"
			Note(0) = "The aim of this assistant is to show you the tables that don't have Clustered indexes and give you some recommendations on possible appropriate clustered indexes. Basically, " & Environment.NewLine & "1) Every table should have a clustered index;" & Environment.NewLine & "2) The clustered index should be a unique clustered index where possible;" & Environment.NewLine & "3) The clustered index should be on a single column where possible;" & Environment.NewLine & "Disclaimer : The 'candidate' columns are our 'best bets' columns for creating a clustered index. There are really no hard and fast rules on clustered indexes, if you have a database administrator, take his advice as he understands your data, better than a tool ever can. " & Environment.NewLine & "Note: Only fields that can have indices created are displayed. Fields with a datatype of bit, text, ntext and image are not displayed."
			Note(1) = ""

			ShowTablesMissingText = "Tables without Clustered Index"
			ColumnToFilterHeader = "Has Clustered Index"
			ColumnToFilter = "HasClusteredIndex"
			' A row-filter expression that keeps only the rows whose HasClusteredIndex value is
			' 'No'.
			TableListRowFilter = "HasClusteredIndex='No'"

		End Sub

		Public Overrides Sub GetTableList(ByRef tableList As DataTable)
			' Returns every table; only TableListRowFilter narrows it to the tables that lack the
			' index.
			tableList = SQLServerCurr.Databases.Current.Tables.GetTables()
		End Sub

		Public Overrides Sub GetColumnList(ByRef columnList As DataTable, ByVal strTableName As String)

			' An unknown table name makes the list's lookup return Nothing, and the next line then
			' throws NullReferenceException.
			Dim myTable As SQLSchemaTable = SQLServerCurr.Databases.Current.Tables(strTableName)
			' TableNameOwner is assigned before the candidate columns are requested.
			myTable.Columns.TableNameOwner = myTable.Name
			columnList = myTable.Columns.GetClusteredIndexCandidateColumns

			Dim currentRow As DataRow
			For Each currentRow In columnList.Rows
				Dim recordCount As Integer = IntegerHelper.Parse(currentRow("RecCount"))
				Dim uniqueCount As Integer = IntegerHelper.Parse(currentRow("UniqueCount"))
				Dim uniquePercentage As Integer
				' An empty table counts as 100 percent unique, which is above the default maximum
				' of 40, so none of its columns is a candidate unless the band is changed.
				If recordCount = 0 Then
					uniquePercentage = 100
				Else
					' The / operator divides as Double and CInt rounds half to even: 3 unique
					' values in 8 rows give 37.5, which becomes 38 and falls inside the default
					' band.
					uniquePercentage = CInt(uniqueCount/recordCount*100)
				End If

				If uniquePercentage >= _clusteredExcandidateMin And uniquePercentage <= _clusteredExcandidateMax Then
					currentRow("IsCandidate") = True
				Else
					currentRow("IsCandidate") = False
				End If

				' The returned table must contain IsCandidate and UniquePercentage columns, or
				' writing to them throws ArgumentException.
				currentRow("UniquePercentage") = uniquePercentage
			Next
		End Sub

	End Class
End Namespace
