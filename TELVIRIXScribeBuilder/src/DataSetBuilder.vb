Imports System.Data.SqlClient
Imports CYVETO.SQLAuditor.Common

''' <summary>
''' Builds a DataSet whose named, keyed tables describe a SQL Server database's objects, then
''' fills it through a processor chosen by the database's compatibility level. BuildDataSet can
''' first confirm that the SQL-DMO COM component can be created. It then calls
''' CreateTableStructure to add the empty tables, adjusts the login for integrated security, and
''' passes the dataset by reference to Process_DataBase. Process_DataBase connects through
''' SQL-DMO only to read the level, closes that connection and hands the dataset to MS_SQL_7 or
''' MS_SQL_2000. MSSQL.HasCanceled is polled between steps, and any cancel yields Nothing.
''' </summary>
Public Class DataSetBuilder

    ''' <summary>
    ''' Standard dataset builder for uses outside Scribe
    ''' </summary>
    Public Function BuildDataSet(ByVal DatabaseServerName As String, ByVal DatabaseName As String, ByVal UserID As String, ByVal Password As String, ByVal integratedSecurity As String) As System.Data.DataSet
        ' Create a dataset of all that is needed to script out the database in the future.
        Return BuildDataSet(DatabaseServerName, DatabaseName, UserID, Password, integratedSecurity, True)
    End Function

    ''' <summary>
    ''' Returns Nothing on a cancel seen before processing, or when Process_DataBase clears the
    ''' dataset through its ByRef parameter; otherwise returns the dataset Process_DataBase
    ''' filled. With NeedTestSQLDMO False the caller vouches for SQL-DMO, and a missing
    ''' component shows up only when Process_DataBase creates its SQLDMO.SQLServer object.
    ''' </summary>
    Public Function BuildDataSet(ByVal DatabaseServerName As String, ByVal DatabaseName As String, ByVal UserID As String, ByVal Password As String, ByVal integratedSecurity As String, ByVal NeedTestSQLDMO As Boolean) As System.Data.DataSet
        ' Create a dataset of all that is needed to script out the database in the future.

        Dim Si As Boolean
        ' Skipping the test leaves Si True without touching COM at all.
        If NeedTestSQLDMO = False Then Si = True
        ' TestforSQLDMO either returns True or throws, so a missing component reaches the
        ' caller as an exception, never as a False result.
        If NeedTestSQLDMO = True Then Si = TestforSQLDMO()
        If Si = True Then
            Dim LocalDataset As New DataSet
            ' Checked before any work, so a cancel raised earlier leaves no dataset behind.
            If MSSQL.HasCanceled = True Then Return Nothing

            ' Build the table structure
            CreateTableStructure(LocalDataset)

            ' Exit if user has clicked cancel
            If MSSQL.HasCanceled = True Then Return Nothing

            ' With integrated security the user name is emptied, which makes Process_DataBase
            ' take its LoginSecure branch: a UserID of "sa" becomes String.Empty, its trimmed
            ' length is 0, and Connect gets the server name alone. The password is passed on
            ' unchanged.
            If SQLDMOWorker.IsUsingSSPIConnection(integratedSecurity) Then
                ' handle windows security (trusted connection set to true)
                UserID = String.Empty
                ' On this path only, the server name used for the SQL-DMO connection and for
                ' the level processors is whatever AdjustDataSource returns.
                DatabaseServerName = SQLDMOWorker.AdjustDataSource(DatabaseServerName)
            End If

            ' Build the data
            Process_DataBase(LocalDataset, DatabaseServerName, DatabaseName, UserID, Password)
            ' LocalDataset was passed ByRef, so if Process_DataBase set it to Nothing after an
            ' access-violation message at connect time, this returns Nothing rather than the
            ' empty schema.
            Return LocalDataset
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' A late-bound probe: creating SQLDMO.Application by its ProgID through CreateObject shows
    ''' that the COM registration can be used on this machine; the object itself is discarded.
    ''' </summary>
    Private Function TestforSQLDMO() As Boolean
        'To test for Dlls available
        Try
            ' The empty server argument asks CreateObject for a local instance.
            Dim SQLDMOApp As Object = CreateObject("SQLDMO.Application", "")
        Catch ex As Exception
            ' Any creation failure becomes one fixed message; the original exception is
            ' attached as the inner exception.
            Throw New Exception("SQLDMO is not installed on this computer or has been crashed", ex)
        End Try
        ' Only reached when creation succeeded, so this function never returns False.
        Return True
    End Function


    ''' <summary>
    ''' One row per server and database pair; Version and Collation are left untyped, so they
    ''' hold strings, the DataColumn default type.
    ''' </summary>
    Private Sub CreateDatabaseTable(ByRef LocalDataset As DataSet)
        ' create database table
        Dim TheTableStructureOnViewsfile As New DataTable
        Dim DatabaseServerColumn As New System.Data.DataColumn
        Dim DatabaseNameColumn As New System.Data.DataColumn
        Dim VersionDateColumn As New System.Data.DataColumn
        Dim CollationColumn As New System.Data.DataColumn

        ' The table and its columns are added before they are named, which works because
        ' TableName and ColumnName can be changed after adding; the names set below are what
        ' callers find them by.
        LocalDataset.Tables.AddRange(New DataTable() {TheTableStructureOnViewsfile})
        TheTableStructureOnViewsfile.Columns.AddRange(New System.Data.DataColumn() {DatabaseServerColumn, DatabaseNameColumn, VersionDateColumn, CollationColumn})

        ' Passing True as the last argument makes this unique constraint the primary key; the
        ' next line assigns the same two columns to PrimaryKey, so a second row with the same
        ' server and database name raises ConstraintException.
        TheTableStructureOnViewsfile.Constraints.Add("PrimaryKey", New DataColumn() {DatabaseServerColumn, DatabaseNameColumn}, True)
        TheTableStructureOnViewsfile.PrimaryKey = New DataColumn() {DatabaseServerColumn, DatabaseNameColumn}


        ' define table name
        TheTableStructureOnViewsfile.TableName = "Databases"

        ' define data type
        DatabaseServerColumn.AllowDBNull = False
        DatabaseServerColumn.ColumnName = "DatabaseServer"

        DatabaseNameColumn.AllowDBNull = False
        DatabaseNameColumn.ColumnName = "DatabaseName"

        VersionDateColumn.ColumnName = "Version"
        CollationColumn.ColumnName = "Collation"
    End Sub

    ''' <summary>
    ''' One row per owner-qualified table; CreateDate, DataSpaceUsed, Rows and ID are typed, so
    ''' stored values must convert to DateTime, Int32 and Int64 or the assignment throws.
    ''' </summary>
    Private Sub CreateTableTable(ByRef LocalDataset As DataSet)
        ' create table table
        Dim TheTableStructureOnTablesfile As New DataTable
        Dim NameColumn As New System.Data.DataColumn
        Dim OwnerColumn As New System.Data.DataColumn
        Dim CreatedateColumn As New System.Data.DataColumn
        Dim DataspaceColumn As New System.Data.DataColumn
        Dim RowsColumn As New System.Data.DataColumn
        Dim SQLScriptColumn As New System.Data.DataColumn
        Dim ID As New System.Data.DataColumn


        LocalDataset.Tables.AddRange(New DataTable() {TheTableStructureOnTablesfile})
        ' Column ordinals follow this array, not the declaration order, so ID sits at ordinal
        ' 5 before SQLScript; any code that reads by position depends on this.
        TheTableStructureOnTablesfile.Columns.AddRange(New System.Data.DataColumn() {NameColumn, OwnerColumn, CreatedateColumn, DataspaceColumn, RowsColumn, ID, SQLScriptColumn})

        ' The key is Name plus Owner, so tables named Orders under owners dbo and sales can
        ' coexist, while repeating the same pair raises ConstraintException.
        TheTableStructureOnTablesfile.Constraints.Add("PrimaryKey", New DataColumn() {NameColumn, OwnerColumn}, True)
        TheTableStructureOnTablesfile.PrimaryKey = New DataColumn() {NameColumn, OwnerColumn}



        ' define table name
        TheTableStructureOnTablesfile.TableName = "Tables"

        ' define data type
        NameColumn.AllowDBNull = False
        NameColumn.ColumnName = "Name"

        OwnerColumn.AllowDBNull = False
        OwnerColumn.ColumnName = "Owner"

        CreatedateColumn.ColumnName = "CreateDate"
        CreatedateColumn.DataType = GetType(System.DateTime)


        DataspaceColumn.ColumnName = "DataSpaceUsed"
        DataspaceColumn.DataType = GetType(System.Int32)

        RowsColumn.ColumnName = "Rows"
        RowsColumn.DataType = GetType(System.Int32)

        ID.ColumnName = "ID"
        ID.DataType = GetType(System.Int64)

        SQLScriptColumn.ColumnName = "SQLScript"
    End Sub

    ''' <summary>
    ''' Columns are named in their constructors; untyped ones such as Datatype, Default_Value
    ''' and Formula hold strings.
    ''' </summary>
    Private Sub CreateColumnTable(ByRef LocalDataset As DataSet)
        ' create Columns table 
        Dim TheColumnsTable As New DataTable
        Dim ObjectNameCol As New DataColumn("ObjectName")
        Dim ObjectOwnerCol As New DataColumn("ObjectOwner")
        Dim ObjectTypeCol As New DataColumn("ObjectType")
        Dim ColumnnameColumn As New System.Data.DataColumn("Name")

        ' Key, Allow_Nulls, Default_Object, Identity and Is_RowGUID are Boolean, so stored
        ' values must convert to True or False.
        Dim AllowKeyColumn As New System.Data.DataColumn("Key", GetType(System.Boolean))
        Dim DatatypeColumn As New System.Data.DataColumn("Datatype")

        Dim LengthColumn As New System.Data.DataColumn("Length", GetType(System.Int32))
        Dim PrecisionColumn As New System.Data.DataColumn("Precision", GetType(System.Int32))
        Dim ScaleColumn As New System.Data.DataColumn("Scale", GetType(System.Int32))
        Dim Allow_Nulls As New System.Data.DataColumn("Allow_Nulls", GetType(System.Boolean))
        Dim Default_ValueColumn As New System.Data.DataColumn("Default_Value")
        Dim Default_OwnerColumn As New System.Data.DataColumn("Default_Owner")
        Dim Default_ObjectColumn As New System.Data.DataColumn("Default_Object", GetType(System.Boolean))
        Dim Rule As New System.Data.DataColumn("Rule")
        Dim Rule_Owner As New System.Data.DataColumn("Rule_Owner")
        Dim Is_Identity As New System.Data.DataColumn("Identity", GetType(System.Boolean))
        ' Identity_Seed and Identity_Increment are Int32, so a seed or increment outside the
        ' Int32 range cannot be stored and the assignment throws.
        Dim IdentitySeedColumn As New System.Data.DataColumn("Identity_Seed", GetType(System.Int32))
        Dim IdentityIncrementColumn As New System.Data.DataColumn("Identity_Increment", GetType(System.Int32))
        Dim Is_RowGUIDColumn As New System.Data.DataColumn("Is_RowGUID", GetType(System.Boolean))
        Dim FormulaColumn As New System.Data.DataColumn("Formula")
        Dim DescriptionColumn As New System.Data.DataColumn("Description")
        Dim CollationColumn As New System.Data.DataColumn("Collation")

        LocalDataset.Tables.AddRange(New DataTable() {TheColumnsTable})
        ' This array puts Collation before Description, the reverse of the declarations, and
        ' that sets their ordinal order.
        TheColumnsTable.Columns.AddRange(New System.Data.DataColumn() {ObjectNameCol, ObjectOwnerCol, ObjectTypeCol, ColumnnameColumn, AllowKeyColumn, DatatypeColumn, LengthColumn, PrecisionColumn, ScaleColumn, Allow_Nulls, Default_ValueColumn, Default_OwnerColumn, Default_ObjectColumn, Rule, Rule_Owner, Is_Identity, IdentitySeedColumn, IdentityIncrementColumn, Is_RowGUIDColumn, FormulaColumn, CollationColumn, DescriptionColumn})
        ' The key is owner, object name and column name; ObjectType is outside it, so a column
        ' Id recorded for dbo.Orders under one object type clashes with the same column
        ' recorded under another type.
        TheColumnsTable.Constraints.Add("PrimaryKey", New DataColumn() {ObjectOwnerCol, ObjectNameCol, ColumnnameColumn}, True)
        TheColumnsTable.PrimaryKey = New DataColumn() {ObjectOwnerCol, ObjectNameCol, ColumnnameColumn}


        ' define table name
        TheColumnsTable.TableName = "Columns"

        ' define each column data type
        ObjectNameCol.AllowDBNull = False
        ObjectOwnerCol.AllowDBNull = False
        ColumnnameColumn.AllowDBNull = False

    End Sub

    ''' <summary>
    ''' One row per named constraint on a table; naming the table in its constructor means no
    ''' later rename is needed. The three-part key rejects a repeated constraint name on the
    ''' same owner and table.
    ''' </summary>
    Private Sub CreateConstraintsTable(ByRef LocalDataset As DataSet)
        ' create constraints table
        Dim TheConstraintsTable As New DataTable("Constraints")
        Dim TableNameColumn As New DataColumn("TableName")
        Dim TableOwnerColumn As New System.Data.DataColumn("TableOwner")
        Dim ConstraintNameColumn As New System.Data.DataColumn("ConstraintName")
        Dim TextColumn As New System.Data.DataColumn("Text")
        Dim CheckedColumn As New System.Data.DataColumn("Checked", GetType(System.Boolean))
        Dim ExcludeColumn As New System.Data.DataColumn("Exclude", GetType(System.Boolean))
        LocalDataset.Tables.AddRange(New DataTable() {TheConstraintsTable})
        TheConstraintsTable.Columns.AddRange(New System.Data.DataColumn() {TableNameColumn, TableOwnerColumn, ConstraintNameColumn, TextColumn, CheckedColumn, ExcludeColumn})
        TheConstraintsTable.Constraints.Add("PrimaryKey", New DataColumn() {TableNameColumn, TableOwnerColumn, ConstraintNameColumn}, True)
        TheConstraintsTable.PrimaryKey = New DataColumn() {TableNameColumn, TableOwnerColumn, ConstraintNameColumn}
        TableNameColumn.AllowDBNull = False
        TableOwnerColumn.AllowDBNull = False
        ConstraintNameColumn.AllowDBNull = False
    End Sub

    ''' <summary>
    ''' Keyed on Name plus Owner like the Tables table; CreateDate is typed DateTime here,
    ''' unlike in the Rules table, where it is a string.
    ''' </summary>
    Private Sub CreateDefaultsTable(ByRef LocalDataset As DataSet)
        ' create defaults table
        Dim TheDefaultsTable As New DataTable("Defaults")
        Dim NameColumn As New DataColumn("Name")
        Dim OwnerColumn As New DataColumn("Owner")
        Dim CreateDateColumn As New DataColumn("CreateDate", GetType(System.DateTime))
        Dim TextColumn As New DataColumn("Text")
        Dim SQLScriptColumn As New DataColumn("SQLScript")

        LocalDataset.Tables.AddRange(New DataTable() {TheDefaultsTable})
        TheDefaultsTable.Columns.AddRange(New System.Data.DataColumn() {NameColumn, OwnerColumn, CreateDateColumn, TextColumn, SQLScriptColumn})
        TheDefaultsTable.Constraints.Add("PrimaryKey", New DataColumn() {NameColumn, OwnerColumn}, True)
        TheDefaultsTable.PrimaryKey = New DataColumn() {NameColumn, OwnerColumn}
        NameColumn.AllowDBNull = False
        OwnerColumn.AllowDBNull = False
    End Sub

    ''' <summary>
    ''' There is no key and no non-null rule, so repeated dependency rows are accepted;
    ''' ParentDep and Sequence are the only typed columns. Owner is added before Name, and that
    ''' sets their ordinals.
    ''' </summary>
    Private Sub CreateDependantsTable(ByRef LocalDataset As DataSet)
        Dim TheDependantsTable As New DataTable("Dependants")
        Dim DepForColumn As New DataColumn("DepFor")
        Dim NameColumn As New DataColumn("Name")
        Dim OwnerColumn As New DataColumn("Owner")
        Dim ParentDepColumn As New DataColumn("ParentDep", GetType(System.Boolean))
        Dim SequenceColumn As New DataColumn("Sequence", GetType(System.Int32))
        Dim ObjectNameColumn As New DataColumn("ObjectName")
        Dim ObjectOwnerColumn As New DataColumn("ObjectOwner")
        Dim ObjectTypeColumn As New DataColumn("ObjectType")
        LocalDataset.Tables.AddRange(New DataTable() {TheDependantsTable})
        TheDependantsTable.Columns.AddRange(New System.Data.DataColumn() {DepForColumn, OwnerColumn, NameColumn, ParentDepColumn, SequenceColumn, ObjectNameColumn, ObjectOwnerColumn, ObjectTypeColumn})
    End Sub

    ''' <summary>
    ''' The three type and name pairs follow SQL Server's level0, level1 and level2 addressing
    ''' of extended properties, followed by the property name and value. There is no key, so the
    ''' same property can be added more than once.
    ''' </summary>
    Private Sub CreateExtendedPropertiesTable(ByRef LocalDataset As DataSet)

        Dim TheExtendedPropertiesTable As New DataTable("ExtendedProperties")
        Dim level0Type As New DataColumn("Level0Type")
        Dim level0Name As New DataColumn("Level0Name")
        Dim level1Type As New DataColumn("Level1Type")
        Dim level1Name As New DataColumn("Level1Name")
        Dim level2Type As New DataColumn("Level2Type")
        Dim level2Name As New DataColumn("Level2Name")
        Dim name As New DataColumn("Name")
        Dim valueColumn As New DataColumn("Value")
        LocalDataset.Tables.AddRange(New DataTable() {TheExtendedPropertiesTable})
        TheExtendedPropertiesTable.Columns.AddRange(New System.Data.DataColumn() {level0Type, level0Name, level1Type, level1Name, level2Type, level2Name, name, valueColumn})


    End Sub

    ''' <summary>
    ''' There is no key, so several rows may share one index Name on an object; Order is
    ''' Boolean, while ColumnOrder is untyped and holds strings.
    ''' </summary>
    Private Sub CreateIndexesTable(ByRef LocalDataset As DataSet)
        ' create indexes table
        Dim TheIndexesTable As New DataTable("Indexes")
        Dim ObjectTypeColumn As New DataColumn("ObjectType")
        Dim ObjectOwnerColumn As New DataColumn("ObjectOwner")
        Dim ObjectNameColumn As New DataColumn("ObjectName")
        Dim NameColumn As New DataColumn("Name")
        Dim SizeColumn As New DataColumn("Size", GetType(System.Int32))
        Dim FillFactorColumn As New DataColumn("FillFactor", GetType(System.Int32))
        Dim IsOnComputedColumn As New DataColumn("IsOnComputed", GetType(System.Boolean))
        Dim NoRecomputeColumn As New DataColumn("NoRecompute", GetType(System.Boolean))
        Dim ClusteredColumn As New DataColumn("Clustered", GetType(System.Boolean))
        Dim PrimaryKeyColumn As New DataColumn("PrimaryKey", GetType(System.Boolean))
        Dim UniqueIndexColumn As New DataColumn("UniqueIndex", GetType(System.Boolean))
        Dim UniqueConstraintColumn As New DataColumn("UniqueConstraint", GetType(System.Boolean))
        Dim PadColumn As New DataColumn("Pad", GetType(System.Boolean))
        Dim IgnoreDupColumn As New System.Data.DataColumn("Ignoredup", GetType(System.Boolean))
        Dim ColumnNameColumn As New DataColumn("ColumnName")
        Dim OrderColumn As New DataColumn("Order", GetType(System.Boolean))
        Dim ColumnOrderColumn As New DataColumn("ColumnOrder")
        Dim FileGroupColumn As New DataColumn("FileGroup", GetType(String))
        Dim SQLScriptColumn As New DataColumn("SQLScript")
        LocalDataset.Tables.AddRange(New DataTable() {TheIndexesTable})
        TheIndexesTable.Columns.AddRange(New System.Data.DataColumn() {ObjectTypeColumn, ObjectOwnerColumn, ObjectNameColumn, NameColumn, SizeColumn, FillFactorColumn, IsOnComputedColumn, NoRecomputeColumn, ClusteredColumn, PrimaryKeyColumn, UniqueIndexColumn, UniqueConstraintColumn, PadColumn, IgnoreDupColumn, ColumnNameColumn, OrderColumn, ColumnOrderColumn, FileGroupColumn, SQLScriptColumn})
    End Sub

    ''' <summary>
    ''' Each row carries the referenced table, column and key; with no key on the table, several
    ''' rows can share a Name. Order is a string column here, unlike Indexes, where it is
    ''' Boolean.
    ''' </summary>
    Private Sub CreateKeysTable(ByRef LocalDataset As DataSet)
        ' create foreign keys table
        Dim TheKeysTable As New DataTable("Keys")
        Dim ObjectOwnerColumn As New DataColumn("ObjectOwner")
        Dim ObjectNameColumn As New DataColumn("ObjectName")
        Dim nameColumn As New DataColumn("Name")
        Dim CheckedColumn As New DataColumn("Checked", GetType(System.Boolean))
        Dim ClusteredColumn As New DataColumn("Clustered", GetType(System.Boolean))
        Dim ExcludeReplicationColumn As New DataColumn("ExcludeReplication", GetType(System.Boolean))
        Dim FillFactorColumn As New DataColumn("FillFactor", GetType(System.Int32))
        Dim KeyColumnColumn As New DataColumn("KeyColumn")
        Dim ReferencedColumnColumn As New DataColumn("ReferencedColumn")
        Dim ReferencedTableNameColumn As New DataColumn("ReferencedTableName")
        Dim ReferencedTableOwnerColumn As New DataColumn("ReferencedTableOwner")
        Dim ReferencedKeyColumn As New DataColumn("ReferencedKey")
        Dim OrderColumn As New DataColumn("Order")
        LocalDataset.Tables.AddRange(New DataTable() {TheKeysTable})
        TheKeysTable.Columns.AddRange(New System.Data.DataColumn() {ObjectOwnerColumn, ObjectNameColumn, nameColumn, CheckedColumn, ClusteredColumn, ExcludeReplicationColumn, FillFactorColumn, KeyColumnColumn, ReferencedColumnColumn, ReferencedTableNameColumn, ReferencedTableOwnerColumn, ReferencedKeyColumn, OrderColumn})
    End Sub

    ' create rules table
    Private Sub CreateRulesTable(ByRef LocalDataset As DataSet)
        ' Every column is untyped, so CreateDate is stored as text here, unlike in Tables and
        ' Defaults.
        Dim TheRulesTable As New DataTable("Rules")
        Dim nameColumn As New DataColumn("Name")
        Dim OwnerColumn As New DataColumn("Owner")
        Dim CreateDateColumn As New DataColumn("CreateDate")
        Dim TextColumn As New DataColumn("Text")
        Dim SQLScriptColumn As New DataColumn("SQLScript")
        LocalDataset.Tables.AddRange(New DataTable() {TheRulesTable})
        TheRulesTable.Columns.AddRange(New System.Data.DataColumn() {nameColumn, OwnerColumn, CreateDateColumn, TextColumn, SQLScriptColumn})
    End Sub


    ''' <summary>
    ''' Every column, ID, Encrypted and StartUp included, is untyped and holds strings; there is
    ''' no key.
    ''' </summary>
    Private Sub CreateStoredProceduresTable(ByRef LocalDataset As DataSet)
        ' create StoredProcedures table
        Dim TheStoredProceduresTable As New DataTable("StoredProcedures")

        Dim IDColumn As New DataColumn("ID")
        Dim nameColumn As New DataColumn("Name")

        Dim CreateDateColumn As New DataColumn("CreateDate")
        Dim EncryptedColumn As New DataColumn("Encrypted")
        Dim StartUpColumn As New DataColumn("StartUp")

        Dim SQLScriptColumn As New DataColumn("SQLScript")
        Dim OwnerColumn As New DataColumn("Owner")
        LocalDataset.Tables.AddRange(New DataTable() {TheStoredProceduresTable})
        ' Owner is placed third in the array though declared last, so the ordinals run ID,
        ' Name, Owner.
        TheStoredProceduresTable.Columns.AddRange(New System.Data.DataColumn() {IDColumn, nameColumn, OwnerColumn, CreateDateColumn, EncryptedColumn, StartUpColumn, SQLScriptColumn})
    End Sub

    ' create StoredProceduresParameters table
    Private Sub CreateStoredProceduresParametersTable(ByRef LocalDataset As DataSet)
        ' Shares the column name ID with StoredProcedures, but no DataRelation links the two
        ' tables, so matching parameters to procedures is left to the code that reads both.
        ' Order and ParameterLength are strings.
        Dim TheStoredProceduresParametersTable As New DataTable("StoredProceduresParameters")
        Dim IDColumn As New DataColumn("ID")
        Dim OrderColumn As New DataColumn("Order")
        Dim ParameterNameColumn As New DataColumn("ParameterName")
        Dim ParameterTypeColumn As New DataColumn("ParameterType")
        Dim ParameterLengthColumn As New DataColumn("ParameterLength")
        Dim OutputParameterColumn As New DataColumn("OutputParameter")
        LocalDataset.Tables.AddRange(New DataTable() {TheStoredProceduresParametersTable})
        TheStoredProceduresParametersTable.Columns.AddRange(New System.Data.DataColumn() {IDColumn, OrderColumn, ParameterNameColumn, ParameterTypeColumn, ParameterLengthColumn, OutputParameterColumn})
    End Sub

    ' create triggers table
    Private Sub CreateTriggersTable(ByRef LocalDataset As DataSet)
        ' Insert, Update and Delete are untyped, so they hold strings rather than Booleans;
        ' there is no key, so duplicate trigger rows are accepted.
        Dim TheTriggersTable As New DataTable("Triggers")
        Dim TriggerForColumn As New DataColumn("TriggerFor")
        Dim TriggerForOwnerColumn As New DataColumn("TriggerForOwner")
        Dim TriggerForNameColumn As New DataColumn("TriggerForName")
        Dim TriggerNameColumn As New DataColumn("TriggerName")
        Dim TriggerOwnerColumn As New DataColumn("TriggerOwner")
        Dim CreateDateColumn As New DataColumn("CreateDate")
        Dim InsertColumn As New DataColumn("Insert")
        Dim UpdateColumn As New DataColumn("Update")
        Dim DeleteColumn As New DataColumn("Delete")
        Dim TypeColumn As New DataColumn("Type")
        Dim SQLScriptColumn As New DataColumn("SQLScript")

        LocalDataset.Tables.AddRange(New DataTable() {TheTriggersTable})
        TheTriggersTable.Columns.AddRange(New System.Data.DataColumn() {TriggerForColumn, TriggerForOwnerColumn, TriggerForNameColumn, TriggerNameColumn, TriggerOwnerColumn, CreateDateColumn, InsertColumn, UpdateColumn, DeleteColumn, TypeColumn, SQLScriptColumn})
    End Sub

    ''' <summary>
    ''' All thirteen columns are untyped strings and there is no key, so AllowNulls and
    ''' AllowIdentity hold text rather than Boolean.
    ''' </summary>
    Private Sub CreateUserDataTypesTable(ByRef LocalDataset As DataSet)
        Dim TheUserDataTypesTable As DataTable = New DataTable("UserDataTypes")
        Dim udtnameColumn As DataColumn = New DataColumn("Name")
        Dim SystemcolumnOwnerColumn As DataColumn = New DataColumn("Owner")
        Dim AllowNullsColumn As DataColumn = New DataColumn("AllowNulls")
        Dim AllowIdentityColumn As DataColumn = New DataColumn("AllowIdentity")
        Dim BaseTypeColumn As DataColumn = New DataColumn("BaseType")
        Dim LengthColumn As DataColumn = New DataColumn("Length")
        Dim NumericPrecisionColumn As DataColumn = New DataColumn("NumericPrecision")
        Dim NumericScaleColumn As DataColumn = New DataColumn("NumericScale")
        Dim RuleColumn As DataColumn = New DataColumn("Rule")
        Dim RuleOwnerColumn As DataColumn = New DataColumn("RuleOwner")
        Dim DefaultColumn As DataColumn = New DataColumn("Default")
        Dim DefaultOwnerColumn As DataColumn = New DataColumn("DefaultOwner")
        Dim SQlScriptColumn As DataColumn = New DataColumn("SQLScript")

        LocalDataset.Tables.AddRange(New DataTable() {TheUserDataTypesTable})
        TheUserDataTypesTable.Columns.AddRange(New System.Data.DataColumn() {udtnameColumn, SystemcolumnOwnerColumn, AllowNullsColumn, AllowIdentityColumn, BaseTypeColumn, LengthColumn, NumericPrecisionColumn, NumericScaleColumn, RuleColumn, RuleOwnerColumn, DefaultColumn, DefaultOwnerColumn, SQlScriptColumn})
    End Sub

    ' create UserDefinedFunctions table
    Private Sub CreateUserDefinedFunctionsTable(ByRef LocalDataset As DataSet)
        ' ID is declared third but added first, which makes it ordinal 0; all columns are
        ' untyped and there is no key.
        Dim TheTUserDefinedFunctionsTable As New DataTable("UserDefinedFunctions")
        Dim nameColumn As New DataColumn("Name")
        Dim ownerColumn As New DataColumn("Owner")
        Dim idColumn As New DataColumn("ID")
        Dim CreateDateColumn As New DataColumn("CreateDate")
        Dim EncryptedColumn As New DataColumn("Encrypted")
        Dim IsDeterministicColumn As New DataColumn("IsDeterministic")
        Dim IsSchemaBoundColumn As New DataColumn("IsSchemaBound")
        Dim TypeColumn As New DataColumn("Type")
        Dim SQLScriptColumn As New DataColumn("SQLScript")

        LocalDataset.Tables.AddRange(New DataTable() {TheTUserDefinedFunctionsTable})
        TheTUserDefinedFunctionsTable.Columns.AddRange(New System.Data.DataColumn() {idColumn, nameColumn, ownerColumn, CreateDateColumn, EncryptedColumn, IsDeterministicColumn, IsSchemaBoundColumn, TypeColumn, SQLScriptColumn})
    End Sub

    ' create views table
    Private Sub CreateViewsTable(ByRef LocalDataset As DataSet)
        ' Builds the Views table; Verified and ViewProblem are untyped like the rest, and
        ' there is no key.
        Dim TheKeysTable As New DataTable("Views")
        Dim nameColumn As New DataColumn("Name")
        Dim OwnerColumn As New DataColumn("Owner")
        Dim CreateDateColumn As New DataColumn("CreateDate")
        Dim SQLScriptColumn As New DataColumn("SQLScript")
        Dim VerifiedColumn As New DataColumn("Verified")
        Dim ViewProblemColumn As New DataColumn("ViewProblem")
        LocalDataset.Tables.AddRange(New DataTable() {TheKeysTable})
        TheKeysTable.Columns.AddRange(New System.Data.DataColumn() {nameColumn, OwnerColumn, CreateDateColumn, SQLScriptColumn, VerifiedColumn, ViewProblemColumn})
    End Sub

    ''' <summary>
    ''' Adds the sixteen tables in a fixed order, polling MSSQL.HasCanceled after each one. A
    ''' cancel stops further tables but keeps those already added, and BuildDataSet then checks
    ''' the same flag and returns Nothing if it is still set.
    ''' </summary>
    Private Sub CreateTableStructure(ByRef LocalDataset As DataSet)

        ' Sets the dataset's locale to the Australian English culture; this governs
        ' culture-sensitive string comparison, sorting and filtering in its tables whatever
        ' the machine's culture is.
        LocalDataset.Locale = New System.Globalization.CultureInfo("en-AU")

        ' create database table
        CreateDatabaseTable(LocalDataset)

        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            ' Leaving here keeps only the Databases table.
            Exit Sub
        End If

        ' create column table
        CreateColumnTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create table table
        CreateTableTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create constraints table
        CreateConstraintsTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create defaults table
        CreateDefaultsTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create Dependants table
        CreateDependantsTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create ExtendedProperty table
        CreateExtendedPropertiesTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create indexes table
        CreateIndexesTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create foreign keys table
        CreateKeysTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create rules table
        CreateRulesTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create StoredProcedures table
        CreateStoredProceduresTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create StoredProceduresParameters table
        CreateStoredProceduresParametersTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create triggers table
        CreateTriggersTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create UserDataTypes table
        CreateUserDataTypesTable(LocalDataset)
        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create UserDefinedFunctions table
        CreateUserDefinedFunctionsTable(LocalDataset)

        ' exit if cancel
        If MSSQL.HasCanceled = True Then
            Exit Sub
        End If

        ' create views table
        CreateViewsTable(LocalDataset)

    End Sub

    ''' <summary>
    ''' SQL-DMO is used here only to connect and read the database's compatibility level, while
    ''' the filling is delegated. LocalDataset is ByRef so that this method can hand Nothing
    ''' back to the caller.
    ''' </summary>
    Private Sub Process_DataBase(ByRef LocalDataset As DataSet, ByVal DatabaseServerName As String, ByVal DatabaseName As String, ByVal UserID As String, ByVal Password As String)

        ' build databases
        Dim SQLDMOApp As SQLDMO.SQLServer
        SQLDMOApp = New SQLDMO.SQLServer

        With SQLDMOApp

            ' set the timeout period
            .LoginTimeout = CYVETO.SQLAuditor.Common.Configuration.ConnectionTimeout

            Try
                ' connect to server
                If UserID.Trim.Length > 0 Then
                    .LoginSecure = False
                    .Connect(DatabaseServerName, UserID, Password)
                Else
                    .LoginSecure = True
                    .Connect(DatabaseServerName)
                End If

            Catch ex2 As SqlException
                ' Only these two message texts are acted on: the caller's dataset is cleared
                ' and the method returns quietly. Any other SqlException is not rethrown, so
                ' execution carries on to the database lookup below.
                If (ex2.Message.IndexOf("EXCEPTION_ACCESS_VIOLATION") >= 0 OrElse ex2.Message.IndexOf("EXCEPTION_PRIV_INSTRUCTION") >= 0) Then
                    LocalDataset = Nothing
                    Exit Sub
                End If
            Catch ex3 As Exception
                If (ex3.Message.IndexOf("EXCEPTION_ACCESS_VIOLATION") >= 0 OrElse ex3.Message.IndexOf("EXCEPTION_PRIV_INSTRUCTION") >= 0) Then
                    LocalDataset = Nothing
                    Exit Sub
                End If
                ' Other failures become a login error. For server SRV1 the message reads
                ' "Failed to login to Server SRV1:", then a blank line, the original message,
                ' a line break and the inner exception's text, which is empty when there is
                ' none.
                Throw New Exception(String.Format("Failed to login to Server {0}:{1}{1}{2}{1}{3}", DatabaseServerName, Environment.NewLine, ex3.Message, ex3.InnerException))
            End Try

            ' does database exists
            Dim DmoClosed As Boolean = False
            Try

                ' Looking up a name that is not on the server throws, and the Catch below
                ' reports that as a missing database. Each delegating branch first closes this
                ' SQL-DMO connection, so the processor works from the server name and
                ' credentials it is given.
                Select Case .Databases.Item(DatabaseName).CompatibilityLevel

                    ' Level 60, like level 65, is not processed and raises the same error.
                    Case SQLDMO.SQLDMO_COMP_LEVEL_TYPE.SQLDMOCompLvl_60

                        Throw New Exception("Database  " & DatabaseName & " is not a version 7, 2000 or 2005 database ")

                    Case SQLDMO.SQLDMO_COMP_LEVEL_TYPE.SQLDMOCompLvl_65

                        ' The Catch at the end of this method rewraps this exception, so the
                        ' caller sees "Database  Sales does not exist on this server SRV1",
                        ' then a line break and this text.
                        Throw New Exception("Database  " & DatabaseName & " is not a version 7, 2000 or 2005 database ")


                    Case SQLDMO.SQLDMO_COMP_LEVEL_TYPE.SQLDMOCompLvl_70

                        ' disconnect from server
                        .Close()
                        DmoClosed = True
                        ' Level 70 goes to MS_SQL_7 with the same dataset, server, database
                        ' and credentials.
                        Dim On7server As New MS_SQL_7
                        Dim ValueonDb As Boolean = On7server.ProcessDB(LocalDataset, DatabaseServerName, DatabaseName, UserID, Password)

                    Case SQLDMO.SQLDMO_COMP_LEVEL_TYPE.SQLDMOCompLvl_80

                        ' disconnect from server
                        .Close()
                        DmoClosed = True
                        ' Level 80 goes to MS_SQL_2000.
                        Dim On2000server As New MS_SQL_2000
                        Dim ValueonDb As Boolean = On2000server.ProcessDB(LocalDataset, DatabaseServerName, DatabaseName, UserID, Password)

                    ' Every level not listed above is also handed to MS_SQL_2000.
                    Case Else
                        ' disconnect from server
                        .Close()
                        DmoClosed = True
                        Dim On2000server As New MS_SQL_2000
                        Dim ValueonDb As Boolean = On2000server.ProcessDB(LocalDataset, DatabaseServerName, DatabaseName, UserID, Password)

                End Select


            Catch ex As Exception
                If Not DmoClosed Then .Close()
                ' Exceptions from the processors land here as well and carry the same "does
                ' not exist" wording, followed by their own message; the original exception is
                ' attached as the inner exception.
                Throw New Exception("Database  " & DatabaseName & " does not exist on this server " & DatabaseServerName & vbCrLf & ex.Message, ex)
            End Try

        End With

    End Sub

    Public Function IsSQLServer2005(ByVal ConnString As String) As Boolean
        Dim conn As SqlClient.SqlConnection = Nothing

        Try
            Dim chkVerCommand As String = "SELECT @@VERSION"

            conn = New SqlClient.SqlConnection(ConnString)
            Dim m_VersionCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(chkVerCommand, conn)

            ' The connection is opened inside Try so that the Finally closes it whether the
            ' version test returns or throws.
            conn.Open()
            Dim ReturnVer As Object = m_VersionCommand.ExecuteScalar
            Dim VersionText As String = CStr(ReturnVer)
            ' Substring(28, 1) needs at least 29 characters; with fewer it throws
            ' ArgumentOutOfRangeException, which the empty Catch turns into False.
            If Char.IsNumber(CChar(VersionText.Substring(28, 1))) Then
                Return True
            Else
                Return False
            End If

        Catch
        Finally
            ' This runs even after the Return statements inside Try, so the connection is
            ' closed on every path that opened it.
            If Not conn Is Nothing AndAlso conn.State = ConnectionState.Open Then
                conn.Close()
            End If
        End Try

        ' Reached only when the Try was left through the Catch.
        Return False
    End Function

End Class
