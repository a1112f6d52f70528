/*
 * Samples license volume counters periodically in the background and writes one usage row per
 * metered license to a database. Start reads the connection string, provider and interval from a
 * mapped configuration file and creates the single worker only when a connection string was found.
 * Each DoWork call reads the licenses through GetUsages, turns them into deltas against the
 * previous sample in LogUsages, and hands them to UsageReportWriter. Stop writes one last sample
 * with its own event name, then disposes the worker and clears it so Start can create a new one.
 */
using Galtarix.SAL.SALicImpLib;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using Galtarix.SAL.Common;
using Microsoft.Win32;
#pragma warning restore 1591

namespace ValnoRex.DataReport
{
	/// <summary>
	/// Provides an asynchronous background thread for periodical report.
	/// </summary>
	internal class SALicBackgroundDataReport : SABackgroundWorker
    {
        /// <summary>
        /// Defines the start event value.
        /// </summary>
        public const string StartEvent = nameof(Start);

        /// <summary>
        /// Defines the stop event value.
        /// </summary>
        public const string StopEvent = "Stop";

        /// <summary>
        /// Defines the log event value.
        /// </summary>
        public const string LogEvent = "Logging";

        /// <summary>
        /// License source queried on every sample. It is never null in debug builds, because the
        /// constructor asserts this.
        /// </summary>
        private readonly ILicInterfaceImp _interfaceImp;
        /// <summary>
        /// Built once from the configured connection string and provider, then reused for every
        /// write.
        /// </summary>
        private readonly UsageReportWriter _report;

        private string _machineName;
        private string _ipAddress;
        /// <summary>
        /// Previous sample keyed by license ID. It is null until the first DoWork completes, and
        /// that null is what marks the first run.
        /// </summary>
        private SortedList<int, VolumeUsage> _usages;
        /// <summary>
        /// The single running worker. Start creates it only when it is null, and Stop resets it to
        /// null.
        /// </summary>
        private static SALicBackgroundDataReport _instance;

        #region Interface.

        /// <summary>
        /// Calling it again while a worker exists does nothing. Without a usable connection string,
        /// no worker is created and reporting stays off.
        /// </summary>
        internal static void Start(ILicInterfaceImp interfaceImp)
		{
            if (_instance == null)
			{
                // Failures to read the interval section are logged inside and leave the default,
                // so only the connection string decides whether reporting starts.
                ReadConfiguration(out string sqlConnectionString, out string providerName, out TimeSpan interval);
                if (!string.IsNullOrEmpty(sqlConnectionString))
				{
                    _instance = new SALicBackgroundDataReport(interfaceImp, interval, sqlConnectionString, providerName);
                }
            }
        }

        /// <summary>
        /// Does nothing if Start never created a worker.
        /// </summary>
        internal static void Stop()
		{
            if (_instance != null)
			{
                // The worker is disposed even when the final write fails.
                try
                {
                    // The delta is taken against the last DoWork sample, but the returned list is
                    // discarded, so _usages is not updated here.
                    _instance.LogUsages(StringDecoder.Decode("ᒼᓝᓘᓙ"));
                }
                finally
                {
                    _instance.Dispose();
                    _instance = null;
                }
            }
        }

        /// <summary>
        /// delayTime is passed to the base worker as its interval, at normal thread priority.
        /// </summary>
        private SALicBackgroundDataReport(ILicInterfaceImp interfaceImp, TimeSpan delayTime, string connectionString, string providerName) : base(delayTime, ThreadPriority.Normal)
		{
            Debug.Assert(interfaceImp != null, StringDecoder.Decode("ᒷᓞᓕᓕᒉᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒉᓒᓗᒉᒼᒪᒵᓒᓌᒫᓊᓌᓔᓐᓛᓘᓞᓗᓍᒭᓊᓝᓊᒻᓎᓙᓘᓛᓝᒉᓌᓘᓗᓜᓝᓛᓞᓌᓝᓘᓛ"));
            _interfaceImp = interfaceImp;
            _report = new UsageReportWriter(connectionString, providerName);
            // Called only after both fields are assigned, because the work methods read them.
            OnStart();
        }

        #endregion

        /// <summary>
        /// Builds a fresh sample with Usage left at 0. LogUsages fills in the deltas afterwards.
        /// </summary>
        private SortedList<int, VolumeUsage> GetUsages()
        {
            DateTime datetime = DateTime.Now;
            string serialNumber = _interfaceImp.GetDisplayAscentSerialNumber();
            SortedList<int, VolumeUsage> usagesList = new SortedList<int, VolumeUsage>();
            // If the count is zero or negative, the loop does not run and an empty list is
            // returned.
            int licenseCount = _interfaceImp.GetLicenseCount();
            for (int i = 0; i < licenseCount; i++)
            {
                CLicenseInfoImp infoImp = _interfaceImp.GetLicenseInfoFromIndex(i);
                using (new SAComDisposer(infoImp))
                {
                    // Licenses with no positive absolute or periodic maximum are not metered and
                    // get no row.
                    if (infoImp.AbsoluteVolumeMax <= 0 && infoImp.PeriodicVolumeMax <= 0) continue;
                    // Negative counters are clamped to zero before summing. For example, periodic
                    // 40 and absolute -3 give a CurrentVolume of 40.
                    long periodicVolumeCurrent = infoImp.PeriodicVolumeCurrent > 0 ? infoImp.PeriodicVolumeCurrent : 0;
                    long absoluteVolumeCurrent = infoImp.AbsoluteVolumeCurrent > 0 ? infoImp.AbsoluteVolumeCurrent : 0;
                    // SortedList.Add throws on a duplicate key, so two licenses with the same ID
                    // would abort the sample. The row time is in UTC, and LogInterval stores the
                    // base worker's polling interval in ticks.
                    usagesList.Add(infoImp.ID, new VolumeUsage {
                        ReportDatetime = DateTime.UtcNow,
                        SerialNumber = serialNumber,
                        MachineName = GetMachineName(),
                        IpAddress = GetIpAddress(),
                        LicenseId = infoImp.ID,
                        LicenseName = infoImp.Name,
                        Usage = 0,
                        CurrentVolume = periodicVolumeCurrent + absoluteVolumeCurrent,
                        LogInterval = m_oPollingInterval.Ticks
                    });
                }
            }
            return usagesList;
        }

        #region SABackgroundWorker.
        /// <summary>
        /// Exceptions from the background thread are only logged here.
        /// </summary>
        protected override void HandleException(Exception exception) => DiagnosticLog.Error(exception);

        protected override string GetBackgroundThreadName() => StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒉᒼᓎᓛᓟᓎᓛᒉᒫᓊᓌᓔᓐᓛᓘᓞᓗᓍᒉᒭᓊᓝᓊᒻᓎᓙᓘᓛᓝ");

        protected override bool DoWork()
		{
            // The first run (_usages still null) uses a formatted event that includes the polling
            // interval. Every later run uses a fixed event name.
            string logEvent = _usages == null ? string.Format(StringDecoder.Decode("ᓤᒙᓦᒉᒑᓤᒚᓦᒒ"), StringDecoder.Decode("ᒼᓝᓊᓛᓝ"), m_oPollingInterval) : StringDecoder.Decode("ᒵᓘᓐᓐᓒᓗᓐ");
            // Replacing _usages only after LogUsages returns keeps the old sample available as the
            // baseline inside it. If the write throws, the baseline stays the same.
            _usages = LogUsages(logEvent);
            return false;
        } 
        #endregion

        /// <summary>
        /// The returned list becomes the next baseline when DoWork stores it.
        /// </summary>
        private SortedList<int, VolumeUsage> LogUsages(string logEvent)
        {
            SortedList<int, VolumeUsage> usagesList = GetUsages();
            // On the first sample there is no baseline, so every Usage stays 0.
            if (_usages != null)
			{
                foreach (KeyValuePair<int, VolumeUsage> volumeUsage in usagesList)
                {
                    // Usage is the current volume minus the previous sample for the same ID. For
                    // example, 120 earlier and 150 now give 30. A license missing from the
                    // baseline reports its whole CurrentVolume. If a counter goes down, the result
                    // is negative.
                    volumeUsage.Value.Usage = _usages.ContainsKey(volumeUsage.Key) ? volumeUsage.Value.CurrentVolume - _usages[volumeUsage.Key].CurrentVolume : volumeUsage.Value.CurrentVolume;
                }
            }
            // An empty list is still passed on. The writer then commits a transaction with no
            // rows.
            _report.WriteReportData(logEvent, usagesList.Values);
            return usagesList;
        }

        /// <summary>
        /// Retrieves the entry from the registry.
        /// And validate it.
        /// </summary>
        /// <exception cref="System.Security.SecurityException">The user does not have the permissions required to read the key.</exception>
        /// <returns>The path if a valid path in the registry exist. A default path (if no entry or registry missing) will be returned.</returns>
        private static string GetConfigurationPath()
        {
            // The default is the directory of the executing assembly, taken from its CodeBase URI.
            string path = Path.GetDirectoryName(new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath);
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(StringDecoder.Decode("ᒼᓘᓏᓝᓠᓊᓛᓎᓅᒴᓘᓏᓊᓡᓅᒼᒪᒵᓒᓌ"), false))
            {
                if (key != null)
                {
                    string sValue = (string)key.GetValue(StringDecoder.Decode("ᒭᓊᓝᓊᒻᓎᓙᓘᓛᓝᒹᓊᓝᓑ"));
                    if (!string.IsNullOrEmpty(sValue))
                    {
                        // A registry value that is not an existing directory falls through to the
                        // warning and keeps the default.
                        if (Directory.Exists(sValue))
                        {
                            FileAttributes attr = File.GetAttributes(sValue);

                            if (attr.HasFlag(FileAttributes.Directory))
                            {
                                path = sValue;
                                DiagnosticLog.Trace(DiagnosticLog.LogType.Information, StringDecoder.Decode("ᒯᓘᓞᓗᓍᒉᒭᓊᓝᓊᒉᒻᓎᓙᓘᓛᓝᒉᓌᓘᓗᓏᓒᓐᓞᓛᓊᓝᓒᓘᓗᒉᓙᓊᓝᓑᒉ") + path);
                                return path;
                            }
                        }
                        DiagnosticLog.Trace(DiagnosticLog.LogType.Warning, StringDecoder.Decode("ᒲᓗᓟᓊᓕᓒᓍᒉᒭᓊᓝᓊᒉᒻᓎᓙᓘᓛᓝᒉᓌᓘᓗᓏᓒᓐᓞᓛᓊᓝᓒᓘᓗᒉᓙᓊᓝᓑᒉ") + sValue + StringDecoder.Decode("ᒗᒉᒾᓜᓎᒉᓍᓎᓏᓊᓞᓕᓝᒉᓙᓊᓝᓑᒣᒉ") + path);
                    }
                    else
                    {
                        DiagnosticLog.Trace(DiagnosticLog.LogType.Information, StringDecoder.Decode("ᒷᓘᒉᒭᓊᓝᓊᒉᒻᓎᓙᓘᓛᓝᒉᓌᓘᓗᓏᓒᓐᓞᓛᓊᓝᓒᓘᓗᒉᓙᓊᓝᓑᒉᓏᓘᓞᓗᓍᒗᒉᒾᓜᓎᒉᓍᓎᓏᓊᓞᓕᓝᒉᓙᓊᓝᓑᒣᒉ") + path);
                    }
                }
            }
            return path;
        }

        /// <summary>
        /// Every out value is set before anything else, so the caller always gets the defaults when
        /// the file, section or entry is missing.
        /// </summary>
        private static void ReadConfiguration(out string connectionString, out string providerName, out TimeSpan interval)
        {
            connectionString = null;
            providerName = null;
            interval = LogSettingsSection.DefaultInterval;

            string configPath = GetConfigurationPath();
            if (configPath != null)
            {
                // The file name is fixed and combined with the resolved directory. No other
                // location is tried.
                ExeConfigurationFileMap exeConfiguration = new ExeConfigurationFileMap { ExeConfigFilename = Path.Combine(configPath, StringDecoder.Decode("ᒴᒼᒪᒵᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒗᓌᓘᓗᓏᓒᓐ")) };
                DiagnosticLog.Trace(StringDecoder.Decode("ᒮᓡᓎᒬᓘᓗᓏᓒᓐᒯᓒᓕᓎᓗᓊᓖᓎᒦ") + exeConfiguration.ExeConfigFilename, StringDecoder.Decode("ᒬᒣᓅᒵᓒᓌᒵᓘᓐᒗᓝᓡᓝ"));
                Configuration config = ConfigurationManager.OpenMappedExeConfiguration(exeConfiguration, ConfigurationUserLevel.None);
                // HasFile is false when the mapped file does not exist, and then everything stays
                // at its default.
                if (config.HasFile)
                {
                    ConnectionStringsSection connectionStringsSection = config.ConnectionStrings;
                    if (connectionStringsSection != null)
                    {
                        ConnectionStringSettings connectionStringSettings = connectionStringsSection.ConnectionStrings[StringDecoder.Decode("ᒻᓎᓙᓘᓛᓝᒭᓊᓝᓊᓋᓊᓜᓎ")];
                        if (connectionStringSettings != null)
                        {
                            connectionString = connectionStringSettings.ConnectionString;
                            providerName = connectionStringSettings.ProviderName;
                        }
                    }

                    // A broken or wrongly typed section, including a failed cast or an interval
                    // outside the validator's range, is logged here and leaves the default
                    // interval.
                    try
                    {
                        LogSettingsSection section = (LogSettingsSection) config.GetSection(StringDecoder.Decode("ᒵᓘᓐᒼᓎᓝᓝᓒᓗᓐᓜᒼᓎᓌᓝᓒᓘᓗ"));
                        if (section != null)
                        {
                            interval = section.LogTimeSpan;
                            SAEventLogger.WriteToEventLog(string.Format(StringDecoder.Decode("ᒵᓘᓐᒲᓗᓝᓎᓛᓟᓊᓕᒉᒦᒉᓤᒙᓦ"), interval), EventLogEntryType.Information);
                        }
                    }
                    catch (Exception ex)
                    {
                        DiagnosticLog.Error(ex);
                    }
                }
            }
            // The value given to the trace is chosen by whether the connection string is empty.
            string loggedConnectionString = string.IsNullOrEmpty(connectionString) ? connectionString : "****";
            DiagnosticLog.Trace(string.Format(StringDecoder.Decode("ᓌᓘᓗᓗᓎᓌᓝᓒᓘᓗᒼᓝᓛᓒᓗᓐᒉᒦᒉᓤᒙᓦᒕᒉᓒᓗᓝᓎᓛᓟᓊᓕᒉᒦᒉᓤᒚᓦ"), loggedConnectionString, interval), StringDecoder.Decode("ᒬᒣᓅᒵᓒᓌᒵᓘᓐᒗᓝᓡᓝ"));
        }

        /// <summary>
        /// Reads the name once and caches it. If the read throws, the field stays null, so the next
        /// call tries again.
        /// </summary>
        private string GetMachineName()
        {
            if (string.IsNullOrEmpty(_machineName))
            {
                try
                {
                    _machineName = Environment.MachineName;
                }
                catch (Exception ex)
                {
                    Debug.Print(ex.Message);
                }
            }
            return _machineName;
        }

        /// <summary>
        /// Caches the first IPv4 address of the local host name, or an empty string when there is
        /// none. An empty result is not treated as cached, so the lookup runs again on each call.
        /// </summary>
        private string GetIpAddress()
        {
            if (string.IsNullOrEmpty(_ipAddress))
            {
                try
                {
                    System.Net.IPAddress[] allAddresses = System.Net.Dns.GetHostAddresses(System.Net.Dns.GetHostName());
                    // Only InterNetwork (IPv4) addresses are considered, and the first in DNS
                    // order wins.
                    System.Net.IPAddress address = allAddresses.FirstOrDefault(i => i.AddressFamily == System.Net.Sockets.AddressFamily.InterNetwork);
                    _ipAddress = address?.ToString() ?? string.Empty;
                }
                catch (Exception ex)
                {
                    Debug.Print(ex.Message);
                }
            }
            return _ipAddress;
        }
    }
}
