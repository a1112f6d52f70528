using Galtarix.Capture.Reporting;
using Xunit;

namespace CaptureAdministration.Tests
{
    public class ReportingTests
    {
        /// <summary>
        /// Global reads the configuration once per process, so one test covers both switches.
        /// </summary>
        [Fact]
        public void ReportingAndAdminAuditSwitchesAreReadFromACConfig()
        {
            using (Site oSite = new Site())
            {
                oSite.WriteConfig("<ACConfig><Reporting Enable=' 1 '/><UserTracking EnableAdminAudit='0'/></ACConfig>");

                Assert.True(Global.ReportingEnabled());
                Assert.False(Global.AdminAuditEnabled());
            }
        }
    }
}
