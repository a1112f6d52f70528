// Stand-in for the capture product's shared base utilities (ASBU): release wrappers for COM objects. The Kdo
// objects here are managed, so a wrapper releases only what really is a COM object.
using System;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

namespace Galtarix.ASBU.Interop
{
    public class ComDisposer : IDisposable
    {
        private object m_oComObject;

        public ComDisposer(object oComObject)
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

namespace Galtarix.ASBU
{
    public class KcCommand : Interop.ComDisposer
    {
        public KcCommand(ref KdoCommand oCommand) : base(oCommand)
        {
        }
    }

    public class KcParameter : Interop.ComDisposer
    {
        public KcParameter(ref KdoParameter oParameter) : base(oParameter)
        {
        }
    }

    public class KcRecordset : Interop.ComDisposer
    {
        public KcRecordset(ref KdoRecordset oRecordset) : base(oRecordset)
        {
        }
    }
}
