Option Compare Text
Option Strict On

Imports System.Threading.Thread
Imports System.Windows.Forms
Imports CYVETO.Framework.Utilities
Imports CYVETO.SQLAuditor.RAD.Data
Imports CYVETO.Framework.Registration
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.Framework.UsageLogging

''' <summary>
''' Holds only shared members; every public entry point funnels into the private SendUsageLogging,
''' which builds a one-row usage table and hands it to a Logger only when configuration allows it.
''' </summary>
Public Class UsageLogManager

  ''' <summary>
  ''' Sends the logging details to CYVETO (single signon calls, etc)
  ''' </summary>
  ''' <remarks>
  ''' Won't send logging if Configuration.AllowSendUsageLogToCYVETO equals false
  ''' </remarks>
  Public Shared Sub SendUsageLogging()
    ' Records a run with no job type, a zero duration and both rule counts left at 0.
    SendUsageLogging(UsageLogJobType.None, New TimeSpan)
  End Sub

  Public Shared Sub SendUsageLoggingLogon()
    SendUsageLogging(UsageLogJobType.Logon, New TimeSpan)
  End Sub

  Public Shared Sub SendUsageLoggingSchemaRefresh(ByVal timeTake As TimeSpan)
    SendUsageLogging(UsageLogJobType.RefreshSchema, timeTake)
  End Sub

  Public Shared Sub SendUsageLoggingRules(ByVal timeTake As TimeSpan, ByVal rulesSucceed As Integer, ByVal rulesFailed As Integer)
    SendUsageLogging(UsageLogJobType.Rules, timeTake, rulesSucceed, rulesFailed)
  End Sub

  ''' <summary>
  ''' An optional Integer defaulting to Nothing is simply 0, so callers that pass no rule counts log
  ''' zero succeeded and zero failed.
  ''' </summary>
  Private Shared Sub SendUsageLogging(ByVal jobType As UsageLogJobType, ByVal timeTake As TimeSpan, Optional ByVal rulesSucceed As Integer = Nothing, Optional ByVal rulesFailed As Integer = Nothing)
    ' When sending is not allowed, no table is built and no Logger is created, so nothing leaves
    ' the machine.
    If Configuration.AllowSendUsageLogToCYVETO Then
      'Create DataTable
      Dim dtUsageLog As DataTable = CreateUsageLogTable(jobType, timeTake, rulesSucceed, rulesFailed)

      'Send DataTable to be logged.
      Dim usageLogger As New Logger(dtUsageLog)
      AddHandler usageLogger.LogCompleted, AddressOf LogCompleted
      ' The call starts the send and this method returns without waiting for LogCompleted.
      usageLogger.LogAsync()
    End If
  End Sub

  Private Shared Sub LogCompleted(ByVal sender As Object, ByVal args As LogCompletedEventArgs)
  End Sub

  Private Shared Function CreateUsageLogTable() As DataTable
    Return CreateUsageLogTable(UsageLogJobType.None, New TimeSpan)
  End Function

  Private Shared Function CreateUsageLogTable(ByVal jobType As UsageLogJobType, _
      ByVal timeTake As TimeSpan) As DataTable
    ' Nothing passed for the two Integer parameters arrives as 0 for both rule counts.
    Return CreateUsageLogTable(jobType, timeTake, Nothing, Nothing)
  End Function

  Private Shared Function CreateUsageLogTable(ByVal jobType As UsageLogJobType, _
      ByVal timeTake As TimeSpan, ByVal rulesSucceed As Integer, ByVal rulesFailed As Integer) As DataTable
    '// Define loggin strucure
    Dim daoLogTable As UsageLogDataset = New UsageLogDataset
    '// Create usage log table
    Dim dtUsageLog As New UsageLogDataset.SSWSQLAuditorDataTable
    dtUsageLog.TableName = "SSWSQLAuditor"

    '// Create row
    Dim drLogLine As UsageLogDataset.SSWSQLAuditorRow = dtUsageLog.NewSSWSQLAuditorRow()
    drLogLine.UserName = Environment.MachineName & "\" & _
     Environment.UserDomainName & "\" & _
     Environment.UserName
    ' A row counts as a trial whenever the product is not registered.
    drLogLine.IsTrial = Not Configuration.IsRegistered
    drLogLine.DateCreated = DateTime.Now
    drLogLine.Version = (New Version(Application.ProductVersion).ToString(2))
    drLogLine.JobType = jobType.ToString
    ' The duration is stored as a time of day on 1 Jan 1900, so whole days and milliseconds are
    ' dropped: 1 day 02:03:04.5 becomes 1900-01-01 02:03:04.
    drLogLine.TimeTake = New DateTime(1900, 1, 1, timeTake.Hours, timeTake.Minutes, timeTake.Seconds)
    drLogLine.RulesSucceed = rulesSucceed
    drLogLine.RulesFailed = rulesFailed

    ' The returned table always holds exactly this one row.
    dtUsageLog.AddSSWSQLAuditorRow(drLogLine)
    Return dtUsageLog
  End Function

End Class
