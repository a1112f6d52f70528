// Example host of the admin dialogs (009): does the Administration module's part. It applies the work-around
// for Mono's modal dialog buttons (stubs/MonoFixes), opens a session on the
// admin database in the server folder (seeding two batch classes when it creates it, except for an import:
// a new site that receives a package starts empty), registers the example external-field plug-in, and calls
// the AdminDialogCom entry point its command names.
using System;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using Galtarix.AbsDB;
using Galtarix.ACConfiguration;
using Galtarix.AdminDialogs;
using Galtarix.ASBU.Configuration;
using Galtarix.IKdoLib;

namespace AdminHost
{
    public static class Program
    {
        public const string PluginKey = @"Software\Galtarix Image Products\Validation Plugins\SharePoint";

        [STAThread]
        public static int Main(string[] args)
        {
            MonoFixes.ModalButtons.Apply();
            string strCommand = args.Length > 0 ? args[0] : "";
            RegisterPlugin();
            AdminDialogCom oDialogs = new AdminDialogCom();
            int[] arrIDs;
            string[] arrNames, arrUsers, arrGroups;
            int nCount;
            switch (strCommand)
            {
                case "export":
                    bool bExportKTMProject = true;
                    int nResult = oDialogs.ShowBatchExportDialog(OpenSession(true), out arrIDs, out arrNames, out nCount, ref bExportKTMProject);
                    string strCab;
                    oDialogs.CloseExportDialog(nResult != (int) System.Windows.Forms.DialogResult.OK, out arrUsers, out arrGroups, out strCab);
                    Console.WriteLine(strCab == "" ? "Nothing exported" : string.Format("Exported {0} batch classes ({1}) to {2}", nCount, string.Join(", ", arrNames), strCab));
                    return 0;
                case "import":
                    if (args.Length < 2)
                    {
                        break;
                    }
                    string[] arrOldNames;
                    bool bCatalogUpdated;
                    oDialogs.ShowBatchImportDialog(args[1], OpenSession(false), out arrIDs, out arrOldNames, out nCount, out bCatalogUpdated, out arrNames, out arrUsers, out arrGroups);
                    Console.WriteLine("Imported: {0}", string.Join(", ", arrNames));
                    return 0;
                case "credentials":
                    AbsAdminSession oSession = OpenSession(true);
                    arrIDs = oSession.GetBatchDefColl((int) AbsBatchDefVer.absbatchdefverLatestExisting, AbsCollType.abscolltypeUnfiltered).Select(oBatchDef => oBatchDef.BatchDefID).ToArray();
                    oDialogs.ShowExportCredentialsDialog(oSession, arrIDs, arrIDs.Length, false);
                    return 0;
                case "field":
                    AbsFieldDef oField = oDialogs.ShowExternalFieldDialog(OpenSession(true));
                    Console.WriteLine(oField == null ? "No field added" : "Added field type " + oField.FieldDefID);
                    if (oField != null)
                    {
                        Console.WriteLine("Properties changed: {0}", oDialogs.ShowExternalFieldProperties(OpenSession(true), oField));
                    }
                    return 0;
            }
            Console.WriteLine("Usage: AdminHost export | import <file.cab> | credentials | field");
            return 1;
        }

        /// <summary>
        /// A new session on the server folder's admin database (each entry point releases the one it gets).
        /// </summary>
        public static AbsAdminSession OpenSession(bool bSeed)
        {
            string strFile = Path.Combine(AscentInfo.ServerPath, "AdminDB.sqlite");
            Directory.CreateDirectory(AscentInfo.ServerPath);
            if (bSeed && !File.Exists(strFile))
            {
                Seed(strFile);
            }
            return new AbsAdminSession(strFile);
        }

        /// <summary>
        /// The release setups' logins are stored as the Administration module stores them, encrypted with the
        /// key of the credential dialogs (009 CredentialManagementForm).
        /// </summary>
        private static void Seed(string strFile)
        {
            KdoDatabase oDatabase = new KdoDatabase();
            oDatabase.Open(strFile);
            KdoCommand oSeed = oDatabase.GetNewCommand(File.ReadAllText(Path.Combine(AscentInfo.ExePath, "Seed.sql")), CommandType.kdoCmdSQLStatement);
            ACConfigUtil oCipher = new ACConfigUtil();
            oSeed.AddParameter("User", oCipher.ACUtil(1, "<CONFIG_ENCRYPTION_KEY>", "scanner"), 0, ParameterType.kdoParamInput);
            oSeed.AddParameter("Password", oCipher.ACUtil(1, "<CONFIG_ENCRYPTION_KEY>", "secret"), 0, ParameterType.kdoParamInput);
            oSeed.AddParameter("PluginAssembly", PluginAssembly, 0, ParameterType.kdoParamInput);
            oSeed.Execute(false);
        }

        public static string PluginAssembly
        {
            get { return Path.Combine(AscentInfo.ExePath, "ExampleUrlField.dll"); }
        }

        public static void RegisterPlugin()
        {
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(PluginKey))
            {
                oKey.SetValue("Name", "Site URL (example)");
                oKey.SetValue("Assembly", PluginAssembly);
            }
        }
    }
}
