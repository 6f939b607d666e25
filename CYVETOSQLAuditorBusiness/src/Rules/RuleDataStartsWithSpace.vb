Option Compare Text

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.RAD.DatabaseSchema

Namespace Rules

    ''' <summary>
    ''' Finds columns of the listed text types whose values start with a space. It counts them per
    ''' column on the live server and scripts UPDATE statements that remove the leading spaces,
    ''' using rows read back from the local store.
    ''' </summary>
    Public Class RuleDataStartsWithSpace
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
        ''' Uses the same catalog listing as the empty-line rule, with a second connection for the
        ''' per-column counts while the first one holds the reader.
        ''' </summary>
        Public Overrides Function ReportGenerate() As ReportGenerateResult

            Dim sSQL As String = "SELECT sysobjects.id AS ObjectID, " & _
            "sysobjects.name As TableName, syscolumns.name As ColumnName, syscolumns.xtype As ColumnType, " & _
            " USER_NAME(sysobjects.uid) as OwnerName " & _
            "FROM sysobjects " & _
            "INNER JOIN syscolumns ON sysobjects.id = syscolumns.id " & _
            "WHERE sysobjects.status > 0 AND sysobjects.xtype='U' " & _
            "AND syscolumns.xtype IN (35, 99, 167, 175, 231, 239)"

            Dim SQLConnection As New SqlClient.SqlConnection(WorkingDatabaseSettings.CnnString)
            Dim SQLConnection2 As New SqlClient.SqlConnection(WorkingDatabaseSettings.CnnString)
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
                SQLConnection2.Open()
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
                            "WHERE CHARINDEX(char(32),[{2}],1)=1 and DATALENGTH([{2}])>0", _
                            OwnerName.Replace("]", "]]"), _
                            strTableName.Replace("]", "]]"), _
                            strColumnName.Replace("]", "]]"))

                    Dim cmd As New SqlClient.SqlCommand(sSQL, SQLConnection2)
                    cmd.CommandTimeout = WorkingDatabaseSettings.CommandTimeout
                    ' The COUNT(*) result is converted to Integer on assignment; a column with
                    ' zero matches adds no report row.
                    iCount = cmd.ExecuteScalar()

                    If iCount > 0 Then
                        strLine1 = strTableName & "." & strColumnName
                        strLine2 = iCount.ToString() & " record(s)"
                        ' Besides the "table.column" label and the "n record(s)" summary, the
                        ' table and column names are also passed separately.
                        Me.InsertReportRow(ObjectID.ToString(), strLine1, strLine2, strTableName, strColumnName)
                    End If

                End While
            Finally
                SQLConnection.Close()
                SQLConnection2.Close()
            End Try

        End Function

        Public Overrides Function ScriptGenerate() As String

            Dim iResult As Integer
            Dim oDT As New DataTable

            ' Reads the rows returned by the saved query qryScriptRuleDataStartsWithSpace from the
            ' local data; the script is built only from those stored rows.
            iResult = clsLocalDataHandling.GetTableFromAccessDB(oDT, "qryScriptRuleDataStartsWithSpace", CommandType.StoredProcedure)


            'get the sql script builder
            Dim sqlBuilder As SQLScript = GetSQLScirptBuilder()

            ' The header carries a warning because the text and ntext branch below strips only one
            ' space per run.
            Dim aryAddComments() As String = New String(0) {"Script using SUBSTRING function will remove only the first leading space from data in 'text' and 'ntext' columns." & System.Environment.NewLine & "Therefore, the script needs to be run as many times as number of leading spaces."}

            sqlBuilder.AppendHeader(RuleTitle, ScriptActionDescription, aryAddComments, True)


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
                    sqlBuilder.AppendPrintStatement("Count of records to update: " & oRow.Item("Summary").ToString())
                    ' LTRIM does not accept text or ntext, so those types use SUBSTRING from
                    ' position 2 instead. That removes a single space, so "   abc" needs three
                    ' runs to become "abc". Under Option Compare Text, "Text" or "NTEXT" take this
                    ' branch as well.
                    If oRow.Item("DataType").ToString() = "text" Or oRow.Item("DataType").ToString() = "ntext" Then

                        sqlBuilder.Append("UPDATE [" & ownerName & "].[" & tableName & "]" & _
                            System.Environment.NewLine & _
                            vbTab & "SET [" & columnName & "] = " & "SUBSTRING([" + columnName & "], 2, DATALENGTH([" & columnName & "]))" & _
                                System.Environment.NewLine & _
                            "WHERE CHARINDEX(char(32),[" & columnName & "],1) = 1" & _
                                System.Environment.NewLine & _
                            "AND DATALENGTH([" & columnName & "]) > 0 ")
                    Else
                        ' For the other types LTRIM removes all leading spaces in one pass: "
                        ' abc" becomes "abc".
                        sqlBuilder.Append("UPDATE [" & ownerName & "].[" & tableName & "]" & _
                            System.Environment.NewLine & _
                            vbTab & "SET [" & columnName & "] = LTRIM([" + columnName & "])" & _
                                System.Environment.NewLine & _
                            "WHERE CHARINDEX(char(32),[" & columnName & "],1) = 1" & _
                                System.Environment.NewLine & _
                            "AND DATALENGTH([" & columnName & "]) > 0 ")
                    End If

                    ' A blank line separates each column's statements.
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
