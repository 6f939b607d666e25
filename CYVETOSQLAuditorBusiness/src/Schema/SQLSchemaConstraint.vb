Option Compare Text
Option Explicit On
Option Strict On

Imports System
Imports System.Data
Imports System.Text
Imports System.Data.OleDb
Imports CYVETO.SQLAuditor.RAD.Data
Imports CYVETO.Framework.Data

Namespace Schema

    ''' <summary>
    ''' Represents one check constraint of a table and produces the SQL that adds or drops it. The
    ''' owning list assigns its values through the setters, so loading only marks it loaded and
    ''' current. Script uses TableOwner, TableName and ConstraintName in every statement and Text as
    ''' the check expression.
    ''' </summary>
    Public Class SQLSchemaConstraint
        Inherits SQLSchemaObjectBase

#Region " Class Member Declarations "
        ''' <summary>
        ''' False means the constraint is not enforced: Script adds it WITH NOCHECK and then
        ''' disables it with a second statement.
        ''' </summary>
        Protected mbolChecked As Boolean
        Protected mstrConstraintName As String
        Protected mbolExcludeFromReplication As Boolean
        Protected mstrTableName As String
        Protected mstrTableOwner As String
        Protected mstrText As String
#End Region ' Class Member Declarations

#Region " Constructors "
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = "schemaConstraints"
        End Sub
#End Region ' Constructors

#Region " Class Property Declarations "

        Public Property IsChecked() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolChecked
            End Get
            Set(ByVal Value As Boolean)
                mbolChecked = Value
            End Set
        End Property

        Public Property ConstraintName() As String
            Get
                CheckSchemaLoaded()
                Return mstrConstraintName
            End Get
            Set(ByVal Value As String)
                mstrConstraintName = Value
            End Set
        End Property

        Public Property IsExcludedFromReplication() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolExcludeFromReplication
            End Get
            Set(ByVal Value As Boolean)
                mbolExcludeFromReplication = Value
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

        Public Property TableOwner() As String
            Get
                CheckSchemaLoaded()
                Return mstrTableOwner
            End Get
            Set(ByVal Value As String)
                mstrTableOwner = Value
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

#End Region ' Class Property Declarations

#Region " Public Methods "
        Protected Overrides Function LoadSchema() As Boolean

            ' *Dont* Load Child Objects

            ' Load Child Objects - None

            ' Load This Object - This is read directly through SQLSchemaConstraintList.LoadSchema

            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True

            Return Nothing
        End Function

        ''' <summary>
        ''' Create and Alter produce the same ADD CONSTRAINT text. For example, an unchecked
        ''' constraint CK_Qty on dbo.Orders with text [Qty] &gt; 0 gives ALTER TABLE [dbo].[Orders]
        ''' WITH NOCHECK, then ADD CONSTRAINT [CK_Qty] CHECK ([Qty] &gt; 0), then a blank line and a
        ''' second ALTER TABLE with NOCHECK CONSTRAINT [CK_Qty].
        ''' </summary>
        Public Overrides Function Script(ByVal scriptType As SQLScriptType) As String
            CheckSchemaLoaded()

            Dim sbScript As New StringBuilder(50)

            ' Script
            Select Case scriptType
                Case SQLScriptType.Create, SQLScriptType.Alter
                    ' Header
                    sbScript.Append("ALTER TABLE [" & mstrTableOwner & "].[" & mstrTableName & "] ")
                    ' WITH NOCHECK makes SQL Server skip validating existing rows when the
                    ' constraint is added.
                    If Not mbolChecked Then sbScript.Append("WITH NOCHECK ")

                    ' Constraint
                    sbScript.Append(Environment.NewLine + "   ADD CONSTRAINT [" + mstrConstraintName + "] CHECK ")
                    ' NOT FOR REPLICATION is placed between CHECK and the parenthesised
                    ' expression.
                    If mbolExcludeFromReplication Then sbScript.Append("NOT FOR REPLICATION ")
                    sbScript.Append("(" & mstrText & ")" + Environment.NewLine)

                    ' Command output
                    If Not mbolChecked Then
                        ' A separate statement disables the constraint once it exists, because
                        ' WITH NOCHECK alone only skips checking the existing rows.
                        sbScript.Append(Environment.NewLine & "ALTER TABLE [" & mstrTableOwner & "].[" & mstrTableName & "] " _
                        & Environment.NewLine _
                        & vbTab & "NOCHECK CONSTRAINT [" & mstrConstraintName & "]" _
                        & Environment.NewLine)
                    End If
                Case SQLScriptType.Drop
                    sbScript.Append("ALTER TABLE [" & mstrTableOwner & "].[" & mstrTableName & "] " _
                                    & Environment.NewLine _
                                    & vbTab & "DROP CONSTRAINT [" & mstrConstraintName & "]" _
                                    & Environment.NewLine)
            End Select
            ' Every script ends with this line break; a type other than Create, Alter or Drop
            ' yields only the line break.
            sbScript.Append(Environment.NewLine)

            Return sbScript.ToString
        End Function


#End Region ' Public Methods


    End Class

End Namespace
