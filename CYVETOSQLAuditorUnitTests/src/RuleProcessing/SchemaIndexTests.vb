Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.Business.Schema.SQLSchemaIndex
Imports CYVETO.SQLAuditor.Common

Namespace RuleProcessing
<TestFixture()> _
Public Class SchemaIndexTests

    <Test()> _
    Public Sub PrepareClusteredIndexCandidateColumnsTest()
        If Not Configuration.HasRefreshSchemaForSampleDatabase Then
            Console.WriteLine("Didn't Refresh sample database schema.")
            Assert.Ignore("Cannot run PrepareClusteredIndexCandidateColumns Test - please refresh schema for sample database and then try again.")
            Exit Sub
        End If

        ' Saves the global working connection string and swaps in the sample database's; Finally
        ' restores it whatever the outcome.
        Dim tempWorkDBCNNStr As String = WorkingDatabaseSettings.CnnString

        WorkingDatabaseSettings.CnnString = Configuration.SampleDatabaseConnectionString

        Try
            ' The function comes from the imported SQLSchemaIndex module and must return True
            ' against the sample database.
            Assert.IsTrue(PrepareClusteredIndexCandidateColumns())
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            If Not Configuration.HasRefreshSchemaForSampleDatabase Then
                Console.WriteLine("Didn't Refresh sample database schema. (Exception)")
                Assert.Ignore()
            End If
            Throw
        Finally
            WorkingDatabaseSettings.CnnString = tempWorkDBCNNStr
        End Try

    End Sub

End Class
End Namespace
