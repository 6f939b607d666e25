Imports SQLDMO

''' <summary>
''' Copies the schema of one SQL Server 2000 database into a DataSet the caller supplies. It uses
''' SQL-DMO objects and builds every row with NewRow and named columns, so the DataSet must already
''' hold tables such as Tables, Columns, Keys, Constraints, Indexes, Views, Triggers,
''' StoredProcedures, StoredProceduresParameters, UserDefinedFunctions, Dependants, Defaults, Rules,
''' UserDataTypes and Databases, with matching column names.
''' </summary>
Friend Class MS_SQL_2000

    ''' <summary>
    ''' One flattened row from an SQL-DMO dependency result, built by ProcessDepList. Type holds the
    ''' raw SQL-DMO object type code, and callers pass it through ConvertObjectType before storing
    ''' it.
    ''' </summary>
    Friend Structure DepInformationType
        Dim Owner As String
        Dim Name As String
        Dim Type As Integer
        ''' <summary>
        ''' Filled from the sequence column of the dependency result, whose column position depends
        ''' on which layout ProcessDepList detects. Every Process function copies it unchanged into
        ''' the Dependants "Sequence" column.
        ''' </summary>
        Dim Sqeuence As Integer
    End Structure

#Region "MS_SQL"
    ''' <summary>
    ''' Entry point. It connects, runs the per-object-kind steps in a fixed order (database row,
    ''' tables, views, procedures, functions, defaults, rules, user types) and always disconnects in
    ''' Finally. Each step runs only while the previous ones returned True, so a failure in one step
    ''' skips all later steps. The shared MSSQL.HasCanceled flag is polled between steps and returns
    ''' False at once.
    ''' </summary>
    Friend Function ProcessDB( _
    ByRef LocalDataset As DataSet, _
    ByVal DatabaseServerName As String, _
    ByVal DatabaseName As String, _
    ByVal UserID As String, _
    ByVal Password As String) As Boolean

        Dim DatabaseExist As Boolean
        ' Obtained from the connected server's Databases collection and passed ByRef into every
        ' step. All object enumeration below goes through this one reference.
        Dim SQLSerervDatabase As Database2
        ' Created here and never exposed, so the Finally block below is its only place of
        ' disconnection.
        Dim SQLServer As New SQLServer2
        Try

            ' connect to server ''''
            If UserID.Trim.Length > 0 Then
                SQLServer.LoginSecure = False
                Try
                    SQLServer.Connect(DatabaseServerName, UserID, Password)
                Catch exp As Exception
                    ' Rethrows with the server name prepended to the driver message, so the caller
                    ' can tell which server failed. Only the original exception's InnerException
                    ' is chained, not the original exception itself.
                    Throw New Exception("Failed to login to Server " & DatabaseServerName & vbCrLf & exp.Message, exp)
                End Try ' end connect to server 
            Else
                SQLServer.LoginSecure = True
                Try
                    SQLServer.Connect(DatabaseServerName)
                Catch exp As Exception
                    Throw New Exception("Failed to login to Server " & DatabaseServerName & vbCrLf & exp.Message, exp)
                End Try
            End If ' end connect to server    
            ' Doubles as the running success flag for the whole chain: each step's Boolean result
            ' overwrites it, and later steps test it before running.
            DatabaseExist = False
            ' Looked up by name. This call sits outside the login Try blocks, so any exception
            ' here propagates to the caller, after the Finally block has disconnected.
            SQLSerervDatabase = SQLServer.Databases.Item(DatabaseName)
            ' Must run first because it writes the single Databases row. A False here (for example
            ' a missing Databases table in the DataSet) stops every later step.
            DatabaseExist = ProcessDatabase_for_2000(SQLSerervDatabase, LocalDataset, DatabaseServerName, DatabaseName)

            ' The same cancel check repeats after every step. A cancellation raised inside a step
            ' makes that step return False, and this check then returns False before the next step
            ' starts.
            If MSSQL.HasCanceled Then
                Return False
            End If

            ' Tables come before views and routines, so Columns, Indexes and Triggers rows for
            ' tables are added before those of views.
            If DatabaseExist Then
                DatabaseExist = ProcessTables_for_2000(SQLSerervDatabase, LocalDataset)
            End If

            If MSSQL.HasCanceled Then
                Return False
            End If

            If DatabaseExist Then
                DatabaseExist = ProcessViews_for_2000(SQLSerervDatabase, LocalDataset)
            End If

            If MSSQL.HasCanceled Then
                Return False
            End If

            If DatabaseExist Then
                DatabaseExist = ProcessStoredProcedures_for_2000(SQLSerervDatabase, LocalDataset)
            End If

            If MSSQL.HasCanceled Then
                Return False
            End If

            If DatabaseExist Then
                DatabaseExist = ProcessUserDefinedFunction_For_2000(SQLSerervDatabase, LocalDataset)
            End If

            If MSSQL.HasCanceled Then
                Return False
            End If

            If DatabaseExist Then
                DatabaseExist = ProcessDefaults_for_2000(SQLSerervDatabase, LocalDataset)
            End If

            If MSSQL.HasCanceled Then
                Return False
            End If

            If DatabaseExist Then
                DatabaseExist = ProcessRules_for_2000(SQLSerervDatabase, LocalDataset)
            End If

            If MSSQL.HasCanceled Then
                Return False
            End If

            If DatabaseExist Then
                DatabaseExist = ProcessUserDataType_for_2000(SQLSerervDatabase, LocalDataset)
            End If

        Finally
            ' Runs on every exit path, including the early cancel returns and exceptions from the
            ' login blocks, so the SQL-DMO connection never outlives this call.
            SQLServer.DisConnect()
            SQLServer.Close()
        End Try
        Return DatabaseExist

    End Function

    ''' <summary>
    ''' Adds one UserDefinedFunctions row per non-system function, plus parameter and output rows in
    ''' the shared StoredProceduresParameters table, and child and parent rows in Dependants. Any
    ''' exception outside the inner handlers makes the whole step return False, and the rows already
    ''' added stay in the DataSet.
    ''' </summary>
    Private Function ProcessUserDefinedFunction_For_2000(ByRef SQLSerervDatabase As Database2, ByRef LocalDataset As DataSet) As Boolean

        Try
            If MSSQL.HasCanceled Then
                Return False
            End If

            For Each UserDefinedFunction As UserDefinedFunction In SQLSerervDatabase.UserDefinedFunctions
                If MSSQL.HasCanceled Then
                    Return False
                End If

                ' System functions are skipped entirely: they get no row, no parameters and no
                ' dependencies.
                If Not UserDefinedFunction.SystemObject Then

                    Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", UserDefinedFunction.Owner, "FUNCTION", UserDefinedFunction.Name, "", "")
                    Dim SrSProduresRow As DataRow = LocalDataset.Tables("UserDefinedFunctions").NewRow
                    SrSProduresRow.Item("ID") = UserDefinedFunction.ID
                    SrSProduresRow.Item("Name") = UserDefinedFunction.Name
                    SrSProduresRow.Item("Owner") = UserDefinedFunction.Owner
                    SrSProduresRow.Item("CreateDate") = UserDefinedFunction.CreateDate
                    SrSProduresRow.Item("Encrypted") = UserDefinedFunction.Encrypted
                    SrSProduresRow.Item("IsDeterministic") = UserDefinedFunction.IsDeterministic
                    SrSProduresRow.Item("IsSchemaBound") = UserDefinedFunction.IsSchemaBound

                    ' Maps the SQL-DMO function type code to display text. Only 1, 2 and 3 are
                    ' recognised, and any other code becomes "Unknown function type". For example,
                    ' Type 3 gives "Inline function".
                    Select Case UserDefinedFunction.Type
                        Case 3
                            SrSProduresRow.Item("Type") = "Inline function"
                        Case 1
                            SrSProduresRow.Item("Type") = "Scalar function"
                        Case 2
                            SrSProduresRow.Item("Type") = "Table function"
                        Case Else
                            SrSProduresRow.Item("Type") = "Unknown function type"
                    End Select
                    ' Scripting can fail per object. The failure is contained here and "Error
                    ' scripting object" is stored instead, so one unscriptable function does not
                    ' abort the whole step.
                    Try
                        SrSProduresRow.Item("SQLScript") = UserDefinedFunction.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)
                    Catch
                        SrSProduresRow.Item("SQLScript") = "Error scripting object"
                    End Try
                    ' The function row is added before its parameters, so a later cancel or COM
                    ' failure leaves a function row that may have only some of its parameter rows.
                    LocalDataset.Tables("UserDefinedFunctions").Rows.Add(SrSProduresRow)

                    Dim UdfResult As SQLDMO.QueryResults
                    Dim R As Integer
                    Try
                        ' EnumParameters result columns as read here: 1 is the name, 2 the type, 3
                        ' the length and 4 the order. Rows and columns are 1-based, so an empty
                        ' result (Rows = 0) skips the loop.
                        UdfResult = UserDefinedFunction.EnumParameters
                        For R = 1 To UdfResult.Rows
                            If MSSQL.HasCanceled Then
                                Return False
                            End If
                            Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", UserDefinedFunction.Owner, "FUNCTION", UserDefinedFunction.Name, "PARAMETER", UdfResult.GetColumnString(R, 1))
                            Dim ParamRow As DataRow = LocalDataset.Tables("StoredProceduresParameters").NewRow
                            ' Parameters of functions and procedures share one table and are told
                            ' apart only by the object ID stored here.
                            ParamRow.Item("ID") = UserDefinedFunction.ID
                            ParamRow.Item("Order") = UdfResult.GetColumnLong(R, 4)
                            ParamRow.Item("ParameterName") = UdfResult.GetColumnString(R, 1)
                            ParamRow.Item("ParameterType") = UdfResult.GetColumnString(R, 2)
                            ParamRow.Item("ParameterLength") = UdfResult.GetColumnLong(R, 3)
                            ' Input parameters are always flagged False here, unlike procedures,
                            ' where the flag comes from result column 5.
                            ParamRow.Item("OutputParameter") = False
                            LocalDataset.Tables("StoredProceduresParameters").Rows.Add(ParamRow)
                        Next

                        ' EnumOutputs lists what the function returns, using the same column
                        ' layout as EnumParameters. Every row is stored with OutputParameter True.
                        UdfResult = UserDefinedFunction.EnumOutputs
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        For R = 1 To UdfResult.Rows
                            If MSSQL.HasCanceled Then
                                Return False
                            End If
                            Dim ParamRow As DataRow = LocalDataset.Tables("StoredProceduresParameters").NewRow
                            ParamRow.Item("ID") = UserDefinedFunction.ID
                            ParamRow.Item("Order") = UdfResult.GetColumnLong(R, 4)
                            ParamRow.Item("ParameterName") = UdfResult.GetColumnString(R, 1)
                            ' An output with a blank name is the function's own return value and
                            ' is stored under the fixed name "@RETURN_VALUE". The
                            ' extended-property lookup below still uses the original blank name.
                            If UdfResult.GetColumnString(R, 1) = "" Then
                                ParamRow.Item("ParameterName") = "@RETURN_VALUE"
                            End If
                            Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", UserDefinedFunction.Owner, "FUNCTION", UserDefinedFunction.Name, "COLUMN", UdfResult.GetColumnString(R, 1))
                            ParamRow.Item("ParameterType") = UdfResult.GetColumnString(R, 2)
                            ParamRow.Item("ParameterLength") = UdfResult.GetColumnLong(R, 3)
                            ParamRow.Item("OutputParameter") = True
                            LocalDataset.Tables("StoredProceduresParameters").Rows.Add(ParamRow)
                        Next

                    Catch exp As System.Runtime.InteropServices.COMException
                    End Try
                    Dim i As Integer = 0
                    If MSSQL.HasCanceled Then
                        Return False
                    End If
                    ' Children dependencies are stored with ParentDep False and parents with
                    ' ParentDep True. ProcessDepList leaves index 0 as an unused placeholder, so
                    ' the loops run from 1 to UBound, and an empty result (UBound 0) adds nothing.
                    Dim ProcedureDepInformation() As DepInformationType = ProcessDepList(UserDefinedFunction.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children))
                    For i = 1 To UBound(ProcedureDepInformation)
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                        DepRow.Item("DepFor") = "UserDefinedFunction"
                        DepRow.Item("Owner") = UserDefinedFunction.Owner
                        DepRow.Item("Name") = UserDefinedFunction.Name
                        DepRow.Item("ParentDep") = False
                        DepRow.Item("ObjectName") = ProcedureDepInformation(i).Name
                        DepRow.Item("ObjectOwner") = ProcedureDepInformation(i).Owner
                        DepRow.Item("Sequence") = ProcedureDepInformation(i).Sqeuence
                        ' Converts the SQL-DMO type code into the local numbering. For example,
                        ' raw 16 is stored as 4 and an unlisted code is stored as 99.
                        DepRow.Item("ObjectType") = ConvertObjectType(ProcedureDepInformation(i).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                    Next

                    If MSSQL.HasCanceled Then
                        Return False
                    End If
                    ProcedureDepInformation = ProcessDepList(UserDefinedFunction.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents))
                    For i = 1 To UBound(ProcedureDepInformation)
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                        DepRow.Item("DepFor") = "UserDefinedFunction"
                        DepRow.Item("Owner") = UserDefinedFunction.Owner
                        DepRow.Item("Name") = UserDefinedFunction.Name
                        DepRow.Item("ParentDep") = True
                        DepRow.Item("ObjectName") = ProcedureDepInformation(i).Name
                        DepRow.Item("ObjectOwner") = ProcedureDepInformation(i).Owner
                        DepRow.Item("Sequence") = ProcedureDepInformation(i).Sqeuence
                        DepRow.Item("ObjectType") = ConvertObjectType(ProcedureDepInformation(i).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                    Next

                End If
            Next
            ' Reached only when every non-system function has been processed without an uncaught
            ' exception or a cancel.
            Return True
        Catch exp As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Translates an SQL-DMO object type code into the numbering stored in Dependants.ObjectType.
    ''' Codes not listed below fall through and keep the initial 99, so for example an input of 2
    ''' returns 99 while 4096 returns 8.
    ''' </summary>
    Friend Function ConvertObjectType(ByVal ObjectType As Long) As Long
        Dim tempType As Long = 99
        Select Case ObjectType
            Case 8 : tempType = 1 'STORED_PROCEDURE       
            Case 4 : tempType = 3 'VIEW                             
            Case 256 : tempType = 2 'USER                            
            Case 16 : tempType = 4 'FUNCTION                    
            Case 1 : tempType = 5 'TABLE
            Case 64 : tempType = 6 'DEFAULT 
            Case 128 : tempType = 7 'RULE
            Case 4096 : tempType = 8 'UDT
        End Select
        Return tempType

    End Function

    ''' <summary>
    ''' Flattens every result set of an SQL-DMO dependency query into one array. Slot 0 stays empty
    ''' and real entries start at index 1, which is why all callers loop from 1 to UBound. For
    ''' example, two result sets of 2 and 3 rows give UBound 5 and entries 1 to 5.
    ''' </summary>
    Friend Function ProcessDepList(ByVal DepQueryResults As QueryResults) As DepInformationType()
        Dim RS As Integer
        Dim i As Integer
        ' Declared with a single element, index 0, which is never filled. An empty query therefore
        ' returns an array with UBound 0, not an empty array.
        Dim DepInfo(0) As DepInformationType
        For RS = 1 To DepQueryResults.ResultSets
            ' Switches the active result set so that Rows, ColumnName and GetColumn* below read
            ' from set RS.
            DepQueryResults.CurrentResultSet = RS
            For i = 1 To DepQueryResults.Rows
                ' Grows the array by one for every row, so n rows cost n reallocations and copies.
                ReDim Preserve DepInfo(UBound(DepInfo) + 1)
                ' The column layout is detected from the name of the first column of the current
                ' result set. A layout whose first column is not one of the three handled names
                ' still gets a slot but leaves it at default values.
                Select Case DepQueryResults.ColumnName(1)
                    Case "oObjName"
                        DepInfo(UBound(DepInfo)).Name = DepQueryResults.GetColumnString(i, 1)
                        DepInfo(UBound(DepInfo)).Owner = DepQueryResults.GetColumnString(i, 2)
                        DepInfo(UBound(DepInfo)).Sqeuence = DepQueryResults.GetColumnLong(i, 3)
                        ' The type arrives as a string and is parsed with Integer.Parse. A
                        ' non-numeric value throws, and the calling step's Try then returns False.
                        DepInfo(UBound(DepInfo)).Type = Integer.Parse(DepQueryResults.GetColumnString(i, 4))
                    Case "oOwner"
                        DepInfo(UBound(DepInfo)).Name = DepQueryResults.GetColumnString(i, 2)
                        DepInfo(UBound(DepInfo)).Owner = DepQueryResults.GetColumnString(i, 1)
                        DepInfo(UBound(DepInfo)).Sqeuence = DepQueryResults.GetColumnLong(i, 3)
                        DepInfo(UBound(DepInfo)).Type = Integer.Parse(DepQueryResults.GetColumnString(i, 4))
                    ' In this layout the type comes first, and name, owner and sequence are
                    ' shifted one column to the right compared with the other two layouts.
                    Case "oType"
                        DepInfo(UBound(DepInfo)).Name = DepQueryResults.GetColumnString(i, 2)
                        DepInfo(UBound(DepInfo)).Owner = DepQueryResults.GetColumnString(i, 3)
                        DepInfo(UBound(DepInfo)).Sqeuence = DepQueryResults.GetColumnLong(i, 4)
                        DepInfo(UBound(DepInfo)).Type = Integer.Parse(DepQueryResults.GetColumnString(i, 1))
                End Select
            Next
        Next
        Return DepInfo
    End Function

    ''' <summary>
    ''' Adds one Views row per non-system view, plus its index rows, column rows, dependency rows
    ''' and trigger rows with their dependencies. An exception outside the column loop makes the
    ''' step return False.
    ''' </summary>
    Private Function ProcessViews_for_2000(ByRef SQLSerervDatabase As Database2, ByRef LocalDataset As DataSet) _
        As Boolean
        Dim ThisView As View2
        Try
            For Each ThisView In SQLSerervDatabase.Views
                If MSSQL.HasCanceled Then
                    Return False
                End If
                If Not ThisView.SystemObject Then

                    Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", ThisView.Owner, "View", ThisView.Name, "", "")
                    Dim ViewRow As DataRow = LocalDataset.Tables("Views").NewRow
                    ViewRow.Item("Name") = ThisView.Name
                    ViewRow.Item("Owner") = ThisView.Owner
                    ViewRow.Item("CreateDate") = ThisView.CreateDate
                    ViewRow.Item("SQLScript") = ThisView.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)
                    ' Starts as verified with an empty problem text. The column loop below
                    ' overwrites both if reading any column fails.
                    ViewRow.Item("Verified") = True
                    ViewRow.Item("ViewProblem") = ""

                    Dim ThisIndex As Index2
                    Dim ThisColumn As Column2
                    ' Views with indexes (indexed views) produce one Indexes row per indexed
                    ' column, in the same layout as table indexes, with ObjectType "View".
                    For Each ThisIndex In ThisView.Indexes
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", ThisView.Owner, "View", ThisView.Name, "INDEX", ThisIndex.Name)
                        ' Restarts at 0 for each index and is incremented before use, so the first
                        ' indexed column gets ColumnOrder 1.
                        Dim ColumnOrder As Integer = 0
                        For Each ThisColumn In ThisIndex.ListIndexedColumns
                            If MSSQL.HasCanceled Then
                                Return False
                            End If
                            ColumnOrder += 1
                            Dim IndexesRow As DataRow = LocalDataset.Tables("Indexes").NewRow
                            IndexesRow.Item("ObjectType") = "View"
                            IndexesRow.Item("ObjectOwner") = ThisView.Owner
                            IndexesRow.Item("ObjectName") = ThisView.Name
                            IndexesRow.Item("Name") = ThisIndex.Name
                            IndexesRow.Item("Size") = ThisIndex.SpaceUsed
                            IndexesRow.Item("FillFactor") = ThisIndex.FillFactor
                            IndexesRow.Item("IsOnComputed") = ThisIndex.IsOnComputed
                            IndexesRow.Item("SQLScript") = ThisIndex.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)
                            IndexesRow.Item("NoRecompute") = ThisIndex.NoRecompute
                            ' Each flag is tested by masking the index Type bitmask. For example,
                            ' a Type holding both the Clustered and Unique bits gives Clustered
                            ' True and UniqueConstraint True, with the other flags False.
                            Dim ret As Integer = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_Clustered
                            If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_Clustered Then
                                IndexesRow.Item("Clustered") = True
                            Else
                                IndexesRow.Item("Clustered") = False
                            End If
                            ' SQLDMOIndex_DRIUniqueKey sets the "UniqueIndex" column and
                            ' SQLDMOIndex_Unique sets "UniqueConstraint". The same pairing is used
                            ' for table indexes, so readers of the Indexes table depend on it.
                            ret = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_DRIPrimaryKey
                            If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_DRIPrimaryKey Then
                                IndexesRow.Item("PrimaryKey") = True
                            Else
                                IndexesRow.Item("PrimaryKey") = False
                            End If
                            ret = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_DRIUniqueKey
                            If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_DRIUniqueKey Then
                                IndexesRow.Item("UniqueIndex") = True
                            Else
                                IndexesRow.Item("UniqueIndex") = False
                            End If
                            ret = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_Unique
                            If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_Unique Then
                                IndexesRow.Item("UniqueConstraint") = True
                            Else
                                IndexesRow.Item("UniqueConstraint") = False
                            End If
                            ret = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_PadIndex
                            If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_PadIndex Then
                                IndexesRow.Item("pad") = True
                            Else
                                IndexesRow.Item("pad") = False
                            End If
                            ret = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_IgnoreDupKey
                            If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_IgnoreDupKey Then
                                IndexesRow.Item("Ignoredup") = True
                            Else
                                IndexesRow.Item("Ignoredup") = False
                            End If
                            IndexesRow.Item("ColumnName") = ThisColumn.Name
                            ' Stores the result of GetIndexedColumnDESC for this column, meaning
                            ' whether it is indexed in descending order.
                            IndexesRow.Item("Order") = ThisIndex.GetIndexedColumnDESC(ThisColumn.Name)
                            IndexesRow.Item("ColumnOrder") = ColumnOrder
                            LocalDataset.Tables("Indexes").Rows.Add(IndexesRow)
                        Next
                    Next

                    ' View columns are never key columns, so Key is always False here. Unlike
                    ' table columns, no bound-default branch or Collation is stored.
                    For Each ThisColumn In ThisView.ListColumns
                        If MSSQL.HasCanceled Then
                            Return False
                        End If

                        Try
                            Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", ThisView.Owner, "View", _
                                                   ThisView.Name, "COLUMN", ThisColumn.Name)
                            Dim ColumnRow As DataRow = LocalDataset.Tables("Columns").NewRow
                            ColumnRow.Item("ObjectName") = ThisView.Name
                            ColumnRow.Item("ObjectOwner") = ThisView.Owner
                            ColumnRow.Item("ObjectType") = "View"
                            ColumnRow.Item("Name") = ThisColumn.Name
                            ColumnRow.Item("Key") = False
                            ColumnRow.Item("Datatype") = ThisColumn.Datatype
                            ColumnRow.Item("Length") = ThisColumn.Length
                            ColumnRow.Item("Precision") = ThisColumn.NumericPrecision
                            ColumnRow.Item("Scale") = ThisColumn.NumericScale
                            ColumnRow.Item("Allow_Nulls") = ThisColumn.AllowNulls
                            ColumnRow.Item("Default_Value") = ThisColumn.DRIDefault.Text
                            ColumnRow.Item("Identity") = ThisColumn.Identity
                            ColumnRow.Item("Identity_Seed") = ThisColumn.IdentitySeed
                            ColumnRow.Item("Identity_Increment") = ThisColumn.IdentityIncrement
                            ColumnRow.Item("Is_RowGUID") = ThisColumn.IsRowGuidCol
                            ColumnRow.Item("Formula") = ThisColumn.ComputedText
                            ColumnRow.Item("Rule") = ThisColumn.Rule
                            ColumnRow.Item("Rule_Owner") = ThisColumn.RuleOwner
                            LocalDataset.Tables("Columns").Rows.Add(ColumnRow)

                        Catch exp As Exception
                            ViewRow.Item("Verified") = False
                            ViewRow.Item("ViewProblem") = exp.Message
                            ' Leaves the For Each early and jumps to the label. It is placed so
                            ' that both the normal end of the loop and the failure path reach the
                            ' same row-adding code.
                            GoTo EndOfForEach
                        End Try
                    Next
EndOfForEach:
                    ' The view row is added only after the column loop, so its Verified and
                    ' ViewProblem values reflect the column outcome. Its index and column rows
                    ' were already added before it.
                    LocalDataset.Tables("Views").Rows.Add(ViewRow)
                    Dim i As Integer = 0
                    ' Same children (ParentDep False) and parents (ParentDep True) pattern as for
                    ' functions, tagged with DepFor "View".
                    Dim ViewDepInformation() As DepInformationType = _
                        ProcessDepList(ThisView.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE. _
                                                                  SQLDMODep_Children))
                    For i = 1 To UBound(ViewDepInformation)
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                        DepRow.Item("DepFor") = "View"
                        DepRow.Item("Owner") = ThisView.Owner
                        DepRow.Item("Name") = ThisView.Name
                        DepRow.Item("ParentDep") = False
                        DepRow.Item("ObjectName") = ViewDepInformation(i).Name
                        DepRow.Item("ObjectOwner") = ViewDepInformation(i).Owner
                        DepRow.Item("Sequence") = ViewDepInformation(i).Sqeuence
                        DepRow.Item("ObjectType") = ConvertObjectType(ViewDepInformation(i).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                    Next

                    ViewDepInformation =
                        ProcessDepList(ThisView.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents))
                    For i = 1 To UBound(ViewDepInformation)
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                        DepRow.Item("DepFor") = "View"
                        DepRow.Item("Owner") = ThisView.Owner
                        DepRow.Item("Name") = ThisView.Name
                        DepRow.Item("ParentDep") = True
                        DepRow.Item("ObjectName") = ViewDepInformation(i).Name
                        DepRow.Item("ObjectOwner") = ViewDepInformation(i).Owner
                        DepRow.Item("Sequence") = ViewDepInformation(i).Sqeuence
                        DepRow.Item("ObjectType") = ConvertObjectType(ViewDepInformation(i).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                    Next

                    Dim ThisTrigger As Trigger2
                    For Each ThisTrigger In ThisView.Triggers
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        If ThisTrigger.SystemObject = False Then
                            Dim TriggersRow As DataRow = LocalDataset.Tables("Triggers").NewRow

                            ' The extended-property lookup for view triggers passes "Table" as the
                            ' level-1 type even though the parent is a view.
                            Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", ThisView.Owner, "Table", _
                                                   ThisView.Name, "TRIGGER", ThisTrigger.Name)
                            TriggersRow.Item("TriggerFor") = "View"
                            TriggersRow.Item("TriggerForOwner") = ThisView.Owner
                            TriggersRow.Item("TriggerForName") = ThisView.Name
                            TriggersRow.Item("TriggerName") = ThisTrigger.Name
                            TriggersRow.Item("TriggerOwner") = ThisTrigger.Owner
                            TriggersRow.Item("CreateDate") = ThisTrigger.CreateDate
                            ' Trigger events are decoded from the Type bitmask in the same way as
                            ' index flags. A trigger firing on insert and update sets Insert and
                            ' Update True and Delete False.
                            Dim ret As Integer = ThisTrigger.Type And SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Insert
                            If ret = SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Insert Then
                                TriggersRow.Item("Insert") = True
                            Else
                                TriggersRow.Item("Insert") = False
                            End If
                            ret = ThisTrigger.Type And SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Delete
                            If ret = SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Delete Then
                                TriggersRow.Item("Delete") = True
                            Else
                                TriggersRow.Item("Delete") = False
                            End If
                            ret = ThisTrigger.Type And SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Update
                            If ret = SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Update Then
                                TriggersRow.Item("Update") = True
                            Else
                                TriggersRow.Item("Update") = False
                            End If
                            ' Any trigger that is not an AFTER trigger is labelled with the
                            ' INSTEAD OF text.
                            If ThisTrigger.AfterTrigger Then
                                TriggersRow.Item("Type") = "After"
                            Else
                                TriggersRow.Item("Type") = "Insted Of"
                            End If
                            TriggersRow.Item("SQLScript") = ThisTrigger.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)
                            LocalDataset.Tables("Triggers").Rows.Add(TriggersRow)

                            ' View-trigger dependencies are recorded under the view's owner and
                            ' name with DepFor "ViewTrigger", whereas table-trigger dependencies
                            ' use the trigger's own owner and name. These loops do not poll for
                            ' cancel.
                            ViewDepInformation =
                                ProcessDepList(ThisTrigger.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE. _
                                                                            SQLDMODep_Children))
                            For i = 1 To UBound(ViewDepInformation)
                                Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                                DepRow.Item("DepFor") = "ViewTrigger"
                                DepRow.Item("Owner") = ThisView.Owner
                                DepRow.Item("Name") = ThisView.Name
                                DepRow.Item("ParentDep") = False
                                DepRow.Item("ObjectName") = ViewDepInformation(i).Name
                                DepRow.Item("ObjectOwner") = ViewDepInformation(i).Owner
                                DepRow.Item("Sequence") = ViewDepInformation(i).Sqeuence
                                DepRow.Item("ObjectType") = ConvertObjectType(ViewDepInformation(i).Type)
                                LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                            Next

                            ViewDepInformation = _
                                ProcessDepList(ThisTrigger.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE. _
                                                                            SQLDMODep_Parents))
                            For i = 1 To UBound(ViewDepInformation)
                                Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                                DepRow.Item("DepFor") = "ViewTrigger"
                                DepRow.Item("Owner") = ThisView.Owner
                                DepRow.Item("Name") = ThisView.Name
                                DepRow.Item("ParentDep") = True
                                DepRow.Item("ObjectName") = ViewDepInformation(i).Name
                                DepRow.Item("ObjectOwner") = ViewDepInformation(i).Owner
                                DepRow.Item("Sequence") = ViewDepInformation(i).Sqeuence
                                DepRow.Item("ObjectType") = ConvertObjectType(ViewDepInformation(i).Type)
                                LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                            Next

                        End If
                    Next
                End If
            Next
            Return True
        Catch exp As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Adds one Tables row per user table, followed by its check constraints, foreign-key column
    ''' pairs, columns, non-statistics index columns, table dependencies, and triggers with their
    ''' own dependencies. Any uncaught exception makes the whole step return False, keeping the rows
    ''' already added.
    ''' </summary>
    Private Function ProcessTables_for_2000(ByRef SQLSerervDatabase As Database2, ByRef LocalDataset As DataSet) As Boolean

        Try
            Dim i As Integer
            For Each ThisTable As Table2 In SQLSerervDatabase.Tables
                If MSSQL.HasCanceled Then
                    Return False
                End If
                ' A table whose name appears in the SystemTables resource list is skipped by the
                ' empty branch, as is any table SQL-DMO flags as a system object.
                If IsSystemTable(ThisTable.Name) Then
                ElseIf ThisTable.SystemObject = False Then
                    Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", ThisTable.Owner, "Table", ThisTable.Name, "", "")
                    Dim TablesRow As DataRow = LocalDataset.Tables("Tables").NewRow
                    TablesRow.Item("Name") = ThisTable.Name
                    TablesRow.Item("Owner") = ThisTable.Owner
                    TablesRow.Item("CreateDate") = ThisTable.CreateDate
                    TablesRow.Item("DataSpaceUsed") = ThisTable.DataSpaceUsed
                    TablesRow.Item("Rows") = ThisTable.Rows
                    TablesRow.Item("ID") = ThisTable.ID
                    ' The extended-property script option is passed in the fourth argument here,
                    ' while the other Script calls in this class pass it in the third.
                    TablesRow.Item("SQLScript") = _
                        ThisTable.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , , _
                                        SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)
                    ' The table row is added before its child rows, so a cancel part-way through
                    ' leaves the table row with only some of its columns, keys or indexes.
                    LocalDataset.Tables("Tables").Rows.Add(TablesRow)
                    Dim ThisColumn As Column2
                    Dim ThisCheck As Check
                    Dim ThisIndex As Index2

                    Dim ConstraintsRow As DataRow

                    ThisTable.EnumReferencingKeys()

                    If MSSQL.HasCanceled Then
                        Return False
                    End If
                    ' One Constraints row per check constraint. It holds the check text and the
                    ' Checked and ExcludeReplication flags, keyed by table owner and name.
                    For Each ThisCheck In ThisTable.Checks
                        If MSSQL.HasCanceled Then
                            Return False
                        End If

                        Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", ThisTable.Owner, "Table", _
                                               ThisTable.Name, "CONSTRAINT", ThisCheck.Name)
                        ConstraintsRow = LocalDataset.Tables("Constraints").NewRow
                        ConstraintsRow.Item("Checked") = ThisCheck.Checked
                        ConstraintsRow.Item("Exclude") = ThisCheck.ExcludeReplication
                        ConstraintsRow.Item("ConstraintName") = ThisCheck.Name
                        ConstraintsRow.Item("Text") = ThisCheck.Text
                        ConstraintsRow.Item("TableOwner") = ThisTable.Owner
                        ConstraintsRow.Item("TableName") = ThisTable.Name
                        LocalDataset.Tables("Constraints").Rows.Add(ConstraintsRow)
                    Next

                    ' Each key yields one Keys row per column pair, with Order running 1..n over
                    ' ReferencedColumns. KeyColumns and ReferencedColumns are read at the same
                    ' index i, so they are assumed to have equal length.
                    For Each ThisKey As Key In ThisTable.Keys
                        If MSSQL.HasCanceled Then
                            Return False
                        End If

                        For i = 1 To ThisKey.ReferencedColumns.Count
                            Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", ThisTable.Owner, "Table", ThisTable.Name, "CONSTRAINT", ThisKey.Name)
                            Dim KeysRow As DataRow = LocalDataset.Tables("Keys").NewRow
                            KeysRow.Item("ObjectName") = ThisTable.Name
                            KeysRow.Item("ObjectOwner") = ThisTable.Owner
                            KeysRow.Item("Name") = ThisKey.Name
                            KeysRow.Item("Checked") = ThisKey.Checked
                            KeysRow.Item("Clustered") = ThisKey.Clustered
                            KeysRow.Item("FillFactor") = ThisKey.FillFactor
                            Dim temp As String
                            ' ReferencedTable is parsed as "[owner].[name]". For "[dbo].[Orders]",
                            ' InStr finds "].[" at position 5, so Mid from 3+5=8 gives "Orders]"
                            ' and trimming one character gives "Orders".
                            temp = Mid(ThisKey.ReferencedTable, 3 + InStr(1, ThisKey.ReferencedTable, "].["), Len(ThisKey.ReferencedTable))
                            KeysRow.Item("ReferencedTableName") = Left(temp, Len(temp) - 1)
                            ' The owner is the text between the first bracket and the separator.
                            ' For "[dbo].[Orders]", Mid(…, 2, 5) gives "dbo]." and dropping two
                            ' characters gives "dbo". A value without "].[" does not fit this
                            ' parse.
                            temp = Mid(ThisKey.ReferencedTable, 2, InStr(1, ThisKey.ReferencedTable, "].["))
                            KeysRow.Item("ReferencedTableOwner") = Left(temp, Len(temp) - 2)
                            KeysRow.Item("ExcludeReplication") = ThisKey.ExcludeReplication
                            KeysRow.Item("ReferencedKey") = ThisKey.ReferencedKey
                            KeysRow.Item("KeyColumn") = ThisKey.KeyColumns.Item(i)
                            KeysRow.Item("Order") = i
                            KeysRow.Item("ReferencedColumn") = ThisKey.ReferencedColumns.Item(i)
                            LocalDataset.Tables("Keys").Rows.Add(KeysRow)
                        Next
                    Next


                    ' One Columns row per table column, with Key set from primary-key membership
                    ' and Collation recorded, which view columns do not store.
                    For Each ThisColumn In ThisTable.Columns

                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", ThisTable.Owner, "Table", ThisTable.Name, "COLUMN", ThisColumn.Name)
                        Dim ColumnRow As DataRow = LocalDataset.Tables("Columns").NewRow
                        ColumnRow.Item("ObjectName") = ThisTable.Name
                        ColumnRow.Item("ObjectOwner") = ThisTable.Owner
                        ColumnRow.Item("ObjectType") = "Table"
                        ColumnRow.Item("Name") = ThisColumn.Name
                        ColumnRow.Item("Key") = ThisColumn.InPrimaryKey
                        ColumnRow.Item("Datatype") = ThisColumn.Datatype
                        ColumnRow.Item("Length") = ThisColumn.Length
                        ColumnRow.Item("Precision") = ThisColumn.NumericPrecision
                        ColumnRow.Item("Scale") = ThisColumn.NumericScale
                        ColumnRow.Item("Allow_Nulls") = ThisColumn.AllowNulls

                        ' A blank bound default means there is no default object, so the DRI
                        ' default constraint is used: its text goes into Default_Value and its
                        ' constraint name into Default_Owner, with Default_Object False. Otherwise
                        ' the bound default object's name and owner are stored with Default_Object
                        ' True.
                        If Len(Trim(ThisColumn.Default)) = 0 Then
                            ColumnRow.Item("Default_Value") = ThisColumn.DRIDefault.Text
                            ColumnRow.Item("Default_Owner") = ThisColumn.DRIDefault.Name
                            ColumnRow.Item("Default_Object") = False
                        Else
                            ColumnRow.Item("Default_Value") = ThisColumn.Default
                            ColumnRow.Item("Default_Owner") = ThisColumn.DefaultOwner
                            ColumnRow.Item("Default_Object") = True

                        End If
                        ColumnRow.Item("Identity") = ThisColumn.Identity
                        ColumnRow.Item("Identity_Seed") = ThisColumn.IdentitySeed
                        ColumnRow.Item("Identity_Increment") = ThisColumn.IdentityIncrement
                        ColumnRow.Item("Is_RowGUID") = ThisColumn.IsRowGuidCol
                        ColumnRow.Item("Formula") = ThisColumn.ComputedText
                        ColumnRow.Item("Rule") = ThisColumn.Rule
                        ColumnRow.Item("Rule_Owner") = ThisColumn.RuleOwner
                        ColumnRow.Item("Collation") = ThisColumn.Collation
                        LocalDataset.Tables("Columns").Rows.Add(ColumnRow)

                    Next

                    For Each ThisIndex In ThisTable.Indexes
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        ' Statistics-only indexes are excluded, so Indexes holds only real indexes
                        ' and key-backing indexes.
                        If ThisIndex.StatisticsIndex = False Then
                            Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", ThisTable.Owner, "Table", ThisTable.Name, "INDEX", ThisIndex.Name)
                            Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", ThisTable.Owner, "Table", ThisTable.Name, "CONSTRAINT", ThisIndex.Name)

                            Dim ColumnOrder As Integer = 0

                            ' As with views, each indexed column becomes its own row, with
                            ' ColumnOrder 1..n in index order.
                            For Each ThisColumn In ThisIndex.ListIndexedColumns
                                ColumnOrder += 1
                                Dim IndexesRow As DataRow = LocalDataset.Tables("Indexes").NewRow
                                IndexesRow.Item("ObjectOwner") = ThisTable.Owner
                                IndexesRow.Item("ObjectType") = "Table"
                                IndexesRow.Item("ObjectName") = ThisTable.Name
                                IndexesRow.Item("Name") = ThisIndex.Name
                                ' Reading SpaceUsed can fail. The row then records -1 as its size
                                ' and the index is still documented.
                                Try
                                    IndexesRow.Item("Size") = ThisIndex.SpaceUsed
                                Catch
                                    IndexesRow.Item("Size") = -1
                                End Try

                                IndexesRow.Item("FillFactor") = ThisIndex.FillFactor
                                IndexesRow.Item("IsOnComputed") = ThisIndex.IsOnComputed
                                IndexesRow.Item("NoRecompute") = ThisIndex.NoRecompute


                                Dim ret As Long = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_Clustered
                                If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_Clustered Then
                                    IndexesRow.Item("Clustered") = True
                                Else
                                    IndexesRow.Item("Clustered") = False
                                End If
                                ret = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_DRIPrimaryKey
                                If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_DRIPrimaryKey Then
                                    IndexesRow.Item("PrimaryKey") = True
                                    ' A primary-key index is scripted through the table's
                                    ' PrimaryKey object, and any other index through the index
                                    ' itself.
                                    IndexesRow.Item("SQLScript") = ThisTable.PrimaryKey.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)
                                Else
                                    IndexesRow.Item("SQLScript") = ThisIndex.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)

                                    IndexesRow.Item("PrimaryKey") = False
                                End If
                                ret = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_DRIUniqueKey
                                If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_DRIUniqueKey Then
                                    IndexesRow.Item("UniqueIndex") = True
                                Else
                                    IndexesRow.Item("UniqueIndex") = False
                                End If
                                ret = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_Unique
                                If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_Unique Then
                                    IndexesRow.Item("UniqueConstraint") = True
                                Else
                                    IndexesRow.Item("UniqueConstraint") = False
                                End If
                                ret = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_PadIndex
                                If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_PadIndex Then
                                    IndexesRow.Item("pad") = True
                                Else
                                    IndexesRow.Item("pad") = False
                                End If
                                ret = ThisIndex.Type And SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_IgnoreDupKey
                                If ret = SQLDMO.SQLDMO_INDEX_TYPE.SQLDMOIndex_IgnoreDupKey Then
                                    IndexesRow.Item("Ignoredup") = True
                                Else
                                    IndexesRow.Item("Ignoredup") = False
                                End If
                                IndexesRow.Item("ColumnName") = ThisColumn.Name

                                IndexesRow.Item("Order") = ThisIndex.GetIndexedColumnDESC(ThisColumn.Name)
                                IndexesRow.Item("ColumnOrder") = ColumnOrder
                                LocalDataset.Tables("Indexes").Rows.Add(IndexesRow)
                                IndexesRow.Item("FileGroup") = ThisIndex.FileGroup

                            Next
                        End If
                    Next

                    ' Table-level dependencies use DepFor "Table". They are followed by the
                    ' triggers, whose dependency rows use DepFor "TableTrigger".
                    Dim j As Integer = 0
                    Dim TableDepInformation() As DepInformationType = _
                        ProcessDepList(ThisTable.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE. _
                                                                  SQLDMODep_Children))
                    For j = 1 To UBound(TableDepInformation)
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                        DepRow.Item("DepFor") = "Table"
                        DepRow.Item("Owner") = ThisTable.Owner
                        DepRow.Item("Name") = ThisTable.Name
                        DepRow.Item("ParentDep") = False
                        DepRow.Item("ObjectName") = TableDepInformation(j).Name
                        DepRow.Item("ObjectOwner") = TableDepInformation(j).Owner
                        DepRow.Item("Sequence") = TableDepInformation(j).Sqeuence
                        DepRow.Item("ObjectType") = ConvertObjectType(TableDepInformation(j).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                    Next
                    TableDepInformation = _
                            ProcessDepList(ThisTable.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE. _
                                                                          SQLDMODep_Parents))
                    If MSSQL.HasCanceled Then
                        Return False
                    End If

                    For j = 1 To UBound(TableDepInformation)
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                        DepRow.Item("DepFor") = "Table"
                        DepRow.Item("Owner") = ThisTable.Owner
                        DepRow.Item("Name") = ThisTable.Name
                        DepRow.Item("ParentDep") = True
                        DepRow.Item("ObjectName") = TableDepInformation(j).Name
                        DepRow.Item("ObjectOwner") = TableDepInformation(j).Owner
                        DepRow.Item("Sequence") = TableDepInformation(j).Sqeuence
                        DepRow.Item("ObjectType") = ConvertObjectType(TableDepInformation(j).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                    Next

                    Dim ThisTrigger As Trigger2
                    For Each ThisTrigger In ThisTable.Triggers
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        If ThisTrigger.SystemObject = False Then
                            Dim TriggersRow As DataRow = LocalDataset.Tables("Triggers").NewRow
                            Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", ThisTable.Owner, "Table", _
                                                   ThisTable.Name, "TRIGGER", ThisTrigger.Name)
                            TriggersRow.Item("TriggerFor") = "Table"
                            TriggersRow.Item("TriggerForOwner") = ThisTable.Owner
                            TriggersRow.Item("TriggerForName") = ThisTable.Name
                            TriggersRow.Item("TriggerName") = ThisTrigger.Name
                            TriggersRow.Item("TriggerOwner") = ThisTrigger.Owner
                            TriggersRow.Item("CreateDate") = ThisTrigger.CreateDate
                            Dim ret As Integer = ThisTrigger.Type And SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Insert
                            If ret = SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Insert Then
                                TriggersRow.Item("Insert") = True
                            Else
                                TriggersRow.Item("Insert") = False
                            End If
                            ret = ThisTrigger.Type And SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Delete
                            If ret = SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Delete Then
                                TriggersRow.Item("Delete") = True
                            Else
                                TriggersRow.Item("Delete") = False
                            End If
                            ret = ThisTrigger.Type And SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Update
                            If ret = SQLDMO.SQLDMO_TRIGGER_TYPE.SQLDMOTrig_Update Then
                                TriggersRow.Item("Update") = True
                            Else
                                TriggersRow.Item("Update") = False
                            End If
                            If ThisTrigger.AfterTrigger Then
                                TriggersRow.Item("Type") = "After"
                            Else
                                TriggersRow.Item("Type") = "Insted Of"
                            End If
                            TriggersRow.Item("SQLScript") = ThisTrigger.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)
                            LocalDataset.Tables("Triggers").Rows.Add(TriggersRow)

                            ' Table-trigger dependency rows are keyed by the trigger's owner and
                            ' name, not the table's. These two loops have no cancel check.
                            TableDepInformation = _
                                ProcessDepList(ThisTrigger.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE. _
                                                                            SQLDMODep_Children))
                            For j = 1 To UBound(TableDepInformation)
                                Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                                DepRow.Item("DepFor") = "TableTrigger"
                                DepRow.Item("Owner") = ThisTrigger.Owner
                                DepRow.Item("Name") = ThisTrigger.Name
                                DepRow.Item("ParentDep") = False
                                DepRow.Item("ObjectName") = TableDepInformation(j).Name
                                DepRow.Item("ObjectOwner") = TableDepInformation(j).Owner
                                DepRow.Item("Sequence") = TableDepInformation(j).Sqeuence
                                DepRow.Item("ObjectType") = ConvertObjectType(TableDepInformation(j).Type)
                                LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                            Next

                            TableDepInformation = _
                                ProcessDepList(ThisTrigger.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE. _
                                                                            SQLDMODep_Parents))
                            For j = 1 To UBound(TableDepInformation)
                                Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                                DepRow.Item("DepFor") = "TableTrigger"
                                DepRow.Item("Owner") = ThisTrigger.Owner
                                DepRow.Item("Name") = ThisTrigger.Name
                                DepRow.Item("ParentDep") = True
                                DepRow.Item("ObjectName") = TableDepInformation(j).Name
                                DepRow.Item("ObjectOwner") = TableDepInformation(j).Owner
                                DepRow.Item("Sequence") = TableDepInformation(j).Sqeuence
                                DepRow.Item("ObjectType") = ConvertObjectType(TableDepInformation(j).Type)
                                LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                            Next
                        End If
                    Next
                End If
            Next
            Return True
        Catch exp As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Adds one UserDataTypes row per user-defined data type, including base type, size,
    ''' nullability, identity permission, and bound rule and default with their owners. There is no
    ''' system-object filter and no dependency listing, and any exception returns False.
    ''' </summary>
    Private Function ProcessUserDataType_for_2000(ByRef SQLSerervDatabase As Database2, ByRef LocalDataset As DataSet) As Boolean
        Try
            Dim UserDefinedDatatype As UserDefinedDatatype2
            For Each UserDefinedDatatype In SQLSerervDatabase.UserDefinedDatatypes
                If MSSQL.HasCanceled Then
                    Return False
                End If
                ' User types are addressed at level 0 as "TYPE" with only the type name, unlike
                ' the other objects, which go through "USER" and the owner.
                Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "TYPE", UserDefinedDatatype.Name, "", "", "", "")
                Dim UserDefinedDatatypeRow As DataRow = LocalDataset.Tables("UserDataTypes").NewRow
                UserDefinedDatatypeRow.Item("Name") = UserDefinedDatatype.Name
                UserDefinedDatatypeRow.Item("Owner") = UserDefinedDatatype.Owner
                UserDefinedDatatypeRow.Item("AllowNulls") = UserDefinedDatatype.AllowNulls
                UserDefinedDatatypeRow.Item("AllowIdentity") = UserDefinedDatatype.AllowIdentity
                UserDefinedDatatypeRow.Item("BaseType") = UserDefinedDatatype.BaseType
                UserDefinedDatatypeRow.Item("Length") = UserDefinedDatatype.Length
                UserDefinedDatatypeRow.Item("NumericPrecision") = UserDefinedDatatype.NumericPrecision
                UserDefinedDatatypeRow.Item("NumericScale") = UserDefinedDatatype.NumericScale
                UserDefinedDatatypeRow.Item("Rule") = UserDefinedDatatype.Rule
                UserDefinedDatatypeRow.Item("RuleOwner") = UserDefinedDatatype.RuleOwner
                UserDefinedDatatypeRow.Item("Default") = UserDefinedDatatype.Default
                UserDefinedDatatypeRow.Item("DefaultOwner") = UserDefinedDatatype.DefaultOwner
                UserDefinedDatatypeRow.Item("SQLScript") = _
                        UserDefinedDatatype.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)
                LocalDataset.Tables("UserDataTypes").Rows.Add(UserDefinedDatatypeRow)
            Next
            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Adds one Rules row per rule object, holding its text and script. There is no system filter,
    ''' and a scripting failure here fails the whole step.
    ''' </summary>
    Private Function ProcessRules_for_2000(ByRef SQLSerervDatabase As Database2, ByRef LocalDataset As DataSet) _
        As Boolean
        Dim Rule As Rule2
        Try
            For Each Rule In SQLSerervDatabase.Rules
                If MSSQL.HasCanceled Then
                    Return False
                End If
                Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", Rule.Owner, "RULE", Rule.Name, "", "")
                Dim RulesRow As DataRow = LocalDataset.Tables("Rules").NewRow
                RulesRow.Item("Name") = Rule.Name
                RulesRow.Item("Owner") = Rule.Owner
                RulesRow.Item("CreateDate") = Rule.CreateDate
                RulesRow.Item("Text") = Rule.Text
                RulesRow.Item("SQLScript") = Rule.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)
                LocalDataset.Tables("Rules").Rows.Add(RulesRow)
            Next
            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes the single Databases row by ordinal position: server name, database name,
    ''' compatibility level, then collation. The DataSet's Databases table must have its columns in
    ''' that order.
    ''' </summary>
    Private Function ProcessDatabase_for_2000(ByRef SQLSerervDatabase As Database2, ByRef LocalDataset As DataSet, _
                                              ByVal DatabaseServerName As String, ByVal DatabaseName As String) _
        As Boolean
        Try
            Dim DBRow As DataRow = LocalDataset.Tables("Databases").NewRow
            DBRow.Item(0) = DatabaseServerName
            DBRow.Item(1) = DatabaseName
            DBRow.Item(2) = SQLSerervDatabase.CompatibilityLevel
            DBRow.Item(3) = SQLSerervDatabase.Collation
            LocalDataset.Tables("Databases").Rows.Add(DBRow)
            ' Called with all levels empty, which addresses the database itself rather than any
            ' object inside it.
            Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "", "", "", "", "", "")

        Catch exp As Exception
            Return False
        End Try
        ' Placed after the Try, so it runs only when nothing above threw. The Catch has already
        ' returned False otherwise.
        Return True
    End Function
    ''' <summary>
    ''' Adds one Defaults row per default object, holding its text and script. It follows the same
    ''' pattern as rules: no system filter, and any exception returns False.
    ''' </summary>
    Private Function ProcessDefaults_for_2000(ByRef SQLSerervDatabase As Database2, ByRef LocalDataset As DataSet) _
        As Boolean
        Dim thisdefault As Default2
        Try
            For Each thisdefault In SQLSerervDatabase.Defaults
                If MSSQL.HasCanceled Then
                    Return False
                End If
                Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", thisdefault.Owner, "DEFAULT", _
                                       thisdefault.Name, "", "")
                Dim DefaultsRow As DataRow = LocalDataset.Tables("Defaults").NewRow
                DefaultsRow.Item("Name") = thisdefault.Name
                DefaultsRow.Item("Owner") = thisdefault.Owner
                DefaultsRow.Item("CreateDate") = thisdefault.CreateDate
                DefaultsRow.Item("Text") = thisdefault.Text
                DefaultsRow.Item("SQLScript") = thisdefault.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)
                LocalDataset.Tables("Defaults").Rows.Add(DefaultsRow)
            Next
            Return True
        Catch exp As Exception
            Return False
        End Try

    End Function
    Private Function Get_ExtendedProperties(ByRef SQLSerervDatabase As Database2, ByRef LocalDataset As DataSet, _
                                            ByVal Level0Type As String, ByVal Level0Name As String, _
                                            ByVal Level1Type As String, ByVal Level1Name As String, _
                                            ByVal Level2Type As String, ByVal Level2Name As String) As Long

        Return 0

    End Function
    ''' <summary>
    ''' Adds one StoredProcedures row per user procedure, plus its parameter rows in the
    ''' StoredProceduresParameters table shared with functions, and child and parent rows in
    ''' Dependants tagged "StoreProcedure". An uncaught exception returns False.
    ''' </summary>
    Private Function ProcessStoredProcedures_for_2000(ByRef SQLSerervDatabase As Database2, ByRef LocalDataset As _
                                                      DataSet) As Boolean
        Try
            For Each thisStoredProcedure As StoredProcedure2 In SQLSerervDatabase.StoredProcedures
                If MSSQL.HasCanceled Then
                    Return False
                End If

                ' Names listed in the SystemStoredProcedures resource are skipped by the empty
                ' branch, as are procedures SQL-DMO flags as system objects.
                If IsSystemStoredProcedure(thisStoredProcedure.Name) Then
                ElseIf Not thisStoredProcedure.SystemObject Then
                    Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", thisStoredProcedure.Owner, _
                                           "PROCEDURE", thisStoredProcedure.Name, "", "")
                    Dim StoredProceduresRow As DataRow = LocalDataset.Tables("StoredProcedures").NewRow
                    StoredProceduresRow.Item("ID") = thisStoredProcedure.ID
                    StoredProceduresRow.Item("Name") = thisStoredProcedure.Name
                    StoredProceduresRow.Item("Owner") = thisStoredProcedure.Owner
                    StoredProceduresRow.Item("CreateDate") = thisStoredProcedure.CreateDate
                    StoredProceduresRow.Item("StartUp") = thisStoredProcedure.Startup
                    StoredProceduresRow.Item("Encrypted") = thisStoredProcedure.Encrypted
                    ' A scripting failure is contained here and replaced by "Error scripting
                    ' object", so one failing procedure does not stop the step.
                    Try
                        StoredProceduresRow.Item("SQLScript") = _
                            thisStoredProcedure.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , _
                                                       SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_ExtendedProperty)
                    Catch exp As Exception
                        StoredProceduresRow.Item("SQLScript") = "Error scripting object"
                    End Try
                    LocalDataset.Tables("StoredProcedures").Rows.Add(StoredProceduresRow)

                    Dim SPResult As SQLDMO.QueryResults
                    Dim R As Integer
                    ' Unlike the function path, parameter enumeration is not guarded by its own
                    ' handler, so a COM error here ends the whole procedures step with False.
                    SPResult = thisStoredProcedure.EnumParameters
                    For R = 1 To SPResult.Rows
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        Get_ExtendedProperties(SQLSerervDatabase, LocalDataset, "USER", thisStoredProcedure.Owner, "PROCEDURE", thisStoredProcedure.Name, "PARAMETER", SPResult.GetColumnString(R, 1))
                        Dim ParamRow As DataRow = LocalDataset.Tables("StoredProceduresParameters").NewRow
                        ParamRow.Item("ID") = thisStoredProcedure.ID
                        ParamRow.Item("Order") = SPResult.GetColumnLong(R, 4)
                        ParamRow.Item("ParameterName") = SPResult.GetColumnString(R, 1)
                        ParamRow.Item("ParameterType") = SPResult.GetColumnString(R, 2)
                        ParamRow.Item("ParameterLength") = SPResult.GetColumnLong(R, 3)
                        ' Column 5 of EnumParameters is copied as a number into OutputParameter,
                        ' whereas function parameters store a literal Boolean.
                        ParamRow.Item("OutputParameter") = SPResult.GetColumnLong(R, 5)
                        LocalDataset.Tables("StoredProceduresParameters").Rows.Add(ParamRow)
                    Next

                    Dim i As Integer = 0
                    ' Same children (ParentDep False) and parents (ParentDep True) pattern as the
                    ' other objects, iterating from 1 because ProcessDepList leaves slot 0 unused.
                    Dim ProcedureDepInformation() As DepInformationType = _
                        ProcessDepList(thisStoredProcedure.EnumDependencies _
                                       (SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children))
                    For i = 1 To UBound(ProcedureDepInformation)
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                        DepRow.Item("DepFor") = "StoreProcedure"
                        DepRow.Item("Owner") = thisStoredProcedure.Owner
                        DepRow.Item("Name") = thisStoredProcedure.Name
                        DepRow.Item("ParentDep") = False
                        DepRow.Item("ObjectName") = ProcedureDepInformation(i).Name
                        DepRow.Item("ObjectOwner") = ProcedureDepInformation(i).Owner
                        DepRow.Item("Sequence") = ProcedureDepInformation(i).Sqeuence
                        DepRow.Item("ObjectType") = ConvertObjectType(ProcedureDepInformation(i).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                    Next
                    If MSSQL.HasCanceled Then
                        Return False
                    End If
                    ProcedureDepInformation =
                        ProcessDepList(thisStoredProcedure.EnumDependencies _
                                       (SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents))
                    For i = 1 To UBound(ProcedureDepInformation)
                        If MSSQL.HasCanceled Then
                            Return False
                        End If
                        Dim DepRow As DataRow = LocalDataset.Tables("Dependants").NewRow
                        DepRow.Item("DepFor") = "StoreProcedure"
                        DepRow.Item("Owner") = thisStoredProcedure.Owner
                        DepRow.Item("Name") = thisStoredProcedure.Name
                        DepRow.Item("ParentDep") = True
                        DepRow.Item("ObjectName") = ProcedureDepInformation(i).Name
                        DepRow.Item("ObjectOwner") = ProcedureDepInformation(i).Owner
                        DepRow.Item("Sequence") = ProcedureDepInformation(i).Sqeuence
                        DepRow.Item("ObjectType") = ConvertObjectType(ProcedureDepInformation(i).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(DepRow)
                    Next
                End If
            Next
            Return True
        Catch exp As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Case-insensitive, whitespace-trimmed lookup of the table name in the comma-separated
    ''' SystemTables resource string. The resource is split again on every call.
    ''' </summary>
    Private Function IsSystemTable(ByVal tablename As String) As Boolean
        Return FoundInArray(tablename, SplitStringToArray(My.Resources.SQLResource.SystemTables))
    End Function
    ''' <summary>
    ''' Same lookup as IsSystemTable, against the SystemStoredProcedures resource list.
    ''' </summary>
    Private Function IsSystemStoredProcedure(ByVal spName As String) As Boolean
        Return FoundInArray(spName, SplitStringToArray(My.Resources.SQLResource.SystemStoredProcedures))
    End Function
    ''' <summary>
    ''' Splits on commas only and leaves spaces around items in place. FoundInArray trims them, so
    ''' "a, b" still matches "b". A null or empty input returns Nothing, not an empty array.
    ''' </summary>
    Private Function SplitStringToArray(ByVal str As String) As String()
        If str Is Nothing OrElse str = String.Empty Then
            Return Nothing
        End If
        Return (str.Split(","c))
    End Function
    ''' <summary>
    ''' Compares trimmed, lower-cased forms and returns on the first match. For example, "
    ''' SysObjects " matches "sysobjects".
    ''' </summary>
    Private Function FoundInArray(ByVal findStr As String, ByVal array As String()) As Boolean
        For Each str As String In array
            If str.Trim.ToLower = findStr.Trim.ToLower Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region

End Class
