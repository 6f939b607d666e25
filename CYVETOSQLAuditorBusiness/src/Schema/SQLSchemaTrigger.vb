Option Compare Text

Imports System.Text
Imports System.Text.RegularExpressions
Imports CYVETO.SQLAuditor.Common

Namespace Schema

    ''' <summary>
    ''' One trigger from the snapshot; SQLSchemaTriggerList sets every property through the setters,
    ''' and LoadSchema here reads nothing, so those setters are the only source of values.
    ''' </summary>
    Public Class SQLSchemaTrigger
        Inherits SQLSchemaObjectBase

        Protected mstrName As String
        ''' <summary>
        ''' Holds the trigger name as written inside the stored script text; UpdateSQLScript hands
        ''' it to ReplaceObjectName with Name as the replacement.
        ''' </summary>
        Protected mstrNameInSQLScript As String
        Protected mstrOwner As String

        ''' <summary>
        ''' These three fields are filled from the TriggerFor, TriggerForName and TriggerForOwner
        ''' columns of the snapshot row.
        ''' </summary>
        Protected mstrTriggerForObject As String
        Protected mstrTriggerForName As String
        Protected mstrTriggerForOwner As String
        ''' <summary>
        ''' Set from the Insert, Update and Delete columns; a null in any of those columns makes
        ''' Convert.ToBoolean throw while the list loads.
        ''' </summary>
        Protected mblnIsInsert As Boolean
        Protected mblnIsUpdate As Boolean
        Protected mblnIsDelete As Boolean
        Protected mstrType As String
        Protected mdteCreateDate As Date
        Protected mstrSQLScript As String

        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)

            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = "schemaTriggers"

        End Sub

        Public Property Name() As String
            Get
                ' Every getter calls CheckSchemaLoaded first, while setters do not, so the list
                ' can fill a new object without that check.
                CheckSchemaLoaded()
                Return (mstrName)
            End Get
            Set(ByVal Value As String)
                mstrName = Value
            End Set
        End Property

        Public Property NameInSQLScript() As String
            Get
                CheckSchemaLoaded()
                Return (mstrNameInSQLScript)
            End Get
            Set(ByVal Value As String)
                mstrNameInSQLScript = Value
            End Set
        End Property

        Public Property Owner() As String
            Get
                CheckSchemaLoaded()
                Return (mstrOwner)
            End Get
            Set(ByVal Value As String)
                mstrOwner = Value
            End Set
        End Property

        Public Property TriggerForOwner() As String
            Get
                CheckSchemaLoaded()
                Return (mstrTriggerForOwner)
            End Get
            Set(ByVal Value As String)
                mstrTriggerForOwner = Value
            End Set
        End Property

        Public Property TriggerForObject() As String
            Get
                CheckSchemaLoaded()
                Return (mstrTriggerForObject)
            End Get
            Set(ByVal Value As String)
                mstrTriggerForObject = Value
            End Set
        End Property

        Public Property TriggerForName() As String
            Get
                CheckSchemaLoaded()
                Return (mstrTriggerForName)
            End Get
            Set(ByVal Value As String)
                mstrTriggerForName = Value
            End Set
        End Property

        Public Property Type() As String
            Get
                CheckSchemaLoaded()
                Return (mstrType)
            End Get
            Set(ByVal Value As String)
                mstrType = Value
            End Set
        End Property

        Public Property IsInsert() As Boolean
            Get
                CheckSchemaLoaded()
                Return (mblnIsInsert)
            End Get
            Set(ByVal Value As Boolean)
                mblnIsInsert = Value
            End Set
        End Property

        Public Property IsUpdate() As Boolean
            Get
                CheckSchemaLoaded()
                Return (mblnIsUpdate)
            End Get
            Set(ByVal Value As Boolean)
                mblnIsUpdate = Value
            End Set
        End Property

        Public Property IsDelete() As Boolean
            Get
                CheckSchemaLoaded()
                Return (mblnIsDelete)
            End Get
            Set(ByVal Value As Boolean)
                mblnIsDelete = Value
            End Set
        End Property

        Public Property CreateDate() As Date
            Get
                CheckSchemaLoaded()
                Return (mdteCreateDate)
            End Get
            Set(ByVal Value As Date)
                mdteCreateDate = Value
            End Set
        End Property

        Public Property SQLScript() As String
            Get
                CheckSchemaLoaded()
                Return (mstrSQLScript)
            End Get
            Set(ByVal Value As String)
                ' Trimming and then adding one NewLine leaves exactly one trailing line break
                ' whatever whitespace was stored, for example "  CREATE TRIGGER t AS ...\r\n\r\n"
                ' becomes "CREATE TRIGGER t AS ...\r\n"; a Nothing value would throw here, but the
                ' list passes Convert.ToString output, which is empty for DBNull.
                mstrSQLScript = Value.Trim & Environment.NewLine
            End Set
        End Property

        ''' <summary>
        ''' Only marks the object as loaded and current so the getters' checks are satisfied; Return
        ''' Nothing gives False.
        ''' </summary>
        Protected Overrides Function LoadSchema() As Boolean

            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True

            Return Nothing

        End Function

        ''' <summary>
        ''' The result depends only on mstrSQLScript, NameInSQLScript and Name: ReplaceObjectName
        ''' replaces the embedded name with Name, and pScriptType has no effect on the text.
        ''' </summary>
        Protected Function UpdateSQLScript(ByVal pScriptType As SQLScriptType) As String
            Return (ReplaceObjectName(DatabaseObjectType.Trigger, mstrSQLScript, NameInSQLScript, Name))
        End Function

        ''' <summary>
        ''' Passes the same four values to ReplaceObjectName as the overload above, then rewrites
        ''' the trigger header with CREATE or ALTER and the owner-qualified name.
        ''' </summary>
        Protected Function UpdateSQLScript(ByVal pScriptType As SQLScriptType, ByVal strOwner As String, ByVal pDatabaseObjectType As DatabaseObjectType) As String
            Dim strKeyword As String = "CREATE"
            If pScriptType = SQLScriptType.Alter Then strKeyword = "ALTER"
            Return (SetTriggerHeader(ReplaceObjectName(DatabaseObjectType.Trigger, mstrSQLScript, NameInSQLScript, Name), strKeyword, strOwner))
        End Function

        Private Function SetTriggerHeader(ByVal strSQL As String, ByVal strKeyword As String, ByVal strOwner As String) As String
            Dim strTarget As String = "[" & Name & "]"
            If strOwner <> "" Then strTarget = "[" & strOwner & "]." & strTarget
            Dim objHeader As New Regex("\bCREATE\s+TRIGGER\s+(?:(?:\[[^\]]+\]|\w+)\s*\.\s*)?(?:\[[^\]]+\]|\w+)", RegexOptions.IgnoreCase)
            Return objHeader.Replace(strSQL, (strKeyword & " TRIGGER " & strTarget).Replace("$", "$$"), 1)
        End Function

        ''' <summary>
        ''' Builds create, alter or drop text from the stored script; when IsEmptyPrefixTrigger is
        ''' True, the result is a single T-SQL comment line and nothing else.
        ''' </summary>
        Public Overrides Function Script(ByVal scriptType As SQLScriptType) As String

            Dim objTriggerScript As System.Text.StringBuilder

            CheckSchemaLoaded()

            If NamingConventions.IsEmptyPrefixTrigger = True Then
                Return "-- You didn't enter any valid prefix for trigger, the script cannot be generated."
            End If

            ' Fifty is only the starting capacity; the StringBuilder grows to fit the whole
            ' script.
            objTriggerScript = New StringBuilder(50)

            Select Case scriptType
                ' Create and Alter make the same UpdateSQLScript call apart from the script type,
                ' which selects the CREATE or ALTER keyword of the trigger header.
                Case SQLScriptType.Create
                    objTriggerScript.Append(UpdateSQLScript(SQLScriptType.Create, Me.mstrOwner, DatabaseObjectType.Trigger))
                Case SQLScriptType.Alter
                    objTriggerScript.Append(UpdateSQLScript(SQLScriptType.Alter, Me.mstrOwner, DatabaseObjectType.Trigger))
                Case SQLScriptType.Drop
                    ' Drop qualifies the name with the owner; trigger trgAudit of dbo gives a line
                    ' break, "DROP TRIGGER [dbo].[trgAudit]" and another line break.
                    objTriggerScript.Append(Environment.NewLine & "DROP TRIGGER [" & mstrOwner & "].[" & mstrName & "]" & Environment.NewLine)
            End Select

            ' Two line breaks are appended for every script type, so scripts joined one after
            ' another stay apart; a scriptType outside the three cases yields only these two line
            ' breaks.
            objTriggerScript.Append(Environment.NewLine & Environment.NewLine)

            Return objTriggerScript.ToString

        End Function

        ''' <summary>
        ''' Same steps as the overload above with strOwner passed in place of mstrOwner;
        ''' UpdateSQLScript and Drop qualify the trigger name with that owner.
        ''' </summary>
        Public Overloads Function Script(ByVal scriptType As SQLScriptType, ByVal strOwner As String) As String

            Dim objTriggerScript As System.Text.StringBuilder

            CheckSchemaLoaded()

            If NamingConventions.IsEmptyPrefixTrigger = True Then
                Return "-- You didn't enter any valid prefix for trigger, the script cannot be generated."
            End If

            objTriggerScript = New StringBuilder(50)

            Select Case scriptType
                Case SQLScriptType.Create
                    objTriggerScript.Append(UpdateSQLScript(SQLScriptType.Create, strOwner, DatabaseObjectType.Trigger))
                Case SQLScriptType.Alter
                    objTriggerScript.Append(UpdateSQLScript(SQLScriptType.Alter, strOwner, DatabaseObjectType.Trigger))
                Case SQLScriptType.Drop
                    objTriggerScript.Append(Environment.NewLine & "DROP TRIGGER [" & strOwner & "].[" & mstrName & "]" & Environment.NewLine)
            End Select

            objTriggerScript.Append(Environment.NewLine & Environment.NewLine)

            Return objTriggerScript.ToString

        End Function

    End Class

End Namespace
