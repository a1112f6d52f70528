/*
 * Exception type that carries a message, optionally wrapping the underlying cause, by passing both
 * to Exception.
 */
using System;

namespace Galtarix.Vrs.Ocr
{
    public class VrsOcrException : Exception
    {
        public VrsOcrException(string strMessage)
            : base(strMessage)
        {
        }

        /// <summary>
        /// The wrapped exception becomes InnerException, so the original failure stays visible to
        /// callers.
        /// </summary>
        public VrsOcrException(string strMessage, Exception innerException)
            : base(strMessage, innerException)
        {
        }
    }
}
