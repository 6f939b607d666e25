Option Compare Text

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema

Imports CYVETO.SQLAuditor.Business.Schema.SQLScript
Imports CYVETO.SQLAuditor.RAD.BusinessService
Imports CYVETO.SQLAuditor.RAD.BusinessService.Base
Imports CYVETO.SQLAuditor.RAD.Data
Namespace Rules

Partial Public Class RuleDbCollationVsUserDefinedCollation
    Inherits SQLAuditorRuleBase

    ''' <summary>
    ''' Shared warning that ScriptGenerate passes to AppendHeader. It states that the generated
    ''' script cannot change the collation, and that on SQL 2000 the database must be rebuilt
    ''' instead.
    ''' </summary>
    Shared WARNING1 As String = "** Script cannot be generated for this rule." + _
    Environment.NewLine() + "** The database must be rebuilt to change the collation for SQL 2000" + _
     Environment.NewLine() + "** see the CYVETO Knowledge Base for more information " + _
    Environment.NewLine() + "** http://www.kb-vendor.example/kb/KB.aspx?KBID=Q711843"
    ''' <summary>
    ''' Counts collation mismatches and writes one report row per mismatch, always at report level 0
    ''' under a database name. Configuration.IsCheckAllDatabaseCollation picks the branch. One
    ''' branch checks every database of the current server from the typed data set. The other checks
    ''' only the current database and, optionally, its columns. That column branch reads
    ''' MyRuleOption, so LoadRuleOptions must have run first.
    ''' </summary>
    Public Overrides Function ReportGenerate() As ReportGenerateResult

        Dim string_ServerName As String = basCYVETOGeneral.SQLServerCurr.ServerName
        ' Input
        Dim string_DatabaseCollation As String = Configuration.DatabaseCollation

        ' Database rows and column rows both add to this one total, which becomes the rule's error
        ' count.
        Dim number_RuleErrorCountTotal As Integer = 0 'Current number of errors
        If Configuration.IsCheckAllDatabaseCollation Then
            'Use data access layer instead of Iteration
            'Description: There are two ways to get database list, 1. SQLServerSchema.Databases 2. Local Access DB from data access layer
            'Reason: Each has different issues, SQLServerSchema.Databases is slow when iteration
            Dim dt As New DataTable
            clsLocalDataHandling.GetTableFromAccessDB(dt, String.Format("select * from gp_schemaDatabases_SelectAll where databaseServer='{0}'", Replace(string_ServerName, "'", "''")), CommandType.Text)

            Dim db As New RAD.Data.schemaDatabasesDataSet
            Dim ds As New RAD.BusinessService.schemaDatabasesService
            ' GetAll takes no server argument, so the loop below must filter rows on
            ' DatabaseServer itself.
            ds.GetAll(db)

            For Each dbRow As RAD.Data.schemaDatabasesDataSet.schemaDatabasesRow In db.schemaDatabases.Rows
                ' Not applies to the equality before And, so a row counts only when its collation
                ' differs and it belongs to the current server. Both operands of And are always
                ' evaluated. The test ignores case: 'latin1_general_ci_as' against
                ' 'Latin1_General_CI_AS' is not reported.
                If Not dbRow.Collation.ToLower() = string_DatabaseCollation.ToLower() And dbRow.DatabaseServer = string_ServerName Then
                    'only insert Report at Database level
                    Dim string_Description As String = String.Format("Database [{0}] collation '{1}' is different from collation '{2}' defined in Tools > Options", dbRow.DatabaseName, dbRow.Collation, string_DatabaseCollation)
                    InsertReportRow(0, dbRow.DatabaseName, string_Description)
                    number_RuleErrorCountTotal += 1
                End If
            Next
        Else
            'Only checks current db
            Dim objDBCurrent As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
            ' Under Option Compare Text, <> also ignores case, which matches the ToLower test of
            ' the all-databases branch. The ServerName test keeps a database that is current on
            ' another server out of the report.
            If objDBCurrent.Collation <> string_DatabaseCollation And objDBCurrent.ServerName = string_ServerName Then
                'only insert Report at Database level
                Dim string_Description As String = String.Format("Database collation [{0}] is different from collation [{1}] defined in Tools > Options", objDBCurrent.Collation, string_DatabaseCollation)
                InsertReportRow(0, objDBCurrent.Name, string_Description)
                number_RuleErrorCountTotal += 1
            End If
            ' Columns are examined only in this single-database branch; in all-databases mode no
            ' column is ever checked.
            If MyRuleOption.CheckColumnCollation Then
                For Each tbl As SQLSchemaTable In objDBCurrent.Tables
                    For Each col As SQLSchemaColumn In tbl.Columns
                        ' Columns whose collation is empty are skipped. Example: a database with a
                        ' different collation plus three differing columns gives a total of 4.
                        If col.Collation <> String.Empty AndAlso col.Collation <> string_DatabaseCollation Then
                            Dim string_ColumnDescription As String = String.Format("[{2}].[{3}] collation [{0}] is different from collation [{1}] defined in Tools > Options", col.Collation, string_DatabaseCollation, tbl.Name, col.Name)
                            ' only insert Report at Database level. (Report Level 0)
                            InsertReportRow(0, objDBCurrent.Name, string_ColumnDescription)
                            number_RuleErrorCountTotal += 1
                        End If
                    Next
                Next
            End If
        End If
        Return New ReportGenerateResult(number_RuleErrorCountTotal)
    End Function

  
    ''' <summary>
    ''' Builds a script made only of PRINT statements. It walks the same branches and conditions as
    ''' ReportGenerate and prints each mismatch description, and it never alters a collation. The
    ''' conditions here must stay in step with ReportGenerate, or the script and the report will
    ''' list different objects.
    ''' </summary>
    Public Overrides Function ScriptGenerate() As String
        Dim warningMessage As String() = {WARNING1}
      

        Dim sb_Script As SQLScript = GetSQLScirptBuilder()
        sb_Script.AppendHeader(RuleTitle, ScriptActionDescription, warningMessage, True)

        Dim string_ServerName As String = basCYVETOGeneral.SQLServerCurr.ServerName
        Dim string_Collation As String = Configuration.DatabaseCollation
        Dim number_RuleErrorCountTotal As Integer = 0

        If Configuration.IsCheckAllDatabaseCollation Then
            'Use data access layer instead of Iteration
            'Description: There are two ways to get database list, 1. SQLServerSchema.Databases 2. Local Access DB from data access layer
            'Reason: Each has different issues, SQLServerSchema.Databases is slow when iteration

            Dim dt As New DataTable
            clsLocalDataHandling.GetTableFromAccessDB(dt, String.Format("select * from gp_schemaDatabases_SelectAll where databaseServer='{0}'", Replace(string_ServerName, "'", "''")), CommandType.Text)

            Dim db As New RAD.Data.schemaDatabasesDataSet
            Dim ds As New RAD.BusinessService.schemaDatabasesService
            ds.GetAll(db)

            For Each dbRow As RAD.Data.schemaDatabasesDataSet.schemaDatabasesRow In db.schemaDatabases.Rows
                ' Same case-insensitive, current-server filter as in ReportGenerate.
                If Not dbRow.Collation.ToLower() = string_Collation.ToLower() And dbRow.DatabaseServer = string_ServerName Then
                    Dim string_Description As String = String.Format("Database [{0}] collation '{1}' is different from collation '{2}' defined in Tools > Options", dbRow.DatabaseName, dbRow.Collation, string_Collation)
                    sb_Script.AppendPrintStatement(string_Description)
                End If
            Next
        Else
            Dim dbCurrent As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
            If dbCurrent.Collation <> string_Collation And dbCurrent.ServerName = string_ServerName Then
                Dim string_Description As String = String.Format("Current database collation [{0}] is different from collation [{1}] defined in Tools > Options", dbCurrent.Collation, string_Collation)
                sb_Script.AppendPrintStatement(string_Description)
            End If
            ' As in the report, column checks happen only for the current database, and columns
            ' with an empty collation are skipped.
            If MyRuleOption.CheckColumnCollation Then
                For Each tbl As SQLSchemaTable In dbCurrent.Tables
                    For Each col As SQLSchemaColumn In tbl.Columns
                        If col.Collation <> String.Empty AndAlso col.Collation <> string_Collation Then
                            Dim string_ColumnDescription As String = String.Format("[{2}].[{3}] collation [{0}] is different from collation [{1}] defined in Tools > Options", col.Collation, string_Collation, tbl.Name, col.Name)
                            sb_Script.AppendPrintStatement(string_ColumnDescription)
                        End If
                    Next
                Next
            End If
        End If
        Return sb_Script.ToString()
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

    ''' <summary>
    ''' The body is empty, so the function returns False, the default value for Boolean.
    ''' </summary>
    Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean

    End Function

    ''' <summary>
    ''' Marks the server's database collection as stale, so that cached collation data is not reused
    ''' after the script has run.
    ''' </summary>
    Public Overrides Sub ScriptHasBeenRun()

        basCYVETOGeneral.SQLServerCurr.Databases.IsSchemaCurrent = False
    End Sub

    ''' <summary>
    ''' A refresh is needed unless the server, the current database and its table collection are all
    ''' flagged current; any single stale flag returns True.
    ''' </summary>
    Public Overrides Function IsRefreshRequired() As Boolean
        Dim dbCurrent As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current

        If basCYVETOGeneral.SQLServerCurr.IsSchemaCurrent AndAlso dbCurrent.IsSchemaCurrent AndAlso dbCurrent.Tables.IsSchemaCurrent Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Typed view of m_ruleOption. It is Nothing until LoadRuleOptions creates the option object,
    ''' and the cast fails if another option type is stored there.
    ''' </summary>
    Public ReadOnly Property MyRuleOption() As RuleDbCollationVsUserDefinedCollationOption
        Get
            Return CType(m_ruleOption, RuleDbCollationVsUserDefinedCollationOption)
        End Get
    End Property

    ''' <summary>
    ''' Creates and fills the option object; it must run before anything reads MyRuleOption.
    ''' CheckColumnCollation is read as a string with True as the default, then converted by CType,
    ''' which throws InvalidCastException on text that does not parse as a Boolean.
    ''' IsCheckAllDatabase is copied from Configuration rather than read from the stored rule
    ''' options.
    ''' </summary>
    Public Overrides Function LoadRuleOptions() As Boolean
        'Create an intance to SQLRuleOption derived class
        m_ruleOption = New RuleDbCollationVsUserDefinedCollationOption
        MyRuleOption.EnumRuleID = ERuleID.RuleDbCollationVsUserDefinedCollation
        Me.MyRuleOption.CheckColumnCollation = CType(RuleOptionsManager.GetRuleOptionString(MyRuleOption.EnumRuleID, RuleDbCollationVsUserDefinedCollation.EOptionField.CheckColumnCollation, True), Boolean)
        Me.MyRuleOption.IsCheckAllDatabase = Configuration.IsCheckAllDatabaseCollation
        Return True
    End Function

    ''' <summary>
    ''' Only CheckColumnCollation is persisted. Returns False when LoadRuleOptions has not yet
    ''' created the option object.
    ''' </summary>
    Public Overrides Function SaveRuleOptions() As Boolean
        If Not m_ruleOption Is Nothing Then
            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleDbCollationVsUserDefinedCollation.EOptionField.CheckColumnCollation, MyRuleOption.CheckColumnCollation)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Writes defaults into the existing option object: column checking on, single-database mode,
    ''' and the US default collation from Configuration.
    ''' </summary>
    Public Overrides Sub ResetRuleOptions()
        Me.MyRuleOption.CheckColumnCollation = True
        Me.MyRuleOption.IsCheckAllDatabase = False
        Me.MyRuleOption.UserDefinedCollation = Configuration.DatabaseCollationUSADefaultValue
    End Sub

End Class
End Namespace
