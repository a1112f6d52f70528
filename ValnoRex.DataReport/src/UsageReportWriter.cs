/*
 * Writes a batch of usage samples to a database through a DbProviderFactory chosen by provider
 * name. Each call stamps every sample with the event name and inserts one parameterised row per
 * sample inside a single transaction. The whole connection, insert and commit sequence runs inside
 * a transient-fault retry policy. If usages is null, nothing is written.
 */
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
#pragma warning restore 1591

namespace ValnoRex
{
	using DataReport;

	/// <summary>
	/// Provides encapsulation for the configuration and operations for background data report.
	/// </summary>
	/// <seealso cref="SALicBackgroundDataReport"/>
	internal class UsageReportWriter
    {
        /// <summary>
        /// Connection string passed to the provider's connection on every retry attempt.
        /// </summary>
        private readonly string _connectionString;
        private readonly DbProviderFactory _providerFactory;

        /// <summary>
        /// An empty provider name keeps SqlClient; any other names a registered ADO.NET provider.
        /// </summary>
        internal UsageReportWriter(string connectionString, string providerName)
        {
            _connectionString = connectionString;
            // DbProviderFactories.GetFactory throws for a name that is not registered, so a bad
            // provider name makes the constructor, and Start with it, fail.
            _providerFactory = string.IsNullOrEmpty(providerName) ? SqlClientFactory.Instance : DbProviderFactories.GetFactory(providerName);
        }

        #region Interface methods.

        internal virtual void WriteReportData(string startStopEvent, IEnumerable<VolumeUsage> usages)
        {
            if (usages != null)
            {
                // The samples are materialised once, so each retry attempt walks the same objects
                // instead of enumerating the source again.
                VolumeUsage[] volumeUsages = usages as VolumeUsage[] ?? System.Linq.Enumerable.ToArray(usages);
                // Each attempt opens a new connection and starts a new transaction, so a retried
                // batch is inserted in full and not in part.
                Microsoft.Practices.EnterpriseLibrary.TransientFaultHandling.RetryPolicy retryPolicy = RetryPolicyFactory.Create();
                retryPolicy.ExecuteAction(() =>
                {
                    using (DbConnection objConnection = _providerFactory.CreateConnection())
                    {
                        objConnection.ConnectionString = _connectionString;
                        objConnection.Open();
                        // All rows are committed together. If an insert throws, Commit is never
                        // reached, the connection is disposed, and the retry policy decides
                        // whether to run the batch again.
                        DbTransaction transaction = objConnection.BeginTransaction();
                        foreach (VolumeUsage volumeUsage in volumeUsages)
                        {
                            string sDatetime = volumeUsage.ReportDatetime.ToString(System.Globalization.CultureInfo.InvariantCulture);
                            // The event is stored on the sample before the checksum is computed,
                            // because CalculateChecksum includes Event among its inputs.
                            volumeUsage.Event = startStopEvent;
                            using (DbCommand objCommand = objConnection.CreateCommand())
                            {
                                objCommand.Transaction = transaction;
                                objCommand.CommandText = StringDecoder.Decode("ᒲᒷᒼᒮᒻᒽᒉᒲᒷᒽᒸᒉᒾᓜᓊᓐᓎᓜᒑᒭᓊᓝᓎᒽᓒᓖᓎᒕᒼᓎᓛᓒᓊᓕᒷᓞᓖᓋᓎᓛᒕᒶᓊᓌᓑᓒᓗᓎᒷᓊᓖᓎᒕᒲᒹᒪᓍᓍᓛᓎᓜᓜᒕᒵᓒᓌᓎᓗᓜᓎᒲᓍᒕᒵᓒᓌᓎᓗᓜᓎᒷᓊᓖᓎᒕᒾᓜᓊᓐᓎᒕᒬᓞᓛᓛᓎᓗᓝᒿᓘᓕᓞᓖᓎᒕᒮᓟᓎᓗᓝᒕᒵᓘᓐᒲᓗᓝᓎᓛᓟᓊᓕᒕᒬᓑᓎᓌᓔᒼᓞᓖᒒᒉᒿᒪᒵᒾᒮᒼᒑᒩᓍᓝᒕᒉᒩᒼᓎᓛᓒᓊᓕᒷᓞᓖᓋᓎᓛᒕᒉᒩᒶᓊᓌᓑᓒᓗᓎᒷᓊᓖᓎᒕᒉᒩᒲᓙᒪᓍᓍᓛᓎᓜᓜᒕᒉᒩᒵᓒᓌᓎᓗᓜᓎᒲᓍᒕᒉᒩᒵᓒᓌᓎᓗᓜᓎᒷᓊᓖᓎᒕᒉᒩᒾᓜᓊᓐᓎᒕᒉᒩᒬᓞᓛᓛᓎᓗᓝᒿᓘᓕᓞᓖᓎᒕᒉᒩᒮᓟᓎᓗᓝᒕᒉᒩᒵᓘᓐᒲᓗᓝᓎᓛᓟᓊᓕᒕᒉᒩᒬᓑᓎᓌᓔᓜᓞᓖᒒ");
                                // The timestamp is sent as an invariant-culture string, not as a
                                // DateTime value.
                                objCommand.Parameters.AddWithValue(StringDecoder.Decode("ᒩᓍᓝ"), sDatetime);
                                objCommand.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒼᓎᓛᓒᓊᓕᒷᓞᓖᓋᓎᓛ"), volumeUsage.SerialNumber);
                                objCommand.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒶᓊᓌᓑᓒᓗᓎᒷᓊᓖᓎ"), volumeUsage.MachineName);
                                objCommand.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒲᓙᒪᓍᓍᓛᓎᓜᓜ"), volumeUsage.IpAddress);
                                objCommand.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒵᓒᓌᓎᓗᓜᓎᒲᓍ"), volumeUsage.LicenseId);
                                objCommand.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒵᓒᓌᓎᓗᓜᓎᒷᓊᓖᓎ"), volumeUsage.LicenseName);
                                objCommand.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒾᓜᓊᓐᓎ"), volumeUsage.Usage);
                                objCommand.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒬᓞᓛᓛᓎᓗᓝᒿᓘᓕᓞᓖᓎ"), volumeUsage.CurrentVolume);
                                objCommand.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒮᓟᓎᓗᓝ"), volumeUsage.Event);
                                objCommand.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒵᓘᓐᒲᓗᓝᓎᓛᓟᓊᓕ"), volumeUsage.LogInterval);
                                // The checksum is computed from the current field values when the
                                // row is written. The CheckSum property itself is left unchanged.
                                objCommand.Parameters.AddWithValue(StringDecoder.Decode("ᒩᒬᓑᓎᓌᓔᓜᓞᓖ"), volumeUsage.CalculateChecksum());

                                objCommand.ExecuteNonQuery();
                            }
                        }
                        // Committing once per batch makes a sample visible only when every one of
                        // its rows has been inserted.
                        transaction.Commit();
                    }
                });
            }
        }

        #endregion
    }
}
