/*
 * Gives access to the gp_schemaViews_SelectAll service either as one shared object through
 * Instance or as a new object bound to a chosen DatabaseConnection.
 */
using RAD.AppFramework;
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.DataAccess;
using CYVETO.SQLAuditor.RAD.BusinessService.Base;

namespace CYVETO.SQLAuditor.RAD.BusinessService
{
    /// <summary>
    /// Service Layer for gp_schemaViews_SelectAll
    /// </summary>
    public partial class gp_schemaViews_SelectAllService : gp_schemaViews_SelectAllServiceBase
    {
        public gp_schemaViews_SelectAllService() { }

        public gp_schemaViews_SelectAllService(DatabaseConnection connection) : base(connection) { }

        /// <summary>
        /// The runtime runs this once per application domain before the type is first used, so
        /// m_Instance is set before Instance can be read.
        /// </summary>
        static gp_schemaViews_SelectAllService()
        {
            m_Instance = new gp_schemaViews_SelectAllService();
        }

        public static gp_schemaViews_SelectAllService Instance
        {
            get
            {
                return m_Instance;
            }
        }
    }
}
