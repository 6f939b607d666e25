Imports System.Windows.Forms
Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.Business.Rules
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.UnitTests.RuleProcessing
Imports System.Data.OleDb
Imports System.Text

Namespace RuleProcessing
<TestFixture()> _
Public Class RuleProcessTests

#Region " Public Methods "

    <Test()> _
    Public Sub ProcessAllRulesTest()

        ' Logs the working, sample and rule-data connection strings, so a failing run shows which
        ' databases it used.
        Console.WriteLine("Working CnnString:" & _
                         WorkingDatabaseSettings.CnnString)

        Console.WriteLine("Sample CnnString:" & _
                          Configuration.SampleDatabaseConnectionString)

        Console.WriteLine("AccessMDB CnnString:" & _
                          basCYVETOGeneral.gstrCnnStrAccessAuditorData)

#Region " Process Rules "

        Console.WriteLine("Processing rules...")

        ' First pass: the first argument is False here and True in the later pass, which the log
        ' calls a schema refresh. Only a Yes result counts as success.
        Dim result As DialogResult = WindowsUI.RefreshSchemaProcess.RefreshSchemaAndProcessRuleForUnitTest(False, True)
        If result <> Windows.Forms.DialogResult.Yes Then
            Assert.Fail("Processing rules failed!")
        End If

        Console.WriteLine("Processing rules... done.")

#End Region

#Region " Run scripts for rules "

        Console.WriteLine("Running Scripts...")

        ' The first pass leaves the evaluated rules in this shared global collection.
        Dim ruleCollection = basCYVETOGeneral.gRuleCollection

        Dim rule As SQLAuditorRuleBase
        For Each rule In ruleCollection
            ' A fix script runs only for a rule that found problems and is marked to run its script.
            ' The rule must also not need a schema refresh before generating the script, and its
            ' explanation of why the script can't always run must be blank.
            If rule.Status = ERuleStatus.RedCross AndAlso rule.IsRunScript AndAlso _
            Not rule.NeedToRefreshSchemaBeforeGenerateScript AndAlso _
            rule.HTMLMessageWhyScriptCantAlwaysRun.Trim() = String.Empty Then

                Console.WriteLine(String.Format("Running Script of rule '{0}'...", _
                                                rule.RuleTitle))
                Dim executeSQLResult = UnitTestUtility.RunScript(rule.ScriptGenerate())
                ' RunScript returns an empty string on success. A failure is only logged and not
                ' asserted, so the final problem check decides the outcome.
                If executeSQLResult <> String.Empty Then
                    Console.WriteLine(String.Format("{0} failed: {1}", rule.RuleTitle, _
                                                     executeSQLResult))
                End If

            End If

        Next

        Console.WriteLine("Running Scripts... done.")

#End Region

#Region " Refresh the schema and process rules once again and check problems "

        Console.WriteLine("Refreshing schema and re-processing rules...")

        ' Second pass with the first argument True, so the rule results reflect the database after
        ' the scripts changed it.
        result = WindowsUI.RefreshSchemaProcess.RefreshSchemaAndProcessRuleForUnitTest(True, True)
        If result <> Windows.Forms.DialogResult.Yes Then
            Assert.Fail("Refreshing schema and processing rules failed!")
        End If

        Console.WriteLine("Refreshing schema and re-processing rules... done.")


        Console.WriteLine("Checking if the problems have been fixed...")

        Dim summaryTable As New DataTable("Summary")
        ' Fills summaryTable from the summary query in the rule data store. A count above zero
        ' fails the test, and the log format reads each row's first column as the finder and its
        ' second as the problem count.
        Dim problemCount As Integer = clsLocalDataHandling.GetTableFromAccessDB(summaryTable, _
                       "qryReportSummary_Problems", Data.CommandType.StoredProcedure)

        If problemCount > 0 Then
            Dim logBuilder = New StringBuilder()

            Dim problemRow As DataRow
            For Each problemRow In summaryTable.Rows
                logBuilder.AppendLine(String.Format("{0} found {1} problem(s);", _
                    problemRow.Item(0), problemRow.Item(1)))
            Next

            Assert.Fail(logBuilder.ToString())
        End If

        Console.WriteLine("Checking if the problems have been fixed... done.")

#End Region

    End Sub

#End Region

End Class

End Namespace
