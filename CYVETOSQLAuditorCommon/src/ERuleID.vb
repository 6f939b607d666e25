''' <summary>
''' Members are numbered implicitly from 0, so the first one, described as rule 1 below, has
''' value 0.
''' </summary>
Public Enum ERuleID
    ''' <summary>
    ''' 1. Table, Column, View or Stored Procedure starts with prefix, for example: 
    ''' table must start with capital "tb";
    ''' column started with capital "fk" has to be foreign key;
    ''' view has to start with capital "vw"; stored procedure start with capital "sp".
    ''' </summary>
    RuleObjectPrefixViolatesConvention
    RuleObjectNameHasSpace

    ''' <summary>
    ''' For example: Last is a reserved word for ISQLW. Last can't be used for any object name;
    ''' if column's name is Statues, you can't define it Status because Status is reserved word.
    ''' </summary>
    RuleObjectNameIsReservedWord

    ''' <summary>
    ''' for example: RULE_DATATYPE_NCHAR_TO_CHAR;
    ''' </summary>
    RuleDatatypeNcharToChar
    ''' <summary>
    ''' RuleDatatypeNvarcharToVarchar is 4, and the datatype and char rules after it run on to
    ''' RuleCharNoEmptyStringCheckConstraint at 10.
    ''' </summary>
    RuleDatatypeNvarcharToVarchar
    RuleDatatypeNtextToText
    RuleDatatypeBitToSmallInt
    RuleBitColumnAllowsNull
    RuleCharNoNullAllowEmptyString
    RuleCharAllowNullNoEmptyString
    RuleCharNoEmptyStringCheckConstraint

    ''' <summary>
    ''' column created date = datetime ;
    ''' column created date = smalldatetime.
    ''' </summary>
    RuleDatatypeDatetimeToSmalldatetime

    ''' <summary>
    ''' Value 12, following RuleDatatypeDatetimeToSmalldatetime at 11.
    ''' </summary>
    RuleRowguidColumnHasIndex

    ''' <summary>
    ''' This need consider both the index instant and statistic reports.
    ''' </summary>
    RuleTableMissingClusteredIndex

    ''' <summary>
    ''' Value 14; the table rules continue to RuleTableMissingStandardColumns at 17.
    ''' </summary>
    RuleTableMissingPrimaryKey

    ''' <summary>
    ''' In table_tiemstamp logic, there is timestamp column
    ''' </summary>
    RuleTableMissingTimestamp
    RuleTableMissingLastModified
    RuleTableMissingStandardColumns

    ''' <summary>
    ''' Generate the warning if the row is wider than 2000 bytes.
    ''' </summary> 
    RuleRowWontFitOnPage
    ''' <summary>
    ''' Value 19, after RuleRowWontFitOnPage at 18.
    ''' </summary>
    RuleTableLongName
    RuleFillFactorNotStandard
    RuleDataTypeIntegerPrimaryKeyToIdentity
    ''' <summary>
    ''' Relation rules alternate Missing and Using from 22 to 27, so each Missing value is even
    ''' and its Using partner is the next odd number.
    ''' </summary>
    RuleRelationMissingOnUpdateCascade
    RuleRelationUsingOnUpdateCascade
    RuleRelationMissingOnDeleteCascade
    RuleRelationUsingOnDeleteCascade
    RuleRelationMissingNotForReplication
    RuleRelationUsingNotForReplication
    ''' <summary>
    ''' Values 28 to 31 cover these data checks, before RuleDateDataViolatesUserSettings at 32.
    ''' </summary>
    RuleDataReferentialIntegrityCheck
    RuleDataStartsWithEmptyLine
    RuleDataStartsWithSpace
    RuleDataPickupEmptyStringInRequiredCharField

    ''' <summary>
    ''' DATA is DateData and Cultural formate is not en-US 
    ''' </summary>
    RuleDateDataViolatesUserSettings
    ''' <summary>
    ''' Value 33; the values continue to RuleProcStartsWithSystemPrefix at 37.
    ''' </summary>
    RuleCheckInvalidCharactersInData
    RuleObjectNameUnsynchronizedWithScript
    RuleObjectIsOwnedByDbo
    RuleProcMissingStandardDescription
    RuleProcStartsWithSystemPrefix

    ''' <summary>
    ''' Both the server and database collation should be in the friendly list
    ''' </summary>
    RuleDbCollationVsServerCollation
    ''' <summary>
    ''' Value 39, after the server collation rule at 38.
    ''' </summary>
    RuleDbCollationVsUserDefinedCollation
    RuleObjectNameInvalidCharacters
    RuleColumnConsistentPrimaryKey
    ''' <summary>
    ''' Value 42. RuleDataImageReplaceWithURL closes the list at 43, so new members added at the
    ''' end keep all existing values.
    ''' </summary>
    RuleColumnPrimaryKeyAsRowGuid

    ''' <summary>
    ''' Replace image with URL
    ''' </summary>
    RuleDataImageReplaceWithURL
End Enum
