' Tests how the program reaches its local store: clsLocalDataHandling calls, the RAD dataset
' services, and the update of database processing times. SetUp gives each test a fresh store from
' TestStore.Use and TearDown removes it. One test instead builds its own store with
' TestStore.Create, which leaves no data file until the first query, and deletes that store's
' folder itself.
Imports System.Data
Imports System.IO
Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.RAD.BusinessService
Imports CYVETO.SQLAuditor.RAD.Data

Namespace LocalStore
''' <summary>The local data store as the program reaches it: OleDb through the Jet stand-in, and the RAD services.</summary>
<TestFixture()> _
Public Class LocalStoreTests

    ''' <summary>
    ''' Identifies the store of the running test, set in SetUp and passed to TestStore.Remove in
    ''' TearDown.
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

    <Test()> _
    Public Sub StoreIsCreatedFromTheScriptOnAFreshPath()
        Dim store As String = TestStore.Create()
        Try
            Dim dataFile As String = JetStandIn.JetStore.DataFile(store)
            ' The data file does not exist until the first query, which must create it from the
            ' script and find 44 enabled rules.
            Assert.IsFalse(File.Exists(dataFile))
            Assert.AreEqual(44, CInt(TestStore.Scalar(store, "SELECT COUNT(*) FROM tblRule WHERE IsEnabled=True")))
            Assert.IsTrue(File.Exists(dataFile))
        Finally
            ' Create is not paired with Remove here, so the whole folder holding the data file is
            ' deleted.
            Directory.Delete(Path.GetDirectoryName(JetStandIn.JetStore.DataFile(store)), True)
        End Try
    End Sub

    <Test()> _
    Public Sub OptionIsWrittenAndReadBackAndAFailingStatementGivesNothing()
        Assert.IsTrue(clsLocalDataHandling.UpdatedAllowSendInfoToCYVETO(False))
        Assert.IsFalse(clsLocalDataHandling.GetAllowSendInfoToCYVETO())
        ' A statement the store cannot run gives Nothing instead of throwing.
        Assert.IsNull(clsLocalDataHandling.ExecuteScalar("SELECT Nothing FROM tblRule"))
    End Sub

    <Test()> _
    Public Sub ServiceFillsItsDataSetFromTheStore()
        Dim categories As New tblRuleCategoryDataSet
        ' GetAll returns the number of rows it filled: 8 categories, with ID 7 being the
        ' "Collation" category that RuleCollectionTests also expects.
        Assert.AreEqual(8, New tblRuleCategoryService().GetAll(categories))
        Assert.AreEqual("Collation", categories.tblRuleCategory.FindByCategoryID(7).CategoryName)
    End Sub

    <Test()> _
    Public Sub SavedQueryBindsItsParametersByPosition()
        ' The values bind in array order, so 12, "Orders", "it's missing" and "dbo" land in
        ' ObjectID, Name, Summary and ParentName, and the apostrophe comes back unchanged.
        Assert.IsTrue(clsLocalDataHandling.InsertReportNewRecord(New Object() {12, "Orders", 1, "it's missing", "RuleTableMissingPrimaryKey", "dbo", "Orders"}))

        Dim reports As New tblReportDataSet
        Assert.AreEqual(1, New tblReportService().GetByRuleID(reports, "RuleTableMissingPrimaryKey"))
        Dim report As tblReportDataSet.tblReportRow = reports.tblReport(0)
        Assert.AreEqual(12, report.ObjectID)
        Assert.AreEqual("Orders", report.Name)
        Assert.AreEqual("it's missing", report.Summary)
        Assert.AreEqual("dbo", report.ParentName)
        ' A rule id with no report rows gives 0.
        Assert.AreEqual(0, New tblReportService().GetByRuleID(New tblReportDataSet, "RuleTableMissingTimestamp"))
    End Sub

    <Test()> _
    Public Sub CommandBuilderUpdatesTheDatabaseTimes()
        Dim databases As New DataTable("Databases")
        databases.Columns.Add("DatabaseName")
        databases.Rows.Add("Northwind")
        WorkingDatabaseSettings.CnnString = CYVETO.SQLAuditor.Common.Configuration.SampleConnectionStringDefaultValue
        ' The refresh fills schemaDatabases from the server first; the times update finds the row.
        TestStore.Scalar(m_store, "INSERT INTO schemaDatabases (DatabaseServer, DatabaseName, DatabaseCurrent) VALUES ('SQLAUDITOR', 'Northwind', False)")

        ' Two runs of 10 and 20 seconds are expected to give TimesProcessed 2 and SecondsAverage
        ' (10 + 20) / 2 = 15, and to mark the row, inserted as not current, as the current
        ' database.
        clsLocalDataHandling.SchemaDatabasesTimeUpdate(databases, TimeSpan.FromSeconds(10))
        clsLocalDataHandling.SchemaDatabasesTimeUpdate(databases, TimeSpan.FromSeconds(20))

        Assert.AreEqual(2, CInt(TestStore.Scalar(m_store, "SELECT TimesProcessed FROM schemaDatabases WHERE DatabaseName = 'NORTHWIND' AND DatabaseCurrent = True")))
        Assert.AreEqual(15, CInt(TestStore.Scalar(m_store, "SELECT SecondsAverage FROM schemaDatabases WHERE DatabaseName = 'Northwind'")))
    End Sub

End Class
End Namespace
