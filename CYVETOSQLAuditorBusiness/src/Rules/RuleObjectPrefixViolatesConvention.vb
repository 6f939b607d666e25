Option Compare Text

Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.RAD.Data
Imports CYVETO.SQLAuditor.RAD.BusinessService
Imports CYVETO.SQLAuditor.Business.Schema
Imports System.Data.SqlClient

Namespace Rules

''' <summary>
''' Checks the current database's objects against the prefix rows in NamingConventions.
''' ReportGenerate adds one report row per violation. ScriptGenerate writes a rename script. Tables
''' are handled first, and each table rename it queues as a TableNameOption is then applied to
''' trigger bodies through ReplaceTableName, GetRegexExps and CapText. The three option flags and
''' the rule ID are loaded, saved and reset through RuleOptionsManager.
''' </summary>
Public Class RuleObjectPrefixViolatesConvention
    Inherits SQLAuditorRuleBase

        Private splitChar As String

    ''' <summary>
    ''' Empty text, passed as the second header message after WARNING1 when ScriptGenerate writes
    ''' the script header.
    ''' </summary>
    Private Shared WARNING2 As String = String.Empty

#Region "ObjectDependenceOption Code"

    ''' <summary>
    ''' Result of GetDependence. FoundException and ExceptionMessage are set only when sp_depends
    ''' raised a SqlException. HasDependence stays False unless a filled result says otherwise.
    ''' </summary>
    Private Class ObjectDependenceOption

        Public FoundException As Boolean
        Public HasDependence As Boolean
        Public ExceptionMessage As String

    End Class

#End Region

#Region "TableNameOption Code"

    ''' <summary>
    ''' One table rename queued by ScriptGenerate. IsSync is overwritten by every ReplaceTableName
    ''' call with this option, so it only tells whether the most recent script passed through was
    ''' changed.
    ''' </summary>
    Public Class TableNameOption
        Public NewName, OldName, Owner As String
        Public IsSync As Boolean = False
    End Class

#End Region

    ''' <summary>
    ''' The table name is used as a case-insensitive regex pattern with word boundaries, searched
    ''' inside the fixed list text. For example, "_zsDataVersion" matches, but "DataVersion" does
    ''' not, because the "s" before it is a word character and leaves no boundary.
    ''' </summary>
    Private Function IsSQLDeployAddedTable(ByVal TableName As String) As Boolean
        'whether the table is added by SQLDeploys
        Dim matchString As String = "_zsDataVersion,"
        ' The name is escaped, so any regex metacharacters in a table name match literally.
        Return Regex.Match(matchString, String.Format("\b{0}\b", Regex.Escape(TableName)), RegexOptions.IgnoreCase).Success
    End Function

    ''' <summary>
    ''' Despite the parameter name, this serves both the required and the excluded prefix lists.
    ''' Each comma-separated entry is trimmed and lowercased, then compared with the same-length
    ''' start of the lowercased name. For example, list "tbl, t_" and name "T_Orders" gives "tbl"
    ''' against "t_o" (no match), then "t_" against "t_" (match), so the result is True. Empty
    ''' entries are skipped, so an empty or all-comma list always returns False. A Nothing list
    ''' fails on Split, so callers must pass at least an empty string.
    ''' </summary>
    Private Function FindPrefix(ByVal objectName As String, ByVal excludedPrefix As String) As Boolean
        'If exists array element(prefix) Returns True, else Returns False
        Dim prefixArray() As String
        Dim prefixString As String

        prefixString = excludedPrefix
        prefixArray = prefixString.Split(CChar(splitChar))

        For Each prefixString In prefixArray
            prefixString = prefixString.Trim().ToLower()
            If prefixString <> String.Empty Then
                ' If the name is shorter than the prefix, Left returns the whole name, which
                ' cannot equal the longer prefix, so it simply does not match.
                If Left(objectName, Len(prefixString)).ToLower() = prefixString Then
                    Return True
                End If
            End If

        Next
        Return False

    End Function

    ''' <summary>
    ''' Gives the single prefix used to build new names. Example: " ,tbl , t_," is trimmed to ",tbl
    ''' , t_,", has its outer commas stripped to "tbl , t_", and the first comma sits at index 4, so
    ''' "tbl " is cut and trimmed to "tbl". With no comma the whole trimmed text is returned, and
    ''' empty input returns empty.
    ''' </summary>
    Private Function GetFirstDefaultPrefix(ByVal defaultPrefix As String) As String
        'Strips the splitChar fromt the Prefix
        'Returns the fist Prefix if more than one Prefix exists in the string.
        Dim index As Integer

        defaultPrefix = defaultPrefix.Trim
        defaultPrefix = defaultPrefix.Trim(CChar(splitChar)).Trim

        index = defaultPrefix.IndexOf(CStr(splitChar))

        ' The check requires index > 0 because an entry before the first comma needs at least one
        ' character.
        If index > 0 Then
            Return Left(defaultPrefix, index).Trim
        Else
            Return defaultPrefix.Trim
        End If
    End Function

    ''' <summary>
    ''' Returns True on the first suffix the word ends with, and False for an empty array.
    ''' String.EndsWith is case-sensitive here regardless of Option Compare Text.
    ''' </summary>
    Private Function IsSuffixInArray(ByVal word As String, ByVal suffixes() As String) As Boolean

        For Each Suffix As String In suffixes
            If word.EndsWith(Suffix) Then Return True
        Next

        Return False

    End Function

    ''' <summary>
    ''' Runs the checks in this order: tables, triggers, views, stored procedures, indexes, a column
    ''' named like its table, and foreign-key column names. Each of the first four categories is
    ''' skipped with GoTo when its prefix row is empty. Excluded prefixes are tested before required
    ''' ones, so a name that starts with an excluded prefix is never reported even if it lacks a
    ''' required prefix.
    ''' </summary>
    Public Overrides Function ReportGenerate() As CYVETO.SQLAuditor.Common.ReportGenerateResult

        Dim db As CYVETO.SQLAuditor.Business.Schema.SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        Dim keysDS As schemaKeysDataSet
        Dim indexesDS As schemaIndexesDataSet
        Dim indexService As schemaIndexesService
        Dim indexRows As schemaIndexesDataSet.schemaIndexesDataTable
        Dim message As String
        ' Example output: "Table [Orders] does not start with any of these prefixes [tbl,t_]". The
        ' third argument is the full configured list, not just its first entry.
        Dim sMessageFormat As String = "{0} [{1}] does not start with any of these prefixes [{2}]"

        'Section 1: check Tables
        If NamingConventions.IsEmptyPrefixTable Then GoTo section2

        Dim currentTable As SQLSchemaTable
        Dim prefix As String

        ' Helper tables found by IsSQLDeployAddedTable are skipped before any prefix test. Only
        ' the table section substitutes an empty string when a prefix value is null.
        For Each currentTable In db.Tables
            If (IsSQLDeployAddedTable(currentTable.Name) OrElse _
                FindPrefix(currentTable.Name, IIf(NamingConventions.TableRow.IsExcludedPrefixValueNull, String.Empty, NamingConventions.TableRow.ExcludedPrefixValue))) Then Continue For

            prefix = IIf(NamingConventions.TableRow.IsPrefixValueNull, String.Empty, NamingConventions.TableRow.PrefixValue)
            If Not FindPrefix(currentTable.Name, prefix) Then
                message = String.Format(sMessageFormat, CYVETO.SQLAuditor.Common.EDatabaseObject.Table.ToString, _
                    currentTable.Name, prefix)
                ' Table and stored-procedure rows carry the object ID. Trigger, view and index
                ' rows use the overload that takes only a name.
                InsertReportRow(currentTable.ID, currentTable.Name, message)
            End If
        Next

        'Section 2: check Trigger
section2:
        If NamingConventions.IsEmptyPrefixTrigger Then GoTo section3
        Dim currentTrigger As SQLSchemaTrigger

        ' Triggers pass ExcludedPrefixValue and PrefixValue straight to FindPrefix, with no null
        ' substitution.
        For Each currentTrigger In db.Triggers
            If FindPrefix(currentTrigger.Name, NamingConventions.TriggerRow.ExcludedPrefixValue) Then Continue For

            If Not FindPrefix(currentTrigger.Name, NamingConventions.TriggerRow.PrefixValue) Then
                message = String.Format(sMessageFormat, CYVETO.SQLAuditor.Common.EDatabaseObject.Trigger.ToString, _
                    currentTrigger.Name, NamingConventions.TriggerRow.PrefixValue)
                InsertReportRow(currentTrigger.Name, message)
            End If
        Next

        'Section 3: checks Views
section3:
        If NamingConventions.IsEmptyPrefixView Then GoTo section4
        Dim currentView As SQLSchemaView

        For Each currentView In db.Views
            If FindPrefix(currentView.Name, NamingConventions.ViewRow.ExcludedPrefixValue) Then Continue For

            If Not FindPrefix(currentView.Name, NamingConventions.ViewRow.PrefixValue) Then
                message = String.Format(sMessageFormat, CYVETO.SQLAuditor.Common.EDatabaseObject.View.ToString, _
                    currentView.Name, NamingConventions.ViewRow.PrefixValue)
                InsertReportRow(currentView.Name, message)
            End If
        Next

        'Section 4: Stored Procedures
section4:
        If NamingConventions.IsEmptyPrefixStoredProcedure Then GoTo section5
        Dim currentStoredProcedure As SQLSchemaStoredProcedure

        ' Unlike ScriptGenerate, this loop does not filter names through IsSystemStoreProcedure.
        For Each currentStoredProcedure In db.StoredProcedures
            If FindPrefix(currentStoredProcedure.Name, NamingConventions.StoredProcedureRow.ExcludedPrefixValue) Then Continue For

            If Not FindPrefix(currentStoredProcedure.Name, NamingConventions.StoredProcedureRow.PrefixValue) Then
                message = String.Format(sMessageFormat, EDatabaseObject.StroeProcedure.ToString, currentStoredProcedure.Name, NamingConventions.StoredProcedureRow.PrefixValue)
                InsertReportRow(currentStoredProcedure.ID, currentStoredProcedure.Name, message)
            End If
        Next

        'Section 5: Indexes
section5:
        ' Indexes are read fresh through schemaIndexesService rather than from db, and no
        ' IsEmptyPrefix flag gates them. An empty prefix from GetPrefixForIndex skips the row
        ' instead.
        indexService = New schemaIndexesService
        indexesDS = New schemaIndexesDataSet
        indexService.GetAll(indexesDS)
        indexRows = indexesDS.schemaIndexes

        For Each indexRow As schemaIndexesDataSet.schemaIndexesRow In indexRows.Rows
            ' Any object whose name starts with "_zs" in any case is skipped. This is a wider
            ' filter than the exact-name match in IsSQLDeployAddedTable.
            If indexRow.ObjectName.ToLower.StartsWith("_zs") Then Continue For

            ' Primary keys are skipped here, so the key branch of GetPrefixForIndex is reached
            ' only through UniqueConstraint.
            If indexRow.PrimaryKey Then Continue For

            Dim script As String = indexRow.SQLScript
            ' Line breaks are flattened to spaces so that " constraint " is found even when the
            ' keyword starts a new line. A row whose script contains that word anywhere after the
            ' first character is skipped.
            script = script.Replace(Environment.NewLine, " ")
            Dim isUnNamedConstraint As Boolean = script.ToLower.IndexOf(" constraint ") > 0
            If isUnNamedConstraint Then Continue For

            prefix = GetPrefixForIndex(indexRow)
            If prefix = String.Empty Then Continue For

            ' The index name is lowercased and trimmed, and the prefix lowercased, before the
            ' StartsWith test.
            If Not indexRow.Name.ToLower.Trim.StartsWith(prefix.ToLower) Then
                message = String.Format(sMessageFormat, EDatabaseObject.Index.ToString, indexRow.Name, prefix)
                InsertReportRow(indexRow.Name, message)
            End If
        Next

        ' Compares names case-insensitively and reports a table at most once, because Exit For
        ' stops at its first same-named column.
        If MyRuleOption.ColumnNameShouldNotSameWithTableName Then
            Dim currentColumn As SQLSchemaColumn
            For Each currentTable In db.Tables
                If IsSQLDeployAddedTable(currentTable.Name) Then Continue For
                For Each currentColumn In currentTable.Columns
                    If currentTable.Name.ToLower = currentColumn.Name.ToLower Then
                        message = String.Format("Table [{0}] found a same name column,  rename it in Enterprise Management.", currentTable.Name)
                        InsertReportRow(currentTable.ID, currentTable.Name, message)
                        Exit For
                    End If
                Next
            Next
        End If

        ' The ShouldHaveSameColumnNameInConstraint option gates this foreign-key check. Every key
        ' row from schemaKeysService is examined.
        Dim schemaKeysDS As New schemaKeysDataSet
        Dim tmpKeysService As New schemaKeysService
        tmpKeysService.GetAll(schemaKeysDS)
        If MyRuleOption.ShouldHaveSameColumnNameInConstraint AndAlso schemaKeysDS.schemaKeys.Count > 0 Then
            For Each tmpRow As schemaKeysDataSet.schemaKeysRow In schemaKeysDS.schemaKeys.Rows
                ' Self-referencing keys are ignored. A row is reported only when the key and
                ' referenced column names differ. For example, Orders.CustID ->
                ' Customers.CustomerID is reported, while Orders.CustomerID ->
                ' Customers.CustomerID is not.
                If tmpRow.ObjectName.ToLower <> tmpRow.ReferencedTableName.ToLower AndAlso _
                    tmpRow.KeyColumn.ToLower <> tmpRow.ReferencedColumn.ToLower Then
                    message = String.Format("[{0}].[{1}].[{2}]: [{1}].[{3}] -> [{4}].[{5}] (Different column name in the Foreign Constraint), rename it in {6}.", _
                            tmpRow.ObjectOwner, _
                            tmpRow.ObjectName, _
                            tmpRow.Name, _
                            tmpRow.KeyColumn, _
                            tmpRow.ReferencedTableName, _
                            tmpRow.ReferencedColumn, _
                            SQLAuditor.Common.Configuration.SQLServerManagementApplicationName)
                    ' The key's owner is passed for both trailing owner arguments.
                    InsertReportRow(tmpRow.ID, tmpRow.Name, message, tmpRow.ObjectOwner, tmpRow.ObjectOwner)
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Applies the three patterns from GetRegexExps in order, each pass working on the previous
    ''' pass's output, and lets CapText decide each match. The object's own name is matched first,
    ''' case-sensitively and as literal text, so that table names occurring inside it stay untouched.
    ''' The shared fields make this method non-reentrant.
    ''' </summary>
    Public Function ReplaceTableName(ByVal tnOption As TableNameOption, ByVal script As String, ByVal objectName As String) As String
        Dim i As Integer
        Dim result As String
        Dim tableRegexExpArray() As String

        tableRegexExpArray = GetRegexExps(tnOption)
        result = script
        currentObjectNameMatches = Regex.Matches(script, Regex.Escape(objectName))
        For i = 0 To tableRegexExpArray.Length - 1
            result = Regex.Replace(result, tableRegexExpArray(i), AddressOf CapText, RegexOptions.IgnoreCase)
        Next
        ' Compares the whole output with the input. Unchanged text sets IsSync to False, replacing
        ' any earlier value.
        tnOption.IsSync = Not (result = script)
        Return result

    End Function

    ''' <summary>
    ''' Shared with CapText because a MatchEvaluator receives only the Match. GetRegexExps sets the
    ''' two names and ReplaceTableName sets the match list before any Replace runs.
    ''' </summary>
    Private m_oldTableName, m_newTableName As String
    Private currentObjectNameMatches As MatchCollection

    ''' <summary>
    ''' A match that starts inside any occurrence of the scripted object's own name is returned as
    ''' is. Otherwise the old table name, as literal text, is replaced case-insensitively within the
    ''' matched text only. For example, when table usr is renamed to tblusr, a match starting inside trigger name
    ''' trg_usr_audit is kept.
    ''' </summary>
    Private Function CapText(ByVal m As System.Text.RegularExpressions.Match) As String
        'To solve the problem in the SQL keyword like [ as usr ]
        Dim sFound As String = (m.ToString)

        For Each foundObject As Match In currentObjectNameMatches
            If m.Index >= foundObject.Index AndAlso m.Index < foundObject.Index + foundObject.Length Then Return sFound
        Next

        sFound = Regex.Replace(sFound, Regex.Escape(m_oldTableName), m_newTableName.Replace("$", "$$"), RegexOptions.IgnoreCase)

        Return sFound

    End Function

    ''' <summary>
    ''' Sets the shared old and new names, trimmed, and fills three patterns from the configured
    ''' format strings. Argument {0} is the old name, escaped as literal text. Argument {1} is "*", or empty when the name
    ''' contains a space. Only step 1 gets {2}: empty when the owner is dbo in any case, otherwise
    ''' "|" followed by the owner.
    ''' </summary>
    Private Function GetRegexExps(ByVal tnOption As TableNameOption) As String()
        Dim regexArray(2) As String
        Dim stepFliterWord As String

        m_oldTableName = tnOption.OldName.Trim
        m_newTableName = tnOption.NewName.Trim

        'For the filter of seperated rows highlight.
        stepFliterWord = "*"
        ' The name is already trimmed, so any space found is an inner one. For example, "Order
        ' Details" sets the filter word to empty.
        If m_oldTableName.IndexOf(" ") > 0 Then
            stepFliterWord = ""
        End If

        regexArray(0) = String.Format(Common.Configuration.RegexForReplaceTableNameStep1, Regex.Escape(m_oldTableName), stepFliterWord, IIf(tnOption.Owner.ToLower = "dbo", "", "|" & tnOption.Owner))
        regexArray(1) = String.Format(Common.Configuration.RegexForReplaceTableNameStep2, Regex.Escape(m_oldTableName), stepFliterWord)
        regexArray(2) = String.Format(Common.Configuration.RegexForReplaceTableNameStep3, Regex.Escape(m_oldTableName), stepFliterWord)

        Return regexArray

    End Function


    ''' <summary>
    ''' Runs sp_depends on a fresh connection from WorkingDatabaseSettings and judges the result by
    ''' its shape. No rows filled, or no tables, means no dependence. A single result table counts
    ''' as a dependence only when it has exactly two columns. Two or more tables always count. Only
    ''' a SqlException is caught and recorded, and any other exception propagates after Finally
    ''' closes the connection.
    ''' </summary>
    Private Function GetDependence(ByVal objectName As String) As ObjectDependenceOption
        'If the primary key of the table has depency, Then Returns True
        'else Returns False.
        Dim cnn As New SqlConnection(WorkingDatabaseSettings.CnnString)
        Dim cmd As New SqlCommand("sp_depends", cnn)
        cmd.CommandType = CommandType.StoredProcedure

        ' The object name is sent as a VarChar parameter, not spliced into command text.
        Dim param As New SqlParameter("@objname", SqlDbType.VarChar)
        param.Value = objectName
        cmd.Parameters.Add(param)

        Dim da As New SqlDataAdapter(cmd)
        Dim oReturn As New ObjectDependenceOption

        Try
            cnn.Open()
            Dim ds As New DataSet
            Dim iResult As Integer = da.Fill(ds)

            If iResult = 0 Then
                oReturn.HasDependence = False
            Else
                If ds.Tables.Count = 0 Then
                    oReturn.HasDependence = False
                ElseIf ds.Tables.Count = 1 Then
                    oReturn.HasDependence = ds.Tables.Item(0).Columns.Count = 2
                Else
                    oReturn.HasDependence = True
                End If
            End If
            ds.Dispose()
        Catch ex As SqlException
            oReturn.FoundException = True
            oReturn.ExceptionMessage = ex.Message
        Finally
            cnn.Close()
        End Try

        Return oReturn
    End Function

#Region " ScriptGenerate Code "

    ''' <summary>
    ''' Builds the T-SQL script in the same section order as ReportGenerate. Tables run first
    ''' because their queued renames drive the trigger rewrites. Tables are renamed with sp_rename.
    ''' Triggers, views and procedures are dropped and recreated under prefix plus old name.
    ''' Nonconforming indexes are dropped and recreated. Column and foreign-key problems only
    ''' produce PRINT text.
    ''' </summary>
    Public Overrides Function ScriptGenerate() As String

        Cursor.Current = Cursors.WaitCursor

        Dim sqlReservedWordArray() As String = Nothing
        Dim tableNameOptionArray As New ArrayList

        ' Both header messages go into the header that AppendHeader writes before any section
        ' output. AppendFooter closes the script at the end.
        Dim sqlHeaderMessages() As String = New String() {WARNING1, WARNING2}
        Dim scriptBuilder As SQLScript = GetSQLScirptBuilder()

        scriptBuilder.AppendHeader(RuleTitle, ScriptActionDescription, sqlHeaderMessages, True)

        Dim db As CYVETO.SQLAuditor.Business.Schema.SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        ' Set by every section that writes anything, including renames that were blocked. If it
        ' stays False, the script holds only the "meets the convention" message.
        Dim isErrorFound As Boolean = False                                                         'True - Problem Found
        Dim comma As String = ","
        Dim commaArray() As Char = comma.ToCharArray
        Dim prefix, newName As String
        Dim currentName As String

        'Section 1: check Tables
        If NamingConventions.IsEmptyPrefixTable Then GoTo section2

        Dim currentTable As SQLSchemaTable
        Dim oldName As String
        Dim bResult As ObjectDependenceOption
        Dim tnOption As TableNameOption
        ' New table names take the first entry of PrefixValue, while the other sections use
        ' PrefixDefaultValue. For example, "tbl,t_" renames Orders to tblOrders.
        prefix = GetFirstDefaultPrefix(NamingConventions.TableRow.PrefixValue)

        For Each currentTable In db.Tables
            currentName = currentTable.Name
            If (IsSQLDeployAddedTable(currentName) OrElse _
                FindPrefix(currentTable.Name, NamingConventions.TableRow.ExcludedPrefixValue)) Then Continue For
            If FindPrefix(currentTable.Name, NamingConventions.TableRow.PrefixValue) = False Then
                scriptBuilder.AppendComment("Table [" & currentName & "]")
                newName = prefix & currentName
                oldName = currentName
                scriptBuilder.AppendPrintStatement("Renaming table [" & currentName & "] to [" & newName & "]")


                ' When db.FindObjectName reports a match, the script only prints a request for a
                ' manual rename, and no rename or dependence check follows.
                If db.FindObjectName(EDatabaseObject.Table, currentName) Then
                    scriptBuilder.AppendPrintStatement(String.Format("There is already a Table named '{1}', please rename '{0}' manually.", currentName, newName))
                Else
                    'check the dependence on this table
                    bResult = GetDependence(currentName)
                    If bResult.FoundException Then
                        scriptBuilder.AppendComment(String.Format("Cannot renaming table [{0}] to [{1}] - {2};", currentName, newName, bResult.ExceptionMessage))
                        scriptBuilder.AppendLine(String.Format("--EXEC sp_depends '{0}'", currentName))
                    ElseIf bResult.HasDependence Then
                        scriptBuilder.AppendComment(String.Format("Cannot renaming table [{0}] to [{1}] - there are dependences on this table;", currentName, newName))
                        scriptBuilder.AppendLine(String.Format("--EXEC sp_depends '{0}'", currentName))
                    Else
                        ' Single quotes are doubled for the T-SQL literals. For example, O'Hara
                        ' becomes 'O''Hara'.
                        scriptBuilder.AppendLine(String.Format("EXEC sp_rename '{0}','{1}'", oldName.Replace("'", "''"), newName.Replace("'", "''")))
                        'collect the table name  
                        tnOption = New TableNameOption
                        ' Only tables that actually get sp_rename are queued, so trigger bodies
                        ' are rewritten only for those tables.
                        tnOption.Owner = currentTable.Owner.Trim
                        tnOption.OldName = currentName.Trim
                        tnOption.NewName = newName.Trim
                        tableNameOptionArray.Add(tnOption)
                    End If
                    ' The flag is set and db.RenameObjectName is called whether the rename was
                    ' written or blocked.
                    isErrorFound = True
                    db.RenameObjectName(EDatabaseObject.Table, oldName, newName)
                End If

            End If
        Next

        'Section 2: check Triggers
section2:
        If NamingConventions.IsEmptyPrefixTrigger Then GoTo section3

        Dim currentTrigger As SQLSchemaTrigger
        ' Trigger names take the first entry of PrefixDefaultValue, not PrefixValue.
        prefix = GetFirstDefaultPrefix(NamingConventions.TriggerRow.PrefixDefaultValue)

        For Each currentTrigger In db.Triggers
            currentName = currentTrigger.Name
            If FindPrefix(currentTrigger.Name, NamingConventions.TriggerRow.ExcludedPrefixValue) Then Continue For

            If FindPrefix(currentTrigger.Name, NamingConventions.TriggerRow.PrefixValue) = False Then
                scriptBuilder.AppendComment("Trigger [" & currentName & "]")
                newName = prefix & currentName

                scriptBuilder.AppendPrintStatement("Renaming trigger [" & currentName & "] to [" & newName & "]")
                ' The drop is scripted while the trigger still has its old name. Name is switched
                ' to newName only to script the create, and it is restored afterwards so the
                ' schema object keeps its name.
                scriptBuilder.Append(currentTrigger.Script(SQLScriptType.Drop))
                oldName = currentName
                currentTrigger.NameInSQLScript = currentName

                currentTrigger.Name = newName
                Dim sScript As String = currentTrigger.Script(SQLScriptType.Create)

                'Step 1: Replace related tables in new name
                For Each tnOption In tableNameOptionArray
                    ' Each queued table rename is applied in queue order, each working on the
                    ' previous result. Passing the old trigger name protects table names that
                    ' occur inside it.
                    sScript = ReplaceTableName(tnOption, sScript, oldName)
                Next

                'Display the synchronised table renames
                For Each tnOption In tableNameOptionArray
                    ' IsSync here reflects only this trigger's pass, so the prints list exactly
                    ' the tables renamed in its body.
                    If tnOption.IsSync Then
                        scriptBuilder.AppendPrintStatement("Renaming table from [" & tnOption.OldName & "] to [" & tnOption.NewName & "]")
                    End If
                Next

                scriptBuilder.Append(sScript)

                'Restore old name
                currentTrigger.Name = oldName
                isErrorFound = True

            Else
                'Step 2: Replace related tables though in old name

                Dim oldSQLScript As String = currentTrigger.SQLScript
                ' A conforming trigger is rewritten only if a queued table rename changes its
                ' stored SQLScript, and then it is dropped and re-added with the rewritten body.
                For Each tnOption In tableNameOptionArray
                    oldSQLScript = ReplaceTableName(tnOption, oldSQLScript, currentTrigger.Name)
                Next
                If Not oldSQLScript = currentTrigger.SQLScript Then
                    scriptBuilder.AppendComment("Trigger [" & currentName & "]")
                    For Each tnOption In tableNameOptionArray
                        If tnOption.IsSync Then
                            scriptBuilder.AppendPrintStatement("Renaming table from [" & tnOption.OldName & "] to [" & tnOption.NewName & "]")
                        End If
                    Next
                    scriptBuilder.Append(currentTrigger.Script(SQLScriptType.Drop))
                    scriptBuilder.Append(oldSQLScript)
                    isErrorFound = True
                End If
            End If
        Next

        'Section 3: checks Views
section3:
        If NamingConventions.IsEmptyPrefixView Then GoTo section4

        Dim currentView As SQLSchemaView

        ' View names take the first entry of PrefixDefaultValue.
        prefix = GetFirstDefaultPrefix(NamingConventions.ViewRow.PrefixDefaultValue)

        For Each currentView In db.Views

            currentName = currentView.Name
            If FindPrefix(currentView.Name, NamingConventions.ViewRow.ExcludedPrefixValue) Then Continue For

            If FindPrefix(currentView.Name, NamingConventions.ViewRow.PrefixValue) = False Then
                scriptBuilder.AppendComment("View [" & currentName & "]")
                newName = prefix & currentName

                scriptBuilder.AppendPrintStatement("Renaming view [" & currentName & "] to [" & newName & "]")

                If db.FindObjectName(EDatabaseObject.View, currentName) Then
                    scriptBuilder.AppendPrintStatement(String.Format("There is already a Table named '{1}', please rename '{0}' manually.", currentName, newName))
                Else
                    'check the dependence on this View
                    Dim result As ObjectDependenceOption = GetDependence(currentName)
                    ' A view with dependences gets only a commented-out sp_depends line. Otherwise
                    ' it is dropped under its old name and created with Name briefly set to the
                    ' new name.
                    If result.HasDependence OrElse result.FoundException Then
                        If result.FoundException Then
                            scriptBuilder.AppendComment(String.Format("Cannot renaming view [{0}] to [{1}] - {2};", currentName, newName, result.ExceptionMessage))
                            scriptBuilder.Append("--EXEC sp_depends '" & currentName & "'" & Environment.NewLine)
                        Else
                            scriptBuilder.AppendComment(String.Format("Cannot renaming view [{0}] to [{1}] - there are dependence on this table;", currentName, newName))
                            scriptBuilder.Append("--EXEC sp_depends '" & currentName & "'" & Environment.NewLine)
                        End If
                    Else
                        scriptBuilder.Append(currentView.Script(SQLScriptType.Drop))
                        oldName = currentName
                        currentView.Name = newName
                        currentView.NameInSQLScript = currentName
                        scriptBuilder.Append(currentView.Script(SQLScriptType.Create))
                    End If
                    ' The view's name is restored in every branch, and db.RenameObjectName is
                    ' still called when the rename was blocked.
                    currentView.Name = currentName
                    isErrorFound = True
                    db.RenameObjectName(EDatabaseObject.View, currentName, newName)
                End If
            End If

        Next

        'Section 4: Stored Procedures
section4:
        If NamingConventions.IsEmptyPrefixStoredProcedure Then GoTo section5

        Dim currentStoredProcedure As SQLSchemaStoredProcedure
        ' Procedure names take the first entry of PrefixDefaultValue.
        prefix = GetFirstDefaultPrefix(NamingConventions.StoredProcedureRow.PrefixDefaultValue)

        For Each currentStoredProcedure In db.StoredProcedures
            currentName = currentStoredProcedure.Name
            ' Names that IsSystemStoreProcedure accepts are never renamed.
            If IsSystemStoreProcedure(currentName) Then Continue For
            If FindPrefix(currentStoredProcedure.Name, NamingConventions.StoredProcedureRow.ExcludedPrefixValue) Then Continue For
            If FindPrefix(currentStoredProcedure.Name, NamingConventions.StoredProcedureRow.PrefixValue) = False Then
                'action --generate script
                scriptBuilder.AppendComment("Stored Procedure [" & currentName & "]")
                newName = prefix & currentName

                scriptBuilder.AppendPrintStatement("Renaming stored procedure [" & currentName & "] to [" & newName & "]")

                If db.FindObjectName(EDatabaseObject.StroeProcedure, currentName) Then
                    scriptBuilder.AppendPrintStatement(String.Format("There is already a Table named '{1}', please rename '{0}' manually.", currentName, newName))
                Else
                    'check the dependence on this stored procedure
                    Dim result As ObjectDependenceOption = GetDependence(currentName)
                    ' Works like the view branch: a dependence leaves only a commented-out
                    ' sp_depends line, otherwise the procedure is dropped and recreated under the
                    ' new name.
                    If result.HasDependence OrElse result.FoundException Then
                        If result.FoundException Then
                            scriptBuilder.AppendComment(String.Format("Cannot renaming stored procedure [{0}] to [{1}] - {2};", currentName, newName, result.ExceptionMessage))
                            scriptBuilder.Append("--EXEC sp_depends '" & currentName & "'" & Environment.NewLine)
                        Else
                            scriptBuilder.AppendComment(String.Format("Cannot renaming stored procedure [{0}] to [{1}] - there are dependence on this table;", currentName, newName))
                            scriptBuilder.Append("--EXEC sp_depends '" & currentName & "'" & Environment.NewLine)
                        End If
                    Else
                        scriptBuilder.Append(currentStoredProcedure.Script(SQLScriptType.Drop))
                        oldName = currentName
                        currentStoredProcedure.Name = newName
                        currentStoredProcedure.NameInSQLScript = currentName
                        scriptBuilder.Append(currentStoredProcedure.Script(SQLScriptType.Create))
                    End If
                    currentStoredProcedure.Name = currentName
                    isErrorFound = True
                    db.RenameObjectName(EDatabaseObject.StroeProcedure, currentName, newName)

                End If

            End If

        Next

        'Section 5: Indexes
section5:
        ' Holds lowercased "object_newindexname" keys so that each new index is created at most
        ' once per object. A later row producing the same key is skipped, so its index is neither
        ' dropped nor recreated.
        Dim alreadyGeneratedIndexNames As New Specialized.StringCollection
        Dim indexService As New schemaIndexesService
        Dim indexesDS As New schemaIndexesDataSet
        indexService.GetAll(indexesDS)
        Dim indexRows As schemaIndexesDataSet.schemaIndexesDataTable = indexesDS.schemaIndexes

        For Each indexRow As schemaIndexesDataSet.schemaIndexesRow In indexRows.Rows
            If indexRow.ObjectName.ToLower.StartsWith("_zs") Then Continue For
            ' The same skip rules as ReportGenerate apply: "_zs" objects, primary keys, and
            ' scripts containing " constraint ".
            If indexRow.PrimaryKey Then Continue For

            Dim script As String = indexRow.SQLScript
            script = script.Replace(Environment.NewLine, " ")
            Dim isUnNamedConstraint As Boolean = script.ToLower.IndexOf(" constraint ") > 0
            If isUnNamedConstraint Then Continue For

            'action for index
            prefix = GetPrefixForIndex(indexRow)
            If prefix = String.Empty Then Continue For

            If Not indexRow.Name.ToLower.Trim.StartsWith(prefix.ToLower) Then
                If alreadyGeneratedIndexNames.Contains(String.Format("{0}_{1}{0}_{2}", indexRow.ObjectName, prefix, indexRow.ColumnName).ToLower) Then Continue For

                scriptBuilder.AppendComment(String.Format("Droping Index [{2}] on [{0}].[{1}]", indexRow.ObjectOwner, indexRow.ObjectName, indexRow.Name))
                ' The configuration flag chooses between the "DROP INDEX name ON owner.table" form
                ' and the "owner.table.index" dotted form.
                If SQLAuditor.Common.Configuration.IsSQLServer2005 Then
                    scriptBuilder.Append(String.Format("DROP INDEX [{2}] ON [{0}].[{1}]", indexRow.ObjectOwner, indexRow.ObjectName, indexRow.Name))
                Else
                    scriptBuilder.Append(String.Format("DROP INDEX [{0}].[{1}].[{2}]", indexRow.ObjectOwner, indexRow.ObjectName, indexRow.Name))
                End If


                ' New name is prefix, object and column. For example, prefix "ix_", table Orders
                ' and column CustID give ix_Orders_CustID, with key "orders_ix_orders_custid".
                Dim newIndexName As String = String.Format("{0}{1}_{2}", prefix, indexRow.ObjectName, indexRow.ColumnName)
                Dim objFullName As String = String.Format("{0}_{1}", indexRow.ObjectName, newIndexName).ToLower
                If Not alreadyGeneratedIndexNames.Contains(objFullName) Then
                    'create new one
                    scriptBuilder.AppendComment(String.Format("Creating Index [{2}] on [{0}].[{1}]", _
                                                          indexRow.ObjectOwner, indexRow.ObjectName, newIndexName))

                    Dim sOldIndexPart As String = String.Format("INDEX [{0}] ON", indexRow.Name).ToLower
                    Dim sNewIndexPart As String = String.Format("INDEX [{0}] ON", newIndexName).ToLower
                    Dim createIndexScript As String

                    ' The whole stored script is lowercased before the "index [name] on" text is
                    ' swapped, so the appended CREATE is entirely lowercase. If that exact text is
                    ' absent, the script is appended with its old name.
                    createIndexScript = indexRow.SQLScript.ToLower.Replace(sOldIndexPart, sNewIndexPart)

                    scriptBuilder.Append(createIndexScript)
                    alreadyGeneratedIndexNames.Add(objFullName)
                End If

                isErrorFound = True
            End If

        Next
        ' Clears the set once all index rows are done.
        alreadyGeneratedIndexNames.Clear()
        'Section 6: checks columns if had a same name with it's table
        If MyRuleOption.ColumnNameShouldNotSameWithTableName Then

            ' Same-named columns are only reported through PRINT, because no rename script is
            ' generated for them.
            Dim currentColumn As SQLSchemaColumn

            For Each currentTable In db.Tables
                currentName = currentTable.Name
                If IsSQLDeployAddedTable(currentName) Then Continue For

                For Each currentColumn In currentTable.Columns
                    If currentTable.Name.ToLower = currentColumn.Name.ToLower Then
                        scriptBuilder.AppendPrintStatement( _
                            String.Format("Table [{0}] found a same name column,  rename it in {1}.", currentTable.Name, Common.Configuration.SQLServerManagementApplicationName))
                        isErrorFound = True
                        Exit For
                    End If
                Next
            Next
        End If

        'Section 7: ShouldHaveSameColumnNameInConstraint

        Dim schemaKeysDS As New schemaKeysDataSet
        Dim tmpKeysService As New schemaKeysService
        tmpKeysService.GetAll(schemaKeysDS)
        ' The same self-reference and column-name filter as ReportGenerate applies, and the output
        ' is PRINT text only.
        If MyRuleOption.ShouldHaveSameColumnNameInConstraint AndAlso schemaKeysDS.schemaKeys.Count > 0 Then
            For Each tmpRow As schemaKeysDataSet.schemaKeysRow In schemaKeysDS.schemaKeys.Rows
                If tmpRow.ObjectName.ToLower <> tmpRow.ReferencedTableName.ToLower AndAlso _
                    tmpRow.KeyColumn.ToLower <> tmpRow.ReferencedColumn.ToLower Then
                    Dim comment As String = String.Format("[{0}].[{1}].[{2}]: [{1}].[{3}] -> [{4}].[{5}] (Different column name in the Foreign Constraint), rename it in {6}.", _
                            tmpRow.ObjectOwner, _
                            tmpRow.ObjectName, _
                            tmpRow.Name, _
                            tmpRow.KeyColumn, _
                            tmpRow.ReferencedTableName, _
                            tmpRow.ReferencedColumn, _
                            SQLAuditor.Common.Configuration.SQLServerManagementApplicationName)
                    scriptBuilder.AppendPrintStatement(comment)
                    isErrorFound = True
                End If
            Next
        End If
        'Section 8: Final output
        If Not isErrorFound Then
            scriptBuilder.AppendPrintStatement("Objects meet the current naming convention. Refer to 'Naming Conventions' tab in Tools>Options")
        End If
        scriptBuilder.AppendFooter()

        ' Reached only when no exception occurred, so the cursor reset is skipped if a section
        ' throws.
        Cursor.Current = Cursors.Default

        Return scriptBuilder.ToString()

    End Function

    ''' <summary>
    ''' Chooses the NamingConventions row from the index flags and returns its first default prefix.
    ''' Primary keys and unique constraints pick between the clustered and nonclustered primary-key
    ''' rows. Other indexes pick by clustered and unique. For example, a nonclustered unique index
    ''' that is not a constraint maps to NonClusteredUniqueIndexRow. An empty result makes both
    ''' callers skip the row.
    ''' </summary>
    Private Function GetPrefixForIndex(ByVal row As schemaIndexesDataSet.schemaIndexesRow) As String

        If row.PrimaryKey Or row.UniqueConstraint Then
            If row.Clustered Then
                Return GetFirstDefaultPrefix(NamingConventions.ClusteredPrimaryKeyRow.PrefixDefaultValue)
            Else
                Return GetFirstDefaultPrefix(NamingConventions.NonClusteredPrimaryKeyRow.PrefixDefaultValue)
            End If
        Else
            If row.Clustered Then
                If row.UniqueIndex Then
                    Return GetFirstDefaultPrefix(NamingConventions.ClusteredUniqueIndexRow.PrefixDefaultValue)
                Else
                    Return GetFirstDefaultPrefix(NamingConventions.ClusteredNonUniqueIndexRow.PrefixDefaultValue)
                End If
            Else
                If row.UniqueIndex Then
                    Return GetFirstDefaultPrefix(NamingConventions.NonClusteredUniqueIndexRow.PrefixDefaultValue)
                Else
                    Return GetFirstDefaultPrefix(NamingConventions.NonClusteredIndexRow.PrefixDefaultValue)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' After the script runs, marks tables, views and procedures stale so that IsRefreshRequired
    ''' returns True. Trigger and index state is not touched here.
    ''' </summary>
    Public Overrides Sub ScriptHasBeenRun()
        Dim schema As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        schema.Tables.IsSchemaCurrent = False
        schema.Views.IsSchemaCurrent = False
        schema.StoredProcedures.IsSchemaCurrent = False
    End Sub

    ''' <summary>
    ''' Returns False only when the database and its table, view and procedure collections are all
    ''' marked current.
    ''' </summary>
    Public Overrides Function IsRefreshRequired() As Boolean
        Dim schema As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        If schema.IsSchemaCurrent AndAlso schema.Tables.IsSchemaCurrent _
            AndAlso schema.Views.IsSchemaCurrent AndAlso schema.StoredProcedures.IsSchemaCurrent Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region

#Region " Option Code "

    ''' <summary>
    ''' Casts the base class's m_ruleOption, which stays Nothing until LoadRuleOptions runs.
    ''' </summary>
    Public ReadOnly Property MyRuleOption() As Common.RuleNamingConventionOption
        Get
            Return CType(m_ruleOption, Common.RuleNamingConventionOption)
        End Get
    End Property

    ''' <summary>
    ''' Replaces the option object on every call and reads each flag with True as its default.
    ''' Always returns True.
    ''' </summary>
    Public Overrides Function LoadRuleOptions() As Boolean
        ' Create a new RuleOption object
        m_ruleOption = New Common.RuleNamingConventionOption
        ' Load the ID of this particular rule
        m_ruleOption.EnumRuleID = SQLAuditor.Common.ERuleID.RuleObjectPrefixViolatesConvention


        MyRuleOption.ColumnNameShouldNotSameWithTableName = RuleOptionsManager.GetRuleOptionBoolean(m_ruleOption.EnumRuleID, EOptionField.ColumnNameShouldNotSameWithTableName, True)
        MyRuleOption.ShouldHaveSameColumnNameInConstraint = RuleOptionsManager.GetRuleOptionBoolean(m_ruleOption.EnumRuleID, EOptionField.ShouldHaveSameColumnNameInConstraint, True)
        MyRuleOption.ShouldCheckTableNameSingularOrPlural = RuleOptionsManager.GetRuleOptionBoolean(m_ruleOption.EnumRuleID, EOptionField.ShouldCheckTableNameSingularOrPlural, True)
        MyRuleOption.ShouldCheckTableNameSingular = RuleOptionsManager.GetRuleOptionBoolean(m_ruleOption.EnumRuleID, EOptionField.ShouldCheckTableNameSingular, True)

        Return True
    End Function

    ''' <summary>
    ''' Returns False and writes nothing when options were never loaded.
    ''' </summary>
    Public Overrides Function SaveRuleOptions() As Boolean
        If Not (m_ruleOption Is Nothing) Then
            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, EOptionField.ColumnNameShouldNotSameWithTableName, MyRuleOption.ColumnNameShouldNotSameWithTableName)
            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, EOptionField.ShouldHaveSameColumnNameInConstraint, MyRuleOption.ShouldHaveSameColumnNameInConstraint)
            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, EOptionField.ShouldCheckTableNameSingularOrPlural, MyRuleOption.ShouldCheckTableNameSingularOrPlural)
            RuleOptionsManager.SetRuleOptionValue(MyRuleOption.EnumRuleID, EOptionField.ShouldCheckTableNameSingular, MyRuleOption.ShouldCheckTableNameSingular)

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Requires LoadRuleOptions first, because MyRuleOption is Nothing before then. Sets all four
    ''' flags to True and persists them at once.
    ''' </summary>
    Public Overrides Sub ResetRuleOptions()
        MyRuleOption.ColumnNameShouldNotSameWithTableName = True
        MyRuleOption.ShouldHaveSameColumnNameInConstraint = True
        MyRuleOption.ShouldCheckTableNameSingularOrPlural = True
        MyRuleOption.ShouldCheckTableNameSingular = True
        SaveRuleOptions()
    End Sub

#End Region

#Region " Wizard Code "
    Public Overrides ReadOnly Property WizardDescription() As String
        Get
            Return String.Empty
        End Get
    End Property

#End Region

#Region " Enumerations "

    ''' <summary>
    ''' These are the keys under which RuleOptionsManager stores this rule's flags.
    ''' </summary>
    Public Enum EOptionField
        ColumnNameShouldNotSameWithTableName
        ShouldHaveSameColumnNameInConstraint
        ShouldCheckTableNameSingularOrPlural
        ShouldCheckTableNameSingular
    End Enum

#End Region

    ''' <summary>
    ''' Sets the separator used by FindPrefix and GetFirstDefaultPrefix, which read it through CChar
    ''' and so use its first character.
    ''' </summary>
    Public Sub New()
        splitChar = ","
    End Sub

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


End Class

End Namespace
