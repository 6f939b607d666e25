/*
 * Gives access to the qryValidateIndexName service either as one shared object through Instance or
 * as a new object bound to a chosen DatabaseConnection.
 */
using RAD.AppFramework;
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.DataAccess;
using CYVETO.SQLAuditor.RAD.BusinessService.Base;

namespace CYVETO.SQLAuditor.RAD.BusinessService
{
    /// <summary>
    /// Service Layer for qryValidateIndexName
    /// </summary>
    public partial class qryValidateIndexNameService : qryValidateIndexNameServiceBase
    {
        public qryValidateIndexNameService() { }

        public qryValidateIndexNameService(DatabaseConnection connection) : base(connection) { }

        /// <summary>
        /// Runs once, before the type is first used, so Instance always returns this same object,
        /// built with the parameterless constructor.
        /// </summary>
        static qryValidateIndexNameService()
        {
            m_Instance = new qryValidateIndexNameService();
        }

        public static qryValidateIndexNameService Instance
        {
            get
            {
                return m_Instance;
            }
        }
    }
}
