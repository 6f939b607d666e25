Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports NUnit.Framework
Imports CYVETO.SQLAuditor.RAD.BusinessService
Imports CYVETO.SQLAuditor.RAD.Common
Imports CYVETO.SQLAuditor.RAD.Data

Namespace LocalStore
<TestFixture()> _
Public Class LocalStoreTests

    Private m_folder As String
    Private m_connectionString As String

    ''' <summary>Each test gets a fresh data file, made from the script on first use.</summary>
    <SetUp()> _
    Public Sub UseFreshStore()
        m_connectionString = TestStore.Create()
        m_folder = Path.GetDirectoryName(JetStandIn.JetStore.DataFile(m_connectionString))
        CommonFactory.ConnectionString = m_connectionString
    End Sub

    <TearDown()> _
    Public Sub RemoveStore()
        TestStore.Remove(m_connectionString)
    End Sub

    Private Function Scalar(ByVal sql As String) As Object
        Return TestStore.Scalar(m_connectionString, sql)
    End Function

    <Test()> _
    Public Sub StoreIsCreatedFromTheScriptOnAFreshPath()
        Assert.IsFalse(File.Exists(Path.Combine(m_folder, "SSWSQLAuditorData2002.mdb")))
        Assert.AreEqual(44, CInt(Scalar("SELECT COUNT(*) FROM tblRule WHERE IsEnabled=True")))
        Assert.IsTrue(File.Exists(Path.Combine(m_folder, "SSWSQLAuditorData2002.mdb")))
        ' Jet compares text regardless of case.
        Assert.AreEqual("1", Scalar("SELECT optionValue FROM tblOptions WHERE optionId='SENDINFOTOSSW'"))
    End Sub

    <Test()> _
    Public Sub MissingStoreAndBadStatementRaiseOleDbException()
        Dim connection As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(m_folder, "none.mdb"))
        Assert.Throws(Of OleDbException)(Sub() connection.Open())
        Assert.Throws(Of OleDbException)(Sub() Scalar("SELECT Nothing FROM tblRule"))
    End Sub

    <Test()> _
    Public Sub ServiceFillsItsDataSetFromTheStore()
        Dim categories As New tblRuleCategoryDataSet
        Assert.AreEqual(8, New tblRuleCategoryService().GetAll(categories))
        Assert.AreEqual("Collation", categories.tblRuleCategory.FindByCategoryID(7).CategoryName)
    End Sub

    <Test()> _
    Public Sub SavedQueryBindsItsParametersByPosition()
        Using connection As New OleDbConnection(m_connectionString)
            connection.Open()
            Dim insert As New OleDbCommand("gp_tblReport_Insert", connection)
            insert.CommandType = CommandType.StoredProcedure
            For Each value As Object In New Object() {0, 12, "Orders", 1, "summary", "RuleTableMissingPrimaryKey", "dbo", "Orders"}
                insert.Parameters.Add(New OleDbParameter("Expr", value))
            Next
            Assert.AreEqual(1, insert.ExecuteNonQuery())
        End Using
        Dim reports As New tblReportDataSet
        Assert.AreEqual(1, New tblReportService().GetByRuleID(reports, "RuleTableMissingPrimaryKey"))
        Dim report As tblReportDataSet.tblReportRow = reports.tblReport(0)
        Assert.AreEqual(12, report.ObjectID)
        Assert.AreEqual("Orders", report.Name)
        Assert.AreEqual("dbo", report.ParentName)
        Assert.AreEqual(0, New tblReportService().GetByRuleID(New tblReportDataSet, "RuleTableMissingTimestamp"))
    End Sub

    <Test()> _
    Public Sub CommandBuilderInsertsAndUpdatesByKey()
        Using connection As New OleDbConnection(m_connectionString)
            Dim adapter As New OleDbDataAdapter("SELECT * FROM [schemaDatabases]", connection)
            adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            Dim builder As New OleDbCommandBuilder(adapter)
            Dim table As New DataTable
            adapter.Fill(table)
            table.Rows.Add("srv", "Northwind", "80", "SQL_Latin1_General_CP1_CI_AS", False, DBNull.Value, 0, 0)
            adapter.InsertCommand = builder.GetInsertCommand()
            adapter.Update(table)

            table = New DataTable
            adapter.Fill(table)
            Dim row As DataRow = table.Rows.Find(New Object() {"SRV", "northwind"})
            row("DatabaseCurrent") = True
            adapter.UpdateCommand = builder.GetUpdateCommand()
            Assert.AreEqual(1, adapter.Update(table))
        End Using
        Assert.AreEqual(1, CInt(Scalar("SELECT COUNT(*) FROM schemaDatabases WHERE DatabaseCurrent = True")))
    End Sub

End Class
End Namespace
