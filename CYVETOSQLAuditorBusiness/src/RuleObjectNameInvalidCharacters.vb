Option Compare Text
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Schema
Imports CYVETO.SQLAuditor.Business.Rules

Partial Public Class RuleObjectNameInvalidCharacters
    Inherits SQLAuditorRuleBase

    ''' <summary>
    ''' summaryFormat receives the found invalid characters as {0} on every report row. linkString
    ''' separates the type names in the saved object selection, which LoadRuleOptions later matches
    ''' by substring.
    ''' </summary>
    Public Sub New()
        summaryFormat = "Invilid character(s) ""{0}"" in the object name"
        linkString = ","
    End Sub

#Region " Others implement "

    ''' <summary>
    ''' Casts the base class's option object. LoadRuleOptions is what assigns it in this class, so
    ''' the option-reading members below rely on that call having run.
    ''' </summary>
    Public ReadOnly Property MyRuleOption() As RuleObjectInvalidCharactersOption
        Get
            Return CType(Me.m_ruleOption, RuleObjectInvalidCharactersOption)
        End Get
    End Property

    Public Overrides ReadOnly Property CanGenerateScript() As Boolean
        Get
            ' LoadRuleOptions always sets IsGenerateScript to True, so after a load this reports
            ' True.
            Return MyRuleOption.IsGenerateScript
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

#End Region

#Region " Get the invalid character which contains in object names "

    ''' <summary>
    ''' Collects every offending character in order, duplicates included. Under alphanumeric-only
    ''' mode "Order Details#2" gives " #" and "a-b-c" gives "--". An empty or clean name returns an
    ''' empty string, which callers treat as no finding. Char.IsLetterOrDigit accepts any Unicode
    ''' letter or digit, so "Café" passes. In the other mode only characters listed in
    ''' InvalidCharacterString are flagged.
    ''' </summary>
    Private Function FindInvalidCharacter(ByVal objectName As String) As String

        Dim i As Integer
        Dim result As String = String.Empty

        ' Find invalid character(s)
        For i = 0 To objectName.Length - 1
            If MyRuleOption.IsOnlyAlphanumericValid Then
                If Not (Char.IsLetterOrDigit(objectName.Chars(i)) OrElse (objectName.Chars(i) = "_"c)) Then
                    result &= objectName.Chars(i)
                End If
            Else
                ' String.IndexOf(Char) is an ordinal match, so the configured list is
                ' case-sensitive despite Option Compare Text.
                If MyRuleOption.InvalidCharacterString.IndexOf(objectName.Chars(i)) >= 0 Then
                    result &= objectName.Chars(i)
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Strips each character of the invalid string everywhere it occurs, so repeated characters
    ''' only cost an extra pass that changes nothing. With "Order Details#2" and " #" the result is
    ''' "OrderDetails2". A name made only of invalid characters becomes an empty string.
    ''' </summary>
    Private Function RemoveInvalidCharacter(ByVal name As String, ByVal invalid As String) As String
        Dim c As Char
        For Each c In invalid
            name = name.Replace(CStr(c), String.Empty)
        Next

        Return name
    End Function

#End Region

#Region " Create script to rename object "

    ''' <summary>
    ''' Every entry gets a comment and a PRINT naming the object type and old name. generateScript
    ''' chooses between real rename statements and a PRINT asking for a manual rename because the
    ''' cleaned name is already taken.
    ''' </summary>
    Private Sub MakeScript(ByRef script As SQLScript, ByVal enumObject As EDatabaseObject, _
                            ByVal oldName As String, ByVal newName As String, _
                            Optional ByVal generateScript As Boolean = True)

        script.AppendComment(String.Format("{0}: [{1}]", (enumObject).ToString, oldName))

        script.AppendPrintStatement(String.Format("Renaming {0} [{1}] to [{2}]", _
            (enumObject).ToString, oldName, newName))

        If generateScript Then
            ' The sp_depends call is written commented out, so running the script does not execute
            ' it, but it shows how to list the object's dependents before renaming.
            script.AppendLine(String.Format("--EXEC sp_depends '{0}'", oldName))
            script.AppendLine(String.Format("EXEC sp_rename '{0}', '{1}'", oldName.Replace("'", "''"), _
                                       newName.Replace("'", "''")))
        Else
            script.AppendPrintStatement(String.Format("There is already a {0} named [{1}], " & _
                         "please rename [{2}] manually.", (enumObject).ToString, newName, oldName))
        End If
    End Sub

#End Region

#Region " Implements of methods, needed for the inherited base abstract class "

    ''' <summary>
    ''' Walks each object type enabled in the options and adds one report row per offending name,
    ''' with the found characters in the summary. Tables and stored procedures pass their ID to
    ''' InsertReportRow, while columns, views and triggers pass 0.
    ''' </summary>
    Public Overrides Function ReportGenerate() As ReportGenerateResult
        Dim dbCYVETO As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current

        Dim invalid As String

#Region " Check table names "

        If MyRuleOption.IsTableSelected Then
            For Each tbl As SQLSchemaTable In dbCYVETO.Tables
                invalid = Me.FindInvalidCharacter(tbl.Name)

                ' Option Compare Text makes this a text comparison; an empty result means the name
                ' is clean.
                If invalid <> String.Empty Then
                    Me.InsertReportRow(tbl.ID, _
                                       String.Format("{0} - {1}", (EDatabaseObject.Table).ToString, tbl.Name), _
                                       String.Format(summaryFormat, invalid))
                End If
            Next

        End If

#End Region

#Region " Check column names "

        If MyRuleOption.IsColumnSelected Then
            For Each tbl As SQLSchemaTable In dbCYVETO.Tables
                For Each col As SQLSchemaColumn In tbl.Columns
                    invalid = Me.FindInvalidCharacter(col.Name)

                    If invalid <> String.Empty Then
                        ' Column rows point to the configured management application because
                        ' ScriptGenerate writes no rename statement for columns.
                        Me.InsertReportRow(0, _
                                            String.Format("Column - [{0}].[{1}]", tbl.Name, col.Name), _
                                            String.Format(summaryFormat, invalid) & _
                                            String.Format(", please rename it in {0}", Common.Configuration.SQLServerManagementApplicationName))
                    End If
                Next
            Next
        End If

#End Region

#Region " Check view names "

        If MyRuleOption.IsViewSelected Then
            For Each objView As SQLSchemaView In dbCYVETO.Views
                invalid = FindInvalidCharacter(objView.Name)

                If invalid <> String.Empty Then
                    InsertReportRow(0, String.Format("{0} - {1}", (EDatabaseObject.View).ToString, objView.Name), _
                                               String.Format(Me.summaryFormat, invalid))

                End If
            Next
        End If
#End Region

#Region " Check trigger names "

        If MyRuleOption.IsTriggerSelected Then
            For Each objTrigger As SQLSchemaTrigger In dbCYVETO.Triggers
                invalid = Me.FindInvalidCharacter(objTrigger.Name)

                If invalid <> String.Empty Then
                    ' Trigger rows also name the object the trigger belongs to, taken from
                    ' TriggerForObject.
                    Me.InsertReportRow(0, String.Format("{0} - {1} for {2}", (EDatabaseObject.Trigger).ToString, objTrigger.Name, objTrigger.TriggerForObject), _
                                       String.Format(Me.summaryFormat, invalid))
                End If
            Next
        End If

#End Region

#Region " Check store procedure names "

        If MyRuleOption.IsSPSelected Then
            For Each objSP As SQLSchemaStoredProcedure In dbCYVETO.StoredProcedures
                invalid = Me.FindInvalidCharacter(objSP.Name)

                If invalid <> String.Empty Then
                    Me.InsertReportRow(objSP.ID, String.Format("{0} - {1}", (EDatabaseObject.StroeProcedure).ToString, objSP.Name), _
                                       String.Format(Me.summaryFormat, invalid))
                End If
            Next
        End If

#End Region

    End Function

    ''' <summary>
    ''' Re-runs FindInvalidCharacter on the current schema rather than reusing report rows. For
    ''' tables, views and stored procedures the cleaned name is first checked against the database's
    ''' name registry. On a clash only a manual-rename message is written; otherwise the rename is
    ''' scripted and the registry swaps the old name for the new one. For example, "Cust-1" and
    ''' "Cust 1" both clean to "Cust1", so the first is renamed and the second gets the manual
    ''' message. The registry changes stay on the shared current database object.
    ''' </summary>
    Public Overrides Function ScriptGenerate() As String

        Dim script As SQLScript = Me.GetSQLScirptBuilder
        ' ScriptActionDescription is set by SaveRuleOptions, so the header text reflects the last
        ' save.
        script.AppendHeader(RuleTitle, ScriptActionDescription, Nothing, True)

        Dim dbCYVETO As SQLSchemaDatabase = basCYVETOGeneral.SQLServerCurr.Databases.Current
        Dim invalid As String
        Dim newName As String

#Region " Rename tables "

        If MyRuleOption.IsTableSelected Then
            For Each objTable As SQLSchemaTable In dbCYVETO.Tables
                invalid = Me.FindInvalidCharacter(objTable.Name)

                If invalid <> String.Empty Then

                    newName = Me.RemoveInvalidCharacter(objTable.Name, invalid)
                    If dbCYVETO.FindObjectName(EDatabaseObject.Table, newName) Then
                        Me.MakeScript(script, EDatabaseObject.Table, objTable.Name, newName, False)
                    Else
                        Me.MakeScript(script, EDatabaseObject.Table, objTable.Name, newName)
                        dbCYVETO.AddObjectName(EDatabaseObject.Table, newName)
                        dbCYVETO.RemoveObjectName(EDatabaseObject.Table, objTable.Name)
                    End If
                End If
            Next
        End If

#End Region

#Region " Rename columns "

        ' Columns only get PRINT reminders; no rename statement is produced for them.
        If MyRuleOption.IsColumnSelected Then
            For Each tbl As SQLSchemaTable In dbCYVETO.Tables
                For Each col As SQLSchemaColumn In tbl.Columns
                    invalid = Me.FindInvalidCharacter(col.Name)

                    If invalid <> String.Empty Then
                        script.AppendPrintStatement(String.Format("Rename [{0}][{1}] in Enterprise management.", tbl.Name, col.Name))
                    End If
                Next
            Next
        End If

#End Region

#Region " Rename views "

        If MyRuleOption.IsViewSelected Then
            For Each objView As SQLSchemaView In dbCYVETO.Views
                invalid = FindInvalidCharacter(objView.Name)

                If invalid <> String.Empty Then
                    newName = RemoveInvalidCharacter(objView.Name, invalid)
                    If dbCYVETO.FindObjectName(EDatabaseObject.View, newName) Then
                        MakeScript(script, EDatabaseObject.View, objView.Name, newName, False)
                    Else
                        ' Views are dropped and recreated instead of renamed. The drop script is
                        ' taken while Name still holds the old name. NameInSQLScript then keeps
                        ' the old name and Name is switched before the create script, so these
                        ' steps must stay in this order. The old name kept in NameInSQLScript is
                        ' also what is removed from the registry.
                        script.Append(objView.Script(SQLScriptType.Drop))
                        objView.NameInSQLScript = objView.Name
                        objView.Name = newName
                        script.Append(objView.Script(SQLScriptType.Create))
                        dbCYVETO.AddObjectName(EDatabaseObject.View, newName)
                        dbCYVETO.RemoveObjectName(EDatabaseObject.View, objView.NameInSQLScript)
                    End If

                End If
            Next
        End If

#End Region

#Region " Rename trigger "

        If MyRuleOption.IsTriggerSelected Then
            For Each objTrigger As SQLSchemaTrigger In dbCYVETO.Triggers
                invalid = Me.FindInvalidCharacter(objTrigger.Name)

                If invalid <> String.Empty Then
                    newName = Me.RemoveInvalidCharacter(objTrigger.Name, invalid)
                    ' Triggers skip the registry check, so every flagged trigger gets an sp_rename
                    ' even if the cleaned name already exists.
                    Me.MakeScript(script, EDatabaseObject.Trigger, objTrigger.Name, newName)
                End If
            Next
        End If

#End Region

#Region " Rename sp "

        If MyRuleOption.IsSPSelected Then
            For Each objSP As SQLSchemaStoredProcedure In dbCYVETO.StoredProcedures
                invalid = Me.FindInvalidCharacter(objSP.Name)

                If invalid <> String.Empty Then
                    newName = Me.RemoveInvalidCharacter(objSP.Name, invalid)
                    If dbCYVETO.FindObjectName(EDatabaseObject.StroeProcedure, newName) Then
                        Me.MakeScript(script, EDatabaseObject.StroeProcedure, _
                                        objSP.Name, newName, False)
                    Else
                        Me.MakeScript(script, EDatabaseObject.StroeProcedure, _
                                        objSP.Name, newName)
                        dbCYVETO.AddObjectName(EDatabaseObject.StroeProcedure, newName)
                        dbCYVETO.RemoveObjectName(EDatabaseObject.StroeProcedure, objSP.Name)
                    End If

                End If
            Next
        End If

#End Region

        script.AppendFooter()
        Return script.ToString
    End Function

    ''' <summary>
    ''' Replaces the option object on each call and fills it from saved settings. The defaults are
    ''' alphanumeric-only mode, DefaultInvalidCharacters and all five object types.
    ''' </summary>
    Public Overrides Function LoadRuleOptions() As Boolean
        m_ruleOption = New RuleObjectInvalidCharactersOption
        MyRuleOption.EnumRuleID = ERuleID.RuleObjectNameInvalidCharacters

        ' Load options from setting/registry
        MyRuleOption.IsOnlyAlphanumericValid = CBool(RuleOptionsManager.GetRuleOptionString(Me.MyRuleOption.EnumRuleID, _
                                    EOptionField.IsOnlyAphlanumericOnly, CStr(True)))

        MyRuleOption.InvalidCharacterString = RuleOptionsManager.GetRuleOptionString(Me.MyRuleOption.EnumRuleID, _
                                    EOptionField.InvalidCharacterString, Me.DefaultInvalidCharacters)

        ' The saved selection is lowered and matched by substring, so "Table,View," becomes
        ' "table,view," and enables only tables and views. An empty or missing value enables every
        ' type.
        Dim objectSelected As String
        objectSelected = RuleOptionsManager.GetRuleOptionString(Me.MyRuleOption.EnumRuleID, _
                                    EOptionField.ObjectSelected, String.Empty).ToLower

        If objectSelected = String.Empty Then
            MyRuleOption.IsTableSelected = True
            MyRuleOption.IsViewSelected = True
            MyRuleOption.IsTriggerSelected = True
            MyRuleOption.IsSPSelected = True
            MyRuleOption.IsColumnSelected = True
        Else
            MyRuleOption.IsTableSelected = (objectSelected.IndexOf(EOptionField_ObjectSelected.Table.ToString.ToLower) >= 0)
            MyRuleOption.IsViewSelected = (objectSelected.IndexOf(EOptionField_ObjectSelected.View.ToString.ToLower) >= 0)
            MyRuleOption.IsTriggerSelected = (objectSelected.IndexOf(EOptionField_ObjectSelected.Trigger.ToString.ToLower) >= 0)
            MyRuleOption.IsSPSelected = (objectSelected.IndexOf(EOptionField_ObjectSelected.StoreProcedure.ToString.ToLower) >= 0)
            MyRuleOption.IsColumnSelected = (objectSelected.IndexOf(EOptionField_ObjectSelected.Column.ToString.ToLower) >= 0)
        End If

        ' Script generation is switched on unconditionally; no saved setting controls it.
        MyRuleOption.IsGenerateScript = True
        Return True
    End Function

    ''' <summary>
    ''' Persists the options and refreshes ScriptActionDescription, which ScriptGenerate puts in the
    ''' script header. Returns False without saving when no options have been loaded.
    ''' </summary>
    Public Overrides Function SaveRuleOptions() As Boolean
        If Not m_ruleOption Is Nothing Then
            RuleOptionsManager.SetRuleOptionValue(Me.MyRuleOption.EnumRuleID, _
                                EOptionField.InvalidCharacterString, Me.MyRuleOption.InvalidCharacterString.ToString)
            RuleOptionsManager.SetRuleOptionValue(Me.MyRuleOption.EnumRuleID, _
                                EOptionField.IsOnlyAphlanumericOnly, Me.MyRuleOption.IsOnlyAlphanumericValid)

            ' Type names are joined with linkString, with Column last and no trailing separator,
            ' so all five give "Table,View,Trigger,StoreProcedure,Column". Selecting nothing saves
            ' an empty string, which LoadRuleOptions reads back as all types.
            Dim objectSelected As String = String.Empty
            If MyRuleOption.IsTableSelected Then objectSelected = String.Concat(objectSelected, EOptionField_ObjectSelected.Table.ToString, linkString)
            If MyRuleOption.IsViewSelected Then objectSelected = String.Concat(objectSelected, EOptionField_ObjectSelected.View.ToString, linkString)
            If MyRuleOption.IsTriggerSelected Then objectSelected = String.Concat(objectSelected, EOptionField_ObjectSelected.Trigger.ToString, linkString)
            If MyRuleOption.IsSPSelected Then objectSelected = String.Concat(objectSelected, EOptionField_ObjectSelected.StoreProcedure.ToString, linkString)
            If MyRuleOption.IsColumnSelected Then objectSelected = String.Concat(objectSelected, EOptionField_ObjectSelected.Column.ToString)
            RuleOptionsManager.SetRuleOptionValue(Me.MyRuleOption.EnumRuleID, EOptionField.ObjectSelected, objectSelected)


            ' The description shows "Alphanumeric only" or the configured character list, matching
            ' the mode FindInvalidCharacter uses.
            Me.ScriptActionDescription = String.Format("Run this script to remove invalid characters ({0}) from object identifiers", IIf(Me.MyRuleOption.IsOnlyAlphanumericValid, "Alphanumeric only", MyRuleOption.InvalidCharacterString))

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Restores the defaults and saves them straight away; IsGenerateScript is not touched.
    ''' </summary>
    Public Overrides Sub ResetRuleOptions()
        Me.MyRuleOption.IsOnlyAlphanumericValid = True
        MyRuleOption.InvalidCharacterString = Me.DefaultInvalidCharacters
        MyRuleOption.IsSPSelected = True
        MyRuleOption.IsTableSelected = True
        MyRuleOption.IsColumnSelected = True
        MyRuleOption.IsViewSelected = True
        MyRuleOption.IsTriggerSelected = True
        Me.SaveRuleOptions()
    End Sub

#End Region
End Class
