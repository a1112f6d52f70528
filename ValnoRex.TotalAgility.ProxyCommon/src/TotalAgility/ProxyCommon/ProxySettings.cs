/*
 * Data contract with two string members, the TotalAgility URL and the system session ID.
 */
using System;
using System.Runtime.Serialization;

namespace ValnoRex.TotalAgility.ProxyCommon
{
    [DataContract]
    public class ProxySettings
    {
        [DataMember]
        public String TotalAgilityUrl { get; set; }

        [DataMember]
        public String SystemSessionId { get; set; }
    }
}
