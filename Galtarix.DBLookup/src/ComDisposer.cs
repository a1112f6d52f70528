/*
 * Lets a using block release a COM object through Marshal.ReleaseComObject on disposal; null and
 * non-COM objects are left alone.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.DBLookup
{
    internal class ComDisposer : IDisposable
    {
        private object comObject;

        public ComDisposer(object comObject)
        {
            this.comObject = comObject;
        }

        public void Dispose()
        {
            if (comObject != null && Marshal.IsComObject(comObject))
            {
                Marshal.ReleaseComObject(comObject);
            }
        }
    }
}
