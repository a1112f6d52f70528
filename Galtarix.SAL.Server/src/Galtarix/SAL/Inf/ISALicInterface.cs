using System;
using System.Collections;
using System.ServiceModel;
using System.ServiceModel.Web;
using Galtarix.SAL.Common;

namespace Galtarix.SAL.Inf
{
    /// <summary>
    /// Operations of Execute and its WCF forms. Arguments (oArgArray) and results are listed per
    /// operation; a failure comes back as a serialized SALicSrvException.
    /// </summary>
    public enum LicOperationEnum
    {
        /// <summary>Releases the connection's licences and closes it.</summary>
        LIC_OPERATION_DISPOSE,
        /// <summary>[licence id]; returns the grace days.</summary>
        LIC_OPERATION_REQUEST_FEATURE_LICENSE,
        /// <summary>[licence id], one held by this connection.</summary>
        LIC_OPERATION_RELEASE_FEATURE_LICENSE,
        /// <summary>[licence id]; returns the current usage.</summary>
        LIC_OPERATION_CHECK_FEATURE_LICENSE,
        /// <summary>[licence id, units] for the connection's cluster host (0 units release them);
        /// returns the engine's result, oRefArgArray gets [grace, reserve id, expire time, used].</summary>
        LIC_OPERATION_REQUEST_CLUSTER_LICENSE,
        /// <summary>[licence id, user, host, Windows SID]; returns the grace days.</summary>
        LIC_OPERATION_REQUEST_NAMED_USER_LICENSE,
        /// <summary>[licence id]; returns the serialized SALicenseInfo.</summary>
        LIC_OPERATION_GET_LICENSE_INFO,
        /// <summary>oRefArgArray gets the SALicenseInfo of every licence and the server's ServerData.</summary>
        LIC_OPERATION_GET_LICENSE_INFO_ALL,
        /// <summary>Returns the names of the hosts holding licences.</summary>
        LIC_OPERATION_GET_USED_LICENSE_MACHINES,
        /// <summary>Returns the serialized SALicConnectedStationLicense[] of the connected stations.</summary>
        LIC_OPERATION_GET_DETAILED_USED_LICENSE_MACHINES
    }

    /// <summary>
    /// The legacy interface, reached over .NET Remoting.
    /// </summary>
    public interface ILicInterface
    {
        byte[] GetLicSrvKey(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid);

        byte[] Execute(long lLicServerKey, Guid oBootGuid, LicOperationEnum eOperation, object[] oArgArray, ref object oReturn, ref object[] oRefArgArray);

        Guid Ping();
    }

    /// <summary>
    /// The WCF interface.
    /// </summary>
    [ServiceContract(Namespace = "sal.galtarix.com")]
    [ServiceKnownType(typeof(ServerData))]
    [ServiceKnownType(typeof(SALicenseInfo))]
    [ServiceKnownType(typeof(SALicConnectedStationLicense[]))]
    [ServiceKnownType(typeof(ArrayList))]
    [ServiceKnownType(typeof(string[]))]
    [ServiceKnownType(typeof(byte[]))]
    public interface ISALicInterface
    {
        [OperationContract]
        void GetLicSrvKeyWithException(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid, ref SALicSrvExceptionWcf retEx);

        [OperationContract]
        void ExecuteWithException(long lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray, ref object oReturn, ref object[] oRefArgArray, ref SALicSrvExceptionWcf retEx);

        [OperationContract]
        [FaultContract(typeof(SALicSrvExceptionWcf))]
        object Execute2(string strHost, string strName, ref long lLicServerKey, ref Guid oBootGuid, DateTime clientDate, LicOperationEnum eOperation, bool bDisposeConnection, object[] oArgArray, ref object[] oRefArgArray);

        [OperationContract]
        void GetLicenseInfo(long lLicServerKey, Guid oBootGuid, int eOperation, object[] oArgArray, ref object oReturn, ref object[] oRefArgArray, ref SALicenseInfo licInfo, ref SALicSrvExceptionWcf retEx);

        [OperationContract]
        string GetServerVersion();
    }

    /// <summary>
    /// The REST endpoint for diagnostics.
    /// </summary>
    [ServiceContract(Namespace = "sal.galtarix.com")]
    public interface ISALicMetaInterface
    {
        [OperationContract]
        [WebGet(ResponseFormat = WebMessageFormat.Json)]
        DebugInfo GetConnectedStationsDebugInfo();
    }
}
