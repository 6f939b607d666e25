Option Compare Text

Imports CYVETO.SQLAuditor.Business.Schema
Imports CYVETO.SQLAuditor.Data

Namespace Rules

	''' <summary>
	''' Flags tables that have no primary-key index and scripts one for a chosen column, dropping
	''' any index or relation that stands in the way.
	''' </summary>
	Public Class RuleTableMissingPrimaryKey
		Inherits SQLAuditorRuleBase

		''' <summary>
		''' Walks every table of the current database and writes one tblReport row for each table
		''' whose index list holds no index flagged IsPrimaryKey. A table with no indexes at all
		''' therefore counts as missing one.
		''' </summary>
		Public Overrides Function ReportGenerate() As Common.ReportGenerateResult
			Dim CYVETODatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
			Dim myIndex As SQLSchemaIndex
			Dim strSQL As String
			Dim strSummary As String
			Dim table As SQLSchemaTable
			Dim count As Integer
			For Each table In CYVETODatabase.Tables
				' Starts as missing and is cleared by the first primary-key index, so the inner
				' loop can stop at that point.
				Dim HasNoPrimaryKey As Boolean = True
				For Each myIndex In table.Indexes
					If myIndex.IsPrimaryKey Then
						HasNoPrimaryKey = False
						Exit For
					End If
				Next
				If HasNoPrimaryKey Then
					strSummary = "Table: [" & table.Name & "] does not have Primary Key"
					' Single quotes in the table name and summary are doubled so the Access string
					' literals stay intact; for example, O'Brien becomes O''Brien.
					strSQL = "INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID) VALUES (" & table.ID & ",'" & table.Name.Replace("'", "''") & "'," & CategoryID.ToString() & ", '" & strSummary.Replace("'", "''") & "','" & strRuleID & "')"
					clsLocalDataHandling.ModifyDataInAccessDB(strSQL, System.Data.CommandType.Text)
					count += 1
				End If
			Next
			Return New Common.ReportGenerateResult(count)
		End Function

		Public Overrides ReadOnly Property CanGenerateScript() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
			Get
				Return False
			End Get
		End Property


		''' <summary>
		''' This overload only writes a note that points to the wizard. The full script needs the
		''' table, column and settings that the overload below takes.
		''' </summary>
		Public Overrides Function ScriptGenerate() As String
			Dim script As SQLScript = GetSQLScirptBuilder()
			script.AppendComment("Use Clustered Index Wizard to generate script")
			Return script.ToString
		End Function

		''' <summary>
		''' Builds a script that makes strColumnName the primary key of strTableName, using the
		''' hshIndexSettings keys FileGroup, FillFactor and IsClustered. The table's indexes and
		''' columns come from the local store behind gstrCnnStrAccessAuditorData, but its owner
		''' comes from the live current database, so the table must be present in both.
		''' </summary>
		Public Overloads Function ScriptGenerate(ByVal strTableName As String, ByVal strColumnName As String, ByVal hshIndexSettings As Hashtable) As String
			Dim Script As SQLScript = GetSQLScirptBuilder()

			Dim newPK As New SQLSchemaIndex(gstrCnnStrAccessAuditorData)

			Script.AppendHeader(Me.RuleTitle, Me.ScriptActionDescription, Nothing, True)

			'Load the schema for this object from the mdb and check for a
			'Clustered Index
			Dim Table As New SQLSchemaTable(gstrCnnStrAccessAuditorData)
			Table.Name = strTableName
			Table.Owner = SQLServerCurr.Databases.Current.Tables(strTableName).Owner

			Dim objColumn As SQLSchemaColumn = Table.Columns(strColumnName)

			Script.AppendComment("Table [" & Table.Name & "], Column: [" & objColumn.Name & "]")

			'get clustered index (if any)
			Dim CIndex As SQLSchemaIndex
			Dim oldPrimKey As SQLSchemaIndex
			' The loop keeps the last clustered index and the last primary key it meets. Each
			' stays Nothing when the table has none, and oldPrimKey decides which branch below
			' runs.
			For Each i As SQLSchemaIndex In Table.Indexes
				If i.IsClustered Then
					CIndex = i
				End If
				If i.IsPrimaryKey Then
					oldPrimKey = i
				End If
			Next

			'Setup the new Primary key
			With newPK
				.FileGroup = Convert.ToString(hshIndexSettings("FileGroup"))
				Try
					' A missing key yields Nothing, which Convert.ToInt32 turns into 0. An
					' InvalidCastException from the conversion also leaves FillFactor at 0.
					.FillFactor = Convert.ToInt32(hshIndexSettings("FillFactor"))
				Catch ex As InvalidCastException
					.FillFactor = 0
				End Try
				.IsPrimaryKey = True
				.IsUniqueConstraint = True

				'setup primary key settings that aren't configurable
				.IsIgnoreDuplicates = False
				.IsNoRecompute = False
				.IsOnComputed = False
				.IsPadded = False

				' A missing IsClustered entry converts to False, which gives a nonclustered key.
				If Convert.ToBoolean(hshIndexSettings("IsClustered")) Then
					.IsClustered = True
					' The name starts as the configured naming-convention prefix, and the table
					' and column are appended further down.
					.Name = NamingConventions.ClusteredPrimaryKeyRow.PrefixValue
				Else
					.IsClustered = False
					.Name = NamingConventions.NonClusteredPrimaryKeyRow.PrefixValue
				End If
			End With
			' For example, prefix PK_, table Orders and column OrderID give PK_Orders_OrderID.
			newPK.Name &= Table.Name & "_" & objColumn.Name
			newPK.ObjectName = Table.Name
			newPK.ObjectOwner = Table.Owner
			newPK.ColumnName = objColumn.Name
			' The key's column list is read from the local schemaColumns table, filtered by table
			' and column name, with quotes doubled.
			newPK.Columns = New SQLSchemaColumnList(gstrCnnStrAccessAuditorData, _
			  "SELECT * FROM [schemaColumns] WHERE [ObjectName]='" & strTableName.Replace("'", "''") & _
			  "' AND [Name]='" & strColumnName.Replace("'", "''") & "'")

			'************* Setup the Primary Key *************
			If (oldPrimKey Is Nothing) Then
				'Remove any existing clustered index if adding a clustered PK as well
				If (newPK.IsClustered And Not CIndex Is Nothing) Then
					' A table may have only one clustered index, so a clustered key needs the
					' current clustered index dropped first.
					Script.AppendComment("Remove existing Clustered Index as tables can have only one Clustered Index")
					Script.Append(CIndex.Script(SQLScriptType.Drop))
				End If

				'drops other indexes on the column if that column
				'clustered PK is based on
				If (objColumn.Indexes.Count > 0) Then
					' Every other index on the key column is dropped. The clustered index is
					' skipped here because it was either dropped above or, for a nonclustered key,
					' is left in place.
					Script.AppendComment("Removing existing indexes from column [" & objColumn.Name & "]")
					Dim oIndex As SQLSchemaIndex
					For Each oIndex In objColumn.Indexes
						If oIndex Is CIndex Then
							'since we are already delt with clustered indexes, don't drop it
						Else
							Script.Append(oIndex.Script(SQLScriptType.Drop))
						End If
					Next
				End If

				Script.AppendComment("Create Primary Key")
				Script.AppendPrintStatement("Create Primary Key")
				Script.AppendNewLine()
				Script.Append(newPK.Script(SQLScriptType.Create))
			Else
				'Drop relationship to this column (if any)
				If ((Table.ChildRelations.Count > 0) Or (Table.ParentRelations.Count > 0)) Then
					' Once a key exists, foreign keys that reference it would stop it from being
					' dropped, so all relations on the table go first, parent relations before
					' child ones.
					Script.AppendComment("Removing Relationships")
					Script.AppendPrintStatement("Removing Relationships")
					Script.AppendNewLine()

					Dim oSchemaRelation As SQLSchemaRelation

					For Each oSchemaRelation In Table.ParentRelations
						Script.Append(oSchemaRelation.Script(SQLScriptType.Drop))
					Next

					For Each oSchemaRelation In Table.ChildRelations
						Script.Append(oSchemaRelation.Script(SQLScriptType.Drop))
					Next
				End If

				'Drop old primary key
				Script.AppendComment("Dropping old Primary Key")
				Script.AppendPrintStatement("Dropping old Primary Key")
				Script.AppendNewLine()
				Script.Append(oldPrimKey.Script(SQLScriptType.Drop))

				'Remove any existing clustered index if adding a clustered PK as well
				If (newPK.IsClustered) Then
					' Nothing more is dropped when there is no clustered index, or when the old
					' key was itself the clustered index, which is already gone. The two are
					' matched by name.
					If CIndex Is Nothing OrElse oldPrimKey.Name = CIndex.Name Then
						'Dropping on prev PK
						'No need to drop the same index again
					Else
						Script.AppendComment("Remove existing Clustered Index as tables can have only one Clustered Index")
						Script.AppendPrintStatement("Remove existing Clustered Index [" & CIndex.Name & "]")
						Script.AppendNewLine()
						Script.Append(CIndex.Script(SQLScriptType.Drop))
					End If
				End If

				Script.AppendComment("Create Primary Key")
				Script.AppendPrintStatement("Create Primary Key")
				Script.AppendNewLine()
				'Create new primary key
				Script.Append(newPK.Script(SQLScriptType.Create))

				'Re-add relationship to this column (if any)
				If (oldPrimKey.ColumnName = newPK.ColumnName And oldPrimKey.ObjectName = newPK.ObjectName) Then
					' Relations are recreated only when the new key sits on the same table and
					' column as the old one. Otherwise they stay dropped. They are recreated with
					' IgnoreDataIntegrityOnCreate.
					If ((Table.ChildRelations.Count > 0) Or (Table.ParentRelations.Count > 0)) Then
						Script.AppendComment("Recreating Relationships")
						Script.AppendPrintStatement("Recreating Relationships")
						Script.AppendNewLine()

						Dim oSchemaRelation As SQLSchemaRelation

						For Each oSchemaRelation In Table.ChildRelations
							Script.Append(oSchemaRelation.Script(SQLScriptType.Create, SQLSchemaRelationCheckType.IgnoreDataIntegrityOnCreate))
						Next

						For Each oSchemaRelation In Table.ParentRelations
							Script.Append(oSchemaRelation.Script(SQLScriptType.Create, SQLSchemaRelationCheckType.IgnoreDataIntegrityOnCreate))
						Next
					End If
				End If
			End If

			'the summary of the rule in the form...
			Script.AppendFooter()
			Return Script.ToString
		End Function


		Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
			Return False
		End Function

		''' <summary>
		''' Marks the table list as stale, so IsRefreshRequired returns True once a script has run.
		''' </summary>
		Public Overrides Sub ScriptHasBeenRun()
			Dim db As SQLSchemaDatabase = SQLServerCurr.Databases.Current
			db.Tables.IsSchemaCurrent = False
		End Sub

		''' <summary>
		''' Returns False only when both the database schema and its table list are marked current.
		''' Any stale flag means a refresh is needed.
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
				Return "Clustered Index Wizard"
			End Get
		End Property
	End Class

End Namespace
