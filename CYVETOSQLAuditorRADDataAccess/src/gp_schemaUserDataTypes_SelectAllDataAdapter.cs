// Select statement generated on: 11/22/2007 11:43:15 AM
// Template to Generate CLASS FILE: Adapter.cs.tpl
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.DataAccess.Adapters.Base;
using CYVETO.SQLAuditor.RAD.Common.Entities;

namespace CYVETO.SQLAuditor.RAD.DataAccess.Adapters
{
	/// <summary>
	/// This class provides all the data access methods you will need to work with the
	/// 'gp_schemaUserDataTypes_SelectAll' table in your database. It inherits from the base class 
	/// that is generated from your IDE template which implements a custom set of functions.
	/// For consistency it is recommended that all functions that you add to a table
	/// adapter remain in this derived class. This is because the base functions may attempt
	/// to regenerate any changes that you make in the base class. If you are using a CMS template then the 
	/// number of reasons for modifying the base class is greatly reduced. As such code changes will only be 
	/// needed if you're creating custom templates or if you modify the core framework code. 
	/// Any calls in your application that reference this class should reference the singleton instance 
	/// Instance that is defined below.
	/// </summary>
	public class gp_schemaUserDataTypes_SelectAllDataAdapter : gp_schemaUserDataTypes_SelectAllDataAdapterBase
	{

 
		/// <summary>
		/// Here for compatibility with DataAccessClassLab. A singleton instance should be used instead.
		/// </summary>
		/// <param name="dbconnection"></param>
		public gp_schemaUserDataTypes_SelectAllDataAdapter(DatabaseConnection dbconnection) : base(dbconnection) { }

 
		// <summary>
		// Constructor that loads a connection string from the config file for each call.
		// </summary>
		public gp_schemaUserDataTypes_SelectAllDataAdapter() : base() {}


		/// <summary>
		/// Holds the single adapter used through Instance. It is assigned once, in the static
		/// constructor, from the parameterless constructor, so it takes its connection from
		/// configuration rather than an argument. Separately constructed adapters that receive
		/// their own DatabaseConnection are never kept in this field.
		/// </summary>
		private static gp_schemaUserDataTypes_SelectAllDataAdapter m_Instance;

		// <summary>
		// Static constructor.
		// </summary>
		static gp_schemaUserDataTypes_SelectAllDataAdapter()
		{
			// Create the singleton instance
			m_Instance = new gp_schemaUserDataTypes_SelectAllDataAdapter();
		}

		// <summary>
		// Property for accessing the singleton instance when performing db access. 
		// Using the singleton instance automatically ensures that a connection 
		// pool is used, even in the object is not destroyed properly for some reason.
		// </summary>
		public static gp_schemaUserDataTypes_SelectAllDataAdapter Instance
		{
			// The property is read-only, with no setter, so the shared adapter is fixed once
			// created. The runtime runs the static constructor before the first read, so the field
			// is already assigned. If that initialisation threw, each later use of the class fails
			// with TypeInitializationException.
			get
			{
				// Every call returns the identical object, so all code using Instance shares one
				// adapter.
				return m_Instance;
			}
		}
 
		 
		 
	}
}
