Option Compare Text
Option Explicit On
Option Strict On

Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports CYVETO.SQLAuditor.RAD.Data
Imports CYVETO.Framework.Data

Namespace Schema

    ''' <summary>
    ''' Represents one column of a table in the stored schema snapshot and turns it into ALTER TABLE
    ''' SQL. A column list fills the scalar fields through the setters, then LoadSchema builds the
    ''' column's index, constraint, relation and default lists from the snapshot, keyed by the
    ''' table's ObjectName and the column's Name. Script reads the fields directly and reaches the
    ''' owning table's database through ParentTable to compare collations, so ParentTable must be
    ''' set before a column with a collation is scripted. Getters all call CheckSchemaLoaded first,
    ''' while setters store their value without it.
    ''' </summary>
    Public Class SQLSchemaColumn
        Inherits SQLSchemaObjectBase

#Region " Class Member Declarations "
        ''' <summary>
        ''' Owning table; Script follows it to ParentDatabase.Collation whenever mstrCollation is
        ''' non-empty.
        ''' </summary>
        Protected mParentTable As SQLSchemaTable
        Protected mIndexList As SQLSchemaIndexList
        Protected mConstraintList As SQLSchemaConstraintList
        Protected mRelationChildList As SQLSchemaRelationList
        Protected mRelationParentList As SQLSchemaRelationList
        Protected mDefaultList As SQLSchemaDefaultList
        Protected mstrTableNameOwner As String
        Protected mbolAllow_Nulls As Boolean
        Protected mstrCollation As String
        Protected mstrDatatype As String
        Protected mDefaultType As SQLSchemaDefaultType = SQLSchemaDefaultType.None
        Protected mstrDefaultOwner As String
        ''' <summary>
        ''' Default expression written verbatim after DEFAULT in a Create script; an empty string
        ''' suppresses the whole default clause, including its constraint name.
        ''' </summary>
        Protected mstrDefaultValue As String
        ''' <summary>
        ''' Used as the CONSTRAINT name of the default; when empty, the DEFAULT clause is written
        ''' without a name.
        ''' </summary>
        Protected mstrDefaultName As String
        Protected mstrDescription As String
        Protected mstrFormula As String
        Protected mbolIdentity As Boolean
        Protected mintIdentity_Increment As Int32
        Protected mintIdentity_Seed As Int32
        ''' <summary>
        ''' Script does not read this flag; whether ROWGUIDCOL is written depends on the column name
        ''' and datatype instead.
        ''' </summary>
        Protected mbolIs_RowGUID As Boolean
        Protected mbolKey As Boolean
        ''' <summary>
        ''' Character or byte length, written inside parentheses for the binary and character
        ''' types; -1 is written as max.
        ''' </summary>
        Protected mintLength As Int32
        Protected mstrName As String
        Protected mstrObjectName As String
        ''' <summary>
        ''' Defaults to dbo, so a column whose owner is never assigned is scripted against [dbo].
        ''' </summary>
        Protected mstrObjectOwner As String = "dbo"
        Protected mstrObjectType As String
        ''' <summary>
        ''' Precision and scale feed the size suffix that Script writes for decimal, numeric and
        ''' float.
        ''' </summary>
        Protected mintPrecision As Int32
        Protected mstrRule As String
        Protected mstrRule_Owner As String
        Protected mintScale As Int32
        Protected mintColumnOrder As Int32
#End Region ' Class Member Declarations

#Region " Constructors "
        ''' <summary>
        ''' Only records the connection string and the snapshot source name; the column's values
        ''' arrive later through the setters.
        ''' </summary>
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = "schemaColumns"
        End Sub
#End Region ' Constructors

#Region " Class Property Declarations "

        Public Property ParentTable() As SQLSchemaTable
            Get
                Return mParentTable
            End Get
            Set(ByVal Value As SQLSchemaTable)
                mParentTable = Value
            End Set
        End Property

        Public ReadOnly Property Indexes() As SQLSchemaIndexList
            Get
                CheckSchemaLoaded()
                Return mIndexList
            End Get
        End Property

        Public ReadOnly Property Constraints() As SQLSchemaConstraintList
            Get
                CheckSchemaLoaded()
                Return mConstraintList
            End Get
        End Property

        Public ReadOnly Property ChildRelations() As SQLSchemaRelationList
            Get
                CheckSchemaLoaded()
                Return mRelationChildList
            End Get
        End Property

        Public ReadOnly Property ParentRelations() As SQLSchemaRelationList
            Get
                CheckSchemaLoaded()
                Return mRelationParentList
            End Get
        End Property

        Public ReadOnly Property Defaults() As SQLSchemaDefaultList
            Get
                CheckSchemaLoaded()
                Return mDefaultList
            End Get
        End Property

        ''' <summary>
        ''' Drives NULL versus NOT NULL in Script and, for Create, whether a default is written WITH
        ''' VALUES.
        ''' </summary>
        Public Property IsAllow_Nulls() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolAllow_Nulls
            End Get
            Set(ByVal Value As Boolean)
                mbolAllow_Nulls = value
            End Set
        End Property

        Public Property Collation() As String
            Get
                CheckSchemaLoaded()
                Return mstrCollation
            End Get
            Set(ByVal Value As String)
                mstrCollation = Value
            End Set
        End Property

        Public Property Datatype() As String
            Get
                CheckSchemaLoaded()
                Return mstrDatatype
            End Get
            Set(ByVal Value As String)
                mstrDatatype = Value
            End Set
        End Property

        Public Property DefaultType() As SQLSchemaDefaultType
            Get
                CheckSchemaLoaded()
                Return mDefaultType
            End Get
            Set(ByVal Value As SQLSchemaDefaultType)
                mDefaultType = Value
            End Set
        End Property

        Public Property DefaultOwner() As String
            Get
                CheckSchemaLoaded()
                Return mstrDefaultOwner
            End Get
            Set(ByVal Value As String)
                mstrDefaultOwner = Value
            End Set
        End Property

        Public Property DefaultValue() As String
            Get
                CheckSchemaLoaded()
                Return mstrDefaultValue
            End Get
            Set(ByVal Value As String)
                mstrDefaultValue = Value
            End Set
        End Property

        Public Property DefaultName() As String
            Get
                CheckSchemaLoaded()
                Return mstrDefaultName
            End Get
            Set(ByVal Value As String)
                mstrDefaultName = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                CheckSchemaLoaded()
                Return mstrDescription
            End Get
            Set(ByVal Value As String)
                mstrDescription = Value
            End Set
        End Property

        Public Property Formula() As String
            Get
                CheckSchemaLoaded()
                Return mstrFormula
            End Get
            Set(ByVal Value As String)
                mstrFormula = Value
            End Set
        End Property

        Public Property IsIdentity() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIdentity
            End Get
            Set(ByVal Value As Boolean)
                mbolIdentity = Value
            End Set
        End Property

        Public Property Identity_Increment() As Int32
            Get
                CheckSchemaLoaded()
                Return mintIdentity_Increment
            End Get
            Set(ByVal Value As Int32)
                mintIdentity_Increment = Value
            End Set
        End Property

        Public Property Identity_Seed() As Int32
            Get
                CheckSchemaLoaded()
                Return mintIdentity_Seed
            End Get
            Set(ByVal Value As Int32)
                mintIdentity_Seed = Value
            End Set
        End Property

        Public Property Is_RowGUID() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIs_RowGUID
            End Get
            Set(ByVal Value As Boolean)
                mbolIs_RowGUID = Value
            End Set
        End Property

        Public Property IsKey() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolKey
            End Get
            Set(ByVal Value As Boolean)
                mbolKey = Value
            End Set
        End Property

        Public Property Length() As Int32
            Get
                CheckSchemaLoaded()
                Return mintLength
            End Get
            Set(ByVal Value As Int32)
                mintLength = Value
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

        Public Property ObjectName() As String
            Get
                CheckSchemaLoaded()
                Return mstrObjectName
            End Get
            Set(ByVal Value As String)
                mstrObjectName = Value
            End Set
        End Property

        Public Property ObjectOwner() As String
            Get
                CheckSchemaLoaded()
                Return mstrObjectOwner
            End Get
            Set(ByVal Value As String)
                mstrObjectOwner = Value
            End Set
        End Property

        Public Property ObjectType() As String
            Get
                CheckSchemaLoaded()
                Return mstrObjectType
            End Get
            Set(ByVal Value As String)
                mstrObjectType = Value
            End Set
        End Property

        Public Property Precision() As Int32
            Get
                CheckSchemaLoaded()
                Return mintPrecision
            End Get
            Set(ByVal Value As Int32)
                mintPrecision = Value
            End Set
        End Property

        Public Property Rule() As String
            Get
                CheckSchemaLoaded()
                Return mstrRule
            End Get
            Set(ByVal Value As String)
                mstrRule = Value
            End Set
        End Property

        Public Property Rule_Owner() As String
            Get
                CheckSchemaLoaded()
                Return mstrRule_Owner
            End Get
            Set(ByVal Value As String)
                mstrRule_Owner = Value
            End Set
        End Property

        Public Property Scale() As Int32
            Get
                CheckSchemaLoaded()
                Return mintScale
            End Get
            Set(ByVal Value As Int32)
                mintScale = Value
            End Set
        End Property

        Public Property ColumnOrder() As Int32
            Get
                CheckSchemaLoaded()
                Return mintColumnOrder
            End Get
            Set(ByVal Value As Int32)
                mintColumnOrder = Value
            End Set
        End Property

#End Region ' Class Property Declarations

#Region " Public Methods "

        ''' <summary>
        ''' Builds the child lists for this column from the snapshot connection, reading
        ''' mstrObjectName and mstrName as they stand, so both must be set before this runs. The
        ''' constraint list is keyed only by the table, so every column of the same table gets the
        ''' same constraint set. The object is then marked loaded and current.
        ''' </summary>
        Protected Overrides Function LoadSchema() As Boolean

            ' Load Child Objects
            mIndexList = New SQLSchemaIndexList(mstrSchemaSourceConnectionString, mstrObjectName, mstrName)
            ' Unlike the other child lists, no column name is passed here.
            mConstraintList = New SQLSchemaConstraintList(mstrSchemaSourceConnectionString, mstrObjectName)
            mRelationChildList = New SQLSchemaRelationList(mstrSchemaSourceConnectionString, SQLSchemaRelationType.ChildRelations, mstrObjectName, mstrName)
            mRelationParentList = New SQLSchemaRelationList(mstrSchemaSourceConnectionString, SQLSchemaRelationType.ParentRelations, mstrObjectName, mstrName)
            mDefaultList = New SQLSchemaDefaultList(mstrSchemaSourceConnectionString, mstrObjectName, mstrName)

            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True

            Return Nothing

        End Function

        ''' <summary>
        ''' Builds one ALTER TABLE statement for this column. Create adds the column with type,
        ''' nullability, identity, default, ROWGUIDCOL and collation; Alter writes only type,
        ''' collation, nullability and ROWGUIDCOL; Drop removes it. For example, a NOT NULL int
        ''' column Qty on dbo.Orders with default 0 named DF_Qty, scripted for Create, gives the
        ''' header line, then a tab and ADD [Qty] int NOT NULL, then on an indented line CONSTRAINT
        ''' [DF_Qty] DEFAULT 0 WITH VALUES.
        ''' </summary>
        Public Overrides Function Script(ByVal scriptType As SQLScriptType) As String
            CheckSchemaLoaded()

            ' Create new SQL Script
            Dim sqlBuilder As New SQLScript

            ' Header
            sqlBuilder.Append("ALTER TABLE [" + mstrObjectOwner + "].[" + mstrObjectName + "]" + Environment.NewLine)

            ' Script
            Select Case scriptType
                ' Create and Alter share the type and nullability text; the If below only picks
                ' the verb.
                Case SQLScriptType.Create, SQLScriptType.Alter
                    If scriptType = SQLScriptType.Create Then
                        sqlBuilder.Append(vbTab & "ADD")
                    ElseIf scriptType = SQLScriptType.Alter Then
                        sqlBuilder.Append(vbTab & "ALTER COLUMN")
                    Else
                        ' Do nothing
                    End If

                    ' The datatype is written unquoted exactly as stored; the Select below appends
                    ' any size suffix directly after it.
                    sqlBuilder.Append(" [" + mstrName + "] " + mstrDatatype)

                    ' Matching is on the lower-cased name; types that take no size suffix fall
                    ' into the empty Cases so they skip the warning.
                    Select Case mstrDatatype.ToLower
                        Case "decimal", "numeric"
                            ' "decimal", "numeric"
                            ' Add "( precision [, scale] )" if it exists
                            sqlBuilder.Append("(" & mintPrecision)
                            ' Scale 0 is left out: precision 10 and scale 2 give decimal(10, 2),
                            ' while precision 18 and scale 0 give decimal(18).
                            If mintScale <> 0 Then sqlBuilder.Append(", " & mintScale)
                            sqlBuilder.Append(")")

                        Case "float"
                            ' "float"
                            ' Add "( precision )" if it exists
                            If mintPrecision = 0 Then
                                ' Do nothing
                            Else
                                ' Precision 0 means none was recorded, so float is written bare;
                                ' precision 53 gives float(53).
                                sqlBuilder.Append("(" & mintPrecision & ")")
                            End If

                        ' Length is written as stored, except -1 which is written as max: a length
                        ' of 50 on nvarchar gives nvarchar(50).
                        Case "binary", "varbinary", "char", "nchar", "varchar", "nvarchar"
                            ' Add "( length | max )" if it exists
                            If mintLength = -1 Then
                                sqlBuilder.Append("(max)")
                            Else
                                sqlBuilder.Append("(" & mintLength & ")")
                            End If

                        Case "smallint", "tinyint"
                        Case "int"
                        Case "bigint"
                        Case "bit"
                        Case "money"
                        Case "smallmoney"
                        Case "datetime"
                        Case "smalldatetime"
                        Case "ntext"
                        Case "text"
                        Case "image"
                        Case "timestamp"
                        Case "uniqueidentifier"
                        Case "sql_variant"
                        Case "sysname"
                        Case "real"
                        ' A type not listed raises a warning box, but scripting then continues
                        ' with the bare type name and no size suffix.
                        Case Else
                            ' Show ERROR
                            MessageBox.Show("Unexpected data type: " & mstrDatatype, Application.ProductName & " " & New Version(Application.ProductVersion).ToString(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Select

                    sqlBuilder.Append(" ")

                    ' For Alter the collation comes before NULL/NOT NULL; for Create it is written
                    ' last, after the default and ROWGUIDCOL parts.
                    If scriptType = SQLScriptType.Alter Then
                        If mstrCollation <> String.Empty Then
                            ' GetCollation returns an empty string when the column matches the
                            ' database collation, so only a differing collation produces a COLLATE
                            ' clause.
                            sqlBuilder.Append(GetCollation(mParentTable.ParentDatabase.Collation, mstrCollation) & " ")
                        End If
                    End If

                    If mbolAllow_Nulls Then
                        sqlBuilder.Append("NULL ")
                    Else
                        sqlBuilder.Append("NOT NULL ")
                    End If

                    ' Identity and defaults are only scripted when adding the column; ALTER COLUMN
                    ' output never carries them.
                    If scriptType = SQLScriptType.Create Then

                        ' Identity
                        If mbolIdentity Then
                            ' A seed of 1 and an increment of 1 give IDENTITY (1, 1).
                            sqlBuilder.Append("IDENTITY (" & mintIdentity_Seed & ", " & mintIdentity_Increment & ") ")
                        End If

                        ' Default
                        If Not mstrDefaultValue = String.Empty Then
                            sqlBuilder.Append(Environment.NewLine + vbTab + vbTab)
                            If Not mstrDefaultName = String.Empty Then sqlBuilder.Append("CONSTRAINT [" + mstrDefaultName + "] ")
                            sqlBuilder.Append("DEFAULT " + mstrDefaultValue + " ")
                            If Not mbolAllow_Nulls Then sqlBuilder.Append("WITH VALUES ")
                        End If
                    End If

                    ' GUID
                    If mstrName Like "*rowguid*" And mstrDatatype = "uniqueidentifier" Then
                        ' Emitted for Create and Alter alike when the name contains rowguid in any
                        ' letter case and the type is uniqueidentifier; Option Compare Text makes
                        ' both Like and = ignore case here.
                        sqlBuilder.Append(Environment.NewLine + vbTab + vbTab + "ROWGUIDCOL ")
                    End If

                    If scriptType = SQLScriptType.Create Then
                        ' Reads ParentTable.ParentDatabase, so a column with a collation needs its
                        ' parent table set before it is scripted.
                        If mstrCollation <> String.Empty Then
                            sqlBuilder.Append(Environment.NewLine + vbTab + vbTab)
                            sqlBuilder.Append(GetCollation(mParentTable.ParentDatabase.Collation, mstrCollation) & " ")
                        End If
                    End If

                ' Drop uses only the column name and the table header; every other field is
                ' ignored.
                Case SQLScriptType.Drop
                    sqlBuilder.Append(vbTab & "DROP COLUMN [" + mstrName + "]")
            End Select

            sqlBuilder.AppendNewLine(2)

            Return sqlBuilder.ToString
        End Function

        ' Prints Collation and if required collation
        Private Function GetCollation(ByVal databaseCollation As String, ByVal currentCollation As String) As String
            ' The comparison ignores case, so collation names that differ only in letter case
            ' count as equal and yield no COLLATE clause.
            If String.Compare(databaseCollation, currentCollation, True) = 0 Then
                Return String.Empty
            Else
                Return "COLLATE " & currentCollation
            End If
        End Function

#End Region ' Public Methods

    End Class

End Namespace
