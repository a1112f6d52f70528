/*
 * Tests exercise the pieces under the licence server's jobs on their own: LicenseSessionManager
 * sharing and releasing hosts, SALicInterface's idle-connection cleanup, read through a private
 * field by reflection, its translation of engine errors and its masking of text, LicenseWarnings'
 * repeat filter and the HMAC-SHA256 signer. LicenseServerTests.Host builds the host keys used
 * here.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;
using Galtarix.SAL.Server;
using Galtarix.SAL.Server.Constants;
using ValnoRex;
using Xunit;

namespace LicenseServer.Tests
{
    /// <summary>
    /// The session bookkeeping, error translation, warning rate limit and signer that the server's
    /// jobs rest on.
    /// </summary>
    public class LicenseRulesTests
    {
        /// <summary>
        /// Every session is on machine "pc1"; the last two strings are always empty.
        /// </summary>
        private static SALicSession Session(int nSessionID, int nInstanceID, bool bMerge, string strClusterID = "", string strUser = "") =>
            new SALicSession("pc1", nSessionID, nInstanceID, bMerge, strClusterID, strUser, "", "");

        [Fact]
        public void MergeSessionsShareTheMachinesHostAndOnlyVirtualHostsCount()
        {
            List<int> counts = new List<int>();
            List<string> closed = new List<string>();
            // counts receives the manager's count reports; after all four hosts exist the test
            // expects exactly one report, the value 0.
            LicenseSessionManager manager = new LicenseSessionManager(null, counts.Add, "pc1");
            manager.AddSessionsClosedHandler((sender, e) => closed.Add(e.MachineKey));
            // Three merge sessions with instances 0, 1 and 2, then one non-merge session with
            // instance 1.
            SALicSession[] sessions = { Session(0, 0, true), Session(3, 1, true, "", "ann"), Session(0, 2, true, "", "bob"), Session(4, 1, false, "", "eve") };

            SessionReferenceTracker[] hosts = Array.ConvertAll(sessions, manager.GetOrCreateHost);

            Assert.Same(hosts[0], hosts[1]);
            Assert.Same(hosts[1], hosts[2]);
            Assert.NotSame(hosts[0], hosts[3]);
            Assert.Equal(new[] { 0 }, counts);
            for (int i = 0; i < sessions.Length; i++)
            {
                // Checked before each release, so no release but the last may raise the closed
                // event; all four releases together raise it exactly once, for machine "pc1".
                Assert.Empty(closed);
                hosts[i].ReleaseSessionReference(sessions[i]);
            }
            Assert.Equal(new[] { "pc1" }, closed);
        }

        [Fact]
        public void ClusterSessionsShareOneHostThatTheirReleaseKeeps()
        {
            LicenseSessionManager manager = new LicenseSessionManager(null, _ => { }, "pc1");
            SALicSession ann = Session(1, 1, false, "c1", "ann");
            SessionReferenceTracker host = manager.GetOrCreateHost(ann);

            // The same cluster id gives the same host even with a different session id and user.
            Assert.Same(host, manager.GetOrCreateHost(Session(2, 1, false, "c1", "bob")));
            host.ReleaseSessionReference(ann);
            // After ann's release the cluster host can still be found by ann's HostKey.
            Assert.Same(host, manager.FindHost(ann.HostKey));
            // Without the cluster id the same session has a key for which no host exists.
            Assert.Null(manager.FindHost(Session(2, 1, false, "", "bob").HostKey));
        }

        [Fact]
        public void CleanupDisposesConnectionsIdleForMoreThanTwentyMinutesAndDropsTheirHosts()
        {
            SALicInterface server = new SALicInterface();
            // Background workers are not started, so the test calls LicConnectionCleanup itself.
            server.InitWithoutBackgroundWorkers(false, 10000);
            long lIdleKey = -1, lBusyKey = -1;
            Guid oBootGuid = Guid.Empty;
            server.GetLicSrvKey(LicenseServerTests.Host("idle"), "capture", ref lIdleKey, ref oBootGuid);
            server.GetLicSrvKey(LicenseServerTests.Host("busy"), "capture", ref lBusyKey, ref oBootGuid);
            // Read by reflection; renaming m_oLicConnections breaks this test.
            ConcurrentDictionary<long, LicConnection> connections = (ConcurrentDictionary<long, LicConnection>)typeof(SALicInterface)
                .GetField("m_oLicConnections", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(server);
            // 21 minutes ago is past the twenty-minute idle limit, while the busy connection keeps
            // its fresh time.
            connections[lIdleKey].LastUsed = DateTime.Now.AddMinutes(-21);

            server.LicConnectionCleanup();

            // Only the busy connection and the host keyed "busy" remain.
            Assert.Equal(new[] { lBusyKey }, connections.Keys);
            Assert.Equal(new[] { "busy" }, server.m_oHostMap.Keys);
            server.Shutdown();
        }

        [Fact]
        public void EngineErrorsBecomeSalCodesWithTheClientsResponse()
        {
            ILicInterfaceImp engine = new LicInterfaceImp();
            // The test expects this HRESULT to become error 8023 with a non-fatal response, a
            // generic COM failure to become the COM error with a fatal response, and any other
            // exception the unknown error.
            SALicSrvException notFound = Assert.Throws<SALicSrvException>(() => SALicInterface.ThrowLicSrvException(this, new COMException("not found", unchecked((int)0x80041F57)), engine));
            SALicSrvException com = Assert.Throws<SALicSrvException>(() => SALicInterface.ThrowLicSrvException(this, new COMException("failed", unchecked((int)0x80004005)), engine));
            SALicSrvException other = Assert.Throws<SALicSrvException>(() => SALicInterface.ThrowLicSrvException(this, new InvalidOperationException(), engine));

            Assert.Equal((8023, SALicClientErrResponseEnum.EDRT_PREV_NON_FATAL_ERROR), (notFound.Error, notFound.ClientResponse));
            Assert.Equal(((int)SALogErrorEnum.LIC_SERVER_ERROR_COM, SALicClientErrResponseEnum.EDRT_FATAL_ERROR), (com.Error, com.ClientResponse));
            Assert.Equal((int)SALogErrorEnum.LIC_SERVER_ERROR_UNKNOWN, other.Error);
        }

        [Fact]
        public void MaskTextHidesMachineAddressHostAndUserValues()
        {
            // Each listed key keeps its name, and its "=value" up to the next ';' becomes "<=
            // MASKED =>"; NAME and the trailing text pass unchanged.
            Assert.Equal("NAME=a;MACHINENAME<= MASKED =>;IP<= MASKED =>;hostkey<= MASKED =>;USERUNIQUENAME<= MASKED =>;x",
                SALicInterface.MaskText("NAME=a;MACHINENAME=pc1;IP=10.0.0.1;hostkey=h;USERUNIQUENAME=u;x"));
        }

        [Fact]
        public void WarningsRepeatOnlyForAHigherStateOrWhenTheDataChanged()
        {
            List<string> warnings = new List<string>();
            // The sink is static, so the finally block removes it and other tests then get no
            // warnings here.
            LicenseWarnings.AddWarningSink(warnings.Add);
            try
            {
                // With id 9101, state 5 is logged, the repeated 5 and the lower 4 are dropped, and
                // the higher 6 is logged.
                LicenseWarnings.LogWarning(9101, 5);
                LicenseWarnings.LogWarning(9101, 5);
                LicenseWarnings.LogWarning(9101, 4);
                LicenseWarnings.LogWarning(9101, 6);
                // The repeated "expires soon" is dropped; "activation changed", logged with true,
                // goes through.
                LicenseWarnings.LogWarningMessage(9102, "expires soon");
                LicenseWarnings.LogWarningMessage(9102, "expires soon");
                LicenseWarnings.LogWarningMessage(9102, "activation changed", true);
            }
            finally
            {
                LicenseWarnings.RemoveWarningSink(warnings.Add);
            }

            Assert.Equal(new[] { "License validation failed. Error Id=9101;5", "License validation failed. Error Id=9101;6", "expires soon", "activation changed" }, warnings);
        }

        [Fact]
        public void SignerComputesHmacSha256OfCrLfText()
        {
            // RFC 4231, test case 2.
            Assert.Equal("5BDCC146BF60754E6A042426089575C75A003F089D2739839DEC58B964EC3843", LicCryptHMACSHA256.ComputeSignature("what do ya want for nothing?", "Jefe"));
            // "\r\n" and "\n" give the same signature, so CR LF is treated as LF before hashing.
            Assert.Equal(LicCryptHMACSHA256.ComputeSignature("a\r\nb", "key"), LicCryptHMACSHA256.ComputeSignature("a\nb", "key"));
        }
    }
}
