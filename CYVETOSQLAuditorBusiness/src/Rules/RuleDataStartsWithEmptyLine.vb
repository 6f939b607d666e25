Option Compare Text

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.RAD.DatabaseSchema

Namespace Rules

    ''' <summary>
    ''' Finds columns of the listed text types whose values begin with a carriage return followed by
    ''' a line feed. It counts them per column on the live server, then scripts UPDATE statements
    ''' that strip those two characters, using rows read back from the local store.
    ''' </summary>
    Public Class RuleDataStartsWithEmptyLine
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
        ''' Lists user tables and their columns that have the listed syscolumns.xtype codes, then
        ''' runs one COUNT per column on a second connection, because the first one is held by the
        ''' open reader.
        ''' </summary>
        Public Overrides Function ReportGenerate() As ReportGenerateResult

            Dim sSQL As String = "SELECT sysobjects.id AS ObjectID, " & _
            "sysobjects.name As TableName, syscolumns.name As ColumnName, " & _
            "syscolumns.xtype As ColumnType, " & _
             " USER_NAME(sysobjects.uid) as OwnerName " & _
            "FROM sysobjects " & _
            "INNER JOIN syscolumns ON sysobjects.id = syscolumns.id " & _
            "WHERE sysobjects.status > 0 AND sysobjects.xtype='U' " & _
            "AND syscolumns.xtype IN (35, 99, 167, 175, 231, 239)"

            Dim SQLConnection As New SqlClient.SqlConnection(WorkingDatabaseSettings.CnnString)
            Dim sqlCommandTwo As New SqlClient.SqlConnection(WorkingDatabaseSettings.CnnString)
            Dim ObjectID, iTextType As Integer
            Dim iCount As Integer
            Dim strTableName, strColumnName As String
            Dim OwnerName As String
            Dim strLine1 As String
            Dim strLine2 As String

            Dim sqlCmd As New SqlClient.SqlCommand(sSQL, SQLConnection)

            sqlCmd.CommandTimeout = WorkingDatabaseSettings.CommandTimeout

            Try
                SQLConnection.Open()
                sqlCommandTwo.Open()
                Dim objDataReader As SqlClient.SqlDataReader = sqlCmd.ExecuteReader()

                While objDataReader.Read
                    iTextType = CInt(objDataReader("ColumnType"))

                    OwnerName = objDataReader("OwnerName").ToString
                    ' With no owner name the table is qualified with dbo, so the COUNT query
                    ' always uses a two-part name.
                    If OwnerName = String.Empty Then OwnerName = "dbo"

                    strTableName = objDataReader("TableName").ToString
                    strColumnName = objDataReader("ColumnName").ToString
                    ObjectID = CInt(objDataReader("ObjectID"))

                    'check out the row(s) that meets the criteria
                    sSQL = String.Format("SELECT COUNT(*) FROM [{0}].[{1}] " & _
                            "WHERE CHARINDEX(char(13),[{2}],1)=1 AND CHARINDEX(char(10),[{2}],1)=2", _
                            OwnerName.Replace("]", "]]"), _
                            strTableName.Replace("]", "]]"), _
                            strColumnName.Replace("]", "]]"))

                    Dim cmd As New SqlClient.SqlCommand(sSQL, sqlCommandTwo)
                    cmd.CommandTimeout = WorkingDatabaseSettings.CommandTimeout
                    ' The COUNT(*) result is converted to Integer on assignment; columns with no
                    ' matches add no report row.
                    iCount = cmd.ExecuteScalar()

                    If iCount > 0 Then
                        strLine1 = strTableName & "." & strColumnName
                        strLine2 = iCount.ToString() & " record(s)"
                        ' Besides the "table.column" label and the "n record(s)" summary, the
                        ' table and column names are also passed separately.
                        Me.InsertReportRow(ObjectID.ToString, strLine1, strLine2, strTableName, strColumnName)
                    End If

                End While
            Finally
                SQLConnection.Close()
                sqlCommandTwo.Close()
            End Try

        End Function

        ''' <summary>
        ''' Reads the rows returned by the saved query qryScriptRuleDataStartsWithEmptyLine from the
        ''' local data. The script is built from those stored rows, not from a new scan of the
        ''' server.
        ''' </summary>
        Public Overrides Function ScriptGenerate() As String

            Dim iResult As Integer
            Dim oDT As New DataTable

            iResult = clsLocalDataHandling.GetTableFromAccessDB(oDT, "qryScriptRuleDataStartsWithEmptyLine", CommandType.StoredProcedure)


            'get the sql script builder
            Dim sqlBuilder As SQLScript = GetSQLScirptBuilder()
            sqlBuilder.AppendHeader(RuleTitle, _
                  Me.ScriptActionDescription, Nothing, True)

            ' The return value of GetTableFromAccessDB is treated as a row count; when it is zero
            ' the script contains only a comment.
            If iResult = 0 Then
                ' 0 rows returned.
                sqlBuilder.AppendComment("No columns were found that need to be changed.")

            Else
                For Each oRow As DataRow In oDT.Rows
                    ' Names are written inside brackets, so each ] in them is doubled.
                    Dim ownerName As String = oRow.Item("OwnerName").ToString().Replace("]", "]]")
                    Dim tableName As String = oRow.Item("TableName").ToString().Replace("]", "]]")
                    Dim columnName As String = oRow.Item("ColumnName").ToString().Replace("]", "]]")

                    'updating the script
                    sqlBuilder.AppendPrintStatement("Updating column [" & oRow.Item("ColumnName").ToString() & "] in table [" & oRow.Item("TableName").ToString() & "]")
                    ' Summary holds the text stored with the report row, such as "12 record(s)".
                    sqlBuilder.AppendPrintStatement("Count of records to update: " & oRow.Item("Summary").ToString())
                    ' SUBSTRING starting at position 3 drops the CR and LF. DATALENGTH counts
                    ' bytes, which is never less than the character count, so the rest of the
                    ' value is kept whole: CR LF "abc" becomes "abc". The WHERE clause repeats the
                    ' report's test, so only matching rows change.
                    sqlBuilder.Append("UPDATE [" & ownerName & "].[" & tableName & "]" & _
                      vbNewLine & vbTab & "SET [" & columnName & "] = " & "SUBSTRING([" + columnName & "], 3, DATALENGTH([" & columnName & "]))" & _
                       System.Environment.NewLine & "WHERE CHARINDEX(char(13),[" & columnName & "],1) = 1 AND CHARINDEX(char(10),[" & columnName & "],1) = 2")

                    sqlBuilder.AppendNewLine()
                Next
            End If

            sqlBuilder.AppendFooter()

            ScriptGenerate = sqlBuilder.ToString()

        End Function

        Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
            ' No wizard exists for this rule; script generation is the only action offered.
            StartWizard = False
        End Function

        Public Overrides Sub ScriptHasBeenRun()
            ' No implementation, do nothing here
        End Sub

        Public Overrides Function IsRefreshRequired() As Boolean

            Dim refreshRequired As Boolean
            With SQLServerCurr.Databases.Current
                ' A refresh is needed when the cached schema marks either the database or its
                ' table list as out of date.
                refreshRequired = Not .IsSchemaCurrent OrElse Not .Tables.IsSchemaCurrent
            End With

            If Not refreshRequired Then
                Return False
            End If
            Return True

        End Function

    End Class
End Namespace
