Option Compare Text

#Region "Namespace"

Option Strict On


#End Region

#Region "Imports"

Imports Microsoft.ApplicationBlocks
Imports CYVETO.Framework.Registration
Imports CYVETO.Framework.Utilities


#End Region


''' <summary>
''' Every member is Shared, so the whole process reads and writes one store. Each persisted
''' property uses a key named after an EConfigurationFields member. Writes go through
''' SetConfigurationValue as text. Reads go through GetConfigurationValue and IsNullObject, and
''' fall back to a default when the stored text is missing, empty or fails to convert.
''' </summary>
Public Class Configuration

#Region "Constants"

    Public Const ServerNameDefaultValue As String = "(local)"
    Public Const ConnectionTimeoutDefaultValue As Integer = 5
    Public Const CommandTimeoutDefaultValue As Integer = 30

    ''' <summary>
    ''' Built once, when the type is initialized, from ServerNameDefaultValue, SAMPLES_DB_NAME
    ''' and ConnectionTimeoutDefaultValue. ResetDefault writes it into ConnectionString.
    ''' </summary>
    Public Shared ReadOnly ConnectionStringDefaultValue As String = String.Format("Data Source={0};Initial Catalog={1};Integrated Security=SSPI;Persist Security Info=True;Connect Timeout={2}", ServerNameDefaultValue, SAMPLES_DB_NAME, ConnectionTimeoutDefaultValue)
    ''' <summary>
    ''' Shared but not ReadOnly, unlike the date bounds. Any assignment to these two fields also
    ''' changes what DatabaseCollation falls back to and what the Is...CollationSelected checks
    ''' compare against.
    ''' </summary>
    Public Shared DatabaseCollationUSADefaultValue As String = SQL_Latin1_General_CP1_CI_AS
    Public Shared DatabaseCollationNonUSADefaultValue As String = sql_Latin1_General_CP1_CS_AS
    Public Const IsCheckAllDatabaseCollationDefaultValue As Boolean = False

    ''' <summary>
    ''' These four bounds match the well-known value ranges of SQL Server smalldatetime
    ''' (1900-01-01 to 2079-06-06) and datetime (1753-01-01 to 9999-12-31). DateFrom and DateTo
    ''' return them whenever a non-custom date check is chosen.
    ''' </summary>
    Public Shared ReadOnly MinValueOfSmallDateTime As DateTime = CDate("1900-01-01")
    Public Shared ReadOnly MaxValueOfSmallDateTime As DateTime = CDate("2079-06-06")

    Public Shared ReadOnly MinValueOfDateTime As DateTime = CDate("1753-01-01")
    Public Shared ReadOnly MaxValueOfDateTime As DateTime = CDate("9999-12-31")

    ''' <summary>
    ''' Zero is what DateDataValidationSelectedValue returns when nothing is stored. Because
    ''' IsSmallDateTimeValidationSelected tests for a value of 1 or less, an unset choice reads
    ''' as the small-date-time check.
    ''' </summary>
    Public Const DateDataValidationSelectedValueDefaultValue As Integer = 0
    ''' <summary>
    ''' ToShortDateString runs once, at type initialization, with the culture current then.
    ''' Under en-US this gives "1/1/1900" and "6/6/2079". The resulting text is what
    ''' ResetDefault stores, so it is not reformatted later for another culture.
    ''' </summary>
    Public Shared ReadOnly DateFromDefaultValue As String = MinValueOfSmallDateTime.ToShortDateString()
    Public Shared ReadOnly DateToDefaultValue As String = MaxValueOfSmallDateTime.ToShortDateString()

    Public Const ExcludedTablesDefaultValue As String = ""

    Public Const ISQLFileNameDefaultValue As String = "ISqlw.exe"
    Public Const ISQL2005FileNameDefaultValue As String = "Sqlwb.exe"

    Public Shared TimestampColumnNameDefaultValue As String = "TimeStamp"

    Public Shared LastModifiedColumnNameDefaultValue As String = "LastModified"

    Public Shared LastReportPathDefaultValue As String = String.Empty

    Public Shared StandardProcDescriptionRegexDefaultValue As String = "/\*[\s\S]*Description:[\s\S]*\*/"

    Public Shared StandardProcDescriptionDefaultValue As String = "/*" & vbCrLf & "  Description: " & vbCrLf & "*/"

    ''' <summary>
    ''' In-memory map from a server/database name to a formatted refresh time.
    ''' SetSchemaDatabaseTime adds to it and persists the whole map as text through
    ''' ServerDatabaseRefreshSchemaTimeCost. GetSchemaDatabaseTime reads only this in-memory
    ''' copy.
    ''' </summary>
    Private Shared m_schemaDatabaseTimeCostDic As New CommonStringDictionary

    Public Shared RuleDefinitionDirectoryDefaultValue As String = String.Empty

    Public Const AllowSendUsageLogToCYVETODefaultValue As Boolean = True

    Public Const DatabaseSelectedDefaultValue As Integer = 0

    Public Shared SampleConnectionStringDefaultValue As String = String.Format("Data Source={0};Initial Catalog={1};User ID=sa;Password=sa;Connect Timeout={2}", ServerNameDefaultValue, SAMPLES_DB_NAME, ConnectionTimeoutDefaultValue)


    ''' <summary>
    ''' Fallback patterns returned by the RegexForReplaceTableNameStep getters when their keys
    ''' hold nothing or an empty string. A stored value, once present, replaces the matching
    ''' pattern entirely.
    ''' </summary>
    Public Const RegexForReplaceTableNameStep1DefaultValue As String = "\b[\s]*[[|""]{1}[\s]*(dbo{2})[\s]*[]|""]{1}\.[\s]*[[|""]{1}[\s]*{0}[\s]*[]|""]{1}[\s]*[]|""]{1}"
    Public Const RegexForReplaceTableNameStep2DefaultValue As String = "\b[[|""]{1}[\s]*{0}[\s]*[]|""]{1}[\s]*\.\b"
    Public Const RegexForReplaceTableNameStep3DefaultValue As String = "\b[^\.'][\s]*[[|""]{1}[\s]*[\(]*{0}[\s]*[]|""]{1}[\s]*[\.\*]*[^'=\-\+\*\/][\s]*\b"

    Public Const IsProvideFeedbackWithSoundDefaultValue As Boolean = True

    Public Shared StoredProcedureSystemPrefixDefaultValue As String = "sp_"

    Public Shared StoredProcedureExcludedPrefixDefaultValue As String = "dt_"

    Public Shared ExWordsEndWithIdDefaultValue As New ArrayList

    ''' <summary>
    ''' The defaults already carry the percent sign. The ClusteredIndex getters add one to
    ''' stored text that lacks it, so callers always receive text ending in "%".
    ''' </summary>
    Public Const ClusteredIndexFromPercentageDefaultValue As String = "10%"
    Public Const ClusteredIndexToPercentageDefaultValue As String = "40%"


    ''' <summary>
    ''' Default for EnablePopularity, which reads and writes the key IngoreRuleVoteForm rather
    ''' than a key named after itself.
    ''' </summary>
    Public Const IngoreRuleVoteFormDefaultValue As Boolean = True

    ''' <summary>
    ''' Held only in memory through IsRegistered. Nothing here persists it, so it starts False
    ''' in every process.
    ''' </summary>
    Private Shared _isRegistered As Boolean


    Public Const RegexExpGroupNameForOnwer As String = "owner"

    Public Const RegexExpGroupNameForObjectName As String = "procname"

    ''' <summary>
    ''' Held only in memory through IsSQLServer2005. It starts False, so
    ''' SQLServerManagementApplicationName reports "Enterprise Manager" until a caller sets it.
    ''' </summary>
    Private Shared m_isSql2005 As Boolean

    ''' <summary>
    ''' DatabaseName falls back to this field, and ConnectionStringDefaultValue captured its
    ''' value at type initialization.
    ''' </summary>
    Public Const SAMPLES_DB_NAME As String = "SQLAuditorNorthwind"

    Public Shared ApplicationAccessFileNames As String()

    Public Shared CnnStrAccessAppInfo As String

    Public Shared CnnStringForSSWSQLAuditorData2002 As String



    Public Shared CnnStringForSSWSSWSQLAuditorDataShowTime As String


    Public Const DEFAULT_OWNERNAME As String = "dbo"

#End Region

#Region "Configuration Fields"

    ''' <summary>
    ''' The getter returns SAMPLES_DB_NAME when the key is missing or holds an empty string.
    ''' Writing "" therefore reads back as SAMPLES_DB_NAME, not as empty.
    ''' </summary>
    Public Shared Property DatabaseName() As String

        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.DatabaseName.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.DatabaseName.ToString())

            If IsNullObject(value) Then
                Return SAMPLES_DB_NAME
            Else
                Try
                    Return CType(value, String)
                Catch
                    Return SAMPLES_DB_NAME
                End Try
            End If
        End Get

    End Property

    ''' <summary>
    ''' Same fallback rule as DatabaseName. For example, after ServerName = "" the getter
    ''' returns "(local)", because IsNullObject treats the empty stored text as missing.
    ''' </summary>
    Public Shared Property ServerName() As String

        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.ServerName.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.ServerName.ToString())

            If IsNullObject(value) Then
                Return ServerNameDefaultValue
            Else
                Try
                    Return CType(value, String)
                Catch
                    Return ServerNameDefaultValue
                End Try
            End If
        End Get

    End Property

    ''' <summary>
    ''' The value is stored as text, such as "5", and CType converts it back on read. If the
    ''' stored text is not a number, for example "abc", the conversion throws and the catch
    ''' returns 5 instead.
    ''' </summary>
    Public Shared Property ConnectionTimeout() As Integer

        Set(ByVal Value As Integer)
            SetConfigurationValue(EConfigurationFields.ConnectionTimeout.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.ConnectionTimeout.ToString())

            If IsNullObject(value) Then
                Return ConnectionTimeoutDefaultValue
            Else
                Try
                    Return CType(value, Integer)
                Catch
                    Return ConnectionTimeoutDefaultValue
                End Try
            End If
        End Get

    End Property


    ''' <summary>
    ''' Same text round trip as ConnectionTimeout. ResetTimeoutDefault writes both timeouts back
    ''' to their defaults together.
    ''' </summary>
    Public Shared Property CommandTimeout() As Integer

        Set(ByVal Value As Integer)
            SetConfigurationValue(EConfigurationFields.CommandTimeout.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.CommandTimeout.ToString())

            If IsNullObject(value) Then
                Return CommandTimeoutDefaultValue
            Else
                Try
                    Return CType(value, Integer)
                Catch
                    Return CommandTimeoutDefaultValue
                End Try
            End If
        End Get

    End Property

    ''' <summary>
    ''' Reads back as an empty string when nothing is stored. CurrentConnectionString uses this
    ''' value only when IsMyDatabaseSelected is true.
    ''' </summary>
    Public Shared Property ConnectionString() As String

        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.ConnectionString.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.ConnectionString.ToString())

            If IsNullObject(value) Then
                Return String.Empty
            Else
                Try
                    Return CType(value, String)
                Catch
                    Return String.Empty
                End Try
            End If
        End Get

    End Property

    ''' <summary>
    ''' There is no Try around the cast, since any stored value is already text. A missing or
    ''' empty value reads as the USA default, even though ResetDefault writes the non-USA one.
    ''' </summary>
    Public Shared Property DatabaseCollation() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.DatabaseCollation.ToString(), Value)
        End Set
        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.DatabaseCollation.ToString())

            If IsNullObject(value) Then
                Return DatabaseCollationUSADefaultValue
            Else
                Return CType(value, String)
            End If
        End Get
    End Property

    ''' <summary>
    ''' With Option Compare Text, = already ignores case, so the ToLower calls do not change the
    ''' result. For example, a stored "SQL_LATIN1_GENERAL_CP1_CI_AS" compares equal to the USA
    ''' default field if that field holds the same name in any case.
    ''' </summary>
    Public Shared ReadOnly Property IsUSADefaultCollationSelected() As Boolean
        Get
            Return (DatabaseCollationUSADefaultValue.ToLower = DatabaseCollation.ToLower())
        End Get
    End Property

    Public Shared ReadOnly Property IsNonUSADefaultCollationSelected() As Boolean
        Get
            Return (DatabaseCollationNonUSADefaultValue.ToLower = DatabaseCollation.ToLower())
        End Get
    End Property

    ''' <summary>
    ''' True for any collation that matches neither default field. Because DatabaseCollation
    ''' never returns an empty string, an unset value always counts as the USA default, never as
    ''' custom.
    ''' </summary>
    Public Shared ReadOnly Property IsCustomizeCollationSelected() As Boolean
        Get
            Return Not (IsUSADefaultCollationSelected() OrElse IsNonUSADefaultCollationSelected())
        End Get
    End Property

    Public Shared Property IsCheckAllDatabaseCollation() As Boolean
        Set(ByVal Value As Boolean)
            SetConfigurationValue(EConfigurationFields.IsCheckAllDatabaseCollation.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.IsCheckAllDatabaseCollation.ToString())

            If IsNullObject(value) Then
                Return IsCheckAllDatabaseCollationDefaultValue
            Else
                Try
                    Return CType(value, Boolean)
                Catch
                    Return IsCheckAllDatabaseCollationDefaultValue
                End Try
            End If
        End Get
    End Property


    ''' <summary>
    ''' A missing, empty or unconvertible stored value reads as False.
    ''' </summary>
    Public Shared Property HasRefreshSchemaForSampleDatabase() As Boolean
        Set(ByVal Value As Boolean)
            SetConfigurationValue(EConfigurationFields.HasRefreshSchemaForSampleDatabase.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.HasRefreshSchemaForSampleDatabase.ToString())

            If IsNullObject(value) Then
                Return False
            Else
                Try
                    Return CType(value, Boolean)
                Catch
                    Return False
                End Try
            End If
        End Get
    End Property
    ''' <summary>
    ''' One integer stored under the key IsSmallDateTimeValidationSelected encodes a three-way
    ''' choice: 0 (unset) or 1 means small-date-time, 2 means datetime, 3 means custom. Any
    ''' value above 3 makes all three public flags read False.
    ''' </summary>
    Private Shared Property DateDataValidationSelectedValue() As Integer
        Set(ByVal Value As Integer)
            SetConfigurationValue(EConfigurationFields.IsSmallDateTimeValidationSelected.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.IsSmallDateTimeValidationSelected.ToString())

            If IsNullObject(value) Then
                Return DateDataValidationSelectedValueDefaultValue
            Else
                Try
                    Return CType(value, Integer)
                Catch
                    Return DateDataValidationSelectedValueDefaultValue
                End Try
            End If
        End Get
    End Property

    ''' <summary>
    ''' The setters of these three flags act only on True. Setting one to False leaves the
    ''' stored choice alone, so a caller changes the choice by setting the newly chosen flag to
    ''' True. The getter's &lt;= 1 also covers the unset value 0 and any negative number.
    ''' </summary>
    Public Shared Property IsSmallDateTimeValidationSelected() As Boolean
        Set(ByVal Value As Boolean)
            If (Value = True) Then
                DateDataValidationSelectedValue = 1
            End If
        End Set
        Get
            Return (DateDataValidationSelectedValue <= 1)
        End Get
    End Property


    Public Shared Property IsDateTimeValidationSelected() As Boolean
        Set(ByVal Value As Boolean)
            If (Value = True) Then
                DateDataValidationSelectedValue = 2
            End If
        End Set
        Get
            Return (DateDataValidationSelectedValue = 2)
        End Get
    End Property

    ''' <summary>
    ''' Only this choice, value 3, makes DateFrom and DateTo return their stored text. The other
    ''' two choices return fixed bounds.
    ''' </summary>
    Public Shared Property IsCustomDateTimeValidationSelected() As Boolean
        Set(ByVal Value As Boolean)
            If (Value = True) Then
                DateDataValidationSelectedValue = 3
            End If
        End Set
        Get
            Return (DateDataValidationSelectedValue = 3)
        End Get
    End Property
    ''' <summary>
    ''' The setter always persists the value, but the getter ignores it unless the custom check
    ''' is chosen. For example, with choice 2 and a stored "2000-01-01", the getter returns
    ''' MinValueOfDateTime as a short date, such as "1/1/1753" under en-US, formatted with the
    ''' current culture at each read.
    ''' </summary>
    Public Shared Property DateFrom() As String

        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.DateFrom.ToString(), Value)
        End Set

        Get
            ' The small-date-time test must stay first, because it also covers the unset value
            ' 0 and would otherwise fall through to the stored text.
            If (IsSmallDateTimeValidationSelected()) Then
                Return MinValueOfSmallDateTime.ToShortDateString()
            End If

            If (IsDateTimeValidationSelected()) Then
                Return MinValueOfDateTime.ToShortDateString()
            End If

            Dim value As Object = GetConfigurationValue(EConfigurationFields.DateFrom.ToString())

            If IsNullObject(value) Then
                Return DateFromDefaultValue
            Else
                Try
                    Return CType(value, String)
                Catch
                    Return DateFromDefaultValue
                End Try
            End If
        End Get

    End Property

    ''' <summary>
    ''' Mirrors DateFrom with the upper bounds. With choice 1 or unset it returns 2079-06-06;
    ''' with choice 2 it returns 9999-12-31; only choice 3 reads the stored DateTo, falling back
    ''' to DateToDefaultValue.
    ''' </summary>
    Public Shared Property DateTo() As String

        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.DateTo.ToString(), Value)
        End Set

        Get
            If (IsSmallDateTimeValidationSelected()) Then
                Return MaxValueOfSmallDateTime.ToShortDateString()
            End If

            If (IsDateTimeValidationSelected()) Then
                Return MaxValueOfDateTime.ToShortDateString()

            End If

            Dim value As Object = GetConfigurationValue(EConfigurationFields.DateTo.ToString())

            If IsNullObject(value) Then
                Return DateToDefaultValue
            Else
                Try
                    Return CType(value, String)
                Catch
                    Return DateToDefaultValue
                End Try
            End If
        End Get

    End Property

    ''' <summary>
    ''' The whole list is kept as a single string. An empty stored value and a missing one both
    ''' read as "".
    ''' </summary>
    Public Shared Property ExcludedTables() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.ExcludedTables.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.ExcludedTables.ToString())

            If IsNullObject(value) Then
                Return ExcludedTablesDefaultValue
            Else
                Try
                    Return CType(value, String)
                Catch
                    Return ExcludedTablesDefaultValue
                End Try
            End If
        End Get

    End Property

    ''' <summary>
    ''' Returns the stored text as it is, or ISqlw.exe when it is missing or empty. ResetDefault
    ''' writes only this file name, not ISQL2005FileName.
    ''' </summary>
    Public Shared Property ISQLFileName() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.ISQLFileName.ToString(), Value)
        End Set
        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.ISQLFileName.ToString())

            If IsNullObject(value) Then
                Return ISQLFileNameDefaultValue
            Else
                Return CType(value, String)
            End If
        End Get
    End Property

    Public Shared Property ISQL2005FileName() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.ISQL2005FileName.ToString(), Value)
        End Set
        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.ISQL2005FileName.ToString())

            If IsNullObject(value) Then
                Return ISQL2005FileNameDefaultValue
            Else
                Return CType(value, String)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the shared TimestampColumnNameDefaultValue field, so the result depends on
    ''' whatever that field holds at read time.
    ''' </summary>
    Public Shared Property TimestampColumnName() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.TimestampColumnName.ToString(), Value)
        End Set
        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.TimestampColumnName.ToString())

            If IsNullObject(value) Then
                Return TimestampColumnNameDefaultValue
            Else
                Return CType(value, String)
            End If
        End Get
    End Property
    Public Shared Property LastModifiedColumnName() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.LastModifiedColumnName.ToString(), Value)
        End Set
        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.LastModifiedColumnName.ToString())

            If IsNullObject(value) Then
                Return LastModifiedColumnNameDefaultValue
            Else
                Return CType(value, String)
            End If
        End Get
    End Property
    Public Shared Property LastReportPath() As String

        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.LastReportPath.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.LastReportPath.ToString())

            If IsNullObject(value) Then
                Return LastReportPathDefaultValue
            Else
                Try
                    Return CType(value, String)
                Catch
                    Return LastReportPathDefaultValue
                End Try
            End If
        End Get

    End Property

    ''' <summary>
    ''' Stored text is returned without checking that it is a valid pattern. Only a missing or
    ''' empty value falls back to the shared default field.
    ''' </summary>
    Public Shared Property StandardProcDescriptionRegex() As String

        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.StandardProcDescriptionRegex.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.StandardProcDescriptionRegex.ToString())

            If IsNullObject(value) Then
                Return StandardProcDescriptionRegexDefaultValue
            Else
                Try
                    Return CType(value, String)
                Catch
                    Return StandardProcDescriptionRegexDefaultValue
                End Try
            End If
        End Get

    End Property

    Public Shared Property StandardProcDescription() As String

        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.StandardProcDescription.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.StandardProcDescription.ToString())

            If IsNullObject(value) Then
                Return StandardProcDescriptionDefaultValue
            Else
                Try
                    Return CType(value, String)
                Catch
                    Return StandardProcDescriptionDefaultValue
                End Try
            End If
        End Get

    End Property
    ''' <summary>
    ''' Formats the TimeSpan with TimeSpanFormatter.ToCYVETOTimeSpanFormat, then stores the
    ''' text through the String overload. Both overloads therefore keep entries in one format.
    ''' </summary>
    Public Shared Sub SetSchemaDatabaseTime(ByVal serverDatabaseName As String, ByVal timeCost As System.TimeSpan)
        SetSchemaDatabaseTime(serverDatabaseName, TimeSpanFormatter.ToCYVETOTimeSpanFormat(timeCost))
    End Sub
    ''' <summary>
    ''' The entry is added to the in-memory map before the map is serialized, so the persisted
    ''' text includes the new entry. Every call rewrites the whole
    ''' ServerDatabaseRefreshSchemaTimeCost key, not just one entry.
    ''' </summary>
    Public Shared Sub SetSchemaDatabaseTime(ByVal serverDatabaseName As String, ByVal timeCost As String)
        m_schemaDatabaseTimeCostDic.Add(serverDatabaseName, timeCost)
        ServerDatabaseRefreshSchemaTimeCost = m_schemaDatabaseTimeCostDic.ToString()
    End Sub
    ''' <summary>
    ''' Reads only the in-memory map, returning "" for a name that was never added. It does not
    ''' parse the persisted ServerDatabaseRefreshSchemaTimeCost text.
    ''' </summary>
    Public Shared Function GetSchemaDatabaseTime(ByVal serverDatabaseName As String) As String
        Return m_schemaDatabaseTimeCostDic.GetValue(serverDatabaseName, "")
    End Function
    ''' <summary>
    ''' Unlike most getters, this one has no IsNullObject default. Only a failure while reading
    ''' or converting is turned into String.Empty.
    ''' </summary>
    Public Shared Property ServerDatabaseRefreshSchemaTimeCost() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.ServerDatabaseRefreshSchemaTimeCost.ToString(), Value)
        End Set

        Get
            Try
                Dim value As Object = GetConfigurationValue(EConfigurationFields.ServerDatabaseRefreshSchemaTimeCost.ToString())
                Return CStr(value)
            Catch
                Return String.Empty
            End Try
        End Get
    End Property


    ''' <summary>
    ''' There is no setter here. The key can still be written through Write or
    ''' SetConfigurationValue with the field name, and the getter then returns that text.
    ''' </summary>
    Public Shared ReadOnly Property RuleDefinitionDirectory() As String
        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.RuleDefinitionDirectory.ToString())

            If IsNullObject(value) Then
                Return RuleDefinitionDirectoryDefaultValue
            Else
                Try
                    Return CType(value, String)
                Catch
                    Return RuleDefinitionDirectoryDefaultValue
                End Try
            End If
        End Get

    End Property

    ''' <summary>
    ''' The setter converts the Boolean to "True" or "False" explicitly, which is the same text
    ''' SetConfigurationValue would produce. The getter converts that text back and returns True
    ''' when nothing usable is stored.
    ''' </summary>
    Public Shared Property AllowSendUsageLogToCYVETO() As Boolean

        Set(ByVal Value As Boolean)
            SetConfigurationValue(EConfigurationFields.AllowSendUsageLogToCYVETO.ToString(), Value.ToString())
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.AllowSendUsageLogToCYVETO.ToString())

            If IsNullObject(value) Then
                Return AllowSendUsageLogToCYVETODefaultValue
            Else
                Try
                    Return CType(value, Boolean)
                Catch
                    Return AllowSendUsageLogToCYVETODefaultValue
                End Try
            End If
        End Get

    End Property


    ''' <summary>
    ''' Restores both timeouts, the connection string, collation, date range text, excluded
    ''' tables, ISQL file name and timestamp column name. Other keys, including the date-check
    ''' choice and the database choice, keep their stored values. Collation is set to the
    ''' non-USA value, so IsNonUSADefaultCollationSelected reads True afterwards.
    ''' </summary>
    Public Shared Sub ResetDefault()
        ResetTimeoutDefault()
        Configuration.ConnectionString = ConnectionStringDefaultValue
        Configuration.DatabaseCollation = DatabaseCollationNonUSADefaultValue
        Configuration.DateFrom = DateFromDefaultValue
        Configuration.DateTo = DateToDefaultValue
        Configuration.ExcludedTables = ExcludedTablesDefaultValue
        Configuration.ISQLFileName = ISQLFileNameDefaultValue
        Configuration.TimestampColumnName = TimestampColumnNameDefaultValue
    End Sub
    ''' <summary>
    ''' Called from ResetDefault as well as directly, so a timeout-only reset leaves every other
    ''' key untouched.
    ''' </summary>
    Public Shared Sub ResetTimeoutDefault()
        CommandTimeout = CommandTimeoutDefaultValue
        ConnectionTimeout = ConnectionTimeoutDefaultValue
    End Sub

    ''' <summary>
    ''' Same encoding as the date-check choice, stored under the key IsSampleDatabaseSelected: 0
    ''' (unset) or 1 means sample, 2 means my database, 3 means none. The public flags below
    ''' only ever write 1, 2 or 3.
    ''' </summary>
    Private Shared Property DatabaseSelectedValue() As Integer
        Set(ByVal Value As Integer)
            SetConfigurationValue(EConfigurationFields.IsSampleDatabaseSelected.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.IsSampleDatabaseSelected.ToString())

            If IsNullObject(value) Then
                Return DatabaseSelectedDefaultValue
            Else
                Try
                    Return CType(value, Integer)
                Catch
                    Return DatabaseSelectedDefaultValue
                End Try
            End If
        End Get
    End Property


    ''' <summary>
    ''' Because the getter tests for 1 or less, a fresh store with no choice saved reports the
    ''' sample database as selected.
    ''' </summary>
    Public Shared Property IsSampleDatabaseSelected() As Boolean
        Get
            Return (DatabaseSelectedValue <= 1)
        End Get
        Set(ByVal Value As Boolean)
            If (Value = True) Then
                DatabaseSelectedValue = 1
            End If
        End Set
    End Property

    Public Shared Property IsMyDatabaseSelected() As Boolean
        Get
            Return (DatabaseSelectedValue = 2)
        End Get
        Set(ByVal Value As Boolean)
            If (Value = True) Then
                DatabaseSelectedValue = 2
            End If
        End Set
    End Property

    Public Shared Property IsNoDatabaseSelected() As Boolean
        Get
            Return (DatabaseSelectedValue = 3)
        End Get
        Set(ByVal Value As Boolean)
            If (Value = True) Then
                DatabaseSelectedValue = 3
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter encrypts with EncryptManager before storing, and the getter decrypts. If
    ''' decryption or conversion throws, the getter returns String.Empty, and
    ''' CurrentConnectionString then uses SampleConnectionStringDefaultValue instead.
    ''' </summary>
    Public Shared Property SampleDatabaseConnectionString() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.SampleDatabaseConnectionString.ToString(), EncryptManager.EncryptString(Value))
        End Set
        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.SampleDatabaseConnectionString.ToString())

            If IsNullObject(value) Then
                Return String.Empty
            Else
                Try
                    Return EncryptManager.DescryptString(CType(value, String))
                Catch
                    Return String.Empty
                End Try
            End If
        End Get
    End Property

    ''' <summary>
    ''' Chooses the connection text from the database choice: the sample choice uses the saved
    ''' sample string, or SampleConnectionStringDefaultValue when that is empty; my database
    ''' uses ConnectionString; no database returns "". The chosen text is then passed through a
    ''' ConnectionString object, which removes its Provider property, and Value is returned.
    ''' </summary>
    Public Shared ReadOnly Property CurrentConnectionString() As String
        Get
            Dim result As ConnectionString
            Dim conn As String

            If (IsSampleDatabaseSelected) Then
                ' IIf evaluates both branches before choosing, so the
                ' SampleDatabaseConnectionString getter, and its decryption, runs twice
                ' whenever the sample choice is active.
                conn = IIf(SampleDatabaseConnectionString = String.Empty, SampleConnectionStringDefaultValue, SampleDatabaseConnectionString).ToString()
            ElseIf (IsMyDatabaseSelected) Then
                conn = ConnectionString()
            Else
                ' With no database chosen, the method returns before any ConnectionString
                ' object is built.
                Return String.Empty
            End If

            result = New ConnectionString(conn)
            result.PropertyRemove("Provider")
            Return result.ConnectionString

        End Get
    End Property
    ''' <summary>
    ''' The three pattern getters share one rule: missing or empty stored text, or a failed
    ''' conversion, returns the matching constant default; otherwise the stored pattern is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Property RegexForReplaceTableNameStep1() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.RegexForReplaceTableNameStep1.ToString(), Value)
        End Set
        Get
            Dim str As Object = GetConfigurationValue(EConfigurationFields.RegexForReplaceTableNameStep1.ToString())
            If IsNullObject(str) Then
                Return RegexForReplaceTableNameStep1DefaultValue
            End If
            Try
                Return CStr(str).ToString()
            Catch
                Return RegexForReplaceTableNameStep1DefaultValue
            End Try
        End Get
    End Property
    Public Shared Property RegexForReplaceTableNameStep2() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.RegexForReplaceTableNameStep2.ToString(), Value)
        End Set
        Get
            Dim str As Object = GetConfigurationValue(EConfigurationFields.RegexForReplaceTableNameStep2.ToString())
            If IsNullObject(str) Then
                Return RegexForReplaceTableNameStep2DefaultValue
            End If
            Try
                Return CStr(str).ToString()
            Catch
                Return RegexForReplaceTableNameStep2DefaultValue
            End Try
        End Get
    End Property

    Public Shared Property RegexForReplaceTableNameStep3() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.RegexForReplaceTableNameStep3.ToString(), Value)
        End Set
        Get
            Dim str As Object = GetConfigurationValue(EConfigurationFields.RegexForReplaceTableNameStep3.ToString())
            If IsNullObject(str) Then
                Return RegexForReplaceTableNameStep3DefaultValue
            End If
            Try
                Return CStr(str).ToString()
            Catch
                Return RegexForReplaceTableNameStep3DefaultValue
            End Try
        End Get
    End Property

    Public Shared Property IsProvideFeedbackWithSound() As Boolean

        Set(ByVal Value As Boolean)
            SetConfigurationValue(EConfigurationFields.IsProvideFeedbackWithSound.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.IsProvideFeedbackWithSound.ToString())

            If IsNullObject(value) Then
                Return IsProvideFeedbackWithSoundDefaultValue
            Else
                Try
                    Return CType(value, Boolean)
                Catch
                    Return IsProvideFeedbackWithSoundDefaultValue
                End Try
            End If
        End Get

    End Property

    ''' <summary>
    ''' There is no Try here. Any non-empty stored text is returned through ToString, and only
    ''' missing or empty text falls back to the shared default field.
    ''' </summary>
    Public Shared Property StoredProcedureSystemPrefix() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.StoredProcedureSystemPrefix.ToString(), Value)
        End Set
        Get
            Dim str As Object = GetConfigurationValue(EConfigurationFields.StoredProcedureSystemPrefix.ToString())
            If IsNullObject(str) Then
                Return StoredProcedureSystemPrefixDefaultValue
            Else
                Return str.ToString()
            End If
        End Get
    End Property

    Public Shared Property StoredProcedureExcludedPrefix() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.StoredProcedureExcludedPrefix.ToString(), Value)
        End Set
        Get
            Dim str As Object = GetConfigurationValue(EConfigurationFields.StoredProcedureExcludedPrefix.ToString())
            If IsNullObject(str) Then
                Return StoredProcedureExcludedPrefixDefaultValue
            Else
                Return str.ToString()
            End If
        End Get
    End Property

    ''' <summary>
    ''' When nothing is stored, the getter makes sure the shared default list holds "paid" and
    ''' returns that same list object. A caller that changes the returned list therefore changes what
    ''' later fallback reads return.
    ''' </summary>
    Public Shared Property ExWordsEndWithId() As ArrayList
        Set(ByVal Value As ArrayList)
            SetConfigurationValue(EConfigurationFields.ExWordsEndWithId.ToString(), String.Join(",", DirectCast(Value.ToArray(GetType(String)), String())))
        End Set
        Get
            Dim o As Object = GetConfigurationValue(EConfigurationFields.ExWordsEndWithId.ToString())
            If IsNullObject(o) Then
                If Not ExWordsEndWithIdDefaultValue.Contains("paid") Then
                    ExWordsEndWithIdDefaultValue.Add("paid")
                End If
                Return ExWordsEndWithIdDefaultValue
            Else

                Return New ArrayList(CStr(o).Split(","c))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Guarantees a trailing percent sign. For example, stored "25" reads as "25%", stored
    ''' "25%" is returned unchanged, and missing or empty text reads as "10%".
    ''' </summary>
    Public Shared Property ClusteredIndexFromPercentage() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.ClusteredIndexFromPercentage.ToString(), Value)
        End Set

        Get
            Dim o As Object = GetConfigurationValue(EConfigurationFields.ClusteredIndexFromPercentage.ToString())
            If IsNullObject(o) Then
                Return ClusteredIndexFromPercentageDefaultValue

            Else
                Dim s As String = o.ToString()
                If Not s.EndsWith("%") Then
                    s = s & "%"
                End If
                Return s
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same rule as ClusteredIndexFromPercentage, with "40%" as the fallback.
    ''' </summary>
    Public Shared Property ClusteredIndexToPercentage() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.ClusteredIndexToPercentage.ToString(), Value)
        End Set

        Get
            Dim o As Object = GetConfigurationValue(EConfigurationFields.ClusteredIndexToPercentage.ToString())
            If IsNullObject(o) Then
                Return ClusteredIndexToPercentageDefaultValue

            Else
                Dim s As String = o.ToString()
                If Not s.EndsWith("%") Then
                    s = s & "%"
                End If
                Return s
            End If
        End Get
    End Property

    ''' <summary>
    ''' Persists under the IngoreRuleVoteForm key and falls back to
    ''' IngoreRuleVoteFormDefaultValue, True, when that key is missing, empty or unconvertible.
    ''' </summary>
    Public Shared Property EnablePopularity() As Boolean
        Set(ByVal Value As Boolean)
            SetConfigurationValue(EConfigurationFields.IngoreRuleVoteForm.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.IngoreRuleVoteForm.ToString())

            If IsNullObject(value) Then
                Return IngoreRuleVoteFormDefaultValue
            Else
                Try
                    Return CType(value, Boolean)
                Catch
                    Return IngoreRuleVoteFormDefaultValue
                End Try
            End If
        End Get

    End Property

    ''' <summary>
    ''' Parses the stored text. For example, "42" reads as 42, while "abc" or an out-of-range
    ''' "99999999999" makes Integer.Parse throw, and the getter returns 0. A missing value also
    ''' reads as 0.
    ''' </summary>
    Public Shared Property CYVETOContactID() As Integer
        Set(ByVal Value As Integer)
            SetConfigurationValue(EConfigurationFields.CYVETOContactID.ToString(), Value)
        End Set
        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.CYVETOContactID.ToString())
            If IsNullObject(value) Then
                Return 0
            End If
            Try
                Return Integer.Parse(value.ToString())
            Catch
                Return 0
            End Try
        End Get
    End Property

    Public Shared Property CYVETOContactName() As String
        Set(ByVal Value As String)
            SetConfigurationValue(EConfigurationFields.CYVETOContactName.ToString(), Value)
        End Set

        Get
            Dim value As Object = GetConfigurationValue(EConfigurationFields.CYVETOContactName.ToString())

            If IsNullObject(value) Then
                Return String.Empty
            Else

                Return value.ToString()

            End If
        End Get
    End Property

    Public Shared Property IsAnonymousVote() As Boolean
        Set(ByVal Value As Boolean)
            SetConfigurationValue(EConfigurationFields.IsAnonymousVote.ToString(), Value)
        End Set
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 whenever IsAnonymousVote reads True; otherwise it returns the value of
    ''' CYVETOContactID.
    ''' </summary>
    Public Shared ReadOnly Property CYVETOContactIDForLogUsage() As Integer
        Get
            If (IsAnonymousVote) Then
                Return 0
            Else
                Return CYVETOContactID
            End If
        End Get
    End Property
    ''' <summary>
    ''' Kept only in the shared field, not in the configuration store, so it must be set again
    ''' in each process.
    ''' </summary>
    Public Shared Property IsRegistered() As Boolean
        Get
            Return _isRegistered
        End Get
        Set(ByVal value As Boolean)
            _isRegistered = value
        End Set
    End Property

    Public Shared ReadOnly Property CYVETOWebsiteURL() As String
        Get
            Return My.Resources.SQLAuditorCommonResource.CYVETOWebsiteURL
        End Get
    End Property


    Public Shared ReadOnly Property RegexExpForReplaceStoreProcedureName() As String
        Get
            Return My.Resources.SQLAuditorCommonResource.RegexExpForReplaceStoreProcedureName
        End Get
    End Property


    Public Shared ReadOnly Property RegexExpForReplaceTriggerName() As String
        Get
            Return My.Resources.SQLAuditorCommonResource.RegexExpForReplaceTriggerName
        End Get
    End Property

    Public Shared ReadOnly Property RegexExpForReplaceViewName() As String
        Get
            Return My.Resources.SQLAuditorCommonResource.RegexExpForReplaceViewName
        End Get
    End Property
    ''' <summary>
    ''' Kept in memory only. The caller sets it, and SQLServerManagementApplicationName uses it
    ''' to name the management tool.
    ''' </summary>
    Public Shared Property IsSQLServer2005() As Boolean
        Get
            Return m_isSql2005
        End Get
        Set(ByVal value As Boolean)
            m_isSql2005 = value
        End Set
    End Property

    Public Shared ReadOnly Property SQLServerManagementApplicationName() As String
        Get
            If IsSQLServer2005() Then
                Return "SQL Server Management Studio"
            Else
                Return "Enterprise Manager"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared field CnnStringForSSWSQLAuditorData2002 as it stands. Nothing in this
    ''' class assigns that field.
    ''' </summary>
    Public Shared ReadOnly Property CnnStrAccessAuditorData() As String
        Get
            Return CnnStringForSSWSQLAuditorData2002
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Stores the object as given. SetConfigurationValue stores value.ToString() instead, so a
    ''' value written here may come back as a non-string type.
    ''' </summary>
    Public Shared Sub Write(ByVal key As String, ByVal value As Object)
        ConfigurationManagement.ConfigurationManager.Items(key) = value
    End Sub

    ''' <summary>
    ''' Returns the raw stored object without any default. It can therefore return Nothing or
    ''' "", which the typed getters would replace with a default.
    ''' </summary>
    Public Shared Function Read(ByVal key As String) As Object
        Return GetConfigurationValue(key)
    End Function

    Public Shared Function GetConfigurationValue(ByVal key As String) As Object
        Return ConfigurationManagement.ConfigurationManager.Items(key)
    End Function

    ''' <summary>
    ''' Treats Nothing and an empty string alike. Either one returns default_value; anything
    ''' else is returned unchanged.
    ''' </summary>
    Public Shared Function GetConfigurationValue(ByVal key As String, ByVal default_value As Object) As Object
        Dim value As Object = ConfigurationManagement.ConfigurationManager.Items(key)

        If IsNullObject(value) Then
            Return default_value
        Else
            Return value
        End If
    End Function


    ''' <summary>
    ''' Calls ToString on the value, so the value must not be Nothing. Booleans are stored as
    ''' "True"/"False" and integers such as 30 as "30", which the typed getters convert back
    ''' with CType or Integer.Parse.
    ''' </summary>
    Public Shared Sub SetConfigurationValue(ByVal key As String, ByVal value As Object)
        ConfigurationManagement.ConfigurationManager.Items(key) = value.ToString()
    End Sub

    ''' <summary>
    ''' Or does not short-circuit, so CStr runs even when val is Nothing. CStr is applied to
    ''' every value, so an object that cannot convert to String, such as one stored with Write,
    ''' throws InvalidCastException here. Because the getters call this method outside their Try
    ''' blocks, that exception reaches their callers.
    ''' </summary>
    Public Shared Function IsNullObject(ByRef val As Object) As Boolean
        If val Is Nothing Or CStr(val) = String.Empty Then
            Return True
        Else
            Return False
        End If
    End Function


#End Region

End Class
