/*
 * Each test starts a RunningServer in a using block and reaches it over .NET Remoting through
 * Activator.GetObject, over WCF through a BasicHttpBinding channel, over REST through WebClient,
 * or through server.Interface directly. A client first gets a key and boot guid from GetLicSrvKey,
 * then runs operations with them. The engine refuses every licence, so feature requests end in
 * LicNotFound. Errors arrive as serialized SALicSrvException bytes over Remoting, through a ref
 * SALicSrvExceptionWcf in the WCF "WithException" calls, or as FaultException from Execute2.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.ServiceModel;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.Server;
using Galtarix.SAL.Server.Constants;
using Xunit;

namespace LicenseServer.Tests
{
    /// <summary>
    /// The licence server's jobs, from clients over Remoting, WCF and REST, behind the refusing
    /// licence engine.
    /// </summary>
    public class LicenseServerTests
    {
        private const int LicNotFound = (int)SALogErrorEnum.LIC_SERVER_ERROR_LIC_NOT_FOUND;

        /// <summary>
        /// Internal so LicenseRulesTests can build host keys; session id 0, no cluster id, and the
        /// last two strings empty.
        /// </summary>
        internal static string Host(string strMachine, int nInstance = 0, bool bMerge = true, string strUser = "") =>
            new SALicSession(strMachine, 0, nInstance, bMerge, "", strUser, "", "").HostKey;

        /// <summary>
        /// Remoting calls return an error as serialized bytes and null on success, which the tests
        /// assert with Assert.Null.
        /// </summary>
        private static SALicSrvException Error(byte[] abError) => (SALicSrvException)SALicObjectSerializer.DeserializeObject(abError);

        /// <summary>
        /// Binds to the address the running server reports for ISALicInterface.
        /// </summary>
        private static ChannelFactory<ISALicInterface> WcfClient(RunningServer server) =>
            new ChannelFactory<ISALicInterface>(new BasicHttpBinding(), new EndpointAddress(server.Address<ISALicInterface>()));

        [Fact]
        public void RemotingClientConnectsPingsAndIsRefusedEveryLicence()
        {
            using (RunningServer server = new RunningServer())
            {
                ILicInterface client = (ILicInterface)Activator.GetObject(typeof(ILicInterface), server.RemotingUrl);
                long lKey = -1;
                Guid oBootGuid = Guid.Empty;

                Assert.Null(client.GetLicSrvKey(Host("station1"), "capture", ref lKey, ref oBootGuid));
                // Ping returns the boot guid that GetLicSrvKey filled in.
                Assert.Equal(oBootGuid, client.Ping());

                object oReturn = null;
                object[] oRefArgs = null;
                // Feature 5 is refused with LicNotFound and a non-fatal response that lets the
                // client continue.
                SALicSrvException refused = Error(client.Execute(lKey, oBootGuid, LicOperationEnum.LIC_OPERATION_REQUEST_FEATURE_LICENSE, new object[] { 5 }, ref oReturn, ref oRefArgs));
                Assert.Equal(LicNotFound, refused.Error);
                Assert.Equal(SALicClientErrResponseEnum.EDRT_PREV_NON_FATAL_ERROR, refused.ClientResponse);

                Assert.Null(client.Execute(lKey, oBootGuid, LicOperationEnum.LIC_OPERATION_GET_LICENSE_INFO_ALL, null, ref oReturn, ref oRefArgs));
                // Licence info comes back in oRefArgs as one ServerData with no hosts; the used
                // machines come in oReturn as an empty array.
                Assert.Empty(Assert.IsType<ServerData>(Assert.Single(oRefArgs)).Hosts);
                Assert.Null(client.Execute(lKey, oBootGuid, LicOperationEnum.LIC_OPERATION_GET_USED_LICENSE_MACHINES, null, ref oReturn, ref oRefArgs));
                Assert.Empty((string[])oReturn);
            }
        }

        [Fact]
        public void WcfClientIsRefusedEveryLicenceAndExecute2DisposesTheConnectionItOpened()
        {
            using (RunningServer server = new RunningServer())
            using (ChannelFactory<ISALicInterface> factory = WcfClient(server))
            {
                ISALicInterface client = factory.CreateChannel();
                long lKey = -1;
                Guid oBootGuid = Guid.Empty;
                SALicSrvExceptionWcf retEx = null;
                // The WCF call reports failure through retEx, which stays null when the key is
                // issued.
                client.GetLicSrvKeyWithException(Host("station1"), "capture", ref lKey, ref oBootGuid, ref retEx);
                Assert.Null(retEx);
                // The reported version is the server assembly's version.
                Assert.Equal(server.Server.GetType().Assembly.GetName().Version.ToString(), client.GetServerVersion());

                object oReturn = null;
                object[] oRefArgs = null;
                client.ExecuteWithException(lKey, oBootGuid, (int)LicOperationEnum.LIC_OPERATION_CHECK_FEATURE_LICENSE, new object[] { 5 }, ref oReturn, ref oRefArgs, ref retEx);
                Assert.Equal(LicNotFound, retEx.Error);

                SALicenseInfo info = null;
                client.GetLicenseInfo(lKey, oBootGuid, (int)LicOperationEnum.LIC_OPERATION_GET_LICENSE_INFO, new object[] { 5 }, ref oReturn, ref oRefArgs, ref info, ref retEx);
                Assert.Null(info);
                Assert.Equal(LicNotFound, retEx.Error);

                client.ExecuteWithException(lKey, oBootGuid, (int)LicOperationEnum.LIC_OPERATION_GET_USED_LICENSE_MACHINES, null, ref oReturn, ref oRefArgs, ref retEx);
                // retEx held an error from the calls before, so null here shows each call sets
                // retEx itself.
                Assert.Null(retEx);
                Assert.Empty(oRefArgs);

                long lNewKey = -1;
                // Execute2 opens a connection for station2 itself and reports refusal as a fault,
                // not through a ref argument.
                FaultException<SALicSrvExceptionWcf> fault = Assert.Throws<FaultException<SALicSrvExceptionWcf>>(() =>
                    client.Execute2(Host("station2"), "capture", ref lNewKey, ref oBootGuid, DateTime.Now, LicOperationEnum.LIC_OPERATION_REQUEST_FEATURE_LICENSE, false, new object[] { 5 }, ref oRefArgs));
                Assert.Equal(LicNotFound, fault.Detail.Error);
                // The test takes the key after lKey as the one Execute2 opened; after the refusal
                // it must no longer be listed.
                Assert.DoesNotContain(server.Interface.GetConnectedStationsDebugInfo().Connections, c => c.Key == lKey + 1);
            }
        }

        [Fact]
        public void RestDebugInfoListsConnectionsWithMaskedHosts()
        {
            using (RunningServer server = new RunningServer())
            {
                long lKey = -1;
                Guid oBootGuid = Guid.Empty;
                // A non-merge session with a user, so the host key carries values that masking
                // must hide.
                server.Interface.GetLicSrvKey(Host("station7", 1, false, "ann-user"), "capture", ref lKey, ref oBootGuid);

                string strJson;
                using (WebClient web = new WebClient())
                {
                    strJson = web.DownloadString(server.Address<ISALicMetaInterface>() + "/GetConnectedStationsDebugInfo");
                }

                // The host name stays readable, machine and user values are masked, and the user
                // name appears nowhere.
                Assert.Contains("\"HostName\":\"station7\"", strJson);
                Assert.Contains("MACHINENAME<= MASKED =>", strJson);
                Assert.Contains("USER<= MASKED =>", strJson);
                Assert.DoesNotContain("ann-user", strJson);
            }
        }

        [Fact]
        public void ServerStopsAndARestartedServerSendsOldClientsToReconnect()
        {
            ILicInterface client;
            long lKey = -1;
            Guid oOldBootGuid = Guid.Empty;
            using (RunningServer server = new RunningServer())
            {
                client = (ILicInterface)Activator.GetObject(typeof(ILicInterface), server.RemotingUrl);
                client.GetLicSrvKey(Host("station1"), "capture", ref lKey, ref oOldBootGuid);
            }
            // After the first server is disposed its Remoting proxy can no longer reach it.
            Assert.ThrowsAny<Exception>(() => client.Ping());

            using (RunningServer server = new RunningServer())
            {
                client = (ILicInterface)Activator.GetObject(typeof(ILicInterface), server.RemotingUrl);
                object oReturn = null;
                object[] oRefArgs = null;
                // The key and old boot guid come from the first server, so the restarted one tells
                // the client to reconnect.
                SALicSrvException restarted = Error(client.Execute(lKey, oOldBootGuid, LicOperationEnum.LIC_OPERATION_REQUEST_FEATURE_LICENSE, new object[] { 5 }, ref oReturn, ref oRefArgs));
                Assert.Equal(SALicClientErrResponseEnum.EDRT_SERVER_RESTARTED, restarted.ClientResponse);

                // With the current boot guid but a key this server never issued, the response is
                // the same.
                restarted = Error(client.Execute(lKey + 1, client.Ping(), LicOperationEnum.LIC_OPERATION_REQUEST_FEATURE_LICENSE, new object[] { 5 }, ref oReturn, ref oRefArgs));
                Assert.Equal(SALicClientErrResponseEnum.EDRT_SERVER_RESTARTED, restarted.ClientResponse);
            }
        }

        [Fact]
        public void Execute2RefusesAClientWhoseClockIsMoreThanTwoDaysOff()
        {
            using (RunningServer server = new RunningServer())
            using (ChannelFactory<ISALicInterface> factory = WcfClient(server))
            {
                long lKey = -1;
                Guid oBootGuid = Guid.Empty;
                object[] oRefArgs = null;
                FaultException<SALicSrvExceptionWcf> fault = Assert.Throws<FaultException<SALicSrvExceptionWcf>>(() =>
                    factory.CreateChannel().Execute2(Host("station1"), "capture", ref lKey, ref oBootGuid, DateTime.Now.AddDays(-3), LicOperationEnum.LIC_OPERATION_REQUEST_FEATURE_LICENSE, true, new object[] { 5 }, ref oRefArgs));

                Assert.Equal((int)SALogErrorEnum.LIC_SERVER_ERROR_SAL_DATE_CHECK_FAILED, fault.Detail.Error);
                // The refused client leaves no host behind.
                Assert.Empty(server.Interface.m_oHostMap);
            }
        }

        [Fact]
        public void StandaloneServerTakesOnlyItsOwnHost()
        {
            // eSALicSvrType.WP makes a standalone server that accepts only its own machine.
            using (RunningServer server = new RunningServer(eSALicSvrType.WP))
            {
                long lKey = -1;
                Guid oBootGuid = Guid.Empty;
                // Another machine is refused with a fatal response.
                SALicSrvException wrongHost = Error(server.Interface.GetLicSrvKey(Host("elsewhere"), "capture", ref lKey, ref oBootGuid));
                Assert.Equal((int)SALogErrorEnum.LIC_SERVER_ERROR_STANDALONE_SERVER_WRONG_HOST, wrongHost.Error);
                Assert.Equal(SALicClientErrResponseEnum.EDRT_FATAL_ERROR, wrongHost.ClientResponse);

                // The name DNS gives for "localhost" counts as the server's own host.
                Assert.Null(server.Interface.GetLicSrvKey(Host(Dns.GetHostEntry("localhost").HostName), "capture", ref lKey, ref oBootGuid));
            }
        }

        [Fact]
        public void NonEnterpriseServerAsksTheEngineBeyondItsSessionCapAndIsRefused()
        {
            // With a cap of one, the first two requests succeed; the third reaches the engine and
            // comes back as LicNotFound, not as an error of its own for the cap.
            using (RunningServer server = new RunningServer(nMaxSessionsNonEnterprise: 1))
            {
                long lKey = -1;
                Guid oBootGuid = Guid.Empty;
                Assert.Null(server.Interface.GetLicSrvKey(Host("station1"), "activation", ref lKey, ref oBootGuid));
                Assert.Null(server.Interface.GetLicSrvKey(Host("station1", 1, false, "ann"), "capture", ref lKey, ref oBootGuid));

                SALicSrvException refused = Error(server.Interface.GetLicSrvKey(Host("station1", 0, false), "activation", ref lKey, ref oBootGuid));
                Assert.Equal(LicNotFound, refused.Error);
            }
        }
    }
}
