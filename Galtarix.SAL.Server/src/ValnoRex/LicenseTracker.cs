/*
 * Tracks the licenses that one session holds, so they can be counted, listed and given back to the
 * license implementation. Plain feature licenses are reference counted per feature id. Features
 * that belong to an equivalency group share one upgraded handle per group. Cluster licenses store
 * how many shared licenses each feature holds. One lock, on featureLicenses, guards both the
 * feature and equivalency tables. Another, on clusterLicenses, guards the cluster table and the
 * client-name list, and when the last client name is removed every cluster license is released.
 */
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;
using System;
using System.Collections;
using System.Collections.Generic;
using ACLicInf;
namespace ValnoRex
{
   internal class LicenseTracker
   {
      private ILicInterfaceImp licenseImp;

      private readonly SALicSession session;

      /// <summary>
      /// Maps feature id to the number of requests this session made for it. The implementation
      /// holds one license per feature, whatever the count.
      /// </summary>
      private Hashtable featureLicenses = new Hashtable(53);

      /// <summary>
      /// Maps feature id to the number of shared licenses currently held for it.
      /// </summary>
      private Dictionary<int, int> clusterLicenses = new Dictionary<int, int>();

      /// <summary>
      /// Maps equivalency id to a LicenseEntry, which holds the upgraded handle and its reference
      /// count.
      /// </summary>
      private Hashtable equivalentLicenses = new Hashtable(11);

      /// <summary>
      /// Duplicates are allowed. Each Add must be matched by a Remove before the cluster licenses
      /// are released.
      /// </summary>
      private List<string> clientNames = new List<string>();

      internal LicenseTracker(ILicInterfaceImp oImp, SALicSession oSession)
      {
         this.licenseImp = oImp;
         this.session = oSession;
      }

      public SALicSession GetSession()
      {
         return this.session;
      }

      internal string HostKey => this.session.HostKey;

      internal string MachineName => this.session.MachineName;

      internal string ClusterID => this.session.ClusterID;

      public override string ToString()
      {
         return this.GetSession().ToString();
      }

      /// <summary>
      /// Lists one entry per cluster feature, carrying its held count. For each plain feature, the
      /// list gets one entry with a count of 1, even if it was requested several times. It also
      /// gets one entry per equivalency group, named after the license that
      /// FindEquivalentLicenseInActivation reports for that group's handle. Both locks are taken
      /// one after the other, never at the same time.
      /// </summary>
      internal SALicConnectedStationLicense[] GetConnectedStationLicenses(string oStationName)
      {
         List<SALicConnectedStationLicense> list = new List<SALicConnectedStationLicense>();
         object obj = this.clusterLicenses;
         lock (obj)
         {
            foreach (KeyValuePair<int, int> keyValuePair in this.clusterLicenses)
            {
               int key = keyValuePair.Key;
               // For a cluster feature that has an equivalency group, the name shown comes from
               // the equivalent license found in activation, not from the feature id itself.
               if (this.licenseImp.GetLicenseEquivalencyID(key) != -1)
               {
                  list.Add(new SALicConnectedStationLicense(oStationName, key, this.licenseImp.GetSystemLicenseName(this.licenseImp.FindEquivalentLicenseInActivation(key)), (long)keyValuePair.Value, ConnectedStationType.WinSockTCPCluster));
               }
               else
               {
                  list.Add(new SALicConnectedStationLicense(oStationName, key, this.licenseImp.GetSystemLicenseName(key), (long)keyValuePair.Value, ConnectedStationType.WinSockTCPCluster));
               }
            }
         }
         obj = this.featureLicenses;
         lock (obj)
         {
            foreach (object obj2 in this.featureLicenses.Keys)
            {
               int num = (int)obj2;
               list.Add(new SALicConnectedStationLicense(oStationName, num, this.licenseImp.GetSystemLicenseName(num), 1L, ConnectedStationType.WCF));
            }
            foreach (object obj3 in this.equivalentLicenses)
            {
               DictionaryEntry dictionaryEntry = (DictionaryEntry)obj3;
               LicenseTracker.LicenseEntry entry = (LicenseTracker.LicenseEntry)dictionaryEntry.Value;
               list.Add(new SALicConnectedStationLicense(oStationName, entry.LicenseHandle, this.licenseImp.GetSystemLicenseName(this.licenseImp.FindEquivalentLicenseInActivation(entry.LicenseHandle)), 1L, ConnectedStationType.WCF));
            }
         }
         return list.ToArray();
      }

      /// <summary>
      /// A feature with an equivalency id goes through UpgradeEquivalentFeatureLicense. That call
      /// gets the group's current handle (-1 on the first request), the returned handle replaces
      /// it, and the group's reference count goes up by one. Any other feature is released and then
      /// requested again from the implementation, and its count goes up by one. For example, a
      /// count of 2 becomes a release, a new request and a count of 3.
      /// </summary>
      public void RequestFeatureLicense(int oFeature, ref int oGraceDays)
      {
         object obj = this.featureLicenses;
         lock (obj)
         {
            int licenseEquivalencyID = this.licenseImp.GetLicenseEquivalencyID(oFeature);
            if (licenseEquivalencyID != -1)
            {
               if (!this.equivalentLicenses.Contains(licenseEquivalencyID))
               {
                  this.equivalentLicenses.Add(licenseEquivalencyID, new LicenseTracker.LicenseEntry());
               }
               LicenseTracker.LicenseEntry entry = (LicenseTracker.LicenseEntry)this.equivalentLicenses[licenseEquivalencyID];
               entry.LicenseHandle = this.licenseImp.UpgradeEquivalentFeatureLicense(oFeature, entry.LicenseHandle, ref oGraceDays);
               entry.ReferenceCount++;
            }
            else
            {
               int num = 0;
               if (this.featureLicenses.Contains(oFeature))
               {
                  this.licenseImp.ReleaseFeatureLicense(oFeature);
                  num = (int)this.featureLicenses[oFeature];
                  this.featureLicenses.Remove(oFeature);
               }
               this.licenseImp.RequestFeatureLicense(oFeature, ref oGraceDays);
               this.featureLicenses.Add(oFeature, ++num);
            }
         }
      }

      public void RequestNamedUserLicense(int oFeature, string oGroupName, string oUserName, string oHostId, ref int oGraceDays)
      {
         this.licenseImp.RequestNamedUserLicense(oFeature, oGroupName, oUserName, oHostId, ref oGraceDays);
      }

      /// <summary>
      /// Convenience overload that throws away the ID, expiry and used-count outputs.
      /// </summary>
      public void RequestClusterLicense(int oFeature, int oLicensesRequested, ref int oGraceDays)
      {
         int num;
         int num2;
         int num3;
         this.RequestClusterLicense(oFeature, oLicensesRequested, ref oGraceDays, out num, out num2, out num3);
      }

      /// <summary>
      /// Replaces this session's allocation for a feature. Any count already held is first released
      /// in full. Then oLicenseCount is requested, unless it is negative or the feature is -1, in
      /// which case nothing new is requested and -1 is returned. A count of zero is still sent to
      /// RequestSharedFeatureLicenses and recorded as 0. The out values stay -1 unless the request
      /// sets them.
      /// </summary>
      public int RequestClusterLicense(int oFeature, int oLicenseCount, ref int grace, out int requestedID, out int expireTime, out int usedLicences)
      {
         requestedID = -1;
         expireTime = -1;
         usedLicences = -1;
         object obj = this.clusterLicenses;
         int result;
         lock (obj)
         {
            int num = 0;
            if (this.clusterLicenses.ContainsKey(oFeature))
            {
               num = this.clusterLicenses[oFeature];
               this.licenseImp.ReleaseClusteredFeatureLicenses(oFeature, num, ref grace);
               this.clusterLicenses.Remove(oFeature);
            }
            int num2 = -1;
            if (oLicenseCount >= 0 && oFeature != -1)
            {
               try
               {
                  num2 = this.licenseImp.RequestSharedFeatureLicenses(oFeature, oLicenseCount, ref grace, out requestedID, out expireTime, out usedLicences);
                  this.clusterLicenses.Add(oFeature, oLicenseCount);
               }
               catch
               {
                  if (num > 0)
                  {
                     try
                     {
                        int retryGrace = 0;
                        this.licenseImp.RequestSharedFeatureLicenses(oFeature, num, ref retryGrace, out int num3, out int num4, out int num5);
                        this.clusterLicenses.Add(oFeature, num);
                     }
                     catch
                     {
                     }
                  }
                  throw;
               }
            }
            result = num2;
         }
         return result;
      }

      /// <summary>
      /// Negative ids are ignored, and so are ids this session does not hold. When an equivalency
      /// group's last reference goes, the group's upgraded handle is released, not the feature id
      /// that was passed in. A plain feature is released at the implementation only when its count
      /// drops from 1, so 3 becomes 2 with nothing released.
      /// </summary>
      public void ReleaseFeatureLicense(int oFeature)
      {
         object obj = this.featureLicenses;
         lock (obj)
         {
            if (oFeature >= 0)
            {
               int licenseEquivalencyID = this.licenseImp.GetLicenseEquivalencyID(oFeature);
               if (licenseEquivalencyID != -1)
               {
                  if (this.equivalentLicenses.Contains(licenseEquivalencyID))
                  {
                     LicenseTracker.LicenseEntry entry = (LicenseTracker.LicenseEntry)this.equivalentLicenses[licenseEquivalencyID];
                     if (entry.ReferenceCount > 1)
                     {
                        entry.ReferenceCount--;
                     }
                     else
                     {
                        int oFeature2 = entry.LicenseHandle;
                        this.equivalentLicenses.Remove(licenseEquivalencyID);
                        this.licenseImp.ReleaseFeatureLicense(oFeature2);
                     }
                  }
               }
               else if (this.featureLicenses.Contains(oFeature))
               {
                  int num = (int)this.featureLicenses[oFeature];
                  if (num > 1)
                  {
                     this.featureLicenses[oFeature] = num - 1;
                  }
                  else
                  {
                     this.featureLicenses.Remove(oFeature);
                     this.licenseImp.ReleaseFeatureLicense(oFeature);
                  }
               }
            }
         }
      }

      /// <summary>
      /// This lock is the cluster lock, so adding a name cannot interleave with the release-all in
      /// RemoveClientName.
      /// </summary>
      internal void AddClientName(string clientName)
      {
         object obj = this.clusterLicenses;
         lock (obj)
         {
            this.clientNames.Add(clientName);
         }
      }

      /// <summary>
      /// List.Remove drops only the first matching name. The cluster licenses go back only when the
      /// list becomes empty, so a name added twice needs two removals.
      /// </summary>
      internal void RemoveClientName(string clientName)
      {
         object obj = this.clusterLicenses;
         lock (obj)
         {
            this.clientNames.Remove(clientName);
            if (this.clientNames.Count == 0)
            {
               this.ReleaseAllClusterLicenses();
            }
         }
      }

      /// <summary>
      /// Registers under one fixed decoded name, so every RegisterClient call must be matched by an
      /// UnregisterClient call.
      /// </summary>
      internal void RegisterClient()
      {
         this.AddClientName(StringDecoder.Decode("ᒯᓘᓛᒉᒾᓗᓒᓝᒉᒽᓎᓜᓝ"));
      }

      internal void UnregisterClient()
      {
         this.RemoveClientName(StringDecoder.Decode("ᒯᓘᓛᒉᒾᓗᓒᓝᒉᒽᓎᓜᓝ"));
      }

      /// <summary>
      /// Reads the count without taking the lock.
      /// </summary>
      internal int GetClientCount()
      {
         return this.clientNames.Count;
      }

      /// <summary>
      /// Keys are copied to an array first, because RequestClusterLicense removes and adds entries,
      /// which is not allowed while enumerating the dictionary. Taking the lock again is fine,
      /// since Monitor locks are reentrant for the thread that holds them. Each feature is
      /// requested again with a count of 0, which releases its licenses and leaves an entry with a
      /// count of 0.
      /// </summary>
      private void ReleaseAllClusterLicenses()
      {
         object obj = this.clusterLicenses;
         lock (obj)
         {
            int[] array = new int[this.clusterLicenses.Count];
            this.clusterLicenses.Keys.CopyTo(array, 0);
            int[] array2 = array;
            foreach (int oFeature in array2)
            {
               int num = 0;
               this.RequestClusterLicense(oFeature, 0, ref num);
            }
         }
      }

      private class LicenseEntry
      {
         public int ReferenceCount;

         /// <summary>
         /// -1 means no handle has been obtained yet. It is what the first
         /// UpgradeEquivalentFeatureLicense call for a group receives.
         /// </summary>
         public int LicenseHandle = -1;
      }
   }
}
