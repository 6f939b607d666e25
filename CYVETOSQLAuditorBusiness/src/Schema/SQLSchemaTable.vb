Namespace Schema

    ''' <summary>
    ''' One table from the schema store. Name must be set before LoadSchema, which creates the
    ''' column, index, constraint and two relation lists filtered by that name; those lists read
    ''' their own rows later.
    ''' </summary>
    Public Class SQLSchemaTable
        Inherits SQLSchemaObjectBase

        '//
        '// Constructor
        '//
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = "schemaTables"
        End Sub

        '//
        '// Data Members
        '//
        Protected mParentDatabase As SQLSchemaDatabase
        Protected mColumnList As SQLSchemaColumnList
        Protected mIndexList As SQLSchemaIndexList
        Protected mConstraintList As SQLSchemaConstraintList
        ''' <summary>
        ''' The child list holds relations whose own object is this table; the parent list holds
        ''' relations whose referenced table is this table.
        ''' </summary>
        Protected mRelationChildList As SQLSchemaRelationList
        Protected mRelationParentList As SQLSchemaRelationList

        Protected mstrName As String
        Protected mdteCreateDate As DateTime
        Protected mintDataSpaceUsed As Integer
        Protected mintID As Integer
        Protected mstrOwner As String
        Protected mintRows As Integer
        Protected mstrSQLScript As String


        '//
        '// Properties
        '//
        Public Property ParentDatabase() As SQLSchemaDatabase
            Get
                Return mParentDatabase
            End Get
            Set(ByVal Value As SQLSchemaDatabase)
                mParentDatabase = Value
            End Set
        End Property
        Public ReadOnly Property Columns() As SQLSchemaColumnList
            Get
                CheckSchemaLoaded()
                Return mColumnList
            End Get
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
        Public Property CreateDate() As DateTime
            Get
                CheckSchemaLoaded()
                Return mdteCreateDate
            End Get
            Set(ByVal Value As DateTime)
                mdteCreateDate = Value
            End Set

        End Property
        Public Property DataSpaceUsed() As Integer
            Get
                CheckSchemaLoaded()
                Return mintDataSpaceUsed
            End Get
            Set(ByVal Value As Integer)
                mintDataSpaceUsed = Value
            End Set

        End Property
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
        Public Property Owner() As String
            Get
                CheckSchemaLoaded()
                Return mstrOwner
            End Get
            Set(ByVal Value As String)
                mstrOwner = Value
            End Set
        End Property
        Public Property RowCount() As Integer
            Get
                CheckSchemaLoaded()
                Return mintRows
            End Get
            Set(ByVal Value As Integer)
                mintRows = Value
            End Set
        End Property
        Public WriteOnly Property SQLScript() As String
            Set(ByVal Value As String)
                ' Ensure string is trimmed and end with new line to avoid GO statement placed at end of line
                mstrSQLScript = Value.Trim() & Environment.NewLine
            End Set
        End Property

        '//
        '// Methods
        '//
        Protected Overrides Function LoadSchema() As Boolean

            '//
            '// Create Child Collections
            '//
            mColumnList = New SQLSchemaColumnList(mstrSchemaSourceConnectionString, "SELECT * FROM [schemaColumns] WHERE [ObjectName]='" & Replace(mstrName, "'", "''") & "' ORDER BY [Name]")
            ' Gives the column list a link back to this table.
            mColumnList.ParentTable = Me
            ' The index and constraint lists receive the name exactly as stored, without the quote
            ' doubling used above.
            mIndexList = New SQLSchemaIndexList(mstrSchemaSourceConnectionString, mstrName)
            mConstraintList = New SQLSchemaConstraintList(mstrSchemaSourceConnectionString, mstrName)

            ' The parent list filters schemaKeys on ReferencedTableName and the child list on
            ' ObjectName; neither gets a column filter, so every column of the table counts.
            mRelationParentList = New SQLSchemaRelationList(mstrSchemaSourceConnectionString, SQLSchemaRelationType.ParentRelations, mstrName)
            mRelationChildList = New SQLSchemaRelationList(mstrSchemaSourceConnectionString, SQLSchemaRelationType.ChildRelations, mstrName)

            ' No rows are read here; the flags are set once the child lists exist.
            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True
        End Function

    End Class

End Namespace
