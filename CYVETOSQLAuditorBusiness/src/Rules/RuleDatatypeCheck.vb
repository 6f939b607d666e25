Option Compare Text

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema
Imports CYVETO.SQLAuditor.RAD.Data

Namespace Rules

    Partial Public Class RuleDatatypeCheck
        Inherits SQLAuditorRuleBase

        ''' <summary>
        ''' m_DataTypeString stays empty until LoadRuleOptions fills it from the rule ID, so
        ''' DataTypeString reads empty before options are loaded.
        ''' </summary>
        Public Sub New()
            m_DataTypeString = String.Empty
        End Sub

        ''' <summary>
        ''' Under Option Compare Text these Select Case matches ignore case; the ntext rule reports
        ''' only, and any unlisted rule ID yields False.
        ''' </summary>
        Public Overrides ReadOnly Property CanGenerateScript() As Boolean
            Get
                Select Case StrRuleID
                    Case "RuleDatatypeNcharToChar"
                        Return True

                    Case "RuleDatatypeNvarcharToVarchar"
                        Return True

                    Case "RuleDatatypeNtextToText"
                        Return False

                    Case "RuleDataTypeBitToSmallInt"
                        Return True

                    Case "RuleBitColumnAllowsNull"
                        Return True

                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Only the nchar and ntext rules answer True; every other rule ID, including unknown ones,
        ''' falls through to False.
        ''' </summary>
        Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
            Get
                Select Case StrRuleID
                    Case "RuleDatatypeNcharToChar", "RuleDatatypeNtextToText"
                        Return True
                End Select

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Unknown rule IDs get "Error", while the ntext rule gets an empty string because its
        ''' script only prints a list.
        ''' </summary>
        Public Overrides ReadOnly Property WizardDescription() As String
            Get
                Select Case StrRuleID
                    Case "RuleDatatypeNcharToChar", "RuleDatatypeNvarcharToVarchar", "RuleDataTypeBitToSmallInt", "RuleBitColumnAllowsNull"
                        Return "SQL Script"

                    Case "RuleDatatypeNtextToText"
                        Return String.Empty

                End Select

                Return "Error"
            End Get
        End Property

        ''' <summary>
        ''' Walks every column of every table in the current database and adds one report row per
        ''' column to change; ScriptGenerate later rebuilds its work list from these rows.
        ''' </summary>
        Public Overrides Function ReportGenerate() As ReportGenerateResult

            Dim strFromDataType As String
            ' The bit rule always starts from bit; the other rules take their source type from the
            ' loaded RuleDataTypeCheckOption.
            If StrRuleID.ToLower = ERuleID.RuleDataTypeBitToSmallInt.ToString.ToLower Then
                strFromDataType = "bit"
            Else
                strFromDataType = CType(RuleOption, RuleDataTypeCheckOption).FromDataType
            End If

            Dim db As SQLSchemaDatabase
            db = SQLServerCurr.Databases.Current

            Dim op As RuleDataTypeCheckOption = CType(m_ruleOption, RuleDataTypeCheckOption)
            Dim sFormat As String
            sFormat = "Change [{0}].[{1}].[{2}] from {3} to {4}"

            For Each t As SQLSchemaTable In db.Tables
                For Each c As SQLSchemaColumn In t.Columns
                    ' For the bit rule each column goes through an ElseIf chain: bit is always
                    ' reported, while the narrower integer changes apply only when their option is
                    ' on and the live data fits the smaller type.
                    If EnumRuleId = ERuleID.RuleDataTypeBitToSmallInt Then
                        Dim booHasSpecialCase As Boolean = False
                        Dim strSpecialCaseFromDataType As String = String.Empty
                        Dim strSpecialCaseToDataType As String = String.Empty

                        ' A bit column needs no data check, since every bit value fits in
                        ' smallint.
                        If c.Datatype.ToLower = strFromDataType.ToLower Then
                            booHasSpecialCase = True
                            strSpecialCaseFromDataType = "bit"
                            strSpecialCaseToDataType = "smallint"
                        ElseIf (MyRuleOption.EnableToChangeSmallintToTinyint AndAlso c.Datatype.ToLower = "smallint") Then
                            ' Tinyint holds 0 to 255 (2 ^ 8 - 1), so a smallint column qualifies
                            ' only when no stored value lies outside that range and the table has
                            ' rows.
                            booHasSpecialCase = _
                                Not CheckDataOutOfRange(t, c.Name, 0, (2 ^ 8) - 1)
                            strSpecialCaseFromDataType = "smallint"
                            strSpecialCaseToDataType = "tinyint"
                        ElseIf ((MyRuleOption.EnableToChangeIntToSmallint AndAlso c.Datatype.ToLower = "int") Or c.Datatype.ToLower = "integer") Then
                            ' Bounds work out to -32768 and 32767, the smallint range; values are
                            ' Doubles and are formatted into the SQL text.
                            booHasSpecialCase = _
                                Not CheckDataOutOfRange(t, c.Name, -1 * (2 ^ 15), (2 ^ 15) - 1)
                            strSpecialCaseFromDataType = "int"
                            strSpecialCaseToDataType = "smallint"
                        ElseIf (MyRuleOption.EnableToChangeBigintToInt AndAlso c.Datatype.ToLower = "bigint") Then
                            ' Bounds work out to -2147483648 and 2147483647, the int range.
                            booHasSpecialCase = _
                                Not CheckDataOutOfRange(t, c.Name, -1 * (2 ^ 31), (2 ^ 31) - 1)
                            strSpecialCaseFromDataType = "bigint"
                            strSpecialCaseToDataType = "int"
                        End If

                        If booHasSpecialCase Then
                            ' The table name and target type passed last are what ScriptGenerate
                            ' uses to match this column and choose its new type.
                            Me.InsertReportRow( _
                                t.ID, c.Name, _
                                String.Format(sFormat, t.Owner, t.Name, c.Name, strSpecialCaseFromDataType, strSpecialCaseToDataType), _
                                t.Name, strSpecialCaseToDataType)
                        End If
                    Else
                        ' Non-bit rules report every column whose type equals the configured
                        ' source type, without checking data.
                        If c.Datatype.ToLower = strFromDataType.ToLower Then
                            Me.InsertReportRow( _
                                t.ID, c.Name, _
                                String.Format(sFormat, t.Owner, t.Name, c.Name, op.FromDataType, op.ToDataType), _
                                t.Name, op.ToDataType)
                        End If
                    End If
                Next
            Next
        End Function

        ''' <summary>
        ''' Builds a T-SQL script from the report rows: per table it drops constraints, relations,
        ''' indexes and defaults, alters each reported column, restores defaults, constraints and
        ''' indexes, and restores all relations at the very end.
        ''' </summary>
        Public Overrides Function ScriptGenerate() As String
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim strFromDataType As String
            Dim strToDataType As String


            ' These starting values are overwritten per column inside the table loop, where the
            ' current type and the reported target are used.
            If EnumRuleId = ERuleID.RuleDataTypeBitToSmallInt Then
                strFromDataType = "bit"
                strToDataType = "smallint"
            Else
                strFromDataType = CType(RuleOption, RuleDataTypeCheckOption).FromDataType
                strToDataType = CType(RuleOption, RuleDataTypeCheckOption).ToDataType
            End If


            Dim sqlScriptBuilder As SQLScript = GetSQLScirptBuilder()

            Dim db As SQLSchemaDatabase
            db = SQLServerCurr.Databases.Current

            ' Each Hashtable is keyed by object name so an object shared by several changed
            ' columns is dropped and recreated once.
            Dim relationList As Hashtable, indexList As Hashtable, constraintList As Hashtable
            relationList = New Hashtable
            indexList = New Hashtable
            constraintList = New Hashtable

            sqlScriptBuilder.AppendHeader(RuleTitle, ScriptActionDescription, Nothing, True)

            Dim objTable As tblReportDataSet.tblReportDataTable = GetReportTable()

            ' The ntext rule emits no ALTER statements, only PRINT lines listing the reported
            ' columns, and returns before the table loop.
            If EnumRuleId = ERuleID.RuleDataTypeNTextToText Then

                Dim intMaxColumnNameLen, intMaxColumnSummaryLen, intTotalLineLen As Integer
                intMaxColumnNameLen = 0
                intMaxColumnSummaryLen = 0

                For Each objRow As tblReportDataSet.tblReportRow In objTable
                    If objRow.Name.Length > intMaxColumnNameLen Then
                        intMaxColumnNameLen = objRow.Name.Length
                    End If

                    If objRow.Summary.Length > intMaxColumnSummaryLen Then
                        intMaxColumnSummaryLen = objRow.Summary.Length
                    End If
                Next

                ' Two spaces of padding follow the longest name; for a longest name of 10
                ' characters the format becomes "{0,-12}{1,-44}".
                intMaxColumnNameLen += 2

                ' Doubled braces survive String.Format as literal braces, so the result is itself
                ' a format string with a computed column width.
                Dim format As String = String.Format("{{0,-{0}}}{{1,-44}}", intMaxColumnNameLen)

                intTotalLineLen = intMaxColumnNameLen + intMaxColumnSummaryLen

                sqlScriptBuilder.AppendPrintStatement(String.Format(format, "Column Name", "Description"))
                ' PadLeft on a one-character string yields a dash line as long as the name column
                ' plus the longest summary.
                sqlScriptBuilder.AppendPrintStatement("-".PadLeft(intTotalLineLen, "-"c))

                Dim iCount As Integer = 0
                For Each objRow As tblReportDataSet.tblReportRow In objTable
                    sqlScriptBuilder.AppendPrintStatement(String.Format(format, objRow.Name, objRow.Summary))
                Next

                sqlScriptBuilder.AppendPrintStatement("-".PadLeft(intTotalLineLen, "-"c))
                sqlScriptBuilder.AppendPrintStatement(String.Format("Total {0} records", objTable.Rows.Count))
                Return sqlScriptBuilder.ToString
            End If


            For Each t As SQLSchemaTable In db.Tables
                ' Index and constraint lists are cleared per table so each table gets its own
                ' restore at the end of its loop, while relationList accumulates across tables so
                ' a relation linking two altered tables is dropped once and restored only after
                ' both are changed.
                indexList.Clear()
                constraintList.Clear()
                ' firstRun makes the table header and constraint drops happen once, at the first
                ' reported column of the table.
                Dim firstRun As Boolean = True
                For Each c As SQLSchemaColumn In t.Columns
                    Dim booFoundDataTypeOnce As Boolean = False
                    ' Rows are matched to the column by table and column name, case-insensitively;
                    ' the owner is compared through the row summary, and if several rows match,
                    ' the last one decides the target type.
                    For Each objRow As tblReportDataSet.tblReportRow In objTable
                        If objRow.ParentName.ToLower = t.Name.ToLower _
                           AndAlso objRow.Name.ToLower = c.Name.ToLower _
                           AndAlso objRow.Summary.StartsWith(String.Format("Change [{0}].[{1}].[{2}] from ", t.Owner, t.Name, c.Name), StringComparison.OrdinalIgnoreCase) Then

                            strFromDataType = c.Datatype
                            strToDataType = objRow.ObjectName
                            booFoundDataTypeOnce = True

                        End If
                    Next

                    If booFoundDataTypeOnce Then
                        If firstRun Then
                            firstRun = False

                            sqlScriptBuilder.AppendComment("Table: [" & t.Name & "]")
                            sqlScriptBuilder.AppendPrintStatement("Table: [" & t.Name & "]")

                            ' All constraints of the table are dropped, not only those on reported
                            ' columns, and are recreated after every column of the table is
                            ' altered.
                            If t.Constraints.Count > 0 Then
                                sqlScriptBuilder.AppendComment("Dropping Constraints for Table [" & t.Name & "]")
                                For Each cst As SQLSchemaConstraint In t.Constraints
                                    If constraintList.Contains(cst.ConstraintName) Then Continue For
                                    sqlScriptBuilder.AppendPrintStatement("Dropping Constraint [" & cst.ConstraintName & "]")
                                    sqlScriptBuilder.Append(cst.Script(SQLScriptType.Drop))
                                    constraintList.Add(cst.ConstraintName, cst)
                                Next
                            End If
                        End If

                        ' Both parent and child relations on the column are dropped before the
                        ' ALTER; relationList skips ones already dropped through another column or
                        ' table.
                        For Each rel As SQLSchemaRelation In c.ParentRelations
                            If relationList.Contains(rel.Name) Then Continue For
                            sqlScriptBuilder.AppendPrintStatement("Dropping " & rel.GetRelationshipDescription(rel))
                            sqlScriptBuilder.Append(rel.Script(SQLScriptType.Drop))
                            relationList.Add(rel.Name, rel)
                        Next

                        For Each rel As SQLSchemaRelation In c.ChildRelations
                            If relationList.Contains(rel.Name) Then Continue For
                            sqlScriptBuilder.AppendPrintStatement("Dropping " & rel.GetRelationshipDescription(rel))
                            sqlScriptBuilder.Append(rel.Script(SQLScriptType.Drop))
                            relationList.Add(rel.Name, rel)
                        Next

                        ' An index covering several reported columns is dropped once, on the first
                        ' of them.
                        For Each idx As SQLSchemaIndex In c.Indexes
                            If indexList.Contains(idx.Name) Then Continue For
                            sqlScriptBuilder.AppendPrintStatement("Dropping Index/Constraint [" & idx.Name & "] on column [" & c.Name & "]")
                            sqlScriptBuilder.Append(idx.Script(SQLScriptType.Drop))
                            indexList.Add(idx.Name, idx)
                        Next

                        ' Defaults bound to the column are dropped before the ALTER and recreated
                        ' right after it.
                        For Each dft As Schema.SQLSchemaDefault In c.Defaults
                            sqlScriptBuilder.AppendPrintStatement("Dropping Default [" & dft.Name & "] on column [" & c.Name & "]")
                            sqlScriptBuilder.Append(dft.Script(SQLScriptType.Drop))
                        Next

                        sqlScriptBuilder.AppendPrintStatement("Changing datatype of column [" & c.Name & "] in table [" & t.Name & "]")
                        ' Datatype is switched to the target only long enough for c.Script to
                        ' produce the ALTER, then reset so the schema object keeps its current
                        ' type and the bit test below still sees the original type.
                        c.Datatype = strToDataType
                        sqlScriptBuilder.Append(c.Script(SQLScriptType.Alter))
                        c.Datatype = strFromDataType

                        ' This UPDATE follows the ALTER, so the column is already smallint when
                        ' rows holding 1 are set to -1.
                        If EnumRuleId = ERuleID.RuleDataTypeBitToSmallInt Then
                            If c.Datatype.ToLower = "bit" Then
                                ' Closing brackets in names are doubled so each name stays inside
                                ' its bracketed identifier.
                                sqlScriptBuilder.Append("UPDATE [" & Replace(c.ObjectOwner, "]", "]]") & "].[" & Replace(c.ObjectName, "]", "]]") & "] " & _
                                                        "SET " & "[" & Replace(c.Name, "]", "]]") & "] = -1 " & _
                                                        "WHERE " & "[" & Replace(c.Name, "]", "]]") & "] = 1")
                                sqlScriptBuilder.AppendNewLine()
                            End If
                        End If

                        For Each dft As Schema.SQLSchemaDefault In c.Defaults
                            sqlScriptBuilder.AppendPrintStatement("Recreating Default [" & dft.Name & "]")
                            sqlScriptBuilder.Append(dft.Script(SQLScriptType.Create))
                        Next
                    End If
                Next

                ' Constraints are recreated before indexes, once per table, after all its columns
                ' have been altered.
                If constraintList.Count > 0 Then
                    For Each cst As SQLSchemaConstraint In constraintList.Values
                        sqlScriptBuilder.AppendPrintStatement("Recreating Constraint [" & cst.ConstraintName & "]")
                        sqlScriptBuilder.Append(cst.Script(SQLScriptType.Create))
                    Next
                End If

                If indexList.Count > 0 Then
                    For Each idx As SQLSchemaIndex In indexList.Values
                        sqlScriptBuilder.AppendPrintStatement("Recreating Index/Constraint [" & idx.Name & "]")
                        sqlScriptBuilder.Append(idx.Script(SQLScriptType.Create))
                    Next
                End If
            Next

            ' Relations are recreated only after every table is altered, using the
            ' IgnoreDataIntegrityOnCreate check type.
            If relationList.Count > 0 Then
                sqlScriptBuilder.AppendComment("Restore Relationships")
                For Each rel As SQLSchemaRelation In relationList.Values
                    sqlScriptBuilder.AppendPrintStatement("Restoring " & rel.GetRelationshipDescription(rel))
                    sqlScriptBuilder.Append(rel.Script(SQLScriptType.Create, SQLSchemaRelationCheckType.IgnoreDataIntegrityOnCreate))
                Next
            End If

            sqlScriptBuilder.AppendFooter()

            Return sqlScriptBuilder.ToString
        End Function

        ''' <summary>
        ''' Returns True when the column must not be narrowed: either some value lies outside
        ''' min..max, or the table has no rows.
        ''' </summary>
        Private Function CheckDataOutOfRange(ByVal table As SQLSchemaTable, ByVal col As String, ByVal min As Double, ByVal max As Double) As Boolean
            ' NULL values do not satisfy either comparison, so they never count as out of range.
            Dim sqlCount As String = "select count(*) from [{0}].[{1}] where [{2}]<{3} or [{2}]>{4}"
            Dim o As Object, sql As String
            sql = String.Format(sqlCount, Replace(table.Owner, "]", "]]"), Replace(table.Name, "]", "]]"), Replace(col, "]", "]]"), min, max)
            o = ExecuteScalarOnCurrentSQLServer(sql)
            ' A positive count means at least one value would not fit the smaller type.
            If ((o IsNot Nothing) AndAlso (Convert.ToInt32(o) > 0)) Then
                Return True
                ' have data not convertible 
            Else
                ' With no out-of-range values, a table that has rows is convertible; an empty
                ' table returns True, so its columns are never reported for narrowing.
                If table.RowCount > 0 Then Return False

                Return True
            End If
        End Function

        Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean

        End Function

        ''' <summary>
        ''' Marking the table schema stale makes IsRefreshRequired return True after the script has
        ''' run.
        ''' </summary>
        Public Overrides Sub ScriptHasBeenRun()
            Dim currentDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            currentDatabase.Tables.IsSchemaCurrent = False
        End Sub

        ''' <summary>
        ''' A refresh is needed unless both the database schema and its table schema are marked
        ''' current.
        ''' </summary>
        Public Overrides Function IsRefreshRequired() As Boolean
            Dim currentDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current

            If currentDatabase.IsSchemaCurrent AndAlso currentDatabase.Tables.IsSchemaCurrent Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Holds the "from,to" type pair for the character rules; it stays empty for the bit rule,
        ''' which skips the pair handling in LoadRuleOptions.
        ''' </summary>
        Private m_DataTypeString As String
        Public ReadOnly Property DataTypeString() As String
            Get
                Return m_DataTypeString
            End Get
        End Property

        ''' <summary>
        ''' Casts the base option object to RuleDataTypeCheckOption; it is Nothing until
        ''' LoadRuleOptions has run.
        ''' </summary>
        Public ReadOnly Property MyRuleOption() As RuleDataTypeCheckOption
            Get
                Return CType(m_ruleOption, RuleDataTypeCheckOption)
            End Get
        End Property


        ''' <summary>
        ''' Builds a fresh option object for the current rule, fills it from the stored options, and
        ''' sets the rule title and script description through SetTitle.
        ''' </summary>
        Public Overloads Overrides Function LoadRuleOptions() As Boolean
            ' ERuleID.Parse is called with ignoreCase True, so the rule ID string may differ in
            ' case from the enum name.
            Dim currentRuleId As ERuleID = CType(ERuleID.Parse(GetType(ERuleID), RuleID, True), ERuleID)

            If currentRuleId = ERuleID.RuleDataTypeNCharToChar Then
                m_DataTypeString = RuleDataTypeCheck_NCharToChar
            ElseIf currentRuleId = ERuleID.RuleDataTypeNVarcharToVarchar Then
                m_DataTypeString = RuleDataTypeCheck_NVarcharToVarchar
            ElseIf currentRuleId = ERuleID.RuleDataTypeNTextToText Then
                m_DataTypeString = RuleDataTypeCheck_NTextToText
            ElseIf currentRuleId = ERuleID.RuleDatatypeDatetimeToSmalldatetime Then
                m_DataTypeString = RuleDataTypeCheck_DatetimeToSmalldatetime
            Else
                m_DataTypeString = String.Empty
            End If

            m_ruleOption = New RuleDataTypeCheckOption

            Dim op As RuleDataTypeCheckOption = CType(m_ruleOption, RuleDataTypeCheckOption)
            op.EnumRuleID = currentRuleId

            If m_DataTypeString <> String.Empty Then
                ' Only items(0) and items(1) are used, so the pair string is expected to hold two
                ' types separated by a comma.
                Dim items() As String = m_DataTypeString.Split(","c) ' items(0) = from   items(1)=to
                Dim strDefault As String = RuleOptionsManager.GetRuleOptionString(currentRuleId)
                ' The stored option string chooses the conversion direction.
                Dim index As Integer = StringHelper.Indexof(items, strDefault)

                If index >= 0 Then
                    op.FromDataType = strDefault
                    ' (index + 1) Mod 2 picks the other item of the pair: if the stored value
                    ' matches items(1), index is 1 and ToDataType becomes items(0), reversing the
                    ' default direction.
                    op.ToDataType = items((index + 1) Mod 2)
                Else
                    op.FromDataType = items(0)
                    op.ToDataType = items(1)
                End If

                ' The default values always keep the pair order, whichever direction was loaded.
                op.FromDataType_DefaultValue = items(0)
                op.ToDataType_DefaultValue = items(1)

                op.EnabledRules = RuleOptionsManager.GetRuleOptionBoolean(currentRuleId, ERuleOptionField.EnableRules, True)
                ' Stored character type 0 or 1 selects English, 2 Unicode and 3 customized;
                ' SaveRuleOptions writes back 1, 2 or 3.
                op.IsEnglishCharacterSelected = RuleOptionsManager.GetRuleOptionInteger(currentRuleId, ERuleOptionField.CharacterType) <= 1
                op.IsUnicodeCharacterSelected = RuleOptionsManager.GetRuleOptionInteger(currentRuleId, ERuleOptionField.CharacterType) = 2
                op.IsCustomizeCharacterSelected = RuleOptionsManager.GetRuleOptionInteger(currentRuleId, ERuleOptionField.CharacterType) = 3

                SetTitle(op)
            End If

            ' Bit to smallint is always on for this rule; the other narrowings come from stored
            ' booleans, with smallint to tinyint off by default and the other two on.
            If EnumRuleId = ERuleID.RuleDataTypeBitToSmallInt Then
                op.EnableToChangeBitToSmallint = True
                op.EnableToChangeSmallintToTinyint = RuleOptionsManager.GetRuleOptionBoolean(currentRuleId, ERuleOptionField.EnableToChangeSmallintToTinyint, False)
                op.EnableToChangeIntToSmallint = RuleOptionsManager.GetRuleOptionBoolean(currentRuleId, ERuleOptionField.EnableToChangeIntToSmallint, True)
                op.EnableToChangeBigintToInt = RuleOptionsManager.GetRuleOptionBoolean(currentRuleId, ERuleOptionField.EnableToChangeBigintToInt, True)
                SetTitle(op)
            End If

        End Function

        ''' <summary>
        ''' Writes the option object back to RuleOptionsManager and refreshes the title; with no
        ''' options loaded there is nothing to save and it returns True.
        ''' </summary>
        Public Overloads Overrides Function SaveRuleOptions() As Boolean
            If m_ruleOption Is Nothing Then
                Return True
            End If

            Dim op As RuleDataTypeCheckOption = CType(m_ruleOption, RuleDataTypeCheckOption)
            If Not (m_ruleOption Is Nothing) Then
                RuleOptionsManager.SetRuleOptionValue(op.EnumRuleID, op.FromDataType)
                RuleOptionsManager.SetRuleOptionValue(op.EnumRuleID, ERuleOptionField.EnableRules, op.EnabledRules)

                ' Customized takes precedence over Unicode, and anything else is saved as 1,
                ' English.
                Dim CharType As Integer = 1
                If op.IsCustomizeCharacterSelected Then
                    CharType = 3
                ElseIf op.IsUnicodeCharacterSelected Then
                    CharType = 2
                Else
                    CharType = 1
                End If
                RuleOptionsManager.SetRuleOptionValue(op.EnumRuleID, ERuleOptionField.CharacterType, CharType)
                SetTitle(op)
            End If

            If EnumRuleId = ERuleID.RuleDataTypeBitToSmallInt Then
                op.EnableToChangeBitToSmallint = True
                RuleOptionsManager.SetRuleOptionValue(EnumRuleId, ERuleOptionField.EnableToChangeSmallintToTinyint, MyRuleOption.EnableToChangeSmallintToTinyint)
                RuleOptionsManager.SetRuleOptionValue(EnumRuleId, ERuleOptionField.EnableToChangeIntToSmallint, MyRuleOption.EnableToChangeIntToSmallint)
                RuleOptionsManager.SetRuleOptionValue(EnumRuleId, ERuleOptionField.EnableToChangeBigintToInt, MyRuleOption.EnableToChangeBigintToInt)
                SetTitle(op)
            End If
            Return True
        End Function


        ''' <summary>
        ''' Builds RuleTitle and ScriptActionDescription from the option's types; for the bit rule
        ''' it joins every enabled pair with "/".
        ''' </summary>
        Private Sub SetTitle(ByVal opt As RuleDataTypeCheckOption)

            Dim strFromDataType As String = opt.FromDataType
            Dim strToDataType As String = opt.ToDataType

            Dim HasSpecialCase As Boolean = False

            ' With smallint and bigint narrowing enabled this gives "Bit/Smallint/Bigint" and
            ' "Smallint/Tinyint/Int".
            If EnumRuleId = ERuleID.RuleDataTypeBitToSmallInt Then
                strFromDataType = "Bit"
                strToDataType = "Smallint"
                If opt.EnableToChangeSmallintToTinyint Then
                    strFromDataType += "/Smallint"
                    strToDataType += "/Tinyint"
                    HasSpecialCase = True
                End If
                If opt.EnableToChangeIntToSmallint Then
                    strFromDataType += "/Int"
                    strToDataType += "/Smallint"
                    HasSpecialCase = True
                End If
                If opt.EnableToChangeBigintToInt Then
                    strFromDataType += "/Bigint"
                    strToDataType += "/Int"
                    HasSpecialCase = True
                End If
            End If

            ' OrderIndex is padded to two digits, so 5 becomes "05"; "(where possible)" is
            ' appended only when a data-checked narrowing is enabled.
            RuleTitle = String.Format( _
                "{0}. Columns - Consistency for fields, check they are [{1}] instead of [{2}]{4} {3}", _
                OrderIndex.ToString.PadLeft(2, "0"c), strToDataType, strFromDataType, RuleTitleConfigureInToolsSuffix, _
                IIf(HasSpecialCase, "(where possible)", String.Empty) _
            )

            If EnumRuleId = ERuleID.RuleDataTypeNTextToText Then
                ScriptActionDescription = String.Format( _
                    "SQL Auditor lists the {0} Data Type columns, please change these columns to {1} Data Type in SQL Server Enterprise Manager", _
                    strFromDataType, strToDataType _
                )
            Else
                ScriptActionDescription = String.Format( _
                    "Run this script to change the datatype of {0} columns to {1}", _
                    strFromDataType, strToDataType _
                )
            End If

        End Sub

#Region "unit test purpose"
        ''' <summary>
        ''' LoadRuleOptions replaces m_ruleOption with a new object and refills it from stored
        ''' options, so the rule ends up with the stored settings.
        ''' </summary>
        Private Shadows Sub ResetRuleOptions()
            MyRuleOption.EnabledRules = True
            MyRuleOption.IsEnglishCharacterSelected = True
            MyRuleOption.FromDataType = Nothing
            MyRuleOption.ToDataType = Nothing
            MyRuleOption.EnableToChangeBigintToInt = True
            MyRuleOption.EnableToChangeBitToSmallint = True
            MyRuleOption.EnableToChangeIntToSmallint = True
            MyRuleOption.EnableToChangeSmallintToTinyint = False
            LoadRuleOptions()
        End Sub
#End Region

    End Class
End Namespace
