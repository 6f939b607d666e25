Option Compare Text
Option Strict On
Option Explicit On 

Imports CYVETO.Framework.ExceptionManagement
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.RAD.BusinessService
Imports CYVETO.SQLAuditor.RAD.Common
Imports CYVETO.SQLAuditor.RAD.Data
Imports CYVETO.SQLAuditor.Common.Configuration
Imports Microsoft.VisualBasic
Imports CYVETO.Framework.UsageLogging

Namespace Rules
''' <summary>
''' Shared base for audit rules. It holds each rule's identity, category, selection and script
''' flags, plus the counters behind the voting statistics. ScriptGenerate turns the rule's saved
''' tblReport rows into a padded two-column listing of print statements, wrapped in the SQLScript
''' header and footer. The InsertReportRow overloads and SetUnregisteredMessage write report rows,
''' while GetReportTable reads them back by RuleID, so a rule normally writes its rows before the
''' listing is built. Vote keeps the local agreement counters in step with the persisted vote for
''' each contact. The percentage properties and TotalTimes are derived from those counters.
''' </summary>
Public MustInherit Class SQLAuditorRuleBase
    Inherits RuleBase
    '*******************************************************************************
    ' Title:    Rule_Base
    ' Purpose:  Basic class for handling Rule
    ' Inputs:   - None
    ' Outputs:  - None
    '*******************************************************************************
    Public Sub New()
    End Sub

    ''' <summary>Warnings that the renaming rules put in their script headers.</summary>
    Protected Shared ReadOnly WARNING1 As String = "** Renaming an object does not rename it inside the views, stored procedures, triggers and functions that use it."
    Protected Shared ReadOnly WARNING2 As String = "** Check every reference to the renamed objects before you run this script."

    Protected Const RuleTitleConfigureInToolsSuffix As String = "(configure in Tools>Options)"

    ''' <summary>Separator of the option values that a rule keeps as one text.</summary>
    Protected linkString As String

    ''' <summary>The rule ID as Common's ERuleID; RuleID holds its name.</summary>
    Public Property EnumRuleId() As ERuleID

    ''' <summary>The outcome of the last run, set by the rule collection.</summary>
    Public Property Status() As ERuleStatus

    '**************************************************************************************************************
    ' BASE ABSTRACT'S VARIABLES
    '**************************************************************************************************************
#Region "Abstract Variable"

    ''' <summary>
    ''' Protected so that derived rules can embed the ID directly in their report inserts. The
    ''' RuleID property reads and writes this same field.
    ''' </summary>
    Protected strRuleID As String
    Private mstrRuleTitle As String
    Private mstrRuleDescription As String
    Private mstrScriptActionDescription As String
    Private mstrReasonURL As String
    Private mstrCategoryName As String
    Private mintCategoryID As Integer
    Private mIsUnitTest As Boolean = False
    Private mblnSelected As Boolean

    Public Overrides Property RuleID() As String
        Get
            Return strRuleID
        End Get
        Set(ByVal Value As String)
            strRuleID = Value
        End Set
    End Property

    Public Overrides Property RuleTitle() As String
        Get
            Return mstrRuleTitle
        End Get
        Set(ByVal Value As String)
            mstrRuleTitle = Value
        End Set
    End Property

    Public Overrides Property RuleDescription() As String
        Get
            Return mstrRuleDescription
        End Get
        Set(ByVal Value As String)
            mstrRuleDescription = Value
        End Set
    End Property

    Public Overrides Property ScriptActionDescription() As String
        Get
            Return mstrScriptActionDescription
        End Get
        Set(ByVal Value As String)
            mstrScriptActionDescription = Value
        End Set
    End Property

    Public Overrides Property ReasonURL() As String
        Get
            Return mstrReasonURL
        End Get
        Set(ByVal Value As String)
            mstrReasonURL = Value
        End Set
    End Property

    Public Overrides Property CategoryName() As String
        Get
            Return mstrCategoryName
        End Get
        Set(ByVal Value As String)
            mstrCategoryName = Value
        End Set
    End Property

    Public Overrides Property CategoryID() As Integer
        Get
            Return mintCategoryID
        End Get
        Set(ByVal Value As Integer)
            mintCategoryID = Value
        End Set
    End Property

    Public Overrides Property IsUnitTest() As Boolean
        Get
            Return mIsUnitTest
        End Get
        Set(ByVal Value As Boolean)
            mIsUnitTest = Value
        End Set
    End Property

    Public Overrides Property Selected() As Boolean
        Get
            Return mblnSelected
        End Get
        Set(ByVal Value As Boolean)
            mblnSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' Empty by default. Rules that offer a wizard return their own caption.
    ''' </summary>
    Public Overridable ReadOnly Property WizardDescription() As String
        Get
            Return String.Empty
        End Get
    End Property

#End Region

    '**************************************************************************************************************
    ' Property ReportGenerate and Script Generate
    '**************************************************************************************************************
#Region "Properties of Report Generate and Script Generate"
    Public Overridable ReadOnly Property WillConnectSQLServer() As Boolean
        Get
            Return False
        End Get
    End Property

    Private m_unselectedReasonID As Integer = 0

    ''' <summary>
    ''' Returns the numeric value of the current RuleAgreementState. The m_unselectedReasonID field
    ''' does not feed into it.
    ''' </summary>
    Public ReadOnly Property UnselectedReasonID() As Integer
        Get
            Return CType(RuleAgreementState, Integer)
        End Get
    End Property

    '//////////////////////////////////////////////////////////////////////////////////////
    ' Rule will generate report result general description
    ' Ultil class will call this function to show text in the Report
    '//////////////////////////////////////////////////////////////////////////////////////
    ' Parameter:    - none
    ' Return:       - ReportGenerateResult  
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Overridable Shadows Function ReportGenerate() As ReportGenerateResult
    End Function

    '//////////////////////////////////////////////////////////////////////////////////////
    ' Rule will generate script
    ' Ultil class will call this function to generate the script
    '//////////////////////////////////////////////////////////////////////////////////////
    ' Parameter:    - none
    ' Return:       - Script before giving back to Ultil class we need to mod the Hypen "-"
    '//////////////////////////////////////////////////////////////////////////////////////
    Public Overridable Shadows Function ScriptGenerate() As String
        ' The parameterless form delegates to the two-argument overload, with column headings
        ' "Table Name" and "Description".
        Return ScriptGenerate("Description")
    End Function

    Public Shadows Function ScriptGenerate(ByVal descriptTitle As String) As String
        Return ScriptGenerate("Table Name", descriptTitle)
    End Function

    ''' <summary>
    ''' Pads the first column to the longest row name or heading plus two spaces. Each report row
    ''' becomes one print statement, placed between two dashed separator lines and followed by a
    ''' total line.
    ''' </summary>
    Public Shadows Function ScriptGenerate(ByVal nameTitle As String, ByVal descriptTitle As String) As String
        Dim objScript As SQLScript = GetSQLScirptBuilder()
        objScript.AppendHeader(RuleTitle, ScriptActionDescription)

        Dim report As tblReportDataSet.tblReportDataTable = GetReportTable()

        Dim maxLength As Integer = 0
        For Each row As tblReportDataSet.tblReportRow In report
            If row.Name.Length > maxLength Then maxLength = row.Name.Length
        Next

        Dim length As Integer = 0
        For Each row As tblReportDataSet.tblReportRow In report
            If row.Summary.Length > length Then length = row.Summary.Length
        Next

        ' The headings count toward the widths, so a short report still lines up under its titles.
        If maxLength < nameTitle.Length Then maxLength = nameTitle.Length
        If length < descriptTitle.Length Then length = descriptTitle.Length
        maxLength += 2

        ' Doubled braces survive the outer Format. For a width of 12 the result is
        ' "{0,-12}{1,-24}": names are left-aligned in 12 characters and summaries are left-aligned
        ' in at least 24.
        Dim fmt As String = String.Format("{{0,-{0}}}{{1,-24}}", maxLength)

        ' The separator spans the name width plus the longest summary or heading. Names up to 10
        ' characters with a longest summary of 40 give 12 + 40 = 52 dashes.
        Dim formatLengt As Integer = maxLength + length
        objScript.AppendPrintStatement(String.Format(fmt, nameTitle, descriptTitle))
        objScript.AppendPrintStatement("-".PadLeft(formatLengt, "-"c))

        Dim count As Integer = 0
        For Each row As tblReportDataSet.tblReportRow In report
            'Compatible with the CURRENT ASP.NET output / Common transaction
            objScript.AppendPrintStatement(String.Format(fmt, row.Name, row.Summary))
        Next
        objScript.AppendPrintStatement("-".PadLeft(formatLengt, "-"c))

        ' Any heading containing "table", in any case, gets the noun form. One row reads "Total 1
        ' Table", three rows read "Total 3 Tables", and zero rows read "Total 0 Table" because
        ' only counts above 1 add the "s".
        If nameTitle.ToLower.IndexOf("table") >= 0 Then
            objScript.AppendPrintStatement(String.Format("Total {0} Table{1}", report.Rows.Count, IIf(report.Rows.Count > 1, "s", String.Empty)))
        Else
            objScript.AppendPrintStatement(String.Format("Total {0}", report.Rows.Count))
        End If

        Return objScript.ToString
    End Function

    '//////////////////////////////////////////////////////////////////////////////////////
    ' Insert record to report Table tblReport in database
    ' Ultil class will call this function to generate report
    '//////////////////////////////////////////////////////////////////////////////////////
    ' Parameter:    
    ' Return:       
    '//////////////////////////////////////////////////////////////////////////////////////
    Protected Friend Sub SetUnregisteredMessage()
        ' Writes a report row that carries only the category, a fixed disabled-rule summary and
        ' the RuleID. It leaves ObjectID and Name unset.
        Dim cnn As New OleDb.OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmd As New OleDb.OleDbCommand("INSERT INTO tblReport (CategoryID, Summary, RuleID) VALUES (?, ?, ?)", cnn)

        ' OLE DB binds "?" markers by position, not by name, so the order of these Add calls must
        ' match the column order in the INSERT.
        With cmd.Parameters
            .Add("@CategoryID", CategoryID)
            .Add("@Summary", "This rule is disabled in the unregistered version of SQL Auditor.")
            .Add("@RuleID", RuleID)
        End With

        ' The Finally block closes the connection even when the insert throws, and the exception
        ' still propagates to the caller.
        Try
            cnn.Open()
            cmd.ExecuteNonQuery()

        Finally
            cnn.Close()
        End Try
    End Sub

    Protected Function ExecuteScalarOnCurrentSQLServer(ByVal sql As String) As Object
        ' Opens a new connection on every call using WorkingDatabaseSettings.CnnString. It returns
        ' the first column of the first row, and the connection is closed after that value has
        ' been read.
        Dim cnn As New SqlClient.SqlConnection(WorkingDatabaseSettings.CnnString)
        Dim cmd As New SqlClient.SqlCommand(sql, cnn)

        Try
            cnn.Open()

            Return cmd.ExecuteScalar()

        Finally
            cnn.Close()
        End Try
    End Function

    Protected Function IsSystemStoreProcedure(ByVal StoreProcedureName As String) As Boolean
        ' Returns False for any server where IsSQLServer2005 is False, without consulting the
        ' list.
        If IsSQLServer2005 = False Then Return False

        Dim systemSPs As String = My.Resources.SQLAuditorBusinessResource.SystemStoredProcedureNames
        ' The resource holds a comma-separated list. Both sides are trimmed and lower-cased, so an
        ' entry " Abc " matches a name "ABC".
        Dim listSystemSPs() As String = systemSPs.Split(","c)
        For Each sp As String In listSystemSPs
            If sp.ToLower.Trim = StoreProcedureName.ToLower.Trim Then
                Return True
            End If
        Next
        Return False
    End Function

    Protected Function IsSQLDeployImplementedTable(ByVal table As Schema.SQLSchemaTable) As Boolean
        ' A case-insensitive exact match against this one table name.
        If table.Name.ToLower = "_zsDataVersion".ToLower Then
            Return True
        End If
        Return False
    End Function

#End Region

    '**************************************************************************************************************
    ' Script Properity
    '**************************************************************************************************************
#Region "Script Property"
    Private m_ruleIntID As Integer = 0
    Public Property RuleIntID() As Integer
        Get
            Return m_ruleIntID
        End Get
        Set(ByVal Value As Integer)

            m_ruleIntID = Value
        End Set
    End Property

    Public Overridable ReadOnly Property CanGenerateScript() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>True while the product is not registered, for a rule disabled in the unregistered version.</summary>
    Public ReadOnly Property IsDisabledByRegistration() As Boolean
        Get
            Return IsDisabledInUnregisteredVersion AndAlso g_RegoStatus <> CYVETO.Framework.Registration.RegistrationStatus.Registered
        End Get
    End Property

    'Allow to double click to run directly the wizard
    Private m_Enabled As Boolean = False

    'Default = False -> Do not allow to generate report is mandataroy
    Public Property Enabled() As Boolean
        Get
            Return m_Enabled
        End Get
        Set(ByVal Value As Boolean)
            m_Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays -1 until a caller assigns a position.
    ''' </summary>
    Private m_OrderIndex As Integer = -1

    Public Property OrderIndex() As Integer
        Get
            Return m_OrderIndex
        End Get
        Set(ByVal Value As Integer)
            m_OrderIndex = Value
        End Set
    End Property


#End Region

    '**************************************************************************************************************
    ' Rule options properties
    '**************************************************************************************************************
#Region "Rule options properties"

    Protected m_ruleOption As RuleOptionBase

    Public ReadOnly Property RuleOption() As RuleOptionBase
        Get
            Return m_ruleOption
        End Get
    End Property

    ''' <summary>
    ''' The base implementations do nothing and report success. Rules that have options override
    ''' them.
    ''' </summary>
    Public Overridable Function LoadRuleOptions() As Boolean
        Return True
    End Function

    Public Overridable Function SaveRuleOptions() As Boolean
        Return True
    End Function

    Public Overridable Sub ResetRuleOptions()
    End Sub

#End Region

    '**************************************************************************************************************
    ' Voting results properties
    '**************************************************************************************************************
#Region "Voting results properties"

    Private m_totalTimes As Integer = 0

    Public ReadOnly Property TotalTimes() As Integer
        Get
            ' Sums only the five vote counters. SelectedTimes and ImplementTimes are tracked
            ' separately and do not affect this total.
            Return AgreeTimes + DisagreeTimes + TooHardToImplementTimes + IgnoreTimes + DontUnderstandTimes
        End Get
    End Property

    Private m_selectedTimes As Integer = 0
    Public Property SelectedTimes() As Integer
        Get
            Return m_selectedTimes
        End Get
        Set(ByVal Value As Integer)
            m_selectedTimes = Value
        End Set
    End Property

    Private m_implementTimes As Integer = 0

    Public Property ImplementTimes() As Integer
        Get
            Return m_implementTimes
        End Get

        Set(ByVal Value As Integer)
            m_implementTimes = Value
        End Set
    End Property

    Private m_isImplemented As Boolean = False
    Public Property IsImplemented() As Boolean
        Get
            Return m_isImplemented
        End Get
        Set(ByVal Value As Boolean)
            m_isImplemented = Value
        End Set
    End Property

    Private m_agreeTimes As Integer = 0
    Public Property AgreeTimes() As Integer
        Get
            Return m_agreeTimes
        End Get
        Set(ByVal Value As Integer)
            m_agreeTimes = Value
        End Set
    End Property

    Private m_disagreeTimes As Integer = 0
    Public Property DisagreeTimes() As Integer
        Get
            Return m_disagreeTimes
        End Get
        Set(ByVal Value As Integer)
            m_disagreeTimes = Value
        End Set
    End Property

    Private m_tooHardToImplementTimes As Integer = 0
    Public Property TooHardToImplementTimes() As Integer
        Get
            Return m_tooHardToImplementTimes
        End Get
        Set(ByVal Value As Integer)
            m_tooHardToImplementTimes = Value
        End Set
    End Property

    Private m_ignoreTimes As Integer = 0
    Public Property IgnoreTimes() As Integer
        Get
            Return m_ignoreTimes
        End Get
        Set(ByVal Value As Integer)
            m_ignoreTimes = Value
        End Set
    End Property

    Private m_DontUnderstand As Integer = 0
    Public Property DontUnderstandTimes() As Integer
        Get
            Return m_DontUnderstand
        End Get
        Set(ByVal Value As Integer)
            m_DontUnderstand = Value
        End Set
    End Property

    Private m_ruleAgreementState As ERuleAgreement = ERuleAgreement.Unknown

    Public Property RuleAgreementState() As ERuleAgreement
        Get
            Return m_ruleAgreementState
        End Get
        Set(ByVal Value As ERuleAgreement)
            m_ruleAgreementState = Value
        End Set
    End Property


    Public ReadOnly Property RuleAgreementPercent() As Double
        Get
            ' Returns a fraction, not a percentage: 3 agreements out of 4 votes gives 0.75. It
            ' returns -1 while this rule is still Unknown (not voted yet), and 0 when no votes exist.
            If RuleAgreementState = ERuleAgreement.Unknown Then Return -1 'Always hidden
            If TotalTimes = 0 Then Return 0 'Prevent Devide by zero
            Return AgreeTimes * 1.0 / TotalTimes
        End Get
    End Property

    Public ReadOnly Property RuleImplementationPercent() As Double
        Get
            ' The ratio of ImplementTimes to SelectedTimes, with the same -1 and 0 cases as the
            ' agreement figure. For example, 2 implementations out of 8 selections gives 0.25.
            If RuleAgreementState = ERuleAgreement.Unknown Then Return -1 'Always hidden
            If SelectedTimes = 0 Then Return 0 'Prevent Devide by zero
            Return ImplementTimes * 1.0 / SelectedTimes
        End Get
    End Property


    ''' <summary>
    ''' Records ruleAgreement for a contact and keeps the five local counters consistent with it.
    ''' Only a positive contactID is persisted and checked against that contact's previous vote.
    ''' Other IDs skip straight to updating the local state and counters.
    ''' </summary>
    Public Sub Vote(ByVal contactID As Integer, ByVal ruleAgreement As ERuleAgreement)
        If contactID > 0 Then
            Dim existingVote As ERuleAgreement = RuleVoteCachedDataBusiness.GetLastVote(RuleIntID, contactID)

            If existingVote = ERuleAgreement.Unknown Then
                RuleVoteCachedDataBusiness.InsertVote(RuleIntID, contactID, ruleAgreement)
            Else
                ' Repeating the same vote returns before the state or any counter changes, so it
                ' is never counted twice.
                If existingVote = ruleAgreement Then Return
                ' DefaultDoNotUnderstand has no counter of its own, so the stored vote is replaced
                ' and nothing is decremented.
                If existingVote = ERuleAgreement.DefaultDoNotUnderstand Then
                    RuleVoteCachedDataBusiness.UpdateVote(RuleIntID, contactID, ruleAgreement)
                Else
                    ' Removes the earlier vote from its counter before the new one is added below.
                    ' Switching from Agree to Disagree moves AgreeTimes from 5 to 4 and
                    ' DisagreeTimes from 2 to 3.
                    If existingVote = ERuleAgreement.Agree Then
                        AgreeTimes -= 1
                    ElseIf existingVote = ERuleAgreement.Disagree Then
                        DisagreeTimes -= 1
                    ElseIf existingVote = ERuleAgreement.TooHardToImplent Then
                        TooHardToImplementTimes -= 1
                    ElseIf existingVote = ERuleAgreement.Ignore Then
                        IgnoreTimes -= 1
                    ElseIf existingVote = ERuleAgreement.DontUnderstand Then
                        DontUnderstandTimes -= 1
                    End If
                    RuleVoteCachedDataBusiness.UpdateVote(RuleIntID, contactID, ruleAgreement)
                End If
            End If
        End If
        ' Reached for new votes, changed votes and non-positive contact IDs. For a non-positive ID
        ' there is no duplicate check, so every call adds one to a counter.
        RuleAgreementState = ruleAgreement

        ' Unknown and DefaultDoNotUnderstand match none of these branches, so they set the
        ' state without counting.
        If ruleAgreement = ERuleAgreement.Agree Then
            AgreeTimes += 1
        ElseIf ruleAgreement = ERuleAgreement.Disagree Then
            DisagreeTimes += 1
        ElseIf ruleAgreement = ERuleAgreement.TooHardToImplent Then
            TooHardToImplementTimes += 1
        ElseIf ruleAgreement = ERuleAgreement.Ignore Then
            IgnoreTimes += 1
        ElseIf ruleAgreement = ERuleAgreement.DontUnderstand Then
            DontUnderstandTimes += 1
        End If

    End Sub

#End Region

    '**************************************************************************************************************
    ' Actions Properties
    '**************************************************************************************************************
#Region "Actions properties"

    Private m_timeTaken As Integer = 0

    ''' <summary>
    ''' A public field that starts as an empty result, so readers see an object even before a rule
    ''' has run.
    ''' </summary>
    Public RuleReportGeneratedResult As ReportGenerateResult = New ReportGenerateResult()

    Public Property ProcessTimeTaken() As Integer
        Get
            Return m_timeTaken
        End Get
        Set(ByVal Value As Integer)
            m_timeTaken = Value
        End Set
    End Property

    Public ReadOnly Property ProcessTimeTakenString() As String
        Get
            ' The value -1 displays as "-". Otherwise the value is split into whole sixties and a
            ' remainder, each padded to two digits: 125 gives (125 - 5) / 60 = 2, shown as
            ' "02:05". From 6000 upward the first part grows to three digits, as in "100:00".
            If m_timeTaken = -1 Then Return "-"
            Return String.Format("{0}:{1}", ((m_timeTaken - m_timeTaken Mod 60) / 60).ToString.PadLeft(2, "0"c), (m_timeTaken Mod 60).ToString.PadLeft(2, "0"c))
        End Get
    End Property
#End Region

    '**************************************************************************************************************
    ' Addition Additional Rules Properties
    '**************************************************************************************************************
#Region "Addition Additional Rules properties"

    Private m_htmlScriptLimitation As String = String.Empty

    Public Property HTMLMessageWhyScriptCantAlwaysRun() As String
        Get
            Return m_htmlScriptLimitation
        End Get
        Set(ByVal Value As String)
            m_htmlScriptLimitation = Value
        End Set
    End Property


    Public ReadOnly Property ScriptLimitationKBUrl() As String
        Get
            'Return the ScriptLimitation html text if it's a url
            'Get the text start with "http://", and end with [end of line] or [space] chars
            Dim SearchString As String = "http://"
            ' The search ignores case because it runs on a lower-cased copy, but the substring is
            ' taken from the original text. That works because the positions are the same in both.
            Dim SearchStringPos As Integer = HTMLMessageWhyScriptCantAlwaysRun.ToLower.IndexOf(SearchString)

            If SearchStringPos >= 0 Then
                Dim EndOfLine As Integer = HTMLMessageWhyScriptCantAlwaysRun.IndexOf(" ", SearchStringPos)
                Dim KBUrl As String = HTMLMessageWhyScriptCantAlwaysRun.Substring(SearchStringPos)
                'return the first line found from the index
                Dim UrlArr() As String = KBUrl.Split(New Char() {" "c, Environment.NewLine.Chars(0)})
                Return UrlArr(0)
            End If

            Return String.Empty
        End Get
    End Property

#End Region

#Region "Need to Refresh Schema before generating the script"
    Private m_needToRefreshSchemaBeforeGenerateScript As Boolean = False
    Public Property NeedToRefreshSchemaBeforeGenerateScript() As Boolean
        Get
            Return m_needToRefreshSchemaBeforeGenerateScript
        End Get
        Set(ByVal Value As Boolean)
            m_needToRefreshSchemaBeforeGenerateScript = Value
        End Set
    End Property

    Public ReadOnly Property NeedToRefreshSchemaString() As String
        Get
            Return "Please run the script for this rule individually - you may need to refresh schema before run the script."
        End Get
    End Property
#End Region

    '**************************************************************************************************************
    ' Public Methods
    '**************************************************************************************************************

    Protected Function GetSQLScirptBuilder() As SQLScript
        ' Every script builder receives False only when GeneratedResultType is Wizard. The
        ' default SQL passes True.
        Return New SQLScript(GeneratedResultType <> EGeneratedRuleResult.Wizard)
    End Function

    Public Function GetReportTable() As tblReportDataSet.tblReportDataTable
        ' Fills in the shared connection string only when it is empty, so a value set elsewhere is
        ' left untouched.
        If CommonFactory.ConnectionString = String.Empty Then
            CommonFactory.ConnectionString = Common.Configuration.CnnStringForSSWSQLAuditorData2002
        End If

        Dim tblReportSvr As New tblReportService()
        Dim dsTblReport As New tblReportDataSet

        ' Each call loads a fresh dataset holding only this rule's rows, so rows inserted since
        ' the last call are included.
        tblReportSvr.GetByRuleID(dsTblReport, RuleID)

        Return dsTblReport.tblReport
    End Function

#Region " Obsolete Property"
    Private mGeneratedResultType As EGeneratedRuleResult = EGeneratedRuleResult.SQL
    Public Property GeneratedResultType() As EGeneratedRuleResult
        Get
            Return mGeneratedResultType
        End Get
        Set(ByVal Value As EGeneratedRuleResult)
            mGeneratedResultType = Value
        End Set
    End Property

    Private mblnProcess As Boolean = False
    Public Property IsProcessed() As Boolean
        Get
            Return mblnProcess
        End Get
        Set(ByVal Value As Boolean)
            mblnProcess = Value
        End Set
    End Property

    Public ReadOnly Property IsRunScript() As Boolean
        Get
            ' With SQL both flags are True. With Wizard only IsRunWizard is True. With
            ' Information both are False.
            Return Me.GeneratedResultType = EGeneratedRuleResult.SQL
        End Get
    End Property
    Public ReadOnly Property IsRunWizard() As Boolean
        Get
            Return Me.GeneratedResultType <> EGeneratedRuleResult.Information
        End Get
    End Property

#End Region

#Region " Temp Method for general Report Generate and Script Generate "

    Private tblReport As tblReportDataSet.tblReportDataTable

    Protected Function GetBlankReportRow() As tblReportDataSet.tblReportRow
        ' The private table serves only as a row factory. NewtblReportRow returns a detached row,
        ' so the table itself never gains rows.
        If tblReport Is Nothing Then tblReport = New tblReportDataSet.tblReportDataTable()
        Return tblReport.NewtblReportRow()
    End Function

    Protected Function InsertReportRow(ByVal row As tblReportDataSet.tblReportRow) As Boolean
        ' The values are passed positionally in this order, so reordering the array changes which
        ' value lands in which field.
        Return clsLocalDataHandling.InsertReportNewRecord(New Object() {row.ObjectID, row.Name, row.CategoryID, row.Summary, row.RuleID, row.ParentName, row.ObjectName})
    End Function

    Protected Function InsertReportRow(ByVal ObjectID As String, ByVal Name As String, ByVal Summary As String, ByVal ParentName As String, ByVal ObjectName As String) As Boolean
        Dim row As tblReportDataSet.tblReportRow = GetBlankReportRow()
        ' CInt throws for a non-numeric ObjectID string.
        row.ObjectID = CInt(ObjectID)
        row.Name = Name
        row.CategoryID = CategoryID
        row.Summary = Summary
        row.RuleID = RuleID
        row.ParentName = ParentName
        row.ObjectName = ObjectName
        Return InsertReportRow(row)
    End Function

    Protected Function InsertReportRow(ByVal ObjectID As String, ByVal Name As String, ByVal Summary As String) As Boolean
        ' Leaves ParentName and ObjectName empty. CategoryID and RuleID always come from this
        ' instance.
        Return InsertReportRow(ObjectID, Name, Summary, String.Empty, String.Empty)
    End Function

    Protected Function InsertReportRow(ByVal Name As String, ByVal Summary As String) As Boolean
        ' Rows that are not tied to a database object are stored with ObjectID 0.
        Return InsertReportRow("0", Name, Summary)
    End Function

#End Region

End Class
End Namespace
