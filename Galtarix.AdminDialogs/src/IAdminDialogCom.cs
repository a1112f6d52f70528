/*
 * Declares the COM-visible entry points for importing and exporting batch classes, editing export
 * credentials, and creating or showing external fields. Each call takes the administration session
 * it works against.
 */
using System;
using System.Runtime.InteropServices;

using Galtarix.AbsDB;

namespace Galtarix.AdminDialogs {
    /// <summary>
    /// The entry points that the Administration module calls on AdminDialogCom.
    /// </summary>
    [ComVisible(true)]
    public interface IAdminDialogCom {
        int ShowBatchImportDialog( String strCabFile, AbsAdminSession oAdSession,
                                   out int[] nBatchID, out string[] strOldBCNames,
                                   out int nBatchClassCount, out bool bBatchCatalogUpdated,
                                   out string[] strBCNames, out string[] strUsers, out string[] strGroups );

        /// <summary>
        /// bExportKTMProject is passed by ref, so the caller supplies a value and may get back a
        /// changed one.
        /// </summary>
        int ShowBatchExportDialog( AbsAdminSession oAdSession, out int[] nBatchID, out string[] strBCNames,
                                   out int nBatchClassCount, ref bool bExportKTMProject );

        /// <summary>
        /// Takes batch IDs and a count in the same form that ShowBatchExportDialog returns through
        /// nBatchID and nBatchClassCount.
        /// </summary>
        void ShowExportCredentialsDialog(AbsAdminSession oAdSession, int[] nBatchIDs, int nBatchClassCount, bool bClearAllHistory);

        /// <summary>
        /// Closing the export dialog is a separate call from showing it, and its results come back
        /// only through out parameters.
        /// </summary>
        void CloseExportDialog(bool bCleanupOnly, out string[] strUsers, out string[] strGroups, out string strCabName);

        AbsFieldDef ShowExternalFieldDialog(AbsAdminSession session);

        bool ShowExternalFieldProperties(AbsAdminSession session, AbsFieldDef fieldDef);
    }
}
