Option Compare Text

Imports System.Text

Namespace Schema

    ''' <summary>
    ''' One stored procedure as filled in by SQLSchemaStoredProcedureList. It keeps both the stored
    ''' name and the name found in the script text, and Script rewrites the script from one name to
    ''' the other.
    ''' </summary>
    Public Class SQLSchemaStoredProcedure
        Inherits SQLSchemaObjectBase

        '//
        '// Constructor
        '//
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = "schemaStoredProcedures"
        End Sub

        '//
        '// Data Members
        '//
        Protected mintID As Integer
        Protected mstrName As String
        ''' <summary>
        ''' Name as it appears in the script text, which can differ from mstrName; UpdateSQLScript
        ''' swaps it for mstrName.
        ''' </summary>
        Protected mstrNameInSQLScript As String
        Protected mstrOwner As String
        Protected mdteCreateDate As DateTime
        Protected mblnIsStartUp As Boolean
        Protected mblnIsEncrypted As Boolean
        ''' <summary>
        ''' Trimmed script text that ends in exactly one newline, as set by the SQLScript setter.
        ''' </summary>
        Protected mstrSQLScript As String


        '//
        '// Properties
        '//
        Public Property ID() As Integer
            Get
                CheckSchemaLoaded()
                Return mintID
            End Get
            Set(ByVal Value As Integer)
                mintID = Value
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
        Public Property NameInSQLScript() As String

            'Returns the 'Name' as it appears in the SQL Script

            Get
                CheckSchemaLoaded()
                Return mstrNameInSQLScript
            End Get

            Set(ByVal Value As String)

                mstrNameInSQLScript = Value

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
        Public Property CreateDate() As DateTime
            Get
                CheckSchemaLoaded()
                Return mdteCreateDate
            End Get
            Set(ByVal Value As DateTime)
                mdteCreateDate = Value
            End Set
        End Property
        Public Property IsEncrypted() As Boolean
            Get
                CheckSchemaLoaded()
                Return mblnIsEncrypted
            End Get
            Set(ByVal Value As Boolean)
                mblnIsEncrypted = Value
            End Set
        End Property
        Public Property IsStartUp() As Boolean
            Get
                CheckSchemaLoaded()
                Return mblnIsStartUp
            End Get
            Set(ByVal Value As Boolean)
                mblnIsStartUp = Value
            End Set
        End Property
        Public Property SQLScript() As String

            Get
                ' Unlike SQLSchemaRule, this script can also be read back through the getter.
                CheckSchemaLoaded()

                Return mstrSQLScript

            End Get

            Set(ByVal Value As String)

                ' Ensure string is trimmed and end with new line to avoid GO statement placed at end of line
                mstrSQLScript = Value.Trim() & Environment.NewLine

            End Set
        End Property

        '//
        '// Methods
        '//

        Protected Overrides Function LoadSchema() As Boolean

            ' Nothing is read here because the list sets every field; loading only marks the
            ' object loaded and current.
            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True

        End Function

        Protected Function UpdateSQLScript(ByVal pScriptType As SQLScriptType, ByVal strOwner As String, ByVal pDatabaseObjectType As DatabaseObjectType) As String
            ' Returns the stored script passed through ReplaceObjectName as a procedure, with the
            ' name found in the script and the stored name. Reading NameInSQLScript goes through
            ' CheckSchemaLoaded.
            Return ReplaceObjectName(DatabaseObjectType.Proc, mstrSQLScript, NameInSQLScript, mstrName)
        End Function

        Protected Function UpdateSQLScript(ByVal pScriptType As SQLScriptType) As String

            '1) SQL Auditor should ignore database name 2) SQL Auditor should ignore dbo & Prefix for stored procedures and tables 

            Return ReplaceObjectName(DatabaseObjectType.Proc, mstrSQLScript, NameInSQLScript, mstrName)

        End Function

        Public Overloads Function Script(ByVal scriptType As SQLScriptType) As String
            CheckSchemaLoaded()
            If NamingConventions.IsEmptyPrefixStoredProcedure Then
                Return "-- You didn't enter any valid prefix for store procedure, the script cannot be generated."
            End If

            Dim strSQL As New StringBuilder(50)
            Select Case scriptType
                Case SQLScriptType.Create
                    ' Create and Alter take the same path through UpdateSQLScript and differ only
                    ' in the type they pass along.
                    strSQL.Append(UpdateSQLScript(SQLScriptType.Create, mstrOwner, DatabaseObjectType.Proc))
                Case SQLScriptType.Alter
                    strSQL.Append(UpdateSQLScript(SQLScriptType.Alter, mstrOwner, DatabaseObjectType.Proc))
                Case SQLScriptType.Drop


                    'SQL Auditor should ignore dbo & Prefix for stored procedures and tables 
                    strSQL.Append(Environment.NewLine & String.Format("DROP PROCEDURE [{0}].[{1}]", IIf(Owner = "", "dbo", Owner), mstrName) & Environment.NewLine)

            End Select

            ' Two more newlines end every result, so scripts joined one after another stay
            ' separated by blank lines.
            strSQL.Append(Environment.NewLine & Environment.NewLine)
            Return strSQL.ToString

        End Function

        ''' <summary>
        ''' Works like the one-argument Script, except that strOwner is handed to UpdateSQLScript;
        ''' the Drop branch still takes its owner from the Owner property.
        ''' </summary>
        Public Overloads Function Script(ByVal scriptType As SQLScriptType, ByVal strOwner As String) As String
            CheckSchemaLoaded()
            If NamingConventions.IsEmptyPrefixStoredProcedure Then
                Return "-- You didn't enter any valid prefix for store procedure, the script cannot be generated."
            End If

            Dim strSQL As New StringBuilder(50)
            Select Case scriptType
                Case SQLScriptType.Create

                    strSQL.Append(UpdateSQLScript(SQLScriptType.Create, strOwner, DatabaseObjectType.Proc))

                Case SQLScriptType.Alter

                    strSQL.Append(UpdateSQLScript(SQLScriptType.Alter, strOwner, DatabaseObjectType.Proc))

                Case SQLScriptType.Drop


                    'SQL Auditor should ignore dbo & Prefix for stored procedures and tables 
                    strSQL.Append(Environment.NewLine & String.Format("DROP PROCEDURE [{0}].[{1}]", IIf(Owner = "", "dbo", Owner), mstrName) & Environment.NewLine)

            End Select

            strSQL.Append(Environment.NewLine & Environment.NewLine)
            Return strSQL.ToString

        End Function

    End Class

End Namespace
