Option Compare Text

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.RAD.Data

Partial Public Class RuleColumnConsistentPrimaryKey
    Inherits CYVETO.SQLAuditor.Business.Rules.SQLAuditorRuleBase

    ''' <summary>
    ''' Number of tables reported by the latest ReportGenerate run.
    ''' </summary>
    Private numberOfTablesFound As Integer = 0
    ''' <summary>
    ''' The message formats take the table name as {0}; the first and third take the column name
    ''' that the rule looks for. For table Employee and suffix ID, this one gives "Column
    ''' [EmployeeID] does not exist.".
    ''' </summary>
    Private strFormatNotFound As String = "Column [{0}] does not exist."
    Private strFormatNotFoundInTable As String = "Column [{0}ID] does not exist in Table [{0}]."
    Private strFormatNotPramiryKey As String = "Column [{0}] is not a primary key column."
    Private strFormatNotPramiryKeyInTable As String = "Column [{0}ID] is not a primary key column in Table [{0}]."
    ''' <summary>
    ''' Report ID given to every row this rule inserts.
    ''' </summary>
    Private defaultReportIDString As String = "0"

    Public Sub New()
        linkString = ","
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

#Region " Private members"

#Region " Report methods"

    ''' <summary>
    ''' Checks each table once. First it tests whether a column named after the table plus ID
    ''' exists; then, when IsTreatAsPrimaryKey is set, whether that column is a key. A table gets at
    ''' most one row, carrying the first failing message. When IsTreatAsPrimaryKey is False, the
    ''' second test repeats the first and cannot fail.
    ''' </summary>
    Public Overrides Function ReportGenerate() As ReportGenerateResult
        ' Reset here so that a repeated run does not add to the previous count.
        numberOfTablesFound = 0
        Dim tableNames As viewschemaColumnsDataSet.viewschemaColumnsDataTable = GetResultTable()
        Dim msg As String = String.Empty
        Dim Key As String = String.Empty

        For Each objRow As viewschemaColumnsDataSet.viewschemaColumnsRow In tableNames.Rows

            ' The rows hold one entry per column. Only consecutive rows of the same table are
            ' skipped, so a table is checked once only when its rows come together. Under Option
            ' Compare Text this comparison ignores case.
            If Key = objRow.ObjectName Then Continue For

            Key = objRow.ObjectName

            If Not FindColumn(tableNames, objRow.ObjectName) Then
                msg = String.Format(strFormatNotFound, GetDestPrimaryColumnName(objRow.ObjectName))
                numberOfTablesFound += 1
                InsertReportRow(defaultReportIDString, objRow.ObjectName, msg)
            ElseIf Not FindColumn(tableNames, objRow.ObjectName, MyRuleOption.IsTreatAsPrimaryKey) Then
                msg = String.Format(strFormatNotPramiryKey, GetDestPrimaryColumnName(objRow.ObjectName))
                numberOfTablesFound += 1
                InsertReportRow(defaultReportIDString, objRow.ObjectName, msg)
            End If
        Next
        Return New ReportGenerateResult(numberOfTablesFound)
    End Function

    Public Overrides Function ScriptGenerate() As String
        Return MyBase.ScriptGenerate()
    End Function
   
    ''' <summary>
    ''' Nothing is updated after a script run, and IsRefreshRequired below always reports that no
    ''' refresh is needed.
    ''' </summary>
    Public Overrides Sub ScriptHasBeenRun()

    End Sub
    Public Overrides Function IsRefreshRequired() As Boolean
        Return False
    End Function
#End Region

#Region " Local functions"
    ''' <summary>
    ''' Loads, through clsLocalDataHandling, every column row whose object type is Table into a new
    ''' typed table, ordered by object name so that rows of one table come together.
    ''' </summary>
    Private Function GetResultTable() As viewschemaColumnsDataSet.viewschemaColumnsDataTable
        Dim table As New viewschemaColumnsDataSet.viewschemaColumnsDataTable
        clsLocalDataHandling.GetTableFromAccessDB(table, String.Format("select * from schemaColumns WHERE objecttype='Table' ORDER BY ObjectName"), CommandType.Text)
        Return table
    End Function

    ''' <summary>
    ''' Existence-only check: the same filter without the key condition.
    ''' </summary>
    Private Overloads Function FindColumn(ByVal tbl As DataTable, ByVal tblName As String) As Boolean
        Return FindColumn(tbl, tblName, False)
    End Function

    'Changed to bool value in version 1.1
    Private Overloads Function FindColumn(ByVal tbl As DataTable, ByVal tblName As String, ByVal isFindPrimaryKey As Boolean) As Boolean

        'Changes to name="[TableName]ID" from name like "ID" in version 1.2
        Dim findOption As String = String.Format("ObjectName='{0}' and [Name]='{1}'", tblName.Replace("'", "''"), GetDestPrimaryColumnName(tblName).Replace("'", "''"))
        ' Example: Employee with isFindPrimaryKey set gives ObjectName='Employee' and
        ' [Name]='EmployeeID' and [Key]=True. Any matching row returns True.
        If isFindPrimaryKey Then
            findOption &= " and [Key]=True"
        End If
        Return tbl.Select(findOption).Length > 0
    End Function

    'Created in version 1.2
    Private Function GetDestPrimaryColumnName(ByVal tblName As String) As String
        ' Appends the configured suffix to the table name, so Employee with suffix ID gives EmployeeID.
        Return String.Format("{0}{1}", tblName, IIf(MyRuleOption.IsDefaultSuffix, _defaultVale_primaryKeySuffix, MyRuleOption.OtherSuffix))
    End Function
#End Region

#End Region

#Region " Rule Option methods"

    Public ReadOnly Property MyRuleOption() As RuleColumnConsistentPrimaryKeyOption
        Get

            Return CType(m_ruleOption, RuleColumnConsistentPrimaryKeyOption)
        End Get
    End Property

    ''' <summary>
    ''' Loads the rule options.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function LoadRuleOptions() As Boolean
        ' Always creates a fresh option object, which discards any unsaved in-memory values. Each
        ' field is then filled from the store, with defaults of _defaultVale_primaryKeySuffix and
        ' True for both flags.
        m_ruleOption = New RuleColumnConsistentPrimaryKeyOption
        MyRuleOption.EnumRuleID = EnumRuleId

        MyRuleOption.OtherSuffix = RuleOptionsManager.GetRuleOptionString(MyRuleOption.EnumRuleID, RuleColumnConsistentPrimaryKey.EOptionField.OtherSuffix, _defaultVale_primaryKeySuffix)
        MyRuleOption.IsTreatAsPrimaryKey = CBool(RuleOptionsManager.GetRuleOptionString(MyRuleOption.EnumRuleID, RuleColumnConsistentPrimaryKey.EOptionField.IsTreatAsPrimaryKey, CStr(True)))
        MyRuleOption.IsDefaultSuffix = CBool(RuleOptionsManager.GetRuleOptionString(MyRuleOption.EnumRuleID, RuleColumnConsistentPrimaryKey.EOptionField.IsDefaultSuffix, CStr(True)))

        ' The title is rebuilt so that it reflects the values just loaded.
        SetRuleTitle()

        Return True

    End Function

    ''' <summary>
    ''' Saves the rule options.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function SaveRuleOptions() As Boolean
        ' Returns False and stores nothing when no options are loaded. After storing, it rebuilds
        ' the title from the saved values.
        If m_ruleOption IsNot Nothing Then

            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleColumnConsistentPrimaryKey.EOptionField.OtherSuffix, MyRuleOption.OtherSuffix)
            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleColumnConsistentPrimaryKey.EOptionField.IsTreatAsPrimaryKey, MyRuleOption.IsTreatAsPrimaryKey)
            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, RuleColumnConsistentPrimaryKey.EOptionField.IsDefaultSuffix, MyRuleOption.IsDefaultSuffix)
            
            SetRuleTitle()

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Resets the rule options.
    ''' </summary>
    ''' <remarks></remarks>

    Public Overrides Sub ResetRuleOptions()
        ' Restores the defaults in memory and persists them through SaveRuleOptions. Does nothing
        ' when no options are loaded.
        If m_ruleOption IsNot Nothing Then
            MyRuleOption.OtherSuffix = _defaultVale_primaryKeySuffix
            MyRuleOption.IsTreatAsPrimaryKey = True
            MyRuleOption.IsDefaultSuffix = True
            SaveRuleOptions()
        End If
    End Sub
    Private Sub SetRuleTitle()
        ' Example: OrderIndex 4, IsTreatAsPrimaryKey True, IsDefaultSuffix False and OtherSuffix
        ' "Key" give 4. Column - All tables should have a consistent Primary Key column named
        ' [TableName] + "Key", eg. EmployeeKey. followed by RuleTitleConfigureInToolsSuffix.
        RuleTitle = String.Format("{0}. Column - All tables should have a consistent{1} column named [TableName] + ""{2}"", eg. Employee{2}. {3}", OrderIndex, IIf(MyRuleOption.IsTreatAsPrimaryKey, " Primary Key", String.Empty), IIf(MyRuleOption.IsDefaultSuffix, _defaultVale_primaryKeySuffix, MyRuleOption.OtherSuffix), RuleTitleConfigureInToolsSuffix)
    End Sub
#End Region

End Class
