Option Compare Text
Option Explicit On
Option Strict On
Imports CYVETO.SQLAuditor.CodeSmith.ObjectModel
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.RAD.DatabaseSchema
Imports CYVETO.SQLAuditor.RAD.BusinessService
Imports CYVETO.SQLAuditor
Imports System.Windows.Forms

Namespace Rules
Partial Public Class SQLAuditorRuleCollection
    Inherits CollectionBase

    ''' <summary>
    ''' LoadRuleDataSet must run first, because LoadRules walks the ds.tblRule rows that it fills; a
    ''' new collection therefore holds one checker per recognised stored rule, already sorted by
    ''' OrderIndex.
    ''' </summary>
    Public Sub New()
        LoadRuleDataSet()
        LoadRules()
    End Sub

    'All of the code before this point was generated using CodeSmith on 10/01/2005 01:02 PM responding to
    'the custom collection class generation request for class type: Rules
    Default Public ReadOnly Property Item(ByVal intIndex As Integer) As IRule
        Get
            ' The index is a position in the underlying list, which LoadRules keeps in ascending
            ' OrderIndex order. An index outside 0 to Count - 1 throws from the list.
            Return CType(List.Item(intIndex), IRule)
        End Get
    End Property
    ''' <summary>
    ''' This is a linear search by RuleID that returns the first match. Under Option Compare Text
    ''' the = comparison ignores case, so "ABC" finds a rule stored as "abc".
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal pstrKeyFind As String) As IRule
        Get
            Dim ruleCurr As IRule
            For Each ruleCurr In List
                If ruleCurr.RuleID = pstrKeyFind Then
                    Return ruleCurr
                End If
            Next
            ' No rule has the requested ID, so callers receive Nothing rather than an exception.
            Return Nothing
        End Get
    End Property

    Public Sub Add(ByVal pruleNew As IRule)
        List.Add(pruleNew)
    End Sub
    Public Sub Remove(ByVal pintIndex As Integer)
        List.RemoveAt(pintIndex)
    End Sub

    ''' <summary>
    ''' Backing field for RuleProcessedResult. GenerateRuleTableForDisplay replaces it with fresh
    ''' counts each time it runs, so any value set through the property is lost on the next rebuild.
    ''' </summary>
    Private m_ruleResults As RuleCheckingResults
    Public Property RuleProcessedResult() As RuleCheckingResults
        Get
            Return m_ruleResults
        End Get
        Set(ByVal Value As RuleCheckingResults)
            m_ruleResults = Value
        End Set
    End Property
    '=========================================================================================================
    ' Loop thru the rule collection to get the rule with the certain rule ID (rule ID not the rule table IDENTITY)
    Public Function GetRule(ByVal enumRuleId As ERuleID) As SQLAuditorRuleBase
        ' The enum member's name is used as the RuleID text. This only finds a rule if the stored
        ' ID spells the same name, ignoring case.
        Return GetRule(enumRuleId.ToString)
    End Function

    Public Function GetRule(ByVal RuleId As String) As SQLAuditorRuleBase
        ' This goes through the string Item lookup, so a missing ID yields Nothing. An item that
        ' is an IRule but not a SQLAuditorRuleBase would fail the cast.
        Return CType(Item(RuleId), SQLAuditorRuleBase)
    End Function

    ''' <summary>
    ''' This overload matches on OrderIndex, not list position. With duplicate OrderIndex values,
    ''' the first one in list order wins, and Nothing comes back when none match.
    ''' </summary>
    Public Function GetRule(ByVal orderIndex As Integer) As SQLAuditorRuleBase
        Dim ruleBase As SQLAuditorRuleBase
        For Each ruleBase In Me
            If ruleBase.OrderIndex = orderIndex Then Return ruleBase
        Next
        Return Nothing
    End Function

    ' Loop through all the rules data entries in tblRule table and try to store the enabled rules into
    ' the gRuleCollection object list
    ' NOTE: By default, this sub routine only retrieve the rules with the highest version number.
    Private Sub LoadRules()
        ' Categories are loaded once up front so each rule row can look up its CategoryName by
        ' CategoryID without another query.
        Dim ruleCategories As New RAD.Data.tblRuleCategoryDataSet
        Dim categoryCount As Integer
        Dim categoryBll As New RAD.BusinessService.tblRuleCategoryService
        categoryCount = categoryBll.GetAll(ruleCategories)

        Dim tmpDbRule As RAD.Data.tblRuleDataSet.tblRuleRow
        For Each tmpDbRule In ds.tblRule.Rows

            ' Load the runtime rule class object I put it here so the rule object will be initialised to 
            ' the inital state (IsProcessed = False)
            Dim sqlAuditorRuleObj As SQLAuditorRuleBase = Nothing
            Dim enumTmpRuleId As ERuleID
            ' Enum.Parse ignores case here but throws an ArgumentException for an ID that is not
            ' an ERuleID member, and that ends the whole load.
            enumTmpRuleId = CType([Enum].Parse(GetType(ERuleID), tmpDbRule.RuleID, True), ERuleID)
            ' Several IDs share one checker class, such as the datatype, constraint and
            ' relationship groups. IDs with no Case leave sqlAuditorRuleObj as Nothing, and that
            ' row is skipped entirely.
            Select Case enumTmpRuleId
                'Naming rules-------------------------------------------------
                Case ERuleID.RuleObjectPrefixViolatesConvention
                    sqlAuditorRuleObj = New RuleObjectPrefixViolatesConvention
                Case ERuleID.RuleObjectNameHasSpace
                    sqlAuditorRuleObj = New RuleObjectNameHasSpace
                Case ERuleID.RuleObjectNameIsReservedWord
                    sqlAuditorRuleObj = New RuleObjectNameIsReservedWord
                    ' Partially Transact SQL Rule from V1
                Case ERuleID.RuleDatatypeNcharToChar, ERuleID.RuleDatatypeNvarcharToVarchar, ERuleID.RuleDatatypeNtextToText, ERuleID.RuleDatatypeBitToSmallInt
                    sqlAuditorRuleObj = New RuleDatatypeCheck
                Case ERuleID.RuleBitColumnAllowsNull, ERuleID.RuleCharNoNullAllowEmptyString, ERuleID.RuleCharAllowNullNoEmptyString, ERuleID.RuleCharNoEmptyStringCheckConstraint
                    sqlAuditorRuleObj = New RuleConstraintCheck
                Case ERuleID.RuleDatatypeDatetimeToSmalldatetime
                    sqlAuditorRuleObj = New RuleDatatypeDatetimeToSmalldatetime

                Case ERuleID.RuleRowguidColumnHasIndex
                    sqlAuditorRuleObj = New RuleRowguidColumnHasIndex
                Case ERuleID.RuleTableMissingClusteredIndex
                    sqlAuditorRuleObj = New RuleTableMissingClusteredIndex
                Case ERuleID.RuleTableMissingPrimaryKey
                    sqlAuditorRuleObj = New RuleTableMissingPrimaryKey
                Case ERuleID.RuleTableMissingTimestamp
                    sqlAuditorRuleObj = New RuleTableMissingTimestamp
                Case ERuleID.RuleTableMissingLastModified
                    sqlAuditorRuleObj = New RuleTableMissingLastModified
                Case ERuleID.RuleTableMissingStandardColumns
                    sqlAuditorRuleObj = New RuleTableMissingStandardColumns
                Case ERuleID.RuleRowWontFitOnPage
                    sqlAuditorRuleObj = New RuleRowWontFitOnPage
                Case ERuleID.RuleTableLongName
                    sqlAuditorRuleObj = New RuleTableLongName
                Case ERuleID.RuleFillFactorNotStandard
                    sqlAuditorRuleObj = New RuleFillFactorNotStandard
                Case ERuleID.RuleDataTypeIntegerPrimaryKeyToIdentity
                    sqlAuditorRuleObj = New RuleDataTypeIntegerPrimaryKeyToIdentity
                Case ERuleID.RuleRelationMissingOnUpdateCascade, ERuleID.RuleRelationUsingOnUpdateCascade, ERuleID.RuleRelationMissingOnDeleteCascade, ERuleID.RuleRelationUsingOnDeleteCascade, ERuleID.RuleRelationMissingNotForReplication, ERuleID.RuleRelationUsingNotForReplication
                    ' The relationship checker is the only one here that receives the RuleID in
                    ' its constructor, so one class can serve six different IDs.
                    sqlAuditorRuleObj = New RuleRelationshipCheck(tmpDbRule.RuleID)
                Case ERuleID.RuleDataReferentialIntegrityCheck
                    sqlAuditorRuleObj = New RuleDataReferentialIntegrityCheck
                Case ERuleID.RuleDataStartsWithEmptyLine
                    sqlAuditorRuleObj = New RuleDataStartsWithEmptyLine
                Case ERuleID.RuleDataStartsWithSpace
                    sqlAuditorRuleObj = New RuleDataStartsWithSpace
                Case ERuleID.RuleDateDataViolatesUserSettings
                    sqlAuditorRuleObj = New RuleDateDataViolatesUserSettings
                Case ERuleID.RuleObjectNameUnsynchronizedWithScript
                    sqlAuditorRuleObj = New RuleObjectNameUnsynchronizedWithScript
                Case ERuleID.RuleObjectIsOwnedByDbo
                    sqlAuditorRuleObj = New RuleObjectIsOwnedByDbo
                Case ERuleID.RuleProcMissingStandardDescription
                    sqlAuditorRuleObj = New RuleProcMissingStandardDescription
                Case ERuleID.RuleProcStartsWithSystemPrefix
                    sqlAuditorRuleObj = New RuleProcStartsWithSystemPrefix
                Case ERuleID.RuleDbCollationVsServerCollation
                    sqlAuditorRuleObj = New RuleDbCollationVsServerCollation
                Case ERuleID.RuleDbCollationVsUserDefinedCollation
                    sqlAuditorRuleObj = New RuleDbCollationVsUserDefinedCollation
                Case ERuleID.RuleObjectNameInvalidCharacters
                    sqlAuditorRuleObj = New RuleObjectNameInvalidCharacters
                Case ERuleID.RuleDataPickupEmptyStringInRequiredCharField
                    sqlAuditorRuleObj = New RuleDataPickupEmptyStringInRequiredCharField
                Case ERuleID.RuleColumnConsistentPrimaryKey
                    sqlAuditorRuleObj = New RuleColumnConsistentPrimaryKey
                Case ERuleID.RuleColumnPrimaryKeyAsRowGuid
                    sqlAuditorRuleObj = New RuleColumnPrimaryKeyAsRowGuid
                Case ERuleID.RuleCheckInvalidCharactersInData
                    sqlAuditorRuleObj = New RuleCheckInvalidCharactersInData
                Case ERuleID.RuleDataImageReplaceWithURL
                    sqlAuditorRuleObj = New RuleDataImageReplaceWithURL
            End Select
            ' set more convenient property. These value can be obtained through original rules collection above
            If Not sqlAuditorRuleObj Is Nothing Then
                ' Fixed Properties Copy it from ruleCol
                sqlAuditorRuleObj.RuleID = tmpDbRule.RuleID
                ' Selected comes from the stored HasToBeProcessed flag, so the user's last
                ' selection is restored on load.
                sqlAuditorRuleObj.Selected = tmpDbRule.HasToBeProcessed
                sqlAuditorRuleObj.CategoryName = ruleCategories.tblRuleCategory.FindByCategoryID(tmpDbRule.CategoryID).CategoryName
                sqlAuditorRuleObj.CategoryID = tmpDbRule.CategoryID
                sqlAuditorRuleObj.ReasonURL = CStr(IIf(tmpDbRule.IsReasonURLNull, "", tmpDbRule.ReasonURL))
                ' the orignal name (RuleObj.ReasonURL) has been changed to RuleObj.ReasonURL.

                sqlAuditorRuleObj.RuleTitle = tmpDbRule.Title
                sqlAuditorRuleObj.RuleDescription = CStr(IIf(tmpDbRule.IsDescriptionNull, "", tmpDbRule.Description))
                sqlAuditorRuleObj.ScriptActionDescription = CStr(IIf(tmpDbRule.IsScriptActionDescriptionNull, "", tmpDbRule.ScriptActionDescription))
                sqlAuditorRuleObj.Enabled = tmpDbRule.IsEnabled
                sqlAuditorRuleObj.OrderIndex = tmpDbRule.SortOrder
                sqlAuditorRuleObj.IsProcessed = False ' Initialise the rule to not processed
                ' The WizardDescription column is parsed as an EGeneratedRuleResult name, ignoring
                ' case. Text that names no member throws from Enum.Parse.
                sqlAuditorRuleObj.GeneratedResultType = CType([Enum].Parse(GetType(EGeneratedRuleResult), tmpDbRule.WizardDescription, True), EGeneratedRuleResult)

                ' Used for statistic
                sqlAuditorRuleObj.EnumRuleId = CType([Enum].Parse(GetType(ERuleID), tmpDbRule.RuleID, True), ERuleID)
                sqlAuditorRuleObj.RuleIntID = tmpDbRule.RuleIntID
                sqlAuditorRuleObj.ImplementTimes = tmpDbRule.ImplementedTimes
                ' SelectedTimes becomes the larger of the stored selected and implemented counts.
                ' For example, selected 2 and implemented 5 gives 5, and selected 7 and
                ' implemented 3 gives 7.
                If (tmpDbRule.SelectedTimes > tmpDbRule.ImplementedTimes) Then
                    sqlAuditorRuleObj.SelectedTimes = tmpDbRule.SelectedTimes
                Else
                    sqlAuditorRuleObj.SelectedTimes = tmpDbRule.ImplementedTimes
                End If
                ' The floor of 1 means a rule never used before starts at 1. For example, 0 and 0
                ' gives 1.
                If sqlAuditorRuleObj.SelectedTimes < 1 Then
                    sqlAuditorRuleObj.SelectedTimes = 1
                End If
                sqlAuditorRuleObj.AgreeTimes = tmpDbRule.AgreeTimes
                sqlAuditorRuleObj.DisagreeTimes = tmpDbRule.DisagreeTimes
                sqlAuditorRuleObj.TooHardToImplementTimes = tmpDbRule.TooHardToImplementTimes
                sqlAuditorRuleObj.IgnoreTimes = tmpDbRule.IgnoreTimes
                sqlAuditorRuleObj.DontUnderstandTimes = tmpDbRule.DontUnderstandTimes
                ' Reading a typed-dataset column that holds DBNull throws, so any failure here
                ' leaves the rule in the NotSet agreement state instead of aborting the load.
                Try
                    sqlAuditorRuleObj.RuleAgreementState = CType(tmpDbRule.RuleUnselectedReasonID, ERuleAgreement)
                Catch
                    sqlAuditorRuleObj.RuleAgreementState = ERuleAgreement.InvalidOpinion
                End Try

                ' A null RecordAffected column is treated as zero records affected.
                If tmpDbRule.IsRecordAffectedNull Then
                    sqlAuditorRuleObj.RuleReportGeneratedResult.RecordsAffected = 0
                Else
                    sqlAuditorRuleObj.RuleReportGeneratedResult.RecordsAffected = CInt(tmpDbRule.RecordAffected)
                End If
                If tmpDbRule.IsProcessSummaryNull Then
                    sqlAuditorRuleObj.RuleReportGeneratedResult.Summary = String.Empty
                Else
                    sqlAuditorRuleObj.RuleReportGeneratedResult.Summary = tmpDbRule.ProcessSummary
                End If
                ' Options are loaded only after RuleID and the other fields above are assigned on
                ' the rule object.
                sqlAuditorRuleObj.LoadRuleOptions()
                sqlAuditorRuleObj.HTMLMessageWhyScriptCantAlwaysRun = tmpDbRule.HTMLMessageWhyScriptCantAlwaysRun
                ' When the column is null, the rule keeps whatever default
                ' NeedToRefreshSchemaBeforeGenerateScript already has.
                If Not tmpDbRule.IsShouldRefreshSchemaBeforeGenerateScriptNull Then
                    sqlAuditorRuleObj.NeedToRefreshSchemaBeforeGenerateScript = tmpDbRule.ShouldRefreshSchemaBeforeGenerateScript
                End If

                sqlAuditorRuleObj.ProcessTimeTaken = tmpDbRule.TimeTaken

                ' set the rule into the sorted pool.
                Dim bInserted As Boolean = False
                ' This is an insertion sort. The new rule goes before the first existing rule
                ' whose OrderIndex is strictly greater. For example, with existing order 1, 3, 5,
                ' a new 3 goes in at index 2, after the existing 3, so equal values keep their
                ' load order.
                For iIdx As Integer = 0 To Count - 1
                    If sqlAuditorRuleObj.OrderIndex < CType(Item(iIdx), SQLAuditorRuleBase).OrderIndex Then
                        ' Insert the rule into the right place.
                        InnerList.Insert(iIdx, sqlAuditorRuleObj)
                        bInserted = True
                        Exit For
                    End If
                Next
                ' If no larger OrderIndex was found, or the list is still empty, the rule is
                ' appended at the end.
                If Not bInserted Then Add(sqlAuditorRuleObj)
            End If
        Next
    End Sub

    ' Load the Rule into a dataset table and aggregate it with ActualResult table.
    Private ds As RAD.Data.tblRuleDataSet
    ''' <summary>
    ''' The whole tblRule table is read from the local store into ds, replacing any earlier dataset
    ''' held by this collection.
    ''' </summary>
    Private Sub LoadRuleDataSet()
        ds = New RAD.Data.tblRuleDataSet
        clsLocalDataHandling.GetTableFromAccessDB(ds.tblRule, "select * from tblRule", CommandType.Text)
    End Sub
    ' Final rule table from the above data set.
    Public ReadOnly Property RuleTable() As RAD.Data.tblRuleDataSet.tblRuleDataTable
        Get
            ' This returns the raw rule table as loaded. It is not rebuilt from the rule objects,
            ' so later changes to the objects do not show up here.
            Return ds.tblRule
        End Get
    End Property
    Private m_rulesAllTable As qryRulesAll.qryRulesAllDataTable
    Public ReadOnly Property RuleTableForDisplay() As qryRulesAll.qryRulesAllDataTable
        Get
            ' Every read of this property rebuilds the table from scratch and also resets
            ' RuleProcessedResult. Callers who keep the returned table should not read the
            ' property again unless they want both refreshed.
            GenerateRuleTableForDisplay()
            Return m_rulesAllTable
        End Get
    End Property

    ' Get the information if any of the rules are processed or not.
    Public ReadOnly Property HasBeenProcessed() As Boolean
        Get
            Dim ruleCurr As SQLAuditorRuleBase
            For Each ruleCurr In Me
                ' The result is True as soon as one rule is both selected and processed. Rules
                ' that were processed but later unselected do not count.
                If (ruleCurr.Selected = True) AndAlso (ruleCurr.IsProcessed = True) Then Return True
            Next
            ' no rules have been processed.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The order matters: options are saved first, then the display table and result counts are
    ''' rebuilt, then SaveToRuleTable runs. The return value is whatever SaveToRuleTable returns.
    ''' </summary>
    Public Function SaveAll() As Integer
        SaveRuleOptions()
        'add the rules filter according to the Riched text filter setting - Must before GenerateRules
        GenerateRuleTableForDisplay()
        Return SaveToRuleTable()
    End Function
    Private Sub SaveRuleOptions()
        Dim ruleCurr As SQLAuditorRuleBase
        For Each ruleCurr In Me
            ' Rules without a RuleOption object are skipped, so only rules that have options
            ' persist them.
            If Not (ruleCurr.RuleOption Is Nothing) Then
                ruleCurr.SaveRuleOptions()
            End If
        Next
    End Sub
    ' Initialise the rule process report result
    Public Sub ResetReportGenerateResult()
        ' Both counters and every rule's result are reset together, so after this call the
        ' collection looks as if no scan has run.
        ProcessingTimeoutRulesNumber = 0
        ProcessingAdventureRulesNumber = 0
        Dim ruleCurr As SQLAuditorRuleBase
        For Each ruleCurr In Me
            ruleCurr.RuleReportGeneratedResult.RecordsAffected = 0
            ' The summary is preset to the cancellation text, so a rule that a later scan never
            ' reaches still shows it as cancelled.
            ruleCurr.RuleReportGeneratedResult.Summary = "This rule processing was cancelled"
            ruleCurr.IsProcessed = False
        Next
    End Sub
    ' the procesing time outed rule number, default 0
    Public ProcessingTimeoutRulesNumber As Integer = 0
    ' the procesing adventured rule number, default  0
    Public ProcessingAdventureRulesNumber As Integer = 0
    ' calculate all the selected/implemented rules, problem number orresulted from last run scan.
    ' and have linked the report data set with the rule result data set from DB
    Public Sub CalculateProblemsForEachRule()
        ' have to link the report data set
        Dim rep As New RAD.BusinessService.tblReportService
        ' This local ds hides the class field of the same name, so the report rows never touch the
        ' loaded rule table.
        Dim ds As New RAD.Data.tblReportDataSet
        rep.GetAll(ds)
        Dim ruleCurr As SQLAuditorRuleBase
        For Each ruleCurr In Me
            ' get the problems from the last run schema. from 
            Dim numberOfProblems As Integer
            ' The report rows are filtered with an expression such as RuleID='SomeRule', and the
            ' number of matching rows is taken as the rule's problem count from the last scan.
            numberOfProblems = ds.tblReport.Select(String.Format("{0}='{1}'", tblReportTable.RuleID.ToString, ruleCurr.RuleID)).Length
            ruleCurr.RuleReportGeneratedResult.RecordsAffected = numberOfProblems
            ' Each call increments counters, so it should run once per finished scan. Calling it
            ' twice would count the same scan twice.
            If ruleCurr.Selected = True Then ' selected
                ' count the selectedTimes value
                ruleCurr.SelectedTimes = ruleCurr.SelectedTimes + 1
                ' rule has been implemented.
                If numberOfProblems = 0 AndAlso ruleCurr.IsProcessed Then
                    ruleCurr.ImplementTimes = ruleCurr.ImplementTimes + 1
                    ruleCurr.IsImplemented = True
                    ruleCurr.Status = ERuleStatus.GreenTick
                Else ' not implemented
                    ruleCurr.IsImplemented = False
                    ruleCurr.Status = ERuleStatus.RedCross
                End If
                ' Applied before, but currently not selected.
            ElseIf ruleCurr.IsImplemented Then
                ruleCurr.SelectedTimes = ruleCurr.SelectedTimes + 1
                ruleCurr.ImplementTimes = ruleCurr.ImplementTimes + 1
                ruleCurr.Status = ERuleStatus.GreenTick
            Else
                ruleCurr.Status = ERuleStatus.Disabled
            End If
        Next
    End Sub
    ' Get the number of rules that have been implemented
    Public Function GetNumberOfImplementedRules() As Integer
        ' The count includes unselected rules whose IsImplemented flag is still set from an
        ' earlier run.
        Dim Times As Integer = 0
        Dim ruleCurr As SQLAuditorRuleBase
        For Each ruleCurr In Me
            If ruleCurr.IsImplemented Then Times = Times + 1
        Next
        Return Times
    End Function
    ' Get the amount of rules that haven't been resolved.
    Public Function GetNumberOfNotImplementedRules() As Integer
        Dim Times As Integer = 0
        Dim ruleCurr As SQLAuditorRuleBase
        For Each ruleCurr In Me
            ' Only processed rules can count as not implemented, so rules never run are excluded
            ' from this total.
            If ruleCurr.IsImplemented = False AndAlso ruleCurr.IsProcessed = True Then Times = Times + 1
        Next
        Return Times
    End Function
    Public Function GetNumberOfEnabledRules() As Integer
        Dim Times As Integer = 0
        Dim ruleCurr As SQLAuditorRuleBase
        For Each ruleCurr In Me
            If ruleCurr.Enabled Then Times = Times + 1
        Next
        Return Times
    End Function
    Public Function GetNumberOfSelectedRules() As Integer
        Dim Times As Integer = 0
        Dim ruleCurr As SQLAuditorRuleBase
        For Each ruleCurr In Me
            ' A rule must be both selected and enabled to count, so a disabled rule's stored
            ' selection is ignored.
            If ruleCurr.Selected AndAlso ruleCurr.Enabled Then Times = Times + 1
        Next
        Return Times
    End Function

    Private Sub GenerateRuleTableForDisplay()
        ' Finally generate the rule table for display. this can be used for QuickReport
        ' or the table report for displaying the rules and further report.
        If m_rulesAllTable Is Nothing Then
            ' The existing table is reused and only its rows are cleared, so views bound to it
            ' keep the same table object.
            m_rulesAllTable = New qryRulesAll.qryRulesAllDataTable
        Else
            ' Clear all the previous information
            m_rulesAllTable.Rows.Clear()
        End If
        ' Clearing RowFilter ensures every rebuilt row is visible until a caller applies its own
        ' filter.
        m_rulesAllTable.DefaultView.RowFilter = String.Empty
        ' The counts start from zero on every rebuild. Each enabled rule adds exactly one to one
        ' of the four counters below.
        m_ruleResults = New RuleCheckingResults

        Dim currentRule As SQLAuditorRuleBase
        ' The rows are built from the rules in basCYVETOGeneral.gRuleCollection, and only enabled
        ' rules produce a row.
        For Each currentRule In basCYVETOGeneral.gRuleCollection
            If currentRule.Enabled Then ' must be the enabled rule
                Dim rowTmp As qryRulesAll.qryRulesAllRow
                rowTmp = m_rulesAllTable.NewqryRulesAllRow
                rowTmp.IsEnabled = currentRule.Enabled
                rowTmp.HasToBeProcessed = currentRule.Selected
                rowTmp.Title = currentRule.RuleTitle
                rowTmp.Description = currentRule.RuleDescription
                rowTmp.ReasonURL = currentRule.ReasonURL
                rowTmp.ScriptActionDescription = currentRule.ScriptActionDescription
                rowTmp.CategoryName = currentRule.CategoryName
                rowTmp.WizardDescription = currentRule.WizardDescription
                rowTmp.CurrentSelected = currentRule.Selected
                ' CShort throws an OverflowException if OrderIndex falls outside the Short range.
                rowTmp.SortOrder = CShort(currentRule.OrderIndex) ' set for rowfilter default 
                rowTmp.RuleID = currentRule.RuleID
                rowTmp.RuleIntID = currentRule.RuleIntID
                rowTmp.WizardDescription = currentRule.GeneratedResultType.ToString

                ' Used for statistic
                rowTmp.ProcessedTimes = currentRule.SelectedTimes
                rowTmp.ImplementTimes = currentRule.ImplementTimes
                rowTmp.AgreeTimes = currentRule.AgreeTimes
                rowTmp.DisagreeTimes = currentRule.DisagreeTimes
                rowTmp.TooHardToImplementTimes = currentRule.TooHardToImplementTimes
                rowTmp.IgnoreTimes = currentRule.IgnoreTimes
                rowTmp.DontUnderstandTimes = currentRule.DontUnderstandTimes

                ' Titles containing "tools>options", in any case, are flagged with "Options" in
                ' the table.
                If currentRule.RuleTitle.ToLower.IndexOf("tools>options") >= 0 Then
                    rowTmp.RuleOptionString = "Options"
                Else
                    rowTmp.RuleOptionString = String.Empty
                End If
                rowTmp.ProcessPercent = currentRule.RuleAgreementPercent
                rowTmp.ImplementPercent = currentRule.RuleImplementationPercent
                rowTmp.CurrentSelected = currentRule.Selected
                rowTmp.IsProcessed = currentRule.IsProcessed
                rowTmp.Problems = 0
                ' Status is chosen as follows: unselected gives Disabled, selected but not processed
                ' gives Skipped, processed with more than zero records gives RedCross, and
                ' otherwise GreenTick. For example, a processed rule with 4 records gets RedCross,
                ' Problems set to 4, and adds 1 to ProblemsNumber.
                If currentRule.Selected Then
                    If currentRule.IsProcessed Then
                        If (currentRule.RuleReportGeneratedResult.RecordsAffected > 0) Then
                            rowTmp.Status = ERuleStatus.RedCross
                            m_ruleResults.ProblemsNumber += 1
                            rowTmp.Problems = currentRule.RuleReportGeneratedResult.RecordsAffected
                        Else
                            rowTmp.Status = ERuleStatus.GreenTick
                            m_ruleResults.GoodNumber += 1
                        End If
                    Else
                        rowTmp.Status = ERuleStatus.Skipped
                        m_ruleResults.SkippedNumber += 1
                    End If
                Else
                    rowTmp.Status = ERuleStatus.Disabled
                    m_ruleResults.NotSelectedNumber += 1
                End If

                ' The "o" marker for a rule that needs a schema refresh takes precedence over the
                ' "*" marker for a rule that has an explanation of why its script cannot always
                ' run.
                If currentRule.NeedToRefreshSchemaBeforeGenerateScript Then
                    rowTmp.ScriptLimitation = "o"
                Else
                    rowTmp.ScriptLimitation = CStr(IIf(currentRule.HTMLMessageWhyScriptCantAlwaysRun = String.Empty, String.Empty, "*"))
                End If
                rowTmp.TimeTaken = currentRule.ProcessTimeTakenString
                ' A row is added only for enabled rules, so disabled rules never appear in the
                ' display table or the result counts.
                m_rulesAllTable.AddqryRulesAllRow(rowTmp)
            End If
        Next
    End Sub

End Class

End Namespace
