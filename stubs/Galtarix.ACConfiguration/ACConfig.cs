// Stand-in for the capture product's configuration library: the installation's configuration is the file
// ACConfig.xml in the server folder, root element <ACConfig>. An absent file reads as an empty <ACConfig/>.
using System.IO;
using Galtarix.ASBU.Configuration;
using Galtarix.TAPCommon.TAPEncryption;

namespace Galtarix.ACConfiguration
{
    public interface IACConfig
    {
        void Initialize(string strServerPath, string strLocalPath);
        string Read();
        void Write(string strXml);
    }

    public class ACConfig : IACConfig
    {
        private string m_strFile;

        /// <summary>
        /// A null or empty server path means the installation's server folder. The stand-in keeps no
        /// per-station settings, so the local path is not read.
        /// </summary>
        public void Initialize(string strServerPath, string strLocalPath)
        {
            m_strFile = Path.Combine(string.IsNullOrEmpty(strServerPath) ? AscentInfo.ServerPath : strServerPath, "ACConfig.xml");
        }

        public string Read()
        {
            return File.Exists(m_strFile) ? File.ReadAllText(m_strFile) : "<ACConfig/>";
        }

        /// <summary>
        /// Reads the configuration that is to be edited and written back.
        /// </summary>
        public string PreWrite()
        {
            return Read();
        }

        public void Write(string strXml)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(m_strFile));
            File.WriteAllText(m_strFile, strXml);
        }
    }

    public class ACConfigUtil
    {
        /// <summary>
        /// Mode 1 encrypts, 0 decrypts, with the given key.
        /// </summary>
        public string ACUtil(int nMode, string strKey, string strText)
        {
            CryptoEx oCrypto = new CryptoEx();
            return nMode == 1 ? oCrypto.EncryptString(strText, strKey) : oCrypto.DecryptString(strText, strKey);
        }
    }
}
