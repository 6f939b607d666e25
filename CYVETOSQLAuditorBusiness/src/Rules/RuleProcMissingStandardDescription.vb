Option Compare Text

Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema

Namespace Rules
    ''' <summary>
    ''' Checks every stored procedure not excluded by prefix against a configured regular
    ''' expression. Procedures whose CREATE script does not match are reported. When a script is
    ''' generated, the configured standard description is inserted right after the procedure's AS
    ''' keyword.
    ''' </summary>
    Public Class RuleProcMissingStandardDescription
        Inherits SQLAuditorRuleBase


#Region " Business Members & Properties "
        ''' <summary>
        ''' Singleline lets "." cross line breaks, so a pattern can span a header of several lines.
        ''' IgnoreCase ignores letter case. A new Regex is built on each call, and a malformed
        ''' configured pattern makes the Regex constructor throw ArgumentException.
        ''' </summary>
        Private Function IsMatchStandard(ByVal strProcScript As String, ByVal strRegex As String) As Boolean
            Dim RegexObj As New Regex(strRegex, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Return RegexObj.Match(strProcScript).Success
        End Function

        Private Sub AddReport(ByVal procID As Integer, ByVal strProcName As String, ByVal strProcScript As String)
            ' " ..." is appended; the insert takes the text as a parameter, quotes as they are.
            ' The whole procedure script is passed on; nothing here shortens it.
            Dim strReportSummary As String = strProcScript.ToString + " ..."
            InsertReportRow(procID.ToString, strProcName, strReportSummary)
        End Sub

        ''' <summary>
        ''' Only the current database is read. A procedure is skipped if its name matches an
        ''' excluded prefix or its CREATE script matches the standard pattern. Every other procedure
        ''' gets one report row, keyed by its ID, with its escaped script as the summary.
        ''' </summary>
        Public Overrides Function ReportGenerate() As Common.ReportGenerateResult

            Dim CurrentSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            Dim strProcIntro As String = clsLocalDataHandling.GetStandardProcDescription()

            Dim RegexStandard As String = clsLocalDataHandling.GetStandardProcDescriptionRegex()

            For Each CurrentSQLSchemaStoredProcedure As SQLSchemaStoredProcedure In CurrentSQLSchemaDatabase.StoredProcedures
                If Not Me.IsExcludedStoredProcedure(CurrentSQLSchemaStoredProcedure.Name) Then
                    ' The same Create script and the same pattern test are used in ScriptGenerate,
                    ' so the procedures reported here are the ones that method rewrites, apart
                    ' from those whose text has no AS.
                    Dim strCurrentScript As String = CurrentSQLSchemaStoredProcedure.Script(SQLScriptType.Create)
                    If Me.IsMatchStandard(strCurrentScript, RegexStandard) Then
                        Continue For
                    Else
                        Me.AddReport(CurrentSQLSchemaStoredProcedure.ID, CurrentSQLSchemaStoredProcedure.Name, strCurrentScript)
                    End If
                End If
            Next

        End Function

        ''' <summary>
        ''' For each procedure that fails the pattern, this emits a PRINT line, a commented-out
        ''' sp_depends call, a DROP PROCEDURE and the procedure text with the standard description
        ''' inserted. The header and footer wrap all of them.
        ''' </summary>
        Public Overrides Function ScriptGenerate() As String
            Dim sqlScript As SQLScript = Me.GetSQLScirptBuilder()
            sqlScript.AppendHeader(Me.RuleTitle, Me.ScriptActionDescription, Nothing, True)

            Dim CurrentSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            'fix the standard comment
            Dim strProcIntro As String = clsLocalDataHandling.GetStandardProcDescription()

            Dim RegexStandard As String = clsLocalDataHandling.GetStandardProcDescriptionRegex()
            ' The word boundaries stop AS from matching inside longer words. In "GetLAST" the
            ' letters "AS" sit between word characters, so they are not a match.
            Dim strRegexAs As String = "\bAS\b"

            For Each CurrentSQLSchemaStoredProcedure As SQLSchemaStoredProcedure In CurrentSQLSchemaDatabase.StoredProcedures
                If Not Me.IsExcludedStoredProcedure(CurrentSQLSchemaStoredProcedure.Name) Then
                    Dim strCurrentScript As String = CurrentSQLSchemaStoredProcedure.Script(SQLScriptType.Create)
                    'fix the standard comment
                    If Me.IsMatchStandard(strCurrentScript, RegexStandard) Then
                        Continue For
                    Else
                        'Create a new script
                        Dim CurrentRegexBegin As New Regex(strRegexAs, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                        ' The split point is searched in the SQLScript property, not in the Create
                        ' script that was tested against the pattern.
                        Dim mc As MatchCollection = CurrentRegexBegin.Matches(CurrentSQLSchemaStoredProcedure.SQLScript)
                        If mc.Count > 0 Then
                            Dim matchStartIndex As Integer = 0
                            ' This counts whole-word AS occurrences in the procedure name and
                            ' skips that many matches in the text. For a name "Copy AS Draft" the
                            ' count is 1, so the second AS in the text becomes the split point.
                            ' For a plain name the count is 0 and the first AS is used.
                            matchStartIndex = matchStartIndex + System.Text.RegularExpressions.Regex.Matches(CurrentSQLSchemaStoredProcedure.Name, strRegexAs, System.Text.RegularExpressions.RegexOptions.IgnoreCase).Count
                            ' The first part ends just after the chosen AS, so it keeps the
                            ' keyword. The second part starts right after it.
                            Dim subSQLScriptBegin As String = CurrentSQLSchemaStoredProcedure.SQLScript.Substring(0, mc.Item(matchStartIndex).Index + mc.Item(matchStartIndex).Length)
                            Dim subSQLScriptEnd As String = CurrentSQLSchemaStoredProcedure.SQLScript.Substring(mc.Item(matchStartIndex).Index + mc.Item(matchStartIndex).Length)

                            ' Example: "CREATE PROCEDURE x AS SELECT 1" becomes "CREATE PROCEDURE
                            ' x AS", a newline, the standard description, a newline, then " SELECT
                            ' 1".
                            Dim NewSQLScript As String = _
                            subSQLScriptBegin + _
                            Environment.NewLine + strProcIntro + _
                            Environment.NewLine + subSQLScriptEnd

                            sqlScript.AppendPrintStatement(String.Concat("Adding standard comments for stored procedure [", CurrentSQLSchemaStoredProcedure.Name, "]"))
                            ' The sp_depends call is written as a T-SQL comment, so running the
                            ' script never executes it.
                            sqlScript.Append("--EXEC sp_depends '" & CurrentSQLSchemaStoredProcedure.Name & "'" & Environment.NewLine)
                            ' An empty owner falls back to dbo. Under Option Compare Text this "="
                            ' test is a text comparison.
                            sqlScript.Append(Environment.NewLine + String.Format("DROP PROCEDURE [{0}].[{1}]", IIf(CurrentSQLSchemaStoredProcedure.Owner = "", "dbo", CurrentSQLSchemaStoredProcedure.Owner), CurrentSQLSchemaStoredProcedure.Name) + Environment.NewLine)
                            sqlScript.Append(NewSQLScript)
                        Else
                            'Continue for do nothing
                            Continue For
                        End If
                    End If
                End If
            Next

            sqlScript.AppendFooter()

            Return sqlScript.ToString

        End Function
#End Region


        ''' <summary>
        ''' This rule always returns False here, whatever ScriptGenerate can produce.
        ''' </summary>
        Public Overrides ReadOnly Property CanGenerateScript() As Boolean
            Get
                Return False
            End Get
        End Property


        ''' <summary>
        ''' False keeps this rule available in the unregistered version.
        ''' </summary>
        Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' No wizard is offered: the description is empty and StartWizard returns False.
        ''' </summary>
        Public Overrides ReadOnly Property WizardDescription() As String
            Get
                Return String.Empty
            End Get
        End Property

        Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
            'This Rule is Not Implement in a Wizard
            Return False
        End Function


        ''' <summary>
        ''' Marks the stored-procedure and view collections as stale after the script runs. The next
        ''' IsRefreshRequired call then returns True.
        ''' </summary>
        Public Overrides Sub ScriptHasBeenRun()
            Dim thisSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            thisSQLSchemaDatabase.StoredProcedures.IsSchemaCurrent = False
            thisSQLSchemaDatabase.Views.IsSchemaCurrent = False
        End Sub

        ''' <summary>
        ''' Returns True if the database itself, its stored procedures or its views are not current.
        ''' These are the same flags that ScriptHasBeenRun clears, plus the database-level one.
        ''' </summary>
        Public Overrides Function IsRefreshRequired() As Boolean
            Dim thisSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            If Not thisSQLSchemaDatabase.IsSchemaCurrent OrElse Not thisSQLSchemaDatabase.StoredProcedures.IsSchemaCurrent OrElse Not thisSQLSchemaDatabase.Views.IsSchemaCurrent Then Return True
            Return False
        End Function

        ''' <summary>
        '''     Returns true if Stored procedure name starts with a prefix in list InexcludedSPPrefix.
        '''     Return false if InexcludedSPPrefix is empty or no prefix matched.
        ''' </summary>
        ''' <param name="UserSPName">User Store Procedure name to be checked</param>
        ''' <returns>Boolean</returns>
        Private Function IsExcludedStoredProcedure(ByVal UserSPName As String) As Boolean
            ' The setting is a comma-separated list of prefixes.
            Dim InexcludedSPPrefix As String = Configuration.StoredProcedureExcludedPrefix

            If InexcludedSPPrefix.Trim = String.Empty Then
                Return False
            End If

            ' Both sides are lower-cased because StartsWith is not affected by Option Compare
            ' Text. With the setting " dt_, Temp ", the name "TempOrders" becomes "temporders",
            ' matches "temp" and is excluded.
            UserSPName = UserSPName.Trim.ToLower
            Dim arrExcludePrefix() As String = InexcludedSPPrefix.Split(","c)
            Dim prefixValue As String
            For Each prefixValue In arrExcludePrefix
                prefixValue = prefixValue.Trim
                ' Empty entries, such as those from "a,,b" or a trailing comma, are skipped.
                ' Otherwise an empty prefix would match every name.
                If prefixValue <> String.Empty AndAlso UserSPName.StartsWith(prefixValue.ToLower) Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class
End Namespace
