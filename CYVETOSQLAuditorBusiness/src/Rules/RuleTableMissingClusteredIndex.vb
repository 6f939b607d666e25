Option Compare Text

Imports System.Windows.Forms
Imports CYVETO.SQLAuditor.Business.Schema

Namespace Rules
    ''' <summary>
    ''' Reports every table in the current database that has no clustered index. The work happens in
    ''' two places: ReportGenerate writes the findings, and the ScriptGenerate overload that takes a
    ''' table, a column and wizard settings builds the script that adds the index.
    ''' </summary>
    Public Class RuleTableMissingClusteredIndex

        Inherits SQLAuditorRuleBase

#Region " Public Constructors "

        Public Sub New()
        End Sub

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Always True, though the parameterless ScriptGenerate only emits a comment pointing to
        ''' the wizard; the real script comes from the overload taking table, column and settings.
        ''' </summary>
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

        Public Overrides ReadOnly Property WizardDescription() As String
            Get
                Return "Clustered Index Wizard"
            End Get
        End Property

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Walks every table of the current database and writes one tblReport row per table whose
        ''' Indexes collection holds no index with IsClustered set; a database with three such
        ''' tables gains three rows.
        ''' </summary>
        Public Overrides Function ReportGenerate() As CYVETO.SQLAuditor.Common.ReportGenerateResult
            Dim dbCurr As SQLSchemaDatabase
            Dim indexClusteredCurr As SQLSchemaIndex
            Dim isAddReportRow As Boolean
            Dim strSummary As String
            Dim strSQLReport As String

            '-----------------------------------------
            ' Get pointer to Current database
            '-----------------------------------------
            dbCurr = SQLServerCurr.Databases.Current

            ' Loop through tables
            For Each tableCurr As SQLSchemaTable In dbCurr.Tables

                ' Assume table is missing Clustered
                isAddReportRow = True

                ' A table with no indexes at all never clears the flag, so it is reported.
                For Each indexClusteredCurr In tableCurr.Indexes
                    If indexClusteredCurr.IsClustered Then
                        ' Column does not violate rule
                        isAddReportRow = False
                        ' One clustered index is enough to satisfy the rule, and SQL Server allows
                        ' at most one per table, so the scan stops here.
                        Exit For
                    End If
                Next

                ' Is Report row required?
                If isAddReportRow Then

                    ' For a table named Orders this yields "Table: [Orders] does not have
                    ' Clustered Index".
                    strSummary = String.Concat("Table: [", tableCurr.Name, "] does not have Clustered Index")

                    '-----------------------------------------------------------
                    ' Add Report Entry
                    '-----------------------------------------------------------
                    strSQLReport = String.Concat("INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID)" _
                         & " VALUES (", _
                         tableCurr.ID, _
                         ",'", Replace(tableCurr.Name, "'", "''"), "',", _
                         CategoryID.ToString, ", '", _
                         Replace(strSummary, "'", "''"), "','", _
                         strRuleID, "')")

                    ' The name and summary had their single quotes doubled above, so a table named
                    ' a'b is stored as 'a''b' inside the SQL literal instead of ending the string
                    ' early.
                    clsLocalDataHandling.ModifyDataInAccessDB(strSQLReport, CommandType.Text)

                End If

            Next

        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Generate Script to Add Clustered Index
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function ScriptGenerate() As String

            ' Holds only a single comment, because the actual script needs a chosen column and
            ' settings that only the wizard overload receives.
            Dim sqlscriptGen As SQLScript

            '------------------------------------------------------
            ' Create Generation object
            '------------------------------------------------------
            sqlscriptGen = GetSQLScirptBuilder()

            sqlscriptGen.AppendComment("Use Clustered Index Wizard to generate script")

            '------------------------------------------------------
            ' Return Generated Script
            '------------------------------------------------------
            Return sqlscriptGen.ToString

        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Generate Script for Clustered Index Wizard
        ''' </summary>
        ''' <param name="strTableName">Table Name</param>
        ''' <param name="strColumnName">Column Name</param>
        ''' <param name="hshIndexSettings">Settings of the Clustered Index as a Hash Table</param>
        ''' <returns>Script to Add Clustered Index</returns>
        ''' -----------------------------------------------------------------------------
        Public Overloads Function ScriptGenerate(ByVal strTableName As String, ByVal strColumnName As String, ByVal hshIndexSettings As Hashtable) As String

            ' Builds a new clustered index on one column from the wizard settings, then picks one
            ' of four paths from the flags TableHasPrimaryKey, PrimaryKeyIsClustered and
            ' IsPrimaryKeyColumn. A missing hashtable key reads as False, 0 or an empty string,
            ' because Convert maps Nothing to those values.
            Dim sqlscriptGen As SQLScript
            Dim columnScript As SQLSchemaColumn
            Dim tableScript As SQLSchemaTable
            Dim indexClustered As SQLSchemaIndex
            Dim indexPK As SQLSchemaIndex
            Dim indexCurr As SQLSchemaIndex
            Dim indexScript As SQLSchemaIndex
            Dim relationCurr As SQLSchemaRelation
            Dim isExistingClusteredIndex As Boolean

            '-------------------------------------------------
            ' Create Generation object
            '-------------------------------------------------
            sqlscriptGen = GetSQLScirptBuilder()

            '-------------------------------------------------
            ' Create New Index
            '-------------------------------------------------
            indexScript = New SQLSchemaIndex(gstrCnnStrAccessAuditorData)

            '------------------------------------------------------
            ' Header
            '------------------------------------------------------
            sqlscriptGen.AppendHeader(Me.RuleTitle, Me.ScriptActionDescription, Nothing, True)

            '-----------------------------------------------------------------
            ' Create New Table object so we have Schema information handy
            '-----------------------------------------------------------------
            tableScript = New SQLSchemaTable(gstrCnnStrAccessAuditorData)
            ' The table object is filled from the local auditor store
            ' (gstrCnnStrAccessAuditorData), not from the live server, so its columns, indexes and
            ' relations come from the last schema load.
            tableScript.Name = strTableName
            ' The owner comes from the live current database, so strTableName must exist in
            ' Databases.Current.Tables.
            tableScript.Owner = SQLServerCurr.Databases.Current.Tables.Item(strTableName).Owner

            ' Get column information from original server
            columnScript = tableScript.Columns.Item(strColumnName)

            '------------------------------------------------------
            ' Information for user on what Table/Column are we
            ' performing this rule on
            '------------------------------------------------------
            sqlscriptGen.AppendComment(String.Concat("Table [", tableScript.Name, "], Column: [", columnScript.Name, "]"))

            '------------------------------------------------------
            ' Loop through Index's to locate Primary Key and Clustered Index
            '------------------------------------------------------
            For Each indexCurr In tableScript.Indexes

                ' Include Clustered Index in script
                If indexCurr.IsClustered Then
                    ' Remembered so that every path can drop it first; creating a second clustered
                    ' index on the table would fail.
                    indexClustered = indexCurr
                End If

                ' Store Primary Key Index
                If indexCurr.IsPrimaryKey Then
                    ' Stays Nothing when the table has no primary-key index; the paths that script
                    ' it are reached only when TableHasPrimaryKey is True.
                    indexPK = indexCurr
                End If

            Next

            '------------------------------------------------------
            ' Setup Settings based on Wizard settings
            '------------------------------------------------------
            With indexScript
                ' The new index always covers exactly one column, the one the wizard chose.
                .ColumnName = columnScript.Name

                ' A missing FileGroup key gives an empty string, since Convert.ToString(Nothing)
                ' returns String.Empty.
                .FileGroup = Convert.ToString(hshIndexSettings.Item("FileGroup"))
                Try
                    ' A missing key already yields 0; only InvalidCastException is caught, so a
                    ' non-numeric string still raises FormatException.
                    .FillFactor = Convert.ToInt32(hshIndexSettings.Item("FillFactor"))
                Catch eCast As InvalidCastException
                    .FillFactor = 0
                End Try
                .IsIgnoreDuplicates = Convert.ToBoolean(hshIndexSettings.Item("IgnoreDuplicates"))
                .IsClustered = True
                .IsNoRecompute = Convert.ToBoolean(hshIndexSettings.Item("IsNoRecompute"))
                .IsOnComputed = False
                .IsPadded = Convert.ToBoolean(hshIndexSettings.Item("IsPadded"))

                ' The kind is checked in order: IsNonUnique wins over IsUnique, which wins over
                ' IsPrimaryKeyColumn. If none is set, Name, IsUniqueConstraint and IsPrimaryKey
                ' keep the values the new SQLSchemaIndex was created with.
                If Convert.ToBoolean(hshIndexSettings.Item("IsNonUnique")) Then

                    .IsUniqueConstraint = False
                    .IsPrimaryKey = False
                    .Name = NamingConventions.ClusteredNonUniqueIndexRow.PrefixValue

                ElseIf Convert.ToBoolean(hshIndexSettings.Item("IsUnique")) Then

                    .IsUniqueConstraint = True
                    .IsPrimaryKey = False
                    .Name = NamingConventions.ClusteredUniqueIndexRow.PrefixValue

                ElseIf Convert.ToBoolean(hshIndexSettings.Item("IsPrimaryKeyColumn")) Then

                    .IsPrimaryKey = True
                    .IsUniqueConstraint = True
                    .Name = NamingConventions.ClusteredPrimaryKeyRow.PrefixValue

                End If
                ' The name is the prefix, then the table, an underscore and the column; for table
                ' Orders and column OrderDate it becomes <prefix>Orders_OrderDate.
                .Name = String.Concat(.Name, tableScript.Name, "_", columnScript.Name)

                ' Ties the index to its table and owner so that its Create script targets the
                ' right object.
                .ObjectName = tableScript.Name
                .ObjectOwner = tableScript.Owner

                ' Populate Columns collection as required when generating Script
                .Columns = New SQLSchemaColumnList(gstrCnnStrAccessAuditorData, "SELECT * FROM [schemaColumns] WHERE [ObjectName]='" & Replace(strTableName, "'", "''") & "' AND [Name]='" & Replace(strColumnName, "'", "''") & "'")

            End With

            '------------------------------------------------------
            ' Table does not have Primary Key
            '------------------------------------------------------
            If Not Convert.ToBoolean(hshIndexSettings.Item("TableHasPrimaryKey")) Then

                '------------------------------------------------------
                ' Drop Existing Clustered Index
                '------------------------------------------------------
                If Not indexClustered Is Nothing Then
                    ' The old clustered index is dropped before the new one is created, since the
                    ' create would fail while it still exists.
                    sqlscriptGen.AppendComment("Remove existing Clustered Index as Tables can have only one Clustered Index")
                    sqlscriptGen.Append(indexClustered.Script(SQLScriptType.Drop))
                End If

                '------------------------------------------------------
                ' Drop Additional Column Indexes (if exists)
                '------------------------------------------------------
                If columnScript.Indexes.Count > 0 Then

                    ' Every other index on the chosen column is dropped too. The old clustered
                    ' index is skipped by reference at this point because its drop was already
                    ' scripted above.
                    sqlscriptGen.AppendComment(String.Concat("Removing existing indexes from column [", columnScript.Name, "]"))

                    For Each indexCurr In columnScript.Indexes

                        ' Exclude here as it has already been handled
                        If indexCurr Is indexClustered Then
                            ' Ignore
                        Else
                            sqlscriptGen.Append(indexCurr.Script(SQLScriptType.Drop))
                        End If

                    Next

                End If

                ' Always emitted after all the drops, so the script frees the clustered slot
                ' before it claims it.
                sqlscriptGen.AppendComment("Create Clustered Index")
                sqlscriptGen.AppendPrintStatement("Create Clustered Index")
                sqlscriptGen.AppendNewLine()
                sqlscriptGen.Append(indexScript.Script(SQLScriptType.Create))

                '------------------------------------------------------
                ' User has opted not to create their Clustered Index
                ' on the Primary Key Column
                '------------------------------------------------------
            ElseIf (Convert.ToBoolean(hshIndexSettings.Item("PrimaryKeyIsClustered")) = True) And _
           (Convert.ToBoolean(hshIndexSettings.Item("IsPrimaryKeyColumn")) = True) Then

                ' When both flags are True the primary key already covers this column as the
                ' clustered index, so only a comment is scripted. The next ElseIf is reached when
                ' exactly one flag is True, because VB's And binds tighter than Or; the last
                ' ElseIf handles both False.
                sqlscriptGen.AppendComment("This column is part of the primary key and the primary key is already clustered.")


            ElseIf (Convert.ToBoolean(hshIndexSettings.Item("PrimaryKeyIsClustered")) = True) And _
                  (Convert.ToBoolean(hshIndexSettings.Item("IsPrimaryKeyColumn")) = False) Or _
            (Convert.ToBoolean(hshIndexSettings.Item("PrimaryKeyIsClustered")) = False) And _
                  (Convert.ToBoolean(hshIndexSettings.Item("IsPrimaryKeyColumn")) = True) Then

                '------------------------------------------------------
                ' Drop existing Primary Key - Warn user about
                ' relationships dropped and data integrity rules
                '------------------------------------------------------
                sqlscriptGen.AppendComment("WARNING: Dropping old Primary Key")

                ' -----------------------------------------------------------------------------------------
                ' Relationships must be dropped before the Primary Key is dropped and are
                ' recreated afterwards.
                ' -----------------------------------------------------------------------------------------
                If (tableScript.ChildRelations.Count > 0) Or (tableScript.ParentRelations.Count > 0) Then

                    ' SQL Server will not drop a primary key while foreign keys still depend on
                    ' it, so the relations in both collections are dropped here and recreated at
                    ' the end under the same count test.
                    sqlscriptGen.AppendComment("Removing Relationships")
                    sqlscriptGen.AppendPrintStatement("Removing Relationships")
                    sqlscriptGen.AppendNewLine()

                    ' Because order is an issue, must order the Drop( before create()

                    ' Drop Primary Key References
                    For Each relationCurr In tableScript.ParentRelations
                        sqlscriptGen.Append(relationCurr.Script(SQLScriptType.Drop))
                    Next

                    ' Drop Primary Key References
                    For Each relationCurr In tableScript.ChildRelations
                        sqlscriptGen.Append(relationCurr.Script(SQLScriptType.Drop))
                    Next

                End If

                sqlscriptGen.AppendComment("Dropping old Primary Key")
                sqlscriptGen.AppendPrintStatement("Dropping old Primary Key")
                sqlscriptGen.AppendNewLine()
                ' Safe to reach only because this path requires TableHasPrimaryKey, which makes
                ' the scan above the source of indexPK.
                sqlscriptGen.Append(indexPK.Script(SQLScriptType.Drop))

                '------------------------------------------------------
                ' Recreate Primary Key as Clustered Index
                '------------------------------------------------------
                If Convert.ToBoolean(hshIndexSettings.Item("IsPrimaryKeyColumn")) Then

                    ' True only when the primary key was not clustered and another clustered index
                    ' exists; for example, with a non-clustered PK and clustered IX_Date on
                    ' another column, IX_Date must be dropped before the PK can be recreated as
                    ' clustered.
                    isExistingClusteredIndex = False

                    If Convert.ToBoolean(hshIndexSettings.Item("PrimaryKeyIsClustered")) Then
                        isExistingClusteredIndex = False
                    ElseIf indexClustered Is Nothing Then
                        isExistingClusteredIndex = False
                    Else
                        isExistingClusteredIndex = True
                    End If

                    If isExistingClusteredIndex Then
                        sqlscriptGen.AppendComment("Remove existing Clustered Index as Tables can have only one Clustered Index")
                        sqlscriptGen.AppendPrintStatement("Remove existing Clustered Index [" & indexClustered.Name & "]")
                        sqlscriptGen.AppendNewLine()
                        sqlscriptGen.Append(indexClustered.Script(SQLScriptType.Drop))
                    End If


                    ' Changes the scanned primary-key index in place, so its Create script keeps
                    ' the original key columns and name but is now clustered and uses the wizard's
                    ' storage options.
                    With indexPK
                        .FileGroup = Convert.ToString(hshIndexSettings.Item("FileGroup"))
                        .FillFactor = Convert.ToInt32(hshIndexSettings.Item("FillFactor"))
                        .IsPadded = Convert.ToBoolean(hshIndexSettings.Item("IsPadded"))
                        .IsNoRecompute = Convert.ToBoolean(hshIndexSettings.Item("IsNoRecompute"))
                        .IsIgnoreDuplicates = Convert.ToBoolean(hshIndexSettings.Item("IgnoreDuplicates"))
                        .IsClustered = True
                    End With

                    '------------------------------------------------------
                    ' Create PrimaryKey
                    '------------------------------------------------------
                    sqlscriptGen.AppendComment("Recreating Primary Key as a Clustered Index")
                    sqlscriptGen.AppendPrintStatement("Recreating Primary Key as a Clustered Index")
                    sqlscriptGen.AppendNewLine()
                    ' Emitted after the old primary key and any other clustered index have been
                    ' dropped, so this is the only clustered index on the table.
                    sqlscriptGen.Append(indexPK.Script(SQLScriptType.Create))
                Else
                    ' Recreate Non-Clustered Index in this Column
                    indexPK.IsClustered = False

                    '------------------------------------------------------
                    ' If IsPrimaryKeyColumn then we are Re-create the
                    ' Primary Key as a Non-Clustered Index and then
                    ' creating a Clustered Index on the new object
                    '------------------------------------------------------
                    sqlscriptGen.AppendComment("Recreating Primary Key as a Non-Clustered Index")
                    ' In this path the old primary key was the clustered index. Recreating it as
                    ' non-clustered first leaves the clustered slot free for indexScript, so no
                    ' separate clustered drop is needed.
                    sqlscriptGen.AppendPrintStatement("Recreating Primary Key as a Non-Clustered Index")
                    sqlscriptGen.AppendNewLine()
                    sqlscriptGen.Append(indexPK.Script(SQLScriptType.Create))

                    sqlscriptGen.AppendComment("Create Clustered Index")
                    sqlscriptGen.AppendPrintStatement("Create Clustered Index")
                    sqlscriptGen.AppendNewLine()
                    ' Added only after the primary key exists again, so the new clustered index
                    ' never competes with the old clustered key.
                    sqlscriptGen.Append(indexScript.Script(SQLScriptType.Create))

                End If

                ' -----------------------------------------------------------------------------------------
                ' Recreate the relationships that were dropped with the Primary Key
                ' -----------------------------------------------------------------------------------------
                If (tableScript.ChildRelations.Count > 0) Or (tableScript.ParentRelations.Count > 0) Then

                    ' The relations are recreated after the new primary key exists, because a
                    ' foreign key needs the referenced key in place.
                    sqlscriptGen.AppendComment("Recreating Relationships")
                    sqlscriptGen.AppendPrintStatement("Recreating Relationships")
                    sqlscriptGen.AppendNewLine()

                    For Each relationCurr In tableScript.ChildRelations
                        ' Unlike the drops, the create calls pass
                        ' SQLSchemaRelationCheckType.IgnoreDataIntegrityOnCreate. ChildRelations
                        ' are recreated first, the reverse of the drop order.
                        sqlscriptGen.Append(relationCurr.Script(SQLScriptType.Create, SQLSchemaRelationCheckType.IgnoreDataIntegrityOnCreate))
                    Next

                    For Each relationCurr In tableScript.ParentRelations
                        sqlscriptGen.Append(relationCurr.Script(SQLScriptType.Create, SQLSchemaRelationCheckType.IgnoreDataIntegrityOnCreate))
                    Next

                End If

                '------------------------------------------------------
                ' Table has Primary Key but no Clustered Index
                '------------------------------------------------------
            ElseIf (Convert.ToBoolean(hshIndexSettings.Item("PrimaryKeyIsClustered")) = False) And _
                   (Convert.ToBoolean(hshIndexSettings.Item("IsPrimaryKeyColumn")) = False) Then

                '------------------------------------------------------
                ' Drop Clustered Index - if exists
                '------------------------------------------------------
                If Not indexClustered Is Nothing Then
                    ' Both flags are False, so the primary key stays as it is; any other clustered
                    ' index must still go before the new one is created.
                    sqlscriptGen.AppendComment("Remove existing Clustered Index as Tables can have only one Clustered Index")
                    sqlscriptGen.AppendPrintStatement("Remove existing Clustered Index")
                    sqlscriptGen.AppendNewLine()
                    sqlscriptGen.Append(indexClustered.Script(SQLScriptType.Drop))
                End If

                '------------------------------------------------------
                ' Drop Additional Column Indexes
                '------------------------------------------------------
                If columnScript.Indexes.Count > 0 Then

                    ' Decided to go with this approach so it's clear
                    ' what the tasks are that are being performed
                    sqlscriptGen.AppendComment("Removing existing indexes from column '" & columnScript.Name & "'")
                    ' Written as a PRINT as well, so the progress shows when the script runs,
                    ' unlike the comment above.
                    sqlscriptGen.AppendPrintStatement("Removing existing indexes from column [" & columnScript.Name & "]")
                    sqlscriptGen.AppendNewLine()

                    For Each indexCurr In columnScript.Indexes

                        ' Exclude here as it has already been handled
                        If Not (indexCurr Is indexClustered) Then
                            ' Compared by reference with the clustered index found in the table
                            ' scan, so an index that was already dropped is not dropped twice.
                            sqlscriptGen.Append(indexCurr.Script(SQLScriptType.Drop))
                        End If

                    Next

                End If

                '------------------------------------------------------
                ' Create Clustered Index
                '------------------------------------------------------
                sqlscriptGen.AppendComment("Create Clustered Index")
                ' Created last, once both the old clustered index and the column's other indexes
                ' have been dropped.
                sqlscriptGen.Append(indexScript.Script(SQLScriptType.Create))

            End If

            '------------------------------------------------------
            ' Footer
            '------------------------------------------------------
            sqlscriptGen.AppendFooter()

            '------------------------------------------------------
            ' Return Generated Script
            '------------------------------------------------------
            Return sqlscriptGen.ToString

        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Logic to start script
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function StartWizard(ByVal frmOwner As Form) As Boolean

            ' Return False, as no UI is associated with this rule
            Return False

        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Set Required Changes after Rule Completed
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Overrides Sub ScriptHasBeenRun()

            ' Marks the table schema stale, so IsRefreshRequired returns True after any script
            ' from this rule has run.
            With SQLServerCurr.Databases.Current

                '------------------------------------------------------
                ' If the script on this rule changes the database
                ' schema then set .IsSchemaCurrent as ncessary.
                ' Table columns and indexes where effected
                '------------------------------------------------------
                .Tables.IsSchemaCurrent = False

            End With

        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Database is refreshed in a fix and report refreshed here
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Overrides Function IsRefreshRequired() As Boolean

            With SQLServerCurr.Databases.Current

                ' A refresh is skipped only when both the database and its table schema are
                ' current; either flag being False forces one.
                If .IsSchemaCurrent AndAlso .Tables.IsSchemaCurrent Then
                    Return False
                Else
                    Return True
                End If

            End With

        End Function

#End Region

    End Class
End Namespace
