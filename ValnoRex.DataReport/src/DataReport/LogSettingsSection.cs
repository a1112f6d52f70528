/*
 * Defines the configuration section that holds the reporting interval. ReadConfiguration reads
 * LogTimeSpan from it and keeps DefaultInterval when the section is absent or fails to load.
 */
using System;
using System.Configuration;
using System.Diagnostics.CodeAnalysis;
using Galtarix.SAL.Common;

namespace ValnoRex.DataReport
{
	#region LogSettingsSection

	/// <summary>
	/// Provides a configuration for background report.
	/// </summary>
	/// <seealso cref="SALicBackgroundDataReport"/>
	/// <seealso cref="ConfigurationSection" />
	internal sealed class LogSettingsSection : ConfigurationSection
    {
        private const string SqLogTimeSpan = "LogTimeSpan";

        /// <summary>
        /// Four hours, the same as the attribute's "4:0:0" default, so the interval matches whether
        /// or not the section loads. Configured values outside 1 minute to 24 hours fail the
        /// validator.
        /// </summary>
        internal static readonly TimeSpan DefaultInterval = new TimeSpan(4, 0, 0);

        [ConfigurationProperty(SqLogTimeSpan, DefaultValue = "4:0:0", IsRequired = false)]
        [TimeSpanValidator(MinValueString = "00:01:00", MaxValueString = "24:00:00")]
        internal TimeSpan LogTimeSpan
        {
            get => (TimeSpan) this[StringDecoder.Decode("ᒵᓘᓐᒽᓒᓖᓎᒼᓙᓊᓗ")];
            set => this[StringDecoder.Decode("ᒵᓘᓐᒽᓒᓖᓎᒼᓙᓊᓗ")] = value;
        }

    }

    #endregion
}
