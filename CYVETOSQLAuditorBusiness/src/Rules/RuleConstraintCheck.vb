Option Compare Text

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema
Imports CYVETO.SQLAuditor.Common.ExceptionHandling
Imports CYVETO.SQLAuditor.RAD.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports CYVETO.SQLAuditor.Business.Service

Namespace Rules
    ''' <summary>
    ''' Audits and repairs one rule at a time, chosen by strRuleID: bit columns that allow NULL, and
    ''' char, nchar, varchar and nvarchar columns judged by their nullability and by whether a CHECK
    ''' rejects ''. ReportGenerate and ReportGenerateForUnitTest walk every column of the current
    ''' database and record one row per offending column. ScriptGenerate walks the same schema and
    ''' emits T-SQL that drops dependent objects, changes data and nullability, and re-creates what
    ''' it dropped. Option Compare Text makes the = and Select Case string comparisons in this class
    ''' ignore case; IndexOf, Replace, Hashtable and StringCollection lookups still match case
    ''' exactly.
    ''' </summary>
    Public Class RuleConstraintCheck
        Inherits SQLAuditorRuleBase

        Private Const PRIMARYKEY_WARNING As String = "** Columns of a primary key are left out: their constraints cannot change while the key stands."
        Private Const TEXTCOLUMN_WARNING As String = "** text and ntext columns are left out: SQL Server cannot compare them in a constraint."
        Private Const FOREIGNKEY_WARNING As String = "** Columns of a foreign key are left out: change them together with the columns they reference."

#Region " Constructors "

#End Region  'Constructors 

#Region "Properties"

        'I have added this overrides because I added this Rule to enforce unique naming for check constraint that was being used in
        'a FK/PK relationship
        Public Overrides ReadOnly Property CanGenerateScript() As Boolean
            Get
                ' The same answer is given for all four rule IDs handled here; nothing in this
                ' property depends on strRuleID.
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
            Get
                ' Constant False for every rule ID this class handles, independent of strRuleID.
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property WizardDescription() As String
            Get
                ' Fixed label for every rule ID. The script comes from ScriptGenerate, and the
                ' empty StartWizard body returns False.
                Return "SQL Script"
            End Get
        End Property

#End Region  'Properties

#Region "Override Methods"

        ''' <summary>
        ''' Scans every column of every table in the current database and calls InsertReportRow once
        ''' for each column whose objectName message ends up non-empty. Columns are first filtered
        ''' by datatype through rulePrecis, then each rule ID applies its own exclusions and tests.
        ''' Outside unit tests no Return statement is reached, so the caller receives Nothing. Under
        ''' IsUnitTest the method returns the count of tblReport rows stored for three of the four
        ''' rule IDs.
        ''' </summary>
        Public Overrides Function ReportGenerate() As ReportGenerateResult
            Dim currentColumn As SQLSchemaColumn
            Dim currentConstraint As SQLSchemaConstraint
            Dim currentDB As SQLSchemaDatabase
            Dim currentIndex As SQLSchemaIndex
            ' Comma-separated list of datatype names. A column qualifies when its Datatype text
            ' occurs anywhere inside this list.
            Dim rulePrecis As String
            Dim objectName As String
            Dim currentTable As SQLSchemaTable

            ' The wait cursor covers the whole scan and is set back to the default near the end of
            ' the method.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor 'wait cursor

            ' Every table and column checked below comes from this one database object.
            currentDB = SQLServerCurr.Databases.Current

            ' Picks the datatype filter for the active rule. The report lists only the four char
            ' types, so text and ntext columns are never reported here, while ScriptGenerate's
            ' lists add them so it can note them as skipped. Any other rule ID leaves rulePrecis
            ' Nothing; InStr then returns 0 and no column is examined.
            Select Case strRuleID  'rule specific
                Case "RuleBitColumnAllowsNull" 'bit column("Error: Does not generate a DEFAULT constraint")
                    rulePrecis = "bit"
                Case "RuleCharNoNullAllowEmptyString" 'char is not null and able to store empty string('')
                    rulePrecis = "char, nchar, varchar, nvarchar"
                Case "RuleCharAllowNullNoEmptyString" 'all character fields allow nulls and don't allow an empty string(done)
                    rulePrecis = "char, nchar, varchar, nvarchar"
                Case "RuleCharNoEmptyStringCheckConstraint"
                    rulePrecis = "char, nchar, varchar, nvarchar"
            End Select

            For Each currentTable In currentDB.Tables

                For Each currentColumn In currentTable.Columns

                    ' Substring test with the list as the string searched. A Datatype of nvarchar
                    ' is found in "char, nchar, varchar, nvarchar" and passes, int is not found
                    ' and the column is ignored, and bit matches only the bit rule's list.
                    If InStr(rulePrecis, currentColumn.Datatype, CompareMethod.Text) > 0 Then

                        ' Reset for every column, so each GoTo nextColumn below reaches the label
                        ' with an empty message and no row is inserted for a skipped column.
                        objectName = ""

                        Select Case strRuleID  'rule specific
                            Case "RuleBitColumnAllowsNull" 'bit column("Error: Does not generate a DEFAULT constraint")
                                'IF bit column allows nulls then this is another error ???
                                If currentColumn.IsAllow_Nulls Then
                                    ' Any nullable bit column is reported; a NOT NULL bit column
                                    ' leaves the message empty. Example: a nullable bit column
                                    ' Active gives "Column [Active](bit) allows NULL values". Key
                                    ' and relationship columns are not excluded under this rule.
                                    objectName = "Column [" & currentColumn.Name & "](" & currentColumn.Datatype & ") allows NULL values"
                                End If
                            ' Under this rule a column is reported when it carries a constraint
                            ' that forbids '' on that same column. Its nullability is not examined
                            ' in this method.
                            Case "RuleCharNoNullAllowEmptyString" 'char is not null and able to store empty string('').
                                ' Columns of a table named EmployeeNotes are never checked under
                                ' this rule. With Option Compare Text the name match ignores case.
                                If currentTable.Name = "EmployeeNotes" Then GoTo nextColumn 'by pass

                                'decided to skip processing primary key columns. When these columns contain
                                'empty strings some apps store these values as 'empty' This is bad programming but we still shouldn't
                                'be destabilizing user applications
                                For Each currentIndex In currentColumn.Indexes
                                    ' A column that belongs to any primary key or unique
                                    ' constraint index is left out of the report entirely.
                                    ' ScriptGenerate excludes the same columns.
                                    If currentIndex.IsPrimaryKey Or currentIndex.IsUniqueConstraint Then
                                        'skip these columns
                                        GoTo nextColumn
                                    End If
                                Next

                                ' Columns on either side of a relationship are skipped too. Only
                                ' columns free of PK, unique and foreign key ties reach the
                                ' constraint test.
                                If currentColumn.ChildRelations.Count > 0 Or currentColumn.ParentRelations.Count > 0 Then
                                    GoTo nextColumn
                                End If

                                ' Only constraints attached to this column are searched. The loop
                                ' stops at the first match, so the message is built at most once.
                                For Each currentConstraint In currentColumn.Constraints
                                    Dim constraintText As String

                                    ' Normalises the usual spacing so one search covers both
                                    ' forms. A constraint text ([Code] <> '') becomes
                                    ' ([Code]<>''), which contains [Code]<>'' at index 1.
                                    constraintText = currentConstraint.Text.Replace(" <> ''", "<>''")

                                    ' The search string is tied to this column's bracketed name,
                                    ' so a check on another column in the same text does not
                                    ' count. IndexOf compares case-sensitively regardless of
                                    ' Option Compare Text.
                                    Dim idx As Int32 = constraintText.IndexOf("[" + currentColumn.Name + "]" + "<>''")
                                    If idx > 0 Then
                                        If objectName = String.Empty Then
                                            objectName = "Column [" & currentColumn.Name & "] does not allow empty strings"
                                        Else
                                            objectName = objectName & " and does not allow empty strings"
                                        End If

                                        Exit For
                                    End If
                                Next

                            ' Here a column is reported when none of its constraints contains
                            ' <>'', or when it does not allow NULLs. A column with no constraints
                            ' at all lacks the check and is reported.
                            Case "RuleCharAllowNullNoEmptyString" 'all character fields allow nulls and don't allow an empty string(done)
                                ' Same EmployeeNotes bypass as the other rules, written with
                                ' ToLower; under Option Compare Text both forms ignore case.
                                If currentTable.Name.ToLower = "employeenotes" Then GoTo nextColumn 'by-pass

                                For Each currentIndex In currentColumn.Indexes
                                    If currentIndex.IsPrimaryKey Or currentIndex.IsUniqueConstraint Then
                                        'skip these columns
                                        GoTo nextColumn
                                    End If
                                Next

                                If currentColumn.ChildRelations.Count > 0 Or currentColumn.ParentRelations.Count > 0 Then
                                    GoTo nextColumn
                                End If

                                ' Starts False so that a column whose constraints all lack <>'' is
                                ' flagged. The Else branch below keeps it False when the column has
                                ' no constraints.
                                Dim blnFoundConstraint As Boolean = False

                                If currentColumn.Constraints.Count > 0 Then

                                    For Each currentConstraint In currentColumn.Constraints
                                        Dim constraintText As String
                                        Dim idx As Int32

                                        ' Unlike the previous rule, this search is not tied to the
                                        ' column name: any <>'' in any constraint of the column is
                                        ' enough. Example: ([Code] <> '') becomes ([Code] <>''),
                                        ' where <>'' is found at index 8.
                                        constraintText = currentConstraint.Text.Replace("<> ''", "<>''")
                                        idx = constraintText.IndexOf("<>''")
                                        If idx > 0 Then
                                            blnFoundConstraint = True
                                            Exit For
                                        End If

                                    Next

                                Else
                                    ' With zero constraints no check is found, so the column is
                                    ' reported under this rule.
                                    blnFoundConstraint = False
                                End If

                                ' The NOT NULL test follows this block, so a NOT NULL column is
                                ' reported whether or not it lacks the check. When both apply the
                                ' message reads "Column [Code] allows empty strings and does not
                                ' allow NULLs".
                                If Not blnFoundConstraint Then
                                    objectName = "Column [" & currentColumn.Name & "] allows empty strings"
                                End If

                                If Not currentColumn.IsAllow_Nulls Then
                                    If objectName = String.Empty Then
                                        objectName = "Column [" & currentColumn.Name & "] does not allow NULLs"
                                    Else
                                        objectName = objectName & " and does not allow NULLs"
                                    End If
                                End If

                            ' A column is reported under this rule only when it allows NULLs, has
                            ' at least one constraint, and none of its constraints contains <>''.
                            Case "RuleCharNoEmptyStringCheckConstraint"
                                If currentTable.Name = "EmployeeNotes" Then GoTo nextColumn  'by pass

                                'decided to skip processing primary key columns. When these columns contain
                                'empty strings some apps store these values as 'empty' This is bad programming but we still shouldn't
                                'be destabilizing user applications
                                For Each currentIndex In currentColumn.Indexes
                                    If currentIndex.IsPrimaryKey Or currentIndex.IsUniqueConstraint Then
                                        'skip these columns
                                        GoTo nextColumn
                                    End If
                                Next

                                If currentColumn.ChildRelations.Count > 0 Or currentColumn.ParentRelations.Count > 0 Then
                                    GoTo nextColumn
                                End If

                                ' NOT NULL columns are never reported under this rule, whatever
                                ' their constraints.
                                If currentColumn.IsAllow_Nulls Then
                                    Dim blnFoundConstraint As Boolean = False

                                    If currentColumn.Constraints.Count > 0 Then

                                        For Each currentConstraint In currentColumn.Constraints
                                            Dim constraintText As String
                                            Dim idx As Int32

                                            constraintText = currentConstraint.Text.Replace("<> ''", "<>''")
                                            idx = constraintText.IndexOf("<>''")
                                            If idx > 0 Then
                                                blnFoundConstraint = True
                                                Exit For
                                            End If

                                        Next

                                    Else
                                        ' No constraints counts as found here as well, so a
                                        ' nullable column without any constraint is not reported.
                                        blnFoundConstraint = True
                                    End If

                                    If Not blnFoundConstraint Then
                                        ' Example message for a column Notes: "Column [Notes]
                                        ' allow Nulls and empty string".
                                        objectName = "Column [" & currentColumn.Name & "] allow Nulls and empty string"
                                    End If
                                End If
                        End Select

' Every exclusion above jumps here with objectName still empty, so this test is the single place
' where a row is written.
nextColumn:
                        If objectName <> String.Empty Then
                            ' One row per offending column. Besides the message it passes the
                            ' table ID and the column's ObjectName, ObjectOwner and Name.
                            InsertReportRow(currentTable.ID, currentColumn.ObjectName, objectName, currentColumn.ObjectOwner, currentColumn.Name)
                        End If

                    End If

                Next 'column

            Next 'table

            ' Unit-test path: returns how many tblReport rows exist for the bit rule and the two
            ' char nullability rules. Rows stored under RuleCharNoEmptyStringCheckConstraint are
            ' not counted by this query.
            If IsUnitTest Then

                ' The three rule IDs are constants formatted into the SQL text, so the query takes
                ' no parameters.
                Dim strSQL As String = String.Format("SELECT COUNT(*) FROM tblReport WHERE RuleID='{0}' OR RuleID ='{1}' OR RuleID = '{2}'", "RuleBitColumnAllowsNull", "RuleCharNoNullAllowEmptyString", "RuleCharAllowNullNoEmptyString")
                Dim conn As New OleDbConnection(gstrCnnStrAccessAuditorData)

                Try
                    conn.Open()
                    Dim cmd As New OleDbCommand(strSQL, conn)
                    ' COUNT(*) comes back from ExecuteScalar as an Object and is converted to
                    ' Integer on assignment.
                    Dim countRow As Integer = cmd.ExecuteScalar
                    ' Returning from inside Try still runs Finally, so the connection is closed
                    ' before the count reaches the caller.
                    Return New ReportGenerateResult(countRow)
                Catch ex As OleDbException
                    ' An OleDbException is written to the console and not rethrown. Execution
                    ' continues past End Try, and the method ends returning Nothing.
                    Console.WriteLine(ex.ToString())
                Finally
                    conn.Close()
                End Try

            End If

            ' Reached when not in a unit test, or after a caught OleDbException.
            System.Windows.Forms.Cursor.Current = Cursors.Default 'default cursor

        End Function

        ''' <summary>
        ''' Builds one T-SQL script for the active rule. For each table it decides per column
        ''' whether the column qualifies. On the first qualifying column it drops the table's
        ''' constraints. For every qualifying column it drops relationships, indexes and defaults,
        ''' then scripts the rule's UPDATE, ALTER COLUMN and any new DEFAULT or CHECK. After a
        ''' table's last column it re-creates that table's dropped indexes and constraints.
        ''' Relationships collected across all tables are restored once at the very end. Column
        ''' nullability flags are changed only long enough to script the ALTER, then restored.
        ''' </summary>
        Public Overrides Function ScriptGenerate() As String
            'issue one script for both char and bit types
            '******** Handle this non contextual rule before beginning script ********

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor 'wait cursor

            '***************************************
            ' Variable Declarations
            '***************************************
            Dim blnTableHasProcessedColumn As Boolean
            ' True once the table's constraints have been dropped, so that drop pass runs at most
            ' once per table.
            Dim blnTableHasProcessedTable As Boolean
            ' Decides whether the current column is changed. Each rule sets it in the Select Case
            ' below, and the code after processColumn acts only when it is True.
            Dim blnConstStatisLike As Boolean
            ' Holds the column's IsAllow_Nulls as read before any change. The later rule-specific
            ' steps test this saved value rather than the column object, whose flag is altered
            ' temporarily.
            Dim blnColumnAllowsNullsOrBlanks As Boolean
            ' True when a constraint on the column is recognised as an empty-string check. For
            ' RuleCharNoNullAllowEmptyString, any constraint whose text mentions the column name
            ' counts.
            Dim blnColumnConstraintHasEmptyStringCheck As Boolean
            ' Set when at least one default was dropped for the column.
            ' RuleCharNoNullAllowEmptyString adds a new DEFAULT '' only when it stays False.
            Dim blnDefaultHasBeenDropped As Boolean
            ' Table constraints dropped in the current table, keyed by name, with the objects kept
            ' for re-creation. Cleared for every table.
            Dim alreadyOutputConstraints As Hashtable
            ' Indexes dropped in the current table, keyed by name. An index covering several
            ' processed columns is therefore dropped and re-created once.
            Dim alreadyOutputIndexes As Hashtable
            ' Relationships dropped anywhere in the database, keyed by name. It is never cleared,
            ' so a relationship reached from both of its tables is dropped once and restored once
            ' after the last table.
            Dim alreadyOutputRelationships As Hashtable
            ' Bracketed table and column text used in every PRINT line, for example
            ' [Orders].[Notes].
            Dim strFullColumnDescription As String
            ' Names of constraints found on processed columns; only RuleCharNoNullAllowEmptyString
            ' fills it. When it is non-empty, the drop and re-create passes limit themselves to
            ' these names; when it is empty, they act on every table constraint. Cleared for every
            ' table.
            Dim alreadyOutputIndexesConstraints As New Hashtable
            Dim currentColumn As SQLSchemaColumn
            Dim currentConstraint As SQLSchemaConstraint
            Dim currentDatabase As SQLSchemaDatabase
            Dim currentDefault As SQLSchemaDefault
            Dim currentIndex As SQLSchemaIndex
            Dim currentTable As SQLSchemaTable
            Dim currentRelationship As SQLSchemaRelation
            ' Saved IsAllow_Nulls, so the column object can be put back after its ALTER script has
            ' been generated with a changed flag.
            Dim allowNullsOnFieldsThatOriginallyAllowedIt As Boolean
            ' Builder that the whole script is appended to; its text is returned at the end.
            Dim script As SQLScript = GetSQLScirptBuilder()
            ' Shared by all tables and checked with a case-sensitive Contains before a create.
            ' Besides defaults it also receives CHECK, index and constraint names, so one list
            ' guards every create in the script.
            Dim alreadyScriptedDefaults As New Specialized.StringCollection 'names of defaults that have already been scripted
            Dim rulePrecis As String
            ' Suffix naming the column's nullability in the PRINT text that precedes an
            ' empty-string UPDATE.
            Dim noForeignKeyMessage As String
            Dim constraintText As String
            ' Position of a search string inside a constraint's text. Only a value above zero is
            ' treated as a match.
            Dim constraintTextPosition As Integer
            Dim constraintShorterTextPosition As Integer

            '***************************************
            ' Pull select database from SQLServer Current Object
            '***************************************
            currentDatabase = SQLServerCurr.Databases.Current

            '***************************************
            ' Storing objects to remove(and need to restore) in arraylists/hashlists,etc
            ' Note: Hashtables are used for processing(not arraylists) as there are scenarios where
            ' constraints dropped on the parent table are also referenced on the joined table
            ' E.g. a constraint involving two tables
            ' table 1: add column, add non-null constraint
            ' table 2: add a column, add a foreign key constraint which also makes reference to column added to table #1
            ' An arraylist would store this constraint twice, thus it may needlessly be dropped and re-created
            ' e.g. during processing table #1 the constraint would be added to the list
            '      during processing table #2 the constraint would also be added to the arraylist
            '      later during processing when we drop/recreate all constraints stored in the list, the same constraint is effectively
            '      "dropped/created" twice.
            '      A hashlist would take care of this, if we use the constraint name as the key
            '***************************************
            alreadyOutputRelationships = New Hashtable 'remove fk relationships
            alreadyOutputIndexes = New Hashtable 'remove all type of indexes
            alreadyOutputConstraints = New Hashtable 'remove pk/fk constraints


            ' Sets the datatype filter and writes the script header. Unlike the report, the char
            ' rules include text and ntext here, so such columns reach the per-column code and get
            ' a "Will not process" line. The char rules pass their warning constants to the
            ' header, while the bit rule passes Nothing.
            Select Case strRuleID  'rule specific
                Case "RuleBitColumnAllowsNull" 'bit column("Error: Does not generate a DEFAULT constraint")
                    rulePrecis = "bit"

                    script.AppendHeader(RuleTitle, ScriptActionDescription, Nothing, True)
                Case "RuleCharNoNullAllowEmptyString" 'char is not null and able to store empty string('')
                    rulePrecis = "char, nchar, varchar, nvarchar, text, ntext"
                    Dim unsupportedDatatypes3() As String = {TEXTCOLUMN_WARNING, FOREIGNKEY_WARNING}
                    script.AppendHeader(RuleTitle, ScriptActionDescription, unsupportedDatatypes3, True)
                Case "RuleCharAllowNullNoEmptyString" 'all character fields allow nulls and don't allow an empty string(done)
                    rulePrecis = "char, nchar, varchar, nvarchar, text, ntext"
                    Dim unsupportedDatatypes2() As String = {PRIMARYKEY_WARNING, TEXTCOLUMN_WARNING, FOREIGNKEY_WARNING}
                    script.AppendHeader(RuleTitle, ScriptActionDescription, unsupportedDatatypes2, True)
                Case "RuleCharNoEmptyStringCheckConstraint"
                    rulePrecis = "char, nchar, varchar, nvarchar, text, ntext"
                    Dim unsupportedDatatypes() As String = {PRIMARYKEY_WARNING, TEXTCOLUMN_WARNING, FOREIGNKEY_WARNING}
                    script.AppendHeader(RuleTitle, ScriptActionDescription, unsupportedDatatypes, True)
            End Select

            For Each currentTable In currentDatabase.Tables

                '******** clear out all constraints stored in per table collections ********
                alreadyOutputIndexes.Clear()
                ' Index and constraint bookkeeping stays local to one table, because these objects
                ' are re-created right after that table's columns. The relationship table is not
                ' cleared here, since relationships are restored only after the last table.
                alreadyOutputConstraints.Clear()
                alreadyOutputIndexesConstraints.Clear()
                '******** set flags for each table ********
                blnTableHasProcessedTable = False 'no tables have yet been output as a table header
                ' The two flags differ. blnTableHasProcessedColumn only guards the table header
                ' comment and PRINT, while blnTableHasProcessedTable guards the once-per-table
                ' constraint drop.
                blnTableHasProcessedColumn = False 'no columns have been processed for the table.

                '******** now loop through all columns in the table ********
                For Each currentColumn In currentTable.Columns

                    ' Same substring filter as the report. Here text and ntext are in the list, so
                    ' "text" is found and the column reaches its rule's exclusion code.
                    If InStr(rulePrecis, currentColumn.Datatype, CompareMethod.Text) > 0 Then

                        strFullColumnDescription = "[" & currentTable.Name & "].[" & currentColumn.Name & "]"

                        Select Case strRuleID  'rule specific
                            Case "RuleBitColumnAllowsNull" 'bit column("Error: Does not generate a DEFAULT constraint")

                                ' The bit rule has no exclusions. Every nullable bit column is
                                ' processed, including key and relationship columns, whose
                                ' relationships and indexes are then dropped and restored around
                                ' the ALTER.
                                blnColumnAllowsNullsOrBlanks = currentColumn.IsAllow_Nulls

                                'now, since a bit constraint is either statisfied or not thsi rule is applied in all cases
                                If blnColumnAllowsNullsOrBlanks Then
                                    blnConstStatisLike = True
                                Else
                                    blnConstStatisLike = False
                                End If
                            ' The column is processed by default, then excluded for EmployeeNotes,
                            ' text or ntext, primary key or unique membership, and any
                            ' relationship. A column that survives is processed if it allows NULLs
                            ' or has a constraint naming it.
                            Case "RuleCharNoNullAllowEmptyString" 'char is not null and able to store empty string('').

                                'decided to skip processing primary key columns. When these columns contain
                                'empty strings some apps store these values as 'empty' This is bad programming but we still shouldn't
                                'be destabilizing user applications
                                '******** skip this column if has participating relationships ********
                                'MUST have NO AND NOT NULL constraint to process this kind of field
                                'handle possible not null constraint that uses complex comparison
                                blnConstStatisLike = True

                                ' The EmployeeNotes bypass writes nothing to the script, unlike
                                ' the other exclusions, which PRINT a reason.
                                If currentTable.Name = "EmployeeNotes" Then
                                    blnConstStatisLike = False
                                ElseIf currentColumn.Datatype = "text" Or currentColumn.Datatype = "ntext" Then
                                    blnConstStatisLike = False

                                    ' The table header is written lazily, at most once per table,
                                    ' by whichever step first needs to name the table.
                                    If Not blnTableHasProcessedColumn Then
                                        script.AppendComment("Table: [" + currentTable.Name + "]")
                                        script.AppendPrintStatement("** Table: [" + currentTable.Name + "]")
                                        blnTableHasProcessedColumn = True
                                    End If

                                    script.AppendPrintStatement("Will not process [" & currentColumn.Datatype & "] column" & " " & strFullColumnDescription)
                                Else
                                    For Each currentIndex In currentColumn.Indexes
                                        If currentIndex.IsPrimaryKey Or currentIndex.IsUniqueConstraint Then
                                            'skip these columns
                                            blnConstStatisLike = False

                                            If Not blnTableHasProcessedColumn Then
                                                script.AppendComment("Table: [" + currentTable.Name + "]")
                                                script.AppendPrintStatement("** Table: [" + currentTable.Name + "]")
                                                blnTableHasProcessedColumn = True
                                            End If

                                            script.AppendPrintStatement("Will not process: PRIMARY KEY/UNIQUE column" & " " & strFullColumnDescription)
                                            ' The jump lands on processColumn with
                                            ' blnConstStatisLike False, so nothing is dropped or
                                            ' changed for this column and the loop moves on.
                                            GoTo processColumn
                                        End If
                                    Next

                                    'This is an interesting relationship scenario: Two other columns in a table
                                    'can not seem to point to the same field.
                                    'This WILL FAIL during constraint re-creation
                                    'We need to test and correct this, it can not fail!
                                    If currentColumn.ChildRelations.Count > 0 Or currentColumn.ParentRelations.Count > 0 Then
                                        ' Every relationship on either side is printed, so the
                                        ' script shows why the column was left alone.
                                        blnConstStatisLike = False

                                        If Not blnTableHasProcessedColumn Then
                                            script.AppendComment("Table: [" + currentTable.Name + "]")
                                            script.AppendPrintStatement("** Table: [" + currentTable.Name + "]")
                                            blnTableHasProcessedColumn = True
                                        End If

                                        script.AppendPrintStatement("Will not process FOREIGN KEY column" & " " & strFullColumnDescription)

                                        For Each currentRelationship In currentColumn.ChildRelations
                                            script.AppendPrintStatement("Column" & " " & strFullColumnDescription & " " & "participates in" & " " & currentRelationship.GetRelationshipDescription(currentRelationship))
                                        Next

                                        For Each currentRelationship In currentColumn.ParentRelations
                                            script.AppendPrintStatement("Column" & " " & strFullColumnDescription & " " & "participates in" & " " & currentRelationship.GetRelationshipDescription(currentRelationship))
                                        Next
                                    Else
                                        'This block checks to see if constraint is ending its self to protect against 
                                        'and if a constraint uses an AND, or an OR   
                                        blnColumnConstraintHasEmptyStringCheck = False

                                        ' This test only checks whether the column's name appears
                                        ' in the constraint text, compared in lower case; it does
                                        ' not look for <>''. Example: in ([code] <> ''), "code" is
                                        ' at index 2, so the constraint counts.
                                        For Each currentConstraint In currentColumn.Constraints
                                            constraintTextPosition = currentConstraint.Text.ToLower.IndexOf(currentColumn.Name.ToLower)

                                            If constraintTextPosition > 0 Then
                                                '******** no need to add constraints whose objects have already been saved.  ********
                                                blnColumnConstraintHasEmptyStringCheck = True ' "Column has Null Check Constraint!!!"
                                                ' Adding the name to alreadyOutputIndexesConstraints
                                                ' limits the drop pass below to such named
                                                ' constraints. Adding it to alreadyScriptedDefaults
                                                ' as well makes the re-create passes treat it as
                                                ' already scripted, so a constraint dropped under
                                                ' this name is not created again.
                                                If alreadyOutputIndexesConstraints.Contains(currentConstraint.ConstraintName) Then
                                                    '******** already added via a referencing constraint on another table ********
                                                Else
                                                    alreadyOutputIndexesConstraints.Add(currentConstraint.ConstraintName, currentConstraint.ConstraintName)
                                                    'store collection of defaults that are dropped and need to be created again
                                                    alreadyScriptedDefaults.Add(currentConstraint.ConstraintName)
                                                End If

                                                ' Only the first constraint naming the column is
                                                ' recorded.
                                                Exit For
                                            Else
                                                'not check constraint
                                            End If

                                        Next

                                        blnColumnAllowsNullsOrBlanks = currentColumn.IsAllow_Nulls
                                        ' A NOT NULL column with no constraint naming it is left
                                        ' alone. Any other column that got this far continues to
                                        ' processColumn.
                                        If Not blnColumnAllowsNullsOrBlanks And Not blnColumnConstraintHasEmptyStringCheck Then blnConstStatisLike = False
                                    End If 'loose ends
                                End If

                            ' Same exclusions as the previous rule. A surviving column is skipped
                            ' only when it already allows NULLs and carries a check built from its
                            ' bracketed name followed by <>''.
                            Case "RuleCharAllowNullNoEmptyString" 'all character fields allow nulls and don't allow an empty string(done)

                                'decided to skip processing primary key columns. When these columns contain
                                'empty strings some apps store these values as 'empty' This is bad programming but we still shouldn't
                                'be destabilizing user applications
                                '******** skip this column if has participating relationships ********
                                'MUST have NO AND NOT NULL constraint to process this kind of field
                                'handle possible not null constraint that uses complex comparison
                                blnConstStatisLike = True

                                If currentTable.Name = "EmployeeNotes" Then
                                    blnConstStatisLike = False
                                ElseIf currentColumn.Datatype = "text" Or currentColumn.Datatype = "ntext" Then
                                    blnConstStatisLike = False

                                    If Not blnTableHasProcessedColumn Then
                                        script.AppendComment("Table: [" + currentTable.Name + "]")
                                        script.AppendPrintStatement("** Table: [" + currentTable.Name + "]")
                                        blnTableHasProcessedColumn = True
                                    End If

                                    script.AppendPrintStatement("Will not process [" & currentColumn.Datatype & "] column" & " " & strFullColumnDescription)
                                Else
                                    For Each currentIndex In currentColumn.Indexes
                                        If currentIndex.IsPrimaryKey Or currentIndex.IsUniqueConstraint Then
                                            'skip these columns
                                            blnConstStatisLike = False

                                            If Not blnTableHasProcessedColumn Then
                                                script.AppendComment("Table: [" + currentTable.Name + "]")
                                                script.AppendPrintStatement("** Table: [" + currentTable.Name + "]")
                                                blnTableHasProcessedColumn = True
                                            End If

                                            script.AppendPrintStatement("Will not process: PRIMARY KEY/UNIQUE column" & " " & strFullColumnDescription)
                                            GoTo processColumn
                                        End If
                                    Next

                                    'This is an interesting relationship scenario: Two other columns in a table
                                    'can not seem to point to the same field.
                                    'This WILL FAIL during constraint re-creation
                                    'We need to test and correct this, it can not fail!
                                    If currentColumn.ChildRelations.Count > 0 Or currentColumn.ParentRelations.Count > 0 Then
                                        blnConstStatisLike = False

                                        If Not blnTableHasProcessedColumn Then
                                            script.AppendComment("Table: [" + currentTable.Name + "]")
                                            script.AppendPrintStatement("** Table: [" + currentTable.Name + "]")
                                            blnTableHasProcessedColumn = True
                                        End If

                                        script.AppendPrintStatement("Will not process FOREIGN KEY column" & " " & strFullColumnDescription)

                                        For Each currentRelationship In currentColumn.ChildRelations
                                            script.AppendPrintStatement("Column" & " " & strFullColumnDescription & " " & "participates in" & " " & currentRelationship.GetRelationshipDescription(currentRelationship))
                                        Next

                                        For Each currentRelationship In currentColumn.ParentRelations
                                            script.AppendPrintStatement("Column" & " " & strFullColumnDescription & " " & "participates in" & " " & currentRelationship.GetRelationshipDescription(currentRelationship))
                                        Next
                                    Else
                                        'This block checks to see if constraint is ending its self to protect against 
                                        'and if a constraint uses an AND, or an OR   
                                        blnColumnConstraintHasEmptyStringCheck = False

                                        For Each currentConstraint In currentColumn.Constraints
                                            Dim constraintShorterText As String

                                            'to make checking for constraints easier remove any extra spaces
                                            constraintShorterText = currentConstraint.Text.Replace(" <> ''", "<>''")
                                            'to make checking for constraints easier remove any extra spaces
                                            constraintShorterText = constraintShorterText.Replace("<> ''", "<>''")
                                            ' The search is tied to the column's bracketed name
                                            ' directly followed by <>''.
                                            constraintShorterTextPosition = constraintShorterText.IndexOf("[" + currentColumn.Name + "]<>''")

                                            If constraintShorterTextPosition > 0 Then
                                                blnColumnConstraintHasEmptyStringCheck = True ' "Column has Null Check Constraint!!!"
                                                Exit For
                                            End If
                                        Next

                                        blnColumnAllowsNullsOrBlanks = currentColumn.IsAllow_Nulls
                                        ' Processing happens when the column is NOT NULL, when no
                                        ' such check is found, or both.
                                        If blnColumnAllowsNullsOrBlanks And blnColumnConstraintHasEmptyStringCheck Then blnConstStatisLike = False

                                    End If 'loose ends
                                End If
                            ' Same exclusions again. A surviving column is skipped only when it
                            ' allows NULLs and already has a matching check.
                            Case "RuleCharNoEmptyStringCheckConstraint"
                                'decided to skip processing primary key columns. When these columns contain
                                'empty strings some apps store these values as 'empty' This is bad programming but we still shouldn't
                                'be destabilizing user applications
                                '******** skip this column if has participating relationships ********
                                'MUST have NO AND NOT NULL constraint to process this kind of field
                                'handle possible not null constraint that uses complex comparison
                                blnConstStatisLike = True

                                If currentTable.Name = "EmployeeNotes" Then
                                    blnConstStatisLike = False
                                ElseIf currentColumn.Datatype = "text" Or currentColumn.Datatype = "ntext" Then
                                    blnConstStatisLike = False

                                    If Not blnTableHasProcessedColumn Then
                                        script.AppendComment("Table: [" + currentTable.Name + "]")
                                        script.AppendPrintStatement("** Table: [" + currentTable.Name + "]")
                                        blnTableHasProcessedColumn = True
                                    End If

                                    script.AppendPrintStatement("Will not process [" & currentColumn.Datatype & "] column" & " " & strFullColumnDescription)
                                Else
                                    For Each currentIndex In currentColumn.Indexes
                                        If currentIndex.IsPrimaryKey Or currentIndex.IsUniqueConstraint Then
                                            'skip these columns
                                            blnConstStatisLike = False

                                            If Not blnTableHasProcessedColumn Then
                                                script.AppendComment("Table: [" + currentTable.Name + "]")
                                                script.AppendPrintStatement("** Table: [" + currentTable.Name + "]")
                                                blnTableHasProcessedColumn = True
                                            End If

                                            script.AppendPrintStatement("Will not process: PRIMARY KEY/UNIQUE column" & " " & strFullColumnDescription)
                                            GoTo processColumn
                                        End If
                                    Next

                                    'This is an interesting relationship scenario: Two other columns in a table
                                    'can not seem to point to the same field.
                                    'This WILL FAIL during constraint re-creation
                                    'We need to test and correct this, it can not fail!
                                    If currentColumn.ChildRelations.Count > 0 Or currentColumn.ParentRelations.Count > 0 Then
                                        blnConstStatisLike = False

                                        If Not blnTableHasProcessedColumn Then
                                            script.AppendComment("Table: [" + currentTable.Name + "]")
                                            script.AppendPrintStatement("** Table: [" + currentTable.Name + "]")
                                            blnTableHasProcessedColumn = True
                                        End If

                                        script.AppendPrintStatement("Will not process FOREIGN KEY column" & " " & strFullColumnDescription)

                                        For Each currentRelationship In currentColumn.ChildRelations
                                            script.AppendPrintStatement("Column" & " " & strFullColumnDescription & " " & "participates in" & " " & currentRelationship.GetRelationshipDescription(currentRelationship))
                                        Next

                                        For Each currentRelationship In currentColumn.ParentRelations
                                            script.AppendPrintStatement("Column" & " " & strFullColumnDescription & " " & "participates in" & " " & currentRelationship.GetRelationshipDescription(currentRelationship))
                                        Next
                                    Else

                                        ' Saved before the constraint scan; the later CHECK
                                        ' creation for this rule requires this value to be True.
                                        blnColumnAllowsNullsOrBlanks = currentColumn.IsAllow_Nulls 'nulls are allowed or disallowed
                                        'This block checks to see if constraint is ending its self to protect against 
                                        'and if a constraint uses an AND, or an OR   

                                        blnColumnConstraintHasEmptyStringCheck = False
                                        For Each currentConstraint In currentColumn.Constraints
                                            'to make checking for constraints easier remove any extra spaces
                                            constraintText = currentConstraint.Text.Replace(" <> ''", "<>''")
                                            'to make checking for constraints easier remove any extra spaces
                                            constraintText = constraintText.Replace("<> ''", "<>''")

                                            ' The search text has no spaces around <>, tied
                                            ' to the column's bracketed name.
                                            constraintTextPosition = constraintText.IndexOf("[" + currentColumn.Name + "]<>''")

                                            If constraintTextPosition > 0 Then
                                                '******** Found a Check constraint ********
                                                '******** No need to drop or re-Add the original constraint ********
                                                blnColumnConstraintHasEmptyStringCheck = True
                                                Exit For
                                            End If

                                        Next

                                        ' A NOT NULL column still continues to processColumn. Its
                                        ' indexes and defaults are dropped and re-created there,
                                        ' though no data or CHECK change is scripted for it under
                                        ' this rule.
                                        If blnColumnAllowsNullsOrBlanks And blnColumnConstraintHasEmptyStringCheck Then
                                            blnConstStatisLike = False
                                        End If

                                    End If
                                End If
                        End Select

' Every rule's decision meets here. GoTo processColumn also lands here, with the flag False.
processColumn:
                        If blnConstStatisLike Then

                            'all constraints on the table are removed by an automated process, as constraints
                            'are referenced on may active columns now and later.
                            '******** remove foreign key constraint if necessary ******** 
                            'For now, just output the constraint dropping code, assume (for now, this may become an option
                            'at the top level choice) that the script is just made to run in the same db context as
                            'script originates.
                            '******** drop all constraints if not already done because of other rules run on the same table ********
                            If Not blnTableHasProcessedTable Then
                                ' A table's constraints are dropped before any column change,
                                ' since SQL Server refuses ALTER COLUMN on a column that a
                                ' constraint still depends on.
                                If Not blnTableHasProcessedColumn Then
                                    script.AppendComment("Table: [" + currentTable.Name + "]")
                                    script.AppendPrintStatement("** Table: [" + currentTable.Name + "]")
                                    blnTableHasProcessedColumn = True
                                End If

                                ' Three outcomes per constraint. If it was already dropped in this
                                ' table, nothing happens. If names were collected and this one is
                                ' not among them, it is left in place. Otherwise it is printed,
                                ' dropped and remembered for re-creation after the table's
                                ' columns.
                                If currentTable.Constraints.Count > 0 Then
                                    For Each currentConstraint In currentTable.Constraints
                                        'onyl scriptt to drop constriants not yet scripted
                                        If alreadyOutputConstraints.Contains(currentConstraint.ConstraintName) Then
                                        ElseIf alreadyOutputIndexesConstraints.Count > 0 AndAlso Not alreadyOutputIndexesConstraints.Contains(currentConstraint.ConstraintName) Then
                                            Continue For
                                        Else
                                            'print time/log section
                                            script.AppendPrintStatement("Table " & "[" & currentTable.Name & "]" & ": dropping constraint" & " " & "[" & currentConstraint.ConstraintName & "]")
                                            script.Append(currentConstraint.Script(SQLScriptType.Drop))
                                            ' The object itself is stored as the value, because
                                            ' the re-create pass scripts it from there.
                                            alreadyOutputConstraints.Add(currentConstraint.ConstraintName, currentConstraint)
                                        End If
                                    Next
                                End If
                                ' Set even when the table has no constraints, so this pass is not
                                ' repeated for later columns of the table.
                                blnTableHasProcessedTable = True

                            End If
                            '******** Process all referencing FK relationships ********
                            For Each currentRelationship In currentColumn.ParentRelations
                                ''only scriptt to drop relationships not yet scripted
                                If alreadyOutputRelationships.Contains(currentRelationship.Name) Then
                                Else
                                    ' Only the bit rule can reach this with relationships present,
                                    ' because the char rules exclude every column that has one.
                                    ' The name key persists across tables, so each relationship is
                                    ' dropped once per script.
                                    script.AppendPrintStatement("Column " & strFullColumnDescription & ": dropping" & " " & currentRelationship.GetRelationshipDescription(currentRelationship))
                                    script.Append(currentRelationship.Script(SQLScriptType.Drop))
                                    alreadyOutputRelationships.Add(currentRelationship.Name, currentRelationship)
                                End If
                            Next

                            For Each currentRelationship In currentColumn.ChildRelations
                                ''only scriptt to drop relationships not yet scripted
                                If alreadyOutputRelationships.Contains(currentRelationship.Name) Then
                                Else
                                    script.AppendPrintStatement("Column " & strFullColumnDescription & ": dropping" & " " & currentRelationship.GetRelationshipDescription(currentRelationship))
                                    script.Append(currentRelationship.Script(SQLScriptType.Drop))
                                    alreadyOutputRelationships.Add(currentRelationship.Name, currentRelationship)
                                End If
                            Next

                            '******** drop any indexes**********
                            For Each currentIndex In currentColumn.Indexes
                                ' An index over several processed columns of the same table is
                                ' dropped once. For the char rules, PK and unique indexes never
                                ' get here, as those columns were excluded.
                                If alreadyOutputIndexes.Contains(currentIndex.Name) Then
                                Else
                                    script.AppendPrintStatement("Column " & strFullColumnDescription & ": dropping index/constraint [" & currentIndex.Name & "]")
                                    script.Append(currentIndex.Script(SQLScriptType.Drop))
                                    alreadyOutputIndexes.Add(currentIndex.Name, currentIndex)
                                End If
                            Next

                            '******** drop defaults ********
                            blnDefaultHasBeenDropped = False
                            ' Defaults are dropped without bookkeeping. They are re-created from
                            ' the same currentColumn.Defaults collection after the column change.
                            For Each currentDefault In currentColumn.Defaults
                                script.AppendPrintStatement("Column " & strFullColumnDescription & ": dropping default" & " " & "[" & currentDefault.Name & "]")
                                script.Append(currentDefault.Script(SQLScriptType.Drop))
                                blnDefaultHasBeenDropped = True
                            Next

                            Select Case strRuleID   'rule specific
                                Case "RuleBitColumnAllowsNull" 'bit column("Error: Does not generate a DEFAULT constraint")
                                    ' Existing NULLs become 0 first, because SQL Server rejects
                                    ' ALTER COLUMN ... NOT NULL while the column still holds NULL
                                    ' rows.
                                    script.AppendPrintStatement("Column " & strFullColumnDescription & ": replacing" & " " & "NULLs with 0")
                                    script.Append("UPDATE " & "[" & currentColumn.ObjectOwner & "]" & "." & "[" & currentColumn.ObjectName & "]" & " " & "SET" & " " & "[" & currentColumn.Name & "]" & " = 0" & " " & "WHERE" & " " & "[" & currentColumn.Name & "]" & " " & "IS NULL")
                                    'handle possible not null constraint that uses complex comparison
                                    script.AppendPrintStatement("Column " & strFullColumnDescription & ": replacing NULL constraint with NOT NULL")
                                    ' The column object's flag is set False only so that its Alter
                                    ' script renders NOT NULL. It is put back in the next Select
                                    ' Case.
                                    allowNullsOnFieldsThatOriginallyAllowedIt = currentColumn.IsAllow_Nulls
                                    currentColumn.IsAllow_Nulls = False
                                    script.Append(currentColumn.Script(SQLScriptType.Alter))
                                Case "RuleCharNoNullAllowEmptyString" 'char is not null and able to store empty string('')
                                    ' Uses the value saved before any change. Only nullable
                                    ' columns get the UPDATE and ALTER; NOT NULL columns that
                                    ' reached here because a constraint names them get no data
                                    ' change.
                                    allowNullsOnFieldsThatOriginallyAllowedIt = currentColumn.IsAllow_Nulls
                                    If blnColumnAllowsNullsOrBlanks Then 'nullable

                                        script.AppendPrintStatement("Column " & strFullColumnDescription & ": replacing NULLs with empty strings")
                                        ' Built from the column's ObjectOwner and ObjectName.
                                        ' Example: owner dbo, ObjectName Orders and column Notes
                                        ' give UPDATE [dbo].[Orders] SET [Notes] = '' WHERE
                                        ' [Notes] IS NULL.
                                        script.Append("UPDATE " & "[" & currentColumn.ObjectOwner & "]" & "." & "[" & currentColumn.ObjectName & "]" & " " & "SET" & " " & "[" & currentColumn.Name & "]" & " = " & "''" & " " & "WHERE" & " " & "[" & currentColumn.Name & "]" & " " & "IS NULL")
                                        script.AppendPrintStatement("Column " & strFullColumnDescription & ": replacing NULL constraint with NOT NULL")
                                        allowNullsOnFieldsThatOriginallyAllowedIt = currentColumn.IsAllow_Nulls
                                        currentColumn.IsAllow_Nulls = False
                                        script.Append(currentColumn.Script(SQLScriptType.Alter))

                                    Else 'not nullable
                                        'do nothing
                                    End If

                                Case "RuleCharAllowNullNoEmptyString" 'all character fields allow nulls and don't allow an empty string(done)
                                    'allowed nulls and empty strings regardles of config
                                    allowNullsOnFieldsThatOriginallyAllowedIt = currentColumn.IsAllow_Nulls
                                    ' A NOT NULL column is made nullable first, because the UPDATE
                                    ' scripted below writes NULL into every '' value and would
                                    ' fail against NOT NULL.
                                    If Not blnColumnAllowsNullsOrBlanks Then

                                        script.AppendPrintStatement("Column " & strFullColumnDescription & ": replacing NOT NULL constraint with NULL")
                                        'handle possible not null constraint that uses complex comparison
                                        currentColumn.IsAllow_Nulls = True
                                        script.Append(currentColumn.Script(SQLScriptType.Alter))
                                    End If
                                Case "RuleCharNoEmptyStringCheckConstraint"
                                    'in this case the data is not modified or removed, but the column constraints are modified
                                    allowNullsOnFieldsThatOriginallyAllowedIt = currentColumn.IsAllow_Nulls
                            End Select

                            '******** create defaults ********
                            Select Case strRuleID  'rule specific
                                Case "RuleBitColumnAllowsNull" 'bit column("Error: Does not generate a DEFAULT constraint")
                                    ' Restores the in-memory column, so the schema model describes
                                    ' the database as loaded rather than as the script will leave
                                    ' it.
                                    currentColumn.IsAllow_Nulls = allowNullsOnFieldsThatOriginallyAllowedIt
                                Case "RuleCharNoNullAllowEmptyString" 'char is not null and able to store empty string('')
                                    '******** Restore the NULL option to all char/varchar fields ********
                                    '******** add the default back ********
                                    currentColumn.IsAllow_Nulls = allowNullsOnFieldsThatOriginallyAllowedIt
                                    ' When no default existed, a new DEFAULT '' is created, named
                                    ' DF_ plus table and column, for example DF_Orders_Notes.
                                    ' Inserts that omit the column then get ''.
                                    If Not blnDefaultHasBeenDropped Then

                                        currentDefault = New SQLSchemaDefault("")
                                        currentDefault.Type = SQLSchemaDefaultType.Column
                                        currentDefault.ColumnName = currentColumn.Name
                                        currentDefault.TableName = currentTable.Name
                                        currentDefault.Owner = currentTable.Owner
                                        currentDefault.Name = "DF_" & currentTable.Name & "_" & currentColumn.Name
                                        currentDefault.Text = "''"

                                        ' Skipped when this name was already scripted earlier in
                                        ' the run.
                                        If Not alreadyScriptedDefaults.Contains(currentDefault.Name) Then
                                            script.AppendPrintStatement("Column " & strFullColumnDescription & ": creating DEFAULT constraint" & " " & "[" & currentDefault.Name & "]")
                                            script.Append(currentDefault.Script(SQLScriptType.Create))
                                            alreadyScriptedDefaults.Add(currentDefault.Name.ToLower)
                                        End If

                                    End If
                                Case "RuleCharAllowNullNoEmptyString" 'all character fields allow nulls and don't allow an empty string(done)
                                    '******** create the non-null constraint ********
                                    'Recreate constiraints all fields created thus far that have an empty string constraint
                                    If Not blnColumnConstraintHasEmptyStringCheck Then

                                        '******** Create a Constraint to disallow empty strings ******** 
                                        If currentColumn.IsAllow_Nulls Then
                                            ' In this rule IsAllow_Nulls is always True by this
                                            ' point, because NOT NULL columns were switched above.
                                            ' The PRINT therefore always carries the NULL wording.
                                            noForeignKeyMessage = "(NULL constraint)"
                                        Else
                                            noForeignKeyMessage = "(NOT NULL constraint)"
                                        End If

                                        script.AppendPrintStatement("Column " & strFullColumnDescription & ": replacing empty string values with NULL values" & noForeignKeyMessage)
                                        ' Existing '' values are turned into NULL before the CHECK
                                        ' is added, so rows already in the table satisfy it.
                                        script.Append("UPDATE " & "[" & currentColumn.ObjectOwner & "]" & "." & "[" & currentColumn.ObjectName & "]" & " " & "SET" & " " & "[" & currentColumn.Name & "]" & " = NULL" & " " & "WHERE" & " " & "[" & currentColumn.Name & "]" & " = ''")
                                        script.AppendNewLine()

                                        ' New CHECK named CK_ plus table and column, for example
                                        ' CK_Orders_Notes with text [Notes] <> ''. NULL still
                                        ' passes it, since a CHECK rejects a row only when its
                                        ' condition is false.
                                        currentConstraint = New SQLSchemaConstraint("")
                                        currentConstraint.ConstraintName = "CK_" & currentTable.Name & "_" & currentColumn.Name
                                        currentConstraint.TableName = currentTable.Name
                                        currentConstraint.TableOwner = currentTable.Owner
                                        currentConstraint.IsChecked = True
                                        currentConstraint.IsExcludedFromReplication = False
                                        currentConstraint.Text = "[" & currentColumn.Name & "] <> ''"

                                        If Not alreadyScriptedDefaults.Contains(currentConstraint.ConstraintName) Then
                                            ' Follows the same test as the final re-create pass:
                                            ' when names were collected for the table and this one
                                            ' is not among them, nothing is scripted. Nothing
                                            ' fills that collection under this rule, so the CHECK
                                            ' is created whenever its name is new.
                                            If alreadyOutputIndexesConstraints.Count > 0 AndAlso Not alreadyOutputIndexesConstraints.ContainsKey(currentConstraint.ConstraintName) Then
                                                '******** no need to add constraints whose objects have already been saved.  ********
                                                '******** already added via a referencing constraint on another table ********
                                            Else
                                                script.AppendPrintStatement("Column " & strFullColumnDescription & ": creating CHECK constraint" & " " & "[" & currentConstraint.ConstraintName & "]")
                                                script.Append(currentConstraint.Script(SQLScriptType.Create))
                                                'store collection of defaults that are dropped and need to be created again
                                                alreadyScriptedDefaults.Add(currentConstraint.ConstraintName.ToLower)
                                            End If
                                        End If
                                    End If
                                    ' Restores the column's original flag after its ALTER and
                                    ' CHECK have been scripted.
                                    currentColumn.IsAllow_Nulls = allowNullsOnFieldsThatOriginallyAllowedIt
                                Case "RuleCharNoEmptyStringCheckConstraint"
                                    ' The CHECK is added only for nullable columns without a
                                    ' recognised check. A NOT NULL column gets no change here.
                                    If Not blnColumnConstraintHasEmptyStringCheck AndAlso blnColumnAllowsNullsOrBlanks Then

                                        '******** Create a Constraint to disallow empty strings ******** 
                                        If currentColumn.IsAllow_Nulls Then
                                            ' The condition above requires the column to allow
                                            ' NULLs, and this rule never changes the flag, so the
                                            ' NULL wording is always chosen.
                                            noForeignKeyMessage = "(NULL constraint)"
                                        Else
                                            noForeignKeyMessage = "(NOT NULL constraint)"
                                        End If

                                        script.AppendPrintStatement("Column " & strFullColumnDescription & ": replacing empty string values with NULL values" & noForeignKeyMessage)
                                        ' Same UPDATE as in the previous rule: '' becomes NULL
                                        ' before the CHECK is created.
                                        script.Append("UPDATE " & "[" & currentColumn.ObjectOwner & "]" & "." & "[" & currentColumn.ObjectName & "]" & " " & "SET" & " " & "[" & currentColumn.Name & "]" & " = NULL" & " " & "WHERE" & " " & "[" & currentColumn.Name & "]" & " = ''")
                                        script.AppendNewLine()

                                        currentConstraint = New SQLSchemaConstraint("")
                                        currentConstraint.ConstraintName = "CK_" & currentTable.Name & "_" & currentColumn.Name
                                        currentConstraint.TableName = currentTable.Name
                                        currentConstraint.TableOwner = currentTable.Owner
                                        currentConstraint.IsChecked = True
                                        currentConstraint.IsExcludedFromReplication = False
                                        currentConstraint.Text = "[" & currentColumn.Name & "] <> ''"

                                        If Not alreadyScriptedDefaults.Contains(currentConstraint.ConstraintName) Then
                                            script.AppendPrintStatement("Column " & strFullColumnDescription & ": creating CHECK constraint" & " " & "[" & currentConstraint.ConstraintName & "]")
                                            script.Append(currentConstraint.Script(SQLScriptType.Create))
                                            alreadyScriptedDefaults.Add(currentConstraint.ConstraintName.ToLower)
                                        End If
                                    End If

                                    '******** Restore the NULL option to all fields ********
                                    currentColumn.IsAllow_Nulls = allowNullsOnFieldsThatOriginallyAllowedIt
                            End Select

                            ' Re-creates the defaults dropped above from the unchanged in-memory
                            ' objects, unless a name was already scripted in this run.
                            For Each currentDefault In currentColumn.Defaults
                                If Not alreadyScriptedDefaults.Contains(currentDefault.Name) Then
                                    script.AppendPrintStatement("Column " & strFullColumnDescription & ": re-creating default [" & currentDefault.Name & "]")
                                    script.Append(currentDefault.Script(SQLScriptType.Create))
                                    'store collection of defaults that are dropped and need to be created again
                                    alreadyScriptedDefaults.Add(currentDefault.Name.ToLower)
                                End If
                            Next

                        End If

                    End If
                Next 'column

                ''**************************************
                '' now restore all other table objects
                ''**************************************

                If alreadyOutputIndexes.Count > 0 Then

                    ' Runs after all columns of the table, so each dropped index is created once,
                    ' after every column change of that table. Hashtable.Values has no defined
                    ' order, so the indexes are created in no particular sequence.
                    For Each currentIndex In alreadyOutputIndexes.Values
                        If Not alreadyScriptedDefaults.Contains(currentIndex.Name) Then
                            script.AppendPrintStatement("Table [" & currentTable.Name & "]: re-creating Index/Constraint [" & currentIndex.Name & "]")
                            script.Append(currentIndex.Script(SQLScriptType.Create))
                            'store collection of defaults that are dropped and need to be created again
                            alreadyScriptedDefaults.Add(currentIndex.Name.ToLower)
                        End If
                    Next

                End If

                ' A constraint is re-created only when no names were collected for the table or
                ' its name is among them. It must also not have been scripted already under the
                ' same name.
                If alreadyOutputConstraints.Count > 0 Then
                    For Each currentConstraint In alreadyOutputConstraints.Values
                        If alreadyOutputIndexesConstraints.Count > 0 AndAlso Not alreadyOutputIndexesConstraints.ContainsKey(currentConstraint.ConstraintName) Then
                            script.AppendPrintStatement("Table [" + currentTable.Name + "]: not re-creating constraint [" & currentConstraint.ConstraintName & "]")
                        Else
                            If Not alreadyScriptedDefaults.Contains(currentConstraint.ConstraintName) Then
                                script.AppendPrintStatement("Table [" + currentTable.Name + "]: re-creating constraint [" & currentConstraint.ConstraintName & "]")
                                script.Append(currentConstraint.Script(SQLScriptType.Create))
                                'store collection of defaults that are dropped and need to be created again
                                alreadyScriptedDefaults.Add(currentConstraint.ConstraintName.ToLower)
                            End If
                        End If
                    Next
                End If

            Next 'table

            ''**************************************
            '' now script foreign key constraints
            ''**************************************

            If alreadyOutputRelationships.Count > 0 Then
                ' Relationships are restored once, after every table has been altered, from the
                ' objects stored when they were dropped.
                script.AppendComment("Restore Relationships")

                For Each currentRelationship In alreadyOutputRelationships.Values
                    script.AppendPrintStatement("Restoring" & " " & currentRelationship.GetRelationshipDescription(currentRelationship))
                    ' Each relationship is created with
                    ' SQLSchemaRelationCheckType.IgnoreDataIntegrityOnCreate passed to its Script
                    ' method.
                    script.Append(currentRelationship.Script(SQLScriptType.Create, SQLSchemaRelationCheckType.IgnoreDataIntegrityOnCreate))
                Next
            End If

            script.AppendFooter()

            System.Windows.Forms.Cursor.Current = Cursors.Default  'default cursor

            ' The whole script, header through footer, is returned as a single string.
            Return script.ToString

        End Function

        '********************************************************************************************
        '*   
        '*     Due to the nature of this rule, the wizard will not start
        '* 
        '*********************************************************************************************
        Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean

        End Function

        ''' <summary>
        ''' Marks the table list as no longer current after the script has run, so IsRefreshRequired
        ''' returns True from then on.
        ''' </summary>
        Public Overrides Sub ScriptHasBeenRun()
            Dim currentDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            currentDatabase.Tables.IsSchemaCurrent = False
        End Sub

        Public Overrides Function IsRefreshRequired() As Boolean
            Dim currentDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
            ' Returns False only when both the database and its table list are current; either
            ' stale flag makes the method return True.
            If currentDatabase.IsSchemaCurrent AndAlso currentDatabase.Tables.IsSchemaCurrent Then
                Return False
            End If

            Return True
        End Function

#End Region  'Override Methods

        ''' <summary>
        ''' Because this rule used transaction to rollback on exit, tblReport won't get the result.
        ''' We use this special method for unit testing
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReportGenerateForUnitTest(ByVal ruleId As String) As ReportGenerateResult

            Dim currentColumn As SQLSchemaColumn
            Dim currentConstraint As SQLSchemaConstraint
            Dim currentDB As SQLSchemaDatabase
            Dim currentIndex As SQLSchemaIndex
            Dim rulePrecis As String
            Dim objectName As String
            Dim currentTable As SQLSchemaTable

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor 'wait cursor

            currentDB = SQLServerCurr.Databases.Current

            ' The branches follow strRuleID, not the ruleId argument; ruleId only filters the
            ' final count.
            Select Case strRuleID  'rule specific
                Case "RuleBitColumnAllowsNull" 'bit column("Error: Does not generate a DEFAULT constraint")
                    rulePrecis = "bit"
                Case "RuleCharNoNullAllowEmptyString" 'char is not null and able to store empty string('')
                    rulePrecis = "char, nchar, varchar, nvarchar"
                Case "RuleCharAllowNullNoEmptyString" 'all character fields allow nulls and don't allow an empty string(done)
                    rulePrecis = "char, nchar, varchar, nvarchar"
                Case "RuleCharNoEmptyStringCheckConstraint"
                    rulePrecis = "char, nchar, varchar, nvarchar"
            End Select

            For Each currentTable In currentDB.Tables

                For Each currentColumn In currentTable.Columns

                    If InStr(rulePrecis, currentColumn.Datatype, CompareMethod.Text) > 0 Then

                        objectName = ""

                        Select Case strRuleID  'rule specific
                            Case "RuleBitColumnAllowsNull" 'bit column("Error: Does not generate a DEFAULT constraint")
                                'IF bit column allows nulls then this is another error ???
                                If currentColumn.IsAllow_Nulls Then
                                    objectName = "Column [" & currentColumn.Name & "](" & currentColumn.Datatype & ") allows NULL values"
                                End If
                            ' Unlike ReportGenerate, this variant flags nullable columns too. It
                            ' looks for the check among all of the table's constraints, matching
                            ' the exact text [col] <> '' including its spaces.
                            Case "RuleCharNoNullAllowEmptyString" 'char is not null and able to store empty string('').
                                If currentTable.Name = "EmployeeNotes" Then GoTo nextColumn 'by pass

                                'decided to skip processing primary key columns. When these columns contain
                                'empty strings some apps store these values as 'empty' This is bad programming but we still shouldn't
                                'be destabilizing user applications
                                For Each currentIndex In currentColumn.Indexes
                                    If currentIndex.IsPrimaryKey Or currentIndex.IsUniqueConstraint Then
                                        'skip these columns
                                        GoTo nextColumn
                                    End If
                                Next

                                If currentColumn.ChildRelations.Count > 0 Or currentColumn.ParentRelations.Count > 0 Then
                                    GoTo nextColumn
                                End If

                                ' A nullable column gets "allows NULLs", and a matching check then
                                ' extends the message, for example "Column [Notes] allows NULLs
                                ' and does not allow empty strings".
                                If currentColumn.IsAllow_Nulls Then
                                    objectName = "Column [" & currentColumn.Name & "] allows NULLs"
                                End If

                                For Each currentConstraint In currentTable.Constraints
                                    ' Searches the raw constraint text without normalising spaces,
                                    ' so only the spaced form matches. IndexOf compares
                                    ' case-sensitively.
                                    Dim idx As Int32 = currentConstraint.Text.IndexOf("[" + currentColumn.Name + "] <> ''")
                                    If idx > 0 Then
                                        If objectName = String.Empty Then
                                            objectName = "Column [" & currentColumn.Name & "] does not allow empty strings"
                                        Else
                                            objectName = objectName & " and does not allow empty strings"
                                        End If

                                        Exit For
                                    End If
                                Next

                            ' Every column not excluded is judged here. A missing check gives
                            ' "allows empty strings", NOT NULL adds "does not allow NULLs", and
                            ' both are joined with "and". A table with no constraints leaves
                            ' blnFoundConstraint False, so every eligible column is reported,
                            ' unlike ReportGenerate.
                            Case "RuleCharAllowNullNoEmptyString" 'all character fields allow nulls and don't allow an empty string(done)
                                If currentTable.Name.ToLower = "employeenotes" Then GoTo nextColumn 'by-pass

                                For Each currentIndex In currentColumn.Indexes
                                    If currentIndex.IsPrimaryKey Or currentIndex.IsUniqueConstraint Then
                                        'skip these columns
                                        GoTo nextColumn
                                    End If
                                Next

                                If currentColumn.ChildRelations.Count > 0 Or currentColumn.ParentRelations.Count > 0 Then
                                    GoTo nextColumn
                                End If

                                Dim blnFoundConstraint As Boolean = False

                                For Each currentConstraint In currentTable.Constraints
                                    Dim idx As Int32

                                    idx = currentConstraint.Text.IndexOf("[" + currentColumn.Name + "] <> ''")
                                    If idx > 0 Then
                                        blnFoundConstraint = True
                                        Exit For
                                    End If

                                Next

                                If Not blnFoundConstraint Then
                                    objectName = "Column [" & currentColumn.Name & "] allows empty strings"
                                End If

                                If Not currentColumn.IsAllow_Nulls Then
                                    If objectName = String.Empty Then
                                        objectName = "Column [" & currentColumn.Name & "] does not allow NULLs"
                                    Else
                                        objectName = objectName & " and does not allow NULLs"
                                    End If
                                End If

                            ' Reports nullable columns whose table has no constraint text
                            ' containing [col] <> ''. NOT NULL columns are never reported.
                            Case "RuleCharNoEmptyStringCheckConstraint"
                                If currentTable.Name = "EmployeeNotes" Then GoTo nextColumn  'by pass

                                'decided to skip processing primary key columns. When these columns contain
                                'empty strings some apps store these values as 'empty' This is bad programming but we still shouldn't
                                'be destabilizing user applications
                                For Each currentIndex In currentColumn.Indexes
                                    If currentIndex.IsPrimaryKey Or currentIndex.IsUniqueConstraint Then
                                        'skip these columns
                                        GoTo nextColumn
                                    End If
                                Next

                                If currentColumn.ChildRelations.Count > 0 Or currentColumn.ParentRelations.Count > 0 Then
                                    GoTo nextColumn
                                End If

                                If currentColumn.IsAllow_Nulls Then
                                    Dim blnFoundConstraint As Boolean = False

                                    For Each currentConstraint In currentTable.Constraints
                                        Dim idx As Int32

                                        idx = currentConstraint.Text.IndexOf("[" + currentColumn.Name + "] <> ''")
                                        If idx > 0 Then
                                            blnFoundConstraint = True
                                            Exit For
                                        End If

                                    Next

                                    If Not blnFoundConstraint Then
                                        objectName = "Column [" & currentColumn.Name & "] allow Nulls and empty string"
                                    End If
                                End If
                        End Select

nextColumn:
                        If objectName <> String.Empty Then
                            ' Builds the INSERT by concatenation, doubling single quotes in the
                            ' table name and the message. A table Cust'Notes is written as
                            ' 'Cust''Notes' and stored as Cust'Notes. The Name column receives the
                            ' table name; the column appears only inside the Summary message.
                            Dim strSql() As String = {"INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID) VALUES (", currentTable.ID, ",'", currentTable.Name.Replace("'", "''"), "',", CategoryID.ToString() _
                             , ", '", objectName.Replace("'", "''"), "','", strRuleID, "')"}
                            ' rowIdentity holds the complete INSERT statement, passed as command
                            ' text to clsLocalDataHandling.ModifyDataInAccessDB.
                            Dim rowIdentity As String = String.Concat(strSql)
                            clsLocalDataHandling.ModifyDataInAccessDB(rowIdentity, CommandType.Text)
                        End If

                    End If

                Next 'column

            Next 'table

            ' Counts only rows for the ruleId argument, which may differ from the strRuleID that
            ' drove the scan above.
            If IsUnitTest Then

                ' OleDb binds parameters by position, so the single ? takes the value added next;
                ' the name @RuleID serves only as a label.
                Dim strSQL As String = "SELECT COUNT(*) FROM tblReport WHERE RuleID=?"
                Dim conn As New OleDbConnection(gstrCnnStrAccessAuditorData)

                Try
                    conn.Open()
                    Dim cmd As New OleDbCommand(strSQL, conn)
                    ' A Nothing ruleId is sent as an empty string.
                    cmd.Parameters.AddWithValue("@RuleID", If(ruleId, String.Empty))
                    Dim countRow As Integer = cmd.ExecuteScalar
                    Return New ReportGenerateResult(countRow)
                Catch ex As OleDbException
                    ' As in ReportGenerate, a caught OleDbException is printed to the console and
                    ' the method ends returning Nothing.
                    Console.WriteLine(ex.ToString())
                Finally
                    conn.Close()
                End Try

            End If

            System.Windows.Forms.Cursor.Current = Cursors.Default 'default cursor

        End Function

    End Class
End Namespace
