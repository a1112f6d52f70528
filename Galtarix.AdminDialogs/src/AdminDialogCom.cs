/*
 * Exposes administration dialogs to COM callers: batch class import and export, login credential
 * export, and creation and editing of external field definitions. Import runs the dialog and reads
 * back what was imported. Unless a registry setting suppresses it, import then applies path
 * substitutions and runs either the interactive or the silent credential export, depending on
 * whether the import was new. Export is split across two calls: ShowBatchExportDialog keeps the
 * form in a field, and CloseExportDialog later finishes and disposes it. External fields are built
 * by a factory type loaded from an assembly, and their assembly path and XML settings are stored
 * as custom strings on the field definition.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using Galtarix.AbsDB;
using Galtarix.IKdoLib;

using Galtarix.ASBU.Interop;

using Galtarix.SharePoint.ConnectorInterface.Validation;
using Galtarix.ASBU.Configuration;
using System.IO;

namespace Galtarix.AdminDialogs {
    [ComVisible(true)]
    [Guid("B767C2EA-03ED-4c7f-A677-7204BA1EF3A3")]
    [ProgId("AdminDialogs.AdminDialogCom")]
    [ClassInterface(ClassInterfaceType.None)]
    public class AdminDialogCom : IAdminDialogCom {

        /// <summary>
        /// Passed to GetKdoDatabase when obtaining the database used for path substitutions after
        /// an import.
        /// </summary>
        const string cm_strActivate = "YOUR_ACTIVATION_KEY";

        /// <summary>
        /// Export form kept between ShowBatchExportDialog and CloseExportDialog. The former creates
        /// it and only the latter disposes it, so the two must be called in that order.
        /// </summary>
        BatchExportDialog m_oBatchExportForm;

        #region  
        //  Function:   ShowBatchImportDialog
        //              Displays the batch import dialog
        //
        //  Note:   Will throw Exception if the function fails
        public int ShowBatchImportDialog( String strCabFile, AbsAdminSession oAdSession, 
                                          out int[] nBatchID, out string[] strOldBCNames, 
                                          out int nBatchClassCount, out bool bBatchCatalogUpdated,
                                          out string[] strBCNames, out string[] strUsers, out string[] strGroups ) {

            int nRet = 0;
            try {
                using (BatchImportDialog oImpForm = new BatchImportDialog(strCabFile)) {
                    oImpForm.InitDialog(oAdSession);
                    // The dialog result is returned as an int; the imported items below are read
                    // whichever button closed the dialog.
                    nRet = (int) oImpForm.ShowDialog();

                    // Returns the batch class count and fills the new IDs and the names they had
                    // before import; these same arrays drive the substitution and credential steps
                    // below.
                    nBatchClassCount = oImpForm.GetImportedItems(out nBatchID, out strOldBCNames);
                    oImpForm.GetImportedProfileItems(out strBCNames, out strUsers, out strGroups);
                    bBatchCatalogUpdated = oImpForm.BatchCatalogUpdated;

                    if (oImpForm.SuccessfulImport) {
                        // See if we should bypass migration dialogs
                        bool bMigrationComplete = false;
                        // A missing key or value, or a value that is not a string, throws inside
                        // this block and is caught, which leaves migration enabled; only the exact
                        // string "1" bypasses it.
                        try {
                            Microsoft.Win32.RegistryKey oClAscentRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Galtarix Image Products\Ascent Capture\3.0\", false);
                            string strDWORD = (string) oClAscentRegKey.GetValue("SuppressMigrationDialogs");
                            if (strDWORD == "1")
                                bMigrationComplete = true;
                        }
                        catch {
                            bMigrationComplete = false;
                        }
                        if (bMigrationComplete == false) {
                            // First check to see if this is a new import or a reimport of the
                            // batch classes.  If this is a reimport of batch classes, then
                            // skip the migration stuff because they have already been
                            // through it once.

                            bool bNewImport = oImpForm.NewBatchImport;
                            Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions oImportMigration = new Galtarix.AscentCapture.AdminDataSubstitution.PathSubstitutions();
                            IKdoDatabase oKdoDatabase = (IKdoDatabase) oAdSession.GetKdoDatabase(cm_strActivate);
                            // Substitutions are applied to the imported batch classes before
                            // credentials are handled. The database COM reference is released
                            // right after, since nothing later uses it.
                            oImportMigration.DoSubstitutionsEx(oKdoDatabase, nBatchID, nBatchClassCount, bNewImport);
                            if (oKdoDatabase != null) {
                                if (System.Runtime.InteropServices.Marshal.IsComObject(oKdoDatabase)) System.Runtime.InteropServices.Marshal.ReleaseComObject(oKdoDatabase);
                                oKdoDatabase = null;
                            }

                            // A new import shows the credential UI without clearing history; a
                            // reimport exports credentials silently using the old batch class
                            // names.
                            if (bNewImport) {
                                DoExportCredentialsWithUI(oAdSession, nBatchID, nBatchClassCount, false);
                            }
                            else {
                                DoExportCredentials(oAdSession, nBatchID, strOldBCNames, nBatchClassCount);
                            }
                        }
                    }
                }//using block
            }
            finally {
                // The session passed in is released here whether the dialog completed or threw.
                if (oAdSession != null) {
                    if (System.Runtime.InteropServices.Marshal.IsComObject(oAdSession)) System.Runtime.InteropServices.Marshal.ReleaseComObject(oAdSession);
                    oAdSession = null;
                }
            }
            return (nRet);
        }
        #endregion

        #region  
        //  Function:   ShowBatchExportDialog
        //              Displays the batch export dialog
        //
        //  Note:   Will throw Exception if the function fails
        public int ShowBatchExportDialog( AbsAdminSession oAdSession, out int[] nBatchID, out string[] strBCNames,
                                          out int nBatchClassCount, ref bool bExportKTMProject ) {
            int nRet = 0;
            try {
                // A new form replaces any earlier one held in the field; it is not disposed here
                // because CloseExportDialog still needs it.
                m_oBatchExportForm = new BatchExportDialog();
                m_oBatchExportForm.InitDialog(oAdSession, bExportKTMProject);
                nRet = (int) m_oBatchExportForm.ShowDialog();
                // bExportKTMProject goes into the dialog as its initial state and comes back
                // holding the user's choice.
                nBatchClassCount = m_oBatchExportForm.GetExportedItems(out nBatchID, out strBCNames, out bExportKTMProject);
            }
            finally {
                if (oAdSession != null) {
                    if (System.Runtime.InteropServices.Marshal.IsComObject(oAdSession)) System.Runtime.InteropServices.Marshal.ReleaseComObject(oAdSession);
                    oAdSession = null;
                }
            }

            return nRet;
        }
        #endregion

        public void ShowExportCredentialsDialog(AbsAdminSession oAdSession, int[] nBatchIDs, int nBatchClassCount, bool bClearAllHistory) {
            // A false result means InitDialog refused to set up the credential dialog, so the user
            // sees a warning instead.
            if (!DoExportCredentialsWithUI(oAdSession, nBatchIDs, nBatchClassCount, bClearAllHistory)) {
                MessageBox.Show(string.Format(AdminDialogResources.UnableEditLoginCredentials, System.Environment.NewLine), AdminDialogResources.ExportCredentials, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        // Export credentials in the background because nothing has changed
        private void DoExportCredentials(AbsAdminSession oAdSession, int[] nBatchIDs,
                                            string[] strOldBCNames, int nBatchClassCount) {
            // The form is used only for its export logic and is never shown.
            CredentialManagementForm oUI = new CredentialManagementForm();
            oUI.DoExportCredentials(oAdSession, nBatchIDs, strOldBCNames, nBatchClassCount);
        }

        // Present the credential management UI to the user and have them export credentials after login completion
        private bool DoExportCredentialsWithUI(AbsAdminSession oAdSession, int[] nBatchIDs, int nBatchClassCount, bool bClearAllHistory) {
            CredentialManagementForm oUI = new CredentialManagementForm();
            // The dialog is shown only if initialisation succeeds; the return value reports that,
            // not how the user closed the dialog.
            if (oUI.InitDialog(oAdSession, nBatchIDs, nBatchClassCount, bClearAllHistory)) {
                oUI.ShowDialog();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Out values default to empty arrays and an empty name so they are set even when no export
        /// form exists or bCleanupOnly is true; in those cases the form is only disposed.
        /// </summary>
        public void CloseExportDialog(bool bCleanupOnly, out string[] strUsers, out string[] strGroups, out string strCabName) {
            strUsers = new string[0];
            strGroups = new string[0];
            strCabName = "";
            if (m_oBatchExportForm != null) {
                using (m_oBatchExportForm) {
                    if (!bCleanupOnly) {
                        // The transfer runs before the profile items are read, and those items
                        // supply the users, groups and cab name of the finished export.
                        m_oBatchExportForm.TransferAndClose();
                        m_oBatchExportForm.GetExportedProfileItems(out strUsers, out strGroups, out strCabName);
                    }
                }
            }
        }

        #region IAdminDialogCom Members


        public AbsFieldDef ShowExternalFieldDialog(AbsAdminSession session)
        {
            try
            {
                var dlg = new ExternalFieldDialog();
                dlg.StartPosition = FormStartPosition.CenterParent;
                var result = dlg.ShowDialog();
                // Cancelling, or confirming without a selection, yields null and leaves the
                // session untouched.
                if (result != DialogResult.OK || dlg.SelectedItem == null)
                    return null;

                // Null XML makes FieldFromAssembly show the factory's create dialog rather than
                // load saved settings.
                var field = FieldFromAssembly(dlg.SelectedItem.Assembly, null);
                if (field == null)
                    return null;

                session.BeginTransaction();
                try
                {
                    // The field definition, its width and type and the three custom strings are
                    // added in one transaction, so an error in any step cancels them all;
                    // ShowExternalFieldProperties later reads the Assembly and Data strings back.
                    var absField = session.AddFieldDef(field.Name);
                    absField.Width = field.Width;
                    absField.Type = field.SqlType;
                    absField.AddFieldDefCustomStringStorage("Galtarix.ExternalField.Type", dlg.SelectedItem.Name);
                    absField.AddFieldDefCustomStringStorage("Galtarix.ExternalField.Assembly", dlg.SelectedItem.Assembly);
                    absField.AddFieldDefCustomStringStorage("Galtarix.ExternalField.Data", field.ToXml());
                    session.EndTransaction();
                    return absField;
                }
                catch (Exception ex)
                {
                    session.CancelTransaction();
                    MessageBox.Show(ExternalFieldResources.ErrorCreatingExternalField + ex.Message, ExternalFieldResources.SpValidationTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return null;
                }
            }
            finally
            {
                if (Marshal.IsComObject(session)) Marshal.ReleaseComObject(session);
                session = null;
            }
        }

        public bool ShowExternalFieldProperties(AbsAdminSession session, AbsFieldDef fieldDef)
        {
            try
            {
                // Reads back the assembly path and XML saved by ShowExternalFieldDialog; the Data
                // setting object is kept so it can be updated in place.
                var assembly = fieldDef.GetFieldDefCustomStringStorageFromName("Galtarix.ExternalField.Assembly").Value;
                var xmlSetting = fieldDef.GetFieldDefCustomStringStorageFromName("Galtarix.ExternalField.Data");
                var xml = xmlSetting.Value;
                // When the stored path no longer exists, the same file name is looked up in the
                // program folder, e.g. a stored C:\Old\Ext.dll becomes AscentInfo.ExePath combined
                // with Ext.dll.
                if (!string.IsNullOrEmpty(assembly) && !File.Exists(assembly))
                {
                    var fileName = Path.GetFileName(assembly);
                    assembly = Path.Combine(AscentInfo.ExePath, fileName);
                }
                var field = FieldFromAssembly(assembly, xml);
                // Only a confirmed properties dialog rewrites the stored XML; false is returned
                // when the field cannot be built or the user cancels.
                if (field != null && field.ShowProperties())
                {
                    session.BeginTransaction();
                    try
                    {
                        xmlSetting.Value = field.ToXml();
                        session.EndTransaction();
                    }
                    catch (Exception ex)
                    {
                        session.CancelTransaction();
                        MessageBox.Show(ExternalFieldResources.ErrorCreatingExternalField + ex.Message);
                        return false;
                    }
                    return true;
                }
                return false;
            }
            finally
            {
                if (Marshal.IsComObject(session)) Marshal.ReleaseComObject(session);
                session = null;
                if (Marshal.IsComObject(fieldDef)) Marshal.ReleaseComObject(fieldDef);
                fieldDef = null;
            }
        }


        /// <summary>
        /// Loads the assembly, takes the first type implementing IFieldFactory, and either asks it
        /// to create a new field when xml is empty or rebuilds one from the saved XML. Any failure,
        /// including an assembly with no such type, shows the error and returns null.
        /// </summary>
        private IExternalField FieldFromAssembly(string assembly, string xml)
        {
            try
            {
                var type = Assembly.LoadFrom(assembly).GetTypes().First(p => typeof(IFieldFactory).IsAssignableFrom(p));
                var factory = Activator.CreateInstance(type) as IFieldFactory;
                if (string.IsNullOrEmpty(xml))
                {
                    return factory.ShowCreateDialog();
                }
                return factory.FromXml(xml);
            }
            catch(Exception ex)
            {
                MessageBox.Show(ExternalFieldResources.ErrorCreatingExternalField + ex.Message);
                return null;
            }
        }
    #endregion
    }
}
