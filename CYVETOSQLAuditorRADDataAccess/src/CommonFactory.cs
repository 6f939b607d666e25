/*
 * Settings shared by the generated data layer.
 */
namespace CYVETO.SQLAuditor.RAD.Common
{
    public static class CommonFactory
    {
        /// <summary>The connection string of the local data store.</summary>
        public static string ConnectionString { get; set; }
    }
}

namespace CYVETO.SQLAuditor.RAD.Common.Entities
{
}
