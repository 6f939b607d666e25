Option Compare Text

Imports CYVETO.Framework.Common.DataHandling
Imports System.Data.OleDb
Imports CYVETO.Framework.Common.SQL

Namespace Schema


    ''' <summary>
    ''' Represents one row of the schemaIndexes table, which describes one column of one index, and
    ''' builds the create or drop script for the whole index from its flags plus the column list
    ''' that LoadSchema fetches for the index name.
    ''' </summary>
    Public Class SQLSchemaIndex
        Inherits SQLSchemaObjectBase

        ''' <summary>
        ''' These fields are filled through the property setters, mostly by
        ''' SQLSchemaIndexList.LoadSchema. Script and LoadSchema read the fields directly rather
        ''' than the getters, so they never go back through CheckSchemaLoaded.
        ''' </summary>
        Protected mbolIsClustered As Boolean
        Protected mstrColumnName As String
        Protected mintColumnOrder As Integer
        Protected mintFillFactor As Integer
        Protected mbolIgnoreDuplicates As Boolean
        Protected mbolIsOnComputed As Boolean
        Protected mstrName As String
        Protected mbolNoRecompute As Boolean
        Protected mstrObjectName As String
        Protected mstrObjectOwner As String
        Protected mstrObjectType As String
        Protected mbolOrder As Boolean
        Protected mbolPad As Boolean
        Protected mbolIsPrimaryKey As Boolean
        Protected mintSize As Integer
        Protected mstrSQLScript As String
        Protected mbolIsUniqueConstraint As Boolean
        Protected mbolIsUniqueIndex As Boolean
        Protected mstrFileGroup As String


        ''' <summary>
        ''' Columns of this index, in the order the column-list query returns them; Script writes
        ''' them out one per line inside the parentheses.
        ''' </summary>
        Protected mColumnList As SQLSchemaColumnList

        ''' <summary>
        ''' Only records where to read from; nothing is queried until a getter calls
        ''' CheckSchemaLoaded.
        ''' </summary>
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String)

            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrSchemaSourceSQL = "schemaIndexes"

        End Sub


        ''' <summary>
        ''' The setter stores the list without marking the schema as loaded, so the getter still
        ''' goes through CheckSchemaLoaded before returning it.
        ''' </summary>
        Public Property Columns() As SQLSchemaColumnList
            Get
                CheckSchemaLoaded()
                Return mColumnList
            End Get
            Set(ByVal Value As SQLSchemaColumnList)
                mColumnList = Value
            End Set
        End Property

        ''' <summary>
        ''' Every getter below calls CheckSchemaLoaded first, while the setters only store the
        ''' value; that is why the list loader can assign all values without triggering a load of
        ''' each index.
        ''' </summary>
        Public Property IsClustered() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIsClustered
            End Get
            Set(ByVal Value As Boolean)
                mbolIsClustered = Value
            End Set
        End Property
        Public Property ColumnName() As String
            Get
                CheckSchemaLoaded()
                Return mstrColumnName
            End Get
            Set(ByVal Value As String)
                mstrColumnName = Value
            End Set
        End Property
        Public Property ColumnOrder() As Integer
            Get
                CheckSchemaLoaded()
                Return mintColumnOrder
            End Get
            Set(ByVal Value As Integer)
                mintColumnOrder = Value
            End Set
        End Property
        Public Property FillFactor() As Integer
            Get
                CheckSchemaLoaded()
                Return mintFillFactor
            End Get
            Set(ByVal Value As Integer)
                mintFillFactor = Value
            End Set
        End Property
        Public Property IsIgnoreDuplicates() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIgnoreDuplicates
            End Get
            Set(ByVal Value As Boolean)
                mbolIgnoreDuplicates = Value
            End Set
        End Property
        Public Property IsOnComputed() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIsOnComputed
            End Get
            Set(ByVal Value As Boolean)
                mbolIsOnComputed = Value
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
        Public Property IsNoRecompute() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolNoRecompute
            End Get
            Set(ByVal Value As Boolean)
                mbolNoRecompute = Value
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
        Public Property IsOrder() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolOrder
            End Get
            Set(ByVal Value As Boolean)
                mbolOrder = Value
            End Set
        End Property
        Public Property IsPadded() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolPad
            End Get
            Set(ByVal Value As Boolean)
                mbolPad = Value
            End Set
        End Property
        Public Property IsPrimaryKey() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIsPrimaryKey
            End Get
            Set(ByVal Value As Boolean)
                mbolIsPrimaryKey = Value
            End Set
        End Property
        Public Property Size() As Integer
            Get
                CheckSchemaLoaded()
                Return mintSize
            End Get
            Set(ByVal Value As Integer)
                mintSize = Value
            End Set
        End Property
        ''' <summary>
        ''' Stores the value trimmed and followed by exactly one line break; a script read with
        ''' surrounding blank lines or spaces therefore ends up in one normalised form.
        ''' </summary>
        Public WriteOnly Property SQLScript() As String
            Set(ByVal Value As String)
                mstrSQLScript = Value.Trim() + Environment.NewLine
            End Set
        End Property
        Public Property IsUniqueConstraint() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIsUniqueConstraint
            End Get
            Set(ByVal Value As Boolean)
                mbolIsUniqueConstraint = Value
            End Set
        End Property
        Public Property IsUniqueIndex() As Boolean
            Get
                CheckSchemaLoaded()
                Return mbolIsUniqueIndex
            End Get
            Set(ByVal Value As Boolean)
                mbolIsUniqueIndex = Value
            End Set
        End Property
        ''' <summary>
        ''' Unlike the other getters, this one does not call CheckSchemaLoaded, so reading the
        ''' filegroup never loads the column list.
        ''' </summary>
        Public Property FileGroup() As String
            Get
                Return mstrFileGroup
            End Get
            Set(ByVal Value As String)
                mstrFileGroup = Value
            End Set
        End Property

        ''' <summary>
        ''' Load in the index name and columns for the requested table
        ''' </summary>
        ''' <returns></returns>
        Protected Overrides Function LoadSchema() As Boolean

            ' The object name and index name are read from the fields, so both must already be
            ' set. Single quotes are doubled to keep the literals intact, e.g. O'Brien becomes
            ' 'O''Brien'.
            mColumnList = New SQLSchemaColumnList(mstrSchemaSourceConnectionString, _
                    "SELECT * FROM [qrySchemaIndexColumnList] WHERE [ObjectName] = '" + Replace(mstrObjectName, "'", "''") + _
                            "' AND [IndexName]='" + Replace(mstrName, "'", "''") + "'")

            ' Marks the object as loaded and current, so later getters do not run the column query
            ' again.
            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True

        End Function

        ''' <summary>
        ''' ForCreate and ForAlter produce the same text; ForDrop produces a drop statement. For a
        ''' unique nonclustered index IX_A on dbo.T with columns A and B, FillFactor 80 and Pad set,
        ''' the output is CREATE UNIQUE NONCLUSTERED INDEX [IX_A], ON [dbo].[T], ([A], [B]), WITH
        ''' FILLFACTOR = 80, PAD_INDEX, ON [filegroup], each part on its own tab-indented line.
        ''' </summary>
        Public Overrides Function Script(ByVal scriptType As SQLScriptType) As String

            CheckSchemaLoaded()

            Dim sql As New SQLScript
            Dim bolIsFirstSet As Boolean = False

            ' drop or create
            Select Case scriptType
                Case SQLScriptType.Create, SQLScriptType.Alter
                    ' A primary key is scripted as a table constraint, ALTER TABLE ... ADD
                    ' CONSTRAINT [name] PRIMARY KEY, rather than as a CREATE INDEX statement.
                    If mbolIsPrimaryKey Then
                        sql.Append("ALTER TABLE [" + mstrObjectOwner + "].[" + mstrObjectName + "] ")
                        sql.AppendNewLine()
                        sql.Append("" + vbTab + "ADD CONSTRAINT [" + mstrName + "] PRIMARY KEY ")
                    Else
                        sql.Append("CREATE ")
                    End If

                    ' UNIQUE is written only for non-primary-key indexes, because PRIMARY KEY
                    ' already implies uniqueness.
                    If mbolIsUniqueConstraint And (Not mbolIsPrimaryKey) Then
                        sql.Append("UNIQUE ")
                    End If
                    ' Either CLUSTERED or NONCLUSTERED is always written, so the statement never
                    ' depends on the server's default.
                    If mbolIsClustered Then
                        sql.Append("CLUSTERED ")
                    Else
                        sql.Append("NONCLUSTERED ")
                    End If
                    ' The constraint name has already been written in the ALTER TABLE line, so
                    ' only plain indexes get the INDEX [name] ON [owner].[table] part.
                    If mbolIsPrimaryKey Then
                        '' leave name out for primary key
                    Else
                        sql.Append("INDEX [" + mstrName + "] ")
                        sql.AppendNewLine()
                        sql.Append("" + vbTab + "ON [" + mstrObjectOwner + "].[" + mstrObjectName + "]")
                    End If
                    sql.AppendNewLine()

                    ' column list
                    sql.Append(vbTab + "(")
                    sql.AppendNewLine()
                    Dim column As SQLSchemaColumn
                    ' Each column is written bracketed and followed by a comma and a line break,
                    ' so the list needs trimming once the loop ends.
                    For Each column In mColumnList
                        sql.Append(vbTab & vbTab + "[" + column.Name + "],")
                        sql.AppendNewLine()
                    Next
                    ' Removes the last three characters, meaning the trailing comma after the last
                    ' column and the line break that follows it, before the closing parenthesis is
                    ' added.
                    sql.Remove(sql.Length() - 3, 3)
                    sql.AppendNewLine()
                    sql.Append(vbTab + ")")

                    ' start 'WITH ' section
                    If ((mintFillFactor > 0) Or _
                            (Not (mbolIsPrimaryKey) And (mbolPad Or (mbolIsUniqueConstraint And mbolIgnoreDuplicates) Or mbolNoRecompute))) Then
                        ' The WITH header is written only when at least one of the options below
                        ' will follow. Its condition combines the same tests as the individual
                        ' options, so the two must be kept in step.
                        sql.AppendNewLine()
                        sql.Append(vbTab + "WITH ")
                        sql.AppendNewLine()
                    End If

                    ' For a primary key only FILLFACTOR can appear. A fill factor of 0 means no
                    ' FILLFACTOR clause is written.
                    If mintFillFactor > 0 Then
                        sql.Append(vbTab + vbTab + "FILLFACTOR = " + CType(mintFillFactor, String))
                        bolIsFirstSet = True
                    End If

                    ' bolIsFirstSet records that an option has already been written, so each later
                    ' option is preceded by a comma and a line break. With FillFactor 0 and only
                    ' NoRecompute set, STATISTICS_NORECOMPUTE is written with no comma.
                    If (mbolPad) And (Not mbolIsPrimaryKey) Then
                        If bolIsFirstSet Then
                            sql.Append(",")
                            sql.AppendNewLine()
                        End If
                        sql.Append(vbTab + vbTab + "PAD_INDEX")
                        bolIsFirstSet = True
                    End If

                    ' IGNORE_DUP_KEY is emitted only when the index is also a unique constraint,
                    ' never on its own.
                    If (mbolIgnoreDuplicates And mbolIsUniqueConstraint And (Not mbolIsPrimaryKey)) Then
                        If bolIsFirstSet Then
                            sql.Append(",")
                            sql.AppendNewLine()
                        End If
                        sql.Append(vbTab + vbTab + "IGNORE_DUP_KEY")
                        bolIsFirstSet = True
                    End If

                    If (mbolNoRecompute) And (Not mbolIsPrimaryKey) Then
                        If bolIsFirstSet Then
                            sql.Append(",")
                            sql.AppendNewLine()
                        End If
                        sql.Append(vbTab + vbTab + "STATISTICS_NORECOMPUTE")
                        bolIsFirstSet = True
                    End If

                    ' filegroup
                    sql.AppendNewLine()
                    ' The ON clause is always written, using whatever is in mstrFileGroup.
                    sql.Append(vbTab + "ON [" + mstrFileGroup + "] ")
                Case SQLScriptType.Drop
                    ' Primary keys and unique constraints are removed with ALTER TABLE ... DROP
                    ' CONSTRAINT; anything else uses DROP INDEX.
                    If mbolIsPrimaryKey Or mbolIsUniqueConstraint Then
                        sql.Append("ALTER TABLE [" + mstrObjectOwner + "].[" + mstrObjectName + "]" + Environment.NewLine + vbTab + "DROP CONSTRAINT ")

                    Else
                        ' This DROP INDEX form qualifies the index with the table name only, as
                        ' table.index, without the owner.
                        sql.Append("DROP INDEX [" + mstrObjectName + "].")
                    End If
                    sql.Append("[" + mstrName + "]" + Environment.NewLine)
            End Select

            ' Every script ends with an extra line break. For a script type not handled above,
            ' that line break is the whole result.
            sql.AppendNewLine()
            Return sql.ToString()

        End Function


        ''' <summary>
        ''' Collect the candidate information as required by the reports in the Compliance Review - Clustered Index Keys section
        ''' </summary>
        ''' <remarks>
        ''' Information collected avoids expensive processing during report generation
        ''' </remarks>
        Public Shared Function PrepareClusteredIndexCandidateColumns() As Boolean

            ' Reads the candidate columns from the audit database, queries SQL Server for the row
            ' count, distinct count and blank-string count of each one, and writes the three
            ' counts back to schemaColumns. The result is True only if the loop completes; a
            ' failed distinct, blank or update step returns early with False.
            Dim cnnStartTime As DateTime
            Dim cnnTime As DateTime
            Dim dteAllCountStartTime As DateTime
            Dim dteAllCountFinished As DateTime
            Dim tspLastCalcDuration As TimeSpan
            Dim bolEverythingOk As Boolean
            Dim IntRowsAffected As Integer
            Dim dtbColumnList As DataTable
            Dim IntRecCount As Integer
            Dim IntUniqueCount As Integer
            Dim IntEmptyNotNULLStringCount As Integer
            Dim strObjectOwner As String = String.Empty
            Dim strCommandText As String
            Dim strObjectName As String = String.Empty
            Dim strName As String = String.Empty


            Const ERR_STATS_LOAD As String = "Statistics collection for the clustered index candidates columns has failed."

            Dim cnnSQLServer As SqlClient.SqlConnection
            Dim cnnCYVETOAccessAuditData As OleDbConnection
            Dim cmdSQLServer As SqlClient.SqlCommand
            Dim cmdAccessUpdate As OleDbCommand
            Dim strDataType As String

            dtbColumnList = New DataTable
            ' Rows come from the qrySchemaColumnsClusteredIndexCandidates query. Each row gives
            ' the Name, ObjectName, ObjectOwner and DataType of one candidate column.
            clsLocalDataHandling.GetTableFromAccessDB(dtbColumnList, "qrySchemaColumnsClusteredIndexCandidates", CommandType.StoredProcedure)
            ' One SQL Server connection and one Access connection are opened once and reused for
            ' every column, instead of connecting per query.
            cnnSQLServer = New SqlClient.SqlConnection(WorkingDatabaseSettings.CnnString())


            ' We are using the cnnstring in DAL as we are updating table here
            cnnCYVETOAccessAuditData = New OleDbConnection(gstrCnnStrAccessAuditorData)

            ' The Finally block closes whichever connections got opened, whether the loop
            ' completes or returns early.
            Try

                ' Open up Access Connection to use through iteration
                cnnCYVETOAccessAuditData.Open()

                ' Instantiate the command object and set connection
                cmdAccessUpdate = New OleDbCommand
                cmdAccessUpdate.CommandType = CommandType.Text
                cmdAccessUpdate.Connection = cnnCYVETOAccessAuditData

                ' Open up SQL Server Connection to use through iteration
                cmdSQLServer = New SqlClient.SqlCommand
                cmdSQLServer.Connection = cnnSQLServer
                cnnSQLServer.Open()

                dteAllCountStartTime = DateTime.Now
                ' Rows are handled one by one, but the table row count is taken only when
                ' ObjectName changes. This relies on each table's columns coming back together; a
                ' table that appears again later is simply counted again.
                For Each dtrColumn As DataRow In dtbColumnList.Rows

                    strName = CType(dtrColumn("Name"), String)
                    ' Under Option Compare Text this comparison ignores case. The first row always
                    ' counts as a change, because strObjectName starts empty.
                    If strObjectName <> dtrColumn("ObjectName").ToString() Then
                        If strObjectName <> String.Empty Then
                            cnnTime = DateTime.Now
                            tspLastCalcDuration = cnnTime.Subtract(cnnStartTime)
                        End If

                        strObjectOwner = dtrColumn("ObjectOwner").ToString()
                        ' A blank owner is treated as dbo, both for the SQL Server queries and for
                        ' the WHERE clause of the update.
                        If strObjectOwner.Trim() = String.Empty Then
                            strObjectOwner = "dbo"
                        End If
                        strObjectName = dtrColumn("ObjectName").ToString()

                        cnnStartTime = DateTime.Now

                        ' Any ] inside a name is doubled so that the bracketed identifier stays
                        ' intact, e.g. a]b becomes [a]]b].
                        strCommandText = String.Format("SELECT Count(*) FROM [{0}].[{1}] AS RecCount", _
                                                       Replace(strObjectOwner, "]", "]]"), Replace(strObjectName, "]", "]]"))

                        cmdSQLServer.CommandText = strCommandText

                        ' If the table count fails, the error is shown and the loop carries on
                        ' with a count of 0. Failures in the later queries end the
                        ' method instead.
                        IntRecCount = 0
                        Try
                            IntRecCount = Convert.ToInt32(cmdSQLServer.ExecuteScalar())
                        Catch sqlExc As SqlClient.SqlException
                            SqlAuditorMessageBox.ShowErrorMsg(ERR_STATS_LOAD, sqlExc, True)
                        End Try

                    End If

                    ' text, ntext, image and xml columns cannot be used with DISTINCT in SQL
                    ' Server, so their distinct count is recorded as 0 without querying.
                    strDataType = CStr(dtrColumn("DataType")).ToLower()

                    If strDataType = "text" Or _
                        strDataType = "ntext" Or _
                        strDataType = "image" Or _
                        strDataType = "xml" Then
                        IntUniqueCount = 0
                    Else
                        ' Counting the rows of a DISTINCT subquery treats NULL as one value. For
                        ' example, the values 1, 1, 2 and NULL give 3.
                        strCommandText = String.Format("SELECT Count(*) AS UniqueCount FROM (SELECT DISTINCT [{0}] FROM [{1}].[{2}]) AS UniqueRecords", _
                            Replace(strName, "]", "]]"), Replace(strObjectOwner, "]", "]]"), Replace(strObjectName, "]", "]]"))

                        cmdSQLServer.CommandText = strCommandText

                        Try
                            IntUniqueCount = Convert.ToInt32(cmdSQLServer.ExecuteScalar())
                        Catch sqlExc As SqlClient.SqlException
                            SqlAuditorMessageBox.ShowErrorMsg(ERR_STATS_LOAD, sqlExc, True)
                            Return bolEverythingOk
                        End Try
                    End If

                    ' The type is read again without lower-casing. Under Option Compare Text the
                    ' comparisons below ignore case anyway.
                    strDataType = CStr(dtrColumn("DataType"))
                    IntEmptyNotNULLStringCount = 0

                    ' Only character types get a blank count. The comparison with '' never matches
                    ' NULL values, so this counts empty or all-space values that are not NULL.
                    If strDataType = "char" Or _
                        strDataType = "varchar" Or _
                        strDataType = "text" Or _
                        strDataType = "nvarchar" Or _
                        strDataType = "ntext" Or _
                        strDataType = "nchar" Then

                        strCommandText = String.Format("SELECT Count(*) AS RecCount " + _
                                                        " FROM [{0}].[{1}] WHERE LTRIM(RTRIM([{2}])) =''", _
                                                        Replace(strObjectOwner, "]", "]]"), Replace(strObjectName, "]", "]]"), Replace(strName, "]", "]]") _
                                                      )

                        cmdSQLServer.CommandText = strCommandText
                        Try
                            IntEmptyNotNULLStringCount = Convert.ToInt32(cmdSQLServer.ExecuteScalar())
                        Catch sqlExc As SqlClient.SqlException
                            SqlAuditorMessageBox.ShowErrorMsg(ERR_STATS_LOAD, sqlExc, True)
                            Return bolEverythingOk
                        End Try
                    End If


                    ' Update the schemaTable
                    '======================
                    strCommandText = String.Format("UPDATE schemaColumns " + _
                                                    "SET RecCount = {0}, " + _
                                                    "UniqueCount = {1}, " + _
                                                    "EmptyNotNULLStringCount = {2} " + _
                                                    "WHERE (ObjectOwner={3}) " + _
                                                    "AND (ObjectName={4}) " + _
                                                    "AND (Name={5});", _
                                                    "?", "?", "?", "?", "?", "?" _
                                                    )

                    cmdAccessUpdate.CommandText = strCommandText
                    ' The command object is reused for every column, so the previous column's
                    ' parameters must be cleared first.
                    cmdAccessUpdate.Parameters.Clear()

                    ' OleDb binds parameters by position to the ? markers and ignores their names.
                    ' The order in AddRange must therefore match the SET and WHERE order: the
                    ' three counts, then owner, table and column.
                    Dim prmRecCount As OleDbParameter = New OleDbParameter("@pRecCount", IntRecCount)
                    Dim prmUniqueCount As OleDbParameter = New OleDbParameter("@pUniqueCount", IntUniqueCount)
                    Dim prmEmptyNotNULLStringCount As OleDbParameter = _
                                New OleDbParameter("@pEmptyNotNULLStringCount", IntEmptyNotNULLStringCount)
                    Dim prmObjectOwner As OleDbParameter = New OleDbParameter("@pObjectOwner", strObjectOwner)
                    Dim prmObjectName As OleDbParameter = New OleDbParameter("@pObjectName", strObjectName)
                    Dim prmName As OleDbParameter = New OleDbParameter("@pName", strName)

                    cmdAccessUpdate.Parameters.AddRange( _
                            New OleDbParameter() _
                               {prmRecCount, prmUniqueCount, _
                               prmEmptyNotNULLStringCount, _
                               prmObjectOwner, prmObjectName, prmName} _
                        )

                    Try
                        ' The update matches on owner, table and column name. If no row matches,
                        ' IntRowsAffected is 0 and no error is raised.
                        IntRowsAffected = cmdAccessUpdate.ExecuteNonQuery()
                    Catch sqlExc As OleDbException
                        SqlAuditorMessageBox.ShowErrorMsg(ERR_STATS_LOAD, sqlExc, True)
                        'return the boolean flag of success or failure, also take into account if an error had happened
                        Return bolEverythingOk
                    End Try

                Next        ' Iterate through the column list and update the access database

                cnnTime = DateTime.Now
                ' The second assignment below replaces this per-table duration with the elapsed
                ' time of the whole run.
                tspLastCalcDuration = cnnTime.Subtract(cnnStartTime)

                dteAllCountFinished = DateTime.Now
                tspLastCalcDuration = dteAllCountFinished.Subtract(dteAllCountStartTime)

                ' This is reached only after every row has been processed, so any early return
                ' above leaves the result False.
                bolEverythingOk = True

            Finally
                ' The state is checked before closing, because Open may have failed before one or
                ' both connections were opened.
                If cnnSQLServer.State = ConnectionState.Open Then cnnSQLServer.Close()
                If cnnCYVETOAccessAuditData.State = ConnectionState.Open Then cnnCYVETOAccessAuditData.Close()
            End Try

            Return bolEverythingOk

        End Function


    End Class


    ''' <summary>
    ''' Holds the schemaIndexes rows of one table, optionally only those for one column. There is
    ''' one SQLSchemaIndex per index column, so a two-column index gives two entries with the same
    ''' Name.
    ''' </summary>
    Public Class SQLSchemaIndexList
        Inherits SQLSchemaObjectBase
        Implements IEnumerable

        ''' <summary>
        ''' Ordered by index name, then column order, as LoadSchema reads them.
        ''' </summary>
        Protected maylIndex As New ArrayList

        Protected mstrTableNameOwner As String
        Protected mstrColumnNameOwner As String

        ''' <summary>
        ''' Restricts the list to rows whose ColumnName matches, i.e. the indexes that use that
        ''' column.
        ''' </summary>
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String, ByVal pstrTableNameOwner As String, ByVal pstrColumnNameOwner As String)
            mstrColumnNameOwner = pstrColumnNameOwner
            ConstructorInternal(pstrSchemaSourceConnectionString, pstrTableNameOwner)
        End Sub

        ''' <summary>
        ''' Leaves mstrColumnNameOwner as Nothing. In VB, Nothing equals String.Empty, so LoadSchema
        ''' applies no column filter.
        ''' </summary>
        Public Sub New(ByVal pstrSchemaSourceConnectionString As String, ByVal pstrTableNameOwner As String)
            ConstructorInternal(pstrSchemaSourceConnectionString, pstrTableNameOwner)
        End Sub

        Protected Sub ConstructorInternal(ByVal pstrSchemaSourceConnectionString As String, ByVal pstrTableNameOwner As String)

            mstrSchemaSourceConnectionString = pstrSchemaSourceConnectionString
            mstrTableNameOwner = pstrTableNameOwner
            mstrSchemaSourceSQL = "schemaIndexes"

        End Sub


        ''' <summary>
        ''' Returns the first entry whose Name matches, ignoring case under Option Compare Text;
        ''' because of the sort order this is the entry with the lowest ColumnOrder. Returns Nothing
        ''' when no entry matches.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal pstrIndexName As String) As SQLSchemaIndex
            Get
                CheckSchemaLoaded()

                Dim objIndex As SQLSchemaIndex

                For Each objIndex In maylIndex
                    If objIndex.Name = pstrIndexName Then
                        Return objIndex
                    End If
                Next

                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' Zero-based position in the per-column list; an out-of-range index makes ArrayList throw
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As SQLSchemaIndex
            Get
                CheckSchemaLoaded()
                Return CType(maylIndex.Item(index), SQLSchemaIndex)
            End Get
        End Property
        Public Property TableNameOwner() As String
            Get
                Return mstrTableNameOwner
            End Get
            Set(ByVal Value As String)
                mstrTableNameOwner = Value
            End Set
        End Property
        Public Property ColumnNameOwner() As String
            Get
                Return mstrColumnNameOwner
            End Get
            Set(ByVal Value As String)
                mstrColumnNameOwner = Value
            End Set
        End Property
        ''' <summary>
        ''' Counts per-column rows, not distinct indexes.
        ''' </summary>
        ReadOnly Property Count() As Integer
            Get
                CheckSchemaLoaded()
                Return maylIndex.Count
            End Get
        End Property

        ''' <summary>
        ''' calls the stored procedure building the file group list from the schemaIndexes table
        ''' </summary>
        ''' <param name="strFileGroupCountMax">
        ''' returns: the file group name where the number of indexes stored on it is max.
        ''' </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetIndexFileGroupList(ByRef strFileGroupCountMax As String) As ArrayList
            ' Reads the qryIndexFileGroup rows in query order and returns their FileGroup names.
            Dim OleDataReader As OleDbDataReader
            Dim conCYVETOAccessAuditData As OleDbConnection
            Dim cmdCYVETOAccessAuditData As OleDbCommand
            ' Only a strictly larger FileGroupCount replaces the current maximum. So ties keep the
            ' first filegroup read: counts FG1 5, FG2 7 and FG3 7 give FG2. If every count is 0 or
            ' there are no rows, strFileGroupCountMax keeps the value the caller passed in.
            Dim MaxRecCount As Integer = 0

            conCYVETOAccessAuditData = New OleDbConnection(gstrCnnStrAccessAuditorData)
            cmdCYVETOAccessAuditData = New OleDbCommand("SELECT * FROM [qryIndexFileGroup]", conCYVETOAccessAuditData)

            Dim alyFileGroupList As New ArrayList

            Try
                conCYVETOAccessAuditData.Open()
                OleDataReader = cmdCYVETOAccessAuditData.ExecuteReader

                While OleDataReader.Read
                    alyFileGroupList.Add(OleDataReader("FileGroup").ToString)
                    If MaxRecCount < Convert.ToInt32(OleDataReader("FileGroupCount")) Then
                        MaxRecCount = Convert.ToInt32(OleDataReader("FileGroupCount"))
                        strFileGroupCountMax = OleDataReader("FileGroup").ToString
                    End If
                End While

                OleDataReader.Close()

            Finally
                ' Closing happens in Finally, so the connection is released even if the query or a
                ' conversion throws.
                conCYVETOAccessAuditData.Close()
            End Try

            Return alyFileGroupList
        End Function

        Protected Overrides Function LoadSchema() As Boolean

            Dim sdrSchema As OleDbDataReader
            Dim sic As SQLSchemaIndex
            Dim strSQL As String

            ' Quotes in the table and column names are doubled before being placed in the
            ' literals. Ordering by Name, then ColumnOrder, keeps each index's columns together
            ' and in key order.
            strSQL = "SELECT * FROM [" + mstrSchemaSourceSQL + "] WHERE [ObjectName]='" + Replace(mstrTableNameOwner, "'", "''") + "' "
            If mstrColumnNameOwner = String.Empty Then
            Else
                strSQL += "AND [ColumnName] = '" + Replace(mstrColumnNameOwner, "'", "''") + "' "
            End If
            strSQL += "ORDER BY [Name], [ColumnOrder]"
            sdrSchema = GetSchemaDataReader(strSQL)

            ' Clearing first means a reload replaces the list rather than appending duplicate
            ' entries.
            maylIndex.Clear()
            Do While sdrSchema.Read()
                ' Each entry shares this list's connection string, so its own LoadSchema can fetch
                ' its column list later. Values are assigned through setters, which do not trigger
                ' loading.
                sic = New SQLSchemaIndex(mstrSchemaSourceConnectionString)
                ' Convert.ToBoolean and Convert.ToInt32 throw on a DBNull field, while
                ' Convert.ToString turns DBNull into an empty string.
                sic.IsClustered = Convert.ToBoolean(sdrSchema("Clustered"))
                sic.ColumnName = Convert.ToString(sdrSchema("ColumnName"))
                sic.ColumnOrder = Convert.ToInt32(sdrSchema("ColumnOrder"))
                sic.FillFactor = Convert.ToInt32(sdrSchema("FillFactor"))
                sic.IsIgnoreDuplicates = Convert.ToBoolean(sdrSchema("Ignoredup"))
                sic.IsOnComputed = Convert.ToBoolean(sdrSchema("IsOnComputed"))
                sic.Name = Convert.ToString(sdrSchema("Name"))
                sic.IsNoRecompute = Convert.ToBoolean(sdrSchema("NoRecompute"))
                sic.ObjectName = Convert.ToString(sdrSchema("ObjectName"))
                sic.ObjectOwner = Convert.ToString(sdrSchema("ObjectOwner"))
                sic.ObjectType = Convert.ToString(sdrSchema("ObjectType"))
                sic.IsOrder = Convert.ToBoolean(sdrSchema("Order"))
                sic.IsPadded = Convert.ToBoolean(sdrSchema("Pad"))
                sic.IsPrimaryKey = Convert.ToBoolean(sdrSchema("PrimaryKey"))
                sic.Size = Convert.ToInt32(sdrSchema("Size"))
                ' The setter trims the stored script and appends a line break.
                sic.SQLScript = Convert.ToString(sdrSchema("SQLScript"))
                sic.IsUniqueConstraint = Convert.ToBoolean(sdrSchema("UniqueConstraint"))
                sic.IsUniqueIndex = Convert.ToBoolean(sdrSchema("UniqueIndex"))
                sic.FileGroup = Convert.ToString(sdrSchema("FileGroup"))

                maylIndex.Add(sic)
            Loop
            sdrSchema.Close()

            ' Set only after the reader has been fully consumed and closed.
            mbolIsSchemaLoaded = True
            mbolIsSchemaCurrent = True

        End Function


        ''' <summary>
        ''' Enumerates the per-column SQLSchemaIndex entries, loading them first if needed.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

            CheckSchemaLoaded()
            Return (maylIndex.GetEnumerator())

        End Function

    End Class

End Namespace
