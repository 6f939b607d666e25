' Exercises the program's own SQL Server queries against the sample database. SetUp gives each
' test a fresh local store through TestStore.Use. TearDown deletes that store and points the
' program back at the shared store and the sample database. The tests read the server's name and
' version and generate one data rule's report. They also run RulesEngine.ProcessRules with exactly
' one rule flagged in tblRule, to see how a stale schema cache and the unregistered version change
' the result.
Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.Business.Rules
Imports CYVETO.SQLAuditor.Business.Schema
Imports CYVETO.SQLAuditor.Common

Namespace Server
''' <summary>The program's own SqlClient calls, answered by the SQL Server stand-in from the sample database.</summary>
<TestFixture()> _
Public Class SqlServerTests

    ''' <summary>
    ''' Connection string of this test's store, set in SetUp and passed to TearDown for deletion.
    ''' </summary>
    Private m_store As String

    <SetUp()> _
    Public Sub UseSampleDatabase()
        m_store = TestStore.Use()
        WorkingDatabaseSettings.CnnString = Configuration.SampleConnectionStringDefaultValue
        Configuration.IsSampleDatabaseSelected = True
    End Sub

    <TearDown()> _
    Public Sub RemoveStore()
        TestStore.Remove(m_store)
    End Sub

    <Test()> _
    Public Sub ServerAnswersItsNameAndVersion()
        Assert.AreEqual("SQLAUDITOR", WorkingDatabaseSettings.ServerName)
        Assert.AreEqual(New Version(8, 0, 2039), New SQLSchemaServer(m_store).ProductVersion)
        Assert.AreEqual(Configuration.SAMPLES_DB_NAME, WorkingDatabaseSettings.DatabaseName)
    End Sub

    <Test()> _
    Public Sub DataRuleCountsTheSampleRowsThatStartWithASpace()
        Dim rule As SQLAuditorRuleBase = basCYVETOGeneral.gRuleCollection.Item(ERuleID.RuleDataStartsWithSpace.ToString())
        rule.ReportGenerate()
        Dim report = rule.GetReportTable()
        Assert.AreEqual(1, report.Rows.Count)
        Assert.AreEqual("Customers", report(0).ParentName)
        Assert.AreEqual("CompanyName", report(0).ObjectName)
    End Sub

    <Test()> _
    Public Sub TableMissingFromTheServerStopsTheRuleAsAnOutOfDateSchema()
        ' The cache now holds only the table Gone, which the sample database lacks, so the
        ' datetime rule finds its cached table missing on the server.
        TestStore.CacheOneTable(m_store, "Gone", "Born", "datetime", 8)
        ' The comparison makes HasToBeProcessed true for this one rule and false for every other;
        ' the new collection on the next line reloads that flag from tblRule.
        TestStore.Scalar(m_store, "UPDATE tblRule SET HasToBeProcessed = (RuleID = 'RuleDatatypeDatetimeToSmalldatetime')")
        basCYVETOGeneral.gRuleCollection = New SQLAuditorRuleCollection

        Assert.IsTrue(New RulesEngine().ProcessRules())

        Dim rule As SQLAuditorRuleBase = basCYVETOGeneral.gRuleCollection.Item(ERuleID.RuleDatatypeDatetimeToSmalldatetime.ToString())
        Assert.IsFalse(rule.IsProcessed)
        StringAssert.StartsWith("Processing has been cancelled because the schema is out of date.", rule.RuleReportGeneratedResult.Summary)
        ' Only this one rule was flagged, so the count is 1 even though the rule ended
        ' unprocessed.
        Assert.AreEqual(1, basCYVETOGeneral.gRuleCollection.ProcessingAdventureRulesNumber)
    End Sub

    <Test()> _
    Public Sub UnregisteredVersionReportsADisabledRuleInsteadOfRunningIt()
        TestStore.Scalar(m_store, "UPDATE tblRule SET HasToBeProcessed = (RuleID = 'RuleObjectNameIsReservedWord')")
        basCYVETOGeneral.gRuleCollection = New SQLAuditorRuleCollection

        Assert.IsTrue(New RulesEngine().ProcessRules())

        Dim rule As SQLAuditorRuleBase = basCYVETOGeneral.gRuleCollection.Item(ERuleID.RuleObjectNameIsReservedWord.ToString())
        Assert.AreEqual(1, rule.RuleReportGeneratedResult.RecordsAffected)
        Assert.AreEqual("This rule is disabled in the unregistered version of SQL Auditor.", rule.GetReportTable()(0).Summary)
    End Sub

End Class
End Namespace
