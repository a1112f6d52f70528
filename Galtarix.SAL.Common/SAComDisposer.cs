using System;
using System.Runtime.InteropServices;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// Releases a COM object at the end of a using block; a managed object is left alone.
    /// </summary>
    public sealed class SAComDisposer : IDisposable
    {
        private object m_oComObject;

        public SAComDisposer(object oComObject)
        {
            m_oComObject = oComObject;
        }

        public void Dispose()
        {
            if (m_oComObject != null && Marshal.IsComObject(m_oComObject))
            {
                Marshal.ReleaseComObject(m_oComObject);
            }
            m_oComObject = null;
        }
    }
}
