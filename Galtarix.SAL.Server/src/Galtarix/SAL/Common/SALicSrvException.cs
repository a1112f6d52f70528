/*
 * Defines the licence server's error type, the client instruction that travels with it, and a
 * data-contract form for WCF faults. Every public constructor chains to one private constructor,
 * which builds the message once and records the code, the response and the source's type name.
 * Serialization stores Error and ClientResponse next to the base exception data.
 * SALicSrvExceptionWcf copies the code, the built message and the response.
 */
using System;
using System.Runtime.Serialization;
using Galtarix.SAL.Server.Constants;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// What the client is to do after an error.
    /// </summary>
    public enum SALicClientErrResponseEnum
    {
        /// <summary>
        /// Serialization stores these as ints, so their order fixes their meaning on both ends.
        /// </summary>
        EDRT_OK,
        EDRT_FATAL_ERROR,
        EDRT_PREV_NON_FATAL_ERROR,
        EDRT_SERVER_RESTARTED
    }

    /// <summary>
    /// A licence server error: its SAL code, what the client is to do, and a message built from
    /// the code's name, the detail and any extra information. It crosses to clients serialized.
    /// </summary>
    [Serializable]
    public class SALicSrvException : Exception
    {
        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eClientResponse)
            : this(oSource, nError, eClientResponse, null, null, null)
        {
        }

        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eClientResponse, string strMessage)
            : this(oSource, nError, eClientResponse, strMessage, null, null)
        {
        }

        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eClientResponse, string strMessage, string strExtraInfo)
            : this(oSource, nError, eClientResponse, strMessage, strExtraInfo, null)
        {
        }

        /// <summary>
        /// The inner exception's Message becomes the detail text. A null inner exception leaves the
        /// message as just the code, plus any extra information.
        /// </summary>
        public SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eClientResponse, Exception oInner, string strExtraInfo)
            : this(oSource, nError, eClientResponse, oInner?.Message, strExtraInfo, oInner)
        {
        }

        private SALicSrvException(object oSource, int nError, SALicClientErrResponseEnum eClientResponse, string strMessage, string strExtraInfo, Exception oInner)
            : base(BuildMessage(nError, strMessage, strExtraInfo), oInner)
        {
            Error = nError;
            ClientResponse = eClientResponse;
            // Only the full type name of the source object is kept, and a null source gives null.
            Source = oSource?.GetType().FullName;
        }

        /// <summary>
        /// Reads back the two values that GetObjectData adds, with ClientResponse stored as its int
        /// value.
        /// </summary>
        protected SALicSrvException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            Error = info.GetInt32(nameof(Error));
            ClientResponse = (SALicClientErrResponseEnum)info.GetInt32(nameof(ClientResponse));
        }

        public int Error { get; }

        public SALicClientErrResponseEnum ClientResponse { get; }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // The names written here must match the names the deserialization constructor reads.
            info.AddValue(nameof(Error), Error);
            info.AddValue(nameof(ClientResponse), (int)ClientResponse);
        }

        private static string BuildMessage(int nError, string strMessage, string strExtraInfo)
        {
            // A code outside SALogErrorEnum prints as its number. For example, 8021 with message
            // "x" and extra "y" gives "LIC_SERVER_ERROR_LIC_EXPIRED (8021): x [y]", and 7 with
            // neither gives "7 (7)".
            string strText = $"{(SALogErrorEnum)nError} ({nError})";
            if (!string.IsNullOrEmpty(strMessage)) strText += ": " + strMessage;
            if (!string.IsNullOrEmpty(strExtraInfo)) strText += " [" + strExtraInfo + "]";
            return strText;
        }
    }

    /// <summary>
    /// The fault detail by which WCF clients get a SALicSrvException.
    /// </summary>
    [DataContract]
    public class SALicSrvExceptionWcf
    {
        public SALicSrvExceptionWcf()
        {
        }

        public SALicSrvExceptionWcf(SALicSrvException oException)
        {
            Error = oException.Error;
            // This is the already-built text, with the code name and extra information, not the
            // detail passed in.
            Message = oException.Message;
            ClientResponse = oException.ClientResponse;
        }

        [DataMember]
        public int Error { get; set; }

        [DataMember]
        public string Message { get; set; }

        [DataMember]
        public SALicClientErrResponseEnum ClientResponse { get; set; }
    }
}
