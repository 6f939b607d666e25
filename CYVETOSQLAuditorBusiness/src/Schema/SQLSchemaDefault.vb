Option Compare Text

Imports System.Text
Imports CYVETO.SQLAuditor.Common
Imports CYVETO.SQLAuditor.Business.Common

Namespace Schema
    ''' <summary>
    ''' Schema information for single SQL Server Default.
    ''' </summary>
    Public Class SQLSchemaDefault
        Inherits SQLSchemaObjectBase

#Region " Private Member Variables / Field / Property Bags "

        ''' <summary>
        ''' New defaults start as database-level. SQLSchemaDefaultList overwrites this through Type
        ''' for every row it reads.
        ''' </summary>
        Protected mDefaultType As SQLSchemaDefaultType = _
        SQLSchemaDefaultType.Database

        Protected mdteCreateDate As DateTime
        Protected mstrOwner As String
        Protected mstrTableName As String
        Protected mstrColumnName As String
        Protected mstrName As String
        ''' <summary>
        ''' Complete script text from the repository. It can only be set, and only
        ''' ScriptDefaultForDatabase reads it.
        ''' </summary>
        Protected mstrSQLScript As String
        Protected mstrText As String

#End Region

#Region " Constructors "
        ''' <summary>
        ''' Schema information for single SQL Server Database Default.
        ''' </summary>
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)

            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString

        End Sub
#End Region

#Region " Public Properties "

        Public Property CreateDate() As DateTime
            Get
                CheckSchemaLoaded()

                Return mdteCreateDate

            End Get
            Set(ByVal Value As DateTime)

                mdteCreateDate = Value

            End Set
        End Property

        Public Property Name() As String
            Get
                CheckSchemaLoaded()
                Return mstrName
            End Get
            Set(ByVal Value As String)
                mstrName = Value
            End Set
        End Property

        Public Property Owner() As String
            Get
                CheckSchemaLoaded()
                Return mstrOwner
            End Get
            Set(ByVal Value As String)
                mstrOwner = Value
            End Set
        End Property

        ''' <summary>
        ''' Getter need to be implemented in child.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public WriteOnly Property SQLScript() As String
            Set(ByVal Value As String)
                mstrSQLScript = Value
            End Set
        End Property

        Public Property Text() As String
            Get
                CheckSchemaLoaded()
                Return mstrText
            End Get
            Set(ByVal Value As String)
                mstrText = Value
            End Set
        End Property

        Public Property TableName() As String
            Get
                CheckSchemaLoaded()
                Return mstrTableName
            End Get
            Set(ByVal Value As String)
                mstrTableName = Value
            End Set
        End Property

        Public Property ColumnName() As String
            Get
                CheckSchemaLoaded()
                Return mstrColumnName
            End Get
            Set(ByVal Value As String)
                mstrColumnName = Value
            End Set
        End Property

        ''' <summary>
        ''' Type chooses the branch taken by Script: Database, Column or Undefined.
        ''' </summary>
        Public Property Type() As SQLSchemaDefaultType
            Get
                CheckSchemaLoaded()
                Return mDefaultType
            End Get
            Set(ByVal Value As SQLSchemaDefaultType)
                mDefaultType = Value
            End Set
        End Property

#End Region

#Region " Public Events"
#End Region

#Region " Public Methods/Sub/Functions "

        ''' <summary>
        ''' No schema load require.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Protected Overrides Function LoadSchema() As Boolean

            With Me

                ' Nothing is read from the repository for a single default. Every field is filled
                ' through the setters by SQLSchemaDefaultList, so the flags are simply set.
                mbolIsSchemaLoaded = True
                mbolIsSchemaCurrent = True

            End With

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Scripting function for Default Value - Column type.
        ''' </summary>
        ''' <param name="scriptType">The type of SCRIPT to retrieve.</param>
        ''' <remarks>
        ''' </remarks>
        ''' --------------------------------------------------------------------------------
        Protected Function ScriptDefaultForColumn(ByVal scriptType As SQLScriptType) _
        As String

            ' 50 is only the starting capacity; the builder grows as text is appended.
            Dim strBuilder As New StringBuilder(50)

            ' Owner and table names are placed inside brackets as stored, with no further change.
            strBuilder.Append("ALTER TABLE [" & _
            mstrOwner & "].[" & mstrTableName & "] ")

            Select Case scriptType

                ' Update produces the same ADD text as Create. For example, owner dbo, table
                ' Orders, name DF_Qty, text (0) and column Qty give "ALTER TABLE [dbo].[Orders]
                ' ADD CONSTRAINT", a line break and tab, then "[DF_Qty] DEFAULT (0) FOR [Qty]" and
                ' two line breaks.
                Case SQLScriptType.Create, SQLScriptType.Update

                    strBuilder.Append( _
                    "ADD" & " CONSTRAINT" & Environment.NewLine & "" & vbTab & "[" & _
                    mstrName & "] DEFAULT " & mstrText & " FOR [" & mstrColumnName & _
                    "]" & Environment.NewLine)

                Case SQLScriptType.Drop

                    ' Drop puts "DROP CONSTRAINT [DF_Qty]" on its own tab-indented line after the
                    ' ALTER TABLE header.
                    strBuilder.Append(Environment.NewLine & vbTab & "DROP CONSTRAINT" & _
                    " [" & mstrName & "]")

            End Select

            ' Every column script ends with a line break, so several scripts can be appended one
            ' after another.
            strBuilder.Append(Environment.NewLine)

            Return strBuilder.ToString()

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Scripting function for Default Value - Database type.
        ''' </summary>
        ''' <param name="scriptType">The type of SCRIPT to retrieve.</param>
        ''' <remarks>
        ''' </remarks>
        ''' --------------------------------------------------------------------------------
        Protected Function ScriptDefaultForDatabase(ByVal scriptType As SQLScriptType) _
        As String

            Dim strBuilder As New StringBuilder(50)

            Select Case scriptType

                Case SQLScriptType.Create, SQLScriptType.Update

                    ' Create and Update return the stored repository script unchanged, followed by
                    ' a line break.
                    strBuilder.Append(mstrSQLScript)

                Case SQLScriptType.Drop

                    ' Drop needs only the name. For example, DF_Zero yields "DROP DEFAULT
                    ' [DF_Zero]" followed by two line breaks.
                    strBuilder.Append( _
                    "DROP DEFAULT [" & mstrName & "]" & Environment.NewLine)

            End Select

            strBuilder.Append(Environment.NewLine)

            Return strBuilder.ToString()

        End Function

        Public Overrides Function Script(ByVal scriptType As SQLScriptType) As String

            CheckSchemaLoaded()
            ' The type set by the loader decides which builder runs. None yields a SQL
            ' comment line instead of a statement.
            Select Case mDefaultType
                Case SQLSchemaDefaultType.Database
                    Return ScriptDefaultForDatabase(scriptType)

                Case SQLSchemaDefaultType.Column
                    Return ScriptDefaultForColumn(scriptType)

                Case SQLSchemaDefaultType.None
                    Return "-- Invalid Default Type"
            End Select
        End Function


#End Region

    End Class
End Namespace
