' Rule state flows one way, from the in-memory rules into the tblRule rows of ds, which are then
' sent to the local store in a single call.
Imports CYVETO.SQLAuditor.Common

Namespace Rules

    Partial Public Class SQLAuditorRuleCollection

        ''' <summary>
        ''' Copies each rule's selection, counters, result and time back into its tblRule row and
        ''' writes the rows to the local data store; returns the number of rows written.
        ''' </summary>
        Public Function SaveToRuleTable() As Integer
            For Each ruleCurr As SQLAuditorRuleBase In Me
                ' Every row is scanned for each rule, so a row whose RuleIntID no rule carries
                ' keeps its old values.
                For Each row As RAD.Data.tblRuleDataSet.tblRuleRow In ds.tblRule.Rows
                    If row.RuleIntID = ruleCurr.RuleIntID Then
                        row.HasToBeProcessed = ruleCurr.Selected
                        row.IsEnabled = ruleCurr.Enabled
                        row.IsProcessed = ruleCurr.IsProcessed
                        row.SelectedTimes = ruleCurr.SelectedTimes
                        row.ImplementedTimes = ruleCurr.ImplementTimes
                        row.AgreeTimes = ruleCurr.AgreeTimes
                        row.DisagreeTimes = ruleCurr.DisagreeTimes
                        row.TooHardToImplementTimes = ruleCurr.TooHardToImplementTimes
                        row.IgnoreTimes = ruleCurr.IgnoreTimes
                        row.DontUnderstandTimes = ruleCurr.DontUnderstandTimes
                        ' The agreement state is stored as its integer enum value in the
                        ' unselected-reason column.
                        row.RuleUnselectedReasonID = CInt(ruleCurr.RuleAgreementState)
                        row.RecordAffected = ruleCurr.RuleReportGeneratedResult.RecordsAffected
                        ' A Nothing summary is written as an empty string.
                        row.ProcessSummary = If(ruleCurr.RuleReportGeneratedResult.Summary, String.Empty)
                        row.TimeTaken = ruleCurr.ProcessTimeTaken
                    End If
                Next
            Next
            ' This call runs only after all rows are updated, and its result is returned as is.
            Return clsLocalDataHandling.ModifyRuleInAccessDB(ds.tblRule)
        End Function

    End Class

End Namespace
