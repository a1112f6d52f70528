using System;
using System.Runtime.InteropServices;

namespace ValnoRex.TotalAgility.ProxyConfig
{
    /// <summary>
    /// Native Windows methods for manipulating console.
    /// </summary>
    // ReSharper disable InconsistentNaming
#pragma warning disable 1591

    public class NativeMethods
    {
        /// <summary>
        /// The value passed to AttachConsole to join the console of the parent process, for example
        /// the command prompt that started this program.
        /// </summary>
        public const Int32 AttachParentProcess = -1;

        /// <summary>
        /// Native method to attach to a process console.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "AttachConsole")]
        public static extern bool AttachConsole(
           [In][MarshalAs(UnmanagedType.U4)] Int32 dwProcessId);

        /// <summary>
        /// Native method to create new console.
        /// </summary>
        [DllImport("kernel32", SetLastError = true)]
        public static extern bool AllocConsole();

        /// <summary>
        /// Native method to free process console.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        public static extern bool FreeConsole();
    }

#pragma warning restore 1591
}
