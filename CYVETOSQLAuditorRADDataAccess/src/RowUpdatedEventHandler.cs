/*
 * Declares a handler signature carrying ADO.NET row-updated event data.
 */
namespace CYVETO.SQLAuditor.RAD.DataAccess.Adapters 
{
       
    public delegate void RowUpdatedEventHandler(object sender, System.Data.Common.RowUpdatedEventArgs e);
}
