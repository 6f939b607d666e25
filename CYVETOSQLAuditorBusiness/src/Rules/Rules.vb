Option Compare Text
Option Explicit On
Imports System.Windows.Forms
Imports CYVETO.SQLAuditor.Common
Imports System.Data.SqlClient
Imports CYVETO.SQLAuditor.Business.Schema
Imports Microsoft.ApplicationBlocks.ExceptionManagement

Namespace Rules
#Region " DateDataViolatesUserSettings "
    ''' <summary>
    ''' Checks every datetime and smalldatetime column of the current database for stored values
    ''' outside a date window. Each offending column gets a row in the local report store.
    ''' ScriptGenerate later reads those rows back through qryReportRuleDateDataViolatesUserSettings
    ''' to build its script.
    ''' </summary>
    Public Class RuleDateDataViolatesUserSettings
        Inherits SQLAuditorRuleBase

        ''' <summary>
        ''' Works out one date window, then sends one COUNT query per datetime or smalldatetime
        ''' column over a single shared connection. Any column with a nonzero count is inserted into
        ''' tblReport with the table's ID and name, CategoryID and strRuleID.
        ''' </summary>
        Public Overrides Function ReportGenerate() As ReportGenerateResult
            Dim sngRecordCount As Integer
            Dim col As SQLSchemaColumn
            Dim tbl As SQLSchemaTable
            Dim db As SQLSchemaDatabase

            db = SQLServerCurr.Databases.Current

            Dim strRecordCount As String
            Dim strReportSummary As String
            Dim dtFrom, dtTo As Date

            ' The settings are read as strings because each may hold a calendar date or a whole
            ' number of days counted from now; "0" is the fallback when a setting is absent.
            Dim strDateFrom As String = clsLocalDataHandling.AppSettingsSelect("DateFrom", "0")
            Dim strDateTo As String = clsLocalDataHandling.AppSettingsSelect("DateTo", "0")

            ' These defaults survive only on the user-settings branch, and only when a setting is
            ' neither a date nor a number.
            dtFrom = CType(Configuration.DateFromDefaultValue, Date)
            dtTo = CType(Configuration.DateToDefaultValue, Date)

            ' The smalldatetime option is tested first, so it wins when both type options are
            ' selected; the user's DateFrom/DateTo are then ignored.
            If Configuration.IsSmallDateTimeValidationSelected Then
                dtFrom = Configuration.MinValueOfSmallDateTime
                dtTo = Configuration.MaxValueOfSmallDateTime
            ElseIf Configuration.IsDateTimeValidationSelected Then
                dtFrom = Configuration.MinValueOfDateTime
                dtTo = Configuration.MaxValueOfDateTime
            Else
                ' IsDate is tested before IsNumeric, so a value that reads as a date is never
                ' taken as a day offset. For example, "-30" fails IsDate and becomes Now minus 30
                ' days, including the current time of day.
                If IsDate(strDateFrom) Then
                    dtFrom = CType(strDateFrom, Date)
                ElseIf IsNumeric(strDateFrom) Then
                    dtFrom = DateAdd(DateInterval.Day, CType(strDateFrom, Integer), Now)
                End If
                If IsDate(strDateTo) Then
                    dtTo = CType(strDateTo, Date)
                ElseIf IsNumeric(strDateTo) Then
                    dtTo = DateAdd(DateInterval.Day, CType(strDateTo, Integer), Now)
                End If
            End If

            ' One connection and one command are reused for every column; the Finally block at the
            ' end closes the connection.
            Dim cnnServer As New SqlConnection(WorkingDatabaseSettings.CnnString)
            Dim cmdServer As New SqlCommand

            Try
                cnnServer.Open()
                cmdServer.Connection = cnnServer
                cmdServer.CommandTimeout = WorkingDatabaseSettings.CommandTimeout
                cmdServer.CommandType = CommandType.Text
            Catch ex As SqlException
                ' A failed open shows a message and leaves the function before any column is
                ' examined, so nothing is written to the report store.
                MessageBox.Show("Could not connect to SQL Server", _
                    Application.ProductName & " " & New Version(Application.ProductVersion).ToString(2), _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End Try

            ' Only OleDbException from the report-store insert is caught here; a SqlException from
            ' a COUNT query leaves the function, with the connection still closed in Finally.
            Try
                For Each tbl In db.Tables
                    For Each col In tbl.Columns

                        ' The window is copied per column so that clamping it for a smalldatetime
                        ' column does not narrow the range used for later datetime columns.
                        Dim tempStartDate As Date = dtFrom
                        Dim tempEndDate As Date = dtTo
                        Dim isViolate As Boolean = False
                        ' Lower-casing keeps the type test exact whatever case the schema reports;
                        ' any other type, such as date or datetime2, leaves isViolate False and is
                        ' skipped.
                        Dim strDataType As String = col.Datatype.ToLower()

                        If strDataType = "datetime" Or strDataType = "smalldatetime" Then
                            Dim dbType As SqlDbType = SqlDbType.DateTime
                            If strDataType = "smalldatetime" Then
                                ' The window is clamped to the smalldatetime limits so the
                                ' parameters sent to the server fit the column's type. The clamped
                                ' dates are also the ones quoted in the report text.
                                If tempStartDate.CompareTo(Configuration.MinValueOfSmallDateTime) < 0 Then
                                    tempStartDate = Configuration.MinValueOfSmallDateTime
                                End If
                                If tempEndDate.CompareTo(Configuration.MaxValueOfSmallDateTime) > 0 Then
                                    tempEndDate = Configuration.MaxValueOfSmallDateTime
                                End If
                                dbType = SqlDbType.SmallDateTime
                            End If

                            ' Owner, table and column names go inside square brackets with any "]"
                            ' doubled, so names containing brackets still form valid identifiers.
                            ' The dates go in as parameters rather than text. Values exactly on
                            ' either bound are not counted, and neither are NULLs, since
                            ' comparisons with NULL are never true.
                            Dim strSql As String = String.Format("SELECT COUNT(*) FROM [{2}].[{0}] WHERE [{1}]<@startdate or [{1}]>@enddate", _
                                                                 tbl.Name.Replace("]", "]]"), col.Name.Replace("]", "]]"), col.ObjectOwner.Replace("]", "]]"))
                            Dim param As New SqlParameter("@startdate", dbType)
                            param.Value = tempStartDate

                            Dim param2 As New SqlParameter("@enddate", dbType)
                            param2.Value = tempEndDate

                            ' The command is reused, so the previous column's parameters must be
                            ' cleared or the next Add of @startdate would duplicate a name.
                            cmdServer.Parameters.Clear()
                            cmdServer.Parameters.Add(param)
                            cmdServer.Parameters.Add(param2)
                            cmdServer.CommandText = strSql

                            sngRecordCount = CType(cmdServer.ExecuteScalar(), Int32)

                            If sngRecordCount > 0 Then
                                isViolate = True
                            End If
                        End If

                        If isViolate Then
                            strRecordCount = "Column [" & col.Name & "] has " & sngRecordCount & _
                                    " record(s) violating user-defined date range (between [" & _
                                    tempStartDate.ToShortDateString & "] and [" & _
                                    tempEndDate.ToShortDateString & "])"

                            ' Single quotes in the table name and the message are doubled because
                            ' the INSERT is built as literal SQL text for the report store.
                            strReportSummary = "INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID) VALUES (" & _
                                tbl.ID & ",'" & tbl.Name.Replace("'", "''") & "'," & _
                                CategoryID.ToString & ", '" & strRecordCount.Replace("'", "''") & _
                                "','" & strRuleID & "')"

                            clsLocalDataHandling.ModifyDataInAccessDB(strReportSummary, CommandType.Text)
                        End If
                    Next
                Next
            Catch eAccess As OleDb.OleDbException

                ' A timeout is recognised only by this English phrase in the message; it gets a
                ' user-facing prompt naming the database, and any other OleDb error is published.
                If eAccess.Message.IndexOf("Timeout expired.") > -1 Then
                    SqlAuditorMessageBox.ShowErrorMsg(String.Format("The command or connection timed out on '{0}'{1}Please check that this database is available.", db.Name, Environment.NewLine & Environment.NewLine), eAccess, True)
                Else
                    ExceptionManager.Publish(eAccess)
                End If
            Finally

                If cnnServer.State = ConnectionState.Open Then
                    cnnServer.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds the date window from the DateFrom/DateTo settings alone and emits a
        ''' commented-out SELECT for each column stored by ReportGenerate. Unlike ReportGenerate, it
        ''' applies no type-based limits or clamping.
        ''' </summary>
        Public Overrides Function ScriptGenerate() As String
            Dim intResults As Integer
            Dim dt As DataTable
            Dim strStartDate As String
            Dim strEndDate As String

            Cursor.Current = Cursors.WaitCursor

            '1 Setup the script builder with the header and footer
            Dim scrp As SQLScript = GetSQLScirptBuilder()

            '2 Get the dataset that has been created when the report was generated
            dt = New DataTable()
            ' The returned count gates all script output; with no stored rows, no header, body or
            ' footer is appended and the builder's text is returned as it is.
            intResults = clsLocalDataHandling.GetTableFromAccessDB(dt, "qryReportRuleDateDataViolatesUserSettings", CommandType.StoredProcedure)

            If intResults > 0 Then
                Dim dr As DataRow
                Dim strDateFrom As String = clsLocalDataHandling.AppSettingsSelect("DateFrom", "0")
                ' Here the DateTo fallback is "1", one day from now, where ReportGenerate falls
                ' back to "0".
                Dim strDateTo As String = clsLocalDataHandling.AppSettingsSelect("DateTo", "1")
                ' The ISO-style yyyy-MM-dd text is what ends up inside CAST(... AS datetime) in
                ' the generated SQL.
                Dim strDateFormat As String = "yyyy-MM-dd"

                If IsDate(strDateFrom) Then
                    strStartDate = CType(strDateFrom, Date).ToString(strDateFormat)
                ElseIf IsNumeric(strDateFrom) Then
                    Dim intDateFrom As Integer
                    Try
                        ' IsNumeric accepts values that Integer.Parse rejects, such as "1.5" or
                        ' numbers beyond Integer range; those fall back to an offset of 0 days
                        ' from now.
                        intDateFrom = Integer.Parse(strDateFrom)
                    Catch ex As Exception
                        intDateFrom = 0
                    End Try
                    strStartDate = DateAdd(DateInterval.Day, intDateFrom, Now).ToString(strDateFormat)
                End If

                If IsDate(strDateTo) Then
                    strEndDate = CType(strDateTo, Date).ToString(strDateFormat)
                ElseIf IsNumeric(strDateTo) Then
                    Dim intDateTo As Integer
                    Try
                        intDateTo = Integer.Parse(strDateTo)
                    Catch ex As Exception
                        ' A DateTo that passes IsNumeric but fails Integer.Parse falls back to 1,
                        ' giving tomorrow's date.
                        intDateTo = 1
                    End Try
                    strEndDate = DateAdd(DateInterval.Day, intDateTo, Now).ToString(strDateFormat)
                End If

                '3 Write out the rule name
                scrp.AppendHeader(RuleTitle, ScriptActionDescription, Nothing, True)

                '4 Write the main body of the script in this loop
                For Each dr In dt.Rows()

                    Dim strTableName As String = dr.Item("TableName").ToString
                    Dim strColumnName As String = dr.Item("ColumnName").ToString
                    ' The SELECT brackets the stored table and column names without doubling "]"
                    ' and without an owner prefix, so it relies on the default schema resolving
                    ' the table.
                    Dim strSelectStatement As String = String.Format("SELECT [{0}] FROM [{1}]" & _
                        " WHERE [{0}] NOT BETWEEN CAST('{2}' AS datetime) AND CAST('{3}' AS datetime)", _
                        strColumnName, strTableName, strStartDate, strEndDate)

                    ' The comment labels the block inside the script, and the PRINT shows the same
                    ' label in the query output when the script is run.
                    scrp.AppendComment("Table: [" & strTableName & "], Column: [" & strColumnName & "]")
                    scrp.AppendPrintStatement("Table: [" & strTableName & "], Column: [" & strColumnName & "]")
                    ' The "--" prefix leaves the SELECT as a comment line, so running the script
                    ' executes only the PRINT statements; a user has to uncomment a query to list
                    ' the rows.
                    scrp.Append("--" & strSelectStatement & _
                        Environment.NewLine)
                Next dr

                '5 Finally write out the footer
                scrp.AppendFooter()

            End If

            ' Resets the wait cursor set at the start; it is reached whether or not any rows were
            ' found.
            Cursor.Current = Cursors.Default

            Return scrp.ToString
        End Function

        ''' <summary>
        ''' This rule has no wizard, so it always reports False.
        ''' </summary>
        Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Is called when the script has successfully run.
        ''' </summary>
        ''' <remarks>
        ''' Marks the databases as not current
        ''' </remarks>
        Public Overrides Sub ScriptHasBeenRun()
            ' Marks the tables, stored procedures and views as stale, so IsRefreshRequired returns
            ' True on its next call.
            With SQLServerCurr.Databases.Current
                .Tables.IsSchemaCurrent = False
                .StoredProcedures.IsSchemaCurrent = False
                .Views.IsSchemaCurrent = False
            End With
        End Sub

        ''' <summary>
        ''' Returns True if any refresh is required
        ''' </summary>
        Public Overrides Function IsRefreshRequired() As Boolean
            With SQLServerCurr.Databases.Current
                ' Any one stale flag, on the database or on its tables, procedures or views, is
                ' enough to require a refresh.
                If Not (.IsSchemaCurrent AndAlso .Tables.IsSchemaCurrent AndAlso .StoredProcedures.IsSchemaCurrent AndAlso .Views.IsSchemaCurrent) Then Return True
            End With
            Return False
        End Function

        Public Overrides ReadOnly Property CanGenerateScript() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property WizardDescription() As String
            Get
                Return "SQL Script"
            End Get
        End Property

        Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
            Get
                Return False
            End Get
        End Property

    End Class
#End Region

#Region " DbCollationVsServerCollation "
    ''' <summary>
    ''' Finds databases whose collation differs from the server default. It writes text instructions
    ''' for rebuilding them rather than SQL that could change them, since the collation cannot be
    ''' altered by script.
    ''' </summary>
    Public Class RuleDbCollationVsServerCollation
        Inherits SQLAuditorRuleBase

        ''' <summary>
        ''' All the work runs inside the local report store: the stored query is run as an action
        ''' command with two Boolean parameters, and nothing is sent to SQL Server here.
        ''' </summary>
        Public Overrides Function ReportGenerate() As ReportGenerateResult

            Dim cnn As OleDb.OleDbConnection = New OleDb.OleDbConnection(gstrCnnStrAccessAuditorData)
            Dim cmd As New OleDb.OleDbCommand
            cmd.Connection = cnn
            cmd.CommandText = "qryReportRuleDbCollationVsServerCollation"
            cmd.CommandType = CommandType.StoredProcedure
            Dim param1 As New OleDb.OleDbParameter("p1", OleDb.OleDbType.Boolean)
            param1.Value = True
            Dim param2 As New OleDb.OleDbParameter("p2", OleDb.OleDbType.Boolean)
            ' p2 is True only when Configuration.IsCheckAllDatabaseCollation is off.
            param2.Value = Not Configuration.IsCheckAllDatabaseCollation

            cmd.Parameters.Add(param1)
            cmd.Parameters.Add(param2)
            cmd.CommandTimeout = WorkingDatabaseSettings.CommandTimeout

            Try
                cnn.Open()
                cmd.ExecuteNonQuery()
            Finally
                cnn.Close()
            End Try
        End Function

        ''' <summary>
        ''' Reads qryScriptRuleDbCollationVsServerCollation twice. The first pass finds the longest
        ''' database name so the second pass can lay out an aligned two-column table inside a SQL
        ''' block comment. The whole script is comments plus a PRINT, with nothing that changes a
        ''' database.
        ''' </summary>
        Public Overrides Function ScriptGenerate() As String

            Dim cnn As OleDb.OleDbConnection = New OleDb.OleDbConnection(gstrCnnStrAccessAuditorData)
            Dim cmd As New OleDb.OleDbCommand("SELECT * FROM [qryScriptRuleDbCollationVsServerCollation]", cnn)
            Dim reader As OleDb.OleDbDataReader
            Dim strDatabaseName As String
            Dim strServerCollation As String
            Dim intLengthOfLongestDatabaseName As Integer
            Dim isFirst As Boolean = True

            cmd.CommandTimeout = WorkingDatabaseSettings.CommandTimeout

            ' {0} is the rule title, used both in the banner and in a PRINT, and {1} selects the
            ' working database with USE followed by a GO batch separator.
            Dim strHeader As String = String.Format("/*" & Environment.NewLine & _
                                                    "** CYVETO SQL Auditor autogenerated script - http://www.vendor.example/SQLAuditor" & Environment.NewLine & _
                                                    "** {0}" & Environment.NewLine & _
                                                    "*/" & Environment.NewLine & _
                                                    Environment.NewLine & _
                                                    "PRINT '{0}'" & Environment.NewLine & _
                                                    Environment.NewLine & _
                                                    "USE [{1}]" & Environment.NewLine & _
                                                    "GO" & Environment.NewLine & _
                                                    Environment.NewLine, RuleTitle, WorkingDatabaseSettings.DatabaseName)

            '4 Write main body
            strHeader += "/*" & Environment.NewLine & _
                        "** Script cannot be generated for this rule." & _
                        Environment.NewLine & "** The database must be rebuilt to change the collation" & _
                        Environment.NewLine & "** see the CYVETO Knowledge Base for more information " & _
                        Environment.NewLine & "** http://www.vendor.example/kb/KB.aspx?KBID=Q711843" & _
                        Environment.NewLine & "*/" & _
                        Environment.NewLine & _
                        Environment.NewLine

            Try
                cnn.Open()
                reader = cmd.ExecuteReader

                ' The first pass reads only names to size the Database column; the widths must be
                ' known before any table line is written.
                While reader.Read
                    strDatabaseName = reader.Item("DatabaseName").ToString
                    If strDatabaseName.Length > intLengthOfLongestDatabaseName Then
                        intLengthOfLongestDatabaseName = strDatabaseName.Length
                    End If
                End While
                reader.Close()

                ' The extra character keeps at least one space after the longest name. For
                ' example, a longest name of "Warehouse2024" (13 characters) gives a 14-character
                ' column, and the dashed rule becomes 14 + 35 = 49 characters.
                intLengthOfLongestDatabaseName += 1
                ' ExecuteReader runs the query a second time on the same command, which requires
                ' the first reader to have been closed.
                reader = cmd.ExecuteReader

                strHeader += "/*" & Environment.NewLine
                While reader.Read
                    strDatabaseName = reader.Item("DatabaseName").ToString
                    ' The server collation is taken from the first row only, on the assumption
                    ' that every row carries the same value, and the table heading is written just
                    ' once.
                    If isFirst Then
                        strServerCollation = reader.Item("ServerCollation").ToString
                        strHeader += "** Using instructions in KB article, change these databases from:" & Environment.NewLine & _
                            "** " & Environment.NewLine & _
                            "** " & "Database".PadRight(intLengthOfLongestDatabaseName) & _
                                    "Current Collation" & Environment.NewLine & _
                            "** " & "--------".PadRight(intLengthOfLongestDatabaseName + 35, "-"c) & Environment.NewLine
                        isFirst = False
                    End If

                    ' Each database name is padded to the shared width so the collation values
                    ' line up in one column.
                    strHeader += "** " & _
                                 strDatabaseName.PadRight(intLengthOfLongestDatabaseName) & _
                                 reader.Item("DatabaseCollation").ToString & _
                                 Environment.NewLine
                End While

                'Footer
                strHeader += "**" & Environment.NewLine & _
                             "** to be the same as the Server Default Collation: " & strServerCollation & _
                             Environment.NewLine & _
                             "*/" & _
                             Environment.NewLine

            Finally
                ' Both the reader and the connection are closed even if building the text fails.
                If Not reader Is Nothing Then reader.Close()
                cnn.Close()
            End Try

            Return strHeader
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

        Public Overrides ReadOnly Property WizardDescription() As String
            Get
                Return "SQL Script"
            End Get
        End Property

        Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Is called when the script has successfully run.
        ''' </summary>
        ''' <remarks>
        ''' Marks the databases as not current
        ''' </remarks>
        Public Overrides Sub ScriptHasBeenRun()
            ' Only the database-collection flag is cleared here, unlike the other rule, which
            ' clears the current database's table, procedure and view flags.
            SQLServerCurr.Databases.IsSchemaCurrent = False
        End Sub

        ''' <summary>
        ''' Returns True if any refresh is required
        ''' </summary>
        Public Overrides Function IsRefreshRequired() As Boolean
            With SQLServerCurr.Databases.Current
                ' A refresh is needed when the server, the current database or its tables are
                ' stale.
                If Not (SQLServerCurr.IsSchemaCurrent AndAlso .IsSchemaCurrent AndAlso .Tables.IsSchemaCurrent) Then Return True
            End With
            Return False
        End Function

    End Class
#End Region

End Namespace
