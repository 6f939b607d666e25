Option Compare Text

Imports System.Text
Imports System.Collections.Specialized
Imports System.Windows.Forms

Imports CYVETO.SQLAuditor.Business.Schema
Imports CYVETO.SQLAuditor.RAD.Data

Namespace Rules
	''' <summary>
	''' Compares every user table with the configured standard columns. It reports columns that are
	''' missing or have a different datatype, and scripts renames, alters or additions to bring
	''' tables into line.
	''' </summary>
	Public Class RuleTableMissingStandardColumns
		Inherits SQLAuditorRuleBase

		''' <summary>
		''' Loads the configured standard columns, then checks each one by name against the columns
		''' of every table that is not a customer table. It returns the number of report rows
		''' written.
		''' </summary>
		Public Overrides Function ReportGenerate() As Common.ReportGenerateResult
			Dim columns As New CYVETO.SQLAuditor.RAD.BusinessService.tblOptionStandardColumnsService
			Dim columnsDataSet As CYVETO.SQLAuditor.RAD.Data.tblOptionStandardColumnsDataSet = _
			  New CYVETO.SQLAuditor.RAD.Data.tblOptionStandardColumnsDataSet()
			columns.GetAll(columnsDataSet)

			Dim count As Integer = 0

			' With no standard columns configured, no table is scanned and the count stays 0.
			If columnsDataSet.tblOptionStandardColumns.Count > 0 Then
				Dim CYVETODatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
				For Each table As SQLSchemaTable In CYVETODatabase.Tables
					'Ignore the tables which created by clients in access DB, start with '_zs'
					If IsCustomerSystemTable(table.Name) Then
						Continue For
					End If

					For Each row As CYVETO.SQLAuditor.RAD.Data.tblOptionStandardColumnsDataSet.tblOptionStandardColumnsRow In columnsDataSet.tblOptionStandardColumns.Rows
						Dim isColumnExist As Boolean = False
						Dim isDatatypeCorrect As Boolean = False
						Dim actuallyStoreDataType As String = String.Empty
						For Each column As SQLSchemaColumn In table.Columns
							' Names and datatypes are compared lowercased, so ID matches id. The
							' first match ends the search.
							If column.Name.ToLower() = row.ColumnName.ToLower() Then
								isColumnExist = True
								If column.Datatype.ToLower() <> row.Datatype.ToLower() Then
									' The flag turns True when the datatypes differ, and the
									' actual type is kept for the message.
									isDatatypeCorrect = True
									actuallyStoreDataType = column.Datatype
								End If
								Exit For
							End If
						Next

						' A type mismatch takes precedence, an absent column gets the
						' missed-column row, and a present column with the same type writes
						' nothing. For example, standard Created datetime against a table's
						' Created smalldatetime gives "[T].[Created] expect [datetime], but
						' [smalldatetime]".
						If isDatatypeCorrect Then
							count += 1
							Me.InsertReportRow(table.ID, row.ColumnName, _
								String.Format("[{0}].[{1}] expect [{2}], but [{3}]", _
								table.Name, row.ColumnName, row.Datatype, actuallyStoreDataType), _
								table.Name, table.Owner)
						ElseIf Not isColumnExist Then
							count += 1
							Me.InsertReportRow(table.ID, row.ColumnName, _
								String.Format("Table [{0}] missed column [{1}]", table.Name, row.ColumnName), _
								table.Name, table.Owner)
						End If
					Next
				Next
			End If

			Return New Common.ReportGenerateResult(count)
		End Function

		''' <summary>
		''' The name is trimmed and lowercased before the prefix test, so " _ZSlog" counts.
		''' </summary>
		Private Function IsCustomerSystemTable(ByVal tableName As String) As Boolean
			Return tableName.ToLower().Trim().StartsWith("_zs")
		End Function

		''' <summary>
		''' Builds the fix script from the rows of qryScriptRuleTableMissingStandardColumns, checked
		''' against the local schemaColumns copy. A first pass finds existing timestamp columns that
		''' would need renaming and asks the user once. A second pass writes a rename, an alter or
		''' an add for each column.
		''' </summary>
		Public Overrides Function ScriptGenerate() As String
			Dim script As SQLScript = GetSQLScirptBuilder()
			Dim database As SQLSchemaDatabase = SQLServerCurr.Databases.Current
			Dim columnList As New SQLSchemaColumnList(gstrCnnStrAccessAuditorData, _
			  "SELECT distinct * FROM [qryScriptRuleTableMissingStandardColumns]")

			script.AppendHeader(Me.RuleTitle, Me.ScriptActionDescription, Nothing, True)

			' Check the actual status of database
			Dim dtTime As New schemaColumnsDataSet.schemaColumnsDataTable
			' The whole schemaColumns table is loaded once, and both passes query it in memory
			' with DataTable.Select.
			clsLocalDataHandling.GetTableFromAccessDB(dtTime, String.Format("select * from schemaColumns"), System.Data.CommandType.Text)
			Const STR_TIMESTAMP As String = "timestamp"
			Dim columnNameV As String = String.Empty
			Dim collTimestampColName As New StringCollection
			' Renaming is the default, so when there are no rename candidates no question is asked
			' and no skip note is written.
			Dim isRenameTimestamp As Boolean = True
			For Each column As SQLSchemaColumn In columnList
				If column.Datatype.ToLower = STR_TIMESTAMP Then
					columnNameV = column.Name
					' SQL Server allows only one timestamp column per table, so only the first
					' matching row is used.
					Dim row As schemaColumnsDataSet.schemaColumnsRow() = CType(dtTime.Select(String.Format("datatype='{0}' and ObjectType='Table' and ObjectName='{1}'", STR_TIMESTAMP, column.ObjectName.Replace("'", "''"))), schemaColumnsDataSet.schemaColumnsRow())
					If row.Length > 0 Then
						' Brackets are trimmed so that [RowVer] and RowVer compare as equal.
						row(0).Name = row(0).Name.Trim("["c, "]"c)
						If Not row(0).Name.ToLower() = column.Name.ToLower() Then
							collTimestampColName.Add(String.Format("[{0}].[{1}]", row(0).ObjectName, row(0).Name.Trim("["c, "]"c)))
						End If
					End If
				End If
			Next

			If collTimestampColName.Count > 0 Then
				Dim sbRenameInfoWarning As New System.Text.StringBuilder()
				sbRenameInfoWarning.AppendLine(String.Format("There are already some timestamps in existing tables. Would you like them renamed?"))
				sbRenameInfoWarning.AppendLine()
				' The dialog lists at most 25 names; with 30 candidates it shows 25 and then
				' "...(total 30)".
				Const COL_COUNT As Integer = 25
				Dim detailCount As Integer = 0
				For Each colName As String In collTimestampColName
					detailCount += 1
					If detailCount > COL_COUNT Then
						sbRenameInfoWarning.AppendLine(String.Format("  - ...(total {0})", collTimestampColName.Count))
						Exit For
					Else
						sbRenameInfoWarning.AppendLine(String.Format("  - {0}", colName))
					End If
				Next
				sbRenameInfoWarning.AppendLine()
				sbRenameInfoWarning.AppendFormat("{0}Click 'Yes' to process;{0}Click 'No' to skip renaming for these column(s).", Environment.NewLine)
				sbRenameInfoWarning.AppendLine()
				' The single answer applies to every rename in the second pass.
				isRenameTimestamp = SqlAuditorMessageBox.WaringYesNo(sbRenameInfoWarning.ToString()) = DialogResult.Yes
			End If

			' Now generate the Script
			For Each column As SQLSchemaColumn In columnList
				Dim isNormalGenerate As Boolean = True
				' For a timestamp column, an existing timestamp under another name is renamed, or
				' a skip note is printed instead. In either case an existing timestamp means no
				' new column is added.
				If column.Datatype.ToLower = STR_TIMESTAMP Then
					Dim row As schemaColumnsDataSet.schemaColumnsRow() = CType(dtTime.Select(String.Format("datatype='{0}' and ObjectType='Table' and ObjectName='{1}'", STR_TIMESTAMP, column.ObjectName.Replace("'", "''"))), schemaColumnsDataSet.schemaColumnsRow())

					If row.Length > 0 Then
						row(0).Name = row(0).Name.Trim("["c, "]"c)
						If Not row(0).Name.ToLower() = column.Name.ToLower() Then
							script.AppendComment(String.Format("Rename [{0}].[{1}] to [{2}]", row(0).ObjectName, row(0).Name, column.Name))

							If isRenameTimestamp Then
								' The sp_depends call is emitted commented out, for a manual
								' dependency check before the rename.
								script.AppendLine(String.Format("--EXEC sp_depends '[{0}].[{1}]'", row(0).ObjectName, row(0).Name))
								script.AppendLine(String.Format("EXEC sp_rename N'[{0}].[{1}]', N'{2}', 'Column'", row(0).ObjectName.Replace("'", "''"), row(0).Name.Replace("'", "''"), column.Name.Replace("'", "''")))
								script.AppendLine("GO")
							Else
								script.AppendPrintStatement(String.Format("You skipped this renaming."))
							End If
						End If

						isNormalGenerate = Not True
					End If
				Else
					' A non-timestamp column that already exists by name on the table is treated
					' as a datatype change. Its defaults are dropped before the ALTER and
					' recreated after it.
					Dim row As schemaColumnsDataSet.schemaColumnsRow() = CType(dtTime.Select(String.Format("Name='{0}' and ObjectName='{1}'", column.Name.Replace("'", "''"), column.ObjectName.Replace("'", "''"))), schemaColumnsDataSet.schemaColumnsRow())
					If row.Length > 0 Then
						script.AppendComment(String.Format("Change datatype for '{0}' from {1} to {2}", column.Name, row(0).Datatype, column.Datatype))
						Dim dropDefaultIndex As Integer = 0
						For dropDefaultIndex = 0 To column.Defaults.Count - 1
							script.Append(column.Defaults(dropDefaultIndex).Script(SQLScriptType.Drop))
						Next
						script.AppendLine("GO")
						script.Append(column.Script(SQLScriptType.Alter))
						For dropDefaultIndex = 0 To column.Defaults.Count - 1
							script.Append(column.Defaults(dropDefaultIndex).Script(SQLScriptType.Create))
						Next
						isNormalGenerate = Not True
					End If
				End If

				' Only columns with no existing counterpart reach this point, and each one is
				' added to its table.
				If isNormalGenerate Then
					script.AppendComment("Table: " & column.ObjectName)
					script.AppendPrintStatement("Table [" & column.ObjectName & "] adding column [" & column.Name & "]")
					script.Append(column.Script(SQLScriptType.Create))
				End If
			Next

			script.AppendFooter()
			Return script.ToString
		End Function

		Public Overrides ReadOnly Property CanGenerateScript() As Boolean
			Get
				Return True
			End Get
		End Property


		Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
			Get
				Return Not True
			End Get
		End Property


		Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
			Return Not True
		End Function

		''' <summary>
		''' Marks the table list as stale, so IsRefreshRequired reports that a reload is needed once
		''' the script has run.
		''' </summary>
		Public Overrides Sub ScriptHasBeenRun()
			Dim db As SQLSchemaDatabase = SQLServerCurr.Databases.Current
			db.Tables.IsSchemaCurrent = False
		End Sub

		''' <summary>
		''' Returns False only when both the database schema and its table list are marked current.
		''' </summary>
		Public Overrides Function IsRefreshRequired() As Boolean
			Dim db As SQLSchemaDatabase = SQLServerCurr.Databases.Current
			If db.IsSchemaCurrent AndAlso db.Tables.IsSchemaCurrent Then
				Return Not True
			Else
				Return Not False
			End If
		End Function

		Public Overrides ReadOnly Property WizardDescription() As System.String
			Get
				Return "SQL Script"
			End Get
		End Property
	End Class
End Namespace
