/*
 * Gives each test its own temporary folder of sites and points the host at one of them through the
 * GALTARIX_SERVER_PATH and GALTARIX_LOCAL_PATH environment variables, then writes that site's
 * ACConfig.xml and reads its admin database. Export and Users drive the real dialogs to make a
 * package or read the stored logins back. These variables and the registry keys removed in Dispose
 * are shared by the whole process, so the assembly attribute turns parallel test runs off.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using Galtarix.AdminDialogs;
using Galtarix.ASBU.Configuration;
using Galtarix.IKdoLib;
using GaltarixVRSAdministrationConsole.Tests;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CaptureAdministration.Tests
{
    /// <summary>
    /// Server and local folders of one test's sites (A, B, ...), used through the example host.
    /// </summary>
    internal sealed class Site : IDisposable
    {
        /// <summary>
        /// A new Guid gives every instance its own folder, so tests cannot see each other's files.
        /// </summary>
        private readonly string m_strFolder = Path.Combine(Path.GetTempPath(), "CaptureAdministration.Tests-" + Guid.NewGuid().ToString("N"));

        public Site()
        {
            Directory.CreateDirectory(m_strFolder);
            // Every Site starts on site A.
            Use("A");
        }

        public void Use(string strSite)
        {
            // Later reads of AscentInfo.ServerPath, as in WriteConfig and Values, resolve under
            // this site's Server folder.
            Environment.SetEnvironmentVariable("GALTARIX_SERVER_PATH", Path.Combine(m_strFolder, strSite, "Server"));
            Environment.SetEnvironmentVariable("GALTARIX_LOCAL_PATH", Path.Combine(m_strFolder, strSite, "Local"));
        }

        /// <summary>
        /// Only builds the path; it creates no file.
        /// </summary>
        public string File(string strName)
        {
            return Path.Combine(m_strFolder, strName);
        }

        public void WriteConfig(string strXml)
        {
            // The server folder of a freshly chosen site may not exist yet.
            Directory.CreateDirectory(AscentInfo.ServerPath);
            System.IO.File.WriteAllText(Path.Combine(AscentInfo.ServerPath, "ACConfig.xml"), strXml);
        }

        /// <summary>
        /// Column V of the query's rows in the current site's admin database; the values are bound to @p0, @p1, ...
        /// </summary>
        public string[] Values(string strSql, params object[] arrValues)
        {
            KdoDatabase oDatabase = new KdoDatabase();
            // The database is opened on every call, so the query always reads the site chosen
            // last.
            oDatabase.Open(Path.Combine(AscentInfo.ServerPath, "AdminDB.sqlite"));
            KdoCommand oCommand = oDatabase.GetNewCommand(strSql, CommandType.SQL);
            for (int i = 0; i < arrValues.Length; i++)
            {
                // Values are bound as p0, p1 and so on in order, matching @p0 and @p1 in the SQL.
                oCommand.AddParameter("p" + i, arrValues[i], 0, ParameterType.kdoParamInput);
            }
            List<string> oValues = new List<string>();
            for (IKdoRecordset oRows = oCommand.OpenRecordset(); !oRows.EOF; oRows.MoveNext())
            {
                // Every query must name its result column V.
                oValues.Add(oRows.get_FieldValueString("V"));
            }
            return oValues.ToArray();
        }

        /// <summary>
        /// The release setups' user names as the credential dialog decrypts them, keyed by batch class name.
        /// </summary>
        public string[] Users()
        {
            // IDs in BatchDefID order are passed to the dialog for every batch class.
            int[] arrIDs = Values("SELECT BatchDefID AS V FROM BatchDef ORDER BY BatchDefID").Select(int.Parse).ToArray();
            using (CredentialManagementForm oForm = new CredentialManagementForm())
            {
                // The dialog is initialised but never shown; column 1 of its grid holds the
                // decrypted user names.
                oForm.InitDialog(AdminHost.Program.OpenSession(false), arrIDs, arrIDs.Length, false);
                return oForm.Get<System.Windows.Forms.DataGridView>("dataGridViewReleaseSetup").Rows.Cast<System.Windows.Forms.DataGridViewRow>()
                    .Select(oRow => (string) oRow.Cells[1].Value).ToArray();
            }
        }

        /// <summary>
        /// Exports the named batch classes of the current site through the example host; returns the package.
        /// </summary>
        public string Export(params string[] arrNames)
        {
            // Every call writes the same file, so a second export replaces the first package.
            string strCab = File("Export.cab");
            Dialogs.Run(() => AdminHost.Program.Main(new[] { "export" }), System.Windows.Forms.DialogResult.OK, oForm =>
            {
                oForm.Get<System.Windows.Forms.TextBox>("txtSaveAs").Text = strCab;
                System.Windows.Forms.ListBox lstAvailable = oForm.Get<System.Windows.Forms.ListBox>("lstAvailableBC");
                foreach (string strName in arrNames)
                {
                    // Each name is selected in the available list and moved over with buttonAdd; a
                    // name not in the list leaves the selection unset.
                    lstAvailable.SelectedItem = strName;
                    oForm.Press("buttonAdd");
                }
                oForm.Press("buttonExport");
            });
            return strCab;
        }

        public void Dispose()
        {
            // The temporary folder is removed with everything in it.
            if (Directory.Exists(m_strFolder))
            {
                Directory.Delete(m_strFolder, true);
            }
            // Removes the plug-in's registration and the dialogs' saved settings so the next test
            // starts without them; false means a missing key is not an error.
            Registry.LocalMachine.DeleteSubKeyTree(AdminHost.Program.PluginKey, false);
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\Galtarix\DialogPersist", false);
        }
    }
}
