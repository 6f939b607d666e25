Option Compare Text

Imports CYVETO.SQLAuditor.Business.Schema
Imports CYVETO.SQLAuditor.Business.Schema.SQLScript
Imports CYVETO.SQLAuditor.Common

Namespace Rules

''' <summary>
''' The report and the script walk the current database's tables and indexes in the same order. Both
''' use the same duplicate skip and the same fill-factor test, so they list the same indexes.
''' </summary>
Public Class RuleFillFactorNotStandard
    Inherits SQLAuditorRuleBase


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
            Return "SQL Script"
        End Get
    End Property

    ''' <summary>
    ''' Inserts one row into the local tblReport table for each index whose fill factor is not 90.
    ''' The row holds the table ID, the index name and a summary of the table and its columns.
    ''' </summary>
    Public Overrides Function ReportGenerate() As ReportGenerateResult
        'Run report
        Dim db As SQLSchemaDatabase
        db = basCYVETOGeneral.SQLServerCurr.Databases.Current
        Dim strSQL As String
        Dim strComment As String
        Dim ix As SQLSchemaIndex
        Dim tbl As SQLSchemaTable

        Dim indexName As String = ""

        For Each tbl In db.Tables
            indexName = ""
            For Each ix In tbl.Indexes
                'Sometimes a table can have the same index twice
                'This should ignore it
                If ix.Name = indexName Then
                    ' Only a repeat of the index visited immediately before is skipped. indexName
                    ' is reset for each table, so indexes of different tables are never compared.
                    Continue For
                Else
                    indexName = ix.Name
                End If

                ' Any value other than exactly 90 is reported, including 0 and 100.
                If Not ix.FillFactor = 90 Then
                    Dim colSummary As String = String.Concat("Table: [", tbl.Name, "], ", _
                        "Columns: [")

                    For Each col As SQLSchemaColumn In ix.Columns
                        colSummary += col.Name + "], ["

                    Next
                    ' Each column appends "name], [", so the last three characters ", [" are cut
                    ' off. Example: "Table: [T], Columns: [A], [B], [" becomes "Table: [T],
                    ' Columns: [A], [B]".
                    colSummary = Microsoft.VisualBasic.Left(colSummary, Microsoft.VisualBasic.Len(colSummary) - 3)

                    ' Single quotes in the index name and the summary are doubled so the literals
                    ' stay valid in the SQL text. The table ID is numeric and goes in unquoted.
                    strSQL = "INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID) VALUES (" _
                        + CStr(tbl.ID) + ",'" + Replace(ix.Name, "'", "''") + "'" _
                        + "," + CategoryID.ToString() + ", '" + Replace(colSummary, "'", "''") _
                        + "','" + strRuleID + "')"

                    clsLocalDataHandling.ModifyDataInAccessDB(strSQL, CommandType.Text)
                End If
            Next
        Next
    End Function


    ''' <summary>
    ''' For each index whose fill factor is not 90, the script does four things in order. It drops
    ''' the relationships on the index's columns, drops the index, recreates it at fill factor 90,
    ''' and then recreates those relationships. A wait cursor is shown while the script is built.
    ''' </summary>
    Public Overrides Function ScriptGenerate() As String
        Cursor.Current = Cursors.WaitCursor
        Dim warningMessage As String() = {FILLFACTOR_WARNING}
        Dim sb_Script As SQLScript = GetSQLScirptBuilder()
        sb_Script.AppendHeader(RuleTitle, ScriptActionDescription, warningMessage, True)

        Dim db As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        Dim currentIndex As String = ""

        Dim relation As SQLSchemaRelation
        Dim relationDictionary As New Hashtable
        Dim syncList As New Specialized.StringCollection
        Dim col As SQLSchemaColumn


        For Each tbl As SQLSchemaTable In db.Tables
            currentIndex = ""
            For Each ix As SQLSchemaIndex In tbl.Indexes

                'Sometimes a table can have the same index twice
                'This should ignore it
                If ix.Name = currentIndex Then
                    Continue For
                Else
                    currentIndex = ix.Name
                End If

                'Deal with Indexs
                If Not ix.FillFactor = 90 Then
                    sb_Script.AppendComment("Table [" & ix.ObjectName & "], Constraint/Index: [" & ix.Name & "]")
                    'loop through all of the index columns and drop their relationships
                    For Each col In ix.Columns
                        For Each relation In col.ParentRelations
                            ' The dictionary is keyed by relation name. A relation reached through
                            ' several index columns, or as both parent and child, is dropped only
                            ' once per index.
                            If relationDictionary.Contains(relation.Name) Then
                                Continue For
                            End If
                            sb_Script.AppendPrintStatement("Removing Relationship [" & relation.Name & "]")
                            sb_Script.Append(relation.Script(SQLScriptType.Drop))
                            relationDictionary.Add(relation.Name, relation)
                        Next
                        For Each relation In col.ChildRelations
                            If relationDictionary.Contains(relation.Name) Then
                                Continue For
                            End If
                            sb_Script.AppendPrintStatement("Removing Relationship [" & relation.Name & "]")
                            sb_Script.Append(relation.Script(SQLScriptType.Drop))
                            relationDictionary.Add(relation.Name, relation)
                        Next
                    Next

                    sb_Script.AppendPrintStatement("Updating FillFactor for constraint/index: [" & ix.Name & "]")
                    Dim oldFillFactor As Integer = ix.FillFactor


                    ' The fill factor is set to 90 only while the Create script is generated and
                    ' is restored right after. The in-memory schema therefore keeps the server's
                    ' actual value until the script runs and the schema is refreshed.
                    ix.FillFactor = 90
                    sb_Script.Append(ix.Script(SQLScriptType.Drop))
                    sb_Script.Append(ix.Script(SQLScriptType.Create))
                    ' GO closes the batch holding the index drop and create before the
                    ' relationship statements begin.
                    sb_Script.AppendLine("GO")
                    'redo the relationships
                    ix.FillFactor = oldFillFactor

                    If relationDictionary.Count > 0 Then
                        For Each relation In relationDictionary.Values
                            sb_Script.AppendPrintStatement("Restoring Relationship [" & relation.Name & "]")
                            ' Every relation dropped for this index is recreated with the
                            ' IgnoreDataIntegrityOnCreate check type.
                            sb_Script.Append(relation.Script(SQLScriptType.Create, _
                                SQLSchemaRelationCheckType.IgnoreDataIntegrityOnCreate))
                            sb_Script.AppendNewLine()
                        Next
                        ' Clearing after each index means a relation shared by two non-standard
                        ' indexes is dropped and restored around each of them separately.
                        relationDictionary.Clear()
                    End If
                End If
            Next
        Next

        sb_Script.AppendFooter()
        Cursor.Current = Cursors.Default
        Return sb_Script.ToString()
    End Function
    Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
    End Function

    ''' <summary>
    ''' Marks the current database's table collection as stale, so IsRefreshRequired returns True on
    ''' its next call.
    ''' </summary>
    Public Overrides Sub ScriptHasBeenRun()
        Dim db As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        db.Tables.IsSchemaCurrent = False
    End Sub

    ''' <summary>
    ''' A refresh is needed unless both the current database and its table collection are flagged
    ''' current.
    ''' </summary>
    Public Overrides Function IsRefreshRequired() As Boolean
        Dim db As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current

        If db.IsSchemaCurrent AndAlso db.Tables.IsSchemaCurrent Then
            Return False
        End If
        Return True
    End Function
End Class
End Namespace
