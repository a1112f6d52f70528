/*
 * Checks the usage report three ways. Starting and stopping a RunningServer creates and then
 * clears the report's static singleton. The writer puts one row per usage record into the
 * configured table, with the event name and the checksum. The checksum changes with the serial and
 * the usage but not with the machine or licence names. Usage builds one fixed record, so each test
 * changes only the field it is about.
 */
using System;
using System.Data.Common;
using System.Globalization;
using System.Reflection;
using LicenseServerHost;
using ValnoRex;
using ValnoRex.DataReport;
using Xunit;

namespace LicenseServer.Tests
{
    /// <summary>
    /// The usage report, writing into the PostgreSQL database that its configuration file names (laid
    /// out, with the report's table, by the example host's code).
    /// </summary>
    public class UsageReportTests
    {
        /// <summary>
        /// Every field has a fixed value, so two records built with the same serial give equal
        /// checksums unless a test changes a field afterwards.
        /// </summary>
        private static VolumeUsage Usage(string strSerial) => new VolumeUsage
        {
            ReportDatetime = new DateTime(2024, 5, 1, 12, 0, 0),
            SerialNumber = strSerial,
            MachineName = "pc1",
            IpAddress = "127.0.0.1",
            LicenseId = 7,
            LicenseName = "Pages",
            Usage = 30,
            CurrentVolume = 150,
            LogInterval = TimeSpan.FromHours(4).Ticks
        };

        [Fact]
        public void ServerStartsTheReportFromItsConfigurationAndStopsIt()
        {
            // The singleton is read through reflection from the private static field. It must be
            // non-null while the server runs and null once Dispose has called Stop.
            FieldInfo instance = typeof(SALicBackgroundDataReport).GetField("_instance", BindingFlags.NonPublic | BindingFlags.Static);
            using (new RunningServer())
            {
                Assert.NotNull(instance.GetValue(null));
            }
            Assert.Null(instance.GetValue(null));
        }

        [Fact]
        public void WriterStoresEachUsageWithEventAndChecksum()
        {
            // A fresh serial per run keeps the SELECT from matching rows left by other runs, and
            // the DELETE at the end removes only this test's row.
            string strSerial = "TEST-" + Guid.NewGuid().ToString("N").Substring(0, 12);
            VolumeUsage usage = Usage(strSerial);
            // Called here because this test writes without starting a RunningServer, whose static
            // constructor also calls it.
            UsageReportSetup.Prepare();

            new UsageReportWriter(UsageReportSetup.ConnectionString, UsageReportSetup.ProviderName).WriteReportData("Test", new[] { usage });

            using (DbConnection connection = UsageReportSetup.Open())
            {
                DbCommand command = connection.CreateCommand();
                command.CommandText = $"SELECT * FROM {UsageReportSetup.Table} WHERE {UsageReportSetup.Columns[1]} = @serial";
                command.Parameters.AddWithValue("@serial", strSerial);
                using (DbDataReader reader = command.ExecuteReader())
                {
                    Assert.True(reader.Read());
                    object[] aoRow = new object[reader.FieldCount];
                    reader.GetValues(aoRow);
                    // The expected row follows the table's column order: the report time as an
                    // invariant-culture string, usage and volume read back as longs, the event
                    // name passed to WriteReportData, then the interval ticks and the checksum.
                    // The second Read shows that exactly one row was written.
                    Assert.Equal(new object[] { usage.ReportDatetime.ToString(CultureInfo.InvariantCulture), strSerial, "pc1", "127.0.0.1", 7, "Pages", 30L, 150L, "Test", usage.LogInterval, usage.CalculateChecksum() }, aoRow);
                    Assert.False(reader.Read());
                }
                command.CommandText = $"DELETE FROM {UsageReportSetup.Table} WHERE {UsageReportSetup.Columns[1]} = @serial";
                command.ExecuteNonQuery();
            }
        }

        [Fact]
        public void ChecksumCoversTheReportValuesButNotTheNames()
        {
            long lChecksum = Usage("S1").CalculateChecksum();
            VolumeUsage renamed = Usage("S1");
            renamed.MachineName = "pc2";
            renamed.LicenseName = "Other";
            VolumeUsage moreUsed = Usage("S1");
            moreUsed.Usage = 31;

            Assert.Equal(lChecksum, renamed.CalculateChecksum());
            Assert.NotEqual(lChecksum, moreUsed.CalculateChecksum());
            Assert.NotEqual(lChecksum, Usage("S2").CalculateChecksum());
        }
    }
}
