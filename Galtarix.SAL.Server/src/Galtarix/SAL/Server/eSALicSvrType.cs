namespace Galtarix.SAL.Server
{
	/// <summary>
	/// STANDALONE is 0 and is the default value of this enum, and ALLOWREMOTE is 1. Reordering
	/// would change stored values.
	/// </summary>
	public enum eSALicSvrType
	{
		STANDALONE,
		ALLOWREMOTE,
		// The names the service (021) uses.
		NET = ALLOWREMOTE,
		WP = STANDALONE
	}
}
