Option Compare Text

Imports CYVETO.SQLAuditor.RAD.BusinessService

Namespace Rules
''' <summary>
''' CYVETO.SQLAuditor.Business.Rules - Rule RuleRowWontFitOnPage
''' </summary>
Public Class RuleRowWontFitOnPage

  Inherits SQLAuditor.Business.Rules.SQLAuditorRuleBase

    ''' <summary>The most bytes a row of a SQL Server table can hold.</summary>
    Private Const SQLSERVER_MAXROWSIZE As Integer = 8060

  ''' <summary>
  ''' Maps each oversized table's name to its estimated row size as text; ReportGenerate fills it
  ''' and ScriptGenerate reads it. StringDictionary lower-cases its keys, and Add throws if a name
  ''' appears twice ignoring case.
  ''' </summary>
  Private tableCollection As System.Collections.Specialized.StringDictionary

  Public Overrides ReadOnly Property WillConnectSQLServer() As Boolean
    Get
      Return True
    End Get
  End Property


#Region "Reporting"

  ''' <summary>
  ''' Generate the report.
  ''' </summary>
  Public Overrides Function ReportGenerate() As SQLAuditor.Common.ReportGenerateResult
    ' The public entry point always writes report rows; ScriptGenerate calls the overload with
    ' False to rebuild only tableCollection.
    Return ReportGenerate(True)
  End Function

  ''' <summary>
  ''' Estimates a row size for every table listed in the Access schemaTables by querying syscolumns
  ''' and systypes on SQL Server, then records each table over SQLSERVER_MAXROWSIZE in
  ''' tableCollection and, when asked, as a new tblReport row.
  ''' </summary>
  Private Overloads Function ReportGenerate(ByVal willInsertReportRow As Boolean) As SQLAuditor.Common.ReportGenerateResult
    Dim _cnSS As New SqlClient.SqlConnection(WorkingDatabaseSettings.CnnString)
    Dim _cnAC As New OleDb.OleDbConnection(gstrCnnStrAccessAuditorData)
    Dim _cmdAC As New OleDb.OleDbCommand("SELECT [name], [ID] FROM [schemaTables] ORDER BY [name]", _cnAC)
    ' Loads this rule's existing report rows into tbl; AddWithKey brings the key schema the
    ' command builder needs, and the bracket quotes let its insert use column names such as Name.
    Dim _adpAC As New OleDb.OleDbDataAdapter(String.Concat("SELECT * FROM [tblReport] WHERE RuleID='", strRuleID, "'"), _cnAC)
    _adpAC.MissingSchemaAction = MissingSchemaAction.AddWithKey
    Dim _cmdBuilder As New OleDb.OleDbCommandBuilder(_adpAC)
    _cmdBuilder.QuotePrefix = "["
    _cmdBuilder.QuoteSuffix = "]"
    Dim _cmdSS As SqlClient.SqlCommand
    Dim _rdrAC As OleDb.OleDbDataReader
    Dim tbl As New System.Data.DataTable("tblReport")
    Dim intBitCount, intVariableDataCount As Integer
    Dim intColCount As Integer
    Dim intNumBitColumns As Integer
    Dim intNullBItmapSize As Integer
    Dim intTotalDataSize As Integer
    Dim intMaxVarSize As Integer
    Dim intVariableDatSize As Integer
    Dim intFixedDatSize As Integer
    Dim strId, strMessage, strSql, strTableName As String
    Dim rowReport As System.Data.DataRow

    ' setup the results
    If tableCollection Is Nothing Then
      ' use the case insensitve constructor to ensure 
      ' method lookup are done using a non case sensitve compare
      tableCollection = New System.Collections.Specialized.StringDictionary()
    Else
      ' if this rule is called during the script generation phase
      ' then clear previous results from ReportGenerate() 
      tableCollection.Clear()
    End If

    Try
      _cnSS.Open()
      _cnAC.Open()

      _adpAC.Fill(tbl)

      _rdrAC = _cmdAC.ExecuteReader

      While (_rdrAC.Read)
        strTableName = _rdrAC("name").ToString
        strId = _rdrAC("ID").ToString

        strSql = String.Format("SELECT count(*) FROM syscolumns WHERE id = {0}", strId)
        _cmdSS = New SqlClient.SqlCommand(strSql, _cnSS)
        ' The total column count is used only for the null bitmap size.
        intColCount = Convert.ToInt32(_cmdSS.ExecuteScalar)

        ' Grab the count of all fixed length columns that are not bit columns
        strSql = String.Format("SELECT count(*) FROM syscolumns INNER JOIN systypes ON syscolumns.xusertype = systypes.xusertype " & _
                                "WHERE id = {0} AND systypes.variable = 0 AND systypes.name <> 'bit'", strId)
        _cmdSS = New SqlClient.SqlCommand(strSql, _cnSS)
        ' intNumBitColumns holds the count of fixed-length columns that are not bit. The sum below
        ' runs only when this is non-zero, since SUM over no rows yields NULL and Convert.ToInt32
        ' cannot convert DBNull.
        intNumBitColumns = Convert.ToInt32(_cmdSS.ExecuteScalar)

        ' If we don't have any non-variable columns there is no size!!
        If intNumBitColumns = 0 Then
          ' No fixed length columns
          intFixedDatSize = 0
        Else

          ' Grab the total size of all fixed columns
          strSql = String.Format("SELECT sum(syscolumns.length) FROM syscolumns INNER JOIN systypes ON syscolumns.xusertype = systypes.xusertype " & _
                                  "WHERE id = {0} AND systypes.variable = 0 AND systypes.name <> 'bit'", strId)
          _cmdSS = New SqlClient.SqlCommand(strSql, _cnSS)
          intFixedDatSize = Convert.ToInt32(_cmdSS.ExecuteScalar)
        End If

        ' Grab the count of all bit columns
        strSql = String.Format("SELECT count(*) FROM syscolumns INNER JOIN systypes ON syscolumns.xusertype = systypes.xusertype " & _
                                "WHERE id = {0} AND systypes.name = 'bit'", strId)
        _cmdSS = New SqlClient.SqlCommand(strSql, _cnSS)
        intBitCount = Convert.ToInt32(_cmdSS.ExecuteScalar)

        If intBitCount = 0 Then
          ' No bit columns
          intTotalDataSize = 0
        Else
          ' Add up the bit columns
          intTotalDataSize = Convert.ToInt32(Math.Ceiling(intBitCount / 8))

          ' Add the bit total size to the fixed total datasize
          intFixedDatSize = intFixedDatSize + intTotalDataSize
        End If

        ' Grab the count of all variable columns
        strSql = String.Format("SELECT count(*) FROM syscolumns INNER JOIN systypes ON syscolumns.xusertype = systypes.xusertype " & _
                                "WHERE id = {0} AND systypes.variable = 1", strId)
        _cmdSS = New SqlClient.SqlCommand(strSql, _cnSS)
        intVariableDataCount = Convert.ToInt32(_cmdSS.ExecuteScalar)

        If intVariableDataCount = 0 Then
          ' No variable length columns
          intMaxVarSize = 0
        Else
          strSql = String.Format("SELECT sum(syscolumns.length) FROM syscolumns INNER JOIN systypes ON syscolumns.xusertype = systypes.xusertype " & _
                                  "WHERE id = {0} AND systypes.variable = 1", strId)
          _cmdSS = New SqlClient.SqlCommand(strSql, _cnSS)
          ' syscolumns.length is each variable column's declared maximum, so this sum is the worst
          ' case, not the actual data.
          intMaxVarSize = Convert.ToInt32(_cmdSS.ExecuteScalar)
        End If

        If intFixedDatSize = 0 Then
          ' no fixed length data
          intNullBItmapSize = 0
        Else
          ' Computed only when fixed-length data exists; 3 columns give Ceiling(10 / 8) = 2 bytes,
          ' 9 give Ceiling(16 / 8) = 2 and 10 give 3.
          intNullBItmapSize = Convert.ToInt32(Math.Ceiling((intColCount + 7) / 8))
        End If

        If intVariableDataCount = 0 Then
          ' no variable length data
          intVariableDatSize = 0
          ' intTotalDataSize is reused here: its bit-byte value was already added into
          ' intFixedDatSize, so overwriting it with the variable part loses nothing.
          intTotalDataSize = 0
        Else
          ' Variable_Data_Size = 2 + (Num_Variable_Cols x 2) + Max_Var_Size
          intVariableDatSize = intVariableDataCount * 2
          intTotalDataSize = 2 + intVariableDatSize + intMaxVarSize
        End If
        ' intVariableDatSize now holds the whole row estimate. Example: an int, a bit and a
        ' varchar(50) give fixed 4 + 1 = 5, null bitmap 2 and variable 2 + 2 + 50 = 54, so 14 + 5
        ' + 2 + 2 + 54 + 2 = 79 bytes.
        intVariableDatSize = 14 + intFixedDatSize + 2 + intNullBItmapSize + intTotalDataSize + 2

        If intVariableDatSize > SQLSERVER_MAXROWSIZE Then

          ' build the message
          rowReport = tbl.NewRow
          strMessage = String.Format("Table has a row size of {0} bytes when the maximum is {1}", intVariableDatSize, SQLSERVER_MAXROWSIZE)

          ' With willInsertReportRow False the row is built but never added, so only
          ' tableCollection is filled.
          If willInsertReportRow Then
            With rowReport
              .BeginEdit()
              .Item("Name") = strTableName
              .Item("CategoryID") = CategoryID
              .Item("Summary") = strMessage
              .Item("RuleID") = strRuleID
              .EndEdit()
            End With
            tbl.Rows.Add(rowReport)
          End If

          ' The size is stored as text because StringDictionary holds only strings; ScriptGenerate
          ' prints it as it is.
          tableCollection.Add(strTableName, intVariableDatSize.ToString)
        End If
      End While

      _rdrAC.Close()

      If willInsertReportRow Then
        ' Update sends only the rows added in this call; rows loaded by Fill are unchanged and are
        ' not inserted again.
        _adpAC.InsertCommand = _cmdBuilder.GetInsertCommand
        _adpAC.Update(tbl)
      End If

    Finally
      If willInsertReportRow Then
        _cnAC.Close()
      End If

      _cnSS.Close()
    End Try

  End Function


  Public Overrides Function ScriptGenerate() As String
    ' Builds a script of print statements only: the row size formula, then for each table in
    ' tableCollection its size and a column listing taken from schemaColumns.
    Dim objSQLScript As SQLScript = GetSQLScirptBuilder

    objSQLScript.AppendHeader(RuleTitle, ScriptActionDescription, Nothing, True)

    objSQLScript.AppendPrintStatement("Row_Size = Fixed_Data_Size + Variable_Data_Size + Null_Bitmap + 4", 0)
    objSQLScript.AppendPrintStatement("  - Num_Cols = total number of columns (fixed-length and variable-length)", 0)
    objSQLScript.AppendPrintStatement("  - Fixed_Data_Size = total byte size of all fixed-length columns", 0)
    objSQLScript.AppendPrintStatement("  - Num_Variable_Cols = number of variable-length columns", 0)
    objSQLScript.AppendPrintStatement("  - Max_Var_Size = maximum byte size of all variable-length columns", 0)
    objSQLScript.AppendPrintStatement("  - Null_Bitmap = 2 + ((Num_Cols + 7) / 8)", 0)
    objSQLScript.AppendPrintStatement("  - Variable_Data_Size = 2 + (Num_Variable_Cols x 2) + Max_Var_Size", 0)
    objSQLScript.AppendNewLine(2)

    'schemaTables
    Dim ds As New CYVETO.SQLAuditor.RAD.Data.schemaColumnsDataSet
    Dim schemaColumnsSvc As New CYVETO.SQLAuditor.RAD.BusinessService.schemaColumnsService
    CType(schemaColumnsSvc, CYVETO.SQLAuditor.RAD.BusinessService.Base.schemaColumnsServiceBase).GetAll(ds)
    ' tableCollection hands back its keys lower-cased, so the table filter must ignore case to
    ' match the stored names.
    ds.CaseSensitive = False
    ds.schemaColumns.CaseSensitive = False

    ' The left-aligned widths 24 + 14 + 12 + 10 add up to 60, matching underlineLength, so the
    ' dashes span the header exactly; longer values push later columns right.
    Dim fmt As String = "{0,-24}{1,-14}{2,-12}{3,-10}"
    Dim underlineLength As Integer = 60

    ' generate the report, as it contains logic to detect which columns
    ' are in violation in this table
    If tableCollection Is Nothing Then
      ' tableCollection is Nothing only when no report has run on this instance; otherwise the
      ' last ReportGenerate results are reused as they stand.
      ReportGenerate(False)
    End If

    Dim intTableCount As Integer = 0
    For Each tableName As String In tableCollection.Keys
      objSQLScript.AppendPrintStatement(String.Format("Table [{0}] has a row size of {1} bytes when the maximum is {2}", _
        tableName, _
        tableCollection(tableName), _
        SQLSERVER_MAXROWSIZE), 0)

      ' Add values for Where words
      tableName = tableName.Replace("'", "''")
      ' The filter compares the table-name column with the quoted name; the quote doubling above
      ' keeps names such as O'Hara valid in the DataTable expression.
      Dim sqlWhere As String = String.Format("{0}='{1}'", CYVETO.SQLAuditor.RAD.DatabaseSchema.schemaColumnsTable.ObjectName.ToString, tableName)

      ' Select from the DataSet
      ' DataSet.Select(filterExpression, sort) improves performance
      Dim drTables As SQLAuditor.RAD.Data.schemaColumnsDataSet.schemaColumnsRow()

      drTables = CType(ds.schemaColumns.Select(sqlWhere, String.Empty), SQLAuditor.RAD.Data.schemaColumnsDataSet.schemaColumnsRow())
      ' A table with no matching column rows still gets its size line but no listing.
      If drTables.Length > 0 Then
        objSQLScript.AppendPrintStatement(String.Format(fmt _
                  , "Column Name" _
                  , "Data Type" _
                  , "Data Length" _
                  , "Is Primary"), 0)

        objSQLScript.AppendPrintStatement(String.Format("{0}", New String("-"c, underlineLength)), 0)

        For Each dr As CYVETO.SQLAuditor.RAD.Data.schemaColumnsDataSet.schemaColumnsRow In drTables
          ' add the script
          objSQLScript.AppendPrintStatement(String.Format(fmt _
                    , dr.Name.Replace("'", "''") _
                    , dr.Datatype _
                    , dr.Length _
                    , dr.Key), 0)

        Next dr
      End If

      intTableCount += 1
    Next tableName

    objSQLScript.AppendPrintStatement(String.Format("{0}", New String("-"c, underlineLength)), 0)

    ' IIf adds the plural only above one: 1 gives Total 1 Table, 2 gives Total 2 Tables, and 0
    ' gives Total 0 Table.
    objSQLScript.AppendPrintStatement(String.Format("Total {0} Table{1}", intTableCount, IIf(intTableCount > 1, "s", String.Empty)))

    ' Add footer information.
    objSQLScript.AppendFooter()

    Return objSQLScript.ToString
  End Function

  Public Overrides ReadOnly Property CanGenerateScript() As Boolean
    Get
      Return False
    End Get
  End Property

#End Region

  Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property WizardDescription() As System.String
    Get
      Return String.Empty
    End Get
  End Property

  Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
    Return False
  End Function

  Public Overrides Sub ScriptHasBeenRun()
    ' After a script runs, the table schema is flagged stale, so IsRefreshRequired returns True.
    SQLServerCurr.Databases.Current.Tables.IsSchemaCurrent = False
  End Sub

  Public Overrides Function IsRefreshRequired() As Boolean
    Dim dbCurrent As Schema.SQLSchemaDatabase = SQLServerCurr.Databases.Current
    ' A refresh is skipped only when both the database and its table list are current.
    If dbCurrent.IsSchemaCurrent AndAlso dbCurrent.Tables.IsSchemaCurrent Then
      Return False
    End If
    Return True
  End Function

End Class
End Namespace
