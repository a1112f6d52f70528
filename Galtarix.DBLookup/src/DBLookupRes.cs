/*
 * Resource manager for the module's message strings, with a helper that formats message 1004
 * around a data source name.
 */
using Galtarix.ASBU.Error;

namespace Galtarix.DBLookup
{
	internal class DBLookupRes : DorvolinResourceManager
	{
		internal static string cm_strModuleID  = "DBLMgr";
		
		internal static string GetFormattedTextForDataSourcename(string strDSN)
		{
			return new DBLookupRes().GetFormattedString(1004, strDSN);
		}

		public DBLookupRes()
			: base("Galtarix.DBLookup.DBLookupRes")
		{}
	}
}
