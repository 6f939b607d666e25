Option Compare Text

Imports CYVETO.SQLAuditor.RAD.Data.viewschemaColumnsDataSet
Imports CYVETO.SQLAuditor.RAD.DatabaseSchema
Imports CYVETO.SQLAuditor.Common


Namespace Rules

    ''' <summary>
    ''' Works from the locally stored schemaColumns data, not from the live server. It picks columns
    ''' of tables that are NOT NULL, of type char, varchar or nvarchar, and have a positive
    ''' EmptyNotNULLStringCount, then reports them and builds SELECT statements for review.
    ''' </summary>
    Public Class RuleDataPickupEmptyStringInRequiredCharField
        Inherits SQLAuditorRuleBase

#Region " Public methods & properties "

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
                Return "Pickup Empty String In Required Character Fields"
            End Get
        End Property

        ''' <summary>
        ''' Each qualifying column becomes one report row with object ID "0" and the column name as
        ''' the row name. The summary pluralises the count, so 1 gives "1 record" and 4 gives "4
        ''' records".
        ''' </summary>
        Public Overrides Function ReportGenerate() As ReportGenerateResult
            Dim tableHandler As viewschemaColumnsDataTable = Me.GetResultTable()

            Dim strComment As String = String.Empty
            Dim strScript As String = String.Empty

            For Each tempRow As viewschemaColumnsRow In tableHandler.Rows
                strComment = String.Format("Column [{3}] of Table [{0}]: {1} record{2}", _
                    tempRow.ObjectName, tempRow.EmptyNotNULLStringCount, _
                    IIf(tempRow.EmptyNotNULLStringCount > 1, "s", ""), tempRow.Name)
                Me.InsertReportRow("0", tempRow.Name, strComment)
            Next

        End Function

        Public Overrides Function ScriptGenerate() As String

            Dim retVar As SQLScript = GetSQLScirptBuilder()
            ' The header text names which SQL Server tool to use, chosen from the server version
            ' that clsLocalDataHandling reports; the script itself only reads data.
            retVar.AppendHeader(Me.RuleTitle, _
                String.Format("Note: SQL Auditor only generate SELECT script for you, please use SQL Server {0} to update data.", IIf(clsLocalDataHandling.GetSQLServerVersion() = Microsoft.ApplicationBlocks.Data.SqlHelper.SQLServerVersion.v2005, "Management Studio", "Enterprise Manager")), Nothing, True)

            Dim tableHandler As viewschemaColumnsDataTable = Me.GetResultTable()
            ' DataTable.Compute sums EmptyNotNULLStringCount over all rows; with no rows the sum
            ' comes back as DBNull, which the check below turns into 0.
            Dim totalRecordObj As Object = tableHandler.Compute(String.Format("sum({0})", viewschemaColumnsTable.EmptyNotNULLStringCount.ToString), String.Empty)
            Dim totalRecordInt As Integer = 0

            If totalRecordObj Is Nothing OrElse totalRecordObj Is DBNull.Value Then
                totalRecordInt = 0
            Else
                totalRecordInt = Integer.Parse(totalRecordObj.ToString)
            End If

            ' The "tables" figure is the row count, and each row is one column, so two qualifying
            ' columns in the same table are counted as 2.
            retVar.AppendComment(String.Format("SQL Auditor found {0} tables and total {1} records for this rule;", _
                tableHandler.Rows.Count, totalRecordInt))

            Dim scriptLine As String = String.Empty
            Dim strComment As String = String.Empty
            For Each tempRow As viewschemaColumnsRow In tableHandler.Rows
                ' Selects the rows holding empty strings in that column, so they can be inspected
                ' before being corrected by hand.
                scriptLine = String.Format("SELECT * FROM [{0}] WHERE [{1}]=''", tempRow.ObjectName.Replace("]", "]]"), tempRow.Name.Replace("]", "]]"))
                retVar.AppendComment(String.Format("Column [{0}] of table [{1}]: {2} record{3}.", _
                    tempRow.Name, tempRow.ObjectName, tempRow.EmptyNotNULLStringCount, _
                    IIf(tempRow.EmptyNotNULLStringCount > 1, "s", String.Empty)))
                retVar.AppendLine(scriptLine)
            Next

            retVar.AppendFooter()

            Return retVar.ToString()

        End Function

        ''' <summary>
        ''' The script only selects, so running it leaves nothing cached that needs updating.
        ''' </summary>
        Public Overrides Sub ScriptHasBeenRun()
            ' do nothing.
        End Sub

        ''' <summary>
        ''' The data comes from the local store rather than the live schema, so this rule never asks
        ''' for a refresh.
        ''' </summary>
        Public Overrides Function IsRefreshRequired() As Boolean
            Return False
        End Function

#End Region

#Region " Private methods & functions "

        ''' <summary>
        ''' Fills the typed table through the DataTable reference that GetTableFromAccessDB accepts,
        ''' then casts it back. The filter is fixed, so the result depends only on what an earlier
        ''' scan stored in schemaColumns.
        ''' </summary>
        Private Function GetResultTable() As viewschemaColumnsDataTable
            Dim tableHandler As New viewschemaColumnsDataTable()
            Dim dt As DataTable = tableHandler

            Call clsLocalDataHandling.GetTableFromAccessDB(dt, "select * from schemaColumns WHERE objecttype='Table' and allow_nulls=0 and EmptyNotNULLStringCount>0 and datatype in ('char','varchar','nvarchar')", CommandType.Text)

            tableHandler = CType(dt, viewschemaColumnsDataTable)

            Return tableHandler
        End Function

#End Region

    End Class

End Namespace
