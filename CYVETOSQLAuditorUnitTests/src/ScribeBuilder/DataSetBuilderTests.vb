' Builds the schema DataSet from the sample database on the local server with fixed sa
' credentials, then looks rows up by key or by Select filter and compares them with the sample's
' known types, counts and key columns. It also checks how SQLDMOWorker.TestConnect classifies
' three logins, and that the shared MSSQL.HasCanceled flag makes a build return Nothing.
Imports System.Data
Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Common
Imports TELVIRIX.Scribe.Builder

Namespace ScribeBuilder
''' <summary>The DataSet of a database's objects, built over SQL-DMO from the sample database on the server.</summary>
<TestFixture()> _
Public Class DataSetBuilderTests

    ''' <summary>
    ''' Each call builds a new DataSet, so no test sees another test's result.
    ''' </summary>
    Private Function Build() As DataSet
        Return New DataSetBuilder().BuildDataSet("(local)", Configuration.SAMPLES_DB_NAME, "sa", "sa", String.Empty)
    End Function

    <Test()> _
    Public Sub DataSetHoldsTheSampleTablesColumnsKeysAndIndexes()
        Dim schema As DataSet = Build()

        ' Rows.Find needs each DataTable's primary key: Tables is keyed on name then owner, and
        ' Columns on owner, table and column, in the order of these arrays.
        Assert.IsNotNull(schema.Tables("Tables").Rows.Find(New Object() {"Order Notes", "dbo"}))
        Assert.AreEqual(3, schema.Tables("Tables").Rows.Find(New Object() {"Orders", "dbo"})("Rows"))

        Dim id As DataRow = schema.Tables("Columns").Rows.Find(New Object() {"dbo", "Customers", "CustomerID"})
        Assert.AreEqual("int", id("Datatype"))
        Assert.IsTrue(CBool(id("Identity")))
        Assert.IsTrue(CBool(id("Key")))
        Dim name As DataRow = schema.Tables("Columns").Rows.Find(New Object() {"dbo", "Customers", "CompanyName"})
        Assert.AreEqual("nvarchar", name("Datatype"))
        Assert.AreEqual(40, name("Length"))
        Assert.IsFalse(CBool(name("Allow_Nulls")))
        Assert.IsTrue(CBool(schema.Tables("Columns").Rows.Find(New Object() {"dbo", "Customers", "rowguid"})("Is_RowGUID")))

        Dim keys As DataRow() = schema.Tables("Keys").Select("Name = 'FK_Orders_Customers'")
        Assert.AreEqual(1, keys.Length)
        Assert.AreEqual("Customers", keys(0)("ReferencedTableName"))
        Assert.AreEqual("CustomerID", keys(0)("KeyColumn"))

        Assert.AreEqual(1, schema.Tables("Indexes").Select("Name = 'CompanyName' AND ObjectName = 'Customers'").Length)
        Assert.AreEqual(1, schema.Tables("Indexes").Select("Name = 'PK_Orders' AND PrimaryKey = True").Length)
        Assert.AreEqual(2, schema.Tables("Views").Rows.Count)
    End Sub

    <Test()> _
    Public Sub TestConnectSortsTheServerIntoOkOrAFailureKind()
        Assert.AreEqual(ESQLDMOTester.OK, SQLDMOWorker.TestConnect("(local)", "sa", "sa", String.Empty))
        Assert.AreEqual(ESQLDMOTester.LoginFailed, SQLDMOWorker.TestConnect("(local)", "sa", "wrong", String.Empty))
        ' Port 1 on the loopback address, in host,port form, reaches no server, and that must come
        ' back as ProtocolRequired rather than LoginFailed.
        Assert.AreEqual(ESQLDMOTester.ProtocolRequired, SQLDMOWorker.TestConnect("127.0.0.1,1", "sa", "sa", String.Empty))
    End Sub

    <Test()> _
    Public Sub CancelStopsTheBuild()
        ' HasCanceled is shared state, so the Finally clears it and later builds in the run are
        ' not cancelled.
        MSSQL.HasCanceled = True
        Try
            Assert.IsNull(Build())
        Finally
            MSSQL.HasCanceled = False
        End Try
    End Sub

End Class
End Namespace
