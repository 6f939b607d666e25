// Select statement generated on: 3/16/2007 3:07:27 PM
// Template to Generate CLASS FILE: Adapter.cs.tpl
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.DataAccess.Adapters.Base;
using CYVETO.SQLAuditor.RAD.Common.Entities;

namespace CYVETO.SQLAuditor.RAD.DataAccess.Adapters
{
	/// <summary>
	/// This class provides all the data access methods you will need to work with the
	/// 'qrySchemaIndexColumnList' table in your database. It inherits from the base class 
	/// that is generated from your IDE template which implements a custom set of functions.
	/// For consistency it is recommended that all functions that you add to a table
	/// adapter remain in this derived class. This is because the base functions may attempt
	/// to regenerate any changes that you make in the base class. If you are using a CMS template then the 
	/// number of reasons for modifying the base class is greatly reduced. As such code changes will only be 
	/// needed if you're creating custom templates or if you modify the core framework code. 
	/// Any calls in your application that reference this class should reference the singleton instance 
	/// Instance that is defined below.
	/// </summary>
	public class qrySchemaIndexColumnListDataAdapter : qrySchemaIndexColumnListDataAdapterBase
	{

 
		/// <summary>
		/// Here for compatibility with DataAccessClassLab. A singleton instance should be used instead.
		/// </summary>
		/// <param name="dbconnection"></param>
		public qrySchemaIndexColumnListDataAdapter(DatabaseConnection dbconnection) : base(dbconnection) { }

 
		// <summary>
		// Constructor that loads a connection string from the config file for each call.
		// </summary>
		public qrySchemaIndexColumnListDataAdapter() : base() {}


		/// <summary>
		/// Shared adapter for this query, set exactly once when the class is initialised. It is
		/// built with the parameterless constructor, not with a passed DatabaseConnection.
		/// Instances made through the other constructor are never written into this field, so they
		/// do not affect what Instance returns.
		/// </summary>
		private static qrySchemaIndexColumnListDataAdapter m_Instance;

		// <summary>
		// Static constructor.
		// </summary>
		static qrySchemaIndexColumnListDataAdapter()
		{
			// Create the singleton instance
			m_Instance = new qrySchemaIndexColumnListDataAdapter();
		}

		// <summary>
		// Property for accessing the singleton instance when performing db access. 
		// Using the singleton instance automatically ensures that a connection 
		// pool is used, even in the object is not destroyed properly for some reason.
		// </summary>
		public static qrySchemaIndexColumnListDataAdapter Instance
		{
			// The property has no setter, so the shared adapter stays fixed for the life of the
			// application domain. The static constructor has already run by the time this getter
			// executes. If it failed, the type is unusable and each access throws
			// TypeInitializationException.
			get
			{
				// Hands back the same object each time, so all callers of Instance share one
				// adapter.
				return m_Instance;
			}
		}
 
		 
		 
	}
}
