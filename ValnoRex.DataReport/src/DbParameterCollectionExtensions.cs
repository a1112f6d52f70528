using System.Data.Common;

namespace ValnoRex
{
	/// <summary>
	/// AddWithValue for any provider's command: SqlClient's, Npgsql's and the other providers'
	/// parameter collections each declare it, the common base does not.
	/// </summary>
	internal static class DbParameterCollectionExtensions
	{
		internal static DbParameter AddWithValue(this DbParameterCollection parameters, string parameterName, object value)
		{
			return ((dynamic)parameters).AddWithValue(parameterName, value);
		}
	}
}
