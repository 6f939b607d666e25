// Select statement generated on: 27-Jan-07 3:07:58 PM
// Template to Generate CLASS FILE: Adapter.cs.tpl
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.DataAccess.Adapters.Base;
using CYVETO.SQLAuditor.RAD.Common.Entities;

namespace CYVETO.SQLAuditor.RAD.DataAccess.Adapters
{
	/// <summary>
	/// This class provides all the data access methods you will need to work with the
	/// 'schemaExtendedProperties' table in your database. It inherits from the base class 
	/// that is generated from your IDE template which implements a custom set of functions.
	/// For consistency it is recommended that all functions that you add to a table
	/// adapter remain in this derived class. This is because the base functions may attempt
	/// to regenerate any changes that you make in the base class. If you are using a CMS template then the 
	/// number of reasons for modifying the base class is greatly reduced. As such code changes will only be 
	/// needed if you're creating custom templates or if you modify the core framework code. 
	/// Any calls in your application that reference this class should reference the singleton instance 
	/// Instance that is defined below.
	/// </summary>
	public class schemaExtendedPropertiesDataAdapter : schemaExtendedPropertiesDataAdapterBase
	{

 
		/// <summary>
		/// Here for compatibility with DataAccessClassLab. A singleton instance should be used instead.
		/// </summary>
		/// <param name="dbconnection"></param>
		public schemaExtendedPropertiesDataAdapter(DatabaseConnection dbconnection) : base(dbconnection) { }

 
		// <summary>
		// Constructor that loads a connection string from the config file for each call.
		// </summary>
		public schemaExtendedPropertiesDataAdapter() : base() {}


		/// <summary>
		/// Holds the single shared adapter. The static constructor assigns it once, using the
		/// parameterless constructor, so it uses the configured connection rather than one passed
		/// in. Nothing here reassigns it. Adapters built with an explicit DatabaseConnection are
		/// separate objects and are never stored here.
		/// </summary>
		private static schemaExtendedPropertiesDataAdapter m_Instance;

		// <summary>
		// Static constructor.
		// </summary>
		static schemaExtendedPropertiesDataAdapter()
		{
			// Create the singleton instance
			m_Instance = new schemaExtendedPropertiesDataAdapter();
		}

		// <summary>
		// Property for accessing the singleton instance when performing db access. 
		// Using the singleton instance automatically ensures that a connection 
		// pool is used, even in the object is not destroyed properly for some reason.
		// </summary>
		public static schemaExtendedPropertiesDataAdapter Instance
		{
			// This is a read-only accessor with no setter, so callers cannot swap the shared
			// adapter. The runtime runs the static constructor before this first executes, so the
			// field is already set. If that constructor threw, every later use of the type fails
			// with a TypeInitializationException.
			get
			{
				// Returns the same reference on every call, so all code going through Instance
				// works with one adapter object.
				return m_Instance;
			}
		}
 
		 
		 
	}
}
