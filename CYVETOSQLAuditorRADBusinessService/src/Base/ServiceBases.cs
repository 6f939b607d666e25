/*
 * The generated bases of the business services. A service keeps the DatabaseConnection it was
 * given, or builds one from CommonFactory.ConnectionString at each call; GetAll fills the typed
 * DataSet's table with every row of the store table or saved query of the same name.
 */
using System.Data;
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.Common;
using CYVETO.SQLAuditor.RAD.Data;

namespace CYVETO.SQLAuditor.RAD.BusinessService.Base
{
    /// <summary>
    /// Base of every service below: it holds an optional connection and gives subclasses one way to
    /// reach the store. The per-table classes only add constructors and, where present, query
    /// methods.
    /// </summary>
    public abstract class ServiceBase
    {
        /// <summary>
        /// Written only by the connection constructor and readonly after that. When it is left
        /// null, every read of Connection falls back to a newly built connection.
        /// </summary>
        private readonly DatabaseConnection m_connection;

        /// <summary>
        /// Leaves the field null, so each later query reads CommonFactory.ConnectionString at the
        /// moment it runs. That property must be set before the first query, not before
        /// construction.
        /// </summary>
        protected ServiceBase() { }

        /// <summary>
        /// Passing null here behaves exactly like the parameterless constructor, because Connection
        /// tests the field with ??.
        /// </summary>
        protected ServiceBase(DatabaseConnection connection)
        {
            m_connection = connection;
        }

        /// <summary>
        /// Example: a service built with connection c returns c on every read, so all its calls
        /// share one object. A service built without one returns a different DatabaseConnection on
        /// each read, so two reads never share an instance.
        /// </summary>
        protected DatabaseConnection Connection
        {
            get { return m_connection ?? new DatabaseConnection(CommonFactory.ConnectionString); }
        }

        /// <summary>Adds every row of the store object named like the table; returns the count.</summary>
        protected int FillAll(DataTable table)
        {
            // The DataTable's own TableName is used as the command text with
            // CommandType.StoredProcedure, so renaming a table changes which store object runs.
            // For example, tblRuleCategoryDataSet's table runs "tblRuleCategory". A null table
            // throws NullReferenceException here, before Fill is reached.
            return Connection.Fill(table, table.TableName, CommandType.StoredProcedure);
        }
    }

    /// <summary>
    /// Gives only constructors and a static slot; it has no GetAll or other query method of its
    /// own.
    /// </summary>
    public class gp_schemaKeys_SelectAllServiceBase : ServiceBase
    {
        /// <summary>
        /// Static, so one value is shared by every instance of this class and its subclasses. It
        /// starts null, and nothing in this class assigns it.
        /// </summary>
        protected static gp_schemaKeys_SelectAllService m_Instance;

        public gp_schemaKeys_SelectAllServiceBase() { }
        public gp_schemaKeys_SelectAllServiceBase(DatabaseConnection connection) : base(connection) { }
    }

    public class gp_schemaViews_SelectAllServiceBase : ServiceBase
    {
        /// <summary>
        /// Static and shared like the slot above; it starts null.
        /// </summary>
        protected static gp_schemaViews_SelectAllService m_Instance;

        public gp_schemaViews_SelectAllServiceBase() { }
        public gp_schemaViews_SelectAllServiceBase(DatabaseConnection connection) : base(connection) { }
    }

    public class gp_tblOptionStandardDescriptions_SelectAllServiceBase : ServiceBase
    {
        /// <summary>
        /// Static and shared; it starts null.
        /// </summary>
        protected static gp_tblOptionStandardDescriptions_SelectAllService m_Instance;

        public gp_tblOptionStandardDescriptions_SelectAllServiceBase() { }
        public gp_tblOptionStandardDescriptions_SelectAllServiceBase(DatabaseConnection connection) : base(connection) { }
    }

    public class qryValidateIndexNameServiceBase : ServiceBase
    {
        /// <summary>
        /// Static and shared; it starts null.
        /// </summary>
        protected static qryValidateIndexNameService m_Instance;

        public qryValidateIndexNameServiceBase() { }
        public qryValidateIndexNameServiceBase(DatabaseConnection connection) : base(connection) { }
    }

    public class tblReportServiceBase : ServiceBase
    {
        public tblReportServiceBase() { }
        public tblReportServiceBase(DatabaseConnection connection) : base(connection) { }

        /// <summary>
        /// Runs the store object named "tblReport", the name given in tblReportDataTable's
        /// constructor, and returns what Fill returns.
        /// </summary>
        public int GetAll(tblReportDataSet dataSet)
        {
            return FillAll(dataSet.tblReport);
        }

        /// <summary>Adds the rows of one rule only; returns the count.</summary>
        public int GetByRuleID(tblReportDataSet dataSet, string ruleID)
        {
            // ruleID is handed to Fill as a separate argument for the positional ? marker rather
            // than being joined into the text. The rows land in the same tblReport table that
            // GetAll fills, and that table has no primary key.
            return Connection.Fill(dataSet.tblReport, "SELECT * FROM [tblReport] WHERE [RuleID] = ?", CommandType.Text, ruleID);
        }
    }

    public class tblRuleCategoryServiceBase : ServiceBase
    {
        public tblRuleCategoryServiceBase() { }
        public tblRuleCategoryServiceBase(DatabaseConnection connection) : base(connection) { }

        public int GetAll(tblRuleCategoryDataSet dataSet)
        {
            // This is the only table filled here whose DataTable has a primary key (CategoryID),
            // so afterwards its rows can be looked up with FindByCategoryID.
            return FillAll(dataSet.tblRuleCategory);
        }
    }

    public class schemaColumnsServiceBase : ServiceBase
    {
        public schemaColumnsServiceBase() { }
        public schemaColumnsServiceBase(DatabaseConnection connection) : base(connection) { }

        public int GetAll(schemaColumnsDataSet dataSet)
        {
            // Runs "schemaColumns" into the 26-column schemaColumns table.
            return FillAll(dataSet.schemaColumns);
        }
    }

    public class schemaTablesServiceBase : ServiceBase
    {
        public schemaTablesServiceBase() { }
        public schemaTablesServiceBase(DatabaseConnection connection) : base(connection) { }

        public int GetAll(schemaTablesDataSet dataSet)
        {
            // Runs "schemaTables" into the seven-column schemaTables table.
            return FillAll(dataSet.schemaTables);
        }
    }

    public class schemaIndexesServiceBase : ServiceBase
    {
        public schemaIndexesServiceBase() { }
        public schemaIndexesServiceBase(DatabaseConnection connection) : base(connection) { }

        public int GetAll(schemaIndexesDataSet dataSet)
        {
            // Runs "schemaIndexes" into the table of the same name.
            return FillAll(dataSet.schemaIndexes);
        }
    }

    public class schemaKeysServiceBase : ServiceBase
    {
        public schemaKeysServiceBase() { }
        public schemaKeysServiceBase(DatabaseConnection connection) : base(connection) { }

        public int GetAll(schemaKeysDataSet dataSet)
        {
            // Runs "schemaKeys"; the table's ID column is not a key, so equal IDs are not
            // rejected.
            return FillAll(dataSet.schemaKeys);
        }
    }

    public class schemaDatabasesServiceBase : ServiceBase
    {
        public schemaDatabasesServiceBase() { }
        public schemaDatabasesServiceBase(DatabaseConnection connection) : base(connection) { }

        public int GetAll(schemaDatabasesDataSet dataSet)
        {
            // Runs "schemaDatabases" into the table of the same name.
            return FillAll(dataSet.schemaDatabases);
        }
    }

    public class qryScriptRuleObjectNameHasSpaceServiceBase : ServiceBase
    {
        public qryScriptRuleObjectNameHasSpaceServiceBase() { }
        public qryScriptRuleObjectNameHasSpaceServiceBase(DatabaseConnection connection) : base(connection) { }

        public int GetAll(qryScriptRuleObjectNameHasSpaceDataSet dataSet)
        {
            // Runs "qryScriptRuleObjectNameHasSpace" into a table with the four columns Name,
            // ObjectType, Summary and TableName.
            return FillAll(dataSet.qryScriptRuleObjectNameHasSpace);
        }
    }

    public class tblOptionStandardColumnsServiceBase : ServiceBase
    {
        public tblOptionStandardColumnsServiceBase() { }
        public tblOptionStandardColumnsServiceBase(DatabaseConnection connection) : base(connection) { }

        public int GetAll(tblOptionStandardColumnsDataSet dataSet)
        {
            // Runs "tblOptionStandardColumns" into the table of the same name.
            return FillAll(dataSet.tblOptionStandardColumns);
        }
    }
}
