Option Compare Text

Namespace Rules
''' <summary>
''' CYVETO.SQLAuditor.Business.Rules - Rule RuleTableLongName
''' </summary>
Public Class RuleTableLongName

  Inherits SQLAuditor.Business.Rules.SQLAuditorRuleBase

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
    Return ReportGenerate(True)
  End Function
  ''' <summary>
  ''' Loads every row of schemaTables through the service and reports each table whose name is
  ''' longer than 24 characters, so a 25-character name is reported and a 24-character one is not.
  ''' </summary>
  Public Overloads Function ReportGenerate(ByVal willInsertReportRow As Boolean) As SQLAuditor.Common.ReportGenerateResult
    Dim strMessage As String

    Dim schemaTablesSvc As New CYVETO.SQLAuditor.RAD.BusinessService.schemaTablesService
    Dim ds As New CYVETO.SQLAuditor.RAD.Data.schemaTablesDataSet
    CType(schemaTablesSvc, CYVETO.SQLAuditor.RAD.BusinessService.Base.schemaTablesServiceBase).GetAll(ds)

    For Each dr As CYVETO.SQLAuditor.RAD.Data.schemaTablesDataSet.schemaTablesRow In ds.schemaTables.Rows

      If dr.Name.Length > 24 Then

        'build the message
        strMessage = String.Format("{0}/{1}/{2}/{3}", dr.Owner, dr.CreateDate.ToString("dd-MM-yyyy HH:mm:ss"), dr.DataSpaceUsed, dr.Rows)
        InsertReportRow(CStr(dr.ID), dr.Name, strMessage, dr.Owner, dr.Name)
      End If
    Next

  End Function

  ''' <summary>
  ''' Generate the SQL Script.
  ''' </summary>
  Public Overrides Function ScriptGenerate() As String
    ' The caption names the slash-separated fields of each report summary, in the order
    ' ReportGenerate writes them.
    Return ScriptGenerate("Owner/Create Date/Data Space(K)/Rows")
  End Function

#End Region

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
      Return ""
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
