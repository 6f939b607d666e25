/*
 * Declares a handler signature carrying ADO.NET row-updating event data.
 */
namespace CYVETO.SQLAuditor.RAD.DataAccess.Adapters 
{
       
    public delegate void RowUpdatingEventHandler(object sender, System.Data.Common.RowUpdatingEventArgs e);
}
