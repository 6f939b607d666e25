Option Compare Text

Imports CYVETO.SQLAuditor.Business.Schema

Namespace Rules
''' <summary>
''' CYVETO.SQLAuditor.Business.Rules - Rule RuleRowguidColumnHasIndex
''' </summary>
Public Class RuleRowguidColumnHasIndex

  Inherits SQLAuditor.Business.Rules.SQLAuditorRuleBase

  ''' <summary>
  ''' Generate the report.
  ''' </summary>
  Public Overrides Function ReportGenerate() As SQLAuditor.Common.ReportGenerateResult

    ' Goes through every column of every table in the current schema and writes one report row for
    ' each index on a uniqueidentifier column, so a column in two indexes gives two rows and an
    ' unindexed one gives none.
    Dim dbCurrent As SQLSchemaDatabase = SQLServerCurr.Databases.Current
    Dim strSqlInsert, strSummary As String
    For Each table As SQLSchemaTable In dbCurrent.Tables
      For Each column As SQLSchemaColumn In table.Columns
        ' Option Compare Text makes this comparison ignore case, so a datatype stored as
        ' UNIQUEIDENTIFIER also matches.
        If (column.Datatype = "uniqueidentifier") Then
          For Each index As SQLSchemaIndex In column.Indexes
            strSummary = String.Format("Column: [{0}], Index: [{1}]", column.Name, index.Name)
            ' Single quotes are doubled so they stay inside the SQL literals; a table named O'Hara
            ' is written as 'O''Hara'.
            strSqlInsert = "INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID) VALUES (" & table.ID & ",'" & table.Name.Replace("'", "''") & "'," & CategoryID.ToString & ", '" & strSummary.Replace("'", "''") & "','" & strRuleID & "')"
            clsLocalDataHandling.ModifyDataInAccessDB(strSqlInsert, CommandType.Text)
          Next
        End If
      Next
    Next
  End Function

  ''' <summary>
  ''' Generate the SQL Script.
  ''' </summary>
  Public Overrides Function ScriptGenerate() As String
    ' The saved query supplies TableName and ColumnName pairs, which are looked up again in the
    ' current schema so the drop statements come from the live index objects.
    Dim strSQL As String = "SELECT * FROM [qryScriptRuleRowguidColumnHasIndex]"
    Dim cnn As New System.Data.OleDb.OleDbConnection(gstrCnnStrAccessAuditorData)
    Dim objSQLBuilder As SQLScript = Me.GetSQLScirptBuilder
    Dim adpt As New System.Data.OleDb.OleDbDataAdapter(strSQL, cnn)
    Dim dt As New DataTable

    Try

      '' open connection and fill datatable
      cnn.Open()
      adpt.Fill(dt)

      objSQLBuilder.AppendHeader(RuleTitle, Me.ScriptActionDescription, Nothing, True)
      Dim previousTableName As String
      Dim table As SQLSchemaTable
      For Each dr As DataRow In dt.Rows

        table = SQLServerCurr.Databases.Current.Tables(dr("TableName").ToString)
        Dim col As SQLSchemaColumn = table.Columns(dr("ColumnName").ToString)
        Dim tableName As String = col.ObjectName

        ' A table comment is written only when the name differs from the previous row's, so rows
        ' for one table must arrive together to share a heading; previousTableName starts as
        ' Nothing, which compares as an empty string, so the first row gets one.
        If tableName <> previousTableName Then
          objSQLBuilder.AppendComment("Table: " & tableName)
        End If

        'drop index
        For Each idx As SQLSchemaIndex In col.Indexes
          objSQLBuilder.AppendPrintStatement("Drop Index '" & idx.Name & "'")
          objSQLBuilder.Append(idx.Script(SQLScriptType.Drop))
        Next

        previousTableName = tableName
      Next

      objSQLBuilder.AppendFooter()

    Catch Exp As System.Exception
      ' On any failure the error is shown and the script built so far is still returned; the
      ' caption keeps only the first two parts of the product version.
      System.Windows.Forms.MessageBox.Show(Exp.ToString, System.Windows.Forms.Application.ProductName & " " & New System.Version(System.Windows.Forms.Application.ProductVersion).ToString(2), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop)
    Finally
      cnn.Close()
    End Try

    Return objSQLBuilder.ToString
  End Function

  ''' <summary>
  ''' Gets a bool indicating if it is possible to generate a script for this rule.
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
      Return "SQL Script"
    End Get
  End Property

  Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
    Return False
  End Function

  Public Overrides Sub ScriptHasBeenRun()
    ' After the drop script runs, the table schema is flagged stale, so IsRefreshRequired returns
    ' True.
    SQLServerCurr.Databases.Current.Tables.IsSchemaCurrent = False
  End Sub

  Public Overrides Function IsRefreshRequired() As Boolean
    Dim dbCurrent As SQLSchemaDatabase = SQLServerCurr.Databases.Current
    ' A refresh is skipped only when both the database and its table list are current.
    If dbCurrent.IsSchemaCurrent AndAlso dbCurrent.Tables.IsSchemaCurrent Then
      Return False
    End If
    Return True
  End Function

End Class
End Namespace
