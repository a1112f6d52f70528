using System;
using System.Configuration;
using System.Data.Common;
using System.IO;
using System.Reflection;
using ValnoRex;
using ValnoRex.DataReport;
using Xunit;

namespace LicenseServer.Tests
{
    /// <summary>
    /// The usage report, writing into the PostgreSQL database that its shipped KSALConnection.config names.
    /// </summary>
    public class UsageReportTests
    {
        private static readonly ConnectionStringSettings sm_oReportDatabase = ConfigurationManager.OpenMappedExeConfiguration(
            new ExeConfigurationFileMap { ExeConfigFilename = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KSALConnection.config") },
            ConfigurationUserLevel.None).ConnectionStrings.ConnectionStrings["ReportDatabase"];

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
            string strSerial = "TEST-" + Guid.NewGuid().ToString("N").Substring(0, 12);
            VolumeUsage usage = Usage(strSerial);

            new UsageReportWriter(sm_oReportDatabase.ConnectionString, sm_oReportDatabase.ProviderName).WriteReportData("Logging", new[] { usage });

            using (DbConnection connection = DbProviderFactories.GetFactory(sm_oReportDatabase.ProviderName).CreateConnection())
            {
                connection.ConnectionString = sm_oReportDatabase.ConnectionString;
                connection.Open();
                DbCommand command = connection.CreateCommand();
                command.CommandText = "SELECT Event, Usage, CurrentVolume, CheckSum FROM Usages WHERE SerialNumber = @serial";
                command.Parameters.AddWithValue("@serial", strSerial);
                using (DbDataReader reader = command.ExecuteReader())
                {
                    Assert.True(reader.Read());
                    Assert.Equal(("Logging", 30L, 150L, usage.CalculateChecksum()), (reader.GetString(0), reader.GetInt64(1), reader.GetInt64(2), reader.GetInt64(3)));
                    Assert.False(reader.Read());
                }
                command.CommandText = "DELETE FROM Usages WHERE SerialNumber = @serial";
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
