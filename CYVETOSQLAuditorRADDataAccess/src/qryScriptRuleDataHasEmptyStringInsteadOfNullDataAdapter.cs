// Select statement generated on: 2/08/2007 10:33:46 AM
// Template to Generate CLASS FILE: Adapter.cs.tpl
using RAD.AppFramework.Data;
using CYVETO.SQLAuditor.RAD.DataAccess.Adapters.Base;
using CYVETO.SQLAuditor.RAD.Common.Entities;

namespace CYVETO.SQLAuditor.RAD.DataAccess.Adapters
{
	/// <summary>
	/// This class provides all the data access methods you will need to work with the
	/// 'qryScriptRuleDataHasEmptyStringInsteadOfNull' table in your database. It inherits from the base class 
	/// that is generated from your IDE template which implements a custom set of functions.
	/// For consistency it is recommended that all functions that you add to a table
	/// adapter remain in this derived class. This is because the base functions may attempt
	/// to regenerate any changes that you make in the base class. If you are using a CMS template then the 
	/// number of reasons for modifying the base class is greatly reduced. As such code changes will only be 
	/// needed if you're creating custom templates or if you modify the core framework code. 
	/// Any calls in your application that reference this class should reference the singleton instance 
	/// Instance that is defined below.
	/// </summary>
	public class qryScriptRuleDataHasEmptyStringInsteadOfNullDataAdapter : qryScriptRuleDataHasEmptyStringInsteadOfNullDataAdapterBase
	{

 
		/// <summary>
		/// Here for compatibility with DataAccessClassLab. A singleton instance should be used instead.
		/// </summary>
		/// <param name="dbconnection"></param>
		public qryScriptRuleDataHasEmptyStringInsteadOfNullDataAdapter(DatabaseConnection dbconnection) : base(dbconnection) { }

 
		// <summary>
		// Constructor that loads a connection string from the config file for each call.
		// </summary>
		public qryScriptRuleDataHasEmptyStringInsteadOfNullDataAdapter() : base() {}


		/// <summary>
		/// The one adapter shared by every caller of Instance. It is created a single time, when
		/// the type is first initialised, through the parameterless constructor, so it relies on
		/// the connection supplied by configuration. An adapter constructed with its own
		/// DatabaseConnection stays independent and does not replace it.
		/// </summary>
		private static qryScriptRuleDataHasEmptyStringInsteadOfNullDataAdapter m_Instance;

		// <summary>
		// Static constructor.
		// </summary>
		static qryScriptRuleDataHasEmptyStringInsteadOfNullDataAdapter()
		{
			// Create the singleton instance
			m_Instance = new qryScriptRuleDataHasEmptyStringInsteadOfNullDataAdapter();
		}

		// <summary>
		// Property for accessing the singleton instance when performing db access. 
		// Using the singleton instance automatically ensures that a connection 
		// pool is used, even in the object is not destroyed properly for some reason.
		// </summary>
		public static qryScriptRuleDataHasEmptyStringInsteadOfNullDataAdapter Instance
		{
			// Only a getter exists, so the shared adapter cannot be replaced from outside. Static
			// initialisation completes before the first access, so callers never see the field
			// unset. A failure during that initialisation surfaces as a
			// TypeInitializationException on each attempt to use the class.
			get
			{
				// Every call yields the identical object created in the static constructor, so no
				// new adapter is made per request.
				return m_Instance;
			}
		}
 
		 
		 
	}
}
