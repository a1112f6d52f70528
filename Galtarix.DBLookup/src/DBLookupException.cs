/*
 * Defines the module's exception, built either from an ErrorsENUM number whose message DBLookupRes
 * supplies, or by wrapping another exception under the module ID.
 */
using System;
using Galtarix.ASBU.Error;

namespace Galtarix.DBLookup
{
	[Serializable]
	[CLSCompliant(isCompliant: true)]
	public class DBLookupException
		: DorvolinException
	{
		/// <summary>
		/// Values run from 1000 to 1003, and each number is also the resource string ID of its
		/// message.
		/// </summary>
		public enum ErrorsENUM
		{
			DatabaseConnectionFailure = 1000,
			UndefinedConnectionType,
			ChecksumError,
			UninitializedCallError
		}
		public DBLookupException(object oSource, ErrorsENUM eErrorNum)
			: base(
			DBLookupRes.cm_strModuleID, (int)eErrorNum, new DBLookupRes().GetString((int)eErrorNum))
		{
		}

		public DBLookupException(Exception oException)
			: base(DBLookupRes.cm_strModuleID, oException)
		{

		}
	}
}
