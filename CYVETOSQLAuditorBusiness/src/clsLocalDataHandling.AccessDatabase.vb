Option Compare Text
Imports System.Data.OleDb
Imports CYVETO.SQLAuditor.RAD.Common
Imports Microsoft.ApplicationBlocks.ExceptionManagement
Imports Microsoft.ApplicationBlocks.Data
Imports CYVETO.SQLAuditor.RAD.BusinessService
Imports CYVETO.SQLAuditor.RAD.Data.tblRuleDataSet


''' <summary>
''' Every member reads the Access database through gstrCnnStrAccessAuditorData, and each method
''' opens and closes its own OleDbConnection, so no connection stays open between calls.
''' </summary>
Partial Public Module clsLocalDataHandling

#Region " Options "

    ''' <summary>
    ''' Table, column and key names spliced into the SQL text of the two send-info option methods
    ''' below; the option row is found by comparing optionId as text.
    ''' </summary>
    Private optionsTableName As String = "tblOptions"
    Private optionIdFieldName As String = "optionId"
    Private optionValueFieldName As String = "optionValue"
    Private sendInfoToCYVETOOptionsName As String = "sendinfotossw"
#End Region

#Region "Options Methods"

    ''' <summary>
    ''' Writes '1' or '0' into the existing option row; if no row has that optionId the UPDATE
    ''' affects nothing and the function still returns True. Only an OleDbException is published and
    ''' turned into False.
    ''' </summary>
    Public Function UpdatedAllowSendInfoToCYVETO(ByVal isSendInfo As Boolean) As Boolean
        Dim cnn As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmd As New OleDbCommand(String.Format("UPDATE {0} SET {1} = '{2}' WHERE {3}='{4}'", _
                                    optionsTableName, _
                                    optionValueFieldName, _
                                    IIf(isSendInfo, "1", "0"), _
                                    optionIdFieldName, _
                                    sendInfoToCYVETOOptionsName), _
                                    cnn)
        Try
            cnn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As OleDbException
            ExceptionManager.Publish(ex)
            Return False
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
        Return True
    End Function

    Public Function GetAllowSendInfoToCYVETO() As Boolean
        Dim cnn As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmd As New OleDbCommand(String.Format("SELECT {0} FROM {1} WHERE {2}='{3}'", _
                                    optionValueFieldName, _
                                    optionsTableName, _
                                    optionIdFieldName, _
                                    sendInfoToCYVETOOptionsName), cnn)

        Try
            cnn.Open()
            ' After trimming, only the text "0" yields False; "1", "yes" or " 1 " all yield True,
            ' and " 0 " yields False because of the Trim.
            Dim objValue As Object = cmd.ExecuteScalar
            If objValue Is Nothing Then Return True
            Return Not CStr(objValue).Trim = "0"
        Catch ex As InvalidCastException
            ' A DBNull value cannot be converted by CStr and raises InvalidCastException, which is
            ' read as allowed.
            Return True
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function
#End Region

#Region " Reference DB "


    ''' <summary>
    ''' Looks up the stored average scan time for one server and database pair and formats it for
    ''' display; an empty string means the pair has no row or no average yet.
    ''' </summary>
    Public Function SchemaDatabasesTimeGetAverage(ByVal pstrDatabaseServer As String, ByVal pstrDatabaseName As String) As String
        Dim seconds As Integer
        Dim ts As System.TimeSpan
        Dim strTime As String
        Dim strSql As String = "SELECT [SecondsAverage] FROM [schemaDatabases] WHERE [DatabaseServer]=? AND [DatabaseName]=?"
        ' The two values bind to the ? placeholders by position, server first, because OLE DB
        ' ignores parameter names.
        Dim objResult As Object = GetScalarFromAccessDBParameterized(strSql, pstrDatabaseServer, pstrDatabaseName)

        If objResult Is Nothing OrElse IsDBNull(objResult) Then
            Return String.Empty
        Else
            ' The stored value must convert to Integer; for example 125 becomes a TimeSpan of 2
            ' minutes 5 seconds before formatting.
            seconds = CType(objResult, Integer)
            ts = TimeSpan.FromSeconds(seconds)
            strTime = CYVETO.Framework.Utilities.TimeSpanFormatter.ToCYVETOTimeSpanFormat(ts)
            Return strTime
        End If
    End Function

    ''' <summary>
    ''' Records one more schema scan: marks every schemaDatabases row as not current, then finds the
    ''' row for this server and database and sets it current with an incremented scan count and a
    ''' running average of scan seconds, so each scan weighs equally in the average.
    ''' </summary>
    Public Function SchemaDatabasesTimeUpdate(ByVal pdtbSchemaDatabases As DataTable, ByVal ptsSchemaScan As TimeSpan) As Boolean
        Dim dap As OleDbDataAdapter
        Dim dbl_TimesProcessed As Double
        Dim dbl_SecondsAverage As Double
        Dim cnnWorkDB As New OleDbConnection(gstrCnnStrAccessAuditorData)
        dap = New OleDbDataAdapter("SELECT * FROM [schemaDatabases]", cnnWorkDB)
        ' AddWithKey loads the table's primary key so Rows.Find can take the two-part key below
        ' and the command builder can generate an UPDATE.
        dap.MissingSchemaAction = MissingSchemaAction.AddWithKey
        Dim cmb As New OleDbCommandBuilder(dap)

        ' Brackets quote the generated table and column names for Access.
        cmb.QuotePrefix = "["
        cmb.QuoteSuffix = "]"

        ' add information to schemaDatabases
        Dim dtbSchemaDatabases As New DataTable("schemaDatabases")
        ' Two-element key array: server name then database name, in the order of the primary key
        ' columns.
        Dim valuesPK(1) As Object

        ' Runs before Fill so the loaded rows already show DatabaseCurrent = 0; only the row
        ' changed below is written back with DatabaseCurrent set.
        Dim cmmSchemaDatabasesSetNotCurrent As New OleDbCommand("UPDATE [schemaDatabases] SET [DatabaseCurrent] = 0", cnnWorkDB)

        Try
            cnnWorkDB.Open()
            cmmSchemaDatabasesSetNotCurrent.ExecuteNonQuery()

            dap.Fill(dtbSchemaDatabases)

            Dim drwSchemaDatabases As DataRow
            ' Only the first row of pdtbSchemaDatabases is read; an empty table makes Rows(0)
            ' throw before anything is saved.
            Dim drwSchemaDatabasesCurrent As DataRow = pdtbSchemaDatabases.Rows(0)

            ' The server part comes from WorkingDatabaseSettings, not from the passed table, so
            ' only DatabaseName is taken from pdtbSchemaDatabases.
            valuesPK(0) = WorkingDatabaseSettings.ServerName
            valuesPK(1) = drwSchemaDatabasesCurrent.Item("DatabaseName").ToString

            drwSchemaDatabases = dtbSchemaDatabases.Rows.Find(valuesPK) ' find using PK [DatabaseName]
            If drwSchemaDatabases Is Nothing Then
                ' database not found -> add up with values ready to be inserted
                drwSchemaDatabases = dtbSchemaDatabases.NewRow
                ' A first scan starts the count at 1 with this scan's time as the average.
                dbl_TimesProcessed = 1
                dbl_SecondsAverage = ptsSchemaScan.TotalSeconds
            Else
                ' existing database -> update
                If drwSchemaDatabases("TimesProcessed") Is System.DBNull.Value Then
                    ' handle null value in [TimesProcessed] field
                    dbl_TimesProcessed = 1
                    dbl_SecondsAverage = ptsSchemaScan.TotalSeconds
                Else
                    ' set new times processed
                    dbl_TimesProcessed = Convert.ToInt32(drwSchemaDatabases.Item("TimesProcessed"))
                    ' The stored average is read back through Convert.ToInt32, which rounds a
                    ' fractional average to a whole number before it is combined.
                    dbl_SecondsAverage = Convert.ToInt32(drwSchemaDatabases.Item("SecondsAverage"))
                    ' Running mean: with an average of 40 over 3 scans and a new scan of 60
                    ' seconds, (40 * 3 + 60) / 4 = 45 and the count becomes 4.
                    dbl_SecondsAverage = (dbl_SecondsAverage * dbl_TimesProcessed + ptsSchemaScan.TotalSeconds) / (dbl_TimesProcessed + 1)
                    dbl_TimesProcessed += 1
                End If
            End If

            With drwSchemaDatabases
                .BeginEdit()
                .Item("DatabaseServer") = WorkingDatabaseSettings.ServerName
                .Item("DatabaseName") = drwSchemaDatabasesCurrent.Item("DatabaseName")
                .Item("DatabaseCurrent") = True
                .Item("TimesProcessed") = dbl_TimesProcessed
                .Item("SecondsAverage") = dbl_SecondsAverage
                .Item("LastProcessedDate") = Date.Now
                .EndEdit()
            End With

            ' Commands are generated from the SELECT * schema with the loaded key; the adapter
            ' writes only rows whose state changed.
            dap.UpdateCommand = cmb.GetUpdateCommand
            dap.InsertCommand = cmb.GetInsertCommand
            dap.Update(dtbSchemaDatabases)
            Return True

        Finally
            If cnnWorkDB.State = ConnectionState.Open Then cnnWorkDB.Close()
        End Try
    End Function


#End Region


    ''' <summary>
    ''' Loads tblOptionStandardColumns into a DataSet table named UserDefinedSystemColumn and wires
    ''' dap with insert, update and delete commands; the caller keeps cnn, dap and the DataSet and
    ''' later hands all three to UserDefinedSystemColumnUpdate. A second in-memory table of type
    ''' names is added for lookup.
    ''' </summary>
    Public Function GetUserDefinedSystemColumns( _
        ByRef cnn As OleDbConnection, _
        ByRef dap As OleDbDataAdapter) _
        As DataSet

        Const strSQL As String = "SELECT * FROM tblOptionStandardColumns"
        Dim cmmSelect As New OleDbCommand(strSQL, cnn)
        Dim cmmInsert As OleDbCommand
        Dim cmmUpdate As OleDbCommand
        Dim cmmDelete As OleDbCommand
        Dim dstUserDefinedSystemColumn As DataSet
        Dim dtbUserDefinedSystemColumn As DataTable
        Dim colName As DataColumn
        Dim colDataLength As DataColumn
        Dim colChangeable As DataColumn

        Dim rowBigInt, rowBinary, rowBit, rowChar, rowDateTime As DataRow
        Dim rowDecimal, rowFloat, rowImage, rowInt, rowMoney As DataRow
        Dim rowNChar, rowNText, rowNumeric, rowNVarChar, rowReal As DataRow
        Dim rowSmallDateTime, rowSmallInt, rowSmallMoney, rowSQLVariant As DataRow
        Dim rowText, rowTimeStamp, rowTinyInt, rowUniqueIdentifier As DataRow
        Dim rowVarBianry, rowVarChar As DataRow
        Dim parColumn As OleDbParameter
        ' The SelectCommand and the other three commands are all replaced, so whatever the passed
        ' adapter held before is overwritten by this call.
        dap.SelectCommand = cmmSelect

        cmmInsert = New OleDbCommand( _
            "INSERT INTO tblOptionStandardColumns " & _
            "(ColumnName, Datatype, DefaultValue,  AllowNulls, Description, WithCheck,DataLength ) " & _
            "VALUES (@ColumnName, @DataType, @DefaultValue,  @AllowNulls, @Description, @WithCheck, @DataLength)", _
            cnn)
        ' AddParameter adds the parameters in the order of the INSERT value list; OLE DB binds
        ' them by position, so the @ names are only labels.
        AddParameter(cmmInsert, parColumn)
        dap.InsertCommand = cmmInsert


        cmmUpdate = New OleDbCommand()
        ' qryOptionStandardColumnsUpdate is a saved Access query; it must declare its parameters
        ' in the order AddParameter adds them, ending with ColumnID.
        cmmUpdate.CommandType = CommandType.StoredProcedure
        cmmUpdate.CommandText = "qryOptionStandardColumnsUpdate"
        cmmUpdate.Connection = cnn
        AddParameter(cmmUpdate, parColumn)
        dap.UpdateCommand = cmmUpdate


        cmmDelete = New OleDbCommand( _
            "DELETE FROM tblOptionStandardColumns " & _
            "WHERE (ColumnID = @ColumnID)", _
            cnn)
        Dim parColumnID As OleDbParameter

        ' Deletes are matched on ColumnID alone, so the loaded rows must carry ColumnID from the
        ' Fill.
        parColumnID = cmmDelete.Parameters.Add("@ColumnID", OleDbType.Integer)
        parColumnID.SourceColumn = "ColumnID"
        parColumnID.SourceVersion = DataRowVersion.Current

        dap.DeleteCommand = cmmDelete

        dstUserDefinedSystemColumn = New DataSet("UserDefinedSystemColumn")
        Try
            cnn.Open()
            ' The connection is closed again in Finally, so cnn is handed back closed and
            ' UserDefinedSystemColumnUpdate opens it for its own Update.
            dap.Fill(dstUserDefinedSystemColumn, "UserDefinedSystemColumn")
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try


        '-------------------------------------------------------------------
        colName = New DataColumn("Name", Type.GetType("System.String"))

        colDataLength = New DataColumn("DataLength", Type.GetType("System.Int32"))

        colChangeable = New DataColumn("Changeable", Type.GetType("System.Boolean"))

        dtbUserDefinedSystemColumn = New DataTable("DataType")
        dtbUserDefinedSystemColumn.Columns.Add(colName)
        dtbUserDefinedSystemColumn.Columns.Add(colDataLength)
        dtbUserDefinedSystemColumn.Columns.Add(colChangeable)

        ' Rows are added in alphabetical order of Name, which is the order a bound list shows them
        ' unless it sorts.
        rowBigInt = dtbUserDefinedSystemColumn.NewRow
        rowBigInt.Item("Name") = "bigint"
        rowBigInt.Item("DataLength") = 8
        rowBigInt.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowBigInt)

        rowBinary = dtbUserDefinedSystemColumn.NewRow
        rowBinary.Item("Name") = "binary"
        rowBinary.Item("DataLength") = 50
        rowBinary.Item("Changeable") = True
        dtbUserDefinedSystemColumn.Rows.Add(rowBinary)

        rowBit = dtbUserDefinedSystemColumn.NewRow
        rowBit.Item("Name") = "bit"
        rowBit.Item("DataLength") = 1
        rowBit.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowBit)

        rowChar = dtbUserDefinedSystemColumn.NewRow
        rowChar.Item("Name") = "char"
        rowChar.Item("DataLength") = 10
        rowChar.Item("Changeable") = True
        dtbUserDefinedSystemColumn.Rows.Add(rowChar)

        rowDateTime = dtbUserDefinedSystemColumn.NewRow
        rowDateTime.Item("Name") = "datetime"
        rowDateTime.Item("DataLength") = 8
        rowDateTime.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowDateTime)

        rowDecimal = dtbUserDefinedSystemColumn.NewRow
        rowDecimal.Item("Name") = "decimal"
        rowDecimal.Item("DataLength") = 9
        rowDecimal.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowDecimal)

        rowFloat = dtbUserDefinedSystemColumn.NewRow
        rowFloat.Item("Name") = "float"
        rowFloat.Item("DataLength") = 8
        rowFloat.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowFloat)

        rowImage = dtbUserDefinedSystemColumn.NewRow
        rowImage.Item("Name") = "image"
        rowImage.Item("DataLength") = 16
        rowImage.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowImage)

        rowInt = dtbUserDefinedSystemColumn.NewRow
        rowInt.Item("Name") = "int"
        rowInt.Item("DataLength") = 4
        rowInt.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowInt)

        rowMoney = dtbUserDefinedSystemColumn.NewRow
        rowMoney.Item("Name") = "money"
        rowMoney.Item("DataLength") = 8
        rowMoney.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowMoney)

        rowNChar = dtbUserDefinedSystemColumn.NewRow
        rowNChar.Item("Name") = "nchar"
        rowNChar.Item("DataLength") = 10
        rowNChar.Item("Changeable") = True
        dtbUserDefinedSystemColumn.Rows.Add(rowNChar)

        rowNText = dtbUserDefinedSystemColumn.NewRow
        rowNText.Item("Name") = "ntext"
        rowNText.Item("DataLength") = 16
        rowNText.Item("Changeable") = True
        dtbUserDefinedSystemColumn.Rows.Add(rowNText)

        rowNumeric = dtbUserDefinedSystemColumn.NewRow
        rowNumeric.Item("Name") = "numeric"
        rowNumeric.Item("DataLength") = 9
        rowNumeric.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowNumeric)

        rowNVarChar = dtbUserDefinedSystemColumn.NewRow
        rowNVarChar.Item("Name") = "nvarchar"
        rowNVarChar.Item("DataLength") = 50
        rowNVarChar.Item("Changeable") = True
        dtbUserDefinedSystemColumn.Rows.Add(rowNVarChar)

        rowReal = dtbUserDefinedSystemColumn.NewRow
        rowReal.Item("Name") = "real"
        rowReal.Item("DataLength") = 4
        rowReal.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowReal)

        rowSmallDateTime = dtbUserDefinedSystemColumn.NewRow
        rowSmallDateTime.Item("Name") = "smalldatetime"
        rowSmallDateTime.Item("DataLength") = 4
        rowSmallDateTime.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowSmallDateTime)

        rowSmallInt = dtbUserDefinedSystemColumn.NewRow
        rowSmallInt.Item("Name") = "smallint"
        rowSmallInt.Item("DataLength") = 2
        rowSmallInt.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowSmallInt)

        rowSmallMoney = dtbUserDefinedSystemColumn.NewRow
        rowSmallMoney.Item("Name") = "smallmoney"
        rowSmallMoney.Item("DataLength") = 4
        rowSmallMoney.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowSmallMoney)

        rowSQLVariant = dtbUserDefinedSystemColumn.NewRow
        rowSQLVariant.Item("Name") = "sql_variant"
        rowSQLVariant.Item("DataLength") = 0
        rowSQLVariant.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowSQLVariant)

        rowText = dtbUserDefinedSystemColumn.NewRow
        rowText.Item("Name") = "text"
        rowText.Item("DataLength") = 16
        rowText.Item("Changeable") = True
        dtbUserDefinedSystemColumn.Rows.Add(rowText)

        rowTimeStamp = dtbUserDefinedSystemColumn.NewRow
        rowTimeStamp.Item("Name") = "timestamp"
        rowTimeStamp.Item("DataLength") = 8
        rowTimeStamp.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowTimeStamp)

        rowTinyInt = dtbUserDefinedSystemColumn.NewRow
        rowTinyInt.Item("Name") = "tinyint"
        rowTinyInt.Item("DataLength") = 1
        rowTinyInt.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowTinyInt)

        rowUniqueIdentifier = dtbUserDefinedSystemColumn.NewRow
        rowUniqueIdentifier.Item("Name") = "uniqueidentifier"
        rowUniqueIdentifier.Item("DataLength") = 16
        rowUniqueIdentifier.Item("Changeable") = False
        dtbUserDefinedSystemColumn.Rows.Add(rowUniqueIdentifier)

        rowVarBianry = dtbUserDefinedSystemColumn.NewRow
        rowVarBianry.Item("Name") = "varbinary"
        rowVarBianry.Item("DataLength") = 50
        rowVarBianry.Item("Changeable") = True
        dtbUserDefinedSystemColumn.Rows.Add(rowVarBianry)

        rowVarChar = dtbUserDefinedSystemColumn.NewRow
        rowVarChar.Item("Name") = "varchar"
        rowVarChar.Item("DataLength") = 50
        rowVarChar.Item("Changeable") = True
        dtbUserDefinedSystemColumn.Rows.Add(rowVarChar)
        '-------------------------------------------------------------------
        dstUserDefinedSystemColumn.Tables.Add(dtbUserDefinedSystemColumn)
        '-------------------------------------------------------------------
        Return dstUserDefinedSystemColumn
    End Function

    ''' <summary>
    ''' Adds the seven column parameters shared by the insert and update commands, each bound to its
    ''' DataTable column through SourceColumn, then a ColumnID parameter returned to the caller
    ''' through parColumn. The order of these Add calls is the binding order for both commands.
    ''' </summary>
    Public Sub AddParameter(ByRef cmd As OleDbCommand, ByRef parColumn As OleDbParameter)
        Dim parColumnName As OleDbParameter
        Dim parDataType As OleDbParameter
        Dim parDefaultValue As OleDbParameter
        Dim parAllowNulls As OleDbParameter
        Dim parDescription As OleDbParameter
        Dim parWithCheck As OleDbParameter
        Dim parDataLength As OleDbParameter

        parColumnName = cmd.Parameters.Add("@ColumnName", OleDbType.VarChar)
        parColumnName.SourceColumn = "ColumnName"

        parDataType = cmd.Parameters.Add("@DataType", OleDbType.VarChar)
        ' SourceColumn is "Datatype" to match the column name used in the INSERT list and the
        ' loaded table.
        parDataType.SourceColumn = "Datatype"

        parDefaultValue = cmd.Parameters.Add("@DefaultValue", OleDbType.VarChar)
        parDefaultValue.SourceColumn = "DefaultValue"
        parAllowNulls = cmd.Parameters.Add("@AllowNulls", OleDbType.Boolean)
        parAllowNulls.SourceColumn = "AllowNulls"

        parDescription = cmd.Parameters.Add("@Description", OleDbType.VarChar)
        parDescription.SourceColumn = "Description"

        parWithCheck = cmd.Parameters.Add("@WithCheck", OleDbType.Boolean)
        parWithCheck.SourceColumn = "WithCheck"

        parDataLength = cmd.Parameters.Add("@DataLength", OleDbType.Integer)
        parDataLength.SourceColumn = "DataLength"

        parColumn = cmd.Parameters.Add("@ColumnID", OleDbType.Integer)
        parColumn.SourceColumn = "ColumnID"
        ' Current version: the command sends the row's present ColumnID value.
        parColumn.SourceVersion = DataRowVersion.Current
    End Sub

    ''' <summary>
    ''' Saves pending changes of the UserDefinedSystemColumn table through the adapter built by
    ''' GetUserDefinedSystemColumns, after checking the first changed timestamp row against the
    ''' timestamp column name in configuration. Returns True when there was nothing to save or the
    ''' save finished; any exception propagates after the connection is closed.
    ''' </summary>
    Public Function UserDefinedSystemColumnUpdate( _
        ByRef cnn As OleDbConnection, _
        ByRef dap As OleDbDataAdapter, _
        ByRef dst As DataSet) As Boolean
        Dim blnIsSuccessful As Boolean = False
        Dim dtb As DataTable

        Try
            ' GetChanges returns Nothing when no row was added, modified or deleted, and the
            ' database is then left untouched.
            dtb = dst.Tables("UserDefinedSystemColumn").GetChanges
            If dtb Is Nothing Then
                blnIsSuccessful = True
            Else
                ' check the timestamp column, the name in the wizard and on this screen must be the same
                Dim timeStampCounter As Integer
                For Each drw As DataRow In dtb.Rows

                    ' Deleted rows are skipped because their current values cannot be read.
                    If drw.RowState <> DataRowState.Deleted Then

                        ' get the row counter (because could be larger than 1)
                        If Convert.ToString(drw("Datatype")) = "timestamp" Then

                            timeStampCounter += 1

                            ' Only the first changed timestamp row is compared; any later one
                            ' falls into the empty branch and is saved without a check.
                            If timeStampCounter > 1 Then
                            Else

                                Dim columnOnThisScreen As String = Convert.ToString(drw("ColumnName"))
                                ' AppSettingsSelect ignores its second argument for this key and
                                ' returns Configuration.TimestampColumnName.
                                Dim columnOnTimestampWizard As String = CType(AppSettingsSelect("TimestampColumnName", columnOnThisScreen), String)

                                ' With Option Compare Text this comparison ignores case, so
                                ' "RowVer" and "rowver" count as the same name; the "timestamp"
                                ' test above is case-insensitive for the same reason.
                                If columnOnTimestampWizard <> columnOnThisScreen Then
                                    ' they are different, ask the user to change it on the Timestamp Wizard
                                    Dim result As DialogResult = MessageBox.Show( _
                                        "'" & columnOnTimestampWizard & "'" & " timestamp column name specified in the Timestamp Wizard doesn't match the name '" & columnOnThisScreen & "' specified on this screen." _
                                            & Environment.NewLine & Environment.NewLine & "Would you like to change '" & columnOnTimestampWizard & "' to '" & columnOnThisScreen & "'", Application.ProductName + " " + New Version(Application.ProductVersion).ToString(2), MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                                    ' if yes, update & move on.

                                    Select Case result
                                        ' Yes writes the name from this screen into configuration;
                                        ' No leaves it, and in both cases the save continues.
                                        Case DialogResult.Yes
                                            ' make the change
                                            AppSettingsUpdate("TimestampColumnName", columnOnThisScreen)

                                        Case DialogResult.No
                                            ' ignore it

                                    End Select

                                End If


                            End If

                        End If

                    End If

                Next

                ' Update runs on the GetChanges copy, so the rows in dst keep their pending state
                ' after this call.
                cnn.Open()
                dap.Update(dtb)
                blnIsSuccessful = True
            End If
        Finally
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try

        Return blnIsSuccessful
    End Function

    ''' <summary>
    ''' Without a version the lookup asks for rows tagged 'All'.
    ''' </summary>
    Public Function GetRulesSQL(ByVal strRuleSQLID As String) As String
        Return GetRulesSQL(strRuleSQLID, "All")
    End Function

    ''' <summary>
    ''' Returns the SQL text of a rule for a server version, falling back to the row tagged '8' or
    ''' 'All' when no row matches the version or its text is empty. For example, asking for version
    ''' '9' with no '9' row returns the fallback text.
    ''' </summary>
    Public Function GetRulesSQL(ByVal strRuleSQLID As String, ByVal pstrServerVersion As String) As String
        ' try to get the rule sql of the specified sql database server version
        Dim strCountCmd As String = "SELECT SQLStatement FROM tblRuleSQL WHERE RuleSQLID = ? AND ServerVersion = ?"
        ' Values bind positionally: RuleSQLID first, ServerVersion second.
        Dim objResultCount As Object = GetScalarFromAccessDBParameterized(strCountCmd, strRuleSQLID, pstrServerVersion)

        ' check return value, set return value accordingly.
        If objResultCount Is Nothing OrElse IsDBNull(objResultCount) OrElse CStr(objResultCount) = String.Empty Then
            '  get default for all database versions
            Dim strCmd As String = "SELECT SQLStatement FROM tblRuleSQL WHERE RuleSQLID = ? AND (ServerVersion = '8' or ServerVersion='All')"
            ' If several rows match the fallback, ExecuteScalar returns the first one the query
            ' yields; if none match, CStr of Nothing hands Nothing to the caller.
            Return CStr(GetScalarFromAccessDBParameterized(strCmd, strRuleSQLID))
        Else
            Return CStr(objResultCount)
        End If
    End Function

    ''' <summary>
    ''' Copies every table of the schema DataSet into the Access table named "schema" plus the
    ''' DataTable name, e.g. Columns into schemaColumns, clearing each target first and converting
    ''' values for Access Yes/No columns. schemaDatabases and schemaKeys are neither cleared nor
    ''' written here. No transaction spans the tables, so an error partway leaves earlier tables
    ''' already replaced.
    ''' </summary>
    Public Sub SchemaSaveToAccessDatabase(ByVal pdstSQLSchema As DataSet)
        Dim cnnWorkDB As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim dtbWork As DataTable
        Dim dtbClone As DataTable
        Dim drwClone As DataRow
        Dim drwWork As DataRow
        Dim intColumnCounter As Integer
        Dim strAccessTableName As String
        Dim dap As OleDbDataAdapter
        Dim cmb As OleDbCommandBuilder
        Dim cmmClearWorkTable As OleDbCommand

        ' since we are not purging the schema tables there is no need to process the DatabaseCurrent

        Try
            cnnWorkDB.Open()
            ' loop through tables, update database by table update
            For Each dtbWork In pdstSQLSchema.Tables
                strAccessTableName = "schema" & dtbWork.TableName

                ' prepare data adapter
                dap = New OleDbDataAdapter("SELECT * FROM [" & strAccessTableName & "]", cnnWorkDB)
                ' The command builder derives the INSERT from the SELECT * schema; brackets quote
                ' the generated names.
                cmb = New OleDbCommandBuilder(dap)
                cmb.QuotePrefix = "["
                cmb.QuoteSuffix = "]"

                ' clear work table (schema table)
                cmmClearWorkTable = New OleDbCommand("DELETE * FROM [" & strAccessTableName & "]", cnnWorkDB)


                ' The same two names are excluded again before Update below; the two lists must
                ' stay in step.
                Select Case strAccessTableName
                    Case "schemaDatabases", "schemaKeys"
                        ' do not purge schemaDatabases, it contains information
                        ' do not purge schemaKeys, it is purged via the [qrySchemaKeysClearOld] query
                    Case Else
                        ' Every other target table is emptied with DELETE *, the Access form of
                        ' the statement, before its new rows are written.
                        cmmClearWorkTable.ExecuteNonQuery()
                End Select


                ' Clearing happens before Fill, so dtbClone is empty for purged tables and only
                ' its columns and types come from Access.
                dtbClone = New DataTable(strAccessTableName)

                ' fill dtbClone from the structure
                dap.Fill(dtbClone)

                ' add a row for every row completed in dtbWork
                '   ...assigning variables from dtbClone as Access doesn't accept bit fields
                '   ...dtbClone.CloneDataRow accepts only cloneable columns
                '   ...hack values from 1 to True and add everything else as False
                For Each drwWork In dtbWork.Rows

                    drwClone = dtbClone.NewRow
                    drwClone.BeginEdit()

                    ' Columns are matched by name, so every column of the source table must exist
                    ' in the Access table; a missing one makes Columns(strColumnName) Nothing and
                    ' the type check throws.
                    For intColumnCounter = 0 To drwWork.ItemArray.GetUpperBound(0)
                        Dim strColumnName As String = dtbWork.Columns(intColumnCounter).ColumnName
                        ' Conversion rules: the strings "False" and "0" (any case, under Option
                        ' Compare Text) give False and any other string True; DBNull and numeric
                        ' zero give False and any other number True. A Boolean source value takes
                        ' the numeric path and converts to 1 or 0. For example "1" and 5 give
                        ' True, while NULL and 0 give False.
                        If dtbClone.Columns(strColumnName).DataType Is System.Type.GetType("System.Boolean") Then
                            ' this is a boolean column, in the case on "False" or "0" they will be false, any other values (NULL, "blah", 1, "True") will be true
                            If drwWork.Item(intColumnCounter).GetType Is System.Type.GetType("System.String") Then
                                ' this is a string to convert to boolean, do not convert NULLs
                                If drwWork.Item(intColumnCounter).ToString = "False" _
                                    Or drwWork.Item(intColumnCounter).ToString = "0" Then

                                    ' this is a string to convert to boolean, do not convert NULLs
                                    drwClone.Item(strColumnName) = False
                                Else
                                    ' this is a string to convert to boolean, do not convert NULLs
                                    drwClone.Item(strColumnName) = True
                                End If
                            Else
                                ' these are not strings, only NULLs and numerics may get into this part of the procedure block
                                If drwWork.Item(intColumnCounter) Is System.DBNull.Value Then
                                    ' these are NULLs
                                    drwClone.Item(strColumnName) = False
                                ElseIf Convert.ToInt32(drwWork.Item(intColumnCounter)) = 0 Then
                                    ' these are numerics but equal zero
                                    drwClone.Item(strColumnName) = False
                                Else
                                    ' these are numerics
                                    drwClone.Item(strColumnName) = True
                                End If
                            End If
                        Else
                            ' this is not a boolean column, pass the value from worktable to cloned table
                            drwClone.Item(strColumnName) = drwWork.Item(intColumnCounter)
                        End If
                    Next

                    drwClone.EndEdit()
                    ' dtbClone has no primary key loaded, since MissingSchemaAction keeps its
                    ' default, so duplicate rows are not rejected here.
                    dtbClone.Rows.Add(drwClone)
                Next

                ' Only rows added to dtbClone are inserted; for purged tables that is every copied
                ' row.
                dap.InsertCommand = cmb.GetInsertCommand
                Select Case strAccessTableName
                    Case "schemaDatabases", "schemaKeys"
                        ' do not purge schemaDatabases, it contains information
                        ' do not purge schemaKeys, it is purged via the [qrySchemaKeysClearOld] query
                    Case Else
                        dap.Update(dtbClone)
                End Select

            Next

        Catch ex As System.Data.OleDb.OleDbException
            ' An OleDbException is written to the console and rethrown, so the caller does not
            ' take a partly written cache for a saved one; other exceptions propagate unchanged.
            Console.WriteLine(ex.ToString)
            Throw

        Finally
            If cnnWorkDB.State = ConnectionState.Open Then cnnWorkDB.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the rule SQL chosen for the key and server version against the working SQL Server
    ''' database and appends the result rows to the named Access table, optionally clearing it
    ''' first. Rows whose primary key already exists in the table, or repeats one earlier in the
    ''' result, are skipped.
    ''' </summary>
    Public Function PopulateSchemaTable(ByVal pstrAccessTableName As String, ByVal pstrRuleSQLKey As String, ByVal pstrServerVersion As String, ByVal pblnHasToClear As Boolean) As Boolean

        Dim cnnSQLDatabase As New SqlClient.SqlConnection(WorkingDatabaseSettings.CnnString)
        Dim cnnAuditorData As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmdTable As OleDbCommand
        Dim dtbKeySQLUnique As DataTable
        Dim strSQL As String
        Dim dapAccess As OleDbDataAdapter
        Dim cmbAccess As OleDbCommandBuilder

        ' GetRulesSQL may return the version-neutral fallback text when no version-specific SQL
        ' exists.
        strSQL = GetRulesSQL(pstrRuleSQLKey, pstrServerVersion)
        Dim cmmQueryTable As New SqlClient.SqlCommand(strSQL, cnnSQLDatabase)
        cmmQueryTable.CommandTimeout = WorkingDatabaseSettings.CommandTimeout
        ' prepare data adapter
        dapAccess = New OleDbDataAdapter
        dapAccess.SelectCommand = New OleDbCommand("SELECT * FROM [" & pstrAccessTableName & "]", cnnAuditorData)

        ' AddWithKey loads the Access table's primary key into dtbKeySQLUnique, which is what
        ' makes duplicate rows raise ConstraintException on Rows.Add below.
        dapAccess.MissingSchemaAction = MissingSchemaAction.AddWithKey
        cmbAccess = New OleDbCommandBuilder(dapAccess)
        cmbAccess.QuotePrefix = "["
        cmbAccess.QuoteSuffix = "]"

        dtbKeySQLUnique = New DataTable
        Dim drrSQLServer As SqlClient.SqlDataReader = Nothing

        Try
            cnnAuditorData.Open()
            cnnSQLDatabase.Open()

            ' Clearing runs before Fill, so a cleared table is keyed only against rows coming from
            ' SQL Server.
            If pblnHasToClear Then
                cmdTable = New OleDbCommand("DELETE FROM [" & pstrAccessTableName & "]", cnnAuditorData)
                cmdTable.ExecuteNonQuery()
            End If

            dapAccess.Fill(dtbKeySQLUnique)

            Dim drwWork As DataRow

            ' CloseConnection ties the SQL Server connection to the reader, so closing the reader
            ' in Finally also closes it.
            drrSQLServer = cmmQueryTable.ExecuteReader(CommandBehavior.CloseConnection)
            Dim intCounter As Integer

            While drrSQLServer.Read
                drwWork = dtbKeySQLUnique.NewRow

                drwWork.BeginEdit()

                Dim dbValue As Object
                Dim dbValueType As Type
                Dim dbValueTypeName As String
                Dim dbColumnName As String
                ' Each result column is written to the Access column of the same name, so the rule
                ' SQL's column names must match the Access table.
                For intCounter = 0 To drrSQLServer.FieldCount - 1
                    dbColumnName = drrSQLServer.GetName(intCounter)
                    dbValue = drrSQLServer.Item(intCounter)
                    dbValueType = dbValue.GetType
                    dbValueTypeName = dbValueType.Name

                    ' passing data from SQL Server recordset to Access table
                    If dbValueTypeName = "String" Then
                        drwWork.Item(dbColumnName) = drrSQLServer.GetString(intCounter)
                    ElseIf dbValueTypeName = "Int32" OrElse dbValueTypeName = "Int16" OrElse dbValueTypeName = "Int64" Then
                        drwWork.Item(dbColumnName) = drrSQLServer.Item(intCounter)
                    ElseIf dbValueTypeName = "Boolean" Then
                        drwWork.Item(dbColumnName) = drrSQLServer.GetBoolean(intCounter)
                    ElseIf dbValueTypeName = "DBNull" Then
                        ' replace null values by "dbo" in the field "referencedTableOwner" and "ObjectOwner", ONLY in Key unique table (SQL2005 compliant).
                        If dbColumnName.ToLower = "objectowner" Or dbColumnName.ToLower = "referencedtableowner" Then
                            ' For example a NULL ObjectOwner is stored as "dbo"; a NULL in any
                            ' other column is not assigned, so the new row keeps that column's
                            ' DataTable default.
                            If drrSQLServer.Item(intCounter) Is DBNull.Value Or drrSQLServer.Item(intCounter) Is Nothing Then
                                drwWork.Item(dbColumnName) = "dbo"
                            Else
                                drwWork.Item(dbColumnName) = drrSQLServer.GetString(intCounter)
                            End If
                        End If
                    Else
                        ' Other types, such as DateTime, are copied as the reader returns them.
                        drwWork.Item(dbColumnName) = drrSQLServer.Item(intCounter)
                    End If
                Next

                drwWork.EndEdit()

                ' trap for dupe error from table keyUnique in access database.
                Try
                    ' A key clash raises ConstraintException here and the row is dropped, so the
                    ' first row with a given key wins.
                    dtbKeySQLUnique.Rows.Add(drwWork)
                Catch objConstraintException As System.Data.ConstraintException
                    ' do not log the error., Dupe found.
                End Try
            End While

            dapAccess.InsertCommand = cmbAccess.GetInsertCommand
            ' Only rows in Added state are inserted; rows loaded by Fill are unchanged and are not
            ' written back.
            dapAccess.Update(dtbKeySQLUnique)
            Return True

        Catch ex As OleDbException
            ' An OleDbException is rethrown as ApplicationException carrying the full exception
            ' text as its message; SQL Server errors are not caught here and propagate unchanged.
            Throw New ApplicationException(ex.ToString, ex.InnerException)
        Finally
            If Not drrSQLServer Is Nothing AndAlso Not drrSQLServer.IsClosed Then drrSQLServer.Close()
            If cnnSQLDatabase.State = ConnectionState.Open Then cnnSQLDatabase.Close()
            If cnnAuditorData.State = ConnectionState.Open Then cnnAuditorData.Close()
        End Try

    End Function

    ''' <summary>
    ''' Stores one option in Common.Configuration, choosing the setting by optionID without regard
    ''' to case; an unknown optionID is ignored. CommandTimeout is the only numeric option and its
    ''' text goes through IntegerHelper.Parse with 30 as the second argument.
    ''' </summary>
    Public Sub AppSettingsUpdate(ByVal optionID As String, ByVal optionValue As String)

        If optionID.ToLower = "CommandTimeout".ToLower Then
            Common.Configuration.CommandTimeout = Common.IntegerHelper.Parse(optionValue, 30)

        ElseIf optionID.ToLower = "ConnectionString".ToLower Then
            Common.Configuration.ConnectionString = optionValue

        ElseIf optionID.ToLower = "DatabaseCollation".ToLower Then
            Common.Configuration.DatabaseCollation = optionValue

        ElseIf optionID.ToLower = "DateFrom".ToLower Then
            Common.Configuration.DateFrom = optionValue

        ElseIf optionID.ToLower = "DateTo".ToLower Then
            Common.Configuration.DateTo = optionValue

        ElseIf optionID.ToLower = "ExcludedTables".ToLower Then
            Common.Configuration.ExcludedTables = optionValue

        ElseIf optionID.ToLower = "ISQLFileName".ToLower Then
            Common.Configuration.ISQLFileName = optionValue

        ElseIf optionID.ToLower = "TimestampColumnName".ToLower Then
            Common.Configuration.TimestampColumnName = optionValue

        End If

    End Sub

    ''' <summary>
    ''' Reads the option named by optionID from Common.Configuration with the same case-insensitive
    ''' matching as AppSettingsUpdate. defaultOptionValue is never used, and an unknown optionID
    ''' throws instead of returning it; a key added to one of the two methods needs a branch in the
    ''' other.
    ''' </summary>
    Public Function AppSettingsSelect(ByVal optionID As String, ByVal defaultOptionValue As String) As String
        If optionID.ToLower = "CommandTimeout".ToLower Then
            ' The timeout is returned as text, e.g. 30 becomes "30".
            Dim retVal As Integer = Common.Configuration.CommandTimeout
            Return retVal.ToString()

        ElseIf optionID.ToLower = "ConnectionString".ToLower Then
            ' need to strip away the provider component
            Dim connStr As New Common.ConnectionString(Common.Configuration.ConnectionString)
            connStr.PropertyRemove("Provider")

            Return connStr.ConnectionString

        ElseIf optionID.ToLower = "DatabaseCollation".ToLower Then
            Return Common.Configuration.DatabaseCollation

        ElseIf optionID.ToLower = "DateFrom".ToLower Then
            Return Common.Configuration.DateFrom

        ElseIf optionID.ToLower = "DateTo".ToLower Then
            Return Common.Configuration.DateTo

        ElseIf optionID.ToLower = "ExcludedTables".ToLower Then
            Return Common.Configuration.ExcludedTables

        ElseIf optionID.ToLower = "ISQLFileName".ToLower Then
            ' This reads ISQLFileName directly, unlike the ISQLFileName property below, which
            ' switches to ISQL2005FileName for a 2005 server.
            Return Common.Configuration.ISQLFileName

        ElseIf optionID.ToLower = "TimestampColumnName".ToLower Then
            Return Common.Configuration.TimestampColumnName

        Else
            Throw New Exception(String.Format("OPTIONID({0} is not compared!", optionID))
        End If
    End Function

    ''' <summary>
    ''' Runs one command on a fresh connection and returns the first column of the first row, or
    ''' Nothing when the query returns no rows; exceptions propagate after the connection closes.
    ''' CommandType.StoredProcedure runs a saved Access query by name.
    ''' </summary>
    Public Function GetScalarFromAccessDB(ByVal strCommandText As String, ByVal intCommandType As CommandType) As Object
        Dim cnnWorkDB As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmm As New OleDbCommand
        Dim objReturn As Object

        cmm.CommandText = strCommandText
        cmm.CommandType = intCommandType
        cmm.Connection = cnnWorkDB

        Try
            cnnWorkDB.Open()
            objReturn = cmm.ExecuteScalar

        Finally
            If cnnWorkDB.State = ConnectionState.Open Then cnnWorkDB.Close()
        End Try
        Return objReturn

    End Function

    ''' <summary>
    ''' Binds each value, in order, to the ? placeholders of strCommandText, so the number and order
    ''' of values must match the placeholders.
    ''' </summary>
    Private Function GetScalarFromAccessDBParameterized(ByVal strCommandText As String, ByVal ParamArray parameterValues() As String) As Object
        Dim cnnWorkDB As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmm As New OleDbCommand(strCommandText, cnnWorkDB)

        For Each parameterValue As String In parameterValues
            ' A Nothing value is sent as an empty string so every placeholder receives a value.
            cmm.Parameters.AddWithValue("?", If(parameterValue, String.Empty))
        Next

        Try
            cnnWorkDB.Open()
            Return cmm.ExecuteScalar
        Finally
            If cnnWorkDB.State = ConnectionState.Open Then cnnWorkDB.Close()
        End Try
    End Function

    ''' <summary>
    ''' Fill appends to dtbFill rather than replacing its rows, and the return value is the number
    ''' of rows added, e.g. 0 for an empty result.
    ''' </summary>
    Public Function GetTableFromAccessDB(ByRef dtbFill As DataTable, ByVal strCommandText As String, ByVal intCommandType As CommandType) As Integer
        Dim cnnWorkDB As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmm As New OleDbCommand
        Dim dap As OleDbDataAdapter
        Dim intReturn As Integer

        cmm.CommandText = strCommandText
        cmm.CommandType = intCommandType
        cmm.Connection = cnnWorkDB

        dap = New OleDbDataAdapter(cmm)
        Try
            cnnWorkDB.Open()
            intReturn = dap.Fill(dtbFill)

        Finally
            If cnnWorkDB.State = ConnectionState.Open Then cnnWorkDB.Close()
        End Try
        Return intReturn

    End Function

    ''' <summary>
    ''' OleDbException is published through ExceptionManager and not rethrown, so the caller gets no
    ''' sign the command failed; other exceptions propagate.
    ''' </summary>
    Public Sub ModifyDataInAccessDB(ByVal strCommandText As String, ByVal intCommandType As CommandType)
        Dim cnnWorkDB As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmm As New OleDbCommand

        cmm.CommandText = strCommandText
        cmm.CommandType = intCommandType
        cmm.Connection = cnnWorkDB

        Try
            cnnWorkDB.Open()
            cmm.ExecuteNonQuery()
        Catch ex As OleDbException
            ExceptionManager.Publish(ex)
        Finally
            If cnnWorkDB.State = ConnectionState.Open Then cnnWorkDB.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the counters and state of every row in the typed rule table back to tblRule, one
    ''' UPDATE per row over a single connection, and returns the total rows affected. On an
    ''' OleDbException the error is published and the function returns 0, though updates already run
    ''' stay applied.
    ''' </summary>
    Public Function ModifyRuleInAccessDB(ByVal table As CYVETO.SQLAuditor.RAD.Data.tblRuleDataSet.tblRuleDataTable) As Integer

        Dim cnnWorkDB As New OleDbConnection(gstrCnnStrAccessAuditorData)
        ' Placeholder {9} is RuleIntID in the WHERE clause and sits tenth in the argument list
        ' below, before DisagreeTimes {10}; indices and argument order must stay aligned.
        Dim StrSQL As String = "update tblRule set AgreeTimes={0}, SelectedTimes={1}, ImplementedTimes={2}, HasToBeProcessed={3}, IsProcessed={4}, IsEnabled={5}, RecordAffected={6}, ProcessSummary='{7}', ruleUnselectedReasonID={8}, DisagreeTimes={10}, TooHardToImplementTimes={11}, IgnoreTimes={12}, DontUnderstandTimes={13}, TimeTaken={14} where RuleIntID={9}"
        Dim cmm As New OleDbCommand
        Dim Ret As Integer = 0
        Try
            cnnWorkDB.Open()
            cmm.Connection = cnnWorkDB
            Dim tblRule As CYVETO.SQLAuditor.RAD.Data.tblRuleDataSet.tblRuleRow

            For Each tblRule In table.Rows
                ' Boolean fields format as True or False, which Access SQL reads as literals;
                ' ProcessSummary has its apostrophes removed because it is embedded in single
                ' quotes, e.g. "Can't run" is stored as "Cant run".
                cmm.CommandText = String.Format(StrSQL, _
                    tblRule.AgreeTimes, _
                    tblRule.SelectedTimes, _
                    tblRule.ImplementedTimes, _
                    tblRule.HasToBeProcessed, _
                    tblRule.IsProcessed, _
                    tblRule.IsEnabled, _
                    tblRule.RecordAffected, _
                    tblRule.ProcessSummary.Replace("'", ""), _
                    tblRule.RuleUnselectedReasonID, _
                    tblRule.RuleIntID, _
                    tblRule.DisagreeTimes, _
                    tblRule.TooHardToImplementTimes, _
                    tblRule.IgnoreTimes, _
                    tblRule.DontUnderstandTimes, _
                    tblRule.TimeTaken)
                ' Ret sums the rows each UPDATE affects; a RuleIntID with no row adds 0.
                Ret += cmm.ExecuteNonQuery
            Next
            Return Ret
        Catch ex As OleDbException
            ExceptionManager.Publish(ex)
        Finally
            If cnnWorkDB.State = ConnectionState.Open Then cnnWorkDB.Close()
        End Try
    End Function

    ''' <summary>
    ''' Runs a saved Access query with the given parameters and returns True when it affected at
    ''' least one row; an OleDbException is published and gives False. The parameters join this
    ''' command's collection, and one parameter cannot belong to two collections, so callers need
    ''' fresh OleDbParameter objects for each call.
    ''' </summary>
    Public Function ExecuteStoreProcedure(ByVal spName As String, ByVal params() As OleDbParameter) As Boolean
        Dim cnnWorkDB As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmm As New OleDbCommand

        cmm.CommandText = spName
        cmm.CommandType = CommandType.StoredProcedure
        cmm.Connection = cnnWorkDB

        For Each param As OleDbParameter In params
            cmm.Parameters.Add(param)
        Next
        Try
            cnnWorkDB.Open()
            Return cmm.ExecuteNonQuery > 0
        Catch ex As OleDbException
            ExceptionManager.Publish(ex)
            Return False
        Finally
            If cnnWorkDB.State = ConnectionState.Open Then
                cnnWorkDB.Close()
            End If
        End Try
    End Function    ' ExecuteStoreProcedure

    ''' <summary>
    ''' spName holds SQL text run as CommandType.Text, and params may be Nothing. It returns the
    ''' affected row count, and 0 also when an OleDbException was published, so 0 alone does not
    ''' tell the two apart.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal spName As String, ByVal params() As OleDbParameter) As Integer
        Dim cnnWorkDB As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmm As New OleDbCommand

        cmm.CommandText = spName
        cmm.CommandType = CommandType.Text
        cmm.Connection = cnnWorkDB

        If Not params Is Nothing Then
            For Each param As OleDbParameter In params
                cmm.Parameters.Add(param)
            Next
        End If

        Try
            cnnWorkDB.Open()
            Return cmm.ExecuteNonQuery
        Catch ex As OleDbException
            ExceptionManager.Publish(ex)

            Return 0
        Finally
            If cnnWorkDB.State = ConnectionState.Open Then
                cnnWorkDB.Close()
            End If
        End Try
    End Function    ' ExecuteNonQuery


    ''' <summary>
    ''' Returns the first column of the first row, or Nothing both when there are no rows and when
    ''' an OleDbException was published.
    ''' </summary>
    Public Function ExecuteScalar(ByVal sql As String) As Object
        Dim cnnWorkDB As New OleDbConnection(gstrCnnStrAccessAuditorData)
        Dim cmm As New OleDbCommand

        cmm.CommandText = sql
        cmm.CommandType = CommandType.Text
        cmm.Connection = cnnWorkDB

        Try
            cnnWorkDB.Open()
            Return cmm.ExecuteScalar
        Catch ex As OleDbException
            ExceptionManager.Publish(ex)
            Return Nothing
        Finally
            If cnnWorkDB.State = ConnectionState.Open Then
                cnnWorkDB.Close()
            End If
        End Try
    End Function ' ExecuteScalar

    ''' <summary>
    ''' Builds number parameters named Expr1 to ExprN, all of dbType with no value set; for example
    ''' 3 gives Expr1, Expr2, Expr3, and 0 gives an empty array.
    ''' </summary>
    Private Function MakeOleDbParams(ByVal number As Integer, ByVal dbType As OleDbType) As OleDbParameter()

        Dim params As OleDbParameter() = New OleDbParameter(number - 1) {}
        Dim I As Integer

        For I = 0 To (params.Length - 1)
            params(I) = New OleDbParameter(String.Format("Expr{0}", I + 1), dbType)
        Next
        Return params

    End Function    ' MakeOleDbParams

    ''' <summary>
    ''' Inserts one tblReport row through gp_tblReport_Insert with eight positional parameters. The
    ''' first is fixed at 0; values(0) to values(6) fill parameters two to eight, further values are
    ''' ignored, and with fewer values the remaining parameters stay without a value.
    ''' </summary>
    Public Function InsertReportNewRecord(ByVal values As Object()) As Boolean
        Dim intCounter As Integer
        Dim params() As System.Data.OleDb.OleDbParameter = MakeOleDbParams(8, OleDbType.Char)
        ' Setting DbType switches these parameters from Char to an unsigned 64-bit type;
        ' parameters one, two and four are numeric and the rest are text.
        params(0).DbType = DbType.UInt64
        ' pipe(1)=0, sending zero as all the records were added before adding column ReportID with identity specification, and ReportID is always zero in these records....

        params(0).Value = 0
        params(1).DbType = DbType.UInt64
        params(3).DbType = DbType.UInt64

        For intCounter = 0 To values.Length - 1
            ' The bound is params.Length - 1 because values are shifted one place: with 9 values,
            ' indices 0 to 6 are copied and the loop exits at 7.
            If intCounter < params.Length - 1 Then
                params(intCounter + 1).Value = values(intCounter)
            Else
                Exit For
            End If

        Next

        ' The result is ExecuteStoreProcedure's: True only when the query affected a row.
        Return ExecuteStoreProcedure("gp_tblReport_Insert", params)
    End Function

    ''' <summary>
    ''' Sets Common.Configuration.ExcludedTables to a comma-separated list of names from
    ''' qrySchemaTablesToRemoveInUnregisteredVersion when g_RegoStatus is not Registered, and to an
    ''' empty string otherwise or when the query returns no rows. The previous value is always
    ''' replaced.
    ''' </summary>
    Public Sub SetExcludedTablesString()
        Dim strExcludedTables As String = ""
        Dim dtbRules As DataTable
        Dim intRowCount As Integer
        Dim sbExcludedTables As System.Text.StringBuilder

        If g_RegoStatus <> CYVETO.Framework.Registration.RegistrationStatus.Registered Then
            dtbRules = New DataTable("Rules")
            intRowCount = GetTableFromAccessDB(dtbRules, "qrySchemaTablesToRemoveInUnregisteredVersion", CommandType.StoredProcedure)
            If intRowCount > 0 Then
                sbExcludedTables = New System.Text.StringBuilder
                For Each drw As DataRow In dtbRules.Rows
                    sbExcludedTables.Append(drw("Name").ToString & ", ")
                Next
                ' Drops the trailing ", " after the last name; for names A and B the builder holds
                ' "A, B, " and becomes "A, B". This runs only when at least one row was read, so
                ' the length is at least 2.
                sbExcludedTables.Remove(sbExcludedTables.Length - 2, 2)
                strExcludedTables = sbExcludedTables.ToString
            End If
        End If

        Common.Configuration.ExcludedTables = strExcludedTables
    End Sub

#Region "Timestamp Related Options"

    ''' <summary>
    ''' The one-argument form uses the ID column as the title column; since that column already
    ''' exists, each matched row only has its own value written back as text.
    ''' </summary>
    Public Sub FillRuleTable(ByRef table As DataTable, ByVal ruleIdColumnName As String)
        FillRuleTable(table, ruleIdColumnName, ruleIdColumnName)
    End Sub

    ''' <summary>
    ''' Looks up each row of table in tblRule by the value in ruleIdColumnName, which must name a
    ''' column in both tables, and when the title column had to be added fills it from tblRule's
    ''' Title. Values are compared as strings, so 5 and "5" match; rows without a match keep DBNull
    ''' in an added title column.
    ''' </summary>
    Public Sub FillRuleTable(ByRef table As DataTable, ByVal ruleIdColumnName As String, ByVal ruleTitleColumnName As String)
        Dim sqlOrder As String = "SortOrder"
        Dim AllRules As New DataTable("RulesAll")
        ' All of tblRule is read once into memory and searched linearly for every row, so the work
        ' grows with rows times rules.
        Dim rowcount As Integer = GetTableFromAccessDB(AllRules, "select * from tblrule", CommandType.Text)
        '进行从access数据库中查找RULE的时候，不是打开一个connection，然后执行查询动作，相反，使用些函数的时候，每个过程在执行的时候会
        '建立自己的connection到access数据库中
        Dim UseRuleTableToReturnTitles As Boolean = False
        ' Existing title values are never replaced with tblRule titles; only a newly added column
        ' is filled from Title.
        If Not table.Columns.Contains(ruleTitleColumnName) Then
            Dim col As New DataColumn(ruleTitleColumnName, "".GetType)
            table.Columns.Add(col)
            UseRuleTableToReturnTitles = True
        End If

        For i As Integer = 0 To table.Rows.Count - 1
            Dim RuleID As String = Convert.ToString(table.Rows(i).Item(ruleIdColumnName))
            For row As Integer = 0 To AllRules.Rows.Count - 1
                If Convert.ToString(AllRules.Rows(row)(ruleIdColumnName)) = RuleID Then
                    If UseRuleTableToReturnTitles Then
                        table.Rows(i).Item(ruleTitleColumnName) = String.Format("{0}", AllRules.Rows(row).Item("Title"))
                    Else
                        table.Rows(i).Item(ruleTitleColumnName) = String.Format("{0}", table.Rows(i).Item(ruleTitleColumnName))
                    End If
                    ' The first matching rule wins; later rules with the same ID are not checked.
                    Exit For
                End If
            Next
        Next

    End Sub

#End Region

#Region " Common.Configuration "
    ''' <summary>
    ''' The global rule collection is created on first use and reused after that; the lookup itself
    ''' is done by SQLAuditorRuleCollection.Item.
    ''' </summary>
    Public Function GetRuleByName(ByVal ruleName As String) As Rules.SQLAuditorRuleBase
        If gRuleCollection Is Nothing Then
            gRuleCollection = New Rules.SQLAuditorRuleCollection
        End If

        Return gRuleCollection.Item(ruleName)
    End Function

    ''' <summary>
    ''' With no database selected the version is fixed at v2000 without contacting a server, which
    ''' also makes ISQLFileName below use the non-2005 setting.
    ''' </summary>
    Public Function GetSQLServerVersion() As SqlHelper.SQLServerVersion
    If Common.Configuration.IsNoDatabaseSelected Then
      ' Ret =sql server 2000
      Return SqlHelper.SQLServerVersion.v2000
    Else
      Return SqlHelper.GetSQLServerVersion(Common.Configuration.CurrentConnectionString)
    End If
    End Function
    Public Function GetSQLServerVersion(ByVal ConnString As String) As SqlHelper.SQLServerVersion
      Return SqlHelper.GetSQLServerVersion(ConnString)
    End Function

    ''' <summary>
    ''' Chooses between two configured script file names by server version: v2005 reads and writes
    ''' ISQL2005FileName, and every other version, including the v2000 default when no database is
    ''' selected, uses ISQLFileName. The version is determined again on every get and set.
    ''' </summary>
    Public Property ISQLFileName() As String
        Get
            If GetSQLServerVersion() = SqlHelper.SQLServerVersion.v2005 Then
                Return Common.Configuration.ISQL2005FileName

            Else
                Return Common.Configuration.ISQLFileName

            End If
        End Get
        Set(ByVal Value As String)

            If GetSQLServerVersion() = SqlHelper.SQLServerVersion.v2005 Then
                Common.Configuration.ISQL2005FileName = Value
            Else
                Common.Configuration.ISQLFileName = Value
            End If

        End Set
    End Property

#End Region

#Region "Vote Histoy"

    ''' <summary>
    ''' Counts vote rows for the rule and contact; any count above zero, including duplicates, gives
    ''' True, and DBNull or 0 gives False.
    ''' </summary>
    Public Function HasVotedForRule(ByVal ruleID As Integer, ByVal contactID As Integer) As Boolean
        ' Both IDs are Integers, so they are formatted into the SQL as plain numbers.
        Dim sqlCmd As String = String.Format("select count(*) from tblVoteHistory where RuleID={0} and ContactID={1}", ruleID, contactID)
        Dim result As Object = GetScalarFromAccessDB(sqlCmd, CommandType.Text)

        If IsDBNull(result) OrElse result.ToString = "0" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Inserts a vote row without checking for an existing one; a database error is published by
    ''' ExecuteNonQuery and not reported to the caller.
    ''' </summary>
    Public Sub SaveToVoteHistory(ByVal ruleID As Integer, ByVal contactID As Integer)
        Dim sqlCmd As String = String.Format("insert into tblVoteHistory (RuleID, ContactID) values({0},{1})", ruleID, contactID)
        ExecuteNonQuery(sqlCmd, Nothing)
    End Sub

#End Region

End Module
