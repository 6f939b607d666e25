Option Compare Text

Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Windows.Forms
Imports CYVETO.SQLAuditor.Common

Namespace Rules

    ''' <summary>
    ''' Rules Events Information
    ''' </summary>
    Public Class RuleEventArgs

        Inherits EventArgs

        ''' <summary>
        ''' Progress snapshot fixed at construction and exposed read-only, so handlers cannot change
        ''' it.
        ''' </summary>
        Private m_strRuleIDCurrent As String
        Private m_intRuleProcessedCount As Integer
        Private m_intRuleSelectedCount As Integer

        ''' <summary>
        ''' constructor
        ''' </summary>
        ''' <param name="strRuleIDCurrent">rule id in process</param>
        ''' <param name="intRuleProcessedCount">number of processed rules</param>
        ''' <param name="intRuleSelectedCount">selected rules count</param>
        Public Sub New(ByVal strRuleIDCurrent As String, ByVal intRuleProcessedCount As Integer, ByVal intRuleSelectedCount As Integer)

            ' ProcessRules passes the row's SortOrder text as the current id, the number of rules
            ' run so far and the total row count.
            m_strRuleIDCurrent = strRuleIDCurrent
            m_intRuleProcessedCount = intRuleProcessedCount
            m_intRuleSelectedCount = intRuleSelectedCount
        End Sub

        ''' <summary>
        ''' property CurrentRuleID
        ''' </summary>
        Public ReadOnly Property RuleIDCurrent() As String
            Get
                Return m_strRuleIDCurrent
            End Get
        End Property

        ''' <summary>
        ''' property RuleProcessedCount
        ''' </summary>
        Public ReadOnly Property RuleProcessedCount() As Integer
            Get
                Return m_intRuleProcessedCount
            End Get
        End Property

        ''' <summary>
        ''' property RuleSelectedCount
        ''' </summary>
        Public ReadOnly Property RuleSelectedCount() As Integer
            Get
                Return m_intRuleSelectedCount
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Carries a single cancel flag that a handler can set; ProcessRules polls the RuleCancel
    ''' delegate instead and never builds this class.
    ''' </summary>
    Public Class RuleCancelEventArgs

        Inherits EventArgs

        Private m_isCanceld As Boolean
        Public Property IsCanceld() As Boolean
            Get
                Return m_isCanceld
            End Get
            Set(ByVal value As Boolean)
                m_isCanceld = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Rule Engine Class provide method for front end application to process the rules
    ''' </summary>
    Public Class RulesEngine

        ''' <summary>
        ''' Raised once per found rule just before it runs and after the cancel poll, so handlers
        ''' see only rules that will be attempted.
        ''' </summary>
        Public Event RuleBeforeProcessing As RuleEventHandler
        ''' <summary>
        ''' A public delegate field rather than an event, so a caller sets it by assignment; when it
        ''' is Nothing no cancellation check is made and the loop runs to the end.
        ''' </summary>
        Public RuleCancel As RuleCancelDelegate

        ''' <summary>
        '''  Before processing each rule, give a chance to the front end to do something
        ''' </summary>
        Protected Overridable Sub OnRuleBeforeProcessing(ByVal e As RuleEventArgs)
            RaiseEvent RuleBeforeProcessing(Me, e)
        End Sub

        ''' <summary>
        ''' Process all the rules in the rule table which has been selected
        ''' </summary>
        Public Function ProcessRules(Optional ByVal isUnitTest As Boolean = False) As Boolean
            ' With a database selected, processed flags and the previous report data are cleared
            ' in the local Access data before the run; with none selected they are left as they
            ' are.
            If Not Configuration.IsNoDatabaseSelected() Then
                ' reset value for is Processed filed
                clsLocalDataHandling.ModifyDataInAccessDB("qryRulesResetIsProcessed", CommandType.StoredProcedure)
                ' clear the content in the report data
                clsLocalDataHandling.ModifyDataInAccessDB("qryReportDataClear", CommandType.StoredProcedure)
            End If
            ' create system data tables
            Dim dtRuleCollectionFiltered As DataTable = New DataTable("Rules")
            ' get rule from current project
            Dim i As Integer = clsLocalDataHandling.GetTableFromAccessDB(dtRuleCollectionFiltered, "qryRulesToRerun", CommandType.StoredProcedure)
            ' SortOrder is both the sort key and the value handed to handlers as the current rule
            ' id.
            Dim strColName As String = "SortOrder"
            ' fill rule table to make sure rule table is synchronized with RuleCollection table
            clsLocalDataHandling.FillRuleTable(dtRuleCollectionFiltered, "RuleId", strColName)
            ' Only the DefaultView is sorted, so the For Each below walks rows in SortOrder order
            ' while the table's own row order is unchanged.
            dtRuleCollectionFiltered.DefaultView.Sort = strColName
            Dim intRuleProcessedCount As Integer = 0
            ' Counts every row, including rows whose rule is not found or is skipped in unit
            ' tests, so RuleProcessedCount can finish below this total.
            Dim intRuleSelectedCount As Integer = dtRuleCollectionFiltered.Rows.Count()
            ' reset all reportgenerateresult
            gRuleCollection.ResetReportGenerateResult()
            Dim blnExitProcess As Boolean = False
            Dim blnIsUserCancel As Boolean = False
            For Each drv As DataRowView In dtRuleCollectionFiltered.DefaultView
                ' find the rule object based on the Rule ID
                Dim strRuleID As String = Convert.ToString(drv("RuleID"))
                ' Rows with no matching rule object are passed over without counting or raising
                ' events.
                Dim rule As SQLAuditorRuleBase = clsLocalDataHandling.GetRuleByName(strRuleID)
                If Not rule Is Nothing Then
                    'Skip if running in unit tests and rule can't be run in unit tests
                    If isUnitTest AndAlso (Not rule.IsRunScript OrElse rule.NeedToRefreshSchemaBeforeGenerateScript = True OrElse rule.HTMLMessageWhyScriptCantAlwaysRun.Trim() <> String.Empty) Then
                        Continue For
                    End If
                    ' instantiate rule event 
                    Dim args As RuleEventArgs = New RuleEventArgs(String.Format("{0}", drv(strColName)), intRuleProcessedCount, intRuleSelectedCount)
                    'Raise an CancelRule event that the front end can subscribe
                    If Not (RuleCancel Is Nothing) Then
                        ' Polled before each rule; True stops the loop, yet problem counts and the
                        ' rule table are still saved below and the function returns False.
                        blnIsUserCancel = RuleCancel()
                        If blnIsUserCancel Then
                            Exit For
                        End If
                    End If

                    ' raise rule before processing event to front end
                    OnRuleBeforeProcessing(args)

                    Try
#Region "Get wait time"
                        ' Timing starts after the cancel poll and the event, so handler time is
                        ' not charged; elapsed seconds are later converted by CType to Integer,
                        ' which rounds to nearest with ties to even, e.g. 2.5 s gives 2 and 3.7 s
                        ' gives 4.
                        Dim timeStartProcessing As Date = System.DateTime.Now
#End Region
                        If Configuration.IsNoDatabaseSelected Then
                            Dim ms As Integer

                            'Get Wait Time 
                            ms = CInt(Int((100 * Rnd()) + 1))
                            System.Threading.Thread.Sleep(ms)
                        ElseIf rule.IsDisabledByRegistration Then
                            ' the unregistered version reports the rule as disabled instead of running it
                            rule.SetUnregisteredMessage()
                        Else
                            ' generate report
                            Dim result As CYVETO.SQLAuditor.Common.ReportGenerateResult = rule.ReportGenerate()
                        End If

#Region "Get wait time"
                        ' get time taken to process the rule
                        rule.ProcessTimeTaken = CType(System.DateTime.Now.Subtract(timeStartProcessing).TotalSeconds, Integer)

                        ' initialize report generate result object
                        rule.RuleReportGeneratedResult.Summary = String.Empty
                        ' After a successful run the stored result holds an empty summary and zero
                        ' records; the error branches below put message text in the summary
                        ' instead.
                        rule.RuleReportGeneratedResult.RecordsAffected = 0

#End Region

                        ' IsProcessed is True only on this success path; every catch sets it
                        ' False.
                        rule.IsProcessed = True

                    Catch ex As System.Data.OleDb.OleDbException
                        ' All three handlers do the same work; the OleDb and SqlClient types must
                        ' stay ahead of the general Exception, which catches whatever they do not.
                        Dim errorMsg As String = String.Empty
                        blnExitProcess = Me.ProcessingException(ex, errorMsg)

                        rule.RuleReportGeneratedResult.Summary = errorMsg
                        rule.RuleReportGeneratedResult.RecordsAffected = 0

                        rule.IsProcessed = False
                    Catch ex As System.Data.SqlClient.SqlException
                        Dim errorMsg As String = String.Empty
                        blnExitProcess = Me.ProcessingException(ex, errorMsg)

                        rule.RuleReportGeneratedResult.Summary = errorMsg
                        rule.RuleReportGeneratedResult.RecordsAffected = 0

                        rule.IsProcessed = False
                    Catch ex As Exception
                        Dim errorMsg As String = String.Empty
                        blnExitProcess = Me.ProcessingException(ex, errorMsg)

                        rule.RuleReportGeneratedResult.Summary = errorMsg
                        rule.RuleReportGeneratedResult.RecordsAffected = 0

                        rule.IsProcessed = False

                    End Try

                    intRuleProcessedCount += 1
                End If

                ' Checked after every row; True comes only from the user declining to continue
                ' after a schema error, and returns False at once without computing problems or
                ' saving the rule table.
                If blnExitProcess Then
                    Return False
                End If
            Next

            'calculate number of problem rule
            gRuleCollection.CalculateProblemsForEachRule()
            ' save the result to the database
            gRuleCollection.SaveToRuleTable()
            ' the flag indicate if user choose to exit rule processing operation
            ' if blnIsUserCancel is true, it means user dose not exit rule processing, so it return false. vice versa            
            Return Not blnIsUserCancel
        End Function

        Private Enum RuleExceptionSwitch
            RepublishException
            [Continue]
            ExitRuleProcess
        End Enum

        ''' <summary>
        ''' get message depend on exception occurred
        ''' </summary>
        ''' <returns>error message</returns>
        Private Function ProcessingException(ByVal ex As Exception, ByRef errorMsg As String) As Boolean
            ' Errors are told apart by searching the lower-cased message text, so a driver that
            ' words its messages differently falls to the last branch.
            Dim strMessage As String = ex.Message
            If (strMessage.ToLower.IndexOf("timeout expired") > -1) Then
                errorMsg = strMessage & System.Environment.NewLine & "It is recommended that you change the command timeout or the connection timeout to higher value and try to process again." & System.Environment.NewLine & "Do you want to continue this processing?"
                ' For a timeout the message and its advice become the summary, the timeout tally
                ' grows and False lets the loop go on to the next rule without asking the user.
                gRuleCollection.ProcessingTimeoutRulesNumber += 1
                Return False
            ElseIf strMessage.ToLower.IndexOf("invalid column name") > -1 OrElse strMessage.ToLower.IndexOf("invalid object name") > -1 Then
                ' A missing column or object is treated as an out-of-date schema and the user is
                ' asked whether to go on; this question text also becomes the rule's summary.
                errorMsg = "Processing has been cancelled because the schema is out of date." & System.Environment.NewLine & System.Environment.NewLine & "Eg. The(column) 'Customer.SpokenLanguage' exists in the cache, but it does not exist in your schema any more." & System.Environment.NewLine & System.Environment.NewLine & "it is recommended that you refresh schema and try to process again." & System.Environment.NewLine & "Do you want to continue this processing?"
                If SqlAuditorMessageBox.QuestionYesNo(errorMsg) = DialogResult.Yes Then
                    ' Yes counts the rule in ProcessingAdventureRulesNumber and continues; No
                    ' returns True, which ends ProcessRules with False.
                    gRuleCollection.ProcessingAdventureRulesNumber += 1
                    Return False
                Else
                    Return True
                End If
            Else
                ' Other errors show a message box and reach no Return, so the function yields the
                ' Boolean default False and processing continues; errorMsg then takes the
                ' exception message, which becomes the rule's summary.
                If ex Is Nothing Then
                    SqlAuditorMessageBox.ShowError(errorMsg & ", NULL Exception!?")
                Else
                    SqlAuditorMessageBox.ShowError(errorMsg & "," & ex.Message)
                End If
                errorMsg = strMessage
            End If
        End Function
        Private Function GenerateErrorMessage(ByVal ex As Exception) As String
            Dim errorMsg As String = String.Empty
            errorMsg = ex.Message & System.Environment.NewLine & System.Environment.NewLine
            If errorMsg.IndexOf("Timeout expired.") > -1 Then
                errorMsg += "It is recommended that you change the command timeout or the connection timeout." & System.Environment.NewLine
            End If
            Return errorMsg
        End Function


    End Class

End Namespace
