// Stand-in for the capture product's shared base utilities (ASBU): numbered resource strings and the
// product's exception.
using System;
using System.Linq;
using System.Resources;

namespace Galtarix.ASBU.Error
{
    [Serializable]
    public class DorvolinException : Exception
    {
        public DorvolinException(string strModule, int nError, string strMessage) : base(strMessage)
        {
            Source = strModule;
            Error = nError;
        }

        public int Error { get; private set; }

        public DorvolinException(string strModule, Exception oInner) : base(oInner.Message, oInner)
        {
            Source = strModule;
        }
    }

    /// <summary>
    /// Reads strings keyed by their number from the loaded assembly that holds baseName.resources.
    /// </summary>
    public class DorvolinResourceManager
    {
        private const string cm_strProductToken = "%PRODUCT%";
        private const string cm_strProductName = "Galtarix Capture";
        private readonly ResourceManager m_oResourceManager;

        public DorvolinResourceManager(string strBaseName)
        {
            m_oResourceManager = new ResourceManager(strBaseName, AppDomain.CurrentDomain.GetAssemblies()
                .First(oAssembly => !oAssembly.IsDynamic && oAssembly.GetManifestResourceNames().Contains(strBaseName + ".resources")));
        }

        public string GetFormattedString(int nId, params object[] arrArgs)
        {
            return string.Format(ReplaceProductTokens(m_oResourceManager.GetString(nId.ToString())), arrArgs);
        }

        public static string ReplaceProductTokens(string strText)
        {
            return strText == null ? null : strText.Replace(cm_strProductToken, cm_strProductName);
        }

        public string GetString(int nId)
        {
            return ReplaceProductTokens(m_oResourceManager.GetString(nId.ToString()));
        }
    }
}
