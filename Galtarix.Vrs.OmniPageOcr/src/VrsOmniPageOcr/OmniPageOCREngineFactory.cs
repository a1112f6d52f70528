using System.Reflection;
using Galtarix.Vrs.Ocr;
using System.Linq;

namespace Galtarix.VrsOmniPageOcr
{
    /// <summary>
    /// OmniPageOCREngineFactory.  Creates the OmniPage OCR engine only for callers that supply
    /// the public key this assembly is signed with.
    /// </summary>
    public class OmniPageOCREngineFactory : OCREngineFactory
    {
        /// <summary>
        /// Static, so every factory instance shares this lock and engine start, stop and fetch
        /// calls never overlap across instances.
        /// </summary>
        private static object sm_lockObj = new object();

        /// <summary>
        /// The OCR engine created by this factory
        /// </summary>
        private IOcrEngine m_oOcrEngine = null;

        /// <summary>
        /// Constructor.  
        /// </summary>
        public OmniPageOCREngineFactory(byte[] arrkeys, int nSize1, char[] carLxcz, int nSize2, char[] cark, int nSize3)
        {
            lock (sm_lockObj)
            {
                // GetType gives the runtime type, so a subclass in another assembly is checked
                // against that assembly's key.
                Assembly oAsm = Assembly.GetAssembly(this.GetType());

                // This is the full public key, not the token, so callers must pass the whole key
                // byte for byte, length included.
                byte[] arrThisPublicKey = oAsm.GetName().GetPublicKey();

                // Verify that the supplied key matches this assembly's public key
                if ((arrThisPublicKey != null) && (arrkeys != null)
                    && (arrThisPublicKey.SequenceEqual(arrkeys)))
                {
                    // single instance creation
                    if (m_oOcrEngine == null)
                        m_oOcrEngine = new OmniPageOcrEngine(carLxcz, cark);
                }
            }
        }

        /// <summary>
        /// Get an instance of the OCR engine
        /// </summary>
        /// <returns>Instance of a class which implements IOcrEngine</returns>
        public override IOcrEngine GetEngine()
        {
            // Returns null when the constructor rejected the supplied key.
            lock (sm_lockObj)
                return m_oOcrEngine; // Singleton
        }

        /// <summary>
        /// Initialize the OCR engine
        /// </summary>
        /// <returns>True if successful or false</returns>
        public override bool InitializeEngine()
        {
            lock (sm_lockObj)
            {
                if (m_oOcrEngine != null)
                    return m_oOcrEngine.Initialize();
                // False here means no engine exists because the key was rejected, not that
                // initialization failed.
                return false;
            }
        }

        /// <summary>
        /// UnInitialize the OCR Engine
        /// </summary>
        /// <returns>True if successful or false</returns>
        public override bool UnInitializeEngine()
        {
            lock (sm_lockObj)
            {
                if (null != m_oOcrEngine)
                    return m_oOcrEngine.UnInitialize();
                // Same as in InitializeEngine: false means no engine was ever created.
                return false;
            }
        }
    }
}
