using System;
using System.Linq;

namespace Galtarix.VRS.Administration.Console.Tools
{
	/// <summary>
	///Intentionally copied from WebVRS.Models.LicenseState.LicenseValidationError
	///This is using as part of the License Request and Request Activation process
	/// </summary>
	public enum LicenseValidationError
	{
		/// <summary>
		/// The numbers are explicit and must stay in step with the enum this was copied from. Give
		/// new members new numbers.
		/// </summary>
		NoError = 0,
		CompanyNameEmpty = 1,
		EmailEmpty = 2,
		LicenseCodeDeactivated = 3,
		LicenseCodeEmpty = 4,
		LicenseCodeInvalid = 5,
		LicenseLevelInvalid = 6,
		LicenseNotInGracePeriod = 7,
		LicenseStorageInvalid = 8,
		LicenseStorageMissing = 9,
		LicenseStorageRemoved = 10,
		LicenseVersionInvalid = 11,
		MachineIdEmpty = 12,
		MachineIdInvalid = 13,
		PartNumberEmpty = 14,
		PartNumberInvalidLength = 15,
		PartNumberInvalidProduct = 16,
		PartNumberInvalidVersion = 17,
		ProductCodeEmpty = 18,
		ProductCodeInvalid = 19,
		SerialNumberEmpty = 20,
		SerialNumberInvalid = 21,
		UserNameEmpty = 22
	}
}
