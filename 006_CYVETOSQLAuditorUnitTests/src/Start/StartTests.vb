Imports System.Diagnostics
Imports System.IO
Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.Common

Namespace Start
<TestFixture()> _
Public Class StartTests

    <Test()> _
    Public Sub StartAuditsTheSampleDatabaseAndReportsItsFindings()
        Dim program As String = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../../CYVETOSQLAuditorWindowsUI/src/bin/Debug/net48/CYVETO.SQLAuditor.WindowsUI.exe"))
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            Dim start As New ProcessStartInfo("mono", """" & program & """")
            start.WorkingDirectory = folder
            start.UseShellExecute = False
            ' The program keeps its settings under the user's local application data: here, the test's folder.
            start.EnvironmentVariables("XDG_DATA_HOME") = folder
            start.RedirectStandardOutput = True
            Using run As Process = Process.Start(start)
                Dim output As String = run.StandardOutput.ReadToEnd()
                run.WaitForExit()
                Assert.AreEqual(0, run.ExitCode, output)
                StringAssert.Contains("Auditing SQLAuditorNorthwind on SQLAUDITOR", output)
                StringAssert.Contains("RedCross      1  15. Tables - Every table should have a primary key", output)
                StringAssert.Contains("RedCross      3  02. Naming - Object names should not contain spaces", output)
                StringAssert.Contains("GreenTick     0  39. Collation - The database collation should match the server collation", output)
            End Using
            StringAssert.Contains("EXEC sp_rename 'Order Notes', 'OrderNotes'", File.ReadAllText(Path.Combine(folder, "SQLAuditorFixScripts.sql")))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Test()> _
    Public Sub RefreshFillsTheCacheTablesFromTheSampleDatabase()
        Dim store As String = TestStore.Use()
        Try
            WindowsUI.RefreshSchemaProcess.RefreshSchema()

            Assert.AreEqual(6, CInt(TestStore.Scalar(store, "SELECT COUNT(*) FROM schemaTables")))
            Assert.AreEqual(35, CInt(TestStore.Scalar(store, "SELECT COUNT(*) FROM schemaColumns")))
            Assert.AreEqual(3, CInt(TestStore.Scalar(store, "SELECT COUNT(*) FROM schemaKeys")))
            Assert.AreEqual(1, CInt(TestStore.Scalar(store, "SELECT COUNT(*) FROM schemaKeys WHERE Name = 'FK_Orders_Customers' AND IsUpdateCascade AND IsDeleteCascade")))
            Assert.AreEqual("SQLAUDITOR", TestStore.Scalar(store, "SELECT ServerName FROM schemaServer"))
            Assert.AreEqual(Configuration.SAMPLES_DB_NAME, TestStore.Scalar(store, "SELECT DatabaseName FROM schemaDatabases WHERE DatabaseCurrent"))
            Assert.AreEqual(6, SQLServerCurr.Databases.Current.Tables.Count)
            Assert.IsTrue(Configuration.HasRefreshSchemaForSampleDatabase)
        Finally
            TestStore.Remove(store)
        End Try
    End Sub

End Class
End Namespace
