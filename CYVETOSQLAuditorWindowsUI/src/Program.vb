Imports System.IO
Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.Business.Rules
Imports CYVETO.SQLAuditor.Common

''' <summary>
''' The program's start: points the settings at the local data store, checks the licence, selects
''' the database (the sample database, or the one whose connection string is the argument),
''' refreshes its schema, processes the selected rules, prints each rule's title, status and
''' problem count, and writes the fix scripts of the rules with problems to a file.
'''   CYVETO.SQLAuditor.WindowsUI.exe ["connection string"]
''' </summary>
Public Module Program

    Public Const ScriptFileName As String = "SQLAuditorFixScripts.sql"

    ''' <summary>The connection string of the sample database, from the settings.</summary>
    Private ReadOnly SampleDatabaseConnectionString As String = System.Configuration.ConfigurationManager.AppSettings("SampleDatabaseConnectionString")

    Public Function Main(ByVal args As String()) As Integer
        UseLocalDataStore(Path.Combine(Application.StartupPath, System.Configuration.ConfigurationManager.AppSettings("AuditorDataFile")))
        If Not CheckRego(False) Then Return 2

        SelectDatabase(If(args.Length > 0, args(0), Nothing))
        Try
            Console.WriteLine("Auditing {0} on {1}", WorkingDatabaseSettings.DatabaseName, WorkingDatabaseSettings.ServerName)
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
                ' a rule that the unregistered version disables has no script either
                Dim disabled As Boolean = rule.IsDisabledInUnregisteredVersion AndAlso g_RegoStatus <> CYVETO.Framework.Registration.RegistrationStatus.Registered
                If rule.IsProcessed AndAlso problems > 0 AndAlso rule.CanGenerateScript AndAlso Not disabled Then
                    Try
                        scripts.WriteLine(rule.ScriptGenerate())
                    Catch ex As Exception
                        Console.WriteLine("           The script failed: {0}", ex.Message.Split(ControlChars.Lf)(0).Trim())
                    End Try
                End If
            Next
        End Using
        Console.WriteLine("Fix scripts written to {0}", Path.GetFullPath(ScriptFileName))
        Return 0
    End Function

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
