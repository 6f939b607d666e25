Option Compare Text

Imports System.Windows.Forms
Imports CYVETO.SQLAuditor.Business.Schema

Namespace Rules
    ''' <summary>
    ''' Reports tables that lack a column with the configured name. It also scripts that column as a
    ''' NOT NULL DateTime defaulting to getdate(), with an optional update trigger that restamps
    ''' changed rows.
    ''' </summary>
    Public Class RuleTableMissingLastModified

        Inherits SQLAuditorRuleBase

        Private Const LastModified_COLUMN_NAME_DEFAULT As String = "LastModified"
        Private Const LastModifiedSCRIPT_MANYTABLES As String = "{0} table(s) had a LastModified column added."
        Private Const LastModifiedSCRIPT_NOTABLE As String = "No table is missing a LastModified column."

#Region " Member Variables "

        ''' <summary>
        ''' Starts at the shared default. ReportGenerate, the generated ALTER TABLE, and the trigger
        ''' name and body all use whatever value this holds.
        ''' </summary>
        Private m_LastModifiedColumnName As String = LastModified_COLUMN_NAME_DEFAULT

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Always True, though the parameterless ScriptGenerate only emits a pointer to the wizard;
        ''' GenerateScriptLastModified produces the real script.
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
                Return "LastModified Generator"
            End Get
        End Property

        ''' <summary>
        ''' Setting this changes which column the report looks for and which column the script adds.
        ''' </summary>
        Public Property LastModifiedColumnName() As String
            Get
                Return m_LastModifiedColumnName
            End Get
            Set(ByVal value As String)
                m_LastModifiedColumnName = value
            End Set
        End Property

#End Region

#Region " Public Constructors "
        ''' <summary>
        ''' Writes one tblReport row for each table in the current database that has no column with
        ''' the configured name; only the name is compared, not the data type.
        ''' </summary>
        Public Overrides Function ReportGenerate() As CYVETO.SQLAuditor.Common.ReportGenerateResult
            Dim dbCurr As SQLSchemaDatabase

            '-----------------------------------------
            ' Get pointer to Current database
            '-----------------------------------------
            dbCurr = SQLServerCurr.Databases.Current

            ' Loop through tables
            For Each tableCurr As SQLSchemaTable In dbCurr.Tables

                ' Assume table is missing LastModified
                Dim isAddReportRow As Boolean = True

                For Each columnCurr As SQLSchemaColumn In tableCurr.Columns
                    ' Both sides are lowered, so a column named lastmodified matches a setting of
                    ' LastModified.
                    If columnCurr.Name.ToLower = LastModifiedColumnName.ToLower Then
                        ' Column does not violate rule
                        isAddReportRow = False
                        Exit For
                    End If
                Next

                ' Is Report row required?
                If isAddReportRow Then

                    ' For table Orders and the default name this reads "Table [Orders] does not
                    ' have [LastModified] column with DateTime data type", assuming the default is
                    ' LastModified.
                    Dim strSummary As String = String.Format("Table [{0}] does not have [{1}] column with DateTime data type", tableCurr.Name, LastModifiedColumnName)

                    '-----------------------------------------------------------
                    ' Add Report Entry
                    '-----------------------------------------------------------
                    Dim strSQLReport As String

                    ' Single quotes in the table name and summary are doubled so they stay inside
                    ' their SQL literals.
                    strSQLReport = String.Concat("INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID)" _
                         & " VALUES (", _
                         tableCurr.ID, _
                         ",'", Replace(tableCurr.Name, "'", "''"), "',", _
                         CategoryID.ToString, ", '", _
                         Replace(strSummary, "'", "''"), "','", _
                         strRuleID, "')")

                    ' Runs once per reported table, so N tables missing the column add N rows.
                    clsLocalDataHandling.ModifyDataInAccessDB(strSQLReport, CommandType.Text)

                End If

            Next

        End Function


#Region " Script Generate "


        Public Sub New()
        End Sub

#End Region

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' With an empty table name, scripts every table that lacks the column. With a name,
        ''' scripts only that table, and does not check whether the column already exists. String =
        ''' and &lt;&gt; compare case-insensitively here under Option Compare Text.
        ''' </summary>
        Public Function GenerateScriptLastModified(Optional ByVal pstrTableName As String = "", Optional ByVal isAddUpdateTrigger As Boolean = False) As String
            Dim dbCurrent As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            Dim countTablesFixed As Integer = 0
            Dim sqlscriptGen As SQLScript = GetSQLScirptBuilder()
            Dim strGeneratedScript As String

            ' The wait cursor is put back to Default just before the script text is returned.
            Cursor.Current = Cursors.WaitCursor

            ' Read once, so every table in this run uses the same column name even if the property
            ' changes midway.
            Dim strLastModifiedColumnNameTemp As String = LastModifiedColumnName


            '------------------------------------------------------
            ' This rule is required to manipulate indexes as
            ' required by AddLastModifed Script()
            '------------------------------------------------------

            ' Introduction 
            sqlscriptGen.AppendHeader(RuleTitle, ScriptActionDescription, Nothing, True)

            For Each tableCurr As SQLSchemaTable In dbCurrent.Tables

                ' Assume we are looking at Tables
                Dim isAddLastModifedCol As Boolean = True

                ' Pointer to current column
                Dim columnCurr As SQLSchemaColumn

                ' Check parameters passed
                If Not pstrTableName = String.Empty Then
                    ' Have we found the Table we are Looking for
                    If tableCurr.Name <> pstrTableName Then
                        ' Every other table is skipped when a single table is requested.
                        isAddLastModifedCol = False
                    End If
                Else

                    ' Loop through columns - looking for LastModifed
                    For Each columnCurr In tableCurr.Columns

                        ' Option Compare Text makes this = case-insensitive, matching the ToLower
                        ' comparison in ReportGenerate.
                        If columnCurr.Name = strLastModifiedColumnNameTemp Then
                            ' Column does not violate rule
                            isAddLastModifedCol = False
                            Exit For

                        End If

                    Next

                End If

                ' Do we have to add LastModified column
                If isAddLastModifedCol Then


                    sqlscriptGen.AppendComment("Table: [" & tableCurr.Name & "]")

                    ' For table Orders and column LastModified this prints "Adding LastModified
                    ' Column [LastModified] to table [Orders]".
                    sqlscriptGen.AppendPrintStatement("Adding " & strLastModifiedColumnNameTemp & " Column [" & strLastModifiedColumnNameTemp & "] to table [" & tableCurr.Name & "]")
                    '------------------------------------------------------
                    ' Create Script
                    ' 	Alter Table X Add [LastModified] [datetime] NOT NULL default getdate()
                    '------------------------------------------------------
                    sqlscriptGen.Append("ALTER TABLE [" & tableCurr.Name & "]")

                    sqlscriptGen.AppendNewLine()
                    ' For Orders this gives ADD [LastModified] DateTime NOT NULL CONSTRAINT
                    ' [DF_Orders_LastModified] DEFAULT (getdate()). The constraint name always
                    ' ends in _LastModified, whatever the column is called. The default is what
                    ' lets NOT NULL succeed on tables that already hold rows.
                    sqlscriptGen.Append(String.Concat(ControlChars.Tab, String.Format("ADD [{0}] DateTime NOT NULL CONSTRAINT [DF_{1}_LastModified] DEFAULT (getdate())", strLastModifiedColumnNameTemp, tableCurr.Name)))

                    sqlscriptGen.AppendNewLine()
                    ' Ends the batch here because the trigger that may follow must begin a batch
                    ' of its own in SQL Server.
                    sqlscriptGen.Append("GO")
                    sqlscriptGen.AppendNewLine()


                    If isAddUpdateTrigger Then
                        sqlscriptGen.AppendPrintStatement("Adding update trigger for Column [" & strLastModifiedColumnNameTemp & "] to table [" & tableCurr.Name & "]")
                        ' Emitted only after the column's batch, so the trigger's UPDATE refers to
                        ' a column that already exists.
                        sqlscriptGen.Append(GetUpdateTriggerScript(tableCurr))
                        sqlscriptGen.AppendNewLine()
                        sqlscriptGen.Append("GO")
                        sqlscriptGen.AppendNewLine()
                    End If


                    ' Counts tables scripted, not tables actually changed, because the script has
                    ' not run yet.
                    countTablesFixed += 1

                End If

            Next

            ' Identify Summary Results
            If countTablesFixed > 0 Then
                ' The count is passed as format argument 0; when no table needed the column, only
                ' a comment is written instead.
                sqlscriptGen.AppendPrintStatement(String.Format(LastModifiedSCRIPT_MANYTABLES, countTablesFixed))
            Else
                sqlscriptGen.AppendComment(LastModifiedSCRIPT_NOTABLE)
            End If

            ' Footer
            sqlscriptGen.AppendFooter()

            Cursor.Current = Cursors.Default

            strGeneratedScript = sqlscriptGen.ToString

            Return strGeneratedScript
        End Function

        ''' <summary>
        ''' Builds the join that ties the table to the trigger's deleted rows, or to its inserted rows
        ''' when the table has no key. The key columns are
        ''' used when the table has any; otherwise every column except ntext, text and xml is used.
        ''' For key OrderID on Orders the condition is [Orders].[OrderID]=deleted.[OrderID].
        ''' </summary>
        Private Function GetUpdateTriggerScript(ByVal tableCurr As SQLSchemaTable) As String
            Dim areWisePKs As Boolean
            Dim strPKWithInnerJoin As String = String.Empty
            Dim strNonPKWithInnerJoin As String = String.Empty
            Dim strInner As String = " and "
            Dim strDeleted As String = "deleted"
            ' Placeholder {0} is the table and {1} the column; the same column name is used on
            ' both sides of the equality.
            Dim strWithColumNames As String = "[{0}].[{1}]=" & strDeleted & ".[{1}]"

            areWisePKs = False

            For i As Integer = 0 To tableCurr.Columns.Count - 1
                Dim col As SQLSchemaColumn
                col = CType(tableCurr.Columns(i), SQLSchemaColumn)

                ' Key columns are joined with " and ", so a two-column key gives two equalities.
                If col.IsKey Then
                    areWisePKs = True
                    If Not strPKWithInnerJoin = String.Empty Then
                        strPKWithInnerJoin += strInner
                    End If
                    strPKWithInnerJoin += String.Format(strWithColumNames, tableCurr.Name, col.Name)
                    ' The scan ends at the first identity key column, and key columns met before
                    ' it stay in the join.
                    If col.IsIdentity Then
                        Exit For
                    End If
                End If

                ' SQL Server cannot compare ntext, text or xml with =, so those columns are left
                ' out. Key columns also land in this list, but the list is used only when the
                ' table has no key.
                If Not col.Datatype.ToLower = "ntext" AndAlso Not col.Datatype.ToLower = "text" AndAlso Not col.Datatype.ToLower = "xml" Then
                    If Not strNonPKWithInnerJoin = String.Empty Then
                        strNonPKWithInnerJoin += strInner
                    End If
                    strNonPKWithInnerJoin += String.Format("([{0}].[{1}]=inserted.[{1}] or ([{0}].[{1}] is null and inserted.[{1}] is null))", tableCurr.Name, col.Name)
                End If
            Next

            ' For Orders and LastModified the trigger is named trg_Orders_LastModified_Update.
            Dim strTriggerName As String = String.Format("trg_{0}_{1}_Update", tableCurr.Name, LastModifiedColumnName)

            ' {0} is the trigger name, {1} the table, {2} the column, {3} the join and {4}
            ' deleted or inserted. Any existing trigger of that name is dropped first, so the script can be
            ' rerun. GO is needed because CREATE TRIGGER must start its own batch.
            Dim triggerScriptFormat As String = "if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[{0}]') and OBJECTPROPERTY(id, N'IsTrigger') = 1)" & _
                                                    System.Environment.NewLine & _
                                                    ControlChars.Tab & "DROP TRIGGER [dbo].[{0}]" & _
                                                    System.Environment.NewLine & "GO" & _
                                                    System.Environment.NewLine & _
                                                    "CREATE TRIGGER [{0}] ON [dbo].[{1}] FOR Update" & _
                                                    System.Environment.NewLine & _
                                                    "AS" & System.Environment.NewLine & _
                                                    "BEGIN" & System.Environment.NewLine & _
                                                    ControlChars.Tab & "Update [{1}] Set [{2}] = getdate() from [{1}] INNER JOIN {4} ON {3}" & System.Environment.NewLine & _
                                                    "END"

            Dim strGeneratedTriggerScript As String
            ' Chooses the key join when any key column was seen, otherwise the join over all
            ' comparable columns.
            strGeneratedTriggerScript = String.Format(triggerScriptFormat, strTriggerName, tableCurr.Name, LastModifiedColumnName, IIf(areWisePKs, strPKWithInnerJoin, strNonPKWithInnerJoin), IIf(areWisePKs, strDeleted, "inserted"))
            Return strGeneratedTriggerScript
        End Function

        ''' <summary>
        ''' Holds only a comment pointing to the wizard; the real script comes from
        ''' GenerateScriptLastModified.
        ''' </summary>
        Public Overrides Function ScriptGenerate() As String
            Dim scriptGenLocal As SQLScript = GetSQLScirptBuilder()

            scriptGenLocal.AppendComment("Use LastModified Wizard to generate script")

            Return scriptGenLocal.ToString

        End Function

        ''' <summary>
        ''' Added columns change the table schema, so it is marked stale and the next
        ''' IsRefreshRequired call returns True.
        ''' </summary>
        Public Overrides Sub ScriptHasBeenRun()
            With SQLServerCurr.Databases.Current
                ' Assume Meta Contains any objects that changed
                .Tables.IsSchemaCurrent = False
            End With
        End Sub

        Public Overrides Function IsRefreshRequired() As Boolean
            With SQLServerCurr.Databases.Current
                ' Database has not been refreshed or
                ' Object Schema has not been refreshed
                If .IsSchemaCurrent = False OrElse .Tables.IsSchemaCurrent = False Then
                    Return True
                Else
                    Return False
                End If
            End With
        End Function

#End Region


    End Class

End Namespace
