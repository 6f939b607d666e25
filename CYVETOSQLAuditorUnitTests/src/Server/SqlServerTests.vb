Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.Business.Rules
Imports CYVETO.SQLAuditor.Business.Schema
Imports CYVETO.SQLAuditor.Common

Namespace Server
''' <summary>The program's own SqlClient calls, answered by the SQL Server stand-in from the sample database.</summary>
<TestFixture()> _
Public Class SqlServerTests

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
        TestStore.Scalar(m_store, "INSERT INTO schemaServer (ServerName, Collation) VALUES ('SQLAUDITOR', 'SQL_Latin1_General_CP1_CI_AS')")
        TestStore.Scalar(m_store, "INSERT INTO schemaDatabases (DatabaseServer, DatabaseName, Version, Collation, DatabaseCurrent) VALUES ('SQLAUDITOR', 'SQLAuditorNorthwind', '80', 'SQL_Latin1_General_CP1_CI_AS', True)")
        TestStore.Scalar(m_store, "INSERT INTO schemaTables (Name, Owner, CreateDate, DataSpaceUsed, Rows, ID) VALUES ('Gone', 'dbo', '2006-01-02', 8, 4, 99)")
        TestStore.Scalar(m_store, "INSERT INTO schemaColumns (ObjectName, ObjectOwner, ObjectType, Name, [Key], Datatype, Length, [Precision], Scale, Allow_Nulls, Default_Object, [Identity], Identity_Seed, Identity_Increment, Is_RowGUID) VALUES ('Gone', 'dbo', 'Table', 'Born', False, 'datetime', 8, 0, 0, True, False, False, 0, 0, False)")
        TestStore.Scalar(m_store, "UPDATE tblRule SET HasToBeProcessed = (RuleID = 'RuleDatatypeDatetimeToSmalldatetime')")
        basCYVETOGeneral.gRuleCollection = New SQLAuditorRuleCollection
        basCYVETOGeneral.SQLServerCurr = New SQLSchemaServer(m_store)

        Assert.IsTrue(New RulesEngine().ProcessRules())

        Dim rule As SQLAuditorRuleBase = basCYVETOGeneral.gRuleCollection.Item(ERuleID.RuleDatatypeDatetimeToSmalldatetime.ToString())
        Assert.IsFalse(rule.IsProcessed)
        StringAssert.StartsWith("Processing has been cancelled because the schema is out of date.", rule.RuleReportGeneratedResult.Summary)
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
