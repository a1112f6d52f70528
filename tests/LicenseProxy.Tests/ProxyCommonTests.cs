/*
 * Tests call the proxy's common library directly: Logger writing to a file set up in this
 * assembly's App.config, LicenseCrypto and LicenseUtilities for protecting and encrypting text,
 * RetryOnBusy's choice of which failures to retry and for how long, and GetAppSetting's parsing
 * with a default.
 */
using System;
using System.Configuration;
using System.IO;
using System.Net;
using System.ServiceModel;
using System.Text.RegularExpressions;
using ValnoRex;
using ValnoRex.TotalAgility.ProxyCommon;
using ValnoRex.TotalAgility.ProxyCommon.Logging;
using Xunit;

namespace LicenseProxy.Tests
{
    /// <summary>
    /// The proxy's common library (012), called as the proxy calls it.
    /// </summary>
    public class ProxyCommonTests
    {
        /// <summary>
        /// Exactly 24 characters long; the "too short" password at the end of the crypto test shows
        /// that a shorter one is rejected.
        /// </summary>
        private const string Password = "a password of 24 letters";

        [Fact]
        public void LoggerWritesTimeTaggedLinesToTheConfiguredFile()
        {
            // The log file sits beside the library assembly; its name must match the listener
            // configured in App.config.
            string logFile = Path.Combine(Path.GetDirectoryName(typeof(Logger).Assembly.Location), "proxycommon-tests.log");
            Logger log = Logger.GetTypeLogger<ProxyCommonTests>();

            using (log.StartNewActivity("activity {0}", 1))
            {
                log.LogWarning("failed {0} times", 42);
            }

            // Multiline lets ^ match any line, so the activity's own lines do not matter; the line
            // checked holds the time, the type name, the level, event id 0 and the formatted
            // message.
            Assert.Matches(new Regex(@"^\d\d:\d\d:\d\d ProxyCommonTests Warning: 0 : failed 42 times", RegexOptions.Multiline), File.ReadAllText(logFile));
        }

        [Fact]
        public void LicenseCryptoRoundTripsAndRefusesAWrongPasswordOrAlteredText()
        {
            string cipher = LicenseCrypto.EncryptToBase64("system session", Password);
            byte[] altered = Convert.FromBase64String(cipher);
            // Flips the lowest bit of the middle byte; decrypting the altered text must then
            // return null rather than throw.
            altered[altered.Length / 2] ^= 1;

            Assert.Equal("system session", LicenseCrypto.DecryptFromBase64(cipher, Password));
            Assert.Null(LicenseCrypto.DecryptFromBase64(cipher, Password + "!"));
            Assert.Null(LicenseCrypto.DecryptFromBase64(Convert.ToBase64String(altered), Password));
            Assert.Throws<ArgumentException>(() => LicenseCrypto.EncryptToBase64("system session", "too short"));
        }

        [Fact]
        public void LicenseUtilitiesProtectAndEncryptRoundTrip()
        {
            string protectedText = LicenseUtilities.Protect("session-4711");

            Assert.DoesNotContain("session-4711", protectedText);
            Assert.Equal("session-4711", LicenseUtilities.Unprotect(protectedText));
            Assert.Equal("session-4711", LicenseUtilities.Decrypt(LicenseUtilities.Encrypt("session-4711", Password), Password));
            // An empty plaintext is rejected with ArgumentException.
            Assert.Throws<ArgumentException>(() => LicenseUtilities.Encrypt("", Password));
        }

        [Fact]
        public void RetryOnBusyRetriesAnUnreachableEndpointUntilItAnswers()
        {
            int calls = 0;

            LicenseUtilities.RetryOnBusy(() =>
            {
                // The first two calls throw and the third returns, giving exactly 3 calls.
                if (++calls < 3)
                {
                    // An EndpointNotFoundException with an inner WebException is retried; the next
                    // test shows that one without it is rethrown after a single call.
                    throw new EndpointNotFoundException("down", new WebException("refused"));
                }
            }, TimeSpan.FromSeconds(10), "three calls");

            Assert.Equal(3, calls);
        }

        [Fact]
        public void RetryOnBusyRethrowsOtherFailuresAtOnceAndGivesUpAfterTheThrottleTime()
        {
            int calls = 0;
            Assert.Throws<EndpointNotFoundException>(() => LicenseUtilities.RetryOnBusy(() => { calls++; throw new EndpointNotFoundException("other"); }, TimeSpan.FromSeconds(10), "other"));
            Assert.Equal(1, calls);

            calls = 0;
            DateTime start = DateTime.Now;
            // ServerTooBusyException is retried until the 1 s throttle time has passed and is then
            // rethrown; 2 to 4 calls leaves room for the wait between tries.
            Assert.Throws<ServerTooBusyException>(() => LicenseUtilities.RetryOnBusy(() => { calls++; throw new ServerTooBusyException("busy"); }, TimeSpan.FromSeconds(1), "busy"));
            Assert.InRange(calls, 2, 4);
            Assert.True(DateTime.Now - start >= TimeSpan.FromSeconds(1));
        }

        [Fact]
        public void GetAppSettingParsesTheValueOrGivesTheDefault()
        {
            // App.config gives "ProxyCommonTests.Number" a value that parses as 42 and
            // "ProxyCommonTests.Text" one that does not; that key and the absent one both yield
            // the default 5.
            Assert.Equal(42, LicenseUtilities.GetAppSetting<int>("ProxyCommonTests.Number", int.TryParse, 5));
            Assert.Equal(5, LicenseUtilities.GetAppSetting<int>("ProxyCommonTests.Text", int.TryParse, 5));
            Assert.Equal(5, LicenseUtilities.GetAppSetting<int>("ProxyCommonTests.Missing", int.TryParse, 5));
        }
    }
}
