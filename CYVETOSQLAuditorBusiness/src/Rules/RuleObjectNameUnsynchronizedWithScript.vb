Option Compare Text

Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema
Imports CYVETO.Framework.Data

Namespace Rules
''' <summary>
''' Compares each user stored procedure, view and trigger in the current database with the name
''' found in its creation script, and acts on every mismatch. ReportGenerate writes one row per
''' mismatch into tblReport in the local Access database. ScriptGenerate builds a script that drops
''' and then recreates each mismatched object. After that script runs, ScriptHasBeenRun marks the
''' procedure, view and trigger schemas as stale, so IsRefreshRequired returns True until they are reloaded.
''' Because of Option Compare Text, every string comparison with &lt;&gt; here ignores case.
''' </summary>
Public Class RuleObjectNameUnsynchronizedWithScript : Inherits SQLAuditorRuleBase

    Public Overrides ReadOnly Property CanGenerateScript() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property IsDisabledInUnregisteredVersion() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property WizardDescription() As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overrides Function ReportGenerate() As ReportGenerateResult

        Dim dbCurr As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        Dim strSQLInsertCommand As String
        Dim strMessage As String

        ' System procedures, as judged by IsSystemStoreProcedure, are skipped here and again in
        ' ScriptGenerate.
        For Each spCurr As SQLSchemaStoredProcedure In dbCurr.StoredProcedures
            If IsSystemStoreProcedure(spCurr.Name) = True _
                Then Continue For

            ' Procedure and view names are compared after trimming, so 'uspA ' and 'uspA' match. A
            ' script name that contains dbo. anywhere, in any case, is never reported: Name uspA
            ' with script name dbo.uspB is skipped, but script name uspB produces a row.
            If (spCurr.Name.Trim <> spCurr.NameInSQLScript.Trim) And _
               (InStr(spCurr.NameInSQLScript, "dbo.", CompareMethod.Text) = 0) Then
                strMessage = "Stored Procedure object name [" & spCurr.Name & "] does not match name [" & spCurr.NameInSQLScript & "] in SQL script"
                ' Single quotes in the name and message are doubled so the SQL literal stays
                ' valid, e.g. O'Hara becomes O''Hara. This row stores the procedure's ID, while
                ' the view and trigger rows below store 0.
                strSQLInsertCommand = _
                    "INSERT INTO tblReport " & _
                    "(ObjectID, Name, CategoryID, Summary, RuleID) " & _
                    "VALUES (" & spCurr.ID & ",'" & Replace(spCurr.Name, "'", "''") & "'," & CategoryID.ToString & ", " & _
                    "'" & Replace(strMessage, "'", "''") & "','" & strRuleID & "')"
                clsLocalDataHandling.ModifyDataInAccessDB(strSQLInsertCommand, CommandType.Text)
            End If
        Next

        For Each viewCurr As SQLSchemaView In dbCurr.Views
            If (viewCurr.Name.Trim <> viewCurr.NameInSQLScript.Trim) And _
               (InStr(viewCurr.NameInSQLScript, "dbo.", CompareMethod.Text) = 0) Then
                strMessage = "View object name [" & viewCurr.Name & "] does not match name [" & viewCurr.NameInSQLScript & "] in SQL script"
                strSQLInsertCommand = _
                    "INSERT INTO tblReport " & _
                    "(ObjectID, Name, CategoryID, Summary, RuleID) " & _
                    "VALUES (" & 0 & ",'" & Replace(viewCurr.Name, "'", "''") & "'," & CategoryID.ToString & ", " & _
                    "'" & Replace(strMessage, "'", "''") & "','" & strRuleID & "')"
                clsLocalDataHandling.ModifyDataInAccessDB(strSQLInsertCommand, CommandType.Text)
            End If
        Next

        For Each triggerCurr As SQLSchemaTrigger In dbCurr.Triggers
            ' Trigger names are compared without trimming, so a trailing space alone counts as a
            ' mismatch here.
            If (triggerCurr.Name <> triggerCurr.NameInSQLScript) And _
               (InStr(triggerCurr.NameInSQLScript, "dbo.", CompareMethod.Text) = 0) Then
                strMessage = "Trigger object name [" & triggerCurr.Name & "] does not match name [" & triggerCurr.NameInSQLScript & "] in SQL script"
                strSQLInsertCommand = _
                    "INSERT INTO tblReport " & _
                    "(ObjectID, Name, CategoryID, Summary, RuleID) " & _
                    "VALUES (" & 0 & ",'" & Replace(triggerCurr.Name, "'", "''") & "'," & CategoryID.ToString & ", " & _
                    "'" & Replace(strMessage, "'", "''") & "','" & strRuleID & "')"
                clsLocalDataHandling.ModifyDataInAccessDB(strSQLInsertCommand, CommandType.Text)
            End If
        Next

    End Function

    Public Overrides Function ScriptGenerate() As String
        ' The wait cursor is set back to the default just before the script text is returned.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim sb As SQLScript = GetSQLScirptBuilder()
        sb.AppendHeader(RuleTitle, ScriptActionDescription, Nothing, True)

        Dim dbCurr As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current

        For Each spCurr As SQLSchemaStoredProcedure In dbCurr.StoredProcedures
            If IsSystemStoreProcedure(spCurr.Name) = True _
                Then Continue For

            ' Unlike ReportGenerate, this skips a script name only when it equals Owner.Name
            ' exactly (case aside), and it does not trim. With Owner dbo and Name uspA, dbo.uspA
            ' is skipped but dbo.uspB is scripted, so the scripted set can differ from the
            ' reported rows.
            If (spCurr.Name <> spCurr.NameInSQLScript) And _
               (String.Format("{0}.{1}", spCurr.Owner, spCurr.Name) <> spCurr.NameInSQLScript) Then
                sb.AppendComment("Stored Procedure [" & spCurr.Name & "]")
                sb.AppendPrintStatement("Replacing name [" & spCurr.NameInSQLScript & "] in script with [" & spCurr.Name & "]")
                ' Drop is appended before Create so the existing object is removed before an
                ' object with the same name is created again.
                sb.Append(spCurr.Script(SQLScriptType.Drop))
                sb.Append(spCurr.Script(SQLScriptType.Create))
            End If
        Next

        For Each viewCurr As SQLSchemaView In dbCurr.Views
            If (viewCurr.Name <> viewCurr.NameInSQLScript) AndAlso _
               (String.Format("{0}.{1}", viewCurr.Owner, viewCurr.Name) <> viewCurr.NameInSQLScript) Then
                sb.AppendComment("View [" & viewCurr.Name & "]")
                sb.AppendPrintStatement("Replacing name [" & viewCurr.NameInSQLScript & "] in script with [" & viewCurr.Name & "]")
                sb.Append(viewCurr.Script(SQLScriptType.Drop))
                sb.Append(viewCurr.Script(SQLScriptType.Create))
            End If
        Next

        For Each triggerCurr As SQLSchemaTrigger In dbCurr.Triggers
            If (triggerCurr.Name <> triggerCurr.NameInSQLScript) AndAlso _
               (String.Format("{0}.{1}", triggerCurr.Owner, triggerCurr.Name) <> triggerCurr.NameInSQLScript) Then
                sb.AppendComment("Trigger [" & triggerCurr.Name & "]")
                sb.AppendPrintStatement("Replacing name [" & triggerCurr.NameInSQLScript & "] in script with [" & triggerCurr.Name & "]")
                sb.Append(triggerCurr.Script(SQLScriptType.Drop))
                sb.Append(triggerCurr.Script(SQLScriptType.Create))
            End If
        Next

        sb.AppendFooter()
        System.Windows.Forms.Cursor.Current = Cursors.Default
        Return sb.ToString

    End Function

    Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean

    End Function

    Public Overrides Sub ScriptHasBeenRun()

        Dim db As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        ' The procedure, view and trigger collections are flagged as stale; IsRefreshRequired reads
        ' these same three flags along with the database-level one.
        db.StoredProcedures.IsSchemaCurrent = False
        db.Views.IsSchemaCurrent = False
        db.Triggers.IsSchemaCurrent = False

    End Sub

    Public Overrides Function IsRefreshRequired() As Boolean
        Dim db As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        ' A refresh is required when any one of the database, procedure, view or trigger flags
        ' is False.
        If db.IsSchemaCurrent _
            AndAlso db.StoredProcedures.IsSchemaCurrent _
            AndAlso db.Views.IsSchemaCurrent _
            AndAlso db.Triggers.IsSchemaCurrent Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
End Namespace
