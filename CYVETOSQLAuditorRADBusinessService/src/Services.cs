/*
 * The business services that the Business part calls, each over its generated base.
 */
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.BusinessService.Base;

namespace CYVETO.SQLAuditor.RAD.BusinessService
{
    public partial class tblReportService : tblReportServiceBase
    {
        /// <summary>
        /// Leaves the connection unset, so GetAll and GetByRuleID each build their own connection
        /// from CommonFactory.ConnectionString when called.
        /// </summary>
        public tblReportService() { }

        /// <summary>
        /// Every GetAll and GetByRuleID call on this instance goes through the given connection.
        /// </summary>
        public tblReportService(DatabaseConnection connection) : base(connection) { }
    }

    public partial class tblRuleCategoryService : tblRuleCategoryServiceBase
    {
        /// <summary>
        /// The connection string is read when GetAll runs, not here.
        /// </summary>
        public tblRuleCategoryService() { }

        /// <summary>
        /// Pins GetAll to the given connection.
        /// </summary>
        public tblRuleCategoryService(DatabaseConnection connection) : base(connection) { }
    }

    public partial class schemaColumnsService : schemaColumnsServiceBase
    {
        /// <summary>
        /// GetAll falls back to a fresh connection for each call.
        /// </summary>
        public schemaColumnsService() { }

        public schemaColumnsService(DatabaseConnection connection) : base(connection) { }
    }

    public partial class schemaTablesService : schemaTablesServiceBase
    {
        /// <summary>
        /// Same per-call fallback as the other parameterless constructors.
        /// </summary>
        public schemaTablesService() { }

        public schemaTablesService(DatabaseConnection connection) : base(connection) { }
    }

    public partial class schemaIndexesService : schemaIndexesServiceBase
    {
        /// <summary>
        /// Connection is built per call from CommonFactory.ConnectionString.
        /// </summary>
        public schemaIndexesService() { }

        public schemaIndexesService(DatabaseConnection connection) : base(connection) { }
    }

    public partial class schemaKeysService : schemaKeysServiceBase
    {
        /// <summary>
        /// No connection is stored; each call builds its own.
        /// </summary>
        public schemaKeysService() { }

        public schemaKeysService(DatabaseConnection connection) : base(connection) { }
    }

    public partial class schemaDatabasesService : schemaDatabasesServiceBase
    {
        /// <summary>
        /// GetAll builds its own connection per call.
        /// </summary>
        public schemaDatabasesService() { }

        public schemaDatabasesService(DatabaseConnection connection) : base(connection) { }
    }

    public partial class qryScriptRuleObjectNameHasSpaceService : qryScriptRuleObjectNameHasSpaceServiceBase
    {
        /// <summary>
        /// Each GetAll builds its own connection.
        /// </summary>
        public qryScriptRuleObjectNameHasSpaceService() { }

        public qryScriptRuleObjectNameHasSpaceService(DatabaseConnection connection) : base(connection) { }
    }

    public partial class tblOptionStandardColumnsService : tblOptionStandardColumnsServiceBase
    {
        /// <summary>
        /// Each GetAll builds its own connection from the shared string.
        /// </summary>
        public tblOptionStandardColumnsService() { }

        public tblOptionStandardColumnsService(DatabaseConnection connection) : base(connection) { }
    }
}
