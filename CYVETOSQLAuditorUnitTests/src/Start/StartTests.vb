' Runs the built program as a separate process and checks its console output, fix script file,
' usage logs and stored settings. OneTimeSetUp copies the program into a temporary folder and
' audits the sample database once; several tests only read what that run left. Other tests run the
' program again through Run with switches. They use either the same folder, where votes, rule
' selections and the script file persist between runs, or a subfolder, so that changed settings
' stay apart. The last two tests refresh in process against a test store of their own.
Imports System.Data
Imports System.Diagnostics
Imports System.IO
Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.Common

Namespace Start
<TestFixture()> _
Public Class StartTests

    ''' <summary>A copy of the program, with a data store of its own; the output and fix scripts of a plain audit.</summary>
    Private m_folder As String
    ''' <summary>
    ''' Holds standard output with standard error appended; later runs write their own variables and
    ''' leave this one unchanged.
    ''' </summary>
    Private m_output As String
    ''' <summary>
    ''' Later runs overwrite the script file but not this copy of it.
    ''' </summary>
    Private m_scripts As String

    <OneTimeSetUp()> _
    Public Sub CopyTheProgramAndAudit()
        m_folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_folder)
        ' This is the program's build output, five folders above the test directory; .mdb files
        ' are skipped, so the copy starts without the build's data file.
        Dim program As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "../../../../../CYVETOSQLAuditorWindowsUI/src/bin/Debug/net48")
        For Each file As String In Directory.GetFiles(program)
            If Not file.EndsWith(".mdb") Then System.IO.File.Copy(file, Path.Combine(m_folder, Path.GetFileName(file)))
        Next
        ' With no arguments, Main selects the sample database; the output is the failure message,
        ' so a nonzero exit shows what the program printed.
        Assert.AreEqual(0, Run(m_folder, m_output), m_output)
        ' Main writes the script file relative to its working directory, which Run sets to this
        ' folder.
        m_scripts = File.ReadAllText(Path.Combine(m_folder, "SQLAuditorFixScripts.sql"))
    End Sub

    <OneTimeTearDown()> _
    Public Sub RemoveTheCopy()
        ' Deletes the copy along with every subfolder, usage log and settings file the runs made.
        Directory.Delete(m_folder, True)
    End Sub

    ''' <summary>Runs the program in the folder, which also holds its settings; returns the exit code.</summary>
    Private Function Run(ByVal folder As String, ByRef output As String, ByVal ParamArray args As String()) As Integer
        ' The executable always comes from m_folder, while the folder argument sets only the
        ' working directory and settings home; each argument is quoted, so {"/set:A=B", "/reset"}
        ' becomes "...exe" "/set:A=B" "/reset".
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(m_folder, "CYVETO.SQLAuditor.WindowsUI.exe") & """ " & String.Join(" ", Array.ConvertAll(args, Function(arg) """" & arg & """")))
        start.WorkingDirectory = folder
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        start.RedirectStandardError = True
        ' The program keeps its settings under the user's local application data: here, the folder.
        start.EnvironmentVariables("XDG_DATA_HOME") = folder
        Using program As Process = Process.Start(start)
            ' Standard error is drained in the background while standard output is read, so
            ' neither pipe can fill and stall the program; all of standard error ends up after
            ' standard output.
            Dim errors = program.StandardError.ReadToEndAsync()
            output = program.StandardOutput.ReadToEnd() & errors.Result
            program.WaitForExit()
            ' Main returns 2 when the licence check fails, and 1 when the connection test, the
            ' server queries or the refresh fail; otherwise it returns 0.
            Return program.ExitCode
        End Using
    End Function

    <Test()> _
    Public Sub StartAuditsTheSampleDatabaseAndReportsItsFindings()
        Dim nl As String = Environment.NewLine
        StringAssert.Contains("Auditing SQLAuditorNorthwind on SQLAUDITOR", m_output)
        ' Each status line is "{0,-10} {1,4}  {2}": RedCross is padded to 10 characters, then a
        ' space, then 1 right-aligned in 4, which gives six spaces before the count. Problem lines
        ' are an 11-space indent, the name, two spaces and the summary.
        StringAssert.Contains("RedCross      1  15. Tables - Every table should have a primary key" & nl & "           OrderLines  Table: [OrderLines] does not have Primary Key" & nl, m_output)
        StringAssert.Contains("RedCross      3  02. Naming - Object names should not contain spaces" & nl & "           Order Notes  Table [Order Notes] has a space in its name" & nl, m_output)
        ' The summary follows 13 spaces: the 11 of the indent plus the 2 after an empty name.
        StringAssert.Contains("RedCross      1  03. Naming - Object names should not be reserved words" & nl & "             This rule is disabled in the unregistered version of SQL Auditor." & nl, m_output)
        StringAssert.Contains("GreenTick     0  39. Collation - The database collation should match the server collation", m_output)
        StringAssert.Contains("RedCross      9  10. Columns - Character columns that allow nulls should not hold empty strings" & nl & "           CustomerDemographicsHistoryArchive  Column [Description] allows empty strings" & nl, m_output)
        StringAssert.Contains("Index [CompanyName] does not start with any of these prefixes [IX]", m_output)
        ' An index whose name already starts with the IX prefix must not be reported.
        StringAssert.DoesNotContain("Index [IX_Customers_rowguid] does not start", m_output)
        StringAssert.Contains("EXEC sp_rename 'Order Notes', 'OrderNotes'", m_scripts)
        StringAssert.IsMatch("UPDATE \[dbo\]\.\[Customers\]\s+SET \[CompanyName\] = LTRIM", m_scripts)
        StringAssert.IsMatch("UPDATE \[dbo\]\.\[Customers\]\s+SET \[ContactName\] = SUBSTRING", m_scripts)
        ' Main skips the script of any rule that IsDisabledByRegistration marks, so rule 03 leaves
        ' nothing in the file.
        StringAssert.DoesNotContain("03. Naming", m_scripts)
    End Sub

    <Test()> _
    Public Sub StartPrintsTheSummaryAndWritesTheUsageLogs()
        StringAssert.Contains("Problems 34, good 10, skipped 0, not selected 0", m_output)
        ' All usage log files are joined, so the test does not depend on which file holds which
        ' job.
        Dim jobs As String = String.Join(" ", Array.ConvertAll(Directory.GetFiles(Path.Combine(m_folder, "UsageLog")), AddressOf File.ReadAllText))
        For Each job As String In New String() {"Logon", "RefreshSchema", "Rules"}
            StringAssert.Contains("<JobType>" & job & "</JobType>", jobs)
        Next
        ' Ten succeeded rules, matching "good 10" in the summary line.
        StringAssert.Contains("<RulesSucceed>10</RulesSucceed>", jobs)
    End Sub

    <Test()> _
    Public Sub TimestampAndLastModifiedWizardsWriteTheirScripts()
        ' FixScript sends these two rules to their wizard generators instead of ScriptGenerate.
        StringAssert.Contains("PRINT 'Adding Timestamp Column [TimeStamp] to table [OrderLines]'", m_scripts)
        StringAssert.Contains("ADD [LastModified] DateTime NOT NULL CONSTRAINT [DF_Orders_LastModified] DEFAULT (getdate())", m_scripts)
    End Sub

    <Test()> _
    Public Sub ConnectionTestRefusesAWrongPassword()
        Dim output As String = Nothing
        ' An argument without a slash is taken as the connection string; the failed connection
        ' test is written to standard error, which Run appends to the output.
        Assert.AreEqual(1, Run(m_folder, output, "Data Source=(local);Initial Catalog=SQLAuditorNorthwind;User ID=sa;Password=wrong"))
        StringAssert.Contains("The connection test answered LoginFailed: [Microsoft][ODBC SQL Server Driver][SQL Server]Login failed for user 'sa'.", output)
    End Sub

    <Test()> _
    Public Sub SetValueIsKeptForTheNextRun()
        ' A subfolder used as both working directory and settings home keeps these settings out of
        ' the runs in m_folder.
        Dim folder As String = Path.Combine(m_folder, "set")
        Directory.CreateDirectory(folder)
        Dim output As String = Nothing
        ' Main stores the /set values before it opens the local data store and loads the rules, so
        ' they take effect in this run; the second run, with no switches, shows they were kept.
        Assert.AreEqual(0, Run(folder, output, "/set:DatabaseCollation=Latin1_General_BIN", "/set:RuleColumnConsistentPrimaryKey_IsDefaultSuffix=False", "/set:RuleColumnConsistentPrimaryKey_OtherSuffix=Key", "/set:RuleCheckInvalidCharactersInData_InvalidCharacterString=%"))
        Assert.AreEqual(0, Run(folder, output))
        StringAssert.Contains("RedCross     11  40. Collation - The database collation should match the collation defined in Tools>Options", output)
        ' With the default suffix off and the other suffix set to Key, the primary key rule
        ' expects the column OrdersKey in Orders.
        StringAssert.Contains("Orders  Column [OrdersKey] does not exist.", output)
        StringAssert.Contains("GreenTick     0  34. Data - Text should not hold invalid characters", output)
    End Sub

    <Test()> _
    Public Sub RuleSelectionIsKeptForTheNextRun()
        Dim output As String = Nothing
        ' This run shares m_folder, so the selection is saved in that copy's rule table; the last
        ' run sets it back to True for the other tests.
        Assert.AreEqual(0, Run(m_folder, output, "/select:RuleTableMissingPrimaryKey=False"))
        Assert.AreEqual(0, Run(m_folder, output))
        StringAssert.Contains("not selected 1", output)
        StringAssert.DoesNotContain("15. Tables", output)
        ' Selections are applied before the rules run, so this same run already reports rule 15
        ' again.
        Assert.AreEqual(0, Run(m_folder, output, "/select:RuleTableMissingPrimaryKey=True"))
        StringAssert.Contains("RedCross      1  15. Tables - Every table should have a primary key", output)
        StringAssert.Contains("not selected 0", output)
    End Sub

    <Test()> _
    Public Sub ResetStoresTheDefaultOptions()
        Dim folder As String = Path.Combine(m_folder, "reset")
        Directory.CreateDirectory(folder)
        Dim output As String = Nothing
        ' Main applies /set before /reset, so CommandTimeout 5 is stored first and then replaced
        ' by the default of 30.
        Assert.AreEqual(0, Run(folder, output, "/set:CommandTimeout=5", "/reset"))
        Dim settings As String = File.ReadAllText(Path.Combine(folder, "SQLAuditor/ConfigurationStore.xml"))
        StringAssert.Contains("<item key=""CommandTimeout"" value=""30"" />", settings)
        StringAssert.Contains("<item key=""DatabaseCollation"" value=""SQL_Latin1_General_CP1_CS_AS"" />", settings)
        ' After the reset, the collation in the options differs from the sample database's, and
        ' the collation rule reports it.
        StringAssert.Contains("is different from collation [SQL_Latin1_General_CP1_CS_AS] defined in Tools > Options", output)
    End Sub

    <Test()> _
    Public Sub AboutShowsTheLicenceComponentsText()
        Dim output As String = Nothing
        Assert.AreEqual(0, Run(m_folder, output, "/about"))
        ' Expects the version line, a new line, then the licence's unregistered state.
        StringAssert.Contains("CYVETO SQL Auditor 0.0.0.0" & Environment.NewLine & "Unregistered (trial)", output)
    End Sub

    <Test()> _
    Public Sub UpdateStartsTheUpdaterBesideTheProgram()
        Dim output As String = Nothing
        Assert.AreEqual(0, Run(m_folder, output, "/update"))
        StringAssert.Contains("WiseUpdt: no update source is reachable from here", output)
    End Sub

    <Test()> _
    Public Sub SecondRunPrintsTheAverageRefreshTimeOfTheFirst()
        Dim output As String = Nothing
        ' The setup run had no earlier refresh to average, so it printed no such line.
        StringAssert.DoesNotContain("on average", m_output)
        Assert.AreEqual(0, Run(m_folder, output))
        ' The setup run's refresh is now on record, so this run has an average to print.
        StringAssert.Contains("A schema refresh of this database takes 0:00:0", output)
    End Sub

    <Test()> _
    Public Sub VoteIsCountedAndSaved()
        Dim output As String = Nothing
        ' The agreement name is parsed ignoring case and saved to the rule table before the counts
        ' are printed.
        Assert.AreEqual(0, Run(m_folder, output, "/vote:RuleTableMissingPrimaryKey=Agree"))
        ' The assertion stops at the number, because the P0 format's percent sign and spacing vary
        ' with culture.
        StringAssert.Contains("Votes for 15. Tables - Every table should have a primary key: agree 1, disagree 0, too hard to implement 0, ignore 0, don't understand 0; agreement 100", output)
        Dim store As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(m_folder, "SSWSQLAuditorData2002.mdb")
        ' Reads the copy's data file directly; the expected 1 also assumes no earlier vote was
        ' saved in m_folder.
        Assert.AreEqual(1, CInt(TestStore.Scalar(store, "SELECT AgreeTimes FROM tblRule WHERE RuleID = 'RuleTableMissingPrimaryKey'")))
    End Sub

    <Test()> _
    Public Sub ClusteredIndexWizardListsTheCandidatesAndScriptsTheChosenColumn()
        Dim output As String = Nothing
        ' Switches yields "OrderLines.OrderID", which IndexWizard splits at the last dot into
        ' table and column.
        Assert.AreEqual(0, Run(m_folder, output, "/clusteredindex:OrderLines.OrderID"))
        ' Each listed column is two spaces, table.column, two spaces and the unique percentage,
        ' with "  candidate" added for candidates.
        StringAssert.Contains("Tables without Clustered Index" & Environment.NewLine & "  OrderLines.OrderID  38%  candidate" & Environment.NewLine, output)
        StringAssert.Contains("  OrderLines.Quantity  100%" & Environment.NewLine, output)
        ' The run has just rewritten the script file, so the file is read again rather than taken
        ' from m_scripts.
        StringAssert.Contains("CREATE CLUSTERED INDEX [IXOrderLines_OrderID]", File.ReadAllText(Path.Combine(m_folder, "SQLAuditorFixScripts.sql")))
    End Sub

    <Test()> _
    Public Sub PrimaryKeyWizardListsTheCandidatesAndScriptsTheChosenColumn()
        Dim output As String = Nothing
        Assert.AreEqual(0, Run(m_folder, output, "/primarykey:OrderLines.Quantity"))
        StringAssert.Contains("Tables without Primary Key" & Environment.NewLine & "  OrderLines.OrderID  38%" & Environment.NewLine, output)
        StringAssert.Contains("  OrderLines.Quantity  100%  candidate", output)
        ' OrderLines has no clustered index, so IndexWizard keeps IsClustered True and the new key
        ' is scripted as clustered.
        StringAssert.Contains("ADD CONSTRAINT [PKOrderLines_Quantity] PRIMARY KEY CLUSTERED", File.ReadAllText(Path.Combine(m_folder, "SQLAuditorFixScripts.sql")))
    End Sub

    <Test()> _
    Public Sub RefreshFillsTheCacheTablesFromTheSampleDatabase()
        ' Uses a store of its own, so the counts below come only from this refresh; the Finally
        ' removes it and restores the shared store.
        Dim store As String = TestStore.Use()
        Try
            WindowsUI.RefreshSchemaProcess.RefreshSchema()

            Assert.AreEqual(6, CInt(TestStore.Scalar(store, "SELECT COUNT(*) FROM schemaTables")))
            Assert.AreEqual(35, CInt(TestStore.Scalar(store, "SELECT COUNT(*) FROM schemaColumns")))
            Assert.AreEqual(3, CInt(TestStore.Scalar(store, "SELECT COUNT(*) FROM schemaKeys")))
            Assert.AreEqual(1, CInt(TestStore.Scalar(store, "SELECT COUNT(*) FROM schemaKeys WHERE Name = 'FK_Orders_Customers' AND IsUpdateCascade AND IsDeleteCascade")))
            Assert.AreEqual("SQLAUDITOR", TestStore.Scalar(store, "SELECT ServerName FROM schemaServer"))
            Assert.AreEqual(Configuration.SAMPLES_DB_NAME, TestStore.Scalar(store, "SELECT DatabaseName FROM schemaDatabases WHERE DatabaseCurrent"))
            ' The in-memory schema shows the same six tables as the cache rows.
            Assert.AreEqual(6, SQLServerCurr.Databases.Current.Tables.Count)
            Assert.IsTrue(Configuration.HasRefreshSchemaForSampleDatabase)
        Finally
            TestStore.Remove(store)
        End Try
    End Sub

    <Test()> _
    Public Sub RefreshOfAVersion7ServerGoesThroughItsBranch()
        Dim tests As String = TestContext.CurrentContext.TestDirectory
        Dim data As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        ' Starts a separate SQL Server process from the test directory on port 14330, answering as
        ' version 7.00.1063, with its data in a temporary folder and the sample database created
        ' from its script.
        Dim server As New ProcessStartInfo("mono", String.Format("""{0}"" --port=14330 --version=7.00.1063 ""--data={1}"" ""--create=SQLAuditorNorthwind={2}""", _
            Path.Combine(tests, "SqlServerStandIn.exe"), data, Path.Combine(tests, "DatabaseSQLScripts/Samples/SQLAuditorNorthwind.sql")))
        server.UseShellExecute = False
        server.RedirectStandardOutput = True
        Dim store As String = TestStore.Use()
        Using standIn As Process = Process.Start(server)
            Try
                ' Blocks until the server prints its listening line, so no connection is tried
                ' before the server accepts them.
                Do Until standIn.StandardOutput.ReadLine().Contains("listening")
                Loop
                WorkingDatabaseSettings.CnnString = "Data Source=127.0.0.1,14330;Initial Catalog=SQLAuditorNorthwind;User ID=sa;Password=sa"
                Dim schema As DataSet = New TELVIRIX.Scribe.Builder.DataSetBuilder().BuildDataSet("127.0.0.1,14330", Configuration.SAMPLES_DB_NAME, "sa", "sa", String.Empty)
                ' A version 7 server gives compatibility level 70, which the refresh below stores
                ' as "70".
                Assert.AreEqual("SQLDMOCompLvl_70", schema.Tables("Databases").Rows(0)("Version"))

                WindowsUI.RefreshSchemaProcess.RefreshSchema()
                Assert.AreEqual(6, CInt(TestStore.Scalar(store, "SELECT COUNT(*) FROM schemaTables")))
                Assert.AreEqual(35, CInt(TestStore.Scalar(store, "SELECT COUNT(*) FROM schemaColumns")))
                Assert.AreEqual("70", TestStore.Scalar(store, "SELECT Version FROM schemaDatabases WHERE DatabaseCurrent"))
            Finally
                ' Kill and WaitForExit end the server before its data folder is deleted; Remove
                ' then restores the shared store and, through SelectDatabase, the sample
                ' connection string.
                standIn.Kill()
                standIn.WaitForExit()
                Directory.Delete(data, True)
                TestStore.Remove(store)
            End Try
        End Using
    End Sub

End Class
End Namespace
