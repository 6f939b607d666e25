Option Compare Text
Option Explicit On 
Imports System.Windows.Forms
Imports cyveto.sqlauditor.common.Configuration
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema


Namespace Rules

Public Class RuleObjectIsOwnedByDbo : Inherits SQLAuditorRuleBase

    Private strPrefixDbo As String

    Sub New()
        ' Every owner comparison and the target owner in generated scripts use strPrefixDbo, which
        ' is set to "dbo" here.
        strPrefixDbo = "dbo"
    End Sub

#Region " Overrides definitions "

    Public Overrides ReadOnly Property CanGenerateScript() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Walks the current database's stored procedures, views and triggers in turn and adds one
    ''' report row for each object whose owner is not strPrefixDbo. Option Compare Text makes the
    ''' comparison case-insensitive, so an owner of "DBO" is not reported. Only stored procedure
    ''' rows carry the object's ID; view and trigger rows pass 0.
    ''' </summary>
    Public Overrides Function ReportGenerate() As ReportGenerateResult

        Dim db As SQLSchemaDatabase
        db = SQLServerCurr.Databases.Current

        ' Shared message tail, giving for example "Stored Procedure object name [GetOrders] is not
        ' owned by dbo".
        Dim strMessageDesc As String = "is not owned by " & strPrefixDbo
        Dim strMessage As String

        For Each sp As SQLSchemaStoredProcedure In db.StoredProcedures

            If sp.Owner <> strPrefixDbo Then
                strMessage = "Stored Procedure object name " & "[" & sp.Name & "] " & strMessageDesc
                InsertReportRow(sp.ID, sp.Name, strMessage, _
                        sp.Owner, sp.Name)
            End If
        Next

        For Each v As SQLSchemaView In db.Views

            If v.Owner <> strPrefixDbo Then
                strMessage = "View object name " & "[" & v.Name & "] " & strMessageDesc
                InsertReportRow(0, v.Name, strMessage, _
                        v.Owner, v.Name)
            End If
        Next

        For Each t As SQLSchemaTrigger In db.Triggers

            If t.Owner <> strPrefixDbo Then
                strMessage = "Trigger object name " & "[" & t.Name & "] " & strMessageDesc
                InsertReportRow(0, t.Name, strMessage, _
                        t.Owner, t.Name)
            End If
        Next

    End Function

    ''' <summary>
    ''' Builds one script: a header, then for each selected object a comment, a PRINT line, the
    ''' object's drop script and its create script with strPrefixDbo as owner, then a footer. The
    ''' wait cursor stays until the footer is appended.
    ''' </summary>
    Public Overrides Function ScriptGenerate() As String

        ' let the user know we are busy...
        Cursor.Current = Cursors.WaitCursor

        Dim sb As SQLScript = GetSQLScirptBuilder()
        sb.AppendHeader(RuleTitle, ScriptActionDescription, Nothing, True)

        Dim db As SQLSchemaDatabase
        db = SQLServerCurr.Databases.Current


        For Each sp As SQLSchemaStoredProcedure In db.StoredProcedures

            ' Because of Option Compare Text this comparison is case-insensitive, as in
            ' ReportGenerate.
            If sp.Owner.ToLower <> strPrefixDbo Then

                sb.AppendComment("Stored Procedure [" & sp.Name & "]")
                sb.AppendPrintStatement(String.Format("Renaming stored procedure [{0}].[{1}] to [{2}].[{1}]", sp.Owner, sp.Name, strPrefixDbo))
                sb.Append(sp.Script(SQLScriptType.Drop))
                sb.Append(sp.Script(SQLScriptType.Create, strPrefixDbo))
            End If
        Next

        For Each v As SQLSchemaView In db.Views

            If v.Owner.ToLower <> strPrefixDbo Then

                sb.AppendComment("View [" & v.Name & "]")
                sb.AppendPrintStatement(String.Format("Renaming view [{0}].[{1}] to [{2}].[{1}]", v.Owner, v.Name, strPrefixDbo))
                sb.Append(v.Script(SQLScriptType.Drop))
                sb.Append(v.Script(SQLScriptType.Create, strPrefixDbo))
            End If
        Next

        For Each t As SQLSchemaTrigger In db.Triggers

            ' Triggers are picked by their owner, as in ReportGenerate.
            If t.Owner.ToLower <> strPrefixDbo Then

                sb.AppendComment("Trigger [" & t.Name & "]")
                sb.AppendPrintStatement(String.Format("Renaming trigger [{0}].[{1}] to [{2}].[{1}]", t.Owner, t.Name, strPrefixDbo))
                sb.Append(t.Script(SQLScriptType.Drop))
                sb.Append(t.Script(SQLScriptType.Create, strPrefixDbo))
            End If
        Next

        sb.AppendFooter()

        ' set the cursor back to default after the processing finishes...
        Cursor.Current = Cursors.Default

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns False as soon as the database or its stored procedure collection is flagged as not
    ''' current, and True only when both are current.
    ''' </summary>
    Public Overrides Function IsRefreshRequired() As Boolean

        Dim db As SQLSchemaDatabase
        db = SQLServerCurr.Databases.Current

        If Not db.IsSchemaCurrent OrElse Not db.StoredProcedures.IsSchemaCurrent Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' After the script has run, only the stored procedure collection is flagged as not current,
    ''' which makes IsRefreshRequired return False.
    ''' </summary>
    Public Overrides Sub ScriptHasBeenRun()

        Dim db As SQLSchemaDatabase
        db = SQLServerCurr.Databases.Current

        db.StoredProcedures.IsSchemaCurrent = False

    End Sub

    Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
        Return False
    End Function

#End Region
End Class
End Namespace
