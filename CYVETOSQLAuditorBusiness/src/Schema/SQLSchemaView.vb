Option Compare Text

Imports System.Text
Imports CYVETO.SQLAuditor.Common

Namespace Schema

    ''' <summary>
    ''' One view from the snapshot, filled by SQLSchemaViewList through the setters; LoadSchema
    ''' reads nothing, and scripting rewrites the stored script with the view's name and an owner.
    ''' </summary>
    Public Class SQLSchemaView
        Inherits SQLSchemaObjectBase

        Protected mstrName As String
        Protected mstrNameInSQLScript As String
        Protected mstrOwner As String
        Protected mdteCreateDate As Date
        ''' <summary>
        ''' IsVerified comes from the Verified column, and ViewProblem holds the text of the
        ''' ViewProblem column.
        ''' </summary>
        Protected mblnIsVerified As Boolean
        Protected mstrSQLScript As String
        Protected mstrViewProblem As String

        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)

            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = "schemaViews"

        End Sub

        Public Property Name() As String
            Get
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

        Public Property CreateDate() As Date
            Get
                CheckSchemaLoaded()
                Return (mdteCreateDate)
            End Get
            Set(ByVal Value As Date)
                mdteCreateDate = Value
            End Set
        End Property

        Public Property IsVerified() As Boolean
            Get
                CheckSchemaLoaded()
                Return (mblnIsVerified)
            End Get
            Set(ByVal Value As Boolean)
                mblnIsVerified = Value
            End Set
        End Property

        Public Property SQLScript() As String
            Get
                CheckSchemaLoaded()
                Return (mstrSQLScript)
            End Get
            Set(ByVal Value As String)
                ' Trimming and then adding one NewLine leaves exactly one trailing line break; a
                ' Nothing value would throw here.
                mstrSQLScript = Value.Trim & Environment.NewLine
            End Set
        End Property

        Public Property ViewProblem() As String
            Get
                CheckSchemaLoaded()
                Return (mstrViewProblem)
            End Get
            Set(ByVal Value As String)
                mstrViewProblem = Value
            End Set
        End Property

        ''' <summary>
        ''' Only marks the object as loaded and current so the getters pass their checks; the
        ''' Boolean result is always False.
        ''' </summary>
        Protected Overrides Function LoadSchema() As Boolean

            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True

            Return Nothing

        End Function

        ''' <summary>
        ''' No owner is passed here, so ReplaceObjectName receives only the stored script, the
        ''' embedded name and Name.
        ''' </summary>
        Protected Function UpdateSQLScript(ByVal pScriptType As SQLScriptType) As String
            Return (ReplaceObjectName(DatabaseObjectType.View, mstrSQLScript, NameInSQLScript, Name))
        End Function

        ''' <summary>
        ''' Unlike the overload above, this one passes strOwner on to ReplaceObjectName, so the
        ''' owner given to Script reaches the rewrite.
        ''' </summary>
        Protected Function UpdateSQLScript(ByVal pScriptType As SQLScriptType, ByVal strOwner As String, ByVal pDatabaseObjectType As DatabaseObjectType) As String
            Return (ReplaceObjectName(DatabaseObjectType.View, mstrSQLScript, NameInSQLScript, Name, strOwner))
        End Function


        Public Overrides Function Script(ByVal scriptType As SQLScriptType) As String

            Dim objViewScript As System.Text.StringBuilder

            CheckSchemaLoaded()

            ' When IsEmptyPrefixView is True, the result is a single T-SQL comment line and no
            ' script at all.
            If NamingConventions.IsEmptyPrefixView = True Then
                Return "-- You didn't enter any valid prefix for view, the script cannot be generated."
            End If

            objViewScript = New StringBuilder(50)

            Select Case scriptType
                Case SQLScriptType.Create
                    ' Create and Alter pass the view's own owner, so the two differ only in the
                    ' script type handed to UpdateSQLScript.
                    objViewScript.Append(UpdateSQLScript(SQLScriptType.Create, Me.mstrOwner, DatabaseObjectType.View))
                Case SQLScriptType.Alter
                    objViewScript.Append(UpdateSQLScript(SQLScriptType.Alter, Me.mstrOwner, DatabaseObjectType.View))
                Case SQLScriptType.Drop
                    ' Qualifies the drop with the owner, for example owner dbo and name vwOrders
                    ' give "DROP VIEW [dbo].[vwOrders]" between line breaks.
                    objViewScript.Append(String.Format("{0}DROP VIEW [{1}].[{2}]{0}", Environment.NewLine, Owner, Me.mstrName))
            End Select

            ' Two line breaks end every result, so scripts joined together stay apart; an unlisted
            ' scriptType yields only these.
            objViewScript.Append(Environment.NewLine & Environment.NewLine)

            Return objViewScript.ToString

        End Function


        ''' <summary>
        ''' Create and Alter use the supplied strOwner in place of the view's own owner.
        ''' </summary>
        Public Overloads Function Script(ByVal scriptType As SQLScriptType, ByVal strOwner As String) As String

            Dim objViewScript As System.Text.StringBuilder

            CheckSchemaLoaded()

            If NamingConventions.IsEmptyPrefixView = True Then
                Return "-- You didn't enter any valid prefix for view, the script cannot be generated."
            End If

            objViewScript = New StringBuilder(50)

            Select Case scriptType
                Case SQLScriptType.Create
                    objViewScript.Append(UpdateSQLScript(SQLScriptType.Create, strOwner, DatabaseObjectType.View))
                Case SQLScriptType.Alter
                    objViewScript.Append(UpdateSQLScript(SQLScriptType.Alter, strOwner, DatabaseObjectType.View))
                Case SQLScriptType.Drop
                    ' This drop qualifies the view with strOwner, so owner dbo and vwOrders give
                    ' "DROP VIEW [dbo].[vwOrders]".
                    objViewScript.Append(Environment.NewLine & "DROP VIEW [" & strOwner & "].[" & mstrName & "]" & Environment.NewLine)
            End Select

            objViewScript.Append(Environment.NewLine & Environment.NewLine)

            Return objViewScript.ToString

        End Function

    End Class

End Namespace
