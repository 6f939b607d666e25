Imports Microsoft.VisualBasic
Imports CYVETO.SQLAuditor.Common

''' <summary>
''' Implementers return a report result and script text, and expose ScriptHasBeenRun and
''' IsRefreshRequired for callers to use.
''' </summary>
Public Interface IRule

	Property RuleID() As String

	Sub ScriptHasBeenRun()

	Function IsRefreshRequired() As Boolean

	Function ReportGenerate() As ReportGenerateResult

	Function ScriptGenerate() As String

End Interface
