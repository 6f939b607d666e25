Option Compare Text
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema

Namespace Rules
Partial Public Class RuleObjectNameIsReservedWord
    Inherits SQLAuditorRuleBase

    Public Sub New()


    End Sub


    Public Overrides ReadOnly Property CanGenerateScript() As Boolean
        Get
            'Generating script for this rule is not done because of the compelxity
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property WizardDescription() As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Report data is produced by running one of two saved queries in the local Access database,
    ''' chosen by CheckFutureKeywords. The rows are built there rather than in this code.
    ''' </summary>
    Public Overrides Function ReportGenerate() As Common.ReportGenerateResult

        'prepare report data in "Reports" DB
        If MyRuleOption.CheckFutureKeywords Then
            clsLocalDataHandling.ModifyDataInAccessDB("qryReportRuleObjectNameIsReservedWord", CommandType.StoredProcedure)

        Else
            clsLocalDataHandling.ModifyDataInAccessDB("qryReportRuleObjectNameIsReservedKeyWord", CommandType.StoredProcedure)

        End If
    End Function

    ''' <summary>
    ''' Lists each flagged name from the local query as a PRINT reminder to rename it by hand, with
    ''' sp_depends hints for stored procedures and views; no rename statements are produced. The
    ''' query result must have Name, ParentName, Summary and ObjectType columns. When the query
    ''' returns no rows, the header and footer are skipped.
    ''' </summary>
    Public Overrides Function ScriptGenerate() As String

        ' The wait cursor covers the query and the script building and is restored before
        ' returning.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim myScriptBuilder As SQLScript = Me.GetSQLScirptBuilder
        Dim dt As New DataTable("ObjectNames")
        Dim ret As Integer

        If Me.MyRuleOption.CheckFutureKeywords Then
            ret = clsLocalDataHandling.GetTableFromAccessDB(dt, "qryScriptRuleObjectNameIsReservedWord", CommandType.StoredProcedure)
        Else
            ret = clsLocalDataHandling.GetTableFromAccessDB(dt, "qryScriptRuleObjectNameIsReservedWord", CommandType.StoredProcedure)
        End If

        If ret > 0 Then
            ' WARNING1 and WARNING2 go into the header only when there is at least one row.
            Dim warnings() As String = {Me.WARNING1, Me.WARNING2}
            myScriptBuilder.AppendHeader(Me.RuleTitle, Me.ScriptActionDescription, warnings, True)

            'put place holder for db schama
            Dim dbCYVETO As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current

            'put place holder for view,column,table,sp schema
            Dim objSP As SQLSchemaStoredProcedure = Nothing
            Dim objView As SQLSchemaView = Nothing

            Dim dr As DataRow
            Dim newName As String
            For Each dr In dt.Rows
                Dim strObjectName As String = dr("Name").ToString
                Dim parent As String = dr("ParentName").ToString
                Dim summary As String = dr("Summary").ToString
                newName = strObjectName & "1"
                Dim objType As String = dr("ObjectType").ToString

                'Print comment for easy filtering
                myScriptBuilder.AppendComment(summary)

                ' Option Compare Text makes these Case matches case-insensitive, so "column" also
                ' hits the first branch.
                Select Case objType
                    Case "Column"
                        myScriptBuilder.AppendPrintStatement(String.Format("Rename column [{0}].[{1}] using Enterprise Manager", parent, strObjectName))
                    Case "User-Defined"
                        myScriptBuilder.AppendPrintStatement(String.Format("Rename User-defined function [{0}].[{1}] using Enterprise Manager", parent, strObjectName))
                    Case "Stored"
                        ' System stored procedures get no reminder; only the summary comment above
                        ' is written for them.
                        If Me.IsSystemStoreProcedure(strObjectName) Then
                        Else
                            myScriptBuilder.AppendPrintStatement(String.Format("Rename Stored Procedure [{0}].[{1}] using Enterprise Manager", parent, strObjectName))
                            myScriptBuilder.Append("--" & "EXEC sp_depends '" & strObjectName & "'" & vbNewLine)
                        End If
                    Case "View"
                        myScriptBuilder.AppendPrintStatement(String.Format("Rename View [{0}].[{1}] using Enterprise Manager", parent, strObjectName))
                        myScriptBuilder.Append("--" & "EXEC sp_depends '" & strObjectName & "'" & vbNewLine)
                    Case Else
                        ' Unmatched types print the type name from the row. A row with ObjectType
                        ' "Table", ParentName "dbo" and Name "Order" gives "Rename Table
                        ' [dbo].[Order] using Enterprise Manager".
                        myScriptBuilder.AppendPrintStatement(String.Format("Rename {1} [{2}].[{0}] using Enterprise Manager", strObjectName, objType, parent))
                End Select
            Next
            myScriptBuilder.AppendFooter()
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Return myScriptBuilder.ToString
    End Function

    Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Marks the cached schema stale after the script runs, which makes IsRefreshRequired return
    ''' True.
    ''' </summary>
    Public Overrides Sub ScriptHasBeenRun()
        Dim dbCYVETO As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        dbCYVETO.IsSchemaCurrent = False
    End Sub


    ''' <summary>
    ''' A refresh is needed unless both the database and its table collection report their schema as
    ''' current.
    ''' </summary>
    Public Overrides Function IsRefreshRequired() As Boolean
        Dim dbCYVETO As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        If dbCYVETO.IsSchemaCurrent AndAlso dbCYVETO.Tables.IsSchemaCurrent Then
            Return False
        Else
            Return True
        End If
    End Function

    Public ReadOnly Property MyRuleOption() As RuleObjectNameIsReservedWordOption
        Get
            Return CType(Me.m_ruleOption, RuleObjectNameIsReservedWordOption)
        End Get
    End Property

    ''' <summary>
    ''' Creates the option object only when none exists, so a repeated load keeps the same object.
    ''' Excluded words default to empty and future keywords to checked.
    ''' </summary>
    Public Overrides Function LoadRuleOptions() As Boolean
        If MyRuleOption Is Nothing Then _
            Me.m_ruleOption = New RuleObjectNameIsReservedWordOption
        MyRuleOption.EnumRuleID = EnumRuleId

        'update rule options
        ' Load options from setting/registry
        MyRuleOption.ExcludedreservedWords = RuleOptionsManager.GetRuleOptionString(MyRuleOption.EnumRuleID, EOptionField.ExcludedreservedWords, String.Empty)
        MyRuleOption.CheckFutureKeywords = CBool(RuleOptionsManager.GetRuleOptionString(MyRuleOption.EnumRuleID, EOptionField.CheckFutureKeywords, CStr(True)))

        Me.SetRuleTitleAndDescription()

        Return True
    End Function

    ''' <summary>
    ''' Persists the excluded-word list and the future-keyword flag. Returns False without saving
    ''' when no options exist.
    ''' </summary>
    Public Overrides Function SaveRuleOptions() As Boolean
        If Not m_ruleOption Is Nothing Then
            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, _
                                EOptionField.ExcludedreservedWords, MyRuleOption.ExcludedreservedWords)

            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, _
                                EOptionField.CheckFutureKeywords, MyRuleOption.CheckFutureKeywords)

            Me.SetRuleTitleAndDescription()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Restores the defaults and saves them at once.
    ''' </summary>
    Public Overrides Sub ResetRuleOptions()
        MyRuleOption.ExcludedreservedWords = String.Empty
        MyRuleOption.CheckFutureKeywords = True
        Me.SaveRuleOptions()
    End Sub

    Private Sub SetRuleTitleAndDescription()

    End Sub

End Class
End Namespace
