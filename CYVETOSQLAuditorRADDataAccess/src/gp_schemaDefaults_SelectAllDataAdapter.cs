// Select statement generated on: 11/22/2007 11:43:32 AM
// Template to Generate CLASS FILE: Adapter.cs.tpl
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.DataAccess.Adapters.Base;
using CYVETO.SQLAuditor.RAD.Common.Entities;

namespace CYVETO.SQLAuditor.RAD.DataAccess.Adapters
{
	/// <summary>
	/// This class provides all the data access methods you will need to work with the
	/// 'gp_schemaDefaults_SelectAll' table in your database. It inherits from the base class 
	/// that is generated from your IDE template which implements a custom set of functions.
	/// For consistency it is recommended that all functions that you add to a table
	/// adapter remain in this derived class. This is because the base functions may attempt
	/// to regenerate any changes that you make in the base class. If you are using a CMS template then the 
	/// number of reasons for modifying the base class is greatly reduced. As such code changes will only be 
	/// needed if you're creating custom templates or if you modify the core framework code. 
	/// Any calls in your application that reference this class should reference the singleton instance 
	/// Instance that is defined below.
	/// </summary>
	public class gp_schemaDefaults_SelectAllDataAdapter : gp_schemaDefaults_SelectAllDataAdapterBase
	{

 
		/// <summary>
		/// Here for compatibility with DataAccessClassLab. A singleton instance should be used instead.
		/// </summary>
		/// <param name="dbconnection"></param>
		public gp_schemaDefaults_SelectAllDataAdapter(DatabaseConnection dbconnection) : base(dbconnection) { }

 
		// <summary>
		// Constructor that loads a connection string from the config file for each call.
		// </summary>
		public gp_schemaDefaults_SelectAllDataAdapter() : base() {}


		/// <summary>
		/// The shared adapter for this stored procedure, built one time by the static constructor
		/// via the parameterless constructor. Because nothing here writes to it again, Instance
		/// always returns this object. An adapter made with an explicit DatabaseConnection is
		/// independent and is never placed in this field.
		/// </summary>
		private static gp_schemaDefaults_SelectAllDataAdapter m_Instance;

		// <summary>
		// Static constructor.
		// </summary>
		static gp_schemaDefaults_SelectAllDataAdapter()
		{
			// Create the singleton instance
			m_Instance = new gp_schemaDefaults_SelectAllDataAdapter();
		}

		// <summary>
		// Property for accessing the singleton instance when performing db access. 
		// Using the singleton instance automatically ensures that a connection 
		// pool is used, even in the object is not destroyed properly for some reason.
		// </summary>
		public static gp_schemaDefaults_SelectAllDataAdapter Instance
		{
			// Only a getter is exposed, so the shared adapter cannot be replaced. Static
			// initialisation has finished before this runs, so the field is set. A failure in that
			// step causes every access to the type to throw TypeInitializationException.
			get
			{
				// Returns the single object created at type initialisation, the same reference on
				// each call.
				return m_Instance;
			}
		}
 
		 
		 
	}
}
