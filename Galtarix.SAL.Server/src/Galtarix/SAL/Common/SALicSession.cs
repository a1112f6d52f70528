using System;
using System.Collections.Generic;
using System.Linq;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// A client session as its host key describes it: "KEY=value" pairs separated by ';', for
    /// example "SESSIONID=2;INSTANCEID=1;MERGE=1;CLUSTERID=;MACHINENAME=pc1;USER=ann;USERUNIQUENAME=ann@corp;WSID=S-1-5-21".
    /// Missing keys keep their defaults. Two sessions are equal when their host keys are, ignoring case.
    /// </summary>
    [Serializable]
    public class SALicSession
    {
        private const string KEY_MACHINENAME = "MACHINENAME";
        private const string KEY_SESSIONID = "SESSIONID";
        private const string KEY_INSTANCEID = "INSTANCEID";
        private const string KEY_MERGE = "MERGE";
        private const string KEY_CLUSTERID = "CLUSTERID";
        private const string KEY_USER = "USER";
        private const string KEY_USERUNIQUENAME = "USERUNIQUENAME";
        private const string KEY_WSID = "WSID";

        public SALicSession(string strHostKey)
        {
            Dictionary<string, string> values = strHostKey.Split(';')
                .Select(section => section.Split('='))
                .Where(pair => pair.Length == 2)
                .GroupBy(pair => pair[0].Trim(), StringComparer.OrdinalIgnoreCase)
                .ToDictionary(g => g.Key, g => g.Last()[1], StringComparer.OrdinalIgnoreCase);
            string Value(string key) => values.TryGetValue(key, out string value) ? value : "";
            int.TryParse(Value(KEY_SESSIONID), out int nSessionID);
            int.TryParse(Value(KEY_INSTANCEID), out int nInstanceID);

            MachineName = Value(KEY_MACHINENAME);
            SessionID = nSessionID;
            InstanceID = nInstanceID;
            IsMerge = Value(KEY_MERGE) == "1";
            ClusterID = Value(KEY_CLUSTERID);
            User = Value(KEY_USER);
            UniqueUserName = Value(KEY_USERUNIQUENAME);
            WSID = Value(KEY_WSID);
        }

        public SALicSession(string strMachine, int nSessionID, int nInstanceID, bool bIsMerge, string strClusterID, string strUser, string strUniqueUserName, string strWSID)
        {
            MachineName = strMachine ?? "";
            SessionID = nSessionID;
            InstanceID = nInstanceID;
            IsMerge = bIsMerge;
            ClusterID = strClusterID ?? "";
            User = strUser ?? "";
            UniqueUserName = strUniqueUserName ?? "";
            WSID = strWSID ?? "";
        }

        public string MachineName { get; }
        public int SessionID { get; }
        public int InstanceID { get; }
        public bool IsMerge { get; }
        public string ClusterID { get; }
        public string User { get; }
        public string UniqueUserName { get; }
        public string WSID { get; }

        /// <summary>
        /// The sessions of one machine share its session manager.
        /// </summary>
        public string MachineKey => MachineName;

        public bool IsCluster => !string.IsNullOrEmpty(ClusterID);

        /// <summary>
        /// A merge session of a machine may share its host with the machine's other merge
        /// sessions; a cluster session shares the cluster's host instead.
        /// </summary>
        public bool IsMergable => IsMerge && !IsCluster;

        /// <summary>
        /// Starts with the session ID, so that the machine name stays a key of its own where the key
        /// is written after a prefix, and MaskText masks it.
        /// </summary>
        public string HostKey =>
            $"{KEY_SESSIONID}={SessionID};{KEY_INSTANCEID}={InstanceID};{KEY_MERGE}={(IsMerge ? 1 : 0)};{KEY_CLUSTERID}={ClusterID};" +
            $"{KEY_MACHINENAME}={MachineName};{KEY_USER}={User};{KEY_USERUNIQUENAME}={UniqueUserName};{KEY_WSID}={WSID}";

        public override string ToString() => HostKey;

        public override bool Equals(object obj) => obj is SALicSession other && StringComparer.OrdinalIgnoreCase.Equals(HostKey, other.HostKey);

        public override int GetHashCode() => StringComparer.OrdinalIgnoreCase.GetHashCode(HostKey);
    }
}
