using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Threading;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// The binary form in which results and errors cross to the clients; null stays null.
    /// </summary>
    public static class SALicObjectSerializer
    {
        public static byte[] SerializeObject(object oObject)
        {
            if (oObject == null) return null;
            using (MemoryStream oStream = new MemoryStream())
            {
                new BinaryFormatter().Serialize(oStream, oObject);
                return oStream.ToArray();
            }
        }

        public static object DeserializeObject(byte[] abData)
        {
            if (abData == null) return null;
            using (MemoryStream oStream = new MemoryStream(abData))
            {
                return new BinaryFormatter().Deserialize(oStream);
            }
        }
    }

    public static class RetryHelper
    {
        /// <summary>
        /// Calls the action until it succeeds, waiting between tries; the failure of the last try
        /// that the total time allows is thrown.
        /// </summary>
        public static void RetryOnException(TimeSpan oTotal, TimeSpan oWait, Action oAction)
        {
            DateTime oDeadline = DateTime.UtcNow + oTotal;
            while (true)
            {
                try
                {
                    oAction();
                    return;
                }
                catch (Exception) when (DateTime.UtcNow + oWait < oDeadline)
                {
                    Thread.Sleep(oWait);
                }
            }
        }
    }

    public static class DateUtility
    {
        /// <summary>
        /// A licence ending on a day is in force through that whole day.
        /// </summary>
        public static bool IsExpired(DateTime oEndDate, DateTime oNow)
        {
            return oNow.Date > oEndDate.Date;
        }
    }

    /// <summary>
    /// Activation context for the registration-free licence engine on Windows; the engine here is
    /// a managed class, so there is nothing to activate.
    /// </summary>
    public sealed class ManifestActivateLicInterfaceImp : IDisposable
    {
        public void Dispose()
        {
        }
    }
}

// Namespaces that SALicInterface imports and that hold nothing the licence server uses.
namespace Galtarix.SAL.Common.Attributes
{
}

namespace Galtarix.SAL.Server.Constants
{
    /// <summary>
    /// SAL error codes (8000-9999), as the engine reports them in the low word of its HRESULTs.
    /// </summary>
    public enum SALogErrorEnum
    {
        LIC_SERVER_ERROR_UNKNOWN = 8000,
        LIC_SERVER_ERROR_INIT = 8001,
        LIC_SERVER_ERROR_COM = 8002,
        LIC_SERVER_ERROR_INCOMPATIBLE_VERSION = 8003,
        LIC_SERVER_ERROR_MAX_SESSION_EXCEEDED = 8004,
        LIC_SERVER_ERROR_SAL_MAX_SESSION_EXCEEDED = 8005,
        LIC_SERVER_ERROR_STANDALONE_SERVER_WRONG_HOST = 8006,
        LIC_SERVER_ERROR_SAL_DATE_CHECK_FAILED = 8007,
        LIC_SERVER_ERROR_LIC_EXPIRED = 8021,
        LIC_SERVER_ERROR_LIC_FEATURE_NAME_UNKNOWN = 8022,
        LIC_SERVER_ERROR_LIC_NOT_FOUND = 8023
    }

    /// <summary>
    /// Licences by which a server takes more sessions than a non-enterprise server.
    /// </summary>
    public enum SALicenseIds
    {
        Enterprise,
        StandardEditionUpgrade
    }
}
