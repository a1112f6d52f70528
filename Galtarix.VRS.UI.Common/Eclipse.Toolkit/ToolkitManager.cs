// Eclipse toolkit (missing from the repo), written from its callers.
using Galtarix.CondorCentral;

namespace Galtarix.Eclipse.Toolkit
{
	public static class ToolkitManager
	{
		private static ICondorAll sm_oCondorSettings;

		/// <summary>
		/// The capture settings object (CentralUI), created on first use.
		/// </summary>
		public static ICondorAll CondorSettings
		{
			get { return sm_oCondorSettings ?? (sm_oCondorSettings = new CentralUIClass()); }
		}
	}
}
