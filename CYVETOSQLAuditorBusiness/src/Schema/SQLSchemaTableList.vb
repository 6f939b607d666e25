Option Compare Text

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports CYVETO.SQLAuditor.Common


Namespace Schema
	
	''' <summary>
	''' Table objects are read from the schemaTables source in name order and kept in maylTable;
	''' every reader below calls CheckSchemaLoaded before it touches the list.
	''' </summary>
	Public Class SQLSchemaTableList
		Inherits SQLSchemaObjectBase
		Implements System.Collections.IEnumerable

		Protected mParentDatabase As SQLSchemaDatabase
		Protected maylTable As ArrayList

		Public Sub New(ByVal pstrSchemaSourceConnectionString As String)

			' The list is created here, so Clear, Count and enumeration never meet Nothing.
			maylTable = New ArrayList()

			mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
			' LoadSchema puts this name in brackets in its SELECT, so it must match the source
			' table exactly.
			mstrSchemaSourceSQL = "schemaTables"

		End Sub

		Public Property ParentDatabase() As SQLSchemaDatabase
			Get
				Return (mParentDatabase)
			End Get
			Set(ByVal Value As SQLSchemaDatabase)
				mParentDatabase = Value
			End Set
		End Property

		'Default Property
		Default Public ReadOnly Property Item(ByVal pstrTableName As String) As SQLSchemaTable
			Get

				CheckSchemaLoaded()

				Dim objTable As SQLSchemaTable

				For Each objTable In maylTable

					' Option Compare Text makes this match ignore case, and the first match wins;
					' when no table matches, the getter ends without a Return and the caller gets
					' Nothing.
					If objTable.Name = pstrTableName Then
						Return (objTable)
					End If

				Next

			End Get
		End Property

		Default Public ReadOnly Property Item(ByVal index As Integer) As SQLSchemaTable
			Get
				CheckSchemaLoaded()
				' An index outside 0 to Count - 1 makes the ArrayList throw
				' ArgumentOutOfRangeException.
				Return CType(maylTable(index), SQLSchemaTable)
			End Get
		End Property

		Public ReadOnly Property Count() As Integer
			Get

				CheckSchemaLoaded()

				Return (maylTable.Count)

			End Get
		End Property

		Protected Overrides Function LoadSchema() As Boolean

			Dim dr As OleDbDataReader
			Dim objTable As SQLSchemaTable

			dr = GetSchemaDataReader("SELECT * FROM [" & mstrSchemaSourceSQL & "] " & _
									 "ORDER BY [Name]")


			' Clearing first means that a second load replaces the tables instead of adding
			' duplicates.
			maylTable.Clear()

			Try
			While dr.Read

				' Each table receives this list's connection string and ParentDatabase, so it
				' reaches the same snapshot that the list reads.
				objTable = New SQLSchemaTable(mstrSchemaSourceConnectionString)

				With objTable

					.CreateDate = Convert.ToDateTime(dr.Item("CreateDate"))
					.DataSpaceUsed = Convert.ToInt32(dr.Item("DataSpaceUsed"))
					.ID = Convert.ToInt32(dr.Item("ID"))
					.Name = Convert.ToString(dr.Item("Name"))
					.Owner = Convert.ToString(dr.Item("Owner"))
					.RowCount = Convert.ToInt32(dr.Item("Rows"))
					.SQLScript = Convert.ToString(dr.Item("SQLScript"))
					.ParentDatabase = mParentDatabase

					maylTable.Add(objTable)

				End With


			End While

			Finally
			dr.Close()
			End Try

			mbolIsSchemaLoaded = True
			mbolIsSchemaCurrent = True

			' Nothing converts to False for a Boolean, so callers always receive False here.
			Return Nothing

		End Function

		Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

			CheckSchemaLoaded()
			Return (maylTable.GetEnumerator)

		End Function

		Public Function GetTables() As DataTable
			' Reads a separate query into a DataTable and leaves maylTable untouched; both wizard
			' strategies return this table from GetTableList.
			Return GetSchemaDataTable("SELECT * FROM [qrySchemaTables]", "qrySchemaTables")
		End Function

		Public Function GetTablesWithoutTimestampColumn() As DataTable
			Return GetSchemaDataTable("SELECT * FROM [qrySchemaTablesWithoutTimestampColumn]", "qrySchemaTablesWithoutTimestampColumn")
		End Function

	End Class

End Namespace
