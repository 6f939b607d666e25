Imports System.Text

Namespace Schema

    ''' <summary>
    ''' One SQL Server rule as delivered by SQLSchemaRuleList, which pushes every value in through
    ''' the setters; the getters only pass through CheckSchemaLoaded before returning the field.
    ''' </summary>
    Public Class SQLSchemaRule
        Inherits SQLSchemaObjectBase

        '//
        '// Data Members
        '//
        Protected mdteCreateDate As DateTime
        Protected mstrName As String
        Protected mstrOwner As String
        Protected mstrSQLScript As String
        Protected mstrText As String

        '//
        '// Constructors
        '//
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
        End Sub

        '//
        '// Properties
        '//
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
        ''' Only Script reads the stored text back. A Nothing value throws NullReferenceException at
        ''' Trim.
        ''' </summary>
        Public WriteOnly Property SQLScript() As String
            Set(ByVal Value As String)
                ' Ensure string is trimmed and end with new line to avoid GO statement placed at end of line
                mstrSQLScript = Value.Trim() & Environment.NewLine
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

        '//
        '// Methods
        '//
        Protected Overrides Function LoadSchema() As Boolean

            ' No store access happens here, because the list has already filled the fields;
            ' loading only marks the object loaded and current.
            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True
        End Function

        Public Overrides Function Script(ByVal scriptType As SQLScriptType) As String
            CheckSchemaLoaded()
            Dim strSQL As New StringBuilder(50)
            ' Create and Alter both return the stored script unchanged. Drop builds its statement
            ' from the name alone. Any other type yields only the trailing newline.
            Select Case scriptType
                Case SQLScriptType.Create, SQLScriptType.Alter
                    strSQL.Append(mstrSQLScript)
                Case SQLScriptType.Drop
                    ' Example: the name r_positive yields "DROP RULE [r_positive]" followed by two
                    ' newlines in all, one here and one from the line below.
                    strSQL.Append("DROP RULE [" & mstrName & "]" & Environment.NewLine)
            End Select
            ' This newline is added for every script type, so concatenated scripts stay on
            ' separate lines.
            strSQL.Append(Environment.NewLine)
            Return strSQL.ToString
        End Function

    End Class

End Namespace
