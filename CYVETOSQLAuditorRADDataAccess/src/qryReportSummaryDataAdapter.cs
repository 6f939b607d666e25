// Select statement generated on: 27-Feb-07 8:44:43 AM
// Template to Generate CLASS FILE: Adapter.cs.tpl
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.DataAccess.Adapters.Base;
using CYVETO.SQLAuditor.RAD.Common.Entities;

namespace CYVETO.SQLAuditor.RAD.DataAccess.Adapters
{
	/// <summary>
	/// This class provides all the data access methods you will need to work with the
	/// 'qryReportSummary' table in your database. It inherits from the base class 
	/// that is generated from your IDE template which implements a custom set of functions.
	/// For consistency it is recommended that all functions that you add to a table
	/// adapter remain in this derived class. This is because the base functions may attempt
	/// to regenerate any changes that you make in the base class. If you are using a CMS template then the 
	/// number of reasons for modifying the base class is greatly reduced. As such code changes will only be 
	/// needed if you're creating custom templates or if you modify the core framework code. 
	/// Any calls in your application that reference this class should reference the singleton instance 
	/// Instance that is defined below.
	/// </summary>
	public class qryReportSummaryDataAdapter : qryReportSummaryDataAdapterBase
	{

 
		/// <summary>
		/// Here for compatibility with DataAccessClassLab. A singleton instance should be used instead.
		/// </summary>
		/// <param name="dbconnection"></param>
		public qryReportSummaryDataAdapter(DatabaseConnection dbconnection) : base(dbconnection) { }

 
		// <summary>
		// Constructor that loads a connection string from the config file for each call.
		// </summary>
		public qryReportSummaryDataAdapter() : base() {}


		/// <summary>
		/// Single shared adapter, created once through the parameterless constructor when the
		/// runtime initialises this type. The field is private and never reassigned in this class,
		/// so Instance always returns this object. Adapters made with an explicit
		/// DatabaseConnection live on their own and are not cached here.
		/// </summary>
		private static qryReportSummaryDataAdapter m_Instance;

		// <summary>
		// Static constructor.
		// </summary>
		static qryReportSummaryDataAdapter()
		{
			// Create the singleton instance
			m_Instance = new qryReportSummaryDataAdapter();
		}

		// <summary>
		// Property for accessing the singleton instance when performing db access. 
		// Using the singleton instance automatically ensures that a connection 
		// pool is used, even in the object is not destroyed properly for some reason.
		// </summary>
		public static qryReportSummaryDataAdapter Instance
		{
			// The getter is read-only, so callers cannot assign a different shared adapter. The
			// runtime guarantees that the static constructor finishes first, so the value is
			// already present. An exception in that constructor makes every later use of the type
			// throw TypeInitializationException.
			get
			{
				// Returns the one instance built at type initialisation, the same object on every
				// call.
				return m_Instance;
			}
		}
 
		 
		 
	}
}
