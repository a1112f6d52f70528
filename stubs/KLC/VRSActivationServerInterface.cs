// Stand-in for the licensing client library (ValnoRex KLC) and the activation web service behind
// it, neither of which can be had here. The service holds no licence: it knows no serial number,
// so every request is refused with that error and no licence code is ever returned.
namespace Galtarix.ValnoRex.KLC.com.galtarix.activate
{
    public enum LicError
    {
        LERR_SUCCESS = 0,
        LERR_FAIL_CONNECTION,
        LERR_MACHINE_CHANGED,
        LERR_SERIAL_NUM_NOT_FOUND
    }
}

namespace Galtarix.ValnoRex.KLC
{
    using Galtarix.ValnoRex.KLC.com.galtarix.activate;

    /// <summary>
    /// The client of the activation web service.
    /// </summary>
    public class VRSActivationServerInterface
    {
        private static LicError Refuse(string serialNumber, out string error)
        {
            error = string.Format("Serial number '{0}' was not found.", serialNumber);
            return LicError.LERR_SERIAL_NUM_NOT_FOUND;
        }

        public LicError ActivateLicense(string userName, string email, string company, string partNumber, string serialNumber,
            string productCode, string machineId, string vrsVersion, string scanner, string oemName, out string licenseCode, out string error)
        {
            licenseCode = string.Empty;
            return Refuse(serialNumber, out error);
        }

        public LicError DectivateLicense(string serialNumber, string deactivationCode, string oemName, out string error)
        {
            return Refuse(serialNumber, out error);
        }

        public LicError ValidateEmail(string serialNumber, string email, string productCode, out string error, out string licenseCode)
        {
            licenseCode = string.Empty;
            return Refuse(serialNumber, out error);
        }

        public LicError ResetIsValidEmail(string serialNumber, string email, out string error)
        {
            return Refuse(serialNumber, out error);
        }
    }
}
