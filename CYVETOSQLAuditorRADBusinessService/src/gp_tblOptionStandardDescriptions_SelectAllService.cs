/*
 * Gives access to the gp_tblOptionStandardDescriptions_SelectAll service either as one shared
 * object through Instance or as a separate object bound to a chosen DatabaseConnection.
 */
using RAD.AppFramework;
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.DataAccess;
using CYVETO.SQLAuditor.RAD.BusinessService.Base;

namespace CYVETO.SQLAuditor.RAD.BusinessService
{
    /// <summary>
    /// Service Layer for gp_tblOptionStandardDescriptions_SelectAll
    /// </summary>
    public partial class gp_tblOptionStandardDescriptions_SelectAllService : gp_tblOptionStandardDescriptions_SelectAllServiceBase
    {
        public gp_tblOptionStandardDescriptions_SelectAllService() { }

        /// <summary>
        /// Hands the connection to the base constructor, for callers that need this service to work
        /// against a specific connection.
        /// </summary>
        public gp_tblOptionStandardDescriptions_SelectAllService(DatabaseConnection connection) : base(connection) { }

        static gp_tblOptionStandardDescriptions_SelectAllService()
        {
            m_Instance = new gp_tblOptionStandardDescriptions_SelectAllService();
        }

        /// <summary>
        /// Every caller receives the same object, which the static constructor created before the
        /// first access.
        /// </summary>
        public static gp_tblOptionStandardDescriptions_SelectAllService Instance
        {
            get
            {
                return m_Instance;
            }
        }
    }
}
