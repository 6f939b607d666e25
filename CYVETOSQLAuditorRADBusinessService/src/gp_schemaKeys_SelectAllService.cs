/*
 * Gives access to the gp_schemaKeys_SelectAll service either as one shared object through Instance
 * or as a new object bound to a chosen DatabaseConnection.
 */
using RAD.AppFramework;
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.DataAccess;
using CYVETO.SQLAuditor.RAD.BusinessService.Base;

namespace CYVETO.SQLAuditor.RAD.BusinessService
{
    /// <summary>
    /// Service Layer for gp_schemaKeys_SelectAll
    /// </summary>
    public partial class gp_schemaKeys_SelectAllService : gp_schemaKeys_SelectAllServiceBase
    {
        public gp_schemaKeys_SelectAllService() { }

        public gp_schemaKeys_SelectAllService(DatabaseConnection connection) : base(connection) { }

        static gp_schemaKeys_SelectAllService()
        {
            m_Instance = new gp_schemaKeys_SelectAllService();
        }

        /// <summary>
        /// Returns the single object made by the static constructor, so every caller shares it
        /// instead of getting a new one per call.
        /// </summary>
        public static gp_schemaKeys_SelectAllService Instance
        {
            get
            {
                return m_Instance;
            }
        }
    }
}
