using System;
using System.Globalization;
using System.Security.Cryptography;

namespace ValnoRex.DataReport
{
	#region VolumeUsage

	/// <summary>
	/// Provides a POCO for report absolute or periodical volume usage. 
	/// </summary>
	/// <seealso cref="SALicBackgroundDataReport"/>
	internal class VolumeUsage
	{

        #region Members

        /// <summary>
        /// Compares every property, including CheckSum, matching the fields combined in
        /// GetHashCode.
        /// </summary>
        protected bool Equals(VolumeUsage other)
        {
            return ReportDatetime.Equals(other.ReportDatetime) && string.Equals(SerialNumber, other.SerialNumber) && string.Equals(MachineName, other.MachineName) && string.Equals(IpAddress, other.IpAddress) && LicenseId == other.LicenseId && string.Equals(LicenseName, other.LicenseName) && Usage == other.Usage && CurrentVolume == other.CurrentVolume && string.Equals(Event, other.Event) && LogInterval == other.LogInterval && CheckSum == other.CheckSum;
        }

        /// <summary>
        /// Combines the same fields as Equals by multiplying by 397 and XOR-ing, with overflow
        /// wrapping. All properties are mutable, so changing one alters the hash of an instance
        /// already used as a key.
        /// </summary>
        public override int GetHashCode()
        {
            unchecked
            {
                int hashCode = ReportDatetime.GetHashCode();
                hashCode = (hashCode * 397) ^ (SerialNumber != null ? SerialNumber.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (MachineName != null ? MachineName.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ (IpAddress != null ? IpAddress.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ LicenseId;
                hashCode = (hashCode * 397) ^ (LicenseName != null ? LicenseName.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ Usage.GetHashCode();
                hashCode = (hashCode * 397) ^ CurrentVolume.GetHashCode();
                hashCode = (hashCode * 397) ^ (Event != null ? Event.GetHashCode() : 0);
                hashCode = (hashCode * 397) ^ LogInterval.GetHashCode();
                hashCode = (hashCode * 397) ^ CheckSum.GetHashCode();
                return hashCode;
            }
        } 

        #endregion

        /// <summary>
        /// Gets or sets the report Datetime.
        /// </summary>
        /// <value>
        /// The report datetime.
        /// </value>
        internal DateTime ReportDatetime { get; set; }

        /// <summary>
        /// Gets or sets the license serial number.
        /// </summary>
        /// <value>
        /// The license serial number.
        /// </value>
        internal string SerialNumber { get; set; }

        /// <summary>
        /// Gets or sets the name of the machine.
        /// </summary>
        /// <value>
        /// The name of the machine.
        /// </value>
        internal string MachineName { get; set; }

        /// <summary>
        /// Gets or sets the machine ip address.
        /// </summary>
        /// <value>
        /// The ip address.
        /// </value>
        internal string IpAddress { get; set; }

        /// <summary>
        /// Gets or sets the license unique identification.
        /// </summary>
        /// <value>
        /// The license unique identification.
        /// </value>
        internal int LicenseId { get; set; }

        /// <summary>
        /// Gets or sets the license name.
        /// </summary>
        /// <value>
        /// The license name.
        /// </value>
        internal string LicenseName { get; set; }

        /// <summary>
        /// Gets or sets the volume usage.
        /// </summary>
        /// <value>
        /// The volume usage.
        /// </value>
        /// <remarks>
        /// The usage is calculated by the difference between two samples of the current volume field.
        /// <para>
        /// Note that the first time usage is 0, because there is no previous value to compare with.
        /// </para>
        /// </remarks>
        internal long Usage { get; set; }

        /// <summary>
        /// Gets or sets the current volume.
        /// </summary>
        /// <value>
        /// The current volume.
        /// </value>
        /// <remarks>
        /// The current volume is the sum of the absolute volume and periodic volume. Licensing can only handle one each.
        /// </remarks>
        internal long CurrentVolume { get; set; }

        /// <summary>
        /// Gets or sets the reporting event.
        /// </summary>
        /// <value>
        /// The event.
        /// </value>
        internal string Event { get; set; }

        /// <summary>
        /// Gets or sets the polling interval.
        /// </summary>
        /// <value>
        /// The polling interval.
        /// </value>
        /// <remarks>
        /// The polling interval is the elapsed time between different reports.
        /// </remarks>
        internal long LogInterval { get; set; }

        /// <summary>
        /// Gets or sets the check sum.
        /// </summary>
        /// <value>
        /// The check sum.
        /// </value>
        /// <remarks>
        /// A checksum to validate the report. A different checksum must be sent whenever the report is changed.
        /// </remarks>
        internal long CheckSum { get; set; }
        
        /// <summary>
        /// Calculates the checksum.
        /// </summary>
        internal long CalculateChecksum()
        {
            // Invariant culture makes the same record give the same checksum text on any locale.
            string sDatetime = ReportDatetime.ToString(CultureInfo.InvariantCulture);
            // Only these seven values, in this order, feed the checksum. MachineName, LicenseName
            // and CurrentVolume do not affect it. Reordering the arguments changes every checksum.
            int iCheckSum = ChecksumCalculator.CalculateFrom(string.Format(StringDecoder.Decode("ᓤᒙᓦᓤᒚᓦᓤᒛᓦᓤᒜᓦᓤᒝᓦᓤᒞᓦᓤᒟᓦ"), sDatetime, SerialNumber, IpAddress, LicenseId, Usage, Event, LogInterval), false);
            // The int result is widened to long and returned. CheckSum itself is not set here.
            return iCheckSum;
        }

        public override bool Equals(object obj)
        {
            if (obj is null) return false;
            if (ReferenceEquals(this, obj)) return true;
            // Requires an exact type match, so an instance of a derived type never equals a base
            // instance.
            return obj.GetType() == GetType() && Equals((VolumeUsage) obj);
        }
    }
    #endregion
}
