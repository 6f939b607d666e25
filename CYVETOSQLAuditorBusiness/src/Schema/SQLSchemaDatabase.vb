Option Compare Text


Namespace Schema

    ''' <summary>
    ''' Holds one database's child object lists and three lowercase name caches for tables, views
    ''' and stored procedures. The scalar properties are filled through the setters by
    ''' SQLSchemaDatabaseList from repository rows, while LoadSchema only builds the child lists.
    ''' </summary>
    Public Class SQLSchemaDatabase
        Inherits SQLSchemaObjectBase

#Region " Private Member Variables / Field / Property Bags "

        ''' <summary>
        ''' The child lists are created together in LoadSchema and handed out by the read-only
        ''' properties below, each of which calls CheckSchemaLoaded first.
        ''' </summary>
        Protected mTableList As SQLSchemaTableList
        Protected mRelationList As SQLSchemaRelationList
        Protected mDefaultList As SQLSchemaDefaultList
        Protected mRuleList As SQLSchemaRuleList
        Protected mStoredProcedureList As SQLSchemaStoredProcedureList
        Protected mViewList As SQLSchemaViewList
        Protected mTriggerList As SQLSchemaTriggerList

        Protected mstrDatabaseName As String
        Protected mstrCollation As String
        Protected mbolDatabaseCurrent As Boolean
        Protected mstrDatabaseServer As String
        Protected mdteLastProcessedDate As DateTime
        Protected mintSecondsAverage As Integer
        Protected mintTimesProcessed As Integer
        Protected mstrVersion As String

        ''' <summary>
        ''' Caches of lowercased names. They start from the Tables, Views and StoredProcedures lists
        ''' and are then kept in step by hand through AddObjectName, RenameObjectName and
        ''' RemoveObjectName.
        ''' </summary>
        Private m_tableNameCollection As System.Collections.Specialized.StringCollection
        Private m_viewNameCollection As System.Collections.Specialized.StringCollection
        Private m_storedProcedureNameCollection As System.Collections.Specialized.StringCollection

#End Region

#Region " Constructors "

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Schema information for single SQL Server Database.
        ''' </summary>
        ''' <param name="pstrSchemaSourceConnectionString"></param>
        ''' <remarks>
        ''' </remarks>
        ''' --------------------------------------------------------------------------------
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)

            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = "schemaDatabases"

            ' The name caches are built during construction. Creating a database object therefore
            ' enumerates its table, view and stored procedure lists through the property getters.
            LoadObjectNameCollection()

        End Sub

#End Region

#Region " Public Properties "

        ''' <summary>
        ''' Like every getter in this class, this runs CheckSchemaLoaded before returning the field.
        ''' The setters store their value without that call.
        ''' </summary>
        Public ReadOnly Property Tables() As SQLSchemaTableList
            Get
                CheckSchemaLoaded()

                Return mTableList

            End Get
        End Property

        Public ReadOnly Property Relations() As SQLSchemaRelationList
            Get
                CheckSchemaLoaded()

                Return mRelationList

            End Get
        End Property

        Public ReadOnly Property Rules() As SQLSchemaRuleList
            Get
                CheckSchemaLoaded()

                Return mRuleList

            End Get
        End Property

        Public ReadOnly Property Defaults() As SQLSchemaDefaultList
            Get
                CheckSchemaLoaded()

                Return mDefaultList

            End Get
        End Property

        Public ReadOnly Property StoredProcedures() As SQLSchemaStoredProcedureList
            Get
                CheckSchemaLoaded()

                Return mStoredProcedureList

            End Get
        End Property

        Public ReadOnly Property Views() As SQLSchemaViewList
            Get
                CheckSchemaLoaded()

                Return mViewList

            End Get
        End Property

        Public ReadOnly Property Triggers() As SQLSchemaTriggerList
            Get
                CheckSchemaLoaded()

                Return mTriggerList

            End Get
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

        Public Property IsCurrentDatabase() As Boolean
            Get
                CheckSchemaLoaded()

                Return mbolDatabaseCurrent

            End Get
            Set(ByVal Value As Boolean)

                mbolDatabaseCurrent = Value

            End Set
        End Property

        Public Property Name() As String
            Get
                CheckSchemaLoaded()

                Return mstrDatabaseName

            End Get
            Set(ByVal Value As String)

                mstrDatabaseName = Value

            End Set
        End Property

        Public Property ServerName() As String
            Get
                CheckSchemaLoaded()

                Return mstrDatabaseServer

            End Get
            Set(ByVal Value As String)

                mstrDatabaseServer = Value

            End Set
        End Property

        ''' <summary>
        ''' Holds DateTime.MinValue when the repository row had no date, as set by
        ''' SQLSchemaDatabaseList.
        ''' </summary>
        Public Property LastProcessedDate() As DateTime
            Get
                CheckSchemaLoaded()
                Return mdteLastProcessedDate
            End Get
            Set(ByVal Value As DateTime)
                mdteLastProcessedDate = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds 0 when the repository value was null.
        ''' </summary>
        Public Property SecondsAverage() As Integer
            Get
                CheckSchemaLoaded()
                Return mintSecondsAverage
            End Get
            Set(ByVal Value As Integer)
                mintSecondsAverage = Value
            End Set
        End Property

        Public Property TimesProcessed() As Integer
            Get
                CheckSchemaLoaded()
                Return mintTimesProcessed
            End Get
            Set(ByVal Value As Integer)
                mintTimesProcessed = Value
            End Set
        End Property

        ''' <summary>
        ''' Filled from the repository's Version column.
        ''' </summary>
        Public Property CompatibilityLevel() As String
            Get
                CheckSchemaLoaded()

                Return mstrVersion

            End Get
            Set(ByVal Value As String)

                mstrVersion = Value

            End Set
        End Property

#End Region

#Region " Public Events "
#End Region

#Region " Public Methods/Sub/Functions "
        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Load schema information for databases.
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        ''' --------------------------------------------------------------------------------
        Protected Overrides Function LoadSchema() As Boolean

            With Me

                ' All child lists share this object's connection string. Only the table list gets
                ' a back reference to this database through ParentDatabase.
                mTableList = New SQLSchemaTableList(mstrSchemaSourceConnectionString)
                mTableList.ParentDatabase = Me

                ' The relation list is asked for every relation type rather than a subset.
                mRelationList = New SQLSchemaRelationList(mstrSchemaSourceConnectionString, SQLSchemaRelationType.AllRelations)

                mDefaultList = New SQLSchemaDefaultList(mstrSchemaSourceConnectionString)

                mRuleList = New SQLSchemaRuleList(mstrSchemaSourceConnectionString)

                mStoredProcedureList = _
                New SQLSchemaStoredProcedureList(mstrSchemaSourceConnectionString)

                mViewList = New SQLSchemaViewList(mstrSchemaSourceConnectionString)

                mTriggerList = New SQLSchemaTriggerList(mstrSchemaSourceConnectionString)

                ' The database's own name, collation and counters are not read here. They arrive
                ' through the setters.
                mbolIsSchemaLoaded = True
                mbolIsSchemaCurrent = True

            End With

        End Function

        ''' <summary>
        ''' Each name is lowered to pair with the ToLower calls in the lookup methods.
        ''' StringCollection.Contains compares case-sensitively regardless of Option Compare Text,
        ''' so both sides are lowered. For example, table "Orders" is cached as "orders", and
        ''' FindObjectName(Table, "ORDERS") returns True.
        ''' </summary>
        Private Sub LoadObjectNameCollection()
            m_tableNameCollection = New System.Collections.Specialized.StringCollection
            For Each t As SQLSchemaTable In Me.Tables
                m_tableNameCollection.Add(t.Name.ToLower)
            Next
            m_viewNameCollection = New System.Collections.Specialized.StringCollection
            For Each v As SQLSchemaView In Me.Views
                m_viewNameCollection.Add(v.Name.ToLower)
            Next
            m_storedProcedureNameCollection = New System.Collections.Specialized.StringCollection
            For Each s As SQLSchemaStoredProcedure In Me.StoredProcedures
                m_storedProcedureNameCollection.Add(s.Name.ToLower)
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds all three caches from the lists. This drops names that were added, renamed or
        ''' removed by hand since the last build.
        ''' </summary>
        Public Sub ResetObjectNameCollection()
            LoadObjectNameCollection()
        End Sub
        ''' <summary>
        ''' Throws NullReferenceException when objName is Nothing or objType is not Table, View or
        ''' StoredProcedure.
        ''' </summary>
        Public Function FindObjectName(ByVal objType As CYVETO.SQLAuditor.Common.EDatabaseObject, ByVal objName As String) As Boolean
            Return GetObjectNameCollection(objType).Contains(objName.ToLower)
        End Function
        Public Sub AddObjectName(ByVal objType As CYVETO.SQLAuditor.Common.EDatabaseObject, ByVal objName As String)
            ' The Contains check keeps a name from being cached twice.
            If GetObjectNameCollection(objType).Contains(objName.ToLower) = False Then
                GetObjectNameCollection(objType).Add(objName.ToLower)
            End If
        End Sub
        ''' <summary>
        ''' Returns False and changes nothing when the old name is absent. Otherwise the old name is
        ''' removed and the new one is added without a duplicate check. For example, renaming
        ''' "Orders" to "OrderHeader" leaves "orderheader" in the table cache.
        ''' </summary>
        Public Function RenameObjectName(ByVal objType As CYVETO.SQLAuditor.Common.EDatabaseObject, ByVal objName As String, ByVal objNewName As String) As Boolean
            If GetObjectNameCollection(objType).Contains(objName.ToLower) = True Then
                GetObjectNameCollection(objType).Remove(objName.ToLower)
                GetObjectNameCollection(objType).Add(objNewName.ToLower)
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Returns True only when the name was present. StringCollection.Remove takes out the first
        ''' match.
        ''' </summary>
        Public Function RemoveObjectName(ByVal objType As CYVETO.SQLAuditor.Common.EDatabaseObject, ByVal objName As String) As Boolean
            If GetObjectNameCollection(objType).Contains(objName.ToLower) = True Then
                GetObjectNameCollection(objType).Remove(objName.ToLower)
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Maps the object type to its cache. Any other type, such as a trigger, throws, so every
        ''' public name method above throws for those types too.
        ''' </summary>
        Private Function GetObjectNameCollection(ByVal objType As CYVETO.SQLAuditor.Common.EDatabaseObject) As System.Collections.Specialized.StringCollection
            If objType = CYVETO.SQLAuditor.Common.EDatabaseObject.Table Then
                Return m_tableNameCollection
            ElseIf objType = CYVETO.SQLAuditor.Common.EDatabaseObject.View Then
                Return m_viewNameCollection
            ElseIf objType = CYVETO.SQLAuditor.Common.EDatabaseObject.StroeProcedure Then
                Return m_storedProcedureNameCollection
            Else
                Throw New System.NullReferenceException("Unknow Object Type -> Null reference object.")
            End If
        End Function
#End Region

    End Class

End Namespace
