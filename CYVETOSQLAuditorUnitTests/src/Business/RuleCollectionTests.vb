' Tests the rule collection that basCYVETOGeneral.gRuleCollection holds, reaching each rule by the
' text of its ERuleID. SetUp gives every test a fresh store from TestStore.Use and TearDown
' removes it, so rows seeded through Scalar, votes and saved options do not carry over. The tests
' cover loading and ordering, ReportGenerate and ScriptGenerate output, vote counting, saving and
' reloading options, and a full RulesEngine run with no database selected.
Imports System.Data
Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.Business.Rules
Imports CYVETO.SQLAuditor.Common

Namespace Business
<TestFixture()> _
Public Class RuleCollectionTests

    ''' <summary>
    ''' Identifies the store of the running test; it is set anew in SetUp and handed to
    ''' TestStore.Remove afterwards.
    ''' </summary>
    Private m_store As String

    <SetUp()> _
    Public Sub UseFreshStore()
        m_store = TestStore.Use()
    End Sub

    <TearDown()> _
    Public Sub RemoveStore()
        TestStore.Remove(m_store)
    End Sub

    ''' <summary>
    ''' Runs any statement, including INSERT and UPDATE, against this test's store; the tests use it
    ''' both to seed rows and to read counts.
    ''' </summary>
    Private Function Scalar(ByVal sql As String) As Object
        Return TestStore.Scalar(m_store, sql)
    End Function

    <Test()> _
    Public Sub LoadsOneRuleObjectPerRowInSortOrder()
        Dim rules As SQLAuditorRuleCollection = basCYVETOGeneral.gRuleCollection
        ' 44 matches the number of enabled tblRule rows that LocalStoreTests finds in a fresh
        ' store.
        Assert.AreEqual(44, rules.Count)
        Dim previous As Integer = 0
        For Each rule As SQLAuditorRuleBase In rules
            ' GreaterOrEqual lets two rules share an OrderIndex; starting from 0 means a negative
            ' OrderIndex would fail.
            Assert.GreaterOrEqual(rule.OrderIndex, previous)
            previous = rule.OrderIndex
            ' RuleID equals the enum name, which is why every Item lookup here passes
            ' ERuleID.ToString().
            Assert.AreEqual(rule.RuleID, rule.EnumRuleId.ToString())
            Assert.AreEqual(rule.RuleID, CType(rule, IRule).RuleID)
        Next
        ' The class behind a rule id is not always named after it:
        ' RuleRelationUsingNotForReplication is served by a RuleRelationshipCheck.
        Assert.IsInstanceOf(Of RuleRelationshipCheck)(rules.Item(ERuleID.RuleRelationUsingNotForReplication.ToString()))
        Assert.IsInstanceOf(Of RuleDatatypeDatetimeToSmalldatetime)(rules.Item(ERuleID.RuleDatatypeDatetimeToSmalldatetime.ToString()))
        Assert.AreEqual("Collation", CType(rules.Item(ERuleID.RuleDbCollationVsServerCollation.ToString()), SQLAuditorRuleBase).CategoryName)
    End Sub

    <Test()> _
    Public Sub ScriptListsTheReportRows()
        ' Only the first table name is expected to count as long; "Orders" is the control row that
        ' must not appear in the script.
        Scalar("INSERT INTO schemaTables (Name, Owner, CreateDate, DataSpaceUsed, Rows, ID) VALUES ('CustomerOrderHistoryArchive2006', 'dbo', '2006-01-02', 16, 3, 77)")
        Scalar("INSERT INTO schemaTables (Name, Owner, CreateDate, DataSpaceUsed, Rows, ID) VALUES ('Orders', 'dbo', '2006-01-02', 16, 3, 78)")
        Dim rule As SQLAuditorRuleBase = basCYVETOGeneral.gRuleCollection.Item(ERuleID.RuleTableLongName.ToString())
        ' ReportGenerate runs first because the script lists the rows the report produced; the
        ' expected line is name, two spaces, owner, then date, space used and rows joined by "/",
        ' so '2006-01-02', 16 and 3 become "02-01-2006 00:00:00/16/3".
        rule.ReportGenerate()

        Dim script As String = rule.ScriptGenerate()
        StringAssert.Contains("PRINT 'CustomerOrderHistoryArchive2006  dbo/02-01-2006 00:00:00/16/3", script)
        StringAssert.DoesNotContain("'Orders", script)
        StringAssert.Contains("PRINT 'Total 1 Table'", script)
        StringAssert.StartsWith("/*", script)
    End Sub

    <Test()> _
    Public Sub ReportGenerateReturnsTheNumberOfRowsItReports()
        ' With one cached table holding one varchar column, each of the two rules must report
        ' exactly one row, and RecordsAffected must equal that count; the rule id is the failure
        ' message.
        TestStore.CacheOneTable(m_store, "Notes", "Note", "varchar", 50)
        For Each ruleID As ERuleID In New ERuleID() {ERuleID.RuleTableMissingPrimaryKey, ERuleID.RuleColumnConsistentPrimaryKey}
            Dim rule As SQLAuditorRuleBase = basCYVETOGeneral.gRuleCollection.Item(ruleID.ToString())
            Assert.AreEqual(1, rule.ReportGenerate().RecordsAffected, rule.RuleID)
        Next
    End Sub

    <Test()> _
    Public Sub RenameScriptDoublesAQuoteInTheName()
        TestStore.CacheOneTable(m_store, "Customer's Notes", "Note", "varchar", 50)
        Dim rule As SQLAuditorRuleBase = basCYVETOGeneral.gRuleCollection.Item(ERuleID.RuleObjectNameInvalidCharacters.ToString())
        ' The quote is doubled inside the SQL literal, and the new name drops both the apostrophe
        ' and the space.
        StringAssert.Contains("EXEC sp_rename 'Customer''s Notes', 'CustomersNotes'", rule.ScriptGenerate())
    End Sub

    <Test()> _
    Public Sub VoteKeepsTheCountersInStepWithTheStoredVote()
        Dim rule As SQLAuditorRuleBase = basCYVETOGeneral.gRuleCollection.Item(ERuleID.RuleTableMissingPrimaryKey.ToString())
        ' Voter 7 agreeing twice counts once; the later Disagree moves that vote, so AgreeTimes
        ' falls from 1 to 0 and DisagreeTimes rises from 0 to 1, while voter 8, who never voted,
        ' reads back Unknown.
        rule.Vote(7, ERuleAgreement.Agree)
        rule.Vote(7, ERuleAgreement.Agree)
        Assert.AreEqual(1, rule.AgreeTimes)
        Assert.AreEqual(ERuleAgreement.Agree, RuleVoteCachedDataBusiness.GetLastVote(rule.RuleIntID, 7))

        rule.Vote(7, ERuleAgreement.Disagree)
        Assert.AreEqual(0, rule.AgreeTimes)
        Assert.AreEqual(1, rule.DisagreeTimes)
        Assert.AreEqual(ERuleAgreement.Disagree, RuleVoteCachedDataBusiness.GetLastVote(rule.RuleIntID, 7))
        Assert.AreEqual(ERuleAgreement.Unknown, RuleVoteCachedDataBusiness.GetLastVote(rule.RuleIntID, 8))
    End Sub

    <Test()> _
    Public Sub RuleOptionIsSavedAndReadBack()
        Dim rule As RuleCheckInvalidCharactersInData = CType(basCYVETOGeneral.gRuleCollection.Item(ERuleID.RuleCheckInvalidCharactersInData.ToString()), RuleCheckInvalidCharactersInData)
        ' The tab checks the round trip: SaveRuleOptions writes it under "<rule id>_<property>" as
        ' "#Chr(9)~", and LoadRuleOptions turns it back.
        rule.MyRuleOption.InvalidCharacterString = "#" & vbTab & "~"
        rule.MyRuleOption.IsTreatAsFullWord = True
        rule.SaveRuleOptions()
        Assert.AreEqual("#Chr(9)~", Configuration.Read("RuleCheckInvalidCharactersInData_InvalidCharacterString"))

        Dim reloaded As New RuleCheckInvalidCharactersInData
        ' The stored keys begin with the rule id, as the Read above shows, so the id is set before
        ' loading.
        reloaded.EnumRuleId = ERuleID.RuleCheckInvalidCharactersInData
        reloaded.LoadRuleOptions()
        Assert.AreEqual("#" & vbTab & "~", reloaded.MyRuleOption.InvalidCharacterString)
        Assert.IsTrue(reloaded.MyRuleOption.IsTreatAsFullWord)
    End Sub

    <Test()> _
    Public Sub ProcessRulesWithNoDatabaseRunsEverySelectedRuleAndSavesTheRuleTable()
        ' The UPDATE must come before the collection is rebuilt, so the new collection reads
        ' HasToBeProcessed as False for this one rule.
        Scalar("UPDATE tblRule SET HasToBeProcessed = False WHERE RuleID = 'RuleTableLongName'")
        basCYVETOGeneral.gRuleCollection = New SQLAuditorRuleCollection
        Configuration.IsNoDatabaseSelected = True

        Assert.IsTrue(New RulesEngine().ProcessRules())

        For Each rule As SQLAuditorRuleBase In basCYVETOGeneral.gRuleCollection
            Assert.AreEqual(rule.RuleID <> "RuleTableLongName", rule.IsProcessed, rule.RuleID)
        Next
        ' With no database selected, each of the other 43 rules is processed and saved with
        ' RecordAffected 0, and the skipped rule stays unprocessed in tblRule.
        Assert.AreEqual(43, CInt(Scalar("SELECT COUNT(*) FROM tblRule WHERE IsProcessed = True AND RecordAffected = 0")))
        Assert.AreEqual(0, CInt(Scalar("SELECT COUNT(*) FROM tblRule WHERE IsProcessed = True AND RuleID = 'RuleTableLongName'")))
    End Sub

End Class
End Namespace
