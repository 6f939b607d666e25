Option Compare Text

Imports System.Text
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.RAD.Data
Imports CYVETO.SQLAuditor.RAD.DatabaseSchema
Imports CYVETO.SQLAuditor.RAD.BusinessService
Imports CYVETO.SQLAuditor.Business.Schema
Imports System.Data.SqlClient

Partial Public Class RuleCheckInvalidCharactersInData
    Inherits Rules.SQLAuditorRuleBase
    ''' <summary>
    ''' Stored form of the default list. LoadRuleOptions swaps its Chr9, Chr10 and Chr13 parts for a
    ''' tab, a line feed and a carriage return, and SaveRuleOptions swaps them back, so the options
    ''' store holds only this form.
    ''' </summary>
    Public Shared ReadOnly DefaultInvalidCharacters As String = String.Format("{0}{1}{2}{3}", Chr9, Chr10, Chr13, "口")

    Public Sub New()
        linkString = ","
    End Sub

    ''' <summary>
    ''' Typed view of the base m_ruleOption. It is Nothing until the option object has been created,
    ''' so every helper that reads options needs LoadRuleOptions to have run first.
    ''' </summary>
    Public ReadOnly Property MyRuleOption() As RuleCheckInvalidCharactersInDataOption
        Get
            Return CType(m_ruleOption, Common.RuleCheckInvalidCharactersInDataOption)
        End Get
    End Property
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
            Return "Information"
        End Get
    End Property
#Region " Private helper methods"

    ''' <summary>
    ''' Make sql script which can retrieve related invalid character data.
    ''' e.g. [Column1] like '%+++%' or [Column1] like '%''%'
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="tableColumnNames"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeScript(ByVal tableName As String, ByVal tableColumnNames() As String) As String

        ' Builds one LIKE test for each column and each entry, all joined by " or ". For example,
        ' column Name with entries "a" and "'" gives [Name] like '%a%' or [Name] like '%''%'. A
        ' list with no usable entries yields an empty string, which both callers treat as nothing
        ' to query.
        Dim invalidCharsArr() As String = GetInvalidChars()
        Dim sql As New StringBuilder

        For Each columnName As String In tableColumnNames

            For Each c As String In invalidCharsArr

                ' Empty entries can come from "x,,y" in full-word mode. They would produce like
                ' '%%', which matches every non-null value, so they are skipped.
                If c = String.Empty OrElse c.Length = 0 Then
                    Continue For
                End If
                'like ''%+++%''
                If sql.Length > 0 Then
                    sql.Append(" or ")
                End If

                ' LIKE wildcards are wrapped in brackets so they match only themselves.
                c = c.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")
                ' Each single quote is doubled by way of the [@@] marker so the value stays inside
                ' the SQL literal: it's becomes it[@@]s and then it''s. Replace changes every
                ' occurrence in one pass.
                While c.IndexOf("'") >= 0
                    c = c.Replace("'", "[@@]")
                End While

                While c.IndexOf("[@@]") >= 0
                    c = c.Replace("[@@]", "''")
                End While
                ' QuoteIdentifier doubles any ], so a column named a]b is written [a]]b].
                sql.Append(String.Format("[{0}] like '%{1}%'", QuoteIdentifier(columnName), c))
            Next
        Next

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Wraps the filter in a count query and adds the owner prefix when an owner is given. Owner
    ''' dbo and table Orders give select count(*) from [dbo].[Orders] where ...; an empty owner
    ''' leaves just [Orders].
    ''' </summary>
    Private Function MakeScriptForReportGenerate(ByVal tableOwner As String, ByVal tableName As String, ByVal tableColumnNames() As String) As String
        Dim whereClause As String = MakeScript(tableName, tableColumnNames)

        If whereClause = String.Empty Then
            Return String.Empty
        End If

        'count the records
        Return String.Format("select count(*) from {2}[{0}] where {1}", QuoteIdentifier(tableName), whereClause, IIf(tableOwner = String.Empty, String.Empty, String.Format("[{0}].", QuoteIdentifier(tableOwner))))
    End Function

    ''' <summary>
    ''' Uses the same filter that the count query uses, but selects the matching rows for the
    ''' generated script. An empty filter gives an empty string, which appends nothing.
    ''' </summary>
    Private Function MakeScriptForScriptGenerate(ByVal tableName As String, ByVal tableColumnNames() As String) As String
        Dim whereClause As String = MakeScript(tableName, tableColumnNames)

        If whereClause = String.Empty Then
            Return String.Empty
        End If

        'select the data
        Return String.Format("SELECT * FROM {0} WHERE {1}", tableName, whereClause)
    End Function

    ''' <summary>
    ''' Escapes a name for use inside square brackets by doubling each closing bracket. Nothing is
    ''' returned unchanged.
    ''' </summary>
    Private Shared Function QuoteIdentifier(ByVal name As String) As String
        If name Is Nothing Then
            Return Nothing
        End If
        Return name.Replace("]", "]]")
    End Function

    ''' <summary>
    ''' In full-word mode, returns SpecialWords split on commas and trimmed, so "foo, bar" gives
    ''' {"foo","bar"}. Otherwise it returns one entry per character of InvalidCharacterString, so a
    ''' tab followed by x gives two entries. An empty character string gives an empty array.
    ''' </summary>
    Private Function GetInvalidChars() As String()
        Dim arr() As String = Nothing
        If MyRuleOption.IsTreatAsFullWord Then
            arr = MyRuleOption.SpecialWords.Split(CChar(","))
            For i As Integer = 0 To arr.Length - 1
                arr(i) = arr(i).Trim()
            Next
        Else
            Dim s As String = MyRuleOption.InvalidCharacterString
            ReDim arr(s.Length - 1)
            For i As Integer = 0 To s.Length - 1
                arr(i) = s(i)
            Next
        End If
        Return arr
    End Function

    ''' <summary>
    ''' Takes a table's character columns from the preloaded schema table. The filter patterns
    ''' '%char' and '%text' match char, varchar, nchar, nvarchar, text and ntext. When none match it
    ''' returns Nothing rather than an empty array, and ReportGenerate checks for that.
    ''' </summary>
    Private Function GetCharColumns(ByVal columnTable As schemaColumnsDataSet.schemaColumnsDataTable, ByVal tableName As String) As String()
        'GO through all and check
        Dim strFind As String = String.Format("{0}='{1}' and ({2} like '%char' or {2} like '%text')", schemaColumnsTable.ObjectName.ToString(), tableName.Replace("'", "''"), schemaColumnsTable.DataType.ToString())
        Dim rows() As DataRow = columnTable.Select(strFind)
        If rows.Length > 0 Then
            Dim columnNames(rows.Length - 1) As String
            Dim idx As Integer = 0
            For Each row As schemaColumnsDataSet.schemaColumnsRow In rows
                columnNames(idx) = row.Name
                idx += 1
            Next
            Return columnNames
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Loads every schema column once, so ReportGenerate can filter each table in memory instead of
    ''' querying the schema per table.
    ''' </summary>
    Private Function GetColumnTable() As schemaColumnsDataSet.schemaColumnsDataTable
        Dim bs As New schemaColumnsService
        Dim ds As New schemaColumnsDataSet
        bs.GetAll(ds)
        Return ds.schemaColumns
    End Function
#End Region

#Region " Private members"

#Region " Report methods"

    ''' <summary>
    ''' Runs one count query per character column of each table in the current database and adds a
    ''' report row for each column with at least one match. totalTable is raised once per table
    ''' with such a column, so a table with two matching columns adds 1; totalRecords adds up the counts.
    ''' </summary>
    Public Overrides Function ReportGenerate() As ReportGenerateResult
        Dim sqlSchemaDatabase As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        Dim objCol As schemaColumnsDataSet.schemaColumnsDataTable = GetColumnTable()
        Dim sqlConn As New SqlConnection(WorkingDatabaseSettings.CnnString)
        Dim sqlCmd As New SqlCommand()
        Dim totalTable As Integer = 0
        Dim totalRecords As Integer = 0
        Dim sql As String

        Try
            If sqlConn.State = ConnectionState.Closed Then
                sqlConn.Open()
            End If

            sqlCmd.Connection = sqlConn
            ' Every count query shares this one command and takes its timeout from the working
            ' database settings.
            sqlCmd.CommandTimeout = WorkingDatabaseSettings.CommandTimeout
            sqlCmd.CommandType = System.Data.CommandType.Text
            For Each table As SQLSchemaTable In sqlSchemaDatabase.Tables
                Dim tableCounted As Boolean = False
                Dim columns() As String = GetCharColumns(objCol, table.Name)
                If columns Is Nothing Then
                    Continue For
                End If

                For Each columnName As String In columns

                    ' Each column gets its own query so that its report row can name that column
                    ' and give its own count.
                    sql = MakeScriptForReportGenerate(table.Owner, table.Name, New String() {columnName})

                    If sql = String.Empty Then

                        Continue For
                    End If

                    sqlCmd.CommandText = sql

                    Dim o As Object = sqlCmd.ExecuteScalar()
                    ' The scalar from count(*) is turned into an integer through its text form,
                    ' with 0 passed as the default.
                    Dim num As Integer = Common.IntegerHelper.Parse(o.ToString(), 0)
                    If num > 0 Then

                        If Not tableCounted Then
                            totalTable += 1
                            tableCounted = True
                        End If
                        totalRecords += num
                        ' The row name reads Table.Column and the summary reads N record(s).
                        ' ScriptGenerate later reads ParentName and ObjectName from the report
                        ' rows to rebuild the SELECT.
                        InsertReportRow(CStr(table.ID), String.Format("{0}.{1}", table.Name, columnName), String.Format("{0} record(s)", num), String.Format("[{0}].[{1}]", QuoteIdentifier(table.Owner), QuoteIdentifier(table.Name)), columnName)
                    End If
                Next
            Next

        Finally
            ' The connection is closed here even when a query throws; the exception then
            ' propagates and the result lines below are not reached.
            If sqlConn.State = ConnectionState.Open Then
                sqlConn.Close()
            End If
        End Try

        ' Example: matches of 5 and 7 records in two tables give RecordsAffected 2 and the
        ' summary "12 record(s) in 2 table(s)".
        RuleReportGeneratedResult.RecordsAffected = totalTable
        RuleReportGeneratedResult.Summary = String.Format("{0} record(s) in {1} table(s)", totalRecords, totalTable)

        Return RuleReportGeneratedResult
    End Function

#End Region

#Region " Script generate methods"

    ''' <summary>
    ''' Writes a header, then for each report row a PRINT of its name and summary followed by the
    ''' SELECT for that row's ParentName and ObjectName, then a footer. An empty report gives only
    ''' the header and footer.
    ''' </summary>
    Public Overrides Function ScriptGenerate() As String
        Dim sb As SQLScript = GetSQLScirptBuilder()

        sb.AppendHeader(RuleTitle, ScriptActionDescription, Nothing, True)
        'Go through whole report table.
        Dim tbl As tblReportDataSet.tblReportDataTable = GetReportTable()
        For Each row As tblReportDataSet.tblReportRow In tbl.Rows
            sb.AppendPrintStatement(String.Format("{0}: {1}", row.Name, row.Summary))
            sb.Append(MakeScriptForScriptGenerate(row.ParentName, New String() {row.ObjectName}))
        Next
        sb.AppendFooter()

        Return sb.ToString()
    End Function

#End Region

#Region " Rule Option methods"
    ''' <summary>
    ''' Loads the rule options.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadRuleOptions() As Boolean
        ' The option object is created only when none exists, so an existing object is refilled in
        ' place.
        If MyRuleOption Is Nothing Then
            m_ruleOption = New RuleCheckInvalidCharactersInDataOption
        End If

        MyRuleOption.EnumRuleID = Common.ERuleID.RuleCheckInvalidCharactersInData
        ' The default is given in stored form, so the conversion below treats it like any value
        ' read back.
        MyRuleOption.InvalidCharacterString = RuleOptionsManager.GetRuleOptionString(MyRuleOption.EnumRuleID, RuleCheckInvalidCharactersInData.EOptionField.InvalidCharacterString, DefaultInvalidCharacters)

        'replace the safe chars with the instant chars after it is read from file.
        MyRuleOption.InvalidCharacterString = MyRuleOption.InvalidCharacterString.Replace(Chr9, vbTab)
        MyRuleOption.InvalidCharacterString = MyRuleOption.InvalidCharacterString.Replace(Chr10, vbLf)
        MyRuleOption.InvalidCharacterString = MyRuleOption.InvalidCharacterString.Replace(Chr13, vbCr)

        MyRuleOption.SpecialWords = RuleOptionsManager.GetRuleOptionString(MyRuleOption.EnumRuleID, RuleCheckInvalidCharactersInData.EOptionField.SpecialWords, "口")
        ' CBool parses the stored text; the default is CStr(False), which is "False".
        MyRuleOption.IsTreatAsFullWord = CBool(RuleOptionsManager.GetRuleOptionString(MyRuleOption.EnumRuleID, RuleCheckInvalidCharactersInData.EOptionField.IsTreatAsFullWord, CStr(False)))
        Return True

    End Function

    ''' <summary>
    ''' Saves the rule options.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function SaveRuleOptions() As Boolean
        ' Returns False and stores nothing when no options are loaded.
        If m_ruleOption IsNot Nothing Then
            ' tmp keeps the live string with its real control characters. Without the restore
            ' below, the in-memory option would keep the stored form after a save.
            Dim tmp As String = MyRuleOption.InvalidCharacterString
            'replace the instant char with the safe chars before it stores in file.
            MyRuleOption.InvalidCharacterString = MyRuleOption.InvalidCharacterString.Replace(vbTab, Chr9)
            MyRuleOption.InvalidCharacterString = MyRuleOption.InvalidCharacterString.Replace(vbLf, Chr10)
            MyRuleOption.InvalidCharacterString = MyRuleOption.InvalidCharacterString.Replace(vbCr, Chr13)

            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleCheckInvalidCharactersInData.EOptionField.InvalidCharacterString, MyRuleOption.InvalidCharacterString)
            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleCheckInvalidCharactersInData.EOptionField.SpecialWords, MyRuleOption.SpecialWords)
            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleCheckInvalidCharactersInData.EOptionField.IsTreatAsFullWord, MyRuleOption.IsTreatAsFullWord)

            MyRuleOption.InvalidCharacterString = tmp

            ' This is built after the restore, so the description shows the live value, for
            ' example "Run this script to report Invalid Characters (...) in the character data".
            ScriptActionDescription = String.Format("Run this script to report {1} ({0}) in the character data", MyRuleOption.InvalidCharacterString, IIf(MyRuleOption.IsTreatAsFullWord, "Special Words", "Invalid Characters"))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Resets the rule options.
    ''' </summary>
    ''' <remarks></remarks>

    Public Overrides Sub ResetRuleOptions()
        ' Writes the defaults to the store and then reloads, so the in-memory option matches the
        ' store. It reads EnumRuleID from MyRuleOption, so options must already be loaded.
        RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleCheckInvalidCharactersInData.EOptionField.InvalidCharacterString, DefaultInvalidCharacters)
        RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleCheckInvalidCharactersInData.EOptionField.SpecialWords, "口")
        RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleCheckInvalidCharactersInData.EOptionField.IsTreatAsFullWord, False)
        LoadRuleOptions()
    End Sub
#End Region

#End Region

End Class
