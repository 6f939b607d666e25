Option Compare Text
Option Explicit On 
Option Strict On

Imports Microsoft.VisualBasic


Imports System.Windows.Forms
Imports CYVETO.Framework.UsageLogging
Imports CYVETO.Framework.ExceptionManagement
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Common.Configuration
Imports CYVETO.SQLAuditor.Business.Schema


Namespace Rules
''' <summary>
''' Audits the current database for tables that have no column of datatype timestamp, and builds a
''' script that adds one. ReportGenerate checks every table's columns and writes one report row for
''' each table that has none. GenerateScriptTimeStamp repeats that column test, or targets one named
''' table, and emits an ALTER TABLE for each match between the script header and footer. Both
''' methods read the shared current database from SQLServerCurr. After the script has run,
''' ScriptHasBeenRun marks the table schema as stale, so IsRefreshRequired asks for a reload before
''' the next audit.
''' </summary>
Public Class RuleTableMissingTimestamp
    Inherits SQLAuditorRuleBase

        ''' <summary>The setting that names the timestamp column, and its fallback.</summary>
        Private Const TIMESTAMP_COLUMN_NAME As String = "TimestampColumnName"
        Private Shared ReadOnly TIMESTAMP_COLUMN_NAME_DEFAULT As String = Configuration.TimestampColumnNameDefaultValue
        Private Const TIMESTAMPSCRIPT_MANYTABLES As String = "{0} table(s) had a timestamp column added."
        Private Const TIMESTAMPSCRIPT_NOTABLE As String = "No table is missing a timestamp column."

#Region " Constructor "

    Public Sub New()
    End Sub

#End Region

    Public Overrides ReadOnly Property CanGenerateScript() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property WizardDescription() As String
        Get
            Return "Timestamp Generator"
        End Get
    End Property

    ''' <summary>
    ''' Builds the add-column script for every qualifying table, or for one table when pstrTableName
    ''' is given, and returns the whole script as a single string.
    ''' </summary>
    Public Function GenerateScriptTimeStamp(Optional ByVal pstrTableName As String = "") As String
        Dim objDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
        Dim intCount As Integer = 0
        Dim strScript As SQLScript = GetSQLScirptBuilder()
        Dim blnAddTimeStamp As Boolean
        Dim objColumn As SQLSchemaColumn

        Cursor.Current = Cursors.WaitCursor


        Const cstrColumnName As String = "timestamp"


        ' The new column's name comes from the application settings, with a fallback default.
        ' Detection below checks only the datatype, so a table with a timestamp column of any name
        ' counts as covered.
        Dim strColumnName As String = Convert.ToString(clsLocalDataHandling.AppSettingsSelect(TIMESTAMP_COLUMN_NAME, TIMESTAMP_COLUMN_NAME_DEFAULT))

        strScript.AppendHeader(Me.RuleTitle, Me.ScriptActionDescription)

        For Each objTable As SQLSchemaTable In objDatabase.Tables

            blnAddTimeStamp = True

            'In CASE only 1 table is selected (Right Click > Execute) -> generate script for this column only
            If pstrTableName <> String.Empty Then
                ' Under Option Compare Text this name match ignores case. In single-table mode the
                ' named table still gets the datatype check below.
                If objTable.Name <> pstrTableName Then
                    blnAddTimeStamp = False
                End If
            End If

            If blnAddTimeStamp = True Then

                'Check if table DB has already included 1 column with datatype timestamp or not
                'If true -> do not add this column
                For Each objColumn In objTable.Columns
                    ' With Option Compare Text, a datatype such as "TIMESTAMP" also matches.
                    If objColumn.Datatype = cstrColumnName Then
                        blnAddTimeStamp = False
                        Exit For
                    End If
                Next
            End If


            If blnAddTimeStamp = True Then

                'Add some notes about this column
                strScript.AppendComment("Table: [" & objTable.Name & "]")

                strScript.AppendPrintStatement("Adding Timestamp Column [" & strColumnName & "] to table [" & objTable.Name & "]")

                strScript.Append("ALTER TABLE [" & objTable.Name & "]")
                strScript.AppendNewLine()
                ' For table Orders and a configured name RowVer, this emits "ALTER TABLE [Orders]"
                ' followed by a tab-indented "ADD [RowVer] timestamp NOT NULL". The column name is
                ' bracketed.
                strScript.Append(vbTab & "ADD [" & Replace(strColumnName, "]", "]]") & "] timestamp NOT NULL")
                strScript.AppendNewLine(2)
                intCount += 1
            End If

        Next

        ' The closing print statement reports how many ALTERs were written. When there are none,
        ' the script carries only the no-table comment.
        If intCount > 0 Then
            strScript.AppendPrintStatement(String.Format(TIMESTAMPSCRIPT_MANYTABLES, intCount))
        Else
            strScript.AppendComment(TIMESTAMPSCRIPT_NOTABLE)
        End If

        strScript.AppendFooter()

        Cursor.Current = Cursors.Default


        Return strScript.ToString

    End Function

    ''' <summary>
    ''' Inserts one tblReport row for each table with no timestamp-typed column. Single quotes in
    ''' the name and summary are doubled before they are embedded in the SQL text.
    ''' </summary>
    Public Overrides Function ReportGenerate() As ReportGenerateResult
        Dim objDatabase As SQLSchemaDatabase = SQLServerCurr.Databases.Current
        Dim blnAddTimeStamp As Boolean
        Dim intCount As Integer = 0

        If objDatabase Is Nothing Then Return New ReportGenerateResult(0)


        For Each objTable As SQLSchemaTable In objDatabase.Tables

            blnAddTimeStamp = True

            'Check if table DB has already included 1 column with datatype timestamp or not
            'If true -> do not add this column
            For Each objColumn As SQLSchemaColumn In objTable.Columns
                If objColumn.Datatype = "timestamp" Then
                    blnAddTimeStamp = False
                    Exit For
                End If
            Next

            If blnAddTimeStamp = True Then

                Dim strSummary As String
                strSummary = "Table [" & objTable.Name & "] does not have column with Timestamp datatype"

                'Add these columns when generating the report
                Dim cstrSQL As String = "INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID) VALUES (" & objTable.ID & _
                                        ",'" & Replace(objTable.Name, "'", "''") & "'," & CategoryID.ToString & ", '" & Replace(strSummary, "'", "''") & _
                                        "','" & strRuleID & "')"

                ' Each offending table causes its own separate insert.
                clsLocalDataHandling.ModifyDataInAccessDB(cstrSQL, CommandType.Text)
                intCount += 1
            End If

        Next

        Return New ReportGenerateResult(intCount)

    End Function

    ''' <summary>
    ''' Overrides the base tabular listing with a single comment. The actual script comes from
    ''' GenerateScriptTimeStamp.
    ''' </summary>
    Public Overrides Function ScriptGenerate() As String
        Dim strScript As SQLScript = GetSQLScirptBuilder()

        strScript.AppendComment("Use Timestamp Wizard to generate script")

        Return strScript.ToString()
    End Function

    Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
        Return False
    End Function

    Public Overrides Sub ScriptHasBeenRun()
        Dim db As SQLSchemaDatabase = SQLServerCurr.Databases.Current

        ' Clearing this flag makes IsRefreshRequired return True, so the altered tables are
        ' reloaded before they are audited again.
        db.Tables.IsSchemaCurrent = False
    End Sub

    Public Overrides Function IsRefreshRequired() As Boolean
        Dim db As SQLSchemaDatabase = SQLServerCurr.Databases.Current

        If db.IsSchemaCurrent = False OrElse db.Tables.IsSchemaCurrent = False Then
            Return True
        End If

        Return False
    End Function
End Class
End Namespace
