Option Compare Text

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.RAD.Data
Imports CYVETO.SQLAuditor.RAD.DatabaseSchema

Partial Public Class RuleColumnPrimaryKeyAsRowGuid
    Inherits Rules.SQLAuditorRuleBase

#Region " Private memebers"
    ''' <summary>
    ''' Report ID given to every row this rule inserts.
    ''' </summary>
    Dim defaultReportIDString As String = "0"
#End Region

#Region " Public members"
    Public Sub New()

    End Sub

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
#End Region

#Region " Private members"
#Region " Report methods"

    ''' <summary>
    ''' Reports each table that has no key column of the chosen type. Int mode needs a key column
    ''' typed int or bigint; RowGUID mode needs a key column flagged Is_RowGUID. One matching key
    ''' column is enough, so a composite key passes if any part matches, while a table with no key
    ''' column always fails.
    ''' </summary>
    Public Overrides Function ReportGenerate() As ReportGenerateResult
        Dim tableNames As viewschemaColumnsDataSet.viewschemaColumnsDataTable = GetResultTable()
        Dim failMsg As String = String.Empty
        Dim Key As String = String.Empty
        Dim cntTable As Integer = 0

        ' The message is fixed for the whole run. Int gives "No primary key column is a Int or
        ' BigInt"; any other setting ends in RowGuid.
        failMsg = String.Format("No primary key column is a {0}", IIf(MyRuleOption.ShouldBeDataType = RulePrimaryKeyColumnsOption.EPrimaryColumnDataType.Int, "Int or BigInt", "RowGuid"))
        For Each objRow As viewschemaColumnsDataSet.viewschemaColumnsRow In tableNames.Rows
            ' Rows arrive sorted by ObjectName, so skipping rows that repeat the last table name
            ' visits each table once. Under Option Compare Text the comparison ignores case.
            If Key = objRow.ObjectName Then Continue For
            Key = objRow.ObjectName
            If Not FindColumn(tableNames, objRow.ObjectName, MyRuleOption.ShouldBeDataType) Then
                InsertReportRow(defaultReportIDString, objRow.ObjectName, failMsg)
                cntTable += 1
            End If
        Next

        ' Example: three failing tables give ReportGenerateResult(3, "Total 3 tables violate this
        ' rule."). With no failures, the single-argument result with 0 is returned.
        If cntTable > 0 Then
            Return New ReportGenerateResult(cntTable, String.Format("Total {0} tables violate this rule.", cntTable))
        Else
            Return New ReportGenerateResult(0)
        End If

    End Function

    Public Overrides Function ScriptGenerate() As String
        Return MyBase.ScriptGenerate()
    End Function

    Public Overrides Sub ScriptHasBeenRun()

    End Sub
    Public Overrides Function IsRefreshRequired() As Boolean
        Return False
    End Function
#End Region

#Region " Local functions"

    ''' <summary>
    ''' The ORDER BY keeps each table's rows together, which the duplicate skip in ReportGenerate
    ''' depends on. The name of the filter column comes from viewschemaColumnsTable.ObjectType.
    ''' </summary>
    Private Function GetResultTable() As viewschemaColumnsDataSet.viewschemaColumnsDataTable
        Dim table As New viewschemaColumnsDataSet.viewschemaColumnsDataTable
        clsLocalDataHandling.GetTableFromAccessDB(table, String.Format("select * from schemaColumns WHERE {0}='Table' Order by [ObjectName]", viewschemaColumnsTable.ObjectType.ToString()), CommandType.Text)
        Return table
    End Function

    Private Function FindColumn(ByVal table As DataTable, ByVal tblName As String, ByVal findOption As RulePrimaryKeyColumnsOption.EPrimaryColumnDataType) As Boolean
        Dim findStr As String = String.Empty
        tblName = tblName.Replace("'", "''")
        ' Any value other than RowGUID takes the Int branch. In that branch a key column of type
        ' smallint, for example, does not match, so its table fails.
        If findOption = RulePrimaryKeyColumnsOption.EPrimaryColumnDataType.RowGUID Then
            findStr = String.Format("ObjectName='{0}' and [Key]=True and [Is_RowGUID]=True", tblName)
        Else
            findStr = String.Format("ObjectName='{0}' and [Key]=True and ([DataType]='int' or [DataType]='bigint')", tblName)
        End If

        Return table.Select(findStr).Length > 0
    End Function


#End Region

#End Region

#Region " Rule Option methods"

    ''' <summary>
    ''' Typed view of the base m_ruleOption; it is Nothing until LoadRuleOptions has created the
    ''' object.
    ''' </summary>
    Public ReadOnly Property MyRuleOption() As RulePrimaryKeyColumnsOption
        Get

            Return CType(m_ruleOption, RulePrimaryKeyColumnsOption)
        End Get
    End Property

    ''' <summary>
    ''' Loads the rule options.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadRuleOptions() As Boolean
        If MyRuleOption Is Nothing Then
            m_ruleOption = New RulePrimaryKeyColumnsOption
        End If
        MyRuleOption.EnumRuleID = EnumRuleId

        ' The stored text defaults to "Int", the same enum name that SaveRuleOptions writes.
        Dim ruleValueShouldBeDataType As String = RuleOptionsManager.GetRuleOptionString(MyRuleOption.EnumRuleID, RuleColumnPrimaryKeyAsRowGuid.EOptionField.ShouldBeDataType, RulePrimaryKeyColumnsOption.EPrimaryColumnDataType.Int.ToString())
        Try
            ' Parsing ignores case, so "rowguid" is read as RowGUID. Any text that fails to parse
            ' falls back to Int instead of throwing.
            MyRuleOption.ShouldBeDataType = CType([Enum].Parse(GetType(RulePrimaryKeyColumnsOption.EPrimaryColumnDataType), ruleValueShouldBeDataType, True), RulePrimaryKeyColumnsOption.EPrimaryColumnDataType)
        Catch
            MyRuleOption.ShouldBeDataType = RulePrimaryKeyColumnsOption.EPrimaryColumnDataType.Int
        End Try
        ' The title is rebuilt from the value just loaded.
        SetRuleTitleAndDescription()

        Return True

    End Function

    ''' <summary>
    ''' Saves the rule options.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function SaveRuleOptions() As Boolean
        ' Stores the enum name as text, which LoadRuleOptions parses back. Returns False when no
        ' options are loaded.
        If m_ruleOption IsNot Nothing Then

            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleColumnPrimaryKeyAsRowGuid.EOptionField.ShouldBeDataType, MyRuleOption.ShouldBeDataType.ToString())
            SetRuleTitleAndDescription()
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Resets the rule options.
    ''' </summary>
    ''' <remarks></remarks>

    Public Overrides Sub ResetRuleOptions()

        ' Writes "Int" to the store and reloads, so the in-memory option follows the store. It
        ' reads EnumRuleID from MyRuleOption, so options must already be loaded.
        RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleColumnPrimaryKeyAsRowGuid.EOptionField.ShouldBeDataType, RulePrimaryKeyColumnsOption.EPrimaryColumnDataType.Int.ToString())
        LoadRuleOptions()
    End Sub

    Private Sub SetRuleTitleAndDescription() 
        ' Example: OrderIndex 7 in RowGUID mode gives "7. Columns - Consistency for Primary Key -
        ' check they are RowGuid  (configured in Tools>Options)". There are two spaces before the
        ' bracket because this text starts with one.
        Dim doneInToolsOptions As String = " (configured in Tools>Options)"
        If MyRuleOption.ShouldBeDataType = RulePrimaryKeyColumnsOption.EPrimaryColumnDataType.RowGUID Then
            RuleTitle = String.Format("{0}. Columns - Consistency for Primary Key - check they are RowGuid {1}", OrderIndex, doneInToolsOptions)
        Else
            RuleTitle = String.Format("{0}. Columns - Consistency for Primary Key - check they are Int or Big Int (recommended) {1}", OrderIndex, doneInToolsOptions)
        End If
    End Sub


#End Region

End Class
