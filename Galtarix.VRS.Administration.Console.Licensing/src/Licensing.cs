/*
 * Declares a delegate type for methods that take no arguments and return nothing.
 */
using System;
using DevExpress.XtraEditors.DXErrorProvider;
using System.Windows.Forms;

using GaltarixVRS.Utilities;
using GaltarixVRS.Common;
using Galtarix.VRS.Administration.Console.Licensing.Forms;
using Galtarix.VRS.Administration.Console.Licensing.Panels;
using Galtarix.VRS.Administration.Console.Licensing.Properties;

namespace Galtarix.VRS.Administration.Console.Licensing
{
    /// <summary>
    /// A combined instance runs each added method in order when invoked.
    /// </summary>
    public delegate void SetPanelAccess();
}
