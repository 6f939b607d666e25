''' <summary>
''' Members take implicit values from 0 in declaration order, so DatabaseName is 0 and
''' ConnectionString is 4. Inserting a member shifts every later value.
''' </summary>
Public Enum EConfigurationFields
    DatabaseName
    ServerName
    ConnectionTimeout
    CommandTimeout

    ''' <summary>
    ''' should not write the connection string with login and password
    ''' </summary>
    ConnectionString
    DatabaseCollation
    ExWordsEndWithId
    IsCheckAllDatabaseCollation
    DateFrom
    DateTo
    ExcludedTables
    ISQLFileName
    ISQL2005FileName
    TimestampColumnName
    LastModifiedColumnName

    ''' <summary>
    ''' Blank lines do not affect numbering: LastReportPath follows LastModifiedColumnName at 14
    ''' and is 15.
    ''' </summary>
    LastReportPath
    StandardProcDescriptionRegex
    StandardProcDescription

    RuleDefinitionDirectory

    AllowSendUsageLogToCYVETO
    ServerDatabaseRefreshSchemaTimeCost

    IsSampleDatabaseSelected
    SampleDatabaseConnectionString
    IsSmallDateTimeValidationSelected
    IsDateTimeValidationSelected
    IsCustomDateTimeValidationSelected
    HasRefreshSchemaForSampleDatabase

    ''' <summary>
    ''' The three Step members are consecutive, with values 27 to 29.
    ''' </summary>
    RegexForReplaceTableNameStep1
    RegexForReplaceTableNameStep2
    RegexForReplaceTableNameStep3

    StoredProcedureSystemPrefix
    StoredProcedureExcludedPrefix
    IsProvideFeedbackWithSound
    ClusteredIndexFromPercentage
    ClusteredIndexToPercentage

    ''' <summary>
    ''' IngoreRuleVoteForm is 35 and IsAnonymousVote, the last member, is 38. Appending new
    ''' members keeps all earlier values.
    ''' </summary>
    IngoreRuleVoteForm
    CYVETOContactID
    CYVETOContactName
    IsAnonymousVote
End Enum
