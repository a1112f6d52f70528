namespace Galtarix.SAL.Server
{
	/// <summary>
	/// Members have no explicit values, so LEGACYONLY, BOTH and WCFONLY are 0, 1 and 2, and
	/// reordering them changes any stored value.
	/// </summary>
	public enum eSALLicSvrWcfType
	{
		LEGACYONLY,
		BOTH,
		WCFONLY,
		// The names the service (021) uses.
		LEGACY = LEGACYONLY,
		WITHOUTHTTPS = BOTH,
		WITHHTTPS = WCFONLY
	}
}
