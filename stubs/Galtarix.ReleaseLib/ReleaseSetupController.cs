// Stand-in for the capture product's release library. A release connector encrypts its own credentials
// through its setup object, found by ProgID; no release connector is installed here, so each call fails as
// an unregistered class does.
using System.Runtime.InteropServices;

namespace Galtarix.ReleaseLib
{
    public interface IReleaseSetupController
    {
        string Encrypt(string strText, string strSetupProgID);
        string Decrypt(string strText, string strSetupProgID);
    }

    public class ReleaseSetupControllerClass : IReleaseSetupController
    {
        private const int cm_nClassNotRegistered = unchecked((int) 0x80040154);

        public string Encrypt(string strText, string strSetupProgID)
        {
            throw NotInstalled(strSetupProgID);
        }

        public string Decrypt(string strText, string strSetupProgID)
        {
            throw NotInstalled(strSetupProgID);
        }

        private static COMException NotInstalled(string strSetupProgID)
        {
            return new COMException("The release connector " + strSetupProgID + " is not installed.", cm_nClassNotRegistered);
        }
    }
}
