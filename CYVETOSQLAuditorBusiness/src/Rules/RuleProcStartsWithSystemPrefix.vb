Option Compare Text

Imports System.Data.SqlClient
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema


Namespace Rules
    ''' <summary>
    ''' Reports user stored procedures whose names begin with a configured system prefix. A script
    ''' can rename them by dropping each one and recreating it under a name built from the
    ''' naming-convention prefix.
    ''' </summary>
    Public Class RuleProcStartsWithSystemPrefix
        Inherits SQLAuditorRuleBase

#Region " Business Members & Properties "
        ''' <summary>
        ''' This field is set only in ReportGenerate. Until ReportGenerate has run on this instance
        ''' it stays empty, so IsUserSPWithSystemSPPrefix returns False for every name and
        ''' ScriptGenerate emits only its header and footer.
        ''' </summary>
        Dim systemPrefixString As String = String.Empty

        Public Overrides ReadOnly Property CanGenerateScript() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property WizardDescription() As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Uses the same comma-list test as the exclusion check, but against systemPrefixString.
        ''' With "sp_,xp_", the name "SP_GetUser" is lower-cased to "sp_getuser" and matches "sp_".
        ''' </summary>
        Private Function IsUserSPWithSystemSPPrefix(ByVal UserSPName As String) As Boolean
            Return GetSystemPrefixLength(UserSPName) > 0
        End Function

        ''' <summary>
        ''' The length of the first prefix of systemPrefixString that the trimmed name starts with,
        ''' ignoring case, or 0 when none does (an empty list matches nothing).
        ''' </summary>
        Private Function GetSystemPrefixLength(ByVal UserSPName As String) As Integer
            For Each prefixValue As String In systemPrefixString.Split(","c)
                prefixValue = prefixValue.Trim
                If prefixValue <> String.Empty AndAlso UserSPName.Trim.ToLower.StartsWith(prefixValue.ToLower) Then
                    Return prefixValue.Length
                End If
            Next
            Return 0
        End Function

        Public Overrides Function ReportGenerate() As Common.ReportGenerateResult

            Dim CurrentSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            ' The prefix setting is copied into the field before the loop. Both the test below and
            ' ScriptGenerate read it from there.
            systemPrefixString = Configuration.StoredProcedureSystemPrefix
            Dim CurrentMessage As String

            For Each CurrentSQLSchemaStoredProcedure As SQLSchemaStoredProcedure In CurrentSQLSchemaDatabase.StoredProcedures
                ' A name for which the inherited IsSystemStoreProcedure returns True is never
                ' reported, even if it carries the prefix.
                If Not Me.IsSystemStoreProcedure(CurrentSQLSchemaStoredProcedure.Name) Then
                    If IsUserSPWithSystemSPPrefix(CurrentSQLSchemaStoredProcedure.Name) Then
                        ' The message shows the whole configured string, for example "starts with
                        ' [sp_,xp_]", not the single prefix that matched.
                        CurrentMessage = "Stored Procedure [" + CurrentSQLSchemaStoredProcedure.Name + "] starts with [" + systemPrefixString + "]"
                        InsertReportRow(CurrentSQLSchemaStoredProcedure.ID, CurrentSQLSchemaStoredProcedure.Name, CurrentMessage)
                    End If
                End If
            Next

            Return Nothing
        End Function

        Public Overrides Function ScriptGenerate() As String
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim sqlScript As SQLScript = Me.GetSQLScirptBuilder()
            ' WARNING1 is passed as the only extra header line.
            sqlScript.AppendHeader(Me.RuleTitle, Me.ScriptActionDescription, New String() {WARNING1}, True)

            Dim CurrentSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current

            For Each CurrentSQLSchemaStoredProcedure As SQLSchemaStoredProcedure In CurrentSQLSchemaDatabase.StoredProcedures

                If Not Me.IsSystemStoreProcedure(CurrentSQLSchemaStoredProcedure.Name) Then
                    If IsUserSPWithSystemSPPrefix(CurrentSQLSchemaStoredProcedure.Name) Then

                        sqlScript.AppendComment("Stored Procedure [" + CurrentSQLSchemaStoredProcedure.Name + "]")
                        ' Only the first entry of the naming-convention prefix list is used. When
                        ' the list is blank, the new name gets no prefix at all.
                        Dim prefixOnConventionPage As String = NamingConventions.StoredProcedureRow.PrefixValue.Trim
                        Dim arrPrefix() As String
                        If prefixOnConventionPage <> String.Empty Then
                            arrPrefix = prefixOnConventionPage.Split(","c)
                        Else
                            arrPrefix = New String() {String.Empty}
                        End If
                        ' The matched system prefix is dropped, the next character is upper-cased
                        ' and the rest is kept. With "sp_getUser" and convention prefix "usp", this
                        ' gives "usp" + "G" + "etUser" = "uspGetUser".
                        Dim systemPrefixLength As Integer = GetSystemPrefixLength(CurrentSQLSchemaStoredProcedure.Name)
                        Dim strNewProcName = arrPrefix(0).Trim + Mid(CurrentSQLSchemaStoredProcedure.Name, systemPrefixLength + 1, 1).ToUpper + Mid(CurrentSQLSchemaStoredProcedure.Name, systemPrefixLength + 2)

                        sqlScript.AppendPrintStatement(String.Concat("Renaming stored procedure [", CurrentSQLSchemaStoredProcedure.Name, "] to [", strNewProcName, "]"))

                        ' If the new name is already taken, only a PRINT asking for a manual
                        ' rename is emitted. No DROP or CREATE is written for that procedure.
                        If CurrentSQLSchemaDatabase.FindObjectName(EDatabaseObject.StroeProcedure, strNewProcName) Then
                            sqlScript.AppendPrintStatement(String.Format("There is already a Stored Procedure named '{1}', please rename '{0}' manually.", CurrentSQLSchemaStoredProcedure.Name, strNewProcName))
                        Else
                            ' The sp_depends call is commented out. The DROP is scripted while the
                            ' object still has its old name.
                            sqlScript.Append("--EXEC sp_depends '" & CurrentSQLSchemaStoredProcedure.Name & "'" & Environment.NewLine)
                            sqlScript.Append(CurrentSQLSchemaStoredProcedure.Script(SQLScriptType.Drop))
                            Dim strOldProcName As String = CurrentSQLSchemaStoredProcedure.Name
                            ' The name is swapped only long enough to script the CREATE under the
                            ' new name. It is restored right after, so the in-memory procedure
                            ' keeps its original name.
                            CurrentSQLSchemaStoredProcedure.Name = strNewProcName
                            sqlScript.Append(CurrentSQLSchemaStoredProcedure.Script(SQLScriptType.Create))
                            CurrentSQLSchemaStoredProcedure.Name = strOldProcName
                            ' The old and new names are passed to the database schema object after
                            ' both statements have been captured and the procedure's own name has
                            ' been restored.
                            CurrentSQLSchemaDatabase.RenameObjectName(EDatabaseObject.StroeProcedure, strOldProcName, strNewProcName)
                        End If
                    End If
                End If
            Next

            sqlScript.AppendFooter()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Return sqlScript.ToString
        End Function

        Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
            'This Rule is Not Implement in a Wizard
            Return False
        End Function

        ''' <summary>
        ''' Only the stored-procedure collection is marked stale. IsRefreshRequired checks that flag
        ''' and the database-level flag.
        ''' </summary>
        Public Overrides Sub ScriptHasBeenRun()
            Dim thisSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            thisSQLSchemaDatabase.StoredProcedures.IsSchemaCurrent = False
        End Sub

        Public Overrides Function IsRefreshRequired() As Boolean
            Dim thisSQLSchemaDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            If Not thisSQLSchemaDatabase.IsSchemaCurrent OrElse Not thisSQLSchemaDatabase.StoredProcedures.IsSchemaCurrent Then Return True
            Return False
        End Function

        Public Overrides Function SaveRuleOptions() As Boolean
            ' OrderIndex is zero-padded to two digits, so 7 becomes "07". The prefix setting "
            ' sp_, xp_ ," is trimmed, loses its outer commas and spaces, and becomes "sp_,xp_". It
            ' is then shown as "sp_" or "xp_", with each prefix in quotes. An empty setting shows
            ' "(not configured)".
            RuleTitle = String.Format("{0}. Stored Procedures - Do not start user stored procedures with system prefix {1} (configure in Tools>Options)", OrderIndex.ToString.PadLeft(2, "0"c), IIf(Configuration.StoredProcedureSystemPrefix = String.Empty, "(not configured)", """" & Configuration.StoredProcedureSystemPrefix.Trim.Trim(","c).Trim.Replace(" ", String.Empty).Replace(",", """ or """) & """"))
        End Function
#End Region

    End Class
End Namespace
