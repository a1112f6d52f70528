// Stand-in for the capture product's ACIS service configuration library. The ACIS service and its profile
// store are not here, so there is nothing to load or broadcast; updating the profiles reports to the licence
// server, which can't be reached here, so it fails as the licence client does.
using System;
using Galtarix.ASBU.ACLicClnt;

namespace Galtarix.ACIS.ACISConfiguration
{
    public class AcisProfileManager : IDisposable
    {
        public bool DisabledResourceLookup { get; set; }

        public void InitAdminExtensions()
        {
        }

        public void Refresh()
        {
        }

        public void UpdateAllProfiles(bool bNoProfileDeletion)
        {
            throw new LicClientException("The licence server cannot be reached.");
        }

        public void BroadcastChangeNotification()
        {
        }

        public void Dispose()
        {
        }
    }
}
