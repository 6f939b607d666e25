/*
 * The generated bases of the data adapters: each keeps the DatabaseConnection it was given, or
 * builds one from CommonFactory.ConnectionString when it is used.
 */
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.Common;

namespace CYVETO.SQLAuditor.RAD.DataAccess.Adapters.Base
{
    /// <summary>
    /// Holds the optional connection for the adapter classes below, which add nothing but
    /// constructors.
    /// </summary>
    public abstract class DataAdapterBase
    {
        /// <summary>
        /// Readonly and set only by the connection constructor, so an adapter cannot be switched to
        /// another connection later.
        /// </summary>
        private readonly DatabaseConnection m_connection;

        /// <summary>
        /// Leaves the field null, so Connection builds a connection each time it is read.
        /// </summary>
        protected DataAdapterBase() { }

        /// <summary>
        /// A null argument has the same effect as the parameterless constructor.
        /// </summary>
        protected DataAdapterBase(DatabaseConnection connection)
        {
            m_connection = connection;
        }

        protected DatabaseConnection Connection
        {
            // Example: an adapter made with connection c yields c on every read. One made without
            // a connection yields two distinct objects on two reads, each built from the
            // connection string current at that read.
            get { return m_connection ?? new DatabaseConnection(CommonFactory.ConnectionString); }
        }
    }

    /// <summary>
    /// Like the other adapter bases here, it only forwards its constructors.
    /// </summary>
    public class gp_schemaDefaults_SelectAllDataAdapterBase : DataAdapterBase
    {
        public gp_schemaDefaults_SelectAllDataAdapterBase() { }
        public gp_schemaDefaults_SelectAllDataAdapterBase(DatabaseConnection connection) : base(connection) { }
    }

    public class gp_schemaUserDataTypes_SelectAllDataAdapterBase : DataAdapterBase
    {
        public gp_schemaUserDataTypes_SelectAllDataAdapterBase() { }
        public gp_schemaUserDataTypes_SelectAllDataAdapterBase(DatabaseConnection connection) : base(connection) { }
    }

    public class gp_tblOptionsDataType_SelectAllDataAdapterBase : DataAdapterBase
    {
        public gp_tblOptionsDataType_SelectAllDataAdapterBase() { }
        public gp_tblOptionsDataType_SelectAllDataAdapterBase(DatabaseConnection connection) : base(connection) { }
    }

    public class qryReportSummaryDataAdapterBase : DataAdapterBase
    {
        public qryReportSummaryDataAdapterBase() { }
        public qryReportSummaryDataAdapterBase(DatabaseConnection connection) : base(connection) { }
    }

    public class qrySchemaIndexColumnListDataAdapterBase : DataAdapterBase
    {
        public qrySchemaIndexColumnListDataAdapterBase() { }
        public qrySchemaIndexColumnListDataAdapterBase(DatabaseConnection connection) : base(connection) { }
    }

    public class qryScriptRuleDataHasEmptyStringInsteadOfNullDataAdapterBase : DataAdapterBase
    {
        public qryScriptRuleDataHasEmptyStringInsteadOfNullDataAdapterBase() { }
        public qryScriptRuleDataHasEmptyStringInsteadOfNullDataAdapterBase(DatabaseConnection connection) : base(connection) { }
    }

    /// <summary>
    /// Only forwards its constructors; which connection it uses is settled by
    /// DataAdapterBase.Connection.
    /// </summary>
    public class schemaExtendedPropertiesDataAdapterBase : DataAdapterBase
    {
        public schemaExtendedPropertiesDataAdapterBase() { }
        public schemaExtendedPropertiesDataAdapterBase(DatabaseConnection connection) : base(connection) { }
    }
}
