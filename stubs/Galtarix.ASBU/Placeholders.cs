// Stand-in for the capture product's shared base utilities (ASBU): the licence client's exception, and one
// empty type for each namespace that the admin code imports but never uses, so that its using lines compile.
using System;

namespace Galtarix.ASBU.ACLicClnt
{
    [Serializable]
    public class LicClientException : Exception
    {
        public LicClientException(string strMessage) : base(strMessage)
        {
        }
    }
}

namespace Galtarix.ASBU.Globalization { internal static class NamespacePlaceholder { } }
namespace Galtarix.ASBU.Security { internal static class NamespacePlaceholder { } }
namespace Galtarix.ASBU.AscentAdmin { internal static class NamespacePlaceholder { } }
namespace Galtarix.ASBU.AscentAdmin.Interop { internal static class NamespacePlaceholder { } }
namespace Galtarix.ACLog { internal static class NamespacePlaceholder { } }
namespace Galtarix.Reporting.Integration { internal static class NamespacePlaceholder { } }
