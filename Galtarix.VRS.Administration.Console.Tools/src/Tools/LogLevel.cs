namespace Galtarix.VRS.Administration.Console.Tools
{
	/// <summary>
	/// enum representing the severity of a log entry
	/// </summary>
	public enum LogLevel
	{
		/// <summary>
		/// Values rise with severity from Debug = 0, and None is last at 5.
		/// </summary>
		Debug = 0,
		Information,
		Warning,
		Error,
		Fatal,
		None
	}
}
