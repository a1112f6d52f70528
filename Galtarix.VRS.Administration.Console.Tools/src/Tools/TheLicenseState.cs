using System;
using System.Linq;

namespace Galtarix.VRS.Administration.Console.Tools
{
	/// <summary>
	/// Each level is a separate bit, so levels can be combined with |. Unknown = 0 means no bit is
	/// set.
	/// </summary>
	[Flags]
	public enum VrsLicenseLevel
	{
		Unknown = 0,

		VRSDemo = 1,

		VRSBasic = 2,

		VRSDesktop = 4,

		VRSWorkgroup = 8,

		VRSProduction = 16,

		VRSImport = 32
	}

	/// <summary>
	/// enum representing the license state
	/// Ported from Fx Designer Shared application
	/// Changes: OEM is final enty - "Generic", but now indicating this is for OEM partners.
	/// </summary>
	public enum TheLicenseState
	{
		Inactive = 0,
		New,
		GracePeriod,
		ExpiredGrace,
		Activated,
		Deactivated,
		Removed,
		Error,
		HVRS,
		Capture,
		OEM,

		// The states the Licensing panel decides (LicenseState.UpdateLicenseState).
		Unknown,
		LicenseValid,
		LicenseInGrace,
		LicenseInGracePeriodExpired,
		LicenseValidOEM,
		RunningOverKCm,
		NoLicense,
		LicenseRequired,

		// The states of an OEM evaluation licence the Preferences panel is given.
		ccLicensed,
		ccUnlimitedFunctionalTimeEvaluation,
		ccEvaluationCompleted
	}

	/// <summary>
	/// The names and order match VrsLanguageCultureIdentifier, but the numeric values differ.
	/// </summary>
	public enum VrsLanguage
	{
		System = 0,
		Chinese_Simplified,
		Chinese_Traditional,
		Czech,
		English,
		French,
		German,
		Italian,
		Japanese,
		Korean,
		Portuguese_Brazilian,
		Russian,
		Spanish
	}

	public enum VrsLanguageCultureIdentifier
	{
		/// <summary>
		/// The values are Windows LCIDs, for example 0x0409 for English.
		/// </summary>
		System = 0x0000,

		Chinese_Simplified = 0x0804,

		Chinese_Traditional = 0x0404,

		Czech = 0x0405,

		English = 0x0409,

		French = 0x040C,

		German = 0x0407,

		Italian = 0x0410,

		Japanese = 0x0411,

		Korean = 0x0412,

		Portuguese_Brazilian = 0x0416,

		Russian = 0x0419,

		Spanish = 0x0C0A
	}
}
