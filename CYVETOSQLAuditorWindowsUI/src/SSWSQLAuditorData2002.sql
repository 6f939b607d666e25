-- The local data store (the Access file SSWSQLAuditorData2002.mdb), as a plain SQL script.
-- The Jet stand-in (stubs/Jet) creates the data file from it where the file is missing.
-- Select queries are views; action and parameter queries are rows of MSysQueries, their
-- markers bound by position.

CREATE TABLE [tblRule] (
  [RuleIntID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [RuleID] TEXT COLLATE NOCASE DEFAULT '',
  [Title] TEXT COLLATE NOCASE DEFAULT '',
  [Description] TEXT COLLATE NOCASE DEFAULT '',
  [ScriptActionDescription] TEXT COLLATE NOCASE DEFAULT '',
  [ReasonURL] TEXT COLLATE NOCASE DEFAULT '',
  [CategoryID] INTEGER DEFAULT 0,
  [HasToBeProcessed] BOOLEAN DEFAULT 0,
  [IsEnabled] BOOLEAN DEFAULT 0,
  [IsProcessed] BOOLEAN DEFAULT 0,
  [SortOrder] INTEGER DEFAULT 0,
  [WizardDescription] TEXT COLLATE NOCASE DEFAULT '',
  [SelectedTimes] INTEGER DEFAULT 0,
  [ImplementedTimes] INTEGER DEFAULT 0,
  [AgreeTimes] INTEGER DEFAULT 0,
  [DisagreeTimes] INTEGER DEFAULT 0,
  [TooHardToImplementTimes] INTEGER DEFAULT 0,
  [IgnoreTimes] INTEGER DEFAULT 0,
  [DontUnderstandTimes] INTEGER DEFAULT 0,
  [RuleUnselectedReasonID] INTEGER,
  [RecordAffected] INTEGER,
  [ProcessSummary] TEXT COLLATE NOCASE DEFAULT '',
  [HTMLMessageWhyScriptCantAlwaysRun] TEXT COLLATE NOCASE DEFAULT '',
  [ShouldRefreshSchemaBeforeGenerateScript] BOOLEAN DEFAULT 0,
  [TimeTaken] INTEGER DEFAULT 0
);

CREATE TABLE [tblRuleCategory] (
  [CategoryID] INTEGER,
  [CategoryName] TEXT COLLATE NOCASE,
  PRIMARY KEY ([CategoryID])
);

CREATE TABLE [tblReport] (
  [ReportID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [ObjectID] INTEGER,
  [Name] TEXT COLLATE NOCASE,
  [CategoryID] INTEGER,
  [Summary] TEXT COLLATE NOCASE,
  [RuleID] TEXT COLLATE NOCASE,
  [ParentName] TEXT COLLATE NOCASE,
  [ObjectName] TEXT COLLATE NOCASE
);

CREATE TABLE [tblVoteHistory] (
  [RuleID] INTEGER,
  [ContactID] INTEGER,
  [Vote] INTEGER,
  PRIMARY KEY ([RuleID], [ContactID])
);

CREATE TABLE [tblOptions] (
  [optionId] TEXT COLLATE NOCASE,
  [optionValue] TEXT COLLATE NOCASE,
  PRIMARY KEY ([optionId])
);

CREATE TABLE [tblOptionStandardColumns] (
  [ColumnID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [ColumnName] TEXT COLLATE NOCASE,
  [Datatype] TEXT COLLATE NOCASE,
  [DefaultValue] TEXT COLLATE NOCASE,
  [AllowNulls] BOOLEAN DEFAULT 0,
  [Description] TEXT COLLATE NOCASE,
  [WithCheck] BOOLEAN DEFAULT 0,
  [DataLength] INTEGER
);

CREATE TABLE [tblOptionsDataType] (
  [DataTypeID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [Name] TEXT COLLATE NOCASE,
  [DataLength] INTEGER,
  [Changeable] BOOLEAN DEFAULT 0,
  [DefaultValue] TEXT COLLATE NOCASE
);

CREATE TABLE [tblOptionStandardDescriptions] (
  [DescriptionID] INTEGER PRIMARY KEY AUTOINCREMENT,
  [Description] TEXT COLLATE NOCASE
);

CREATE TABLE [tblRuleSQL] (
  [RuleSQLID] TEXT COLLATE NOCASE,
  [ServerVersion] TEXT COLLATE NOCASE,
  [SQLStatement] TEXT COLLATE NOCASE,
  PRIMARY KEY ([RuleSQLID], [ServerVersion])
);

CREATE TABLE [schemaServer] (
  [ServerName] TEXT COLLATE NOCASE,
  [Collation] TEXT COLLATE NOCASE,
  [InstanceName] TEXT COLLATE NOCASE,
  [NumLicenses] INTEGER,
  PRIMARY KEY ([ServerName])
);

CREATE TABLE [schemaDatabases] (
  [DatabaseServer] TEXT COLLATE NOCASE,
  [DatabaseName] TEXT COLLATE NOCASE,
  [Version] TEXT COLLATE NOCASE,
  [Collation] TEXT COLLATE NOCASE,
  [DatabaseCurrent] BOOLEAN DEFAULT 0,
  [LastProcessedDate] DATETIME,
  [SecondsAverage] REAL,
  [TimesProcessed] INTEGER,
  PRIMARY KEY ([DatabaseServer], [DatabaseName])
);

CREATE TABLE [schemaColumns] (
  [ObjectName] TEXT COLLATE NOCASE,
  [ObjectOwner] TEXT COLLATE NOCASE,
  [ObjectType] TEXT COLLATE NOCASE,
  [Name] TEXT COLLATE NOCASE,
  [Key] BOOLEAN DEFAULT 0,
  [Datatype] TEXT COLLATE NOCASE,
  [Length] INTEGER,
  [Precision] INTEGER,
  [Scale] INTEGER,
  [Allow_Nulls] BOOLEAN DEFAULT 0,
  [Default_Value] TEXT COLLATE NOCASE,
  [Default_Owner] TEXT COLLATE NOCASE,
  [Default_Object] BOOLEAN DEFAULT 0,
  [Rule] TEXT COLLATE NOCASE,
  [Rule_Owner] TEXT COLLATE NOCASE,
  [Identity] BOOLEAN DEFAULT 0,
  [Identity_Seed] INTEGER,
  [Identity_Increment] INTEGER,
  [Is_RowGUID] BOOLEAN DEFAULT 0,
  [Formula] TEXT COLLATE NOCASE,
  [Collation] TEXT COLLATE NOCASE,
  [Description] TEXT COLLATE NOCASE,
  [Order] INTEGER,
  [RecCount] INTEGER,
  [UniqueCount] INTEGER,
  [EmptyNotNULLStringCount] INTEGER
);

CREATE TABLE [schemaTables] (
  [Name] TEXT COLLATE NOCASE,
  [Owner] TEXT COLLATE NOCASE,
  [CreateDate] DATETIME,
  [DataSpaceUsed] INTEGER,
  [Rows] INTEGER,
  [ID] INTEGER,
  [SQLScript] TEXT COLLATE NOCASE
);

CREATE TABLE [schemaConstraints] (
  [TableName] TEXT COLLATE NOCASE,
  [TableOwner] TEXT COLLATE NOCASE,
  [ConstraintName] TEXT COLLATE NOCASE,
  [Text] TEXT COLLATE NOCASE,
  [Checked] BOOLEAN DEFAULT 0,
  [Exclude] BOOLEAN DEFAULT 0
);

CREATE TABLE [schemaDefaults] (
  [Name] TEXT COLLATE NOCASE,
  [Owner] TEXT COLLATE NOCASE,
  [CreateDate] DATETIME,
  [Text] TEXT COLLATE NOCASE,
  [SQLScript] TEXT COLLATE NOCASE
);

CREATE TABLE [schemaDependants] (
  [DepFor] TEXT COLLATE NOCASE,
  [Owner] TEXT COLLATE NOCASE,
  [Name] TEXT COLLATE NOCASE,
  [ParentDep] BOOLEAN DEFAULT 0,
  [Sequence] INTEGER,
  [ObjectName] TEXT COLLATE NOCASE,
  [ObjectOwner] TEXT COLLATE NOCASE,
  [ObjectType] TEXT COLLATE NOCASE
);

CREATE TABLE [schemaExtendedProperties] (
  [Level0Type] TEXT COLLATE NOCASE,
  [Level0Name] TEXT COLLATE NOCASE,
  [Level1Type] TEXT COLLATE NOCASE,
  [Level1Name] TEXT COLLATE NOCASE,
  [Level2Type] TEXT COLLATE NOCASE,
  [Level2Name] TEXT COLLATE NOCASE,
  [Name] TEXT COLLATE NOCASE,
  [Value] TEXT COLLATE NOCASE
);

CREATE TABLE [schemaIndexes] (
  [ObjectType] TEXT COLLATE NOCASE,
  [ObjectOwner] TEXT COLLATE NOCASE,
  [ObjectName] TEXT COLLATE NOCASE,
  [Name] TEXT COLLATE NOCASE,
  [Size] INTEGER,
  [FillFactor] INTEGER,
  [IsOnComputed] BOOLEAN DEFAULT 0,
  [NoRecompute] BOOLEAN DEFAULT 0,
  [Clustered] BOOLEAN DEFAULT 0,
  [PrimaryKey] BOOLEAN DEFAULT 0,
  [UniqueIndex] BOOLEAN DEFAULT 0,
  [UniqueConstraint] BOOLEAN DEFAULT 0,
  [Pad] BOOLEAN DEFAULT 0,
  [Ignoredup] BOOLEAN DEFAULT 0,
  [Order] BOOLEAN DEFAULT 0,
  [ColumnName] TEXT COLLATE NOCASE,
  [ColumnOrder] INTEGER,
  [FileGroup] TEXT COLLATE NOCASE,
  [SQLScript] TEXT COLLATE NOCASE
);

CREATE TABLE [schemaKeys] (
  [ID] INTEGER,
  [ObjectOwner] TEXT COLLATE NOCASE,
  [ObjectName] TEXT COLLATE NOCASE,
  [Name] TEXT COLLATE NOCASE,
  [Checked] BOOLEAN DEFAULT 0,
  [Clustered] BOOLEAN DEFAULT 0,
  [ExcludeReplication] BOOLEAN DEFAULT 0,
  [FillFactor] INTEGER,
  [KeyColumn] TEXT COLLATE NOCASE,
  [ReferencedColumn] TEXT COLLATE NOCASE,
  [ReferencedTableName] TEXT COLLATE NOCASE,
  [ReferencedTableOwner] TEXT COLLATE NOCASE,
  [ReferencedKey] TEXT COLLATE NOCASE,
  [Order] INTEGER,
  [IsUpdateCascade] BOOLEAN DEFAULT 0,
  [IsDeleteCascade] BOOLEAN DEFAULT 0,
  PRIMARY KEY ([ObjectOwner], [ObjectName], [Name], [KeyColumn])
);

CREATE TABLE [schemaRules] (
  [Name] TEXT COLLATE NOCASE,
  [Owner] TEXT COLLATE NOCASE,
  [CreateDate] DATETIME,
  [Text] TEXT COLLATE NOCASE,
  [SQLScript] TEXT COLLATE NOCASE
);

CREATE TABLE [schemaStoredProcedures] (
  [ID] INTEGER,
  [Name] TEXT COLLATE NOCASE,
  [Owner] TEXT COLLATE NOCASE,
  [CreateDate] DATETIME,
  [Encrypted] BOOLEAN DEFAULT 0,
  [StartUp] BOOLEAN DEFAULT 0,
  [SQLScript] TEXT COLLATE NOCASE
);

CREATE TABLE [schemaStoredProceduresParameters] (
  [ID] TEXT COLLATE NOCASE,
  [Order] TEXT COLLATE NOCASE,
  [ParameterName] TEXT COLLATE NOCASE,
  [ParameterType] TEXT COLLATE NOCASE,
  [ParameterLength] TEXT COLLATE NOCASE,
  [OutputParameter] TEXT COLLATE NOCASE
);

CREATE TABLE [schemaTriggers] (
  [TriggerFor] TEXT COLLATE NOCASE,
  [TriggerForOwner] TEXT COLLATE NOCASE,
  [TriggerForName] TEXT COLLATE NOCASE,
  [TriggerName] TEXT COLLATE NOCASE,
  [TriggerOwner] TEXT COLLATE NOCASE,
  [CreateDate] DATETIME,
  [Insert] BOOLEAN DEFAULT 0,
  [Update] BOOLEAN DEFAULT 0,
  [Delete] BOOLEAN DEFAULT 0,
  [Type] TEXT COLLATE NOCASE,
  [SQLScript] TEXT COLLATE NOCASE
);

CREATE TABLE [schemaUserDataTypes] (
  [Name] TEXT COLLATE NOCASE,
  [Owner] TEXT COLLATE NOCASE,
  [AllowNulls] TEXT COLLATE NOCASE,
  [AllowIdentity] TEXT COLLATE NOCASE,
  [BaseType] TEXT COLLATE NOCASE,
  [Length] TEXT COLLATE NOCASE,
  [NumericPrecision] TEXT COLLATE NOCASE,
  [NumericScale] TEXT COLLATE NOCASE,
  [Rule] TEXT COLLATE NOCASE,
  [RuleOwner] TEXT COLLATE NOCASE,
  [Default] TEXT COLLATE NOCASE,
  [DefaultOwner] TEXT COLLATE NOCASE,
  [SQLScript] TEXT COLLATE NOCASE
);

CREATE TABLE [schemaUserDefinedFunctions] (
  [ID] TEXT COLLATE NOCASE,
  [Name] TEXT COLLATE NOCASE,
  [Owner] TEXT COLLATE NOCASE,
  [CreateDate] TEXT COLLATE NOCASE,
  [Encrypted] TEXT COLLATE NOCASE,
  [IsDeterministic] TEXT COLLATE NOCASE,
  [IsSchemaBound] TEXT COLLATE NOCASE,
  [Type] TEXT COLLATE NOCASE,
  [SQLScript] TEXT COLLATE NOCASE
);

CREATE TABLE [schemaViews] (
  [Name] TEXT COLLATE NOCASE,
  [Owner] TEXT COLLATE NOCASE,
  [CreateDate] DATETIME,
  [SQLScript] TEXT COLLATE NOCASE,
  [Verified] BOOLEAN DEFAULT 0,
  [ViewProblem] TEXT COLLATE NOCASE
);

CREATE TABLE [tblNamingConvention] (
  [ObjectType] TEXT COLLATE NOCASE,
  [PrefixValue] TEXT COLLATE NOCASE,
  [ExcludedPrefixValue] TEXT COLLATE NOCASE,
  [PrefixDefaultValue] TEXT COLLATE NOCASE,
  PRIMARY KEY ([ObjectType])
);

CREATE TABLE [tblReservedWord] (
  [Word] TEXT COLLATE NOCASE,
  [IsFutureKeyword] BOOLEAN DEFAULT 0,
  PRIMARY KEY ([Word])
);

CREATE TABLE [MSysQueries] (
  [Name] TEXT COLLATE NOCASE PRIMARY KEY,
  [SQLText] TEXT
);

CREATE VIEW [qryRulesToRerun] AS SELECT RuleID, SortOrder FROM tblRule WHERE HasToBeProcessed AND IsEnabled ORDER BY SortOrder;

CREATE VIEW [qryReportSummary] AS SELECT r.RuleID, r.Title, COUNT(p.ReportID) AS Problems FROM tblRule r LEFT JOIN tblReport p ON p.RuleID = r.RuleID WHERE r.HasToBeProcessed AND r.IsEnabled GROUP BY r.RuleID, r.Title, r.SortOrder ORDER BY r.SortOrder;

CREATE VIEW [qryReportSummary_Problems] AS SELECT r.Title, COUNT(*) AS Problems FROM tblReport p INNER JOIN tblRule r ON r.RuleID = p.RuleID GROUP BY r.Title, r.SortOrder ORDER BY r.SortOrder;

CREATE VIEW [qrySchemaTablesToRemoveInUnregisteredVersion] AS SELECT t.Name FROM schemaTables t WHERE (SELECT COUNT(*) FROM schemaTables u WHERE u.Name < t.Name) >= 10;

CREATE VIEW [qrySchemaTables] AS SELECT t.*, CASE WHEN EXISTS (SELECT 1 FROM schemaIndexes i WHERE i.ObjectName = t.Name AND i.ObjectOwner = t.Owner AND i.Clustered) THEN 'Yes' ELSE 'No' END AS HasClusteredIndex, CASE WHEN EXISTS (SELECT 1 FROM schemaIndexes i WHERE i.ObjectName = t.Name AND i.ObjectOwner = t.Owner AND i.PrimaryKey) THEN 'Yes' ELSE 'No' END AS HasPrimaryKey FROM schemaTables t;

CREATE VIEW [qrySchemaTablesWithoutTimestampColumn] AS SELECT t.* FROM schemaTables t WHERE NOT EXISTS (SELECT 1 FROM schemaColumns c WHERE c.ObjectName = t.Name AND c.ObjectOwner = t.Owner AND c.Datatype = 'timestamp');

CREATE VIEW [qrySchemaColumnsClusteredIndexCandidates] AS SELECT c.Name, c.ObjectName, c.ObjectOwner, c.Datatype AS DataType FROM schemaColumns c INNER JOIN schemaTables t ON t.Name = c.ObjectName AND t.Owner = c.ObjectOwner WHERE c.Datatype NOT IN ('bit', 'text', 'ntext', 'image', 'timestamp') ORDER BY c.ObjectName, c.ObjectOwner;

CREATE VIEW [qrySchemaColumnsClusteredIndexCandidatesStats] AS SELECT c.ObjectName, c.ObjectOwner, c.Name, c.Datatype, c.RecCount, c.UniqueCount, 0 AS IsCandidate, 0 AS UniquePercentage FROM schemaColumns c INNER JOIN schemaTables t ON t.Name = c.ObjectName AND t.Owner = c.ObjectOwner WHERE c.Datatype NOT IN ('bit', 'text', 'ntext', 'image', 'timestamp');

CREATE VIEW [qrySchemaIndexColumnList] AS SELECT c.[ObjectName], c.[ObjectOwner], c.[ObjectType], c.[Name], c.[Key], c.[Datatype], c.[Length], c.[Precision], c.[Scale], c.[Allow_Nulls], c.[Default_Value], c.[Default_Owner], c.[Default_Object], c.[Rule], c.[Rule_Owner], c.[Identity], c.[Identity_Seed], c.[Identity_Increment], c.[Is_RowGUID], c.[Formula], c.[Collation], c.[Description], i.ColumnOrder AS [Order], i.Name AS IndexName FROM schemaIndexes i INNER JOIN schemaColumns c ON c.ObjectName = i.ObjectName AND c.ObjectOwner = i.ObjectOwner AND c.Name = i.ColumnName ORDER BY i.ObjectName, i.Name, i.ColumnOrder;

CREATE VIEW [qrySchemaRelationList] AS SELECT Name, Checked, Clustered, ExcludeReplication, FillFactor, ID, ObjectName, ObjectOwner, ReferencedKey, ReferencedTableName, ReferencedTableOwner, IsUpdateCascade, IsDeleteCascade FROM schemaKeys GROUP BY ObjectOwner, ObjectName, Name ORDER BY Name;

CREATE VIEW [qrySchemaRelationColumnListReferencing] AS SELECT c.[ObjectName], c.[ObjectOwner], c.[ObjectType], c.[Name], c.[Key], c.[Datatype], c.[Length], c.[Precision], c.[Scale], c.[Allow_Nulls], c.[Default_Value], c.[Default_Owner], c.[Default_Object], c.[Rule], c.[Rule_Owner], c.[Identity], c.[Identity_Seed], c.[Identity_Increment], c.[Is_RowGUID], c.[Formula], c.[Collation], c.[Description], k.[Order] AS [Order], k.Name AS RelationName FROM schemaKeys k INNER JOIN schemaColumns c ON c.ObjectName = k.ObjectName AND c.ObjectOwner = k.ObjectOwner AND c.Name = k.KeyColumn ORDER BY k.Name, k.[Order];

CREATE VIEW [qrySchemaRelationColumnListReferenced] AS SELECT c.[ObjectName], c.[ObjectOwner], c.[ObjectType], c.[Name], c.[Key], c.[Datatype], c.[Length], c.[Precision], c.[Scale], c.[Allow_Nulls], c.[Default_Value], c.[Default_Owner], c.[Default_Object], c.[Rule], c.[Rule_Owner], c.[Identity], c.[Identity_Seed], c.[Identity_Increment], c.[Is_RowGUID], c.[Formula], c.[Collation], c.[Description], k.[Order] AS [Order], k.Name AS RelationName FROM schemaKeys k INNER JOIN schemaColumns c ON c.ObjectName = k.ReferencedTableName AND c.ObjectOwner = k.ReferencedTableOwner AND c.Name = k.ReferencedColumn ORDER BY k.Name, k.[Order];

CREATE VIEW [qrySchemaColumnDefault] AS SELECT c.ObjectName AS TableName, c.Name AS ColumnName, d.CreateDate, d.Name, c.ObjectOwner AS Owner, d.SQLScript, d.Text FROM schemaColumns c INNER JOIN schemaDefaults d ON d.Name = c.Default_Value AND d.Owner = c.Default_Owner WHERE c.Default_Object UNION ALL SELECT c.ObjectName, c.Name, t.CreateDate, 'DF_' || c.ObjectName || '_' || c.Name, c.ObjectOwner, NULL, c.Default_Value FROM schemaColumns c INNER JOIN schemaTables t ON t.Name = c.ObjectName AND t.Owner = c.ObjectOwner WHERE NOT c.Default_Object AND IFNULL(c.Default_Value, '') <> '';

CREATE VIEW [qryIndexFileGroup] AS SELECT FileGroup, COUNT(*) AS FileGroupCount FROM (SELECT DISTINCT ObjectOwner, ObjectName, Name, FileGroup FROM schemaIndexes) GROUP BY FileGroup;

CREATE VIEW [qryScriptRuleDbCollationVsServerCollation] AS SELECT d.DatabaseName, s.Collation AS ServerCollation, d.Collation AS DatabaseCollation FROM tblReport p INNER JOIN schemaDatabases d ON d.DatabaseName = p.Name INNER JOIN schemaServer s ON s.ServerName = d.DatabaseServer WHERE p.RuleID = 'RuleDbCollationVsServerCollation';

CREATE VIEW [qryScriptRuleObjectNameHasSpace] AS SELECT Name, ObjectName AS ObjectType, Summary, ParentName AS TableName FROM tblReport WHERE RuleID = 'RuleObjectNameHasSpace';

CREATE VIEW [qryScriptRuleDataStartsWithEmptyLine] AS SELECT COALESCE(t.Owner, 'dbo') AS OwnerName, p.ParentName AS TableName, p.ObjectName AS ColumnName, p.Summary FROM tblReport p LEFT JOIN schemaTables t ON t.ID = p.ObjectID WHERE p.RuleID = 'RuleDataStartsWithEmptyLine';

CREATE VIEW [qryScriptRuleDataStartsWithSpace] AS SELECT COALESCE(t.Owner, 'dbo') AS OwnerName, p.ParentName AS TableName, p.ObjectName AS ColumnName, p.Summary, c.Datatype AS DataType FROM tblReport p LEFT JOIN schemaTables t ON t.ID = p.ObjectID LEFT JOIN schemaColumns c ON c.ObjectName = p.ParentName AND c.Name = p.ObjectName WHERE p.RuleID = 'RuleDataStartsWithSpace';

CREATE VIEW [qryScriptRuleRowguidColumnHasIndex] AS SELECT DISTINCT i.ObjectName AS TableName, i.ColumnName AS ColumnName, i.Name AS IndexName FROM schemaIndexes i INNER JOIN schemaColumns c ON c.ObjectName = i.ObjectName AND c.ObjectOwner = i.ObjectOwner AND c.Name = i.ColumnName WHERE c.Is_RowGUID AND i.ObjectType = 'Table' ORDER BY i.ObjectName;

CREATE VIEW [qryScriptRuleTableMissingStandardColumns] AS SELECT p.ParentName AS ObjectName, p.ObjectName AS ObjectOwner, 'Table' AS ObjectType, s.ColumnName AS Name, 0 AS [Key], s.Datatype, s.DataLength AS Length, 0 AS [Precision], 0 AS Scale, s.AllowNulls AS Allow_Nulls, s.DefaultValue AS Default_Value, NULL AS Default_Owner, 0 AS Default_Object, NULL AS [Rule], NULL AS Rule_Owner, 0 AS [Identity], 0 AS Identity_Seed, 0 AS Identity_Increment, 0 AS Is_RowGUID, NULL AS Formula, NULL AS Collation, s.Description, 1 AS [Order] FROM tblReport p INNER JOIN tblOptionStandardColumns s ON s.ColumnName = p.Name WHERE p.RuleID = 'RuleTableMissingStandardColumns';

CREATE VIEW [qryReportRuleDateDataViolatesUserSettings] AS SELECT Name AS TableName, substr(Summary, 9, instr(Summary, ']') - 9) AS ColumnName FROM tblReport WHERE RuleID = 'RuleDateDataViolatesUserSettings';

CREATE VIEW [qryScriptRuleObjectNameIsReservedWord] AS SELECT Name, ParentName, Summary, ObjectName AS ObjectType FROM tblReport WHERE RuleID = 'RuleObjectNameIsReservedWord';

CREATE VIEW [gp_schemaDatabases_SelectAll] AS SELECT * FROM schemaDatabases;

CREATE VIEW [gp_schemaKeys_SelectAll] AS SELECT * FROM schemaKeys;

CREATE VIEW [gp_schemaViews_SelectAll] AS SELECT * FROM schemaViews;

CREATE VIEW [gp_schemaDefaults_SelectAll] AS SELECT * FROM schemaDefaults;

CREATE VIEW [gp_schemaUserDataTypes_SelectAll] AS SELECT * FROM schemaUserDataTypes;

CREATE VIEW [gp_tblOptionsDataType_SelectAll] AS SELECT * FROM tblOptionsDataType;

CREATE VIEW [gp_tblOptionStandardDescriptions_SelectAll] AS SELECT * FROM tblOptionStandardDescriptions;

INSERT INTO [MSysQueries] ([Name], [SQLText]) VALUES ('qryRulesResetIsProcessed', 'UPDATE tblRule SET IsProcessed = 0');
INSERT INTO [MSysQueries] ([Name], [SQLText]) VALUES ('qryReportDataClear', 'DELETE FROM tblReport');
INSERT INTO [MSysQueries] ([Name], [SQLText]) VALUES ('qrySchemaKeysClearOld', 'DELETE FROM schemaKeys');
INSERT INTO [MSysQueries] ([Name], [SQLText]) VALUES ('qryOptionStandardColumnsUpdate', 'UPDATE tblOptionStandardColumns SET ColumnName = ?, Datatype = ?, DefaultValue = ?, AllowNulls = ?, Description = ?, WithCheck = ?, DataLength = ? WHERE ColumnID = ?');
INSERT INTO [MSysQueries] ([Name], [SQLText]) VALUES ('gp_tblReport_Insert', 'INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID, ParentName, ObjectName) SELECT b, c, d, e, f, g, h FROM (SELECT ? AS a, ? AS b, ? AS c, ? AS d, ? AS e, ? AS f, ? AS g, ? AS h)');
INSERT INTO [MSysQueries] ([Name], [SQLText]) VALUES ('qryReportRuleObjectNameHasSpace', 'INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID, ParentName, ObjectName) SELECT t.ID, t.Name, r.CategoryID, ''Table ['' || t.Name || ''] has a space in its name'', r.RuleID, t.Owner, ''Table'' FROM schemaTables t, tblRule r WHERE r.RuleID = ''RuleObjectNameHasSpace'' AND t.Name LIKE ''% %'' UNION ALL SELECT 0, c.Name, r.CategoryID, ''['' || c.ObjectName || ''].['' || c.Name || '']'', r.RuleID, c.ObjectName, ''Column'' FROM schemaColumns c, tblRule r WHERE r.RuleID = ''RuleObjectNameHasSpace'' AND c.ObjectType = ''Table'' AND c.Name LIKE ''% %'' UNION ALL SELECT 0, v.Name, r.CategoryID, ''View ['' || v.Name || ''] has a space in its name'', r.RuleID, v.Owner, ''View'' FROM schemaViews v, tblRule r WHERE r.RuleID = ''RuleObjectNameHasSpace'' AND v.Name LIKE ''% %'' UNION ALL SELECT p.ID, p.Name, r.CategoryID, ''Stored procedure ['' || p.Name || ''] has a space in its name'', r.RuleID, p.Owner, ''Stored'' FROM schemaStoredProcedures p, tblRule r WHERE r.RuleID = ''RuleObjectNameHasSpace'' AND p.Name LIKE ''% %'' UNION ALL SELECT 0, i.Name, r.CategoryID, ''Index ['' || i.Name || ''] has a space in its name'', r.RuleID, i.ObjectName, ''Index'' FROM (SELECT DISTINCT Name, ObjectName FROM schemaIndexes WHERE ObjectType = ''Table'') i, tblRule r WHERE r.RuleID = ''RuleObjectNameHasSpace'' AND i.Name LIKE ''% %''');
INSERT INTO [MSysQueries] ([Name], [SQLText]) VALUES ('qryReportRuleObjectNameIsReservedWord', 'INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID, ParentName, ObjectName) SELECT t.ID, t.Name, r.CategoryID, ''Table ['' || t.Name || ''] is named with a reserved word'', r.RuleID, t.Owner, ''Table'' FROM schemaTables t INNER JOIN tblReservedWord w ON w.Word = t.Name, tblRule r WHERE r.RuleID = ''RuleObjectNameIsReservedWord'' AND 1 = 1 UNION ALL SELECT 0, c.Name, r.CategoryID, ''Column ['' || c.ObjectName || ''].['' || c.Name || ''] is named with a reserved word'', r.RuleID, c.ObjectName, ''Column'' FROM schemaColumns c INNER JOIN tblReservedWord w ON w.Word = c.Name, tblRule r WHERE r.RuleID = ''RuleObjectNameIsReservedWord'' AND c.ObjectType = ''Table'' UNION ALL SELECT 0, v.Name, r.CategoryID, ''View ['' || v.Name || ''] is named with a reserved word'', r.RuleID, v.Owner, ''View'' FROM schemaViews v INNER JOIN tblReservedWord w ON w.Word = v.Name, tblRule r WHERE r.RuleID = ''RuleObjectNameIsReservedWord'' AND 1 = 1 UNION ALL SELECT p.ID, p.Name, r.CategoryID, ''Stored procedure ['' || p.Name || ''] is named with a reserved word'', r.RuleID, p.Owner, ''Stored'' FROM schemaStoredProcedures p INNER JOIN tblReservedWord w ON w.Word = p.Name, tblRule r WHERE r.RuleID = ''RuleObjectNameIsReservedWord'' AND 1 = 1');
INSERT INTO [MSysQueries] ([Name], [SQLText]) VALUES ('qryReportRuleObjectNameIsReservedKeyWord', 'INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID, ParentName, ObjectName) SELECT t.ID, t.Name, r.CategoryID, ''Table ['' || t.Name || ''] is named with a reserved word'', r.RuleID, t.Owner, ''Table'' FROM schemaTables t INNER JOIN tblReservedWord w ON w.Word = t.Name, tblRule r WHERE r.RuleID = ''RuleObjectNameIsReservedWord'' AND 1 = 1 AND NOT w.IsFutureKeyword UNION ALL SELECT 0, c.Name, r.CategoryID, ''Column ['' || c.ObjectName || ''].['' || c.Name || ''] is named with a reserved word'', r.RuleID, c.ObjectName, ''Column'' FROM schemaColumns c INNER JOIN tblReservedWord w ON w.Word = c.Name, tblRule r WHERE r.RuleID = ''RuleObjectNameIsReservedWord'' AND c.ObjectType = ''Table'' AND NOT w.IsFutureKeyword UNION ALL SELECT 0, v.Name, r.CategoryID, ''View ['' || v.Name || ''] is named with a reserved word'', r.RuleID, v.Owner, ''View'' FROM schemaViews v INNER JOIN tblReservedWord w ON w.Word = v.Name, tblRule r WHERE r.RuleID = ''RuleObjectNameIsReservedWord'' AND 1 = 1 AND NOT w.IsFutureKeyword UNION ALL SELECT p.ID, p.Name, r.CategoryID, ''Stored procedure ['' || p.Name || ''] is named with a reserved word'', r.RuleID, p.Owner, ''Stored'' FROM schemaStoredProcedures p INNER JOIN tblReservedWord w ON w.Word = p.Name, tblRule r WHERE r.RuleID = ''RuleObjectNameIsReservedWord'' AND 1 = 1 AND NOT w.IsFutureKeyword');
INSERT INTO [MSysQueries] ([Name], [SQLText]) VALUES ('qryReportRuleDbCollationVsServerCollation', 'INSERT INTO tblReport (ObjectID, Name, CategoryID, Summary, RuleID, ParentName, ObjectName) SELECT 0, d.DatabaseName, r.CategoryID, ''Database ['' || d.DatabaseName || ''] has collation '' || d.Collation || '', the server has '' || s.Collation, r.RuleID, '''', '''' FROM schemaDatabases d INNER JOIN schemaServer s ON s.ServerName = d.DatabaseServer, tblRule r WHERE r.RuleID = ''RuleDbCollationVsServerCollation'' AND d.Collation <> s.Collation AND (d.DatabaseCurrent = ? OR NOT ?)');

INSERT INTO [tblRuleCategory] ([CategoryID], [CategoryName]) VALUES (0, 'General');
INSERT INTO [tblRuleCategory] ([CategoryID], [CategoryName]) VALUES (1, 'Data Structure');
INSERT INTO [tblRuleCategory] ([CategoryID], [CategoryName]) VALUES (2, 'Relationships');
INSERT INTO [tblRuleCategory] ([CategoryID], [CategoryName]) VALUES (3, 'Data');
INSERT INTO [tblRuleCategory] ([CategoryID], [CategoryName]) VALUES (4, 'Views');
INSERT INTO [tblRuleCategory] ([CategoryID], [CategoryName]) VALUES (5, 'StoredProcedures and Views');
INSERT INTO [tblRuleCategory] ([CategoryID], [CategoryName]) VALUES (6, 'Functions');
INSERT INTO [tblRuleCategory] ([CategoryID], [CategoryName]) VALUES (7, 'Collation');

INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleObjectPrefixViolatesConvention', '01. Naming - Object names should start with the prefix of their kind (configure in Tools>Options)', 'Naming - Object names should start with the prefix of their kind (configure in Tools>Options)', 0, 1, 1, 1, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleObjectNameHasSpace', '02. Naming - Object names should not contain spaces', 'Naming - Object names should not contain spaces', 0, 1, 1, 2, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleObjectNameIsReservedWord', '03. Naming - Object names should not be reserved words', 'Naming - Object names should not be reserved words', 0, 1, 1, 3, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDatatypeNcharToChar', '04. Columns - Consistency for fields, check they are [char] instead of [nchar]', 'Columns - Consistency for fields, check they are [char] instead of [nchar]', 1, 1, 1, 4, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDatatypeNvarcharToVarchar', '05. Columns - Consistency for fields, check they are [varchar] instead of [nvarchar]', 'Columns - Consistency for fields, check they are [varchar] instead of [nvarchar]', 1, 1, 1, 5, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDatatypeNtextToText', '06. Columns - Consistency for fields, check they are [text] instead of [ntext]', 'Columns - Consistency for fields, check they are [text] instead of [ntext]', 1, 1, 1, 6, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDatatypeBitToSmallInt', '07. Columns - Consistency for fields, check they are [bit] instead of [smallint]', 'Columns - Consistency for fields, check they are [bit] instead of [smallint]', 1, 1, 1, 7, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleBitColumnAllowsNull', '08. Columns - Bit columns should not allow nulls', 'Columns - Bit columns should not allow nulls', 1, 1, 1, 8, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleCharNoNullAllowEmptyString', '09. Columns - Required character columns should not allow empty strings', 'Columns - Required character columns should not allow empty strings', 1, 1, 1, 9, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleCharAllowNullNoEmptyString', '10. Columns - Character columns that allow nulls should not hold empty strings', 'Columns - Character columns that allow nulls should not hold empty strings', 1, 1, 1, 10, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleCharNoEmptyStringCheckConstraint', '11. Columns - Required character columns should have a check constraint against empty strings', 'Columns - Required character columns should have a check constraint against empty strings', 1, 1, 1, 11, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDatatypeDatetimeToSmalldatetime', '12. Columns - Consistency for fields, check they are [smalldatetime] instead of [datetime]', 'Columns - Consistency for fields, check they are [smalldatetime] instead of [datetime]', 1, 1, 1, 12, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleRowguidColumnHasIndex', '13. Indexes - RowGuid columns should not be indexed', 'Indexes - RowGuid columns should not be indexed', 1, 1, 1, 13, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleTableMissingClusteredIndex', '14. Tables - Every table should have a clustered index', 'Tables - Every table should have a clustered index', 1, 1, 1, 14, 'Wizard', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleTableMissingPrimaryKey', '15. Tables - Every table should have a primary key', 'Tables - Every table should have a primary key', 1, 1, 1, 15, 'Wizard', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleTableMissingTimestamp', '16. Tables - Every table should have a timestamp column', 'Tables - Every table should have a timestamp column', 1, 1, 1, 16, 'Wizard', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleTableMissingLastModified', '17. Tables - Every table should have a LastModified column', 'Tables - Every table should have a LastModified column', 1, 1, 1, 17, 'Wizard', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleTableMissingStandardColumns', '18. Tables - Every table should have the standard columns (configure in Tools>Options)', 'Tables - Every table should have the standard columns (configure in Tools>Options)', 1, 1, 1, 18, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleRowWontFitOnPage', '19. Tables - A row should fit on one data page', 'Tables - A row should fit on one data page', 1, 1, 1, 19, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleTableLongName', '20. Tables - Table names should not be longer than 24 characters', 'Tables - Table names should not be longer than 24 characters', 1, 1, 1, 20, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleFillFactorNotStandard', '21. Indexes - Indexes should use the standard fill factor of 90', 'Indexes - Indexes should use the standard fill factor of 90', 1, 1, 1, 21, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDataTypeIntegerPrimaryKeyToIdentity', '22. Columns - Integer primary keys should be identity columns', 'Columns - Integer primary keys should be identity columns', 1, 1, 1, 22, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleRelationMissingOnUpdateCascade', '23. Relationships - Foreign keys should use ON UPDATE CASCADE', 'Relationships - Foreign keys should use ON UPDATE CASCADE', 2, 1, 1, 23, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleRelationUsingOnUpdateCascade', '24. Relationships - Foreign keys should not use ON UPDATE CASCADE', 'Relationships - Foreign keys should not use ON UPDATE CASCADE', 2, 1, 1, 24, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleRelationMissingOnDeleteCascade', '25. Relationships - Foreign keys should use ON DELETE CASCADE', 'Relationships - Foreign keys should use ON DELETE CASCADE', 2, 1, 1, 25, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleRelationUsingOnDeleteCascade', '26. Relationships - Foreign keys should not use ON DELETE CASCADE', 'Relationships - Foreign keys should not use ON DELETE CASCADE', 2, 1, 1, 26, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleRelationMissingNotForReplication', '27. Relationships - Foreign keys should be NOT FOR REPLICATION', 'Relationships - Foreign keys should be NOT FOR REPLICATION', 2, 1, 1, 27, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleRelationUsingNotForReplication', '28. Relationships - Foreign keys should not be NOT FOR REPLICATION', 'Relationships - Foreign keys should not be NOT FOR REPLICATION', 2, 1, 1, 28, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDataReferentialIntegrityCheck', '29. Data - Foreign key values should have a matching row', 'Data - Foreign key values should have a matching row', 3, 1, 1, 29, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDataStartsWithEmptyLine', '30. Data - Text should not start with an empty line', 'Data - Text should not start with an empty line', 3, 1, 1, 30, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDataStartsWithSpace', '31. Data - Text should not start with a space', 'Data - Text should not start with a space', 3, 1, 1, 31, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDataPickupEmptyStringInRequiredCharField', '32. Data - Required character fields should not hold empty strings', 'Data - Required character fields should not hold empty strings', 3, 1, 1, 32, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDateDataViolatesUserSettings', '33. Data - Dates should lie within the range set in Tools>Options', 'Data - Dates should lie within the range set in Tools>Options', 3, 1, 1, 33, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleCheckInvalidCharactersInData', '34. Data - Text should not hold invalid characters', 'Data - Text should not hold invalid characters', 3, 1, 1, 34, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleObjectNameUnsynchronizedWithScript', '35. Views and Stored Procedures - Object names should match the name in their script', 'Views and Stored Procedures - Object names should match the name in their script', 5, 1, 1, 35, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleObjectIsOwnedByDbo', '36. General - Objects should be owned by dbo', 'General - Objects should be owned by dbo', 0, 1, 1, 36, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleProcMissingStandardDescription', '37. Stored Procedures - Stored procedures should start with the standard description', 'Stored Procedures - Stored procedures should start with the standard description', 5, 1, 1, 37, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleProcStartsWithSystemPrefix', '38. Stored Procedures - Do not start user stored procedures with a system prefix (configure in Tools>Options)', 'Stored Procedures - Do not start user stored procedures with a system prefix (configure in Tools>Options)', 5, 1, 1, 38, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDbCollationVsServerCollation', '39. Collation - The database collation should match the server collation', 'Collation - The database collation should match the server collation', 7, 1, 1, 39, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDbCollationVsUserDefinedCollation', '40. Collation - The database collation should match the collation defined in Tools>Options', 'Collation - The database collation should match the collation defined in Tools>Options', 7, 1, 1, 40, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleObjectNameInvalidCharacters', '41. Naming - Object names should not contain invalid characters', 'Naming - Object names should not contain invalid characters', 0, 1, 1, 41, 'SQL', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleColumnConsistentPrimaryKey', '42. Columns - All tables should have a consistent primary key column named [TableName] + ID', 'Columns - All tables should have a consistent primary key column named [TableName] + ID', 1, 1, 1, 42, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleColumnPrimaryKeyAsRowGuid', '43. Columns - Consistency for primary keys, check they are RowGuid or Int', 'Columns - Consistency for primary keys, check they are RowGuid or Int', 1, 1, 1, 43, 'Information', '');
INSERT INTO [tblRule] ([RuleID], [Title], [Description], [CategoryID], [HasToBeProcessed], [IsEnabled], [SortOrder], [WizardDescription], [HTMLMessageWhyScriptCantAlwaysRun]) VALUES ('RuleDataImageReplaceWithURL', '44. Data - Image columns should be replaced with a URL', 'Data - Image columns should be replaced with a URL', 3, 1, 1, 44, 'SQL', '');

INSERT INTO [tblRuleSQL] ([RuleSQLID], [ServerVersion], [SQLStatement]) VALUES ('SchemaServer', 'All', 'SELECT @@SERVERNAME AS ServerName, CAST(SERVERPROPERTY(''Collation'') AS varchar(128)) AS Collation, CAST(SERVERPROPERTY(''InstanceName'') AS varchar(128)) AS InstanceName, CAST(SERVERPROPERTY(''NumLicenses'') AS int) AS NumLicenses');
INSERT INTO [tblRuleSQL] ([RuleSQLID], [ServerVersion], [SQLStatement]) VALUES ('SchemaDatabases', 'All', 'SELECT @@SERVERNAME AS DatabaseServer, name AS DatabaseName, CAST(cmptlevel AS varchar(10)) AS Version, CAST(DATABASEPROPERTYEX(name, ''Collation'') AS varchar(128)) AS Collation FROM master..sysdatabases');
INSERT INTO [tblRuleSQL] ([RuleSQLID], [ServerVersion], [SQLStatement]) VALUES ('SchemaKeys', 'All', 'SELECT f.constid AS ID, USER_NAME(o.uid) AS ObjectOwner, OBJECT_NAME(f.fkeyid) AS ObjectName, OBJECT_NAME(f.constid) AS Name, CASE WHEN OBJECTPROPERTY(f.constid, ''CnstIsDisabled'') = 1 THEN 0 ELSE 1 END AS Checked, 0 AS Clustered, OBJECTPROPERTY(f.constid, ''CnstIsNotRepl'') AS ExcludeReplication, 0 AS FillFactor, COL_NAME(f.fkeyid, f.fkey) AS KeyColumn, COL_NAME(f.rkeyid, f.rkey) AS ReferencedColumn, OBJECT_NAME(f.rkeyid) AS ReferencedTableName, USER_NAME(r.uid) AS ReferencedTableOwner, f.keyno AS [Order], OBJECTPROPERTY(f.constid, ''CnstIsUpdateCascade'') AS IsUpdateCascade, OBJECTPROPERTY(f.constid, ''CnstIsDeleteCascade'') AS IsDeleteCascade FROM sysforeignkeys f INNER JOIN sysobjects o ON o.id = f.fkeyid INNER JOIN sysobjects r ON r.id = f.rkeyid');
INSERT INTO [tblNamingConvention] ([ObjectType], [PrefixValue], [ExcludedPrefixValue], [PrefixDefaultValue]) VALUES ('Table', 'tbl', 'dt,sys', 'tbl');
INSERT INTO [tblNamingConvention] ([ObjectType], [PrefixValue], [ExcludedPrefixValue], [PrefixDefaultValue]) VALUES ('Trigger', 'trg', NULL, 'trg');
INSERT INTO [tblNamingConvention] ([ObjectType], [PrefixValue], [ExcludedPrefixValue], [PrefixDefaultValue]) VALUES ('View', 'vw', 'sys', 'vw');
INSERT INTO [tblNamingConvention] ([ObjectType], [PrefixValue], [ExcludedPrefixValue], [PrefixDefaultValue]) VALUES ('StoredProcedure', 'proc', 'dt_,sp_', 'proc');
INSERT INTO [tblNamingConvention] ([ObjectType], [PrefixValue], [ExcludedPrefixValue], [PrefixDefaultValue]) VALUES ('ClusteredPrimaryKey', 'PK', NULL, 'PK');
INSERT INTO [tblNamingConvention] ([ObjectType], [PrefixValue], [ExcludedPrefixValue], [PrefixDefaultValue]) VALUES ('NonClusteredPrimaryKey', 'PK', NULL, 'PK');
INSERT INTO [tblNamingConvention] ([ObjectType], [PrefixValue], [ExcludedPrefixValue], [PrefixDefaultValue]) VALUES ('ClusteredUniqueIndex', 'IX', NULL, 'IX');
INSERT INTO [tblNamingConvention] ([ObjectType], [PrefixValue], [ExcludedPrefixValue], [PrefixDefaultValue]) VALUES ('ClusteredNonUniqueIndex', 'IX', NULL, 'IX');
INSERT INTO [tblNamingConvention] ([ObjectType], [PrefixValue], [ExcludedPrefixValue], [PrefixDefaultValue]) VALUES ('NonClusteredUniqueIndex', 'IX', NULL, 'IX');
INSERT INTO [tblNamingConvention] ([ObjectType], [PrefixValue], [ExcludedPrefixValue], [PrefixDefaultValue]) VALUES ('NonClusteredIndex', 'IX', NULL, 'IX');
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ADD', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ALL', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ALTER', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('AND', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ANY', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('AS', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ASC', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('AUTHORIZATION', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BACKUP', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BEGIN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BETWEEN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BREAK', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BROWSE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BULK', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BY', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CASCADE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CASE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CHECK', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CHECKPOINT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CLOSE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CLUSTERED', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('COALESCE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('COLLATE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('COLUMN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('COMMIT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('COMPUTE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CONSTRAINT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CONTAINS', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CONTAINSTABLE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CONTINUE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CONVERT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CREATE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CROSS', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CURRENT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CURRENT_DATE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CURRENT_TIME', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CURRENT_TIMESTAMP', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CURRENT_USER', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CURSOR', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DATABASE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DBCC', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DEALLOCATE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DECLARE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DEFAULT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DELETE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DENY', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DESC', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DISK', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DISTINCT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DISTRIBUTED', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DOUBLE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DROP', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DUMMY', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DUMP', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ELSE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('END', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ERRLVL', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ESCAPE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('EXCEPT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('EXEC', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('EXECUTE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('EXISTS', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('EXIT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FETCH', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FILE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FILLFACTOR', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FOR', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FOREIGN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FREETEXT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FREETEXTTABLE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FROM', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FULL', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FUNCTION', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('GOTO', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('GRANT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('GROUP', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('HAVING', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('HOLDLOCK', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('IDENTITY', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('IDENTITY_INSERT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('IDENTITYCOL', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('IF', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('IN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INDEX', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INNER', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INSERT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INTERSECT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INTO', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('IS', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('JOIN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('KEY', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('KILL', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LEFT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LIKE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LINENO', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LOAD', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NATIONAL', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NOCHECK', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NONCLUSTERED', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NOT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NULL', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NULLIF', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OF', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OFF', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OFFSETS', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ON', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OPEN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OPENDATASOURCE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OPENQUERY', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OPENROWSET', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OPENXML', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OPTION', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OR', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ORDER', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OUTER', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OVER', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PERCENT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PLAN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PRECISION', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PRIMARY', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PRINT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PROC', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PROCEDURE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PUBLIC', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('RAISERROR', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('READ', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('READTEXT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('RECONFIGURE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('REFERENCES', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('REPLICATION', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('RESTORE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('RESTRICT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('RETURN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('REVOKE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('RIGHT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ROLLBACK', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ROWCOUNT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ROWGUIDCOL', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('RULE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SAVE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SCHEMA', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SELECT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SESSION_USER', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SET', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SETUSER', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SHUTDOWN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SOME', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('STATISTICS', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SYSTEM_USER', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TABLE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TEXTSIZE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('THEN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TO', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TOP', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TRAN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TRANSACTION', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TRIGGER', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TRUNCATE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TSEQUAL', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('UNION', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('UNIQUE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('UPDATE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('UPDATETEXT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('USE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('USER', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('VALUES', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('VARYING', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('VIEW', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('WAITFOR', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('WHEN', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('WHERE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('WHILE', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('WITH', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('WRITETEXT', 0);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ABSOLUTE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ACTION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ADMIN', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('AFTER', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('AGGREGATE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ALIAS', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ALLOCATE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ARE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ARRAY', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ASSERTION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('AT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BEFORE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BINARY', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BIT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BLOB', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BOOLEAN', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BOTH', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('BREADTH', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CALL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CASCADED', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CAST', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CATALOG', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CHAR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CHARACTER', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CLASS', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CLOB', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('COLLATION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('COMPLETION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CONNECT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CONNECTION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CONSTRAINTS', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CONSTRUCTOR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CORRESPONDING', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CUBE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CURRENT_PATH', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CURRENT_ROLE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('CYCLE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DATA', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DATE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DAY', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DEC', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DECIMAL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DEFERRABLE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DEFERRED', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DEPTH', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DEREF', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DESCRIBE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DESCRIPTOR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DESTROY', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DESTRUCTOR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DETERMINISTIC', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DICTIONARY', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DIAGNOSTICS', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DISCONNECT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DOMAIN', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('DYNAMIC', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('EACH', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('END-EXEC', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('EQUALS', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('EVERY', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('EXCEPTION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('EXTERNAL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FALSE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FIRST', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FLOAT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FOUND', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('FREE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('GENERAL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('GET', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('GLOBAL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('GO', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('GROUPING', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('HOST', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('HOUR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('IGNORE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('IMMEDIATE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INDICATOR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INITIALIZE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INITIALLY', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INOUT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INPUT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INTEGER', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('INTERVAL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ISOLATION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ITERATE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LANGUAGE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LARGE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LAST', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LATERAL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LEADING', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LESS', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LEVEL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LIMIT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LOCAL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LOCALTIME', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LOCALTIMESTAMP', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('LOCATOR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('MAP', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('MATCH', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('MINUTE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('MODIFIES', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('MODIFY', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('MODULE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('MONTH', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NAMES', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NATURAL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NCHAR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NCLOB', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NEW', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NEXT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NO', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NONE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('NUMERIC', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OBJECT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OLD', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ONLY', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OPERATION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ORDINALITY', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OUT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('OUTPUT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PAD', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PARAMETER', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PARAMETERS', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PARTIAL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PATH', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('POSTFIX', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PREFIX', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PREORDER', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PREPARE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PRESERVE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PRIOR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('PRIVILEGES', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('READS', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('REAL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('RECURSIVE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('REF', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('REFERENCING', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('RELATIVE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('RESULT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('RETURNS', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ROLE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ROLLUP', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ROUTINE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ROW', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ROWS', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SAVEPOINT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SCROLL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SCOPE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SEARCH', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SECOND', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SECTION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SEQUENCE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SESSION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SETS', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SIZE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SMALLINT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SPACE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SPECIFIC', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SPECIFICTYPE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SQL', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SQLEXCEPTION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SQLSTATE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('SQLWARNING', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('START', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('STATE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('STATEMENT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('STATIC', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('STRUCTURE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TEMPORARY', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TERMINATE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('THAN', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TIME', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TIMESTAMP', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TIMEZONE_HOUR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TIMEZONE_MINUTE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TRAILING', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TRANSLATION', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TREAT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('TRUE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('UNDER', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('UNKNOWN', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('UNNEST', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('USAGE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('USING', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('VALUE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('VARCHAR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('VARIABLE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('WHENEVER', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('WITHOUT', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('WORK', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('WRITE', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('YEAR', 1);
INSERT INTO [tblReservedWord] ([Word], [IsFutureKeyword]) VALUES ('ZONE', 1);
INSERT INTO [tblOptions] ([optionId], [optionValue]) VALUES ('sendinfotossw', '1');
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('bigint', 8, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('binary', 50, 1);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('bit', 1, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('char', 10, 1);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('datetime', 8, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('decimal', 9, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('float', 8, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('image', 16, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('int', 4, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('money', 8, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('nchar', 10, 1);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('ntext', 16, 1);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('numeric', 9, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('nvarchar', 50, 1);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('real', 4, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('smalldatetime', 4, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('smallint', 2, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('smallmoney', 4, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('sql_variant', 0, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('text', 16, 1);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('timestamp', 8, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('tinyint', 1, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('uniqueidentifier', 16, 0);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('varbinary', 50, 1);
INSERT INTO [tblOptionsDataType] ([Name], [DataLength], [Changeable]) VALUES ('varchar', 50, 1);
