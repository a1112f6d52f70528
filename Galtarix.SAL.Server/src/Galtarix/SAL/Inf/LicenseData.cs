/*
 * Data types the licence server hands to clients: the units a station holds, a licence's counters
 * with its term periods, the host list that goes with GET_LICENSE_INFO_ALL, and the debug snapshot
 * of the REST diagnostics endpoint. Types marked [Serializable] travel as runtime-serialized
 * objects, and those marked [DataContract] travel as WCF data contracts with only their
 * [DataMember] members; SALicConnectedStationLicense is marked both ways. DebugInfo nests
 * ConnectionDebugInfo and HostMapsDebugInfo, and the latter nests HostDebugInfo, so one JSON reply
 * covers connections, host maps and feature usages.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using ACLicInf;

namespace Galtarix.SAL.Inf
{
    public enum ConnectedStationType
    {
        HostOnly,
        WinSockTCPCluster,
        WCF
    }

    /// <summary>
    /// A read-only view; in this code only SALicConnectedStationLicense implements it, and its
    /// values are fixed by its constructor.
    /// </summary>
    public interface IConnectedStationLicense
    {
        string StationName { get; }
        int LicenseId { get; }
        string LicenseName { get; }
        long Units { get; }
        ConnectedStationType Type { get; }
    }

    /// <summary>
    /// Units of one licence that a station holds.
    /// </summary>
    [Serializable]
    [DataContract]
    public class SALicConnectedStationLicense : IConnectedStationLicense
    {
        /// <summary>
        /// Because the setters are private, this constructor is the only way to set the values from
        /// outside; the DataContract serializer fills the [DataMember] properties on the receiving
        /// side without calling it.
        /// </summary>
        public SALicConnectedStationLicense(string strStationName, int nLicenseId, string strLicenseName, long lUnits, ConnectedStationType eType)
        {
            StationName = strStationName;
            LicenseId = nLicenseId;
            LicenseName = strLicenseName;
            Units = lUnits;
            Type = eType;
        }

        [DataMember] public string StationName { get; private set; }
        [DataMember] public int LicenseId { get; private set; }
        [DataMember] public string LicenseName { get; private set; }
        [DataMember] public long Units { get; private set; }
        [DataMember] public ConnectedStationType Type { get; private set; }
    }

    /// <summary>
    /// A licence of the activation with its counters and term licences.
    /// </summary>
    [Serializable]
    public class SALicenseInfo : ILicenseInfo
    {
        /// <summary>
        /// These are public fields with no [DataMember] marks, so the class travels only as a
        /// [Serializable] object, such as the one GET_LICENSE_INFO serializes into its return
        /// value.
        /// </summary>
        public int ID;
        public string Name;
        public int AbsoluteVolumeMax;
        public int AbsoluteVolumeCurrent;
        public int PeriodicVolumeMax;
        public int PeriodicVolumeCurrent;
        public int FeatureCountMax;
        public int FeatureCountCurrent;
        public bool TermOnly;
        /// <summary>
        /// Starts as an empty list, so a licence with no term licences gives an empty list and not
        /// null.
        /// </summary>
        public List<SATermLicense> TermLicenses = new List<SATermLicense>();
    }

    [Serializable]
    public class SATermLicense
    {
        public DateTime StartDate;
        public DateTime EndDate;
        public int WarningDays;
    }

    /// <summary>
    /// The hosts connected to this server, added to the licence list of GET_LICENSE_INFO_ALL;
    /// Exception tells why they could not be listed.
    /// </summary>
    [Serializable]
    public class ServerData
    {
        /// <summary>
        /// Exception is left null here; only Hosts is set by the constructor.
        /// </summary>
        public ServerData(string[] astrHosts)
        {
            Hosts = astrHosts;
        }

        public string[] Hosts;
        public Exception Exception;
    }

    /// <summary>
    /// Returned by ISALicMetaInterface.GetConnectedStationsDebugInfo, which serializes it as JSON
    /// through its [DataMember] properties.
    /// </summary>
    [DataContract]
    public class DebugInfo
    {
        public DebugInfo(List<ConnectionDebugInfo> connections, List<HostMapsDebugInfo> hostMaps, List<string> featureUsages)
        {
            Connections = connections;
            HostMaps = hostMaps;
            FeatureUsages = featureUsages;
        }

        [DataMember] public List<ConnectionDebugInfo> Connections { get; private set; }
        [DataMember] public List<HostMapsDebugInfo> HostMaps { get; private set; }
        [DataMember] public List<string> FeatureUsages { get; private set; }
    }

    [DataContract]
    public class ConnectionDebugInfo
    {
        /// <summary>
        /// Key holds the connection's long key, while HostKey is kept as a string.
        /// </summary>
        public ConnectionDebugInfo(string connection, long key, string hostName, string hostKey, List<SALicConnectedStationLicense> licenses)
        {
            Connection = connection;
            Key = key;
            HostName = hostName;
            HostKey = hostKey;
            Licenses = licenses;
        }

        [DataMember] public string Connection { get; private set; }
        [DataMember] public long Key { get; private set; }
        [DataMember] public string HostName { get; private set; }
        [DataMember] public string HostKey { get; private set; }
        [DataMember] public List<SALicConnectedStationLicense> Licenses { get; private set; }
    }

    [DataContract]
    public class HostMapsDebugInfo
    {
        /// <summary>
        /// Summary is free text beside the per-host entries in Hosts.
        /// </summary>
        public HostMapsDebugInfo(string summary, List<HostDebugInfo> hosts)
        {
            Summary = summary;
            Hosts = hosts;
        }

        [DataMember] public string Summary { get; private set; }
        [DataMember] public List<HostDebugInfo> Hosts { get; private set; }
    }

    [DataContract]
    public class HostDebugInfo
    {
        public HostDebugInfo(string session, string host, bool isCluster, List<string> licenses)
        {
            Session = session;
            Host = host;
            IsCluster = isCluster;
            Licenses = licenses;
        }

        [DataMember] public string Session { get; private set; }
        [DataMember] public string Host { get; private set; }
        [DataMember] public bool IsCluster { get; private set; }
        [DataMember] public List<string> Licenses { get; private set; }
    }
}
