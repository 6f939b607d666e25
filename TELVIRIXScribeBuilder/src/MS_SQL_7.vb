''' <summary>
''' Reads one SQL Server database through SQL-DMO and appends rows to named tables of a DataSet
''' supplied by the caller. The dataset must already contain the tables used below, such as
''' Databases, Tables, Columns, Keys, Indexes, Constraints, Triggers, Views, StoredProcedures,
''' StoredProceduresParameters, Dependants, Defaults, Rules and UserDataTypes, with the column names
''' written here. Writing to a missing table or column throws.
''' </summary>
Friend Class MS_SQL_7
    ''' <summary>
    ''' Connects to the server and then runs the steps in a fixed order: the database row, tables,
    ''' views, stored procedures, defaults, rules and user data types. Each step returns False when
    ''' it fails or is cancelled, and every later step is then skipped, so the result is True only
    ''' when all of them ran. Rows written before a failure stay in LocalDataset, so a False result
    ''' can leave a partly filled dataset behind.
    ''' </summary>
    Friend Function ProcessDB(ByRef LocalDataset As DataSet, ByVal DatabaseServerName As String, ByVal DatabaseName As String, ByVal UserID As String, ByVal Password As String) As Boolean

        Dim TmpBol As Boolean
        Dim MyDatabase As SQLDMO.Database

        Dim Server As New SQLDMO.SQLServer

        Try

            ' A UserID that is not blank selects SQL Server authentication with the user and
            ' password both trimmed; for example, " sa " logs in as "sa". A blank or all-space
            ' UserID selects a LoginSecure (Windows) login, and the password is ignored.
            If UserID.Trim.Length > 0 Then
                Server.LoginSecure = False

                Try
                    Server.Connect(DatabaseServerName, UserID.Trim, Password.Trim)
                Catch ex As Exception
                    ' A connection failure is rethrown with the server name and the original
                    ' message joined by a newline, so the caller sees which server refused the
                    ' login.
                    Throw New Exception("Failed to login to Server " & DatabaseServerName & vbNewLine & ex.Message, ex)
                End Try
            Else
                Server.LoginSecure = True
                Try
                    Server.Connect(DatabaseServerName)
                Catch ex As Exception
                    Throw New Exception("Failed to login to Server " & DatabaseServerName & vbNewLine & ex.Message, ex)
                End Try
            End If

            TmpBol = False
            Threading.Thread.Sleep(1)
            ' The database is looked up by name. No Catch in this method covers this line or the
            ' steps that follow, so an exception here reaches the caller only after the Finally
            ' block has disconnected.
            MyDatabase = Server.Databases.Item(DatabaseName)
            ' Each step receives the same Database object and the same dataset. TmpBol carries the
            ' chain: once one step sets it to False, none of the If lines below calls its step.
            TmpBol = ProcessDatabase_for_7(MyDatabase, LocalDataset, DatabaseServerName, DatabaseName)
            If TmpBol = True Then TmpBol = ProcessTables_for_7(MyDatabase, LocalDataset)
            If TmpBol = True Then TmpBol = ProcessViews_for_7(MyDatabase, LocalDataset)
            If TmpBol = True Then TmpBol = ProcessStoredProcedures_for_7(MyDatabase, LocalDataset)
            If TmpBol = True Then TmpBol = ProcessDefaults_for_7(MyDatabase, LocalDataset)
            If TmpBol = True Then TmpBol = ProcessRules_for_7(MyDatabase, LocalDataset)
            If TmpBol = True Then TmpBol = ProcessUserDataType_for_7(MyDatabase, LocalDataset)

            Return TmpBol
        Finally
            ' Runs after success, after a False result and after an exception alike, so the server
            ' connection is released on every path out of this method.
            Server.DisConnect()
            Server.Close()
        End Try
    End Function

    ''' <summary>
    ''' Every Dependants row stores its ObjectType through this function: the code the Select Case
    ''' maps it to, or 99 for one it does not list; for example, 256 in gives 2 out.
    ''' </summary>
    Friend Function ConvertObjectType(ByVal ObjectType As Long) As Long
        ' TmpType keeps 99 for any code that the Select Case does not list.
        Const NOT_FOUND As Long = 99

        Dim TmpType As Long = NOT_FOUND
        Select Case ObjectType
            Case 8
                TmpType = 1
            Case 4
                TmpType = 3
            Case 256
                TmpType = 2
            Case 16
                TmpType = 4
            Case 1
                TmpType = 5
            Case 64
                TmpType = 6
            Case 128
                TmpType = 7
            Case 4096
                TmpType = 8
        End Select
        Return TmpType
    End Function

    ''' <summary>
    ''' Holds one dependency row from an EnumDependencies result. Name, Owner and Sqeuence come
    ''' straight from the result columns, and Type is parsed from the column's string form into an
    ''' integer.
    ''' </summary>
    Friend Structure DepInformationType
        Dim Owner As String
        Dim Name As String
        Dim Type As Integer
        Dim Sqeuence As Integer
    End Structure

    ''' <summary>
    ''' Flattens every result set of a dependency query into one array. The array starts with one
    ''' empty slot, and each row grows it by one, so index 0 is never filled. Callers therefore loop
    ''' from 1 to UBound, and a query with no rows returns UBound 0, so their loops do not run.
    ''' </summary>
    Friend Function ProcessDepList(ByVal DepQueryResults As SQLDMO.QueryResults) As DepInformationType()

        Dim Count1, Count2 As Integer
        Dim DepInformation(0) As DepInformationType

        ' Result sets, rows and columns of a QueryResults are numbered from 1. CurrentResultSet
        ' must be set before Rows, ColumnName and GetColumn* are read, because they all refer to
        ' the current set.
        For Count1 = 1 To DepQueryResults.ResultSets
            DepQueryResults.CurrentResultSet = Count1
            For Count2 = 1 To DepQueryResults.Rows
                ' The slot is added before the column layout is checked. A row whose first column
                ' matches none of the three names still produces an entry, with Nothing strings
                ' and zero numbers.
                ReDim Preserve DepInformation(UBound(DepInformation) + 1)
                ' The column order varies, so the name of the first column decides where each
                ' field is read. For example, when the first column is "oType", the type is column
                ' 1, the name column 2, the owner column 3 and the sequence column 4. When it is
                ' "oOwner", the owner is column 1 and the name column 2.
                Select Case DepQueryResults.ColumnName(1)
                    Case "oObjName"
                        DepInformation(UBound(DepInformation)).Name = DepQueryResults.GetColumnString(Count2, 1)
                        DepInformation(UBound(DepInformation)).Owner = DepQueryResults.GetColumnString(Count2, 2)
                        DepInformation(UBound(DepInformation)).Sqeuence = DepQueryResults.GetColumnLong(Count2, 3)
                        ' Integer.Parse throws on a type string that is not numeric. The exception
                        ' leaves this function, and the Process method that called it then returns
                        ' False.
                        DepInformation(UBound(DepInformation)).Type = Integer.Parse(DepQueryResults.GetColumnString(Count2, 4))
                    Case "oOwner"
                        DepInformation(UBound(DepInformation)).Name = DepQueryResults.GetColumnString(Count2, 2)
                        DepInformation(UBound(DepInformation)).Owner = DepQueryResults.GetColumnString(Count2, 1)
                        DepInformation(UBound(DepInformation)).Sqeuence = DepQueryResults.GetColumnLong(Count2, 3)
                        DepInformation(UBound(DepInformation)).Type = Integer.Parse(DepQueryResults.GetColumnString(Count2, 4))
                    Case "oType"
                        DepInformation(UBound(DepInformation)).Name = DepQueryResults.GetColumnString(Count2, 2)
                        DepInformation(UBound(DepInformation)).Owner = DepQueryResults.GetColumnString(Count2, 3)
                        DepInformation(UBound(DepInformation)).Sqeuence = DepQueryResults.GetColumnLong(Count2, 4)
                        DepInformation(UBound(DepInformation)).Type = Integer.Parse(DepQueryResults.GetColumnString(Count2, 1))
                End Select

                ' Sleep(1) pauses the thread for at least a millisecond. The same pause appears
                ' after nearly every row written in this class, so a database with thousands of
                ' objects and columns adds at least that many milliseconds to a run.
                Threading.Thread.Sleep(1)
            Next
            Threading.Thread.Sleep(1)
        Next

        Return DepInformation

    End Function

    ''' <summary>
    ''' For each non-system view, writes one Views row, one Columns row per view column, and
    ''' Dependants rows for its children (ParentDep False) and its parents (ParentDep True). View
    ''' columns always get Key False, and their default is taken only from DRIDefault.Text.
    ''' </summary>
    Private Function ProcessViews_for_7(ByRef SQLSerervDatabase As SQLDMO.Database, ByRef LocalDataset As DataSet) As Boolean

        Try
            Dim SQLServerView As SQLDMO.View
            Dim LocalDataRow_Views As DataRow
            Dim SQLServerColumn As SQLDMO.Column
            Dim LocalDataRow As DataRow
            Dim Count As Integer
            Dim DepInformation() As DepInformationType

            For Each SQLServerView In SQLSerervDatabase.Views
                If SQLServerView.SystemObject = False Then
                    ' Verified starts as True and ViewProblem as empty. The column loop below
                    ' changes both only when reading a column throws.
                    LocalDataRow_Views = LocalDataset.Tables("Views").NewRow
                    LocalDataRow_Views.Item("Name") = SQLServerView.Name
                    LocalDataRow_Views.Item("Owner") = SQLServerView.Owner
                    LocalDataRow_Views.Item("CreateDate") = SQLServerView.CreateDate
                    LocalDataRow_Views.Item("SQLScript") = SQLServerView.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default)
                    LocalDataRow_Views.Item("Verified") = True
                    LocalDataRow_Views.Item("ViewProblem") = ""

                    ' Each column is read inside its own Try, so a failure in one column property
                    ' is recorded on the view instead of ending the whole step.
                    For Each SQLServerColumn In SQLServerView.ListColumns
                        Try
                            LocalDataRow = LocalDataset.Tables("Columns").NewRow
                            LocalDataRow.Item("ObjectName") = SQLServerView.Name
                            LocalDataRow.Item("ObjectOwner") = SQLServerView.Owner
                            LocalDataRow.Item("ObjectType") = "View"
                            LocalDataRow.Item("Name") = SQLServerColumn.Name
                            LocalDataRow.Item("Key") = False
                            LocalDataRow.Item("Datatype") = SQLServerColumn.Datatype
                            LocalDataRow.Item("Length") = SQLServerColumn.Length
                            LocalDataRow.Item("Precision") = SQLServerColumn.NumericPrecision
                            LocalDataRow.Item("Scale") = SQLServerColumn.NumericScale
                            LocalDataRow.Item("Allow_Nulls") = SQLServerColumn.AllowNulls
                            LocalDataRow.Item("Default_Value") = SQLServerColumn.DRIDefault.Text
                            LocalDataRow.Item("Identity") = SQLServerColumn.Identity
                            LocalDataRow.Item("Identity_Seed") = SQLServerColumn.IdentitySeed
                            LocalDataRow.Item("Identity_Increment") = SQLServerColumn.IdentityIncrement
                            LocalDataRow.Item("Is_RowGUID") = SQLServerColumn.IsRowGuidCol
                            LocalDataRow.Item("Formula") = SQLServerColumn.ComputedText
                            LocalDataRow.Item("Rule") = SQLServerColumn.Rule
                            LocalDataRow.Item("Rule_Owner") = SQLServerColumn.RuleOwner
                            LocalDataset.Tables("Columns").Rows.Add(LocalDataRow)
                        Catch ex As Exception
                            ' On a column failure, the view is marked unverified and the exception
                            ' message is kept. The half-filled column row is not added, columns
                            ' already added for this view stay, and the GoTo skips the remaining
                            ' columns of this view.
                            LocalDataRow_Views.Item("Verified") = False
                            LocalDataRow_Views.Item("ViewProblem") = ex.Message
                            GoTo Analyser_exit
                        End Try
                        Threading.Thread.Sleep(1)
                    Next
Analyser_exit:
                    ' The view row is added after the column loop, so the Verified and ViewProblem
                    ' values set in the Catch end up in it. This line is reached both by finishing
                    ' the loop and by the GoTo.
                    LocalDataset.Tables("Views").Rows.Add(LocalDataRow_Views)

                    Count = 0
                    ' Child dependencies are written with ParentDep False. The loop starts at 1
                    ' because ProcessDepList leaves slot 0 empty.
                    DepInformation = _
                     ProcessDepList(SQLServerView.EnumDependencies( _
                     SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children))
                    For Count = 1 To UBound(DepInformation)
                        LocalDataRow = LocalDataset.Tables("Dependants").NewRow
                        LocalDataRow.Item("DepFor") = "View"
                        LocalDataRow.Item("Owner") = SQLServerView.Owner
                        LocalDataRow.Item("Name") = SQLServerView.Name
                        LocalDataRow.Item("ParentDep") = False
                        LocalDataRow.Item("ObjectName") = DepInformation(Count).Name
                        LocalDataRow.Item("ObjectOwner") = DepInformation(Count).Owner
                        LocalDataRow.Item("Sequence") = DepInformation(Count).Sqeuence
                        LocalDataRow.Item("ObjectType") = ConvertObjectType(DepInformation(Count).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(LocalDataRow)
                        Threading.Thread.Sleep(1)
                    Next

                    ' Parent dependencies of the same view reuse the array variable and are
                    ' written with ParentDep True.
                    DepInformation = _
                       ProcessDepList(SQLServerView.EnumDependencies( _
                       SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents))
                    For Count = 1 To UBound(DepInformation)
                        LocalDataRow = LocalDataset.Tables("Dependants").NewRow
                        LocalDataRow.Item("DepFor") = "View"
                        LocalDataRow.Item("Owner") = SQLServerView.Owner
                        LocalDataRow.Item("Name") = SQLServerView.Name
                        LocalDataRow.Item("ParentDep") = True
                        LocalDataRow.Item("ObjectName") = DepInformation(Count).Name
                        LocalDataRow.Item("ObjectOwner") = DepInformation(Count).Owner
                        LocalDataRow.Item("Sequence") = DepInformation(Count).Sqeuence
                        LocalDataRow.Item("ObjectType") = ConvertObjectType(DepInformation(Count).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(LocalDataRow)
                        Threading.Thread.Sleep(1)
                    Next
                End If
                Threading.Thread.Sleep(1)
            Next
            ' True means every view was processed. An exception outside the per-column Try, for
            ' example from scripting or from ProcessDepList, returns False and keeps the rows of
            ' the views handled before it.
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' For each non-system table, writes rows in this order: the table row, check constraints, key
    ''' column pairs, columns, indexes (one row per indexed column), child and parent dependencies,
    ''' and triggers together with the triggers' own dependencies. Any exception returns False.
    ''' MSSQL.HasCanceled is checked in most of the loops, and a cancel also returns False, with all
    ''' rows already added kept.
    ''' </summary>
    Private Function ProcessTables_for_7(ByRef SQLSerervDatabase As SQLDMO.Database, ByRef LocalDataset As DataSet) As Boolean

        Try

            Dim SQLServerTable As SQLDMO.Table
            Dim SQLServerCheck As SQLDMO.Check
            Dim SQLServerIndex As SQLDMO.Index
            Dim SQLServerKey As SQLDMO.Key
            Dim SQLServerColumn As SQLDMO.Column
            Dim SQLServerTrigger As SQLDMO.Trigger
            Dim LocalDataRow As DataRow
            Dim LocalDataRow_Tables As DataRow
            Dim Count As Integer
            Dim UserType As String
            Dim ColumnCount As Integer
            Dim TypeID As Long
            Dim DepInformation() As DepInformationType
            Dim LocalDataRow_Dependant As DataRow
            Dim LocalDataRow_Trigger As DataRow

            For Each SQLServerTable In SQLSerervDatabase.Tables

                ' When MSSQL.HasCanceled is True, the step stops at once and ProcessDB skips every
                ' later step.
                If MSSQL.HasCanceled Then Return False

                If SQLServerTable.SystemObject = False Then

                    LocalDataRow_Tables = LocalDataset.Tables("Tables").NewRow
                    LocalDataRow_Tables.Item("Name") = SQLServerTable.Name
                    LocalDataRow_Tables.Item("Owner") = SQLServerTable.Owner
                    LocalDataRow_Tables.Item("CreateDate") = SQLServerTable.CreateDate
                    LocalDataRow_Tables.Item("DataSpaceUsed") = SQLServerTable.DataSpaceUsed
                    LocalDataRow_Tables.Item("Rows") = SQLServerTable.Rows
                    LocalDataRow_Tables.Item("ID") = SQLServerTable.ID
                    LocalDataRow_Tables.Item("SQLScript") = SQLServerTable.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default)
                    ' The table row is added before any of its child rows, so a cancel or
                    ' exception later still leaves the table itself in the dataset.
                    LocalDataset.Tables("Tables").Rows.Add(LocalDataRow_Tables)

                    SQLServerTable.EnumReferencingKeys()

                    ' Each check constraint becomes one Constraints row. TableOwner and TableName
                    ' link the row back to its table.
                    For Each SQLServerCheck In SQLServerTable.Checks

                        If MSSQL.HasCanceled Then Return False

                        LocalDataRow = LocalDataset.Tables("Constraints").NewRow
                        LocalDataRow.Item("Checked") = SQLServerCheck.Checked
                        LocalDataRow.Item("Exclude") = SQLServerCheck.ExcludeReplication
                        LocalDataRow.Item("ConstraintName") = SQLServerCheck.Name
                        LocalDataRow.Item("Text") = SQLServerCheck.Text
                        LocalDataRow.Item("TableOwner") = SQLServerTable.Owner
                        LocalDataRow.Item("TableName") = SQLServerTable.Name
                        LocalDataset.Tables("Constraints").Rows.Add(LocalDataRow)
                        Threading.Thread.Sleep(1)
                    Next

                    For Each SQLServerKey In SQLServerTable.Keys

                        If MSSQL.HasCanceled Then Return False

                        ' Writes one Keys row per referenced column. KeyColumns and
                        ' ReferencedColumns are read at the same index, which pairs key column n
                        ' with referenced column n, and Order stores that 1-based n. A key with no
                        ' referenced columns writes no rows.
                        For Count = 1 To SQLServerKey.ReferencedColumns.Count
                            LocalDataRow = LocalDataset.Tables("Keys").NewRow
                            LocalDataRow.Item("ObjectName") = SQLServerTable.Name
                            LocalDataRow.Item("ObjectOwner") = SQLServerTable.Owner
                            LocalDataRow.Item("Name") = SQLServerKey.Name
                            LocalDataRow.Item("Checked") = SQLServerKey.Checked
                            LocalDataRow.Item("Clustered") = SQLServerKey.Clustered
                            LocalDataRow.Item("FillFactor") = SQLServerKey.FillFactor

                            ' ReferencedTable is split on the assumption that it has the form
                            ' "[owner].[name]", and UserType is used only as a scratch string
                            ' here. Example: in "[dbo].[Orders]", "].[" is found at position 5, so
                            ' Mid from position 8 gives "Orders]", and dropping the last character
                            ' gives "Orders".
                            UserType = Mid(SQLServerKey.ReferencedTable, 3 + InStr(1, SQLServerKey.ReferencedTable, "].["), Len(SQLServerKey.ReferencedTable))
                            LocalDataRow.Item("ReferencedTableName") = Left(UserType, Len(UserType) - 1)
                            ' Continuing the example, Mid from position 2 with length 5 gives
                            ' "dbo].", and dropping the last two characters gives "dbo". If
                            ' ReferencedTable is empty, the length passed to Left becomes
                            ' negative, Left throws, and the method returns False.
                            UserType = Mid(SQLServerKey.ReferencedTable, 2, InStr(1, SQLServerKey.ReferencedTable, "].["))
                            LocalDataRow.Item("ReferencedTableOwner") = Left(UserType, Len(UserType) - 2)

                            LocalDataRow.Item("ExcludeReplication") = SQLServerKey.ExcludeReplication
                            LocalDataRow.Item("ReferencedKey") = SQLServerKey.ReferencedKey
                            LocalDataRow.Item("KeyColumn") = SQLServerKey.KeyColumns.Item(Count)
                            LocalDataRow.Item("Order") = Count
                            LocalDataRow.Item("ReferencedColumn") = SQLServerKey.ReferencedColumns.Item(Count)
                            LocalDataset.Tables("Keys").Rows.Add(LocalDataRow)
                            Threading.Thread.Sleep(1)
                        Next

                        Threading.Thread.Sleep(1)
                    Next

                    ' Every table column becomes one Columns row with ObjectType "Table". Key is
                    ' True when the column is part of the primary key.
                    For Each SQLServerColumn In SQLServerTable.Columns

                        If MSSQL.HasCanceled Then Return False

                        LocalDataRow = LocalDataset.Tables("Columns").NewRow
                        LocalDataRow.Item("ObjectName") = SQLServerTable.Name
                        LocalDataRow.Item("ObjectOwner") = SQLServerTable.Owner
                        LocalDataRow.Item("ObjectType") = "Table"
                        LocalDataRow.Item("Name") = SQLServerColumn.Name
                        LocalDataRow.Item("Key") = SQLServerColumn.InPrimaryKey
                        LocalDataRow.Item("Datatype") = SQLServerColumn.Datatype
                        LocalDataRow.Item("Length") = SQLServerColumn.Length
                        LocalDataRow.Item("Precision") = SQLServerColumn.NumericPrecision
                        LocalDataRow.Item("Scale") = SQLServerColumn.NumericScale
                        LocalDataRow.Item("Allow_Nulls") = SQLServerColumn.AllowNulls
                        ' When Default is blank or spaces, the DRI default's Text and Name are
                        ' stored and Default_Object is False. Otherwise, Default and DefaultOwner
                        ' are stored and Default_Object is True. For example, a column whose
                        ' Default is "df_zero" with owner "dbo" stores "df_zero", "dbo" and True.
                        If Len(Trim(SQLServerColumn.Default)) = 0 Then
                            LocalDataRow.Item("Default_Value") = SQLServerColumn.DRIDefault.Text
                            LocalDataRow.Item("Default_Owner") = SQLServerColumn.DRIDefault.Name
                            LocalDataRow.Item("Default_Object") = False
                        Else
                            LocalDataRow.Item("Default_Value") = SQLServerColumn.Default
                            LocalDataRow.Item("Default_Owner") = SQLServerColumn.DefaultOwner
                            LocalDataRow.Item("Default_Object") = True
                        End If
                        LocalDataRow.Item("Identity") = SQLServerColumn.Identity
                        LocalDataRow.Item("Identity_Seed") = SQLServerColumn.IdentitySeed
                        LocalDataRow.Item("Identity_Increment") = SQLServerColumn.IdentityIncrement
                        LocalDataRow.Item("Is_RowGUID") = SQLServerColumn.IsRowGuidCol
                        LocalDataRow.Item("Formula") = SQLServerColumn.ComputedText
                        LocalDataRow.Item("Rule") = SQLServerColumn.Rule
                        LocalDataRow.Item("Rule_Owner") = SQLServerColumn.RuleOwner
                        LocalDataset.Tables("Columns").Rows.Add(LocalDataRow)
                        Threading.Thread.Sleep(1)
                    Next

                    For Each SQLServerIndex In SQLServerTable.Indexes

                        If MSSQL.HasCanceled Then Return False

                        ' Statistics indexes are skipped. Every other index writes one row per
                        ' indexed column and repeats the index-level fields on each row.
                        ' ColumnCount restarts at 0 for each index, so ColumnOrder runs 1, 2, … in
                        ' ListIndexedColumns order.
                        If SQLServerIndex.StatisticsIndex = False Then
                            ColumnCount = 0
                            For Each SQLServerColumn In SQLServerIndex.ListIndexedColumns
                                ColumnCount = ColumnCount + 1
                                LocalDataRow = LocalDataset.Tables("Indexes").NewRow
                                LocalDataRow.Item("ObjectOwner") = SQLServerTable.Owner
                                LocalDataRow.Item("ObjectType") = "Table"
                                LocalDataRow.Item("ObjectName") = SQLServerTable.Name
                                LocalDataRow.Item("Name") = SQLServerIndex.Name
                                ' If SpaceUsed throws, Size is stored as -1 and the rest of the
                                ' index is still recorded.
                                Try
                                    LocalDataRow.Item("Size") = SQLServerIndex.SpaceUsed
                                Catch
                                    LocalDataRow.Item("Size") = -1
                                End Try
                                LocalDataRow.Item("FillFactor") = SQLServerIndex.FillFactor
                                LocalDataRow.Item("NoRecompute") = SQLServerIndex.NoRecompute

                                ' Each flag below is found by ANDing Type with a single bit, and
                                ' the flag is True only when that bit is set. For example, Type
                                ' 2066 (2048+16+2) gives Clustered, PrimaryKey and
                                ' UniqueConstraint True, and UniqueIndex, pad and Ignoredup False.
                                TypeID = SQLServerIndex.Type And 16
                                If TypeID = 16 Then
                                    LocalDataRow.Item("Clustered") = True
                                Else
                                    LocalDataRow.Item("Clustered") = False
                                End If

                                TypeID = SQLServerIndex.Type And 2048
                                If TypeID = 2048 Then
                                    LocalDataRow.Item("PrimaryKey") = True
                                    ' For an index whose 2048 bit is set, the script is taken from
                                    ' the table's PrimaryKey object instead of from the index
                                    ' itself.
                                    LocalDataRow.Item("SQLScript") = SQLServerTable.PrimaryKey.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default)
                                Else
                                    LocalDataRow.Item("SQLScript") = SQLServerIndex.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default)
                                    LocalDataRow.Item("PrimaryKey") = False
                                End If

                                TypeID = SQLServerIndex.Type And 4096
                                If TypeID = 4096 Then
                                    LocalDataRow.Item("UniqueIndex") = True
                                Else
                                    LocalDataRow.Item("UniqueIndex") = False
                                End If

                                TypeID = SQLServerIndex.Type And 2
                                If TypeID = 2 Then
                                    LocalDataRow.Item("UniqueConstraint") = True
                                Else
                                    LocalDataRow.Item("UniqueConstraint") = False
                                End If

                                TypeID = SQLServerIndex.Type And 256
                                If TypeID = 256 Then
                                    LocalDataRow.Item("pad") = True
                                Else
                                    LocalDataRow.Item("pad") = False
                                End If

                                TypeID = SQLServerIndex.Type And 1
                                If TypeID = 1 Then
                                    LocalDataRow.Item("Ignoredup") = True
                                Else
                                    LocalDataRow.Item("Ignoredup") = False
                                End If
                                LocalDataRow.Item("ColumnName") = SQLServerColumn.Name
                                ' Order is always written as False. Only ColumnOrder carries the
                                ' column's position.
                                LocalDataRow.Item("Order") = False
                                LocalDataRow.Item("ColumnOrder") = ColumnCount
                                LocalDataRow.Item("FileGroup") = SQLServerIndex.FileGroup
                                LocalDataset.Tables("Indexes").Rows.Add(LocalDataRow)
                                Threading.Thread.Sleep(1)
                            Next
                        End If
                        Threading.Thread.Sleep(1)
                    Next

                    Count = 0
                    ' The table's child dependencies are written with DepFor "Table" and ParentDep
                    ' False. The parent dependencies below use ParentDep True.
                    DepInformation = _
                       ProcessDepList(SQLServerTable.EnumDependencies( _
                       SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children))
                    For Count = 1 To UBound(DepInformation)

                        If MSSQL.HasCanceled Then Return False

                        LocalDataRow_Dependant = LocalDataset.Tables("Dependants").NewRow
                        LocalDataRow_Dependant.Item("DepFor") = "Table"
                        LocalDataRow_Dependant.Item("Owner") = SQLServerTable.Owner
                        LocalDataRow_Dependant.Item("Name") = SQLServerTable.Name
                        LocalDataRow_Dependant.Item("ParentDep") = False
                        LocalDataRow_Dependant.Item("ObjectName") = DepInformation(Count).Name
                        LocalDataRow_Dependant.Item("ObjectOwner") = DepInformation(Count).Owner
                        LocalDataRow_Dependant.Item("Sequence") = DepInformation(Count).Sqeuence
                        LocalDataRow_Dependant.Item("ObjectType") = ConvertObjectType(DepInformation(Count).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(LocalDataRow_Dependant)
                        Threading.Thread.Sleep(1)
                    Next

                    DepInformation = _
                       ProcessDepList(SQLServerTable.EnumDependencies( _
                       SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents))
                    For Count = 1 To UBound(DepInformation)

                        If MSSQL.HasCanceled Then Return False

                        LocalDataRow_Dependant = LocalDataset.Tables("Dependants").NewRow
                        LocalDataRow_Dependant.Item("DepFor") = "Table"
                        LocalDataRow_Dependant.Item("Owner") = SQLServerTable.Owner
                        LocalDataRow_Dependant.Item("Name") = SQLServerTable.Name
                        LocalDataRow_Dependant.Item("ParentDep") = True
                        LocalDataRow_Dependant.Item("ObjectName") = DepInformation(Count).Name
                        LocalDataRow_Dependant.Item("ObjectOwner") = DepInformation(Count).Owner
                        LocalDataRow_Dependant.Item("Sequence") = DepInformation(Count).Sqeuence
                        LocalDataRow_Dependant.Item("ObjectType") = ConvertObjectType(DepInformation(Count).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(LocalDataRow_Dependant)
                        Threading.Thread.Sleep(1)
                    Next

                    For Each SQLServerTrigger In SQLServerTable.Triggers

                        If MSSQL.HasCanceled Then Return False

                        ' Only non-system triggers are recorded. Insert, Delete and Update come
                        ' from bits 1, 4 and 2 of Type; for example, Type 3 gives Insert and
                        ' Update True and Delete False. The Type column is always written as
                        ' "After".
                        If SQLServerTrigger.SystemObject = False Then
                            LocalDataRow_Trigger = LocalDataset.Tables("Triggers").NewRow
                            LocalDataRow_Trigger.Item("TriggerFor") = "Table"
                            LocalDataRow_Trigger.Item("TriggerForOwner") = SQLServerTable.Owner
                            LocalDataRow_Trigger.Item("TriggerForName") = SQLServerTable.Name
                            LocalDataRow_Trigger.Item("TriggerName") = SQLServerTrigger.Name
                            LocalDataRow_Trigger.Item("TriggerOwner") = SQLServerTrigger.Owner
                            LocalDataRow_Trigger.Item("CreateDate") = SQLServerTrigger.CreateDate
                            TypeID = SQLServerTrigger.Type And 1
                            If TypeID = 1 Then
                                LocalDataRow_Trigger.Item("Insert") = True
                            Else
                                LocalDataRow_Trigger.Item("Insert") = False
                            End If
                            TypeID = SQLServerTrigger.Type And 4
                            If TypeID = 4 Then
                                LocalDataRow_Trigger.Item("Delete") = True
                            Else
                                LocalDataRow_Trigger.Item("Delete") = False
                            End If
                            TypeID = SQLServerTrigger.Type And 2
                            If TypeID = 2 Then
                                LocalDataRow_Trigger.Item("Update") = True
                            Else
                                LocalDataRow_Trigger.Item("Update") = False
                            End If
                            LocalDataRow_Trigger.Item("Type") = "After"
                            LocalDataRow_Trigger.Item("SQLScript") = SQLServerTrigger.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default)
                            ' The trigger row is added before its dependencies are enumerated, so
                            ' it stays in the dataset even if ProcessDepList throws.
                            LocalDataset.Tables("Triggers").Rows.Add(LocalDataRow_Trigger)

                            ' Trigger dependencies use DepFor "TableTrigger", and Owner and Name
                            ' are the trigger's own, not the table's. Children are written with
                            ' ParentDep False and parents with True.
                            DepInformation = ProcessDepList(SQLServerTrigger.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children))
                            For Count = 1 To UBound(DepInformation)

                                If MSSQL.HasCanceled Then Return False

                                LocalDataRow_Dependant = LocalDataset.Tables("Dependants").NewRow
                                LocalDataRow_Dependant.Item("DepFor") = "TableTrigger"
                                LocalDataRow_Dependant.Item("Owner") = SQLServerTrigger.Owner
                                LocalDataRow_Dependant.Item("Name") = SQLServerTrigger.Name
                                LocalDataRow_Dependant.Item("ParentDep") = False
                                LocalDataRow_Dependant.Item("ObjectName") = DepInformation(Count).Name
                                LocalDataRow_Dependant.Item("ObjectOwner") = DepInformation(Count).Owner
                                LocalDataRow_Dependant.Item("Sequence") = DepInformation(Count).Sqeuence
                                LocalDataRow_Dependant.Item("ObjectType") = ConvertObjectType(DepInformation(Count).Type)
                                LocalDataset.Tables("Dependants").Rows.Add(LocalDataRow_Dependant)
                                Threading.Thread.Sleep(1)
                            Next

                            DepInformation = ProcessDepList(SQLServerTrigger.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents))
                            For Count = 1 To UBound(DepInformation)

                                If MSSQL.HasCanceled Then Return False

                                LocalDataRow_Dependant = LocalDataset.Tables("Dependants").NewRow
                                LocalDataRow_Dependant.Item("DepFor") = "TableTrigger"
                                LocalDataRow_Dependant.Item("Owner") = SQLServerTrigger.Owner
                                LocalDataRow_Dependant.Item("Name") = SQLServerTrigger.Name
                                LocalDataRow_Dependant.Item("ParentDep") = True
                                LocalDataRow_Dependant.Item("ObjectName") = DepInformation(Count).Name
                                LocalDataRow_Dependant.Item("ObjectOwner") = DepInformation(Count).Owner
                                LocalDataRow_Dependant.Item("Sequence") = DepInformation(Count).Sqeuence
                                LocalDataRow_Dependant.Item("ObjectType") = ConvertObjectType(DepInformation(Count).Type)
                                LocalDataset.Tables("Dependants").Rows.Add(LocalDataRow_Dependant)
                                Threading.Thread.Sleep(1)
                            Next

                        End If
                        Threading.Thread.Sleep(1)
                    Next

                    Threading.Thread.Sleep(1)
                End If
            Next

        Catch ex As Exception
            Return False
        End Try

        ' Reached only when the loop over all tables finishes without a cancel or an exception.
        Return True
    End Function

    ''' <summary>
    ''' Writes one UserDataTypes row per user-defined data type, with no system-object filter,
    ''' copying its base type, size, nullability, identity permission, bound rule and default, and
    ''' script. Any exception returns False, as does a cancel.
    ''' </summary>
    Private Function ProcessUserDataType_for_7(ByRef SQLSerervDatabase As SQLDMO.Database, ByRef LocalDataset As DataSet) As Boolean

        Try
            Dim SQLServerUserDataTypes As SQLDMO.UserDefinedDatatype
            Dim LocalDataRow As DataRow

            For Each SQLServerUserDataTypes In SQLSerervDatabase.UserDefinedDatatypes

                If MSSQL.HasCanceled Then Return False

                LocalDataRow = LocalDataset.Tables("UserDataTypes").NewRow
                LocalDataRow.Item("Name") = SQLServerUserDataTypes.Name
                LocalDataRow.Item("Owner") = SQLServerUserDataTypes.Owner
                LocalDataRow.Item("AllowNulls") = SQLServerUserDataTypes.AllowNulls
                LocalDataRow.Item("AllowIdentity") = SQLServerUserDataTypes.AllowIdentity
                LocalDataRow.Item("BaseType") = SQLServerUserDataTypes.BaseType
                LocalDataRow.Item("Length") = SQLServerUserDataTypes.Length
                LocalDataRow.Item("NumericPrecision") = SQLServerUserDataTypes.NumericPrecision
                LocalDataRow.Item("NumericScale") = SQLServerUserDataTypes.NumericScale
                LocalDataRow.Item("Rule") = SQLServerUserDataTypes.Rule
                LocalDataRow.Item("RuleOwner") = SQLServerUserDataTypes.RuleOwner
                LocalDataRow.Item("Default") = SQLServerUserDataTypes.Default
                LocalDataRow.Item("DefaultOwner") = SQLServerUserDataTypes.DefaultOwner
                LocalDataRow.Item("SQLScript") = SQLServerUserDataTypes.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default)
                LocalDataset.Tables("UserDataTypes").Rows.Add(LocalDataRow)
                Threading.Thread.Sleep(1)
            Next
        Catch
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Writes one Rules row per rule in the database, with its text and script and no system-object
    ''' filter. Any exception or a cancel returns False.
    ''' </summary>
    Private Function ProcessRules_for_7(ByRef SQLSerervDatabase As SQLDMO.Database, ByRef LocalDataset As DataSet) As Boolean

        Try
            Dim SQLServerRule As SQLDMO.Rule
            Dim LocalDataRow As DataRow

            For Each SQLServerRule In SQLSerervDatabase.Rules

                If MSSQL.HasCanceled Then Return False

                LocalDataRow = LocalDataset.Tables("Rules").NewRow
                LocalDataRow.Item("Name") = SQLServerRule.Name
                LocalDataRow.Item("Owner") = SQLServerRule.Owner
                LocalDataRow.Item("CreateDate") = SQLServerRule.CreateDate
                LocalDataRow.Item("Text") = SQLServerRule.Text
                LocalDataRow.Item("SQLScript") = SQLServerRule.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default)
                LocalDataset.Tables("Rules").Rows.Add(LocalDataRow)
                Threading.Thread.Sleep(1)
            Next
        Catch
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Writes the single Databases row by column position rather than by name: 0 the server name, 1
    ''' the database name, 2 the compatibility level, and 3 an empty string. This relies on the
    ''' Databases table having its columns in that order.
    ''' </summary>
    Private Function ProcessDatabase_for_7(ByRef SQLSerervDatabase As SQLDMO.Database, ByRef LocalDataset As DataSet, ByVal DatabaseServerName As String, ByVal DatabaseName As String) As Boolean

        Try
            Dim LocalDataRow As DataRow
            LocalDataRow = LocalDataset.Tables("Databases").NewRow

            LocalDataRow.Item(0) = DatabaseServerName
            LocalDataRow.Item(1) = DatabaseName
            LocalDataRow.Item(2) = SQLSerervDatabase.CompatibilityLevel
            LocalDataRow.Item(3) = ""
            LocalDataset.Tables("Databases").Rows.Add(LocalDataRow)

        Catch
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Writes one Defaults row per default object, with its text and script and no system-object
    ''' filter. Any exception or a cancel returns False.
    ''' </summary>
    Private Function ProcessDefaults_for_7(ByRef SQLSerervDatabase As SQLDMO.Database, ByRef LocalDataset As DataSet) As Boolean

        Try
            Dim SQLServerDefault As SQLDMO.Default
            Dim LocalDataRow As DataRow

            For Each SQLServerDefault In SQLSerervDatabase.Defaults

                If MSSQL.HasCanceled Then Return False

                LocalDataRow = LocalDataset.Tables("Defaults").NewRow
                LocalDataRow.Item("Name") = SQLServerDefault.Name
                LocalDataRow.Item("Owner") = SQLServerDefault.Owner
                LocalDataRow.Item("CreateDate") = SQLServerDefault.CreateDate
                LocalDataRow.Item("Text") = SQLServerDefault.Text
                LocalDataRow.Item("SQLScript") = SQLServerDefault.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default)
                LocalDataset.Tables("Defaults").Rows.Add(LocalDataRow)
                Threading.Thread.Sleep(1)
            Next
        Catch
            Return False
        End Try

        Return True

    End Function


    ''' <summary>
    ''' For each non-system stored procedure, writes a StoredProcedures row, one
    ''' StoredProceduresParameters row per parameter, and Dependants rows. Parameter rows carry the
    ''' procedure's ID, which is the only link back to the procedure row.
    ''' </summary>
    Private Function ProcessStoredProcedures_for_7(ByRef SQLSerervDatabase As SQLDMO.Database, ByRef LocalDataset As DataSet) As Boolean

        Try
            Dim SQLServerSP As SQLDMO.StoredProcedure
            Dim LocalDataRow As DataRow
            Dim QueryResults As SQLDMO.QueryResults
            Dim Count2 As Integer
            Dim LocalDataRow_Parameters As DataRow
            Dim Count As Integer
            Dim DepInformation() As DepInformationType
            Dim LocalDataRow_Dependant As DataRow

            For Each SQLServerSP In SQLSerervDatabase.StoredProcedures

                If MSSQL.HasCanceled Then Return False

                If SQLServerSP.SystemObject = False Then

                    LocalDataRow = LocalDataset.Tables("StoredProcedures").NewRow
                    LocalDataRow.Item("ID") = SQLServerSP.ID
                    LocalDataRow.Item("Name") = SQLServerSP.Name
                    LocalDataRow.Item("Owner") = SQLServerSP.Owner
                    LocalDataRow.Item("CreateDate") = SQLServerSP.CreateDate
                    LocalDataRow.Item("StartUp") = SQLServerSP.Startup
                    ' Encrypted is always written as False here.
                    LocalDataRow.Item("Encrypted") = False

                    ' A scripting failure stores the text "Error scripting object" instead of
                    ' failing the step, so one procedure that cannot be scripted does not stop the
                    ' others.
                    Try
                        LocalDataRow.Item("SQLScript") = SQLServerSP.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default)
                    Catch ex As Exception
                        LocalDataRow.Item("SQLScript") = "Error scripting object"
                    End Try
                    LocalDataset.Tables("StoredProcedures").Rows.Add(LocalDataRow)
                    ' Parameters are read by column position from the query result: 1 is the name,
                    ' 2 the type, 3 the length, 4 the order and 5 the output flag. The output flag
                    ' is stored as a number, not a Boolean.
                    QueryResults = SQLServerSP.EnumParameters

                    For Count2 = 1 To QueryResults.Rows

                        If MSSQL.HasCanceled Then Return False

                        LocalDataRow_Parameters = LocalDataset.Tables("StoredProceduresParameters").NewRow
                        LocalDataRow_Parameters.Item("ID") = SQLServerSP.ID
                        LocalDataRow_Parameters.Item("Order") = QueryResults.GetColumnLong(Count2, 4)
                        LocalDataRow_Parameters.Item("ParameterName") = QueryResults.GetColumnString(Count2, 1)
                        LocalDataRow_Parameters.Item("ParameterType") = QueryResults.GetColumnString(Count2, 2)
                        LocalDataRow_Parameters.Item("ParameterLength") = QueryResults.GetColumnLong(Count2, 3)
                        LocalDataRow_Parameters.Item("OutputParameter") = QueryResults.GetColumnLong(Count2, 5)
                        LocalDataset.Tables("StoredProceduresParameters").Rows.Add(LocalDataRow_Parameters)
                        Threading.Thread.Sleep(1)
                    Next
                    Count = 0


                    ' Dependency rows for procedures use DepFor "StoreProcedure", spelled exactly
                    ' like that, so code that filters Dependants by DepFor must match this exact
                    ' text.
                    DepInformation = ProcessDepList(SQLServerSP.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Children))
                    For Count = 1 To UBound(DepInformation)
                        LocalDataRow_Dependant = LocalDataset.Tables("Dependants").NewRow
                        LocalDataRow_Dependant.Item("DepFor") = "StoreProcedure"
                        LocalDataRow_Dependant.Item("Owner") = SQLServerSP.Owner
                        LocalDataRow_Dependant.Item("Name") = SQLServerSP.Name
                        LocalDataRow_Dependant.Item("ParentDep") = False
                        LocalDataRow_Dependant.Item("ObjectName") = DepInformation(Count).Name
                        LocalDataRow_Dependant.Item("ObjectOwner") = DepInformation(Count).Owner
                        LocalDataRow_Dependant.Item("Sequence") = DepInformation(Count).Sqeuence
                        LocalDataRow_Dependant.Item("ObjectType") = ConvertObjectType(DepInformation(Count).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(LocalDataRow_Dependant)
                        Threading.Thread.Sleep(1)
                    Next

                    DepInformation = ProcessDepList(SQLServerSP.EnumDependencies(SQLDMO.SQLDMO_DEPENDENCY_TYPE.SQLDMODep_Parents))
                    For Count = 1 To UBound(DepInformation)

                        If MSSQL.HasCanceled Then Return False

                        LocalDataRow_Dependant = LocalDataset.Tables("Dependants").NewRow
                        LocalDataRow_Dependant.Item("DepFor") = "StoreProcedure"
                        LocalDataRow_Dependant.Item("Owner") = SQLServerSP.Owner
                        LocalDataRow_Dependant.Item("Name") = SQLServerSP.Name
                        LocalDataRow_Dependant.Item("ParentDep") = True
                        LocalDataRow_Dependant.Item("ObjectName") = DepInformation(Count).Name
                        LocalDataRow_Dependant.Item("ObjectOwner") = DepInformation(Count).Owner
                        LocalDataRow_Dependant.Item("Sequence") = DepInformation(Count).Sqeuence
                        LocalDataRow_Dependant.Item("ObjectType") = ConvertObjectType(DepInformation(Count).Type)
                        LocalDataset.Tables("Dependants").Rows.Add(LocalDataRow_Dependant)
                        Threading.Thread.Sleep(1)
                    Next

                End If
                Threading.Thread.Sleep(1)
            Next
            ' True only after every stored procedure is processed. A cancel checked in these
            ' loops, or any exception not caught by the scripting Try, returns False.
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

End Class
