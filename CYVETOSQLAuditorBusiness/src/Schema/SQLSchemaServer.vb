Option Compare Text

Imports System.Data.OleDb

Namespace Schema

    ''' <summary>
    ''' Root of the schema model. It holds one row of server details from the store, and it creates
    ''' the database, relation, default and rule collections during LoadSchema; those collections
    ''' fetch their own rows.
    ''' </summary>
    Public Class SQLSchemaServer
        Inherits SQLSchemaObjectBase

        '//
        '//	Constants
        '//
        Public Const SERVERVERSIONALL As String = "All"

        '//
        '// Constructor
        '//
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)
            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = "schemaServer"
        End Sub

        '//
        '// Data Members
        '//
        Protected mDatabaseList As SQLSchemaDatabaseList
        ''' <summary>
        ''' These four lists stay Nothing until LoadSchema runs; the properties that expose them
        ''' call CheckSchemaLoaded first.
        ''' </summary>
        Protected mRelationList As SQLSchemaRelationList
        Protected mDefaultList As SQLSchemaDefaultList
        Protected mRuleList As SQLSchemaRuleList

        ''' <summary>
        ''' The string fields start empty, so values that are never read come back as "" rather than
        ''' Nothing. LoadSchema fills only the server name, collation, instance name and license
        ''' count; every other field keeps its starting value.
        ''' </summary>
        Protected mstrServerName As String = String.Empty
        Protected mstrCollation As String = String.Empty
        Protected mstrEdition As String = String.Empty
        Protected mintEngineEdition As Integer
        Protected mstrInstanceName As String = String.Empty
        Protected mbolIsClustered As Boolean
        Protected mbolIsFullTextInstalled As Boolean
        Protected mbolIsIntegratedSecurityOnly As Boolean
        Protected mbolIsSingleUser As Boolean
        Protected mbolIsSyncWithBackup As Boolean

        Protected mstrLicenseType As String = String.Empty
        Protected mstrMachineName As String = String.Empty
        Protected mintNumLicenses As Integer
        Protected mintProcessID As Integer
        Protected mstrProductLevel As String = String.Empty
        ''' <summary>
        ''' Cache for ProductVersion, filled from the live server rather than the schema store.
        ''' </summary>
        Protected mverProductVersion As Version

        '//
        '// Properties
        '//
        Public ReadOnly Property Databases() As SQLSchemaDatabaseList
            Get
                CheckSchemaLoaded()
                Return mDatabaseList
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

        Public ReadOnly Property ServerName() As String
            Get
                CheckSchemaLoaded()
                Return mstrServerName
            End Get
        End Property
        Public ReadOnly Property Collation() As String
            Get
                CheckSchemaLoaded()
                Return mstrCollation
            End Get
        End Property
        Public ReadOnly Property Edition() As String
            Get
                CheckSchemaLoaded()
                Return mstrEdition
            End Get
        End Property
        Public ReadOnly Property EngineEdition() As Integer
            Get
                CheckSchemaLoaded()
                Return mintEngineEdition
            End Get
        End Property
        Public ReadOnly Property MachineName() As String
            Get
                CheckSchemaLoaded()
                Return mstrMachineName
            End Get
        End Property
        Public ReadOnly Property InstanceName() As String
            Get
                CheckSchemaLoaded()
                Return mstrInstanceName
            End Get
        End Property
        Public ReadOnly Property IsClustered() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIsClustered
            End Get
        End Property
        Public ReadOnly Property IsFullTextInstalled() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIsFullTextInstalled
            End Get
        End Property
        Public ReadOnly Property IsIntegratedSecurityOnly() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIsIntegratedSecurityOnly
            End Get
        End Property
        Public ReadOnly Property IsSingleUser() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIsSingleUser
            End Get
        End Property
        Public ReadOnly Property IsSyncWithBackup() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIsSyncWithBackup
            End Get
        End Property
        Public ReadOnly Property LicenseType() As String
            Get
                CheckSchemaLoaded()
                Return mstrLicenseType
            End Get
        End Property
        Public ReadOnly Property NumLicenses() As Integer
            Get
                CheckSchemaLoaded()
                Return mintNumLicenses
            End Get
        End Property
        Public ReadOnly Property ProcessID() As Integer
            Get
                CheckSchemaLoaded()
                Return mintProcessID
            End Get
        End Property
        Public ReadOnly Property ProductLevel() As String
            Get
                CheckSchemaLoaded()
                Return mstrProductLevel
            End Get
        End Property
        ''' <summary>
        ''' Unlike the other properties, this one skips CheckSchemaLoaded. It queries the live
        ''' server named by WorkingDatabaseSettings.CnnString through SqlClient and caches the
        ''' result after the first successful lookup.
        ''' </summary>
        Public ReadOnly Property ProductVersion() As Version
            Get
                If mverProductVersion IsNot Nothing Then
                    Return mverProductVersion
                Else
                    Dim cnnServer As New SqlClient.SqlConnection(WorkingDatabaseSettings.CnnString)
                    ' xp_msver in master returns one row per server attribute; ordinal 1 holds the
                    ' attribute name and ordinal 3 its character value.
                    Dim cmdProductVersion As New SqlClient.SqlCommand("master..xp_msver", cnnServer)
                    cmdProductVersion.CommandType = CommandType.StoredProcedure

                    Dim rdrProductVersion As SqlClient.SqlDataReader = Nothing
                    Try
                        cnnServer.Open()
                        rdrProductVersion = cmdProductVersion.ExecuteReader

                        While rdrProductVersion.Read()
                            ' Example: a ProductVersion row holding "10.50.1600.1" yields Version
                            ' 10.50.1600.1. A value that Version cannot parse throws. If no row
                            ' matches, the result is Nothing and the next call queries the server
                            ' again.
                            If rdrProductVersion.GetString(1) = "ProductVersion" Then
                                mverProductVersion = New Version(rdrProductVersion.GetString(3))
                                Exit While
                            End If
                        End While
                        Return mverProductVersion

                    Finally
                        ' The reader is closed before the connection on every path, including when
                        ' the Version constructor throws.
                        If rdrProductVersion IsNot Nothing Then
                            If Not rdrProductVersion.IsClosed Then
                                rdrProductVersion.Close()
                            End If
                        End If

                        If cnnServer.State = ConnectionState.Open Then
                            cnnServer.Close()
                        End If
                    End Try
                End If
            End Get
        End Property

        '//
        '// Methods
        '//

        Protected Overrides Function LoadSchema() As Boolean

            '//
            '// Get the recordset for the server
            '//
            Dim drData As OleDbDataReader = GetSchemaDataReader("SELECT * FROM [" & mstrSchemaSourceSQL & "]")
            ' Only the first row is read. An empty result leaves the fields at their starting
            ' values, but the child lists are still created and the flags are still set.
            Try
            If drData.Read Then
                mstrServerName = Convert.ToString(drData("ServerName"))
                mstrCollation = Convert.ToString(drData("Collation"))
                mstrInstanceName = Convert.ToString(drData("InstanceName"))
                ' A NULL license count is stored as 0 instead of letting Convert.ToInt32 throw.
                If drData("NumLicenses") Is DBNull.Value Then
                    mintNumLicenses = 0
                Else
                    mintNumLicenses = Convert.ToInt32(drData("NumLicenses"))
                End If
            End If
            Finally
            drData.Close()
            End Try

            '//
            '// Create Child Collections
            '//
            mDatabaseList = New SQLSchemaDatabaseList(mstrSchemaSourceConnectionString, mstrServerName)
            ' The server-level relation list uses AllRelations, so no table or column filter
            ' applies.
            mRelationList = New SQLSchemaRelationList(mstrSchemaSourceConnectionString, SQLSchemaRelationType.AllRelations)
            mDefaultList = New SQLSchemaDefaultList(mstrSchemaSourceConnectionString)
            mRuleList = New SQLSchemaRuleList(mstrSchemaSourceConnectionString)

            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True
        End Function

        ''' <summary>
        ''' Shadows hides the base ResetSchema only for calls made through a SQLSchemaServer
        ''' reference; a call through a SQLSchemaObjectBase reference runs the base version alone.
        ''' </summary>
        Public Overridable Shadows Function ResetSchema() As Boolean
            MyBase.ResetSchema()

            '//
            '// Reset child databases
            '//
            Databases.ResetSchema()
            Databases.Current.ResetSchema() '50333 - SQL Auditor should only analyse the current database, not all databases

            ' Always returns True; failures surface as exceptions from the calls above.
            Return True
        End Function

    End Class

End Namespace
