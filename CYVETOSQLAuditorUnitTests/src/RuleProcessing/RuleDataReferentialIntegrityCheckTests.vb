Imports NUnit.Framework
Imports CYVETO.SQLAuditor.Business
Imports CYVETO.SQLAuditor.Business.Rules
Imports CYVETO.SQLAuditor.Common
Imports System.Data.OleDb

Namespace RuleProcessing
<TestFixture()> _
Public Class RuleDataReferentialIntegrityCheckTests

    <Test()> _
    Public Sub TestRuleDataReferentialIntegrityCheck()

        ' Marks the test ignored, not failed, when the sample database schema has not been
        ' refreshed, as the Ignore message asks.
        If Not Configuration.HasRefreshSchemaForSampleDatabase Then
            Console.WriteLine("Didn't Refresh sample database schema.")
            Assert.Ignore("Cannot run Rule DataReferentialIntegrityCheck Test - please refresh schema for sample database and then try again.")
            Exit Sub
        End If

        ' Selects the row for this one fixed RuleID, joined to its category name, and only if the
        ' rule is enabled.
        Dim getRuleByID As String = "SELECT tblRule.*, tblRuleCategory.CategoryName " + _
                                  "FROM tblRule INNER JOIN tblRuleCategory " + _
                                  "ON tblRuleCategory.CategoryID=tblRule.CategoryID " + _
                                  "WHERE IsEnabled=True AND RuleID='RuleDataReferentialIntegrityCheck'" + _
                                  "ORDER BY SortOrder"

        ' The working connection string is global state. It is saved here and restored in Finally,
        ' so later tests see the original value.
        Dim tempworkdDBCNNStr As String = WorkingDatabaseSettings.CnnString

        ' Points the rule at the sample database, or at the configured default when no sample
        ' connection string is set.
        WorkingDatabaseSettings.CnnString = CStr(IIf(Configuration.SampleDatabaseConnectionString = String.Empty _
                                                        , Configuration.SampleConnectionStringDefaultValue, Configuration.SampleDatabaseConnectionString))

        ' The rule's metadata is read over a separate OLE DB connection to the auditor data store,
        ' not from the audited database.
        Dim ruleCnn As New OleDbConnection(Configuration.CnnStrAccessAuditorData)
        Dim rulecmd As New OleDbCommand(getRuleByID, ruleCnn)

        Try
            ruleCnn.Open()

            Dim dr As OleDbDataReader = rulecmd.ExecuteReader

            Dim rule As SQLAuditorRuleBase = New RuleDataReferentialIntegrityCheck

            Dim strRuleID As String

            ' Copies the row's metadata onto the rule. If no row matches, the rule keeps its
            ' defaults and the generation calls below still run.
            While dr.Read()

                strRuleID = CStr(dr.Item("RuleID"))
                rule.RuleID = CStr(dr.Item("RuleID"))
                rule.Selected = CBool(dr.Item("HasToBeProcessed"))
                rule.CategoryName = dr.Item("CategoryName").ToString
                rule.CategoryID = CInt(dr.Item("CategoryID"))
                rule.ReasonURL = dr.Item("ReasonURL").ToString
                rule.RuleTitle = dr.Item("Title").ToString
                rule.RuleDescription = dr.Item("Description").ToString
                rule.ScriptActionDescription = dr.Item("ScriptActionDescription").ToString

            End While

            ' Generating the report and then the script must complete without an exception.
            rule.ReportGenerate()

            rule.ScriptGenerate()

            rule = Nothing

            Assert.IsTrue(True)

        Catch odbEx As OleDbException
            Console.WriteLine(odbEx.Message)
            If Not Configuration.HasRefreshSchemaForSampleDatabase Then
                Console.WriteLine("Didn't Refresh sample database schema. (Exception)")
                Assert.Ignore()
            Else
                Throw
            End If

        Finally
            ruleCnn.Close()
            WorkingDatabaseSettings.CnnString = tempworkdDBCNNStr
        End Try

    End Sub

End Class
End Namespace
