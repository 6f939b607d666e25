Option Compare Text

#Region " Option Statements "

Option Explicit On 
Option Strict On

#End Region

#Region " Imports Statements "

Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.RAD.DatabaseSchema
Imports CYVETO.SQLAuditor.Business.Schema

#End Region

Namespace Rules

''' <summary>
''' Reports objects whose names contain spaces and scripts a new name for each with every space
''' removed. It uses sp_rename where the object type allows it, and a drop followed by a create for
''' stored procedures and views.
''' </summary>
Public Class RuleObjectNameHasSpace : Inherits SQLAuditorRuleBase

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
            Return "SQL Script"
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Report rows are not built here. The local query qryReportRuleObjectNameHasSpace runs as a
    ''' stored-procedure command through clsLocalDataHandling.ModifyDataInAccessDB, and the function
    ''' always returns Nothing.
    ''' </summary>
    Public Overrides Function ReportGenerate() As ReportGenerateResult

        clsLocalDataHandling.ModifyDataInAccessDB( _
           "qryReportRuleObjectNameHasSpace", _
           CommandType.StoredProcedure)
        Return Nothing

    End Function

    ''' <summary>
    ''' GetAll fills dss and returns a count. The header, the per-row statements and the footer are
    ''' written only when that count is above zero; otherwise the builder is returned without any of
    ''' them.
    ''' </summary>
    Public Overrides Function ScriptGenerate() As String

        Dim sb As SQLScript = GetSQLScirptBuilder()

        Dim dssBll As New RAD.BusinessService.qryScriptRuleObjectNameHasSpaceService
        Dim dss As New RAD.Data.qryScriptRuleObjectNameHasSpaceDataSet

        ' Add some warnings for the user as the Script renames user objects.
        If dssBll.GetAll(dss) > 0 Then

            sb.AppendHeader(RuleTitle, ScriptActionDescription, _
                New String() {Me.WARNING1, Me.WARNING2}, True)

            Dim Db As SQLSchemaDatabase = SQLServerCurr.Databases.Current

            For Each r As RAD.Data.qryScriptRuleObjectNameHasSpaceDataSet.qryScriptRuleObjectNameHasSpaceRow In dss.qryScriptRuleObjectNameHasSpace.Rows
                Dim pName As String = r.Name
                ' The target name drops every space, so "Order Details" becomes "OrderDetails".
                Dim cName As String = Replace(pName, " ", "")
                Dim type As String = String.Empty

                If r.IsObjectTypeNull Then
                    'They have been marked as deleted
                Else
                    ' Rows whose ObjectType is null produce no output at all.
                    type = r.ObjectType

                    Select Case type
                        Case "Column"

                            ' Columns get only a PRINT asking the user to rename them in the
                            ' management application; no rename statement is written for them.
                            sb.AppendPrintStatement(String.Format("Rename {0} using {1}", r.Summary, Configuration.SQLServerManagementApplicationName))

                        Case "User-Defined" 'Default Value, Rule, Function
                            '"EXEC sp_rename ...then you renamed the object in SQL Server 7 or later ... I am a little perturbed."
                            type = "User Defined Function"

                            sb.AppendPrintStatement(String.Format("Changing any part of an object name could break scripts and stored procedures."))
                            sb.AppendPrintStatement(String.Format("Renaming {0} [{1}] to [{2}]", type, pName, cName))
                            ' In every branch the sp_depends line is written commented out, so the
                            ' script shows how to list dependents without running that check.
                            sb.AppendLine(String.Format("--EXEC sp_depends '[{0}]'", pName))
                            ' Single quotes are doubled so each name stays inside its T-SQL string
                            ' literal: "Bob's Fn" becomes '[Bob''s Fn]' and the new name
                            ' 'Bob''sFn'.
                            sb.AppendLine(String.Format("EXEC sp_rename '[{0}]', '{1}'", pName.Replace("'", "''"), cName.Replace("'", "''")))
                        Case "Stored"


                            ' System procedures are skipped before anything is written for the
                            ' row.
                            If IsSystemStoreProcedure(pName) Then
                                'System Objects - Listed in: sysobjects WHERE id <0
                                Continue For
                            End If
                            type = "Stored Procedure"


                            sb.AppendPrintStatement("Renaming " & type & " [" & pName & "] to [" & cName & "]")
                            sb.Append("--EXEC sp_depends '" & pName & "'" & Environment.NewLine)

                            ' The PRINT and sp_depends lines above are already written when this
                            ' check runs, so a name clash leaves them followed by a warning and no
                            ' rename. The RenameObjectName call at the end of the branch records
                            ' cName, so a later row that collapses to the same name is caught
                            ' here. For example, "A B" and "AB " both become "AB", and the second
                            ' one only gets the warning.
                            If Db.FindObjectName(EDatabaseObject.StroeProcedure, cName) Then
                                sb.AppendPrintStatement(String.Format("There is already a {0} named '{2}', please rename '{1}' manually.", type, pName, cName))
                                Continue For
                            End If

                            ' The procedure is looked up by its current name in the cached
                            ' collection, so the row's name must match a loaded procedure.
                            Dim sp As SQLSchemaStoredProcedure = Db.StoredProcedures.Item(pName)
                            ' sp renaming has to be dropped then recreated
                            sb.Append(sp.Script(SQLScriptType.Drop))
                            ' The cached procedure takes cName only while its create script is
                            ' produced. It is then set back to pName, so the schema object keeps
                            ' its current name while the drop has already been scripted under the
                            ' old one.
                            sp.Name = cName
                            sb.Append(sp.Script(SQLScriptType.Create))
                            sp.Name = pName

                            ' add the new name into the object name collection
                            Db.RenameObjectName(EDatabaseObject.StroeProcedure, pName, cName)

                        Case "View"

                            sb.AppendPrintStatement("Renaming " & type & " [" & pName & "] to [" & cName & "]")
                            sb.Append("--EXEC sp_depends '" & pName & "'" & Environment.NewLine)

                            ' Views follow the same pattern as stored procedures: warn and skip on
                            ' a clash, otherwise drop, create under cName, restore the name and
                            ' record the rename.
                            If Db.FindObjectName(EDatabaseObject.View, cName) Then
                                ' there is already a view with that name, warn them & continue
                                sb.AppendPrintStatement(String.Format("There is already a {0} named '{2}', please rename '{1}' manually.", "View", pName, cName))
                                Continue For
                            End If

                            Dim v As SQLSchemaView = Db.Views.Item(pName)
                            ' Views renaming has to be dropped then recreated
                            sb.Append(v.Script(SQLScriptType.Drop))
                            ' The cached view takes cName only while its create script is
                            ' produced, then gets pName back.
                            v.Name = cName
                            sb.Append(v.Script(SQLScriptType.Create))
                            v.Name = pName

                            ' add the new name into the object name collection
                            Db.RenameObjectName(EDatabaseObject.View, pName, cName)

                        Case "Index"

                            ' An index rename needs its table. The table name is read from the row
                            ' column named after tblReportTable.TableName. sp_rename then gets
                            ' 'table.index' as the old name, the bare new name, and the row's type
                            ' "Index" as its object type argument.
                            Dim table As String = r(tblReportTable.TableName.ToString).ToString
                            sb.AppendPrintStatement(String.Format("Renaming {0} [{1}].[{2}] to [{1}].[{3}]", type, table, pName, cName))
                            sb.AppendLine(String.Format("--EXEC sp_depends '[{0}].[{1}]'", table, pName))
                            sb.AppendLine(String.Format("EXEC sp_rename '[{0}].[{1}]', '{2}', '{3}'", table.Replace("'", "''"), pName.Replace("'", "''"), cName.Replace("'", "''"), type))

                        Case "Table"

                            ' dont want to create anything to confuse the user
                            If Db.FindObjectName(EDatabaseObject.Table, cName) Then
                                ' there is already a table with that name, warn them & continue
                                sb.AppendPrintStatement(String.Format("There is already a {0} named '{2}', please rename '{1}' manually.", "Table", pName, cName))
                                Continue For
                            End If

                            sb.AppendPrintStatement("Renaming " & type & " [" & pName & "] to [" & cName & "]")
                            sb.Append("--EXEC sp_depends '" & pName & "'" & Environment.NewLine)
                            sb.Append("EXEC sp_rename '" & pName.Replace("'", "''") & "', '" & cName.Replace("'", "''") & "'" & Environment.NewLine)
                            ' Recording the new table name lets later table rows that collapse to
                            ' the same name be caught by the check above.
                            Db.RenameObjectName(EDatabaseObject.Table, pName, cName)

                        Case Else

                            ' All other types get a plain sp_rename with no clash check, and their
                            ' new names are not recorded.
                            sb.AppendPrintStatement("Renaming " & type & " [" & pName & "] to [" & cName & "]")
                            sb.Append("--EXEC sp_depends '" & pName & "'" & Environment.NewLine)
                            sb.Append("EXEC sp_rename '" & pName.Replace("'", "''") & "', '" & cName.Replace("'", "''") & "'" & Environment.NewLine)

                    End Select

                End If
            Next
            sb.AppendFooter()
        End If

        Return sb.ToString()

    End Function

    Public Overrides Function StartWizard(ByVal frmOwner As System.Windows.Forms.Form) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' The script can rename tables, stored procedures and views, so all three collections are
    ''' flagged as not current once it has run.
    ''' </summary>
    Public Overrides Sub ScriptHasBeenRun()

        Dim db As SQLSchemaDatabase

        db = SQLServerCurr.Databases.Current
        db.Tables.IsSchemaCurrent = False
        db.StoredProcedures.IsSchemaCurrent = False
        db.Views.IsSchemaCurrent = False

    End Sub

    ''' <summary>
    ''' Returns False if the database or any of its table, stored procedure or view collections is
    ''' flagged as not current, and True only when all four are current.
    ''' </summary>
    Public Overrides Function IsRefreshRequired() As Boolean

        Dim db As SQLSchemaDatabase
        db = SQLServerCurr.Databases.Current

        If Not db.IsSchemaCurrent OrElse Not db.Tables.IsSchemaCurrent _
           OrElse Not db.StoredProcedures.IsSchemaCurrent _
           OrElse Not db.Views.IsSchemaCurrent Then
            Return False
        End If

        Return True
    End Function

End Class
End Namespace
