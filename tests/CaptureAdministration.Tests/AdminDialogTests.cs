/*
 * Runs the Administration dialogs end to end by calling AdminHost.Program.Main with a command such
 * as "export", "import", "credentials" or "field". Dialogs.Run hands each window that opens to a
 * callback, which fills fields and presses buttons, and the tests read the list it returns as the
 * message boxes' texts. Each test owns a Site, whose environment variables decide which server
 * folder and admin database the host works on, and Site.Use switches to a second, empty site so an
 * import lands somewhere new. After the run, the tests check the package, the Locks folder,
 * ACConfig.xml and the admin database through Site.Values and Site.Users.
 */
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Galtarix.AdminDialogs;
using Galtarix.ASBU.Configuration;
using Galtarix.AscentCapture.AdminDataSubstitution;
using GaltarixVRSAdministrationConsole.Tests;
using Xunit;

namespace CaptureAdministration.Tests
{
    /// <summary>
    /// The admin dialogs' jobs, run through the example host's commands as the Administration module calls them.
    /// </summary>
    public class AdminDialogTests
    {
        [Fact]
        public void ExportWritesTheChosenBatchClassIntoThePackageAndReleasesItsLocks()
        {
            // The Site is disposed at the end of the test, which deletes its folders and the
            // registry keys the host wrote.
            using (Site oSite = new Site())
            {
                // Site.Export adds only the names given, so the package should hold Orders and not
                // the site's other classes.
                string strCab = oSite.Export("Orders");

                // The .cab is read as a zip archive, so the package must open with ZipFile and
                // contain a Package.xml entry.
                using (ZipArchive oZip = ZipFile.OpenRead(strCab))
                using (Stream oXml = oZip.GetEntry("Package.xml").Open())
                {
                    XElement oPackage = XElement.Load(oXml);
                    // Exactly one BatchClass element is expected, named Orders.
                    Assert.Equal(new[] { "Orders" }, oPackage.Elements("BatchClass").Select(oClass => (string) oClass.Attribute("Name")));
                    // The class's single release setup is written into the package with it.
                    Assert.Equal("Order export", (string) oPackage.Descendants("ReleaseSetup").Single().Attribute("Name"));
                }
                // After a successful export the Locks folder under the server path must be empty,
                // so every lock taken for the export was released.
                Assert.Empty(Directory.GetFiles(Path.Combine(AscentInfo.ServerPath, "Locks")));

                // A selected class deleted after the dialog opened aborts the export, and the classes locked before it are released.
                List<string> oBoxes = Dialogs.Run(() => AdminHost.Program.Main(new[] { "export" }), DialogResult.OK, oForm =>
                {
                    // The file is only named here; the export aborts before anything is written to
                    // it.
                    oForm.Get<TextBox>("txtSaveAs").Text = oSite.File("Missing.cab");
                    oForm.Press("buttonAddAll");
                    // The row is deleted after buttonAddAll has put Orders on the chosen list, so
                    // the export meets a chosen class that is no longer in the database.
                    oSite.Values("DELETE FROM BatchDef WHERE Name = 'Orders'");
                    oForm.Press("buttonExport");
                });
                // Single also checks that the abort shows exactly one message box.
                Assert.Contains("do not exist", oBoxes.Single());
                // The locks taken before the abort must be gone as well.
                Assert.Empty(Directory.GetFiles(Path.Combine(AscentInfo.ServerPath, "Locks")));
            }
        }

        [Fact]
        public void ImportIntoANewSiteReviewsTheSubstitutionsThenTheCredentials()
        {
            using (Site oSite = new Site())
            {
                // The package is made on site A with both classes.
                string strCab = oSite.Export("Invoices", "Orders");
                // Site B has no folders or database yet, so the import goes into a new site.
                oSite.Use("B");
                // Filled by the SubstitutionDesForm branch with column 1 of its rows.
                string[] arrUrlUses = null;
                // Tells the first showing of the import dialog from the second one, which comes
                // after the import has run.
                bool bImported = false;
                List<string> oBoxes = Dialogs.Run(() => AdminHost.Program.Main(new[] { "import", strCab }), DialogResult.OK, oForm =>
                {
                    // The BatchImportDialog appears twice, and only its second showing takes this
                    // branch.
                    if (oForm is BatchImportDialog && bImported)
                    {
                        // The dialog stays open after the licence server's message on the profile refresh: Cancel closes it.
                        oForm.Press("buttonCancel");
                    }
                    else if (oForm is BatchImportDialog)
                    {
                        // Adds every class in the package before importing.
                        oForm.Press("buttonAddAll");
                        oForm.Press("buttonImport");
                        // Set last, so a later showing of the import dialog takes the Cancel
                        // branch.
                        bImported = true;
                    }
                    else if (oForm is DataSubstitutionForm)
                    {
                        // In the review grid, column 0 holds each current value and column 1 the
                        // new value to save.
                        DataGridView oGrid = oForm.Get<DataGridView>("dataGridViewListPaths");
                        // Row finds the row by its column 0 text and throws if that text is
                        // missing.
                        oGrid.Row(@"C:\Capture\Images\Invoices").Cells[1].Value = @"D:\Images\Invoices";
                        oGrid.Row("http://intranet/sites/vendors").Cells[1].Value = "http://portal/sites/vendors";
                        // Clicking column 2 of the URL row opens the SubstitutionDesForm that
                        // lists where the URL is used; btnHelp then gives the message box checked
                        // for "135317" below.
                        oGrid.ClickCell(oGrid.Row("http://intranet/sites/vendors"), 2);
                        oForm.Press("btnHelp");
                        oForm.Press("btnSave");
                    }
                    else if (oForm is SubstitutionDesForm)
                    {
                        // Column 1 of each description row is kept to check which release setups
                        // use the URL.
                        arrUrlUses = oForm.Get<DataGridView>("dataGridViewDescriptions").Rows.Cast<DataGridViewRow>().Select(oRow => (string) oRow.Cells[1].Value).ToArray();
                        oForm.Press("btnOK");
                    }
                    else
                    {
                        // Any other window must be the credentials form; the user of its first
                        // release setup row is set to "capture".
                        Assert.IsType<CredentialManagementForm>(oForm).Get<DataGridView>("dataGridViewReleaseSetup").Rows[0].Cells[1].Value = "capture";
                        oForm.Press("btnApply");
                    }
                });

                // Only the licence server's message and the help message are shown, so no other
                // step reported an error.
                Assert.Equal(2, oBoxes.Count);
                Assert.Contains("license server", oBoxes[0]);
                Assert.Contains("135317", oBoxes[1]);
                // The URL is used by the Invoices release setup only.
                Assert.Equal(new[] { "Type: Microsoft SharePoint | Batch Class: Invoices" }, arrUrlUses);
                // Ordered by name: Invoices takes the path entered in the grid, and Orders keeps
                // the folder it was exported with because no new value was given for it.
                Assert.Equal(new[] { @"D:\Images\Invoices", @"\\capturesrv\images\orders" }, oSite.Values("SELECT ImageDir AS V FROM BatchDef ORDER BY Name"));
                // The new URL is written into the external field's stored data.
                Assert.Contains("http://portal/sites/vendors", oSite.Values("SELECT Value AS V FROM FieldDefCustomStringStorage WHERE Name = 'Galtarix.ExternalField.Data'").Single());
                // The substitution chosen in the grid is saved as a rule in ACConfig.xml, where a
                // later import finds it.
                Assert.Contains("New=\"D:\\Images\\Invoices\"", File.ReadAllText(Path.Combine(AscentInfo.ServerPath, "ACConfig.xml")));
                // Users decrypts the stored names, so this shows the credential entered above was
                // applied.
                Assert.Equal(new[] { "capture" }, oSite.Users());
                // Two login rows are kept in ExportCredentials.
                Assert.Equal(2, oSite.Values("SELECT UserName AS V FROM ExportCredentials").Length);
            }
        }

        [Fact]
        public void CancelledImportRunsNoLaterStep()
        {
            using (Site oSite = new Site())
            {
                // A single class is exported from site A.
                string strCab = oSite.Export("Invoices");
                // The import goes into the empty site B.
                oSite.Use("B");
                // A substitution or credentials window after the cancel would fail the type check.
                Assert.Empty(Dialogs.Run(() => AdminHost.Program.Main(new[] { "import", strCab }), DialogResult.OK, oForm =>
                {
                    // Any window other than the import dialog fails here, so a substitution or
                    // credentials step after the cancel breaks the test.
                    Assert.IsType<BatchImportDialog>(oForm);
                    oForm.Press("buttonAddAll");
                    // Cancel is pressed after the classes are chosen, so the import must not run.
                    oForm.Press("buttonCancel");
                }));

                // Site B's BatchDef table stays empty.
                Assert.Empty(oSite.Values("SELECT Name AS V FROM BatchDef"));
            }
        }

        /// <summary>
        /// A re-import applies the saved substitution rules and carries the stored logins over, silently.
        /// </summary>
        [Theory]
        [InlineData("optBCSkip", "Invoices,Orders", "Invoices", @"C:\Capture\Images\Invoices")]
        [InlineData("optBCReplace", "Invoices,Orders", "Invoices", @"E:\Images\Invoices")]
        [InlineData("optBCRename", "Invoices,Invoices (2),Orders,Orders (2)", "Invoices (2)", @"E:\Images\Invoices")]
        public void ReimportInEachModeKeepsTheStoredLogins(string strMode, string strNames, string strChecked, string strImageDir)
        {
            // Unlike the new-site test, this one never leaves site A, so the package's classes
            // already exist there and the chosen mode decides what happens to them.
            using (Site oSite = new Site())
            {
                // Both classes are exported while they still have their first image folders.
                string strCab = oSite.Export("Invoices", "Orders");
                // The credentials dialog stores the login "keeper" before the re-import, and the
                // assert at the end shows it survives.
                Dialogs.Run(() => AdminHost.Program.Main(new[] { "credentials" }), DialogResult.OK, oForm =>
                {
                    oForm.Get<DataGridView>("dataGridViewReleaseSetup").Rows[0].Cells[1].Value = "keeper";
                    oForm.Press("btnApply");
                });
                // A saved rule moves the Invoices image folder from C: to E:.
                oSite.WriteConfig(@"<ACConfig><AdminDataSubstitution><Replace Old='C:\Capture\Images\Invoices' New='E:\Images\Invoices'/></AdminDataSubstitution></ACConfig>");
                // The saved rules apply silently: a substitution window would fail the type check.
                bool bImported = false;
                // The handler also type-checks every window, which fails the run if a substitution
                // or credentials window appears.
                List<string> oBoxes = Dialogs.Run(() => AdminHost.Program.Main(new[] { "import", strCab }), DialogResult.OK, oForm =>
                {
                    BatchImportDialog oImport = Assert.IsType<BatchImportDialog>(oForm);
                    if (bImported)
                    {
                        // Kept open after the licence server's message, as on a new site.
                        oImport.Press("buttonCancel");
                        return;
                    }
                    // Worked from the data rows: with optBCSkip the existing Invoices keeps
                    // C:\Capture\Images\Invoices, with optBCReplace it takes E:\Images\Invoices,
                    // and with optBCRename copies named "Invoices (2)" and "Orders (2)" are added
                    // and only the copy takes the new folder.
                    oImport.Get<RadioButton>(strMode).Checked = true;
                    oImport.Press("buttonAddAll");
                    oImport.Press("buttonImport");
                    bImported = true;
                });

                // Only the licence server's message is shown, so the import raised no error.
                Assert.Single(oBoxes);
                // The names come out joined in name order, so Rename shows as four rows and the
                // other modes as two.
                Assert.Equal(strNames, string.Join(",", oSite.Values("SELECT Name AS V FROM BatchDef ORDER BY Name")));
                // strChecked is the row that received the imported class, and @p0 is bound to it.
                Assert.Equal(strImageDir, oSite.Values("SELECT ImageDir AS V FROM BatchDef WHERE Name = @p0", strChecked).Single());
                // The stored login is still "keeper" in every mode.
                Assert.Equal(new[] { "keeper" }, oSite.Users());
            }
        }

        [Fact]
        public void UnreadablePackageIsReportedAndNothingImported()
        {
            using (Site oSite = new Site())
            {
                // The path lies inside the test's own folder.
                string strCab = oSite.File("Broken.cab");
                // Plain text, so the file cannot be read as a package.
                File.WriteAllText(strCab, "not a package");
                // Without a handler, any window but a message box fails the run.
                Assert.Single(Dialogs.Run(() => AdminHost.Program.Main(new[] { "import", strCab }), DialogResult.OK));
                // Nothing reaches the database after the error.
                Assert.Empty(oSite.Values("SELECT Name AS V FROM BatchDef"));
            }
        }

        [Fact]
        public void CredentialsRefuseAnEmptyUserAndAMismatchedConfirmationThenApplyEncrypted()
        {
            using (Site oSite = new Site())
            {
                // The dialog stays open after a refusal, so it is handed over again for the next entry.
                Queue<string[]> oEntries = new Queue<string[]>(new[] { new[] { " " }, new[] { "capture", "pw1", "pw2" }, new[] { "capture", "pw1", "pw1" } });
                // The three entries are tried in turn: a blank user, a password whose confirmation
                // differs, and then matching passwords.
                List<string> oBoxes = Dialogs.Run(() => AdminHost.Program.Main(new[] { "credentials" }), DialogResult.OK, oForm =>
                {
                    // Each time the dialog opens, the first release setup row is edited.
                    DataGridViewRow oRow = oForm.Get<DataGridView>("dataGridViewReleaseSetup").Rows[0];
                    string[] arrEntry = oEntries.Dequeue();
                    for (int i = 0; i < arrEntry.Length; i++)
                    {
                        // Entry i goes into column i + 1, so user, password and confirmation fill
                        // columns 1 to 3, and the single blank entry fills only the user.
                        oRow.Cells[i + 1].Value = arrEntry[i];
                    }
                    oForm.Press("btnApply");
                });

                // All three entries were used, so the dialog was handed over three times.
                Assert.Empty(oEntries);
                // Each refused entry gives exactly one message box, and the third entry gives
                // none.
                Assert.Equal(new[] { "Release Login Credentials: The specified user name is invalid.", "Release Login Credentials: Passwords did not match" }, oBoxes);
                // ReleaseSetup keeps neither the plain user name nor the plain password.
                Assert.DoesNotContain("capture", oSite.Values("SELECT UserName AS V FROM ReleaseSetup"));
                Assert.DoesNotContain("pw1", oSite.Values("SELECT Password AS V FROM ReleaseSetup"));
                // Decrypted by the dialog, the stored user reads back as "capture".
                Assert.Equal(new[] { "capture" }, oSite.Users());
            }
        }

        [Fact]
        public void ExternalFieldIsAddedThroughThePluginThenItsPropertiesEdited()
        {
            using (Site oSite = new Site())
            {
                // The plug-in's URL Field window comes twice: to add the field, then to edit its properties.
                Queue<string> oUrls = new Queue<string>(new[] { "http://intranet/customers", "http://portal/customers" });
                // No message box may appear while the field is added and edited.
                Assert.Empty(Dialogs.Run(() => AdminHost.Program.Main(new[] { "field" }), DialogResult.OK, oForm =>
                {
                    // The host's ExternalFieldDialog is accepted with btnOk every time it appears.
                    if (oForm is ExternalFieldDialog)
                    {
                        oForm.Press("btnOk");
                        return;
                    }
                    // Any other window must be the plug-in's, which is titled "URL Field".
                    Assert.Equal("URL Field", oForm.Text);
                    // Its text boxes are taken in control order: the first holds the field's name,
                    // the second its URL.
                    TextBox[] arrBoxes = oForm.Controls.OfType<TextBox>().ToArray();
                    arrBoxes[0].Text = "Customer Portal";
                    // The first showing gets the URL used to add the field, and the second gets
                    // the URL used when its properties are edited.
                    arrBoxes[1].Text = oUrls.Dequeue();
                    ((Button) oForm.AcceptButton).PerformClick();
                }));

                // Both URLs were used, so the plug-in window opened twice.
                Assert.Empty(oUrls);
                // The new field is stored with width 255.
                Assert.Equal("255", oSite.Values("SELECT Width AS V FROM FieldDef WHERE Name = 'Customer Portal'").Single());
                // The three storage rows in StorageID order: the field type, the plug-in assembly,
                // and data that hold only the second URL, so the edit replaced the first value.
                Assert.Equal(new[] { "Galtarix.ExternalField.Type=Site URL (example)", "Galtarix.ExternalField.Assembly=" + AdminHost.Program.PluginAssembly,
                                     "Galtarix.ExternalField.Data=<UrlField Name=\"Customer Portal\" Url=\"http://portal/customers\" />" },
                             oSite.Values("SELECT Name || '=' || Value AS V FROM FieldDefCustomStringStorage WHERE FieldDefID = " +
                                          "(SELECT FieldDefID FROM FieldDef WHERE Name = 'Customer Portal') ORDER BY StorageID"));
            }
        }

        [Fact]
        public void BatchClassLockedByAnotherStationIsExportedOnlyAfterItIsReleased()
        {
            using (Site oSite = new Site())
            {
                AdminHost.Program.OpenSession(true);
                // Another station's process holds batch class 1: its lock file stands in the shared server folder.
                string strLock = Path.Combine(AscentInfo.ServerPath, "Locks", "BatchClass1.lock");
                // Creates the Locks folder under the server path in case it does not exist yet.
                Directory.CreateDirectory(Path.GetDirectoryName(strLock));
                File.WriteAllText(strLock, "");
                string strCab = oSite.File("Locked.cab");
                // Starts as true, so the assert below also fails if the locked branch never ran.
                bool bCabAfterMessage = true;
                List<string> oBoxes = Dialogs.Run(() => AdminHost.Program.Main(new[] { "export" }), DialogResult.OK, oForm =>
                {
                    // The first showing still finds the other station's lock file.
                    if (File.Exists(strLock))
                    {
                        oForm.Get<TextBox>("txtSaveAs").Text = strCab;
                        oForm.Press("buttonAddAll");
                        oForm.Press("buttonExport");
                        // Records whether a package exists right after the refused export.
                        bCabAfterMessage = File.Exists(strCab);
                        // The dialog stays open and is handed back: the other station releases and Export is pressed again.
                        File.Delete(strLock);
                    }
                    else
                    {
                        // On the second showing the lock is gone and Export is pressed again.
                        oForm.Press("buttonExport");
                    }
                });

                // The refused export shows one message box that names the lock.
                Assert.Contains("already locked", oBoxes.Single());
                // The package was not written while the class was locked.
                Assert.False(bCabAfterMessage);
                // It was written by the second press.
                Assert.True(File.Exists(strCab));
            }
        }

        [Fact]
        public void HelpShowsTheTopicOfTheShownTab()
        {
            using (new Site())
            {
                List<string> oBoxes = Dialogs.Run(() => AdminHost.Program.Main(new[] { "export" }), DialogResult.OK, oForm =>
                {
                    // Tab index 3 is shown before Help is pressed.
                    oForm.Get<TabControl>("tabImport").SelectedIndex = 3;
                    oForm.Press("buttonHelp");
                    oForm.Press("buttonCancel");
                });

                // The help message names a topic, which must be that tab's topic.
                Assert.StartsWith("Help: Help topic 135315", oBoxes.Single());
            }
        }
    }
}
