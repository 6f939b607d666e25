/*
 * Typed DataSets of the local data store, one table each, in the shape the generated layer gives
 * them: the table is enumerable over its typed rows, Select returns typed rows, and a typed
 * getter throws on DBNull (Is...Null tells first).
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;

namespace CYVETO.SQLAuditor.RAD.Data
{
    /// <summary>The common part of the typed tables.</summary>
    public abstract class TypedDataTable<TRow> : DataTable, IEnumerable<TRow> where TRow : DataRow
    {
        /// <summary>
        /// Row factory supplied by each subclass. It is the only place the base learns how to build
        /// the subclass's row type.
        /// </summary>
        private readonly Func<DataRowBuilder, TRow> m_newRow;

        /// <summary>
        /// tableName becomes TableName. The dataset property uses that name to find the table
        /// again, and FillAll uses it as the stored-procedure name.
        /// </summary>
        protected TypedDataTable(string tableName, Func<DataRowBuilder, TRow> newRow) : base(tableName)
        {
            m_newRow = newRow;
        }

        /// <summary>
        /// Takes alternating names and types, so each pair adds one column in order. Example:
        /// "ReportID", typeof(int), "ObjectID", typeof(int) gives ReportID ordinal 0 and ObjectID
        /// ordinal 1. An odd count throws IndexOutOfRangeException at the last name. An item of the
        /// wrong kind throws InvalidCastException, and a repeated name throws
        /// DuplicateNameException. Columns added before such a failure stay in the table.
        /// </summary>
        protected void AddColumns(params object[] nameTypePairs)
        {
            // Steps by two so that i always points at a name and i + 1 at its type.
            for (int i = 0; i < nameTypePairs.Length; i += 2)
                Columns.Add((string)nameTypePairs[i], (Type)nameTypePairs[i + 1]);
        }

        /// <summary>
        /// Tells the DataTable base which row class this table holds, matching what m_newRow
        /// builds.
        /// </summary>
        protected override Type GetRowType() { return typeof(TRow); }

        /// <summary>
        /// DataTable calls this whenever it makes a row, for example from NewRow or while loading.
        /// Every row in Rows is therefore a TRow, which keeps the casts in the indexer and the
        /// enumerator valid.
        /// </summary>
        protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return m_newRow(builder); }

        /// <summary>
        /// Casts the row at that position. An index outside 0 to Count - 1 throws from Rows, and
        /// rows marked Deleted but not yet accepted still hold positions.
        /// </summary>
        public TRow this[int index] { get { return (TRow)Rows[index]; } }

        /// <summary>
        /// Same as Rows.Count, so it includes deleted rows until AcceptChanges removes them.
        /// </summary>
        public int Count { get { return Rows.Count; } }

        /// <summary>
        /// Walks Rows lazily in its current order. Deleted, unaccepted rows are yielded too, and
        /// reading their fields throws DeletedRowInaccessibleException.
        /// </summary>
        public IEnumerator<TRow> GetEnumerator()
        {
            foreach (DataRow row in Rows) yield return (TRow)row;
        }

        /// <summary>
        /// The non-generic form returns the generic enumerator, so both see the same rows.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    /// <summary>
    /// Holds a single table. Because each DataSet here has one table, no relation or constraint
    /// ties tblReport to tblRuleCategory or any other table.
    /// </summary>
    public class tblReportDataSet : DataSet
    {
        public tblReportDataSet()
        {
            // The DataSet name differs from the table name; only the table name ("tblReport") is
            // used by the services.
            DataSetName = "tblReportDataSet";
            // The table now belongs to this DataSet. Adding the same instance to a second DataSet
            // throws ArgumentException.
            Tables.Add(new tblReportDataTable());
        }

        /// <summary>
        /// Looks the table up by name on each access. If it were removed or renamed, the lookup
        /// returns null, this property returns null, and FillAll then throws on it.
        /// </summary>
        public tblReportDataTable tblReport { get { return (tblReportDataTable)Tables["tblReport"]; } }

        public class tblReportDataTable : TypedDataTable<tblReportRow>
        {
            /// <summary>
            /// "tblReport" is both the TableName the property looks up and the command GetAll runs;
            /// the lambda is the row factory the base stores.
            /// </summary>
            public tblReportDataTable() : base("tblReport", b => new tblReportRow(b))
            {
                // Eight columns in this order. No PrimaryKey is set, so rows with equal ReportID
                // can coexist and Rows.Find throws MissingPrimaryKeyException.
                AddColumns("ReportID", typeof(int), "ObjectID", typeof(int), "Name", typeof(string), "CategoryID", typeof(int), "Summary", typeof(string), "RuleID", typeof(string), "ParentName", typeof(string), "ObjectName", typeof(string));
            }

            /// <summary>
            /// Returns a detached row with every field DBNull, since no column sets a DefaultValue.
            /// The row is not counted in Count until it is passed to AddtblReportRow.
            /// </summary>
            public tblReportRow NewtblReportRow() { return (tblReportRow)NewRow(); }

            /// <summary>
            /// Rows.Add throws for null, for a row already in this table and for a row that belongs
            /// to another table.
            /// </summary>
            public void AddtblReportRow(tblReportRow row) { Rows.Add(row); }
        }

        public class tblReportRow : DataRow
        {
            /// <summary>
            /// internal, so outside this assembly rows can only come from the table, through
            /// NewtblReportRow or loading.
            /// </summary>
            internal tblReportRow(DataRowBuilder builder) : base(builder) { }

            /// <summary>
            /// The getter unboxes the stored value, so a DBNull field throws InvalidCastException.
            /// The setter goes through the DataRow indexer, which checks the value against the
            /// column type. Every pair below follows this pattern.
            /// </summary>
            public int ReportID { get { return (int)this["ReportID"]; } set { this["ReportID"] = value; } }
            /// <summary>
            /// The test is always named Is + column + Null, and it is true for DBNull.
            /// </summary>
            public bool IsReportIDNull() { return IsNull("ReportID"); }

            public int ObjectID { get { return (int)this["ObjectID"]; } set { this["ObjectID"] = value; } }
            public bool IsObjectIDNull() { return IsNull("ObjectID"); }

            /// <summary>
            /// A DBNull Name throws rather than returning null, so code that checks for a missing
            /// name must call IsNameNull instead of comparing with null.
            /// </summary>
            public string Name { get { return (string)this["Name"]; } set { this["Name"] = value; } }
            public bool IsNameNull() { return IsNull("Name"); }

            /// <summary>
            /// Only an int column; the value is not checked against tblRuleCategory.
            /// </summary>
            public int CategoryID { get { return (int)this["CategoryID"]; } set { this["CategoryID"] = value; } }
            public bool IsCategoryIDNull() { return IsNull("CategoryID"); }

            public string Summary { get { return (string)this["Summary"]; } set { this["Summary"] = value; } }
            public bool IsSummaryNull() { return IsNull("Summary"); }

            /// <summary>
            /// String-typed, matching the string ruleID that GetByRuleID takes.
            /// </summary>
            public string RuleID { get { return (string)this["RuleID"]; } set { this["RuleID"] = value; } }
            public bool IsRuleIDNull() { return IsNull("RuleID"); }

            public string ParentName { get { return (string)this["ParentName"]; } set { this["ParentName"] = value; } }
            public bool IsParentNameNull() { return IsNull("ParentName"); }

            public string ObjectName { get { return (string)this["ObjectName"]; } set { this["ObjectName"] = value; } }
            /// <summary>
            /// Same DBNull rule as the other string fields.
            /// </summary>
            public bool IsObjectNameNull() { return IsNull("ObjectName"); }
        }
    }

    /// <summary>
    /// One table, no primary key, and no relation to tblRuleCategoryDataSet.
    /// </summary>
    public class tblRuleDataSet : DataSet
    {
        public tblRuleDataSet()
        {
            DataSetName = "tblRuleDataSet";
            Tables.Add(new tblRuleDataTable());
        }

        /// <summary>
        /// Returns null if the "tblRule" table is no longer in Tables.
        /// </summary>
        public tblRuleDataTable tblRule { get { return (tblRuleDataTable)Tables["tblRule"]; } }

        public class tblRuleDataTable : TypedDataTable<tblRuleRow>
        {
            public tblRuleDataTable() : base("tblRule", b => new tblRuleRow(b))
            {
                // 25 columns in this order. RuleIntID and RuleID are separate columns, and with no
                // key neither is kept unique.
                AddColumns("RuleIntID", typeof(int), "RuleID", typeof(string), "Title", typeof(string), "Description", typeof(string), "ScriptActionDescription", typeof(string), "ReasonURL", typeof(string), "CategoryID", typeof(int), "HasToBeProcessed", typeof(bool), "IsEnabled", typeof(bool), "IsProcessed", typeof(bool), "SortOrder", typeof(int), "WizardDescription", typeof(string), "SelectedTimes", typeof(int), "ImplementedTimes", typeof(int), "AgreeTimes", typeof(int), "DisagreeTimes", typeof(int), "TooHardToImplementTimes", typeof(int), "IgnoreTimes", typeof(int), "DontUnderstandTimes", typeof(int), "RuleUnselectedReasonID", typeof(int), "RecordAffected", typeof(int), "ProcessSummary", typeof(string), "HTMLMessageWhyScriptCantAlwaysRun", typeof(string), "ShouldRefreshSchemaBeforeGenerateScript", typeof(bool), "TimeTaken", typeof(int));
            }

            /// <summary>
            /// The new row is detached and all DBNull until fields are set and it is added.
            /// </summary>
            public tblRuleRow NewtblRuleRow() { return (tblRuleRow)NewRow(); }

            /// <summary>
            /// Same Rows.Add rules as the other Add methods: no null, no row already in a table.
            /// </summary>
            public void AddtblRuleRow(tblRuleRow row) { Rows.Add(row); }
        }

        public class tblRuleRow : DataRow
        {
            /// <summary>
            /// Built only through the table's factory.
            /// </summary>
            internal tblRuleRow(DataRowBuilder builder) : base(builder) { }

            /// <summary>
            /// An int unbox; throws on DBNull.
            /// </summary>
            public int RuleIntID { get { return (int)this["RuleIntID"]; } set { this["RuleIntID"] = value; } }
            public bool IsRuleIntIDNull() { return IsNull("RuleIntID"); }

            /// <summary>
            /// Text identifier, distinct from the integer RuleIntID.
            /// </summary>
            public string RuleID { get { return (string)this["RuleID"]; } set { this["RuleID"] = value; } }
            public bool IsRuleIDNull() { return IsNull("RuleID"); }

            public string Title { get { return (string)this["Title"]; } set { this["Title"] = value; } }
            public bool IsTitleNull() { return IsNull("Title"); }

            public string Description { get { return (string)this["Description"]; } set { this["Description"] = value; } }
            public bool IsDescriptionNull() { return IsNull("Description"); }

            public string ScriptActionDescription { get { return (string)this["ScriptActionDescription"]; } set { this["ScriptActionDescription"] = value; } }
            public bool IsScriptActionDescriptionNull() { return IsNull("ScriptActionDescription"); }

            public string ReasonURL { get { return (string)this["ReasonURL"]; } set { this["ReasonURL"] = value; } }
            public bool IsReasonURLNull() { return IsNull("ReasonURL"); }

            /// <summary>
            /// Matches tblRuleCategory's key by value only, so a CategoryID with no category row is
            /// not detected here.
            /// </summary>
            public int CategoryID { get { return (int)this["CategoryID"]; } set { this["CategoryID"] = value; } }
            public bool IsCategoryIDNull() { return IsNull("CategoryID"); }

            public bool HasToBeProcessed { get { return (bool)this["HasToBeProcessed"]; } set { this["HasToBeProcessed"] = value; } }
            public bool IsHasToBeProcessedNull() { return IsNull("HasToBeProcessed"); }

            /// <summary>
            /// The property keeps the column name IsEnabled, so its null test becomes
            /// IsIsEnabledNull under the Is + column + Null pattern.
            /// </summary>
            public bool IsEnabled { get { return (bool)this["IsEnabled"]; } set { this["IsEnabled"] = value; } }
            public bool IsIsEnabledNull() { return IsNull("IsEnabled"); }

            /// <summary>
            /// Same naming effect: the null test is IsIsProcessedNull.
            /// </summary>
            public bool IsProcessed { get { return (bool)this["IsProcessed"]; } set { this["IsProcessed"] = value; } }
            public bool IsIsProcessedNull() { return IsNull("IsProcessed"); }

            public int SortOrder { get { return (int)this["SortOrder"]; } set { this["SortOrder"] = value; } }
            public bool IsSortOrderNull() { return IsNull("SortOrder"); }

            public string WizardDescription { get { return (string)this["WizardDescription"]; } set { this["WizardDescription"] = value; } }
            public bool IsWizardDescriptionNull() { return IsNull("WizardDescription"); }

            /// <summary>
            /// This and the other ...Times counters are plain int columns. Nothing here increments
            /// them or sets their DBNull to zero.
            /// </summary>
            public int SelectedTimes { get { return (int)this["SelectedTimes"]; } set { this["SelectedTimes"] = value; } }
            public bool IsSelectedTimesNull() { return IsNull("SelectedTimes"); }

            public int ImplementedTimes { get { return (int)this["ImplementedTimes"]; } set { this["ImplementedTimes"] = value; } }
            public bool IsImplementedTimesNull() { return IsNull("ImplementedTimes"); }

            public int AgreeTimes { get { return (int)this["AgreeTimes"]; } set { this["AgreeTimes"] = value; } }
            public bool IsAgreeTimesNull() { return IsNull("AgreeTimes"); }

            public int DisagreeTimes { get { return (int)this["DisagreeTimes"]; } set { this["DisagreeTimes"] = value; } }
            public bool IsDisagreeTimesNull() { return IsNull("DisagreeTimes"); }

            public int TooHardToImplementTimes { get { return (int)this["TooHardToImplementTimes"]; } set { this["TooHardToImplementTimes"] = value; } }
            public bool IsTooHardToImplementTimesNull() { return IsNull("TooHardToImplementTimes"); }

            public int IgnoreTimes { get { return (int)this["IgnoreTimes"]; } set { this["IgnoreTimes"] = value; } }
            public bool IsIgnoreTimesNull() { return IsNull("IgnoreTimes"); }

            public int DontUnderstandTimes { get { return (int)this["DontUnderstandTimes"]; } set { this["DontUnderstandTimes"] = value; } }
            public bool IsDontUnderstandTimesNull() { return IsNull("DontUnderstandTimes"); }

            /// <summary>
            /// An int column with no link to another table in this file.
            /// </summary>
            public int RuleUnselectedReasonID { get { return (int)this["RuleUnselectedReasonID"]; } set { this["RuleUnselectedReasonID"] = value; } }
            public bool IsRuleUnselectedReasonIDNull() { return IsNull("RuleUnselectedReasonID"); }

            public int RecordAffected { get { return (int)this["RecordAffected"]; } set { this["RecordAffected"] = value; } }
            public bool IsRecordAffectedNull() { return IsNull("RecordAffected"); }

            public string ProcessSummary { get { return (string)this["ProcessSummary"]; } set { this["ProcessSummary"] = value; } }
            public bool IsProcessSummaryNull() { return IsNull("ProcessSummary"); }

            public string HTMLMessageWhyScriptCantAlwaysRun { get { return (string)this["HTMLMessageWhyScriptCantAlwaysRun"]; } set { this["HTMLMessageWhyScriptCantAlwaysRun"] = value; } }
            public bool IsHTMLMessageWhyScriptCantAlwaysRunNull() { return IsNull("HTMLMessageWhyScriptCantAlwaysRun"); }

            /// <summary>
            /// A bool unbox, so DBNull throws rather than reading as false.
            /// </summary>
            public bool ShouldRefreshSchemaBeforeGenerateScript { get { return (bool)this["ShouldRefreshSchemaBeforeGenerateScript"]; } set { this["ShouldRefreshSchemaBeforeGenerateScript"] = value; } }
            public bool IsShouldRefreshSchemaBeforeGenerateScriptNull() { return IsNull("ShouldRefreshSchemaBeforeGenerateScript"); }

            /// <summary>
            /// The last of the 25 columns; an int unbox.
            /// </summary>
            public int TimeTaken { get { return (int)this["TimeTaken"]; } set { this["TimeTaken"] = value; } }
            public bool IsTimeTakenNull() { return IsNull("TimeTaken"); }
        }
    }

    /// <summary>
    /// The only DataSet here whose table has a primary key.
    /// </summary>
    public class tblRuleCategoryDataSet : DataSet
    {
        public tblRuleCategoryDataSet()
        {
            DataSetName = "tblRuleCategoryDataSet";
            Tables.Add(new tblRuleCategoryDataTable());
        }

        /// <summary>
        /// Null if the "tblRuleCategory" table is gone from Tables.
        /// </summary>
        public tblRuleCategoryDataTable tblRuleCategory { get { return (tblRuleCategoryDataTable)Tables["tblRuleCategory"]; } }

        public class tblRuleCategoryDataTable : TypedDataTable<tblRuleCategoryRow>
        {
            /// <summary>
            /// "tblRuleCategory" is also the command name FillAll runs for this table.
            /// </summary>
            public tblRuleCategoryDataTable() : base("tblRuleCategory", b => new tblRuleCategoryRow(b))
            {
                AddColumns("CategoryID", typeof(int), "CategoryName", typeof(string));
                // Setting PrimaryKey makes CategoryID unique and disallows null. Adding a row
                // whose CategoryID is already present throws ConstraintException, and one left
                // DBNull throws NoNullAllowedException. It also gives Rows.Find its key.
                PrimaryKey = new DataColumn[] { Columns["CategoryID"] };
            }

            /// <summary>
            /// New rows start with CategoryID as DBNull, so it must be set before
            /// AddtblRuleCategoryRow.
            /// </summary>
            public tblRuleCategoryRow NewtblRuleCategoryRow() { return (tblRuleCategoryRow)NewRow(); }

            /// <summary>
            /// Throws for a duplicate or missing CategoryID because of the key set in the
            /// constructor.
            /// </summary>
            public void AddtblRuleCategoryRow(tblRuleCategoryRow row) { Rows.Add(row); }

            /// <summary>
            /// Rows.Find searches by the primary key and returns null when no row matches, and the
            /// cast keeps that null. Example: with categories 1 and 2 loaded, FindByCategoryID(2)
            /// returns that row and FindByCategoryID(3) returns null.
            /// </summary>
            public tblRuleCategoryRow FindByCategoryID(int CategoryID) { return (tblRuleCategoryRow)Rows.Find(CategoryID); }
        }

        public class tblRuleCategoryRow : DataRow
        {
            internal tblRuleCategoryRow(DataRowBuilder builder) : base(builder) { }

            /// <summary>
            /// Because this is the key column, giving a row in the table a CategoryID that another
            /// row already holds throws ConstraintException.
            /// </summary>
            public int CategoryID { get { return (int)this["CategoryID"]; } set { this["CategoryID"] = value; } }
            public bool IsCategoryIDNull() { return IsNull("CategoryID"); }

            /// <summary>
            /// Not part of the key, so names may repeat or be DBNull.
            /// </summary>
            public string CategoryName { get { return (string)this["CategoryName"]; } set { this["CategoryName"] = value; } }
            public bool IsCategoryNameNull() { return IsNull("CategoryName"); }
        }
    }

    /// <summary>
    /// One table, no primary key.
    /// </summary>
    public class schemaColumnsDataSet : DataSet
    {
        public schemaColumnsDataSet()
        {
            DataSetName = "schemaColumnsDataSet";
            Tables.Add(new schemaColumnsDataTable());
        }

        /// <summary>
        /// Null if the "schemaColumns" table is absent.
        /// </summary>
        public schemaColumnsDataTable schemaColumns { get { return (schemaColumnsDataTable)Tables["schemaColumns"]; } }

        public class schemaColumnsDataTable : TypedDataTable<schemaColumnsRow>
        {
            public schemaColumnsDataTable() : base("schemaColumns", b => new schemaColumnsRow(b))
            {
                // 26 columns, the same names and types in the same order as viewschemaColumns. No
                // key is set.
                AddColumns("ObjectName", typeof(string), "ObjectOwner", typeof(string), "ObjectType", typeof(string), "Name", typeof(string), "Key", typeof(bool), "Datatype", typeof(string), "Length", typeof(int), "Precision", typeof(int), "Scale", typeof(int), "Allow_Nulls", typeof(bool), "Default_Value", typeof(string), "Default_Owner", typeof(string), "Default_Object", typeof(bool), "Rule", typeof(string), "Rule_Owner", typeof(string), "Identity", typeof(bool), "Identity_Seed", typeof(int), "Identity_Increment", typeof(int), "Is_RowGUID", typeof(bool), "Formula", typeof(string), "Collation", typeof(string), "Description", typeof(string), "Order", typeof(int), "RecCount", typeof(int), "UniqueCount", typeof(int), "EmptyNotNULLStringCount", typeof(int));
            }

            public schemaColumnsRow NewschemaColumnsRow() { return (schemaColumnsRow)NewRow(); }

            /// <summary>
            /// No key, so the same column row can be added twice.
            /// </summary>
            public void AddschemaColumnsRow(schemaColumnsRow row) { Rows.Add(row); }
        }

        public class schemaColumnsRow : DataRow
        {
            internal schemaColumnsRow(DataRowBuilder builder) : base(builder) { }

            /// <summary>
            /// Unboxing string; DBNull throws.
            /// </summary>
            public string ObjectName { get { return (string)this["ObjectName"]; } set { this["ObjectName"] = value; } }
            public bool IsObjectNameNull() { return IsNull("ObjectName"); }

            public string ObjectOwner { get { return (string)this["ObjectOwner"]; } set { this["ObjectOwner"] = value; } }
            public bool IsObjectOwnerNull() { return IsNull("ObjectOwner"); }

            public string ObjectType { get { return (string)this["ObjectType"]; } set { this["ObjectType"] = value; } }
            public bool IsObjectTypeNull() { return IsNull("ObjectType"); }

            public string Name { get { return (string)this["Name"]; } set { this["Name"] = value; } }
            public bool IsNameNull() { return IsNull("Name"); }

            /// <summary>
            /// A plain bool field on the row, unrelated to DataTable.PrimaryKey, which this table
            /// does not set.
            /// </summary>
            public bool Key { get { return (bool)this["Key"]; } set { this["Key"] = value; } }
            public bool IsKeyNull() { return IsNull("Key"); }

            /// <summary>
            /// The column name is "Datatype" with a lowercase t, and the property uses the same
            /// spelling.
            /// </summary>
            public string Datatype { get { return (string)this["Datatype"]; } set { this["Datatype"] = value; } }
            public bool IsDatatypeNull() { return IsNull("Datatype"); }

            /// <summary>
            /// Length, Precision and Scale are separate int columns, and each throws on DBNull.
            /// </summary>
            public int Length { get { return (int)this["Length"]; } set { this["Length"] = value; } }
            public bool IsLengthNull() { return IsNull("Length"); }

            public int Precision { get { return (int)this["Precision"]; } set { this["Precision"] = value; } }
            public bool IsPrecisionNull() { return IsNull("Precision"); }

            public int Scale { get { return (int)this["Scale"]; } set { this["Scale"] = value; } }
            public bool IsScaleNull() { return IsNull("Scale"); }

            /// <summary>
            /// Holds a bool per row and does not change the DataColumn's own AllowDBNull.
            /// </summary>
            public bool Allow_Nulls { get { return (bool)this["Allow_Nulls"]; } set { this["Allow_Nulls"] = value; } }
            public bool IsAllow_NullsNull() { return IsNull("Allow_Nulls"); }

            public string Default_Value { get { return (string)this["Default_Value"]; } set { this["Default_Value"] = value; } }
            public bool IsDefault_ValueNull() { return IsNull("Default_Value"); }

            public string Default_Owner { get { return (string)this["Default_Owner"]; } set { this["Default_Owner"] = value; } }
            public bool IsDefault_OwnerNull() { return IsNull("Default_Owner"); }

            public bool Default_Object { get { return (bool)this["Default_Object"]; } set { this["Default_Object"] = value; } }
            public bool IsDefault_ObjectNull() { return IsNull("Default_Object"); }

            public string Rule { get { return (string)this["Rule"]; } set { this["Rule"] = value; } }
            public bool IsRuleNull() { return IsNull("Rule"); }

            public string Rule_Owner { get { return (string)this["Rule_Owner"]; } set { this["Rule_Owner"] = value; } }
            public bool IsRule_OwnerNull() { return IsNull("Rule_Owner"); }

            /// <summary>
            /// A bool field per row; it does not make the DataColumn an auto-increment column.
            /// </summary>
            public bool Identity { get { return (bool)this["Identity"]; } set { this["Identity"] = value; } }
            public bool IsIdentityNull() { return IsNull("Identity"); }

            public int Identity_Seed { get { return (int)this["Identity_Seed"]; } set { this["Identity_Seed"] = value; } }
            public bool IsIdentity_SeedNull() { return IsNull("Identity_Seed"); }

            public int Identity_Increment { get { return (int)this["Identity_Increment"]; } set { this["Identity_Increment"] = value; } }
            public bool IsIdentity_IncrementNull() { return IsNull("Identity_Increment"); }

            public bool Is_RowGUID { get { return (bool)this["Is_RowGUID"]; } set { this["Is_RowGUID"] = value; } }
            public bool IsIs_RowGUIDNull() { return IsNull("Is_RowGUID"); }

            public string Formula { get { return (string)this["Formula"]; } set { this["Formula"] = value; } }
            public bool IsFormulaNull() { return IsNull("Formula"); }

            public string Collation { get { return (string)this["Collation"]; } set { this["Collation"] = value; } }
            public bool IsCollationNull() { return IsNull("Collation"); }

            public string Description { get { return (string)this["Description"]; } set { this["Description"] = value; } }
            public bool IsDescriptionNull() { return IsNull("Description"); }

            /// <summary>
            /// Order is int here but bool in schemaIndexes, so code that reads both tables must
            /// cast differently.
            /// </summary>
            public int Order { get { return (int)this["Order"]; } set { this["Order"] = value; } }
            public bool IsOrderNull() { return IsNull("Order"); }

            public int RecCount { get { return (int)this["RecCount"]; } set { this["RecCount"] = value; } }
            public bool IsRecCountNull() { return IsNull("RecCount"); }

            public int UniqueCount { get { return (int)this["UniqueCount"]; } set { this["UniqueCount"] = value; } }
            public bool IsUniqueCountNull() { return IsNull("UniqueCount"); }

            /// <summary>
            /// The last of the 26 columns.
            /// </summary>
            public int EmptyNotNULLStringCount { get { return (int)this["EmptyNotNULLStringCount"]; } set { this["EmptyNotNULLStringCount"] = value; } }
            public bool IsEmptyNotNULLStringCountNull() { return IsNull("EmptyNotNULLStringCount"); }
        }
    }

    /// <summary>
    /// Same column list as schemaColumnsDataSet but a separate type with its own table name,
    /// "viewschemaColumns".
    /// </summary>
    public class viewschemaColumnsDataSet : DataSet
    {
        public viewschemaColumnsDataSet()
        {
            DataSetName = "viewschemaColumnsDataSet";
            Tables.Add(new viewschemaColumnsDataTable());
        }

        /// <summary>
        /// Null if "viewschemaColumns" is not in Tables.
        /// </summary>
        public viewschemaColumnsDataTable viewschemaColumns { get { return (viewschemaColumnsDataTable)Tables["viewschemaColumns"]; } }

        public class viewschemaColumnsDataTable : TypedDataTable<viewschemaColumnsRow>
        {
            /// <summary>
            /// The table name differs from schemaColumns, so no business service shown here fills
            /// this table.
            /// </summary>
            public viewschemaColumnsDataTable() : base("viewschemaColumns", b => new viewschemaColumnsRow(b))
            {
                // Must stay in step with the schemaColumns list if the two are meant to hold the
                // same shape; each is declared separately.
                AddColumns("ObjectName", typeof(string), "ObjectOwner", typeof(string), "ObjectType", typeof(string), "Name", typeof(string), "Key", typeof(bool), "Datatype", typeof(string), "Length", typeof(int), "Precision", typeof(int), "Scale", typeof(int), "Allow_Nulls", typeof(bool), "Default_Value", typeof(string), "Default_Owner", typeof(string), "Default_Object", typeof(bool), "Rule", typeof(string), "Rule_Owner", typeof(string), "Identity", typeof(bool), "Identity_Seed", typeof(int), "Identity_Increment", typeof(int), "Is_RowGUID", typeof(bool), "Formula", typeof(string), "Collation", typeof(string), "Description", typeof(string), "Order", typeof(int), "RecCount", typeof(int), "UniqueCount", typeof(int), "EmptyNotNULLStringCount", typeof(int));
            }

            public viewschemaColumnsRow NewviewschemaColumnsRow() { return (viewschemaColumnsRow)NewRow(); }

            /// <summary>
            /// Rows.Add throws for a row taken from the schemaColumns table, since that row belongs
            /// to another table.
            /// </summary>
            public void AddviewschemaColumnsRow(viewschemaColumnsRow row) { Rows.Add(row); }
        }

        public class viewschemaColumnsRow : DataRow
        {
            /// <summary>
            /// Built only by this table's factory.
            /// </summary>
            internal viewschemaColumnsRow(DataRowBuilder builder) : base(builder) { }

            public string ObjectName { get { return (string)this["ObjectName"]; } set { this["ObjectName"] = value; } }
            public bool IsObjectNameNull() { return IsNull("ObjectName"); }

            public string ObjectOwner { get { return (string)this["ObjectOwner"]; } set { this["ObjectOwner"] = value; } }
            public bool IsObjectOwnerNull() { return IsNull("ObjectOwner"); }

            public string ObjectType { get { return (string)this["ObjectType"]; } set { this["ObjectType"] = value; } }
            public bool IsObjectTypeNull() { return IsNull("ObjectType"); }

            public string Name { get { return (string)this["Name"]; } set { this["Name"] = value; } }
            public bool IsNameNull() { return IsNull("Name"); }

            /// <summary>
            /// Row field, not a key marker for the table.
            /// </summary>
            public bool Key { get { return (bool)this["Key"]; } set { this["Key"] = value; } }
            public bool IsKeyNull() { return IsNull("Key"); }

            public string Datatype { get { return (string)this["Datatype"]; } set { this["Datatype"] = value; } }
            public bool IsDatatypeNull() { return IsNull("Datatype"); }

            public int Length { get { return (int)this["Length"]; } set { this["Length"] = value; } }
            public bool IsLengthNull() { return IsNull("Length"); }

            public int Precision { get { return (int)this["Precision"]; } set { this["Precision"] = value; } }
            public bool IsPrecisionNull() { return IsNull("Precision"); }

            public int Scale { get { return (int)this["Scale"]; } set { this["Scale"] = value; } }
            public bool IsScaleNull() { return IsNull("Scale"); }

            public bool Allow_Nulls { get { return (bool)this["Allow_Nulls"]; } set { this["Allow_Nulls"] = value; } }
            public bool IsAllow_NullsNull() { return IsNull("Allow_Nulls"); }

            public string Default_Value { get { return (string)this["Default_Value"]; } set { this["Default_Value"] = value; } }
            public bool IsDefault_ValueNull() { return IsNull("Default_Value"); }

            public string Default_Owner { get { return (string)this["Default_Owner"]; } set { this["Default_Owner"] = value; } }
            public bool IsDefault_OwnerNull() { return IsNull("Default_Owner"); }

            public bool Default_Object { get { return (bool)this["Default_Object"]; } set { this["Default_Object"] = value; } }
            public bool IsDefault_ObjectNull() { return IsNull("Default_Object"); }

            public string Rule { get { return (string)this["Rule"]; } set { this["Rule"] = value; } }
            public bool IsRuleNull() { return IsNull("Rule"); }

            public string Rule_Owner { get { return (string)this["Rule_Owner"]; } set { this["Rule_Owner"] = value; } }
            public bool IsRule_OwnerNull() { return IsNull("Rule_Owner"); }

            public bool Identity { get { return (bool)this["Identity"]; } set { this["Identity"] = value; } }
            public bool IsIdentityNull() { return IsNull("Identity"); }

            public int Identity_Seed { get { return (int)this["Identity_Seed"]; } set { this["Identity_Seed"] = value; } }
            public bool IsIdentity_SeedNull() { return IsNull("Identity_Seed"); }

            public int Identity_Increment { get { return (int)this["Identity_Increment"]; } set { this["Identity_Increment"] = value; } }
            public bool IsIdentity_IncrementNull() { return IsNull("Identity_Increment"); }

            public bool Is_RowGUID { get { return (bool)this["Is_RowGUID"]; } set { this["Is_RowGUID"] = value; } }
            public bool IsIs_RowGUIDNull() { return IsNull("Is_RowGUID"); }

            public string Formula { get { return (string)this["Formula"]; } set { this["Formula"] = value; } }
            public bool IsFormulaNull() { return IsNull("Formula"); }

            public string Collation { get { return (string)this["Collation"]; } set { this["Collation"] = value; } }
            public bool IsCollationNull() { return IsNull("Collation"); }

            public string Description { get { return (string)this["Description"]; } set { this["Description"] = value; } }
            public bool IsDescriptionNull() { return IsNull("Description"); }

            /// <summary>
            /// int-typed, as in schemaColumns.
            /// </summary>
            public int Order { get { return (int)this["Order"]; } set { this["Order"] = value; } }
            public bool IsOrderNull() { return IsNull("Order"); }

            public int RecCount { get { return (int)this["RecCount"]; } set { this["RecCount"] = value; } }
            public bool IsRecCountNull() { return IsNull("RecCount"); }

            public int UniqueCount { get { return (int)this["UniqueCount"]; } set { this["UniqueCount"] = value; } }
            public bool IsUniqueCountNull() { return IsNull("UniqueCount"); }

            /// <summary>
            /// The last of the 26 columns; an int unbox.
            /// </summary>
            public int EmptyNotNULLStringCount { get { return (int)this["EmptyNotNULLStringCount"]; } set { this["EmptyNotNULLStringCount"] = value; } }
            public bool IsEmptyNotNULLStringCountNull() { return IsNull("EmptyNotNULLStringCount"); }
        }
    }

    /// <summary>
    /// One table, no primary key.
    /// </summary>
    public class schemaIndexesDataSet : DataSet
    {
        public schemaIndexesDataSet()
        {
            DataSetName = "schemaIndexesDataSet";
            Tables.Add(new schemaIndexesDataTable());
        }

        /// <summary>
        /// Null if the "schemaIndexes" table is absent.
        /// </summary>
        public schemaIndexesDataTable schemaIndexes { get { return (schemaIndexesDataTable)Tables["schemaIndexes"]; } }

        public class schemaIndexesDataTable : TypedDataTable<schemaIndexesRow>
        {
            public schemaIndexesDataTable() : base("schemaIndexes", b => new schemaIndexesRow(b))
            {
                // 19 columns. Order here is bool, and ColumnOrder is the int-typed column.
                AddColumns("ObjectType", typeof(string), "ObjectOwner", typeof(string), "ObjectName", typeof(string), "Name", typeof(string), "Size", typeof(int), "FillFactor", typeof(int), "IsOnComputed", typeof(bool), "NoRecompute", typeof(bool), "Clustered", typeof(bool), "PrimaryKey", typeof(bool), "UniqueIndex", typeof(bool), "UniqueConstraint", typeof(bool), "Pad", typeof(bool), "Ignoredup", typeof(bool), "Order", typeof(bool), "ColumnName", typeof(string), "ColumnOrder", typeof(int), "FileGroup", typeof(string), "SQLScript", typeof(string));
            }

            public schemaIndexesRow NewschemaIndexesRow() { return (schemaIndexesRow)NewRow(); }

            /// <summary>
            /// No key, so rows that repeat an index name are all kept.
            /// </summary>
            public void AddschemaIndexesRow(schemaIndexesRow row) { Rows.Add(row); }
        }

        public class schemaIndexesRow : DataRow
        {
            internal schemaIndexesRow(DataRowBuilder builder) : base(builder) { }

            public string ObjectType { get { return (string)this["ObjectType"]; } set { this["ObjectType"] = value; } }
            public bool IsObjectTypeNull() { return IsNull("ObjectType"); }

            public string ObjectOwner { get { return (string)this["ObjectOwner"]; } set { this["ObjectOwner"] = value; } }
            public bool IsObjectOwnerNull() { return IsNull("ObjectOwner"); }

            public string ObjectName { get { return (string)this["ObjectName"]; } set { this["ObjectName"] = value; } }
            public bool IsObjectNameNull() { return IsNull("ObjectName"); }

            public string Name { get { return (string)this["Name"]; } set { this["Name"] = value; } }
            public bool IsNameNull() { return IsNull("Name"); }

            /// <summary>
            /// Size and FillFactor are int columns and throw on DBNull.
            /// </summary>
            public int Size { get { return (int)this["Size"]; } set { this["Size"] = value; } }
            public bool IsSizeNull() { return IsNull("Size"); }

            public int FillFactor { get { return (int)this["FillFactor"]; } set { this["FillFactor"] = value; } }
            public bool IsFillFactorNull() { return IsNull("FillFactor"); }

            /// <summary>
            /// The null test for this column is IsIsOnComputedNull under the naming pattern.
            /// </summary>
            public bool IsOnComputed { get { return (bool)this["IsOnComputed"]; } set { this["IsOnComputed"] = value; } }
            public bool IsIsOnComputedNull() { return IsNull("IsOnComputed"); }

            public bool NoRecompute { get { return (bool)this["NoRecompute"]; } set { this["NoRecompute"] = value; } }
            public bool IsNoRecomputeNull() { return IsNull("NoRecompute"); }

            public bool Clustered { get { return (bool)this["Clustered"]; } set { this["Clustered"] = value; } }
            public bool IsClusteredNull() { return IsNull("Clustered"); }

            /// <summary>
            /// A bool field on the row, separate from the table's DataTable.PrimaryKey, which is
            /// not set.
            /// </summary>
            public bool PrimaryKey { get { return (bool)this["PrimaryKey"]; } set { this["PrimaryKey"] = value; } }
            public bool IsPrimaryKeyNull() { return IsNull("PrimaryKey"); }

            public bool UniqueIndex { get { return (bool)this["UniqueIndex"]; } set { this["UniqueIndex"] = value; } }
            public bool IsUniqueIndexNull() { return IsNull("UniqueIndex"); }

            public bool UniqueConstraint { get { return (bool)this["UniqueConstraint"]; } set { this["UniqueConstraint"] = value; } }
            public bool IsUniqueConstraintNull() { return IsNull("UniqueConstraint"); }

            public bool Pad { get { return (bool)this["Pad"]; } set { this["Pad"] = value; } }
            public bool IsPadNull() { return IsNull("Pad"); }

            public bool Ignoredup { get { return (bool)this["Ignoredup"]; } set { this["Ignoredup"] = value; } }
            public bool IsIgnoredupNull() { return IsNull("Ignoredup"); }

            /// <summary>
            /// A bool unbox, unlike the int Order in schemaColumns and schemaKeys.
            /// </summary>
            public bool Order { get { return (bool)this["Order"]; } set { this["Order"] = value; } }
            public bool IsOrderNull() { return IsNull("Order"); }

            public string ColumnName { get { return (string)this["ColumnName"]; } set { this["ColumnName"] = value; } }
            public bool IsColumnNameNull() { return IsNull("ColumnName"); }

            /// <summary>
            /// int-typed; throws on DBNull.
            /// </summary>
            public int ColumnOrder { get { return (int)this["ColumnOrder"]; } set { this["ColumnOrder"] = value; } }
            public bool IsColumnOrderNull() { return IsNull("ColumnOrder"); }

            public string FileGroup { get { return (string)this["FileGroup"]; } set { this["FileGroup"] = value; } }
            public bool IsFileGroupNull() { return IsNull("FileGroup"); }

            public string SQLScript { get { return (string)this["SQLScript"]; } set { this["SQLScript"] = value; } }
            /// <summary>
            /// The last of the 19 columns.
            /// </summary>
            public bool IsSQLScriptNull() { return IsNull("SQLScript"); }
        }
    }

    /// <summary>
    /// One table, no primary key.
    /// </summary>
    public class schemaKeysDataSet : DataSet
    {
        public schemaKeysDataSet()
        {
            DataSetName = "schemaKeysDataSet";
            Tables.Add(new schemaKeysDataTable());
        }

        /// <summary>
        /// Null if the "schemaKeys" table is absent.
        /// </summary>
        public schemaKeysDataTable schemaKeys { get { return (schemaKeysDataTable)Tables["schemaKeys"]; } }

        public class schemaKeysDataTable : TypedDataTable<schemaKeysRow>
        {
            public schemaKeysDataTable() : base("schemaKeys", b => new schemaKeysRow(b))
            {
                // 16 columns. ID is an ordinary int column here and does not form a key.
                AddColumns("ID", typeof(int), "ObjectOwner", typeof(string), "ObjectName", typeof(string), "Name", typeof(string), "Checked", typeof(bool), "Clustered", typeof(bool), "ExcludeReplication", typeof(bool), "FillFactor", typeof(int), "KeyColumn", typeof(string), "ReferencedColumn", typeof(string), "ReferencedTableName", typeof(string), "ReferencedTableOwner", typeof(string), "ReferencedKey", typeof(string), "Order", typeof(int), "IsUpdateCascade", typeof(bool), "IsDeleteCascade", typeof(bool));
            }

            public schemaKeysRow NewschemaKeysRow() { return (schemaKeysRow)NewRow(); }

            /// <summary>
            /// No key, so repeated ID values are all kept.
            /// </summary>
            public void AddschemaKeysRow(schemaKeysRow row) { Rows.Add(row); }
        }

        public class schemaKeysRow : DataRow
        {
            internal schemaKeysRow(DataRowBuilder builder) : base(builder) { }

            /// <summary>
            /// An int unbox; DBNull throws.
            /// </summary>
            public int ID { get { return (int)this["ID"]; } set { this["ID"] = value; } }
            public bool IsIDNull() { return IsNull("ID"); }

            public string ObjectOwner { get { return (string)this["ObjectOwner"]; } set { this["ObjectOwner"] = value; } }
            public bool IsObjectOwnerNull() { return IsNull("ObjectOwner"); }

            public string ObjectName { get { return (string)this["ObjectName"]; } set { this["ObjectName"] = value; } }
            public bool IsObjectNameNull() { return IsNull("ObjectName"); }

            public string Name { get { return (string)this["Name"]; } set { this["Name"] = value; } }
            public bool IsNameNull() { return IsNull("Name"); }

            /// <summary>
            /// A bool unbox; DBNull throws rather than reading as false.
            /// </summary>
            public bool Checked { get { return (bool)this["Checked"]; } set { this["Checked"] = value; } }
            public bool IsCheckedNull() { return IsNull("Checked"); }

            public bool Clustered { get { return (bool)this["Clustered"]; } set { this["Clustered"] = value; } }
            public bool IsClusteredNull() { return IsNull("Clustered"); }

            public bool ExcludeReplication { get { return (bool)this["ExcludeReplication"]; } set { this["ExcludeReplication"] = value; } }
            public bool IsExcludeReplicationNull() { return IsNull("ExcludeReplication"); }

            public int FillFactor { get { return (int)this["FillFactor"]; } set { this["FillFactor"] = value; } }
            public bool IsFillFactorNull() { return IsNull("FillFactor"); }

            /// <summary>
            /// KeyColumn and the Referenced... columns are plain strings; nothing here checks them
            /// against other tables.
            /// </summary>
            public string KeyColumn { get { return (string)this["KeyColumn"]; } set { this["KeyColumn"] = value; } }
            public bool IsKeyColumnNull() { return IsNull("KeyColumn"); }

            public string ReferencedColumn { get { return (string)this["ReferencedColumn"]; } set { this["ReferencedColumn"] = value; } }
            public bool IsReferencedColumnNull() { return IsNull("ReferencedColumn"); }

            public string ReferencedTableName { get { return (string)this["ReferencedTableName"]; } set { this["ReferencedTableName"] = value; } }
            public bool IsReferencedTableNameNull() { return IsNull("ReferencedTableName"); }

            public string ReferencedTableOwner { get { return (string)this["ReferencedTableOwner"]; } set { this["ReferencedTableOwner"] = value; } }
            public bool IsReferencedTableOwnerNull() { return IsNull("ReferencedTableOwner"); }

            public string ReferencedKey { get { return (string)this["ReferencedKey"]; } set { this["ReferencedKey"] = value; } }
            public bool IsReferencedKeyNull() { return IsNull("ReferencedKey"); }

            /// <summary>
            /// int-typed, as in schemaColumns.
            /// </summary>
            public int Order { get { return (int)this["Order"]; } set { this["Order"] = value; } }
            public bool IsOrderNull() { return IsNull("Order"); }

            /// <summary>
            /// The null test is IsIsUpdateCascadeNull under the naming pattern.
            /// </summary>
            public bool IsUpdateCascade { get { return (bool)this["IsUpdateCascade"]; } set { this["IsUpdateCascade"] = value; } }
            public bool IsIsUpdateCascadeNull() { return IsNull("IsUpdateCascade"); }

            /// <summary>
            /// The last of the 16 columns; its null test is IsIsDeleteCascadeNull.
            /// </summary>
            public bool IsDeleteCascade { get { return (bool)this["IsDeleteCascade"]; } set { this["IsDeleteCascade"] = value; } }
            public bool IsIsDeleteCascadeNull() { return IsNull("IsDeleteCascade"); }
        }
    }

    /// <summary>
    /// One table, no primary key.
    /// </summary>
    public class schemaTablesDataSet : DataSet
    {
        public schemaTablesDataSet()
        {
            DataSetName = "schemaTablesDataSet";
            Tables.Add(new schemaTablesDataTable());
        }

        /// <summary>
        /// Null if the "schemaTables" table is absent.
        /// </summary>
        public schemaTablesDataTable schemaTables { get { return (schemaTablesDataTable)Tables["schemaTables"]; } }

        public class schemaTablesDataTable : TypedDataTable<schemaTablesRow>
        {
            public schemaTablesDataTable() : base("schemaTables", b => new schemaTablesRow(b))
            {
                // Seven columns, with CreateDate typed DateTime. No key is set.
                AddColumns("Name", typeof(string), "Owner", typeof(string), "CreateDate", typeof(System.DateTime), "DataSpaceUsed", typeof(int), "Rows", typeof(int), "ID", typeof(int), "SQLScript", typeof(string));
            }

            public schemaTablesRow NewschemaTablesRow() { return (schemaTablesRow)NewRow(); }

            /// <summary>
            /// Here Rows is the table's DataRowCollection, not the Rows field that each row
            /// carries.
            /// </summary>
            public void AddschemaTablesRow(schemaTablesRow row) { Rows.Add(row); }
        }

        public class schemaTablesRow : DataRow
        {
            internal schemaTablesRow(DataRowBuilder builder) : base(builder) { }

            /// <summary>
            /// Names may repeat, since no key is set.
            /// </summary>
            public string Name { get { return (string)this["Name"]; } set { this["Name"] = value; } }
            public bool IsNameNull() { return IsNull("Name"); }

            public string Owner { get { return (string)this["Owner"]; } set { this["Owner"] = value; } }
            public bool IsOwnerNull() { return IsNull("Owner"); }

            /// <summary>
            /// Unboxes a DateTime. DBNull throws InvalidCastException, and there is no fallback
            /// such as DateTime.MinValue.
            /// </summary>
            public System.DateTime CreateDate { get { return (System.DateTime)this["CreateDate"]; } set { this["CreateDate"] = value; } }
            public bool IsCreateDateNull() { return IsNull("CreateDate"); }

            public int DataSpaceUsed { get { return (int)this["DataSpaceUsed"]; } set { this["DataSpaceUsed"] = value; } }
            public bool IsDataSpaceUsedNull() { return IsNull("DataSpaceUsed"); }

            /// <summary>
            /// A data field on the row, unrelated to the table's Rows collection.
            /// </summary>
            public int Rows { get { return (int)this["Rows"]; } set { this["Rows"] = value; } }
            public bool IsRowsNull() { return IsNull("Rows"); }

            /// <summary>
            /// An int column, not a key.
            /// </summary>
            public int ID { get { return (int)this["ID"]; } set { this["ID"] = value; } }
            public bool IsIDNull() { return IsNull("ID"); }

            public string SQLScript { get { return (string)this["SQLScript"]; } set { this["SQLScript"] = value; } }
            /// <summary>
            /// The last of the seven columns.
            /// </summary>
            public bool IsSQLScriptNull() { return IsNull("SQLScript"); }
        }
    }

    /// <summary>
    /// One table, no primary key.
    /// </summary>
    public class schemaDatabasesDataSet : DataSet
    {
        public schemaDatabasesDataSet()
        {
            DataSetName = "schemaDatabasesDataSet";
            Tables.Add(new schemaDatabasesDataTable());
        }

        /// <summary>
        /// Null if the "schemaDatabases" table is absent.
        /// </summary>
        public schemaDatabasesDataTable schemaDatabases { get { return (schemaDatabasesDataTable)Tables["schemaDatabases"]; } }

        public class schemaDatabasesDataTable : TypedDataTable<schemaDatabasesRow>
        {
            public schemaDatabasesDataTable() : base("schemaDatabases", b => new schemaDatabasesRow(b))
            {
                // Eight columns, including LastProcessedDate typed DateTime and SecondsAverage
                // typed double.
                AddColumns("DatabaseServer", typeof(string), "DatabaseName", typeof(string), "Version", typeof(string), "Collation", typeof(string), "DatabaseCurrent", typeof(bool), "LastProcessedDate", typeof(System.DateTime), "SecondsAverage", typeof(double), "TimesProcessed", typeof(int));
            }

            public schemaDatabasesRow NewschemaDatabasesRow() { return (schemaDatabasesRow)NewRow(); }

            /// <summary>
            /// Same Rows.Add rules as elsewhere.
            /// </summary>
            public void AddschemaDatabasesRow(schemaDatabasesRow row) { Rows.Add(row); }
        }

        public class schemaDatabasesRow : DataRow
        {
            internal schemaDatabasesRow(DataRowBuilder builder) : base(builder) { }

            public string DatabaseServer { get { return (string)this["DatabaseServer"]; } set { this["DatabaseServer"] = value; } }
            public bool IsDatabaseServerNull() { return IsNull("DatabaseServer"); }

            public string DatabaseName { get { return (string)this["DatabaseName"]; } set { this["DatabaseName"] = value; } }
            public bool IsDatabaseNameNull() { return IsNull("DatabaseName"); }

            public string Version { get { return (string)this["Version"]; } set { this["Version"] = value; } }
            public bool IsVersionNull() { return IsNull("Version"); }

            public string Collation { get { return (string)this["Collation"]; } set { this["Collation"] = value; } }
            public bool IsCollationNull() { return IsNull("Collation"); }

            /// <summary>
            /// A bool per row. Nothing here keeps it true on only one row.
            /// </summary>
            public bool DatabaseCurrent { get { return (bool)this["DatabaseCurrent"]; } set { this["DatabaseCurrent"] = value; } }
            public bool IsDatabaseCurrentNull() { return IsNull("DatabaseCurrent"); }

            /// <summary>
            /// A DateTime unbox; DBNull throws.
            /// </summary>
            public System.DateTime LastProcessedDate { get { return (System.DateTime)this["LastProcessedDate"]; } set { this["LastProcessedDate"] = value; } }
            public bool IsLastProcessedDateNull() { return IsNull("LastProcessedDate"); }

            /// <summary>
            /// The column type is double, so the stored value is a boxed double and the cast
            /// succeeds. A DBNull value throws.
            /// </summary>
            public double SecondsAverage { get { return (double)this["SecondsAverage"]; } set { this["SecondsAverage"] = value; } }
            public bool IsSecondsAverageNull() { return IsNull("SecondsAverage"); }

            /// <summary>
            /// An int unbox; DBNull throws.
            /// </summary>
            public int TimesProcessed { get { return (int)this["TimesProcessed"]; } set { this["TimesProcessed"] = value; } }
            public bool IsTimesProcessedNull() { return IsNull("TimesProcessed"); }
        }
    }

    /// <summary>
    /// One table, no primary key.
    /// </summary>
    public class tblOptionStandardColumnsDataSet : DataSet
    {
        public tblOptionStandardColumnsDataSet()
        {
            DataSetName = "tblOptionStandardColumnsDataSet";
            Tables.Add(new tblOptionStandardColumnsDataTable());
        }

        /// <summary>
        /// Null if the "tblOptionStandardColumns" table is absent.
        /// </summary>
        public tblOptionStandardColumnsDataTable tblOptionStandardColumns { get { return (tblOptionStandardColumnsDataTable)Tables["tblOptionStandardColumns"]; } }

        public class tblOptionStandardColumnsDataTable : TypedDataTable<tblOptionStandardColumnsRow>
        {
            public tblOptionStandardColumnsDataTable() : base("tblOptionStandardColumns", b => new tblOptionStandardColumnsRow(b))
            {
                // Eight columns. ColumnID is an ordinary int column, not a key.
                AddColumns("ColumnID", typeof(int), "ColumnName", typeof(string), "Datatype", typeof(string), "DefaultValue", typeof(string), "AllowNulls", typeof(bool), "Description", typeof(string), "WithCheck", typeof(bool), "DataLength", typeof(int));
            }

            public tblOptionStandardColumnsRow NewtblOptionStandardColumnsRow() { return (tblOptionStandardColumnsRow)NewRow(); }

            /// <summary>
            /// No key, so repeated ColumnID values are all kept.
            /// </summary>
            public void AddtblOptionStandardColumnsRow(tblOptionStandardColumnsRow row) { Rows.Add(row); }
        }

        public class tblOptionStandardColumnsRow : DataRow
        {
            internal tblOptionStandardColumnsRow(DataRowBuilder builder) : base(builder) { }

            /// <summary>
            /// An int unbox; DBNull throws.
            /// </summary>
            public int ColumnID { get { return (int)this["ColumnID"]; } set { this["ColumnID"] = value; } }
            public bool IsColumnIDNull() { return IsNull("ColumnID"); }

            public string ColumnName { get { return (string)this["ColumnName"]; } set { this["ColumnName"] = value; } }
            public bool IsColumnNameNull() { return IsNull("ColumnName"); }

            public string Datatype { get { return (string)this["Datatype"]; } set { this["Datatype"] = value; } }
            public bool IsDatatypeNull() { return IsNull("Datatype"); }

            public string DefaultValue { get { return (string)this["DefaultValue"]; } set { this["DefaultValue"] = value; } }
            public bool IsDefaultValueNull() { return IsNull("DefaultValue"); }

            /// <summary>
            /// Spelled AllowNulls without the underscore used by Allow_Nulls in schemaColumns.
            /// </summary>
            public bool AllowNulls { get { return (bool)this["AllowNulls"]; } set { this["AllowNulls"] = value; } }
            public bool IsAllowNullsNull() { return IsNull("AllowNulls"); }

            public string Description { get { return (string)this["Description"]; } set { this["Description"] = value; } }
            public bool IsDescriptionNull() { return IsNull("Description"); }

            /// <summary>
            /// A bool unbox; DBNull throws.
            /// </summary>
            public bool WithCheck { get { return (bool)this["WithCheck"]; } set { this["WithCheck"] = value; } }
            public bool IsWithCheckNull() { return IsNull("WithCheck"); }

            /// <summary>
            /// The last of the eight columns.
            /// </summary>
            public int DataLength { get { return (int)this["DataLength"]; } set { this["DataLength"] = value; } }
            public bool IsDataLengthNull() { return IsNull("DataLength"); }
        }
    }

    /// <summary>
    /// One table, no primary key.
    /// </summary>
    public class qryScriptRuleObjectNameHasSpaceDataSet : DataSet
    {
        public qryScriptRuleObjectNameHasSpaceDataSet()
        {
            DataSetName = "qryScriptRuleObjectNameHasSpaceDataSet";
            Tables.Add(new qryScriptRuleObjectNameHasSpaceDataTable());
        }

        /// <summary>
        /// Null if the table under this name is absent.
        /// </summary>
        public qryScriptRuleObjectNameHasSpaceDataTable qryScriptRuleObjectNameHasSpace { get { return (qryScriptRuleObjectNameHasSpaceDataTable)Tables["qryScriptRuleObjectNameHasSpace"]; } }

        public class qryScriptRuleObjectNameHasSpaceDataTable : TypedDataTable<qryScriptRuleObjectNameHasSpaceRow>
        {
            public qryScriptRuleObjectNameHasSpaceDataTable() : base("qryScriptRuleObjectNameHasSpace", b => new qryScriptRuleObjectNameHasSpaceRow(b))
            {
                // Four columns, all strings.
                AddColumns("Name", typeof(string), "ObjectType", typeof(string), "Summary", typeof(string), "TableName", typeof(string));
            }

            public qryScriptRuleObjectNameHasSpaceRow NewqryScriptRuleObjectNameHasSpaceRow() { return (qryScriptRuleObjectNameHasSpaceRow)NewRow(); }

            /// <summary>
            /// Same Rows.Add rules as elsewhere.
            /// </summary>
            public void AddqryScriptRuleObjectNameHasSpaceRow(qryScriptRuleObjectNameHasSpaceRow row) { Rows.Add(row); }
        }

        public class qryScriptRuleObjectNameHasSpaceRow : DataRow
        {
            internal qryScriptRuleObjectNameHasSpaceRow(DataRowBuilder builder) : base(builder) { }

            /// <summary>
            /// A DBNull Name throws InvalidCastException rather than returning null.
            /// </summary>
            public string Name { get { return (string)this["Name"]; } set { this["Name"] = value; } }
            public bool IsNameNull() { return IsNull("Name"); }

            public string ObjectType { get { return (string)this["ObjectType"]; } set { this["ObjectType"] = value; } }
            public bool IsObjectTypeNull() { return IsNull("ObjectType"); }

            /// <summary>
            /// String field; same DBNull rule.
            /// </summary>
            public string Summary { get { return (string)this["Summary"]; } set { this["Summary"] = value; } }
            public bool IsSummaryNull() { return IsNull("Summary"); }

            /// <summary>
            /// TableName here is a data column on the row. It is not the DataTable's own TableName,
            /// which is "qryScriptRuleObjectNameHasSpace".
            /// </summary>
            public string TableName { get { return (string)this["TableName"]; } set { this["TableName"] = value; } }
            public bool IsTableNameNull() { return IsNull("TableName"); }
        }
    }
}
