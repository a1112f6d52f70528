using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Galtarix.AdminDialogs;
using Galtarix.ASBU.Configuration;
using Galtarix.AscentCapture.AdminDataSubstitution;
using Galtarix.CaptureDataObjects;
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
            using (Site oSite = new Site())
            {
                string strCab = oSite.Export("Orders");

                using (ZipArchive oZip = ZipFile.OpenRead(strCab))
                using (Stream oXml = oZip.GetEntry("Package.xml").Open())
                {
                    XElement oPackage = XElement.Load(oXml);
                    Assert.Equal(new[] { "Orders" }, oPackage.Elements("BatchClass").Select(oClass => (string) oClass.Attribute("Name")));
                    Assert.Equal("Order export", (string) oPackage.Descendants("ReleaseSetup").Single().Attribute("Name"));
                }
                Assert.Empty(Directory.GetFiles(Path.Combine(AscentInfo.ServerPath, "Locks")));
            }
        }

        [Fact]
        public void ImportIntoANewSiteReviewsTheSubstitutionsThenTheCredentials()
        {
            using (Site oSite = new Site())
            {
                string strCab = oSite.Export("Invoices", "Orders");
                oSite.Use("B");
                string[] arrUrlUses = null;
                Ui oUi = new Ui()
                    .On<BatchImportDialog>(oForm => { oForm.Press("buttonAddAll"); oForm.Press("buttonImport"); })
                    .OnBox()
                    .On<DataSubstitutionForm>(oForm =>
                    {
                        DataGridView oGrid = oForm.Get<DataGridView>("dataGridViewListPaths");
                        oGrid.Row(@"C:\Capture\Images\Invoices").Cells[1].Value = @"D:\Images\Invoices";
                        oGrid.Row("http://intranet/sites/vendors").Cells[1].Value = "http://portal/sites/vendors";
                        oGrid.ClickCell(oGrid.Row("http://intranet/sites/vendors"), 2);
                        oForm.Press("btnHelp");
                        oForm.Press("btnSave");
                    })
                    .On<SubstitutionDesForm>(oForm =>
                    {
                        arrUrlUses = oForm.Get<DataGridView>("dataGridViewDescriptions").Rows.Cast<DataGridViewRow>().Select(oRow => (string) oRow.Cells[1].Value).ToArray();
                        oForm.Press("btnOK");
                    })
                    .OnBox()
                    .On<CredentialManagementForm>(oForm =>
                    {
                        DataGridViewRow oRow = oForm.Get<DataGridView>("dataGridViewReleaseSetup").Rows[0];
                        oRow.Cells[1].Value = "capture";
                        oForm.Press("btnApply");
                    });
                using (oUi)
                {
                    AdminHost.Program.Main(new[] { "import", strCab });
                }

                Assert.True(oUi.Done);
                Assert.Contains("license server", oUi.Boxes[0]);
                Assert.Contains("135317", oUi.Boxes[1]);
                Assert.Equal(new[] { "Type: Microsoft SharePoint | Batch Class: Invoices" }, arrUrlUses);
                Assert.Equal(new[] { @"D:\Images\Invoices", @"\\capturesrv\images\orders" }, oSite.Values("SELECT ImageDir AS V FROM BatchDef ORDER BY Name"));
                Assert.Contains("http://portal/sites/vendors", oSite.Values("SELECT Value AS V FROM FieldDefCustomStringStorage WHERE Name = 'Galtarix.ExternalField.Data'").Single());
                Assert.Contains("New=\"D:\\Images\\Invoices\"", File.ReadAllText(Path.Combine(AscentInfo.ServerPath, "ACConfig.xml")));
                Assert.Equal(new[] { "capture" }, oSite.Users());
                Assert.Equal(2, oSite.Values("SELECT UserName AS V FROM ExportCredentials").Length);
            }
        }

        [Fact]
        public void CancelledImportRunsNoLaterStep()
        {
            using (Site oSite = new Site())
            {
                string strCab = oSite.Export("Invoices");
                oSite.Use("B");
                Ui oUi = new Ui().On<BatchImportDialog>(oForm => { oForm.Press("buttonAddAll"); oForm.Press("buttonCancel"); });
                using (oUi)
                {
                    AdminHost.Program.Main(new[] { "import", strCab });
                }

                Assert.Empty(oSite.Values("SELECT Name AS V FROM BatchDef"));
                Assert.DoesNotContain(typeof(DataSubstitutionForm), oUi.Seen);
                Assert.DoesNotContain(typeof(CredentialManagementForm), oUi.Seen);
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
            using (Site oSite = new Site())
            {
                string strCab = oSite.Export("Invoices", "Orders");
                using (new Ui().On<CredentialManagementForm>(oForm =>
                {
                    oForm.Get<DataGridView>("dataGridViewReleaseSetup").Rows[0].Cells[1].Value = "keeper";
                    oForm.Press("btnApply");
                }))
                {
                    AdminHost.Program.Main(new[] { "credentials" });
                }
                oSite.WriteConfig(@"<ACConfig><AdminDataSubstitution><Replace Old='C:\Capture\Images\Invoices' New='E:\Images\Invoices'/></AdminDataSubstitution></ACConfig>");
                Ui oUi = new Ui()
                    .On<BatchImportDialog>(oForm =>
                    {
                        oForm.Get<RadioButton>(strMode).Checked = true;
                        oForm.Press("buttonAddAll");
                        oForm.Press("buttonImport");
                    })
                    .OnBox();
                using (oUi)
                {
                    AdminHost.Program.Main(new[] { "import", strCab });
                }

                Assert.True(oUi.Done);
                Assert.Equal(strNames, string.Join(",", oSite.Values("SELECT Name AS V FROM BatchDef ORDER BY Name")));
                Assert.Equal(strImageDir, oSite.Values("SELECT ImageDir AS V FROM BatchDef WHERE Name = @p0", strChecked).Single());
                Assert.Equal(new[] { "keeper" }, oSite.Users());
                Assert.DoesNotContain(typeof(DataSubstitutionForm), oUi.Seen);
            }
        }

        [Fact]
        public void UnreadablePackageIsReportedAndNothingImported()
        {
            using (Site oSite = new Site())
            {
                string strCab = oSite.File("Broken.cab");
                File.WriteAllText(strCab, "not a package");
                Ui oUi = new Ui().OnBox();
                using (oUi)
                {
                    AdminHost.Program.Main(new[] { "import", strCab });
                }

                Assert.True(oUi.Done);
                Assert.DoesNotContain(typeof(DataSubstitutionForm), oUi.Seen);
                Assert.Empty(oSite.Values("SELECT Name AS V FROM BatchDef"));
            }
        }

        [Fact]
        public void CredentialsRefuseAnEmptyUserAndAMismatchedConfirmationThenApplyEncrypted()
        {
            using (Site oSite = new Site())
            {
                DataGridViewRow oRow = null;
                Ui oUi = new Ui()
                    .On<CredentialManagementForm>(oForm =>
                    {
                        oRow = oForm.Get<DataGridView>("dataGridViewReleaseSetup").Rows[0];
                        oRow.Cells[1].Value = " ";
                        oForm.Press("btnApply");
                    })
                    .OnBox()
                    .On<CredentialManagementForm>(oForm =>
                    {
                        oRow.Cells[1].Value = "capture";
                        oRow.Cells[2].Value = "pw1";
                        oRow.Cells[3].Value = "pw2";
                        oForm.Press("btnApply");
                    })
                    .OnBox()
                    .On<CredentialManagementForm>(oForm =>
                    {
                        oRow.Cells[3].Value = "pw1";
                        oForm.Press("btnApply");
                    });
                using (oUi)
                {
                    AdminHost.Program.Main(new[] { "credentials" });
                }

                Assert.True(oUi.Done);
                Assert.Equal(new[] { "The specified user name is invalid.", "Passwords did not match" }, oUi.Boxes);
                Assert.DoesNotContain("capture", oSite.Values("SELECT UserName AS V FROM ReleaseSetup"));
                Assert.DoesNotContain("pw1", oSite.Values("SELECT Password AS V FROM ReleaseSetup"));
                Assert.Equal(new[] { "capture" }, oSite.Users());
            }
        }

        [Fact]
        public void ExternalFieldIsAddedThroughThePluginThenItsPropertiesEdited()
        {
            using (Site oSite = new Site())
            {
                Ui oUi = new Ui()
                    .On<ExternalFieldDialog>(oForm => oForm.Press("btnOk"))
                    .On(oForm => oForm.Text == "URL Field", oForm =>
                    {
                        TextBox[] arrBoxes = oForm.Controls.OfType<TextBox>().ToArray();
                        arrBoxes[0].Text = "Customer Portal";
                        arrBoxes[1].Text = "http://intranet/customers";
                        ((Button) oForm.AcceptButton).PerformClick();
                    })
                    .On(oForm => oForm.Text == "URL Field", oForm =>
                    {
                        oForm.Controls.OfType<TextBox>().ToArray()[1].Text = "http://portal/customers";
                        ((Button) oForm.AcceptButton).PerformClick();
                    });
                using (oUi)
                {
                    AdminHost.Program.Main(new[] { "field" });
                }

                Assert.True(oUi.Done);
                Assert.Equal("255", oSite.Values("SELECT Width AS V FROM FieldDef WHERE Name = 'Customer Portal'").Single());
                Assert.Equal(new[] { "Galtarix.ExternalField.Type=Site URL (example)", "Galtarix.ExternalField.Assembly=" + AdminHost.Program.PluginAssembly,
                                     "Galtarix.ExternalField.Data=<UrlField Name=\"Customer Portal\" Url=\"http://portal/customers\" />" },
                             oSite.Values("SELECT Name || '=' || Value AS V FROM FieldDefCustomStringStorage WHERE FieldDefID = " +
                                          "(SELECT FieldDefID FROM FieldDef WHERE Name = 'Customer Portal') ORDER BY StorageID"));
            }
        }

        [Fact]
        public void LockedBatchClassIsNotExported()
        {
            using (Site oSite = new Site())
            using (BatchClassSemaphore oLock = new BatchClassSemaphore())
            {
                AdminHost.Program.OpenSession(true);
                oLock.Seize(1);
                string strCab = oSite.File("Locked.cab");
                Ui oUi = new Ui()
                    .On<BatchExportDialog>(oForm =>
                    {
                        oForm.Get<TextBox>("txtSaveAs").Text = strCab;
                        oForm.Press("buttonAddAll");
                        oForm.Press("buttonExport");
                    })
                    .OnBox();
                using (oUi)
                {
                    AdminHost.Program.Main(new[] { "export" });
                }

                Assert.True(oUi.Done);
                Assert.Contains("already locked", oUi.Boxes.Single());
                Assert.False(File.Exists(strCab));
            }
        }

        [Fact]
        public void HelpShowsTheTopicOfTheShownTab()
        {
            using (new Site())
            {
                Ui oUi = new Ui()
                    .On<BatchExportDialog>(oForm =>
                    {
                        oForm.Get<TabControl>("tabImport").SelectedIndex = 3;
                        oForm.Press("buttonHelp");
                        oForm.Press("buttonCancel");
                    })
                    .OnBox();
                using (oUi)
                {
                    AdminHost.Program.Main(new[] { "export" });
                }

                Assert.True(oUi.Done);
                Assert.StartsWith("Help topic 135315", oUi.Boxes.Single());
            }
        }
    }
}
