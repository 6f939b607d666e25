Option Compare Text

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema

Namespace Rules
    ''' <summary>
    ''' One class serves six relationship rule IDs held in strRuleID. ReportGenerate and
    ''' GenerateScriptRelationshipsChange use the same per-ID condition to pick relationships. The
    ''' script path drops and recreates each chosen foreign key with the properties that rule ID
    ''' sets.
    ''' </summary>
    Public Class RuleRelationshipCheck
        Inherits SQLAuditorRuleBase

        Public Sub New(ByVal pstrRuleID As String)
            strRuleID = pstrRuleID
        End Sub

#Region " Business Members & Properties "

        Public Overrides ReadOnly Property CanGenerateScript() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
            Get
                ' Option Compare Text makes this Select Case match rule IDs without regard to
                ' case. Only the two update-cascade rules return True.
                Select Case strRuleID
                    Case "RuleRelationMissingOnUpdateCascade", _
                         "RuleRelationUsingOnUpdateCascade"
                        Return True
                End Select
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property WizardDescription() As String
            Get
                ' This non-empty description sets this rule apart from the two stored-procedure
                ' rules, which return an empty string.
                Return "SQL Script"
            End Get
        End Property

        ''' <summary>
        '''   Generates a Script based on properties passed
        ''' </summary>
        ''' <param name="strScriptHeader">Script Heading</param>
        ''' <param name="strScriptActionDescription">Action Desciption</param>
        ''' <param name="strRuleID">RuleID.  The RuleID will look at the script and determine which properties need to be changed</param>
        ''' <param name="blnCheckExistingData">In the Relationship is being created, should be check the existing data?</param>
        ''' <param name="ExcludeFromReplication">Should the Relationship be excluded from replication?</param>
        ''' <param name="EnforceRelationship">Should the Relationship be enforced?</param>
        ''' <param name="CascadeUpdate">Should the Relationship cascade updates?</param>
        ''' <param name="CascadeDelete">Should the Relationship cascade deletes?</param>
        ''' <returns>The generated SQL script</returns>
        Public Shared Function GenerateScriptRelationshipsChange( _
                    ByVal strScriptHeader As String, _
                    ByVal strScriptActionDescription As String, _
                    ByVal strRuleID As String, _
                    Optional ByVal blnCheckExistingData As Boolean = False, _
                    Optional ByVal ExcludeFromReplication As PropertyChangeType = PropertyChangeType.Unknown, _
                    Optional ByVal EnforceRelationship As PropertyChangeType = PropertyChangeType.Unknown, _
                    Optional ByVal CascadeUpdate As PropertyChangeType = PropertyChangeType.Unknown, _
                    Optional ByVal CascadeDelete As PropertyChangeType = PropertyChangeType.Unknown) As String

            ' The method is Shared and reads the current database directly. ScriptGenerate passes
            ' only this instance's title, description and rule ID.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor


            ' RuleDescription (English):
            ' Script to add Relationships to cascade updates when a Parent record's Primary Key is changed 
            ' Script to remove Relationships from cascade updates when a Parent record's Primary Key is changed 

            Select Case strRuleID
                ' For the six known IDs, the four change arguments are overwritten here, so caller
                ' values apply only for other IDs. For example, RuleRelationMissingOnDeleteCascade
                ' enforces the key and turns on delete cascade while leaving replication and
                ' update cascade alone. PropertyChangeType.Unknown ends up changing nothing below,
                ' just like NoChange.
                Case "RuleRelationMissingOnUpdateCascade"
                    ExcludeFromReplication = PropertyChangeType.NoChange
                    ' Adding update cascade also forces the relationship to be enforced. The two
                    ' "Using" cases never change enforcement.
                    EnforceRelationship = PropertyChangeType.SetTrue
                    CascadeUpdate = PropertyChangeType.SetTrue
                    CascadeDelete = PropertyChangeType.NoChange
                Case "RuleRelationUsingOnUpdateCascade"
                    ExcludeFromReplication = PropertyChangeType.NoChange
                    EnforceRelationship = PropertyChangeType.NoChange
                    CascadeUpdate = PropertyChangeType.SetFalse
                    CascadeDelete = PropertyChangeType.NoChange
                Case "RuleRelationMissingOnDeleteCascade"
                    ExcludeFromReplication = PropertyChangeType.NoChange
                    EnforceRelationship = PropertyChangeType.SetTrue
                    CascadeUpdate = PropertyChangeType.NoChange
                    CascadeDelete = PropertyChangeType.SetTrue
                Case "RuleRelationUsingOnDeleteCascade"
                    ExcludeFromReplication = PropertyChangeType.NoChange
                    EnforceRelationship = PropertyChangeType.NoChange
                    CascadeUpdate = PropertyChangeType.NoChange
                    CascadeDelete = PropertyChangeType.SetFalse
                Case "RuleRelationMissingNotForReplication"
                    ExcludeFromReplication = PropertyChangeType.SetTrue
                    EnforceRelationship = PropertyChangeType.NoChange
                    CascadeUpdate = PropertyChangeType.NoChange
                    CascadeDelete = PropertyChangeType.NoChange
                Case "RuleRelationUsingNotForReplication"
                    ExcludeFromReplication = PropertyChangeType.SetFalse
                    EnforceRelationship = PropertyChangeType.NoChange
                    CascadeUpdate = PropertyChangeType.NoChange
                    CascadeDelete = PropertyChangeType.NoChange
            End Select

            ' The data-type note is always the first header line.
            Dim mainHeaderOption() As String = { _
                "** The referenced and referencing columns in the foreign key must be the same data type."}

            ' The array grows from one to two elements only when a cascade is being switched on.
            ' That is why index 1 is filled next.
            If CascadeUpdate = PropertyChangeType.SetTrue Or CascadeDelete = PropertyChangeType.SetTrue Then
                ReDim Preserve mainHeaderOption(mainHeaderOption.GetUpperBound(0) + 1)
                mainHeaderOption(1) = _
    "** If Error Encountered, no changes have been made:" + vbCr + vbLf + _
    "**" + vbCr + vbLf + _
    "** Usually this is because the relationship cannot be created." + vbCr + vbLf + _
    "** The error will be:" + vbCr + vbLf + _
    "**   Introducing FOREIGN KEY constraint '<constraintname>' on " + vbCr + vbLf + _
    "**   table '<tablename>' may cause cycles or multiple cascade paths." + vbCr + vbLf + _
    "**   Specify ON DELETE NO ACTION or ON UPDATE NO ACTION, or modify other" + vbCr + vbLf + _
    "**   FOREIGN KEY constraints." + vbCr + vbLf + _
    "**" + vbCr + vbLf + _
    "** This is a SQL Server Limitation (from Books Online):" + vbCr + vbLf + _
    "**   The 'ON UPDATE CASCADE' or 'ON DELETE CASCADE' clauses cannot" + vbCr + vbLf + _
    "**   be added to all relationships because a table cannot appear more than" + vbCr + vbLf + _
    "**   one time in a list of all the cascading referential actions that are" + vbCr + vbLf + _
    "**   started by either a DELETE or an UPDATE statement." + vbCr + vbLf + _
    "**" + vbCr + vbLf + _
    "** More information:" + vbCr + vbLf + _
    "**   http://support.microsoft.com/default.aspx?scid=kb;en-us;321843"

            End If

            ' A new SQLScript is created directly because a Shared method cannot call the instance
            ' helper GetSQLScirptBuilder.
            Dim sqlScript As New SQLScript
            sqlScript.AppendHeader(strScriptHeader, strScriptActionDescription, mainHeaderOption, False)

            ' Initialize variables
            Dim thisSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            Dim thisSQLSchemaRelation As SQLSchemaRelation
            Dim blnScript As Boolean
            ' These four counters count only real transitions: a flag that was off and is switched
            ' on, or was on and is switched off. They feed the summary PRINT lines at the end.
            Dim intCascadeUpdateAdded As Integer = 0
            Dim intCascadeUpdateRemoved As Integer = 0
            Dim intCascadeDeleteAdded As Integer = 0
            Dim intCascadeDeleteRemoved As Integer = 0
            Dim intSetCount As Integer
            Dim intSkippedCount As Integer

            Dim hashLastScript As New Hashtable

            For Each thisSQLSchemaRelation In thisSQLSchemaDatabase.Relations

                blnScript = False
                ' Nothing entries in the collection are skipped without being counted.
                If thisSQLSchemaRelation Is Nothing Then
                    ' Do Nothing

                Else

                    Select Case strRuleID
                        Case "RuleRelationMissingOnUpdateCascade"
                            ' Add to script if CascadeUpdate is required and the relationship doesn't have it
                            If Not thisSQLSchemaRelation.IsUpdateCascade = True Then blnScript = True
                        Case "RuleRelationUsingOnUpdateCascade"
                            ' Add to script if CascadeUpdate isn't required and the relationship has it
                            If thisSQLSchemaRelation.IsUpdateCascade = True Then blnScript = True

                        Case "RuleRelationMissingOnDeleteCascade"
                            ' Add to script if CascadeDelete is required and the relationship doesn't have it
                            If Not thisSQLSchemaRelation.IsDeleteCascade = True Then blnScript = True
                        Case "RuleRelationUsingOnDeleteCascade"
                            ' Add to script if CascadeDelete isn't required and the relationship has it
                            If thisSQLSchemaRelation.IsDeleteCascade = True Then blnScript = True

                        Case "RuleRelationMissingNotForReplication"
                            ' Add to script if NotForReplication is required and the relationship doesn't have it
                            If Not thisSQLSchemaRelation.IsExcludedFromReplication = True Then blnScript = True
                        Case "RuleRelationUsingNotForReplication"
                            ' Add to script if NotForReplication isn't required and the relationship has it
                            If thisSQLSchemaRelation.IsExcludedFromReplication = True Then blnScript = True

                        ' Any other rule ID scripts every relationship. ReportGenerate has no such
                        ' case, so it reports nothing for these IDs.
                        Case Else
                            blnScript = True

                    End Select

                    ' Do Script or Skip Script
                    If blnScript Then
                        ' intSetCount gives each scripted relationship its own number: 1, 2, 3 and
                        ' so on. The same number is passed to the transaction header and footer so
                        ' they pair up.
                        intSetCount += 1

                        ' Set the Transaction Output
                        sqlScript.AppendNewTransactionHeader(intSetCount)

                        ' The order matters. The DROP is generated from the relationship before
                        ' any property changes, so it names the existing constraint. The CREATE is
                        ' generated afterwards, so it carries the new settings.
                        sqlScript.AppendPrintStatement("Modifying " + thisSQLSchemaRelation.GetRelationshipDescription(thisSQLSchemaRelation))

                        ' OK! We'll drop and recreate this one. Fun!

                        ' Drop the existing constraint
                        sqlScript.Append(thisSQLSchemaRelation.Script(SQLScriptType.Drop))

                        ' Modify properties

                        If EnforceRelationship = PropertyChangeType.SetTrue Then
                            ' These assignments change the relationship objects held in the
                            ' database's Relations collection itself.
                            thisSQLSchemaRelation.IsChecked = True
                        ElseIf EnforceRelationship = PropertyChangeType.SetFalse Then
                            thisSQLSchemaRelation.IsChecked = False
                        End If

                        If ExcludeFromReplication = PropertyChangeType.SetTrue Then
                            thisSQLSchemaRelation.IsExcludedFromReplication = True
                        ElseIf ExcludeFromReplication = PropertyChangeType.SetFalse Then
                            thisSQLSchemaRelation.IsExcludedFromReplication = False
                        End If

                        ' NoChange leaves update cascade alone. Unknown falls into the Else
                        ' branch, but neither counter nor setter fires for it.
                        If CascadeUpdate = PropertyChangeType.NoChange Then

                        Else
                            ' The counters compare against the old value before it is overwritten.
                            ' A relationship without update cascade under SetTrue adds 1 to
                            ' intCascadeUpdateAdded and then has its flag set.
                            If thisSQLSchemaRelation.IsUpdateCascade And CascadeUpdate = PropertyChangeType.SetFalse Then intCascadeUpdateRemoved += 1
                            If Not thisSQLSchemaRelation.IsUpdateCascade And CascadeUpdate = PropertyChangeType.SetTrue Then intCascadeUpdateAdded += 1

                            If CascadeUpdate = PropertyChangeType.SetTrue Then
                                thisSQLSchemaRelation.IsUpdateCascade = True
                            ElseIf CascadeUpdate = PropertyChangeType.SetFalse Then
                                thisSQLSchemaRelation.IsUpdateCascade = False
                            End If
                        End If

                        If CascadeDelete = PropertyChangeType.NoChange Then

                        Else
                            ' Delete cascade follows the same pattern: count against the old flag
                            ' first, then set it.
                            If thisSQLSchemaRelation.IsDeleteCascade And CascadeDelete = PropertyChangeType.SetFalse Then intCascadeDeleteRemoved += 1
                            If Not thisSQLSchemaRelation.IsDeleteCascade And CascadeDelete = PropertyChangeType.SetTrue Then intCascadeDeleteAdded += 1

                            If CascadeDelete = PropertyChangeType.SetTrue Then
                                thisSQLSchemaRelation.IsDeleteCascade = True
                            ElseIf CascadeDelete = PropertyChangeType.SetFalse Then
                                thisSQLSchemaRelation.IsDeleteCascade = False
                            End If
                        End If

                        ' Create the constraint
                        If blnCheckExistingData Then
                            ' Only callers passing blnCheckExistingData = True ask for existing
                            ' rows to be checked when the key is recreated. ScriptGenerate passes
                            ' False.
                            sqlScript.Append(thisSQLSchemaRelation.Script(SQLScriptType.Create, SQLSchemaRelationCheckType.CheckDataIntegrityOnCreate))
                        Else
                            sqlScript.Append(thisSQLSchemaRelation.Script(SQLScriptType.Create, SQLSchemaRelationCheckType.IgnoreDataIntegrityOnCreate))
                        End If

                        ' End the Transaction
                        sqlScript.AppendTransactionFooter(intSetCount)

                    End If

                End If
            Next

            ' A summary line is printed only for a count above zero. Replication and enforcement
            ' changes get no summary line.
            If intCascadeUpdateAdded > 0 Then
                sqlScript.AppendPrintStatement(String.Format("{0} CASCADE UPDATE Relationships added.", intCascadeUpdateAdded))
            End If
            If intCascadeUpdateRemoved > 0 Then
                sqlScript.AppendPrintStatement(String.Format("{0} CASCADE UPDATE Relationships removed.", intCascadeUpdateRemoved))
            End If

            If intCascadeDeleteAdded > 0 Then
                sqlScript.AppendPrintStatement(String.Format("{0} CASCADE DELETE Relationships added.", intCascadeDeleteAdded))
            End If
            If intCascadeDeleteRemoved > 0 Then
                sqlScript.AppendPrintStatement(String.Format("{0} CASCADE DELETE Relationships removed.", intCascadeDeleteRemoved))
            End If


            ' This runs after every relationship has been scripted, because the loop changed the
            ' flags on the collection's own objects.
            thisSQLSchemaDatabase.Relations.ResetSchema()

            ' Load schema
            Dim intRelations As Integer = thisSQLSchemaDatabase.Relations.Count

            ' The wait cursor set at the start is restored here, just before the script text is
            ' returned.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            Return sqlScript.ToString

        End Function


        Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
            'This Rule is Not Implement in a Wizard
            Return False
        End Function

        ''' <summary>
        ''' Recreating foreign keys touches tables, so both the table and relationship collections
        ''' are marked stale.
        ''' </summary>
        Public Overrides Sub ScriptHasBeenRun()
            Dim thisSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            thisSQLSchemaDatabase.Tables.IsSchemaCurrent = False
            thisSQLSchemaDatabase.Relations.IsSchemaCurrent = False
        End Sub

        Public Overrides Function IsRefreshRequired() As Boolean
            Dim thisSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            ' Returns True if the database, its tables or its relationships are not current, which
            ' covers the flags cleared by ScriptHasBeenRun.
            If Not thisSQLSchemaDatabase.IsSchemaCurrent OrElse Not thisSQLSchemaDatabase.Tables.IsSchemaCurrent OrElse Not thisSQLSchemaDatabase.Relations.IsSchemaCurrent Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Each matching relationship is written straight into tblReport with an INSERT built as
        ''' text. The ID and CategoryID are left unquoted. The name, description and rule ID are
        ''' quoted with single quotes doubled.
        ''' </summary>
        Public Overrides Function ReportGenerate() As ReportGenerateResult
            Dim thisSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            Dim blnReport As Boolean

            For Each thisSQLSchemaRelation As SQLSchemaRelation In thisSQLSchemaDatabase.Relations

                blnReport = False
                If thisSQLSchemaRelation Is Nothing Then
                    ' Do Nothing

                Else

                    Select Case strRuleID
                        Case "RuleRelationMissingOnUpdateCascade"
                            ' Add to report if CascadeUpdate is required and the relationship doesn't have it
                            If Not thisSQLSchemaRelation.IsUpdateCascade = True Then blnReport = True
                        Case "RuleRelationUsingOnUpdateCascade"
                            ' Add to report if CascadeUpdate isn't required and the relationship has it
                            If thisSQLSchemaRelation.IsUpdateCascade = True Then blnReport = True

                        Case "RuleRelationMissingOnDeleteCascade"
                            ' Add to report if CascadeDelete is required and the relationship doesn't have it
                            If Not thisSQLSchemaRelation.IsDeleteCascade = True Then blnReport = True
                        Case "RuleRelationUsingOnDeleteCascade"
                            ' Add to report if CascadeDelete isn't required and the relationship has it
                            If thisSQLSchemaRelation.IsDeleteCascade = True Then blnReport = True

                        Case "RuleRelationMissingNotForReplication"
                            ' Add to report if NotForReplication is required and the relationship doesn't have it
                            If Not thisSQLSchemaRelation.IsExcludedFromReplication = True Then blnReport = True
                        Case "RuleRelationUsingNotForReplication"
                            ' Add to report if NotForReplication isn't required and the relationship has it
                            If thisSQLSchemaRelation.IsExcludedFromReplication = True Then blnReport = True

                    End Select

                    If blnReport Then
                        Dim strRelationDescription As String = thisSQLSchemaRelation.GetRelationshipDescription(thisSQLSchemaRelation)
                        ' A relationship named "FK_O'Brien" is written as 'FK_O''Brien', so the
                        ' quote inside the name does not end the literal.
                        Dim strSQL As String = "INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID) VALUES (" & thisSQLSchemaRelation.ID & ",'" & Replace(thisSQLSchemaRelation.Name, "'", "''") & "'," & CategoryID.ToString & ", '" & Replace(strRelationDescription, "'", "''") & "','" & Replace(strRuleID, "'", "''") & "')"
                        clsLocalDataHandling.ModifyDataInAccessDB(strSQL, System.Data.CommandType.Text)
                    End If
                End If
            Next
        End Function


        Public Overrides Function ScriptGenerate() As String
            ' All four settings are passed as Unknown and existing-data checking is off. For the
            ' six known IDs, the Select Case inside the shared method replaces these values
            ' anyway.
            Return GenerateScriptRelationshipsChange(RuleTitle, ScriptActionDescription, RuleID, False, PropertyChangeType.Unknown, PropertyChangeType.Unknown, PropertyChangeType.Unknown, PropertyChangeType.Unknown)
        End Function

#End Region

    End Class

End Namespace
