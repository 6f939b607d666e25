Imports System.IO
Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.Business.Rules
Imports CYVETO.SQLAuditor.Business.Schema
Imports CYVETO.SQLAuditor.Business.Wizards
Imports CYVETO.SQLAuditor.Common
Imports TELVIRIX.Scribe.Builder

''' <summary>
''' The program's start: checks the licence, stores the settings given, points the settings at the
''' local data store, restores the default options and selects the rules when asked, selects the
''' database (the sample database, or the one whose connection string is the argument), tests the
''' connection, prints the average time of its earlier refreshes, refreshes its schema, processes the selected
''' rules, prints each rule's title, status, problem count and problems and the results summary,
''' and writes the fix scripts of the rules with problems to a file; then counts the votes, shows
''' About, runs the index wizards asked for and starts the updater.
'''   CYVETO.SQLAuditor.WindowsUI.exe ["connection string"] [/set:Name=Value]... [/reset] [/select:RuleID=True|False]...
'''       [/vote:RuleID=Agreement]... [/about] [/clusteredindex[:Table.Column]] [/primarykey[:Table.Column]] [/update]
''' </summary>
Public Module Program

    Public Const ScriptFileName As String = "SQLAuditorFixScripts.sql"

    ''' <summary>The connection string of the sample database, from the settings.</summary>
    Private ReadOnly SampleDatabaseConnectionString As String = System.Configuration.ConfigurationManager.AppSettings("SampleDatabaseConnectionString")

    Public Function Main(ByVal args As String()) As Integer
        If Not CheckRego(False) Then Return 2
        UsageLogManager.SendUsageLoggingLogon()
        ' Tools>Options: stored before the rules load their options
        For Each setting As String In Switches(args, "/set")
            Dim pair As String() = setting.Split(New Char() {"="c}, 2)
            Configuration.SetConfigurationValue(pair(0), pair(1))
        Next
        UseLocalDataStore(Path.Combine(Application.StartupPath, System.Configuration.ConfigurationManager.AppSettings("AuditorDataFile")))
        ' Tools>Options, restore defaults
        If Switches(args, "/reset").Any() Then
            Configuration.ResetDefault()
            For Each rule As SQLAuditorRuleBase In gRuleCollection
                rule.ResetRuleOptions()
            Next
        End If
        ' the rules page's ticks, kept in the rule table for later runs
        For Each choice As String In Switches(args, "/select")
            Dim pair As String() = choice.Split(New Char() {"="c}, 2)
            CType(gRuleCollection.Item(pair(0)), SQLAuditorRuleBase).Selected = CBool(pair(1))
            gRuleCollection.SaveToRuleTable()
        Next

        SelectDatabase(args.FirstOrDefault(Function(arg) Not arg.StartsWith("/")))
        Dim answer As ESQLDMOTester = RefreshSchemaProcess.TestConnect()
        If answer <> ESQLDMOTester.OK Then
            Console.Error.WriteLine("The connection test answered {0}: {1}", answer, SQLDMOWorker.LastExceptionMessage)
            Return 1
        End If
        Try
            Console.WriteLine("Auditing {0} on {1}", WorkingDatabaseSettings.DatabaseName, WorkingDatabaseSettings.ServerName)
            Dim average As String = clsLocalDataHandling.SchemaDatabasesTimeGetAverage(WorkingDatabaseSettings.ServerName, WorkingDatabaseSettings.DatabaseName)
            If average <> String.Empty Then Console.WriteLine("A schema refresh of this database takes {0} on average", average)
        Catch ex As SqlClient.SqlException
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
        If RefreshSchemaProcess.RefreshSchemaAndProcessRuleForUnitTest(True, False) <> DialogResult.Yes Then Return 1

        Using scripts As New StreamWriter(ScriptFileName)
            For Each rule As SQLAuditorRuleBase In gRuleCollection
                If Not rule.Selected Then Continue For
                Dim problems As Integer = rule.RuleReportGeneratedResult.RecordsAffected
                Console.WriteLine("{0,-10} {1,4}  {2}", If(rule.IsProcessed, rule.Status.ToString(), "Error"), problems, rule.RuleTitle)
                If Not rule.IsProcessed Then Console.WriteLine("           {0}", rule.RuleReportGeneratedResult.Summary.Split(ControlChars.Lf)(0).Trim())
                If rule.IsProcessed AndAlso problems > 0 Then
                    For Each row As DataRow In rule.GetReportTable().Rows
                        Console.WriteLine("           {0}  {1}", row("Name"), row("Summary"))
                    Next
                End If
                ' a rule that the unregistered version disables has no script either
                If rule.IsProcessed AndAlso problems > 0 AndAlso rule.CanGenerateScript AndAlso Not rule.IsDisabledByRegistration Then
                    Try
                        scripts.WriteLine(FixScript(rule))
                    Catch ex As Exception
                        Console.WriteLine("           The script failed: {0}", ex.Message.Split(ControlChars.Lf)(0).Trim())
                    End Try
                End If
            Next
            Dim results As RuleCheckingResults = LoadStatusCombo(gRuleCollection.RuleTableForDisplay.DefaultView)
            Console.WriteLine("Problems {0}, good {1}, skipped {2}, not selected {3}", results.ProblemsNumber, results.GoodNumber, results.SkippedNumber, results.NotSelectedNumber)

            For Each vote As String In Switches(args, "/vote")
                Dim pair As String() = vote.Split(New Char() {"="c}, 2)
                Dim rule As SQLAuditorRuleBase = CType(gRuleCollection.Item(pair(0)), SQLAuditorRuleBase)
                rule.Vote(Configuration.CYVETOContactID, CType([Enum].Parse(GetType(ERuleAgreement), pair(1), True), ERuleAgreement))
                gRuleCollection.SaveToRuleTable()
                Console.WriteLine("Votes for {0}: agree {1}, disagree {2}, too hard to implement {3}, ignore {4}, don't understand {5}; agreement {6:P0}", _
                    rule.RuleTitle, rule.AgreeTimes, rule.DisagreeTimes, rule.TooHardToImplementTimes, rule.IgnoreTimes, rule.DontUnderstandTimes, rule.RuleAgreementPercent)
            Next
            If Switches(args, "/about").Any() Then About()

            If Switches(args, "/clusteredindex").Any() OrElse Switches(args, "/primarykey").Any() Then SQLSchemaIndex.PrepareClusteredIndexCandidateColumns()
            For Each choice As String In Switches(args, "/clusteredindex")
                Dim strategy As New ClusteredIndexStrategy
                strategy.ClusteredExcandidateMin = CInt(Configuration.ClusteredIndexFromPercentage.TrimEnd("%"c))
                strategy.ClusteredExcandidateMax = CInt(Configuration.ClusteredIndexToPercentage.TrimEnd("%"c))
                IndexWizard(strategy, choice, scripts)
            Next
            For Each choice As String In Switches(args, "/primarykey")
                IndexWizard(New PrimaryKeyStrategy, choice, scripts)
            Next
        End Using
        Console.WriteLine("Fix scripts written to {0}", Path.GetFullPath(ScriptFileName))
        If Switches(args, "/update").Any() Then AppUpdate()
        Return 0
    End Function

    ''' <summary>The values of the arguments /name and /name:value, in their order ("" for /name).</summary>
    Private Function Switches(ByVal args As String(), ByVal name As String) As IEnumerable(Of String)
        Return From arg In args Where arg.Equals(name, StringComparison.OrdinalIgnoreCase) OrElse arg.StartsWith(name & ":", StringComparison.OrdinalIgnoreCase) _
            Select arg.Substring(Math.Min(arg.Length, name.Length + 1))
    End Function

    ''' <summary>The fix script of a rule; the Timestamp and LastModified wizards need no choice and write theirs.</summary>
    Private Function FixScript(ByVal rule As SQLAuditorRuleBase) As String
        If TypeOf rule Is RuleTableMissingTimestamp Then Return CType(rule, RuleTableMissingTimestamp).GenerateScriptTimeStamp()
        If TypeOf rule Is RuleTableMissingLastModified Then Return CType(rule, RuleTableMissingLastModified).GenerateScriptLastModified()
        Return rule.ScriptGenerate()
    End Function

    ''' <summary>
    ''' The clustered index and primary key wizards: prints each column of the tables that the
    ''' strategy keeps, with its unique percentage and whether it is a candidate; for a choice
    ''' "Table.Column", writes the wizard's script for that column with the settings that the
    ''' schema gives (file group: the one most indexes use).
    ''' </summary>
    Private Sub IndexWizard(ByVal strategy As IndexStrategy, ByVal choice As String, ByVal scripts As TextWriter)
        Dim tables As DataTable = Nothing
        strategy.GetTableList(tables)
        tables.DefaultView.RowFilter = strategy.TableListRowFilter
        Console.WriteLine(strategy.ShowTablesMissingText)
        For Each table As DataRowView In tables.DefaultView
            Dim columns As DataTable = Nothing
            strategy.GetColumnList(columns, CStr(table("Name")))
            For Each column As DataRow In columns.Rows
                Console.WriteLine("  {0}.{1}  {2}%{3}", table("Name"), column("Name"), column("UniquePercentage"), If(CBool(column("IsCandidate")), "  candidate", String.Empty))
            Next
        Next
        If choice = String.Empty Then Return

        Dim tableName As String = choice.Substring(0, choice.LastIndexOf("."c))
        Dim columnName As String = choice.Substring(choice.LastIndexOf("."c) + 1)
        Dim fileGroup As String = "PRIMARY"
        SQLSchemaIndexList.GetIndexFileGroupList(fileGroup)
        Dim settings As New Hashtable
        settings("FileGroup") = fileGroup
        settings("IsNonUnique") = True
        ' a new primary key is clustered where the table has no clustered index
        settings("IsClustered") = True
        For Each index As SQLSchemaIndex In SQLServerCurr.Databases.Current.Tables(tableName).Indexes
            If index.IsClustered Then settings("IsClustered") = False
            If index.IsPrimaryKey Then
                settings("TableHasPrimaryKey") = True
                settings("PrimaryKeyIsClustered") = index.IsClustered
                If index.ColumnName = columnName Then settings("IsPrimaryKeyColumn") = True : settings("IsNonUnique") = False
            End If
        Next
        If TypeOf strategy Is ClusteredIndexStrategy Then
            scripts.WriteLine(CType(gRuleCollection.Item(ERuleID.RuleTableMissingClusteredIndex.ToString()), RuleTableMissingClusteredIndex).ScriptGenerate(tableName, columnName, settings))
        Else
            scripts.WriteLine(CType(gRuleCollection.Item(ERuleID.RuleTableMissingPrimaryKey.ToString()), RuleTableMissingPrimaryKey).ScriptGenerate(tableName, columnName, settings))
        End If
    End Sub

    ''' <summary>Points the settings, the Business part and the data layer at the local data file.</summary>
    Public Sub UseLocalDataStore(ByVal dataFile As String)
        Dim connectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dataFile
        Configuration.CnnStringForSSWSQLAuditorData2002 = connectionString
        gstrCnnStrAccessAuditorData = connectionString
        gRuleCollection = New SQLAuditorRuleCollection
    End Sub

    ''' <summary>Selects the database of the connection string, or the sample database without one.</summary>
    Public Sub SelectDatabase(ByVal connectionString As String)
        If String.IsNullOrEmpty(connectionString) Then
            Configuration.SampleDatabaseConnectionString = SampleDatabaseConnectionString
            Configuration.IsSampleDatabaseSelected = True
        Else
            Configuration.ConnectionString = connectionString
            Configuration.IsMyDatabaseSelected = True
        End If
        WorkingDatabaseSettings.CnnString = Configuration.CurrentConnectionString
    End Sub

End Module
