/*
 * Drives the Scanner Configuration panel of a started console and checks it against the scanner
 * database through ScannerConfigUtils calls. SavedState first sets aside the console profile and
 * the database file, and Dispose restores them. The constructor then resets the console settings
 * to certified only, not configured, all manufacturers, and makes the console open on this panel.
 * Tests change filters, focus tree nodes by their name column, click buttons and answer dialogs
 * through Dialogs.Run. They then compare the tree, the labels and what the database functions
 * report.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Nodes;
using Galtarix.VRS.Administration.Console;
using Galtarix.VRS.Administration.Console.ScannerConfiguration;
using Galtarix.VRS.Administration.Shared;
using Xunit;
using static GaltarixVRSAdministrationConsole.Tests.ConsoleTests;

namespace GaltarixVRSAdministrationConsole.Tests
{
	/// <summary>
	/// The Scanner Configuration panel as the console joins it, on the scanner database the
	/// scanner configuration keeps beside the program (the shipped sample: Canon DR-C225, Fujitsu
	/// fi-6670 and fi-7160 certified, Canon DR-M160 without its driver and Kodak i2600 not; the
	/// fi-7160 is the default scanner and has two sources). The database and the console's settings
	/// are kept and put back.
	/// </summary>
	public class ScannerConfigurationTests : IDisposable
	{
		/// <summary>
		/// Runs before the constructor body deletes the console profile; restoring the database
		/// file on Dispose keeps changes to defaults and sources within one test.
		/// </summary>
		private readonly SavedState m_oSaved = new SavedState(VacApplicationSettings.GetInstance().AppProfile, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ScannerConfig.txt"));

		public ScannerConfigurationTests()
		{
			File.Delete(VacApplicationSettings.GetInstance().AppProfile);
			VacApplicationSettings oSettings = VacApplicationSettings.GetInstance();
			// Loading after the delete gives the defaults, which are then overridden so every test
			// starts from the same filter state.
			oSettings.LoadSettings();
			oSettings.LastUsedTab = "ScannerConfigurationPanel";
			oSettings.Certified = true;
			oSettings.Configured = false;
			oSettings.ManufacturerSelected = "All";
		}

		public void Dispose()
		{
			m_oSaved.Dispose();
		}

		private static Control Panel(AdminConsoleForm oForm)
		{
			return Assert.IsType<UserControlScannerConfiguration>(Shown(oForm));
		}

		private static TreeList Tree(Control oParent, string strName = "treeListScanners")
		{
			return Find<TreeList>(oParent, strName);
		}

		/// <summary>
		/// The scanners the tree lists, by manufacturer.
		/// </summary>
		private static string[] Scanners(AdminConsoleForm oForm)
		{
			// The first root holds manufacturers with their scanners beneath them; this flattens
			// the scanner names in tree order. The second root holds entries such as File Import.
			return Tree(Panel(oForm)).Nodes[0].Nodes.SelectMany(oMfg => oMfg.Nodes.Select(oScanner => oScanner.GetValue("name"))).Cast<string>().ToArray();
		}

		private static void Focus(TreeList oTree, string strName)
		{
			oTree.FocusedNode = oTree.FindNodeByFieldValue("name", strName);
		}

		private static void Click(Control oParent, string strButton)
		{
			Find<SimpleButton>(oParent, strButton).PerformClick();
		}

		/// <summary>
		/// Calls a reader with a 100-character buffer and a limit of 99, asserts that it returns 0,
		/// and gives the text it wrote; used for the default scanner and for a scanner's default
		/// source.
		/// </summary>
		private static string Default(Func<StringBuilder, int, int> oRead)
		{
			StringBuilder sb = new StringBuilder(100);
			Assert.Equal(0, oRead(sb, 99));
			return sb.ToString();
		}

		private static string[] Sources(string strScanner)
		{
			StringBuilder sbSources = new StringBuilder(2000), sbTypes = new StringBuilder(2000);
			ScannerConfigUtils.ScannerConfig_GetScannerSources(strScanner, sbSources, 2000, sbTypes, 2000);
			// Sources come back as one ';'-separated string with empty parts dropped; the types
			// buffer is filled but not used.
			return sbSources.ToString().Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
		}

		[Fact]
		public void TheScannerListFollowsTheCertifiedConfiguredAndManufacturerFilters()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				Control oPanel = Panel(oForm);
				Assert.Equal("Fujitsu fi-7160", Find<LabelControl>(oPanel, "labelDefaultScanner").Text);
				Assert.Equal("Fujitsu fi-7160 - ISIS", Find<LabelControl>(oPanel, "labelDefaultSource").Text);
				// With the certified filter on, three scanners are listed and the default scanner
				// is focused.
				Assert.Equal(new[] { "Canon DR-C225", "Fujitsu fi-6670", "Fujitsu fi-7160" }, Scanners(oForm));
				Assert.Equal("Fujitsu fi-7160", Tree(oPanel).FocusedNode.GetValue("name"));
				Assert.Equal("File Import", Tree(oPanel).Nodes[1].Nodes[0].GetValue("name"));

				Find<CheckEdit>(oPanel, "checkEditVRSCertified").Checked = false;
				Assert.Equal(new[] { "Canon DR-C225", "Canon DR-M160", "Fujitsu fi-6670", "Fujitsu fi-7160", "Kodak i2600" }, Scanners(oForm));
				ComboBoxEdit oManufacturer = Find<ComboBoxEdit>(oPanel, "comboBoxEditManufacturer");
				Assert.Equal(new[] { "All", "Canon", "Fujitsu", "Kodak" }, oManufacturer.Properties.Items.Cast<NamedValuePair>().Select(oItem => oItem.ToString()));

				// The configured-sources filter leaves only the scanner that has configured
				// sources.
				Find<CheckEdit>(oPanel, "checkEditConfiguredSources").Checked = true;
				Assert.Equal(new[] { "Fujitsu fi-7160" }, Scanners(oForm));

				Find<CheckEdit>(oPanel, "checkEditConfiguredSources").Checked = false;
				// Index 3 is the fourth manufacturer item, counting "All" as the first.
				oManufacturer.SelectedIndex = 3;
				Assert.Equal(new[] { "Kodak i2600" }, Scanners(oForm));
			}
		}

		[Fact]
		public void TheFiltersAreSavedOnLeavingThePanelAndRestoredAtTheNextStart()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				Find<CheckEdit>(Panel(oForm), "checkEditVRSCertified").Checked = false;
				Find<ComboBoxEdit>(Panel(oForm), "comboBoxEditManufacturer").SelectedIndex = 1;
				// Leaving the panel saves the filters; the console is then closed, and a new
				// settings object reads them from storage.
				Select(oForm, "About");
				oForm.Close();
			}

			VacApplicationSettings oSaved = new VacApplicationSettings();
			oSaved.LoadSettings();
			// Configured stays false, as the constructor set it.
			Assert.Equal(new object[] { false, false, "Canon" }, new object[] { oSaved.Certified, oSaved.Configured, oSaved.ManufacturerSelected });

			using (AdminConsoleForm oForm = StartConsole())
			{
				Select(oForm, "Scanner Configuration");
				Assert.False(Find<CheckEdit>(Panel(oForm), "checkEditVRSCertified").Checked);
				Assert.Equal(new[] { "Canon DR-C225", "Canon DR-M160" }, Scanners(oForm));
			}
		}

		[Fact]
		public void SetAsDefaultMakesTheFocusedScannerTheDefaultAndWarnsOfAMissingDriver()
		{
			using (AdminConsoleForm oForm = StartConsole())
			{
				Control oPanel = Panel(oForm);
				Find<CheckEdit>(oPanel, "checkEditVRSCertified").Checked = false;
				// This scanner is listed only with the certified filter off. Its driver is
				// missing, so making it the default shows a warning and still succeeds.
				Focus(Tree(oPanel), "Canon DR-M160");
				List<string> oMessages = Dialogs.Run(() => Click(oPanel, "simpleButtonSetDefault"), DialogResult.OK);

				Assert.Equal(new[] { "Scanner Driver Not Found: The driver cndrm160.twain of the scanner Canon DR-M160 is not installed yet. The scanner is made the default anyway; install its driver before scanning." }, oMessages);
				Assert.Equal("Canon DR-M160", Default(ScannerConfigUtils.ScannerConfig_GetDefaultScanner));
				Assert.Equal("Canon DR-M160", Find<LabelControl>(oPanel, "labelDefaultScanner").Text);
				// The icons of the old and the new default swap to their other state.
				Assert.Equal(10, Tree(oPanel).FindNodeByFieldValue("name", "Canon DR-M160").ImageIndex);
				Assert.Equal(4, Tree(oPanel).FindNodeByFieldValue("name", "Fujitsu fi-7160").ImageIndex);
			}
		}

		[Fact]
		public void AStoredDefaultScannerThatIsGoneIsOfferedForClearing()
		{
			// Stores a default scanner name the shipped database does not list, so the clearing
			// question appears during start-up. That is why StartConsole runs inside Dialogs.Run
			// and the form is assigned from within it.
			ScannerConfigUtils.ScannerConfig_ConfigScanner("Gone Scanner", "gone.isis", 0, 0, false);
			AdminConsoleForm oForm = null;
			List<string> oMessages = Dialogs.Run(() => oForm = StartConsole(), DialogResult.Yes);
			using (oForm)
			{
				Assert.Equal(new[] { "Scanner Configuration: The default scanner Gone Scanner was not found. Do you want to clear the default scanner?" }, oMessages);
				Assert.Equal(string.Empty, Default(ScannerConfigUtils.ScannerConfig_GetDefaultScanner));
				Assert.Equal(string.Empty, Find<LabelControl>(Panel(oForm), "labelDefaultScanner").Text);
			}
		}

		[Fact]
		public void RestoreDefaultSourcesPutsBackTheStandardSources()
		{
			// A custom source made the default; Restore Defaults later replaces the scanner's
			// sources with the two standard ones and their standard default.
			ScannerConfigUtils.ScannerConfig_CreateSource("Fujitsu fi-7160", "Custom", "fi7160.isis", 1, 1);
			ScannerConfigUtils.ScannerConfig_SetScannerDefaultSource("Fujitsu fi-7160", "Custom");
			using (AdminConsoleForm oForm = StartConsole())
			{
				Control oPanel = Panel(oForm);
				Assert.Equal("Custom", Find<LabelControl>(oPanel, "labelDefaultSource").Text);
				Focus(Tree(oPanel), "Canon DR-C225");
				// For the scanner focused here, which has no custom source, Restore Defaults is
				// disabled.
				Assert.False(Find<SimpleButton>(oPanel, "simpleButtonRestoreDefaults").Enabled);

				Focus(Tree(oPanel), "Fujitsu fi-7160");
				Click(oPanel, "simpleButtonRestoreDefaults");

				Assert.Equal(new[] { "Fujitsu fi-7160 - ISIS", "Fujitsu fi-7160 - ISIS QC LATER" }, Sources("Fujitsu fi-7160"));
				Assert.Equal("Fujitsu fi-7160 - ISIS", Find<LabelControl>(oPanel, "labelDefaultSource").Text);
			}
		}

		[Fact]
		public void ConfigureSourcesCreatesChecksEditsDeletesAndCreatesTheStandardSources()
		{
			// oEditSource fills nQuality and nStyle once the properties dialog is accepted; nType,
			// nAlign and nPad only receive the other outputs.
			int nQuality = 0, nStyle = 0, nType, nAlign, nPad;
			// One step for each showing of the sources dialog, in order: New, Properties of Front,
			// Create the standard sources, Delete Front, Help, Close.
			Queue<Action<Form>> oSourcesSteps = new Queue<Action<Form>>(new Action<Form>[]
			{
				oDialog => Click(oDialog, "simpleButtonNew"),
				oDialog => { Focus(Tree(oDialog, "treeListSources"), "Front"); Click(oDialog, "simpleButtonProperties"); },
				oDialog => Click(oDialog, "simpleButtonCreate"),
				oDialog => { Focus(Tree(oDialog, "treeListSources"), "Front"); Click(oDialog, "simpleButtonDelete"); },
				oDialog => Click(oDialog, "simpleButtonHelp"),
				oDialog => Click(oDialog, "simpleButtonClose"),
			});
			// Names for the new-source dialog: blank, reserved, a forbidden '|', a duplicate of a
			// standard source in another case, and finally " Front ", which is then found as
			// Front.
			Queue<string> oNames = new Queue<string>(new[] { " ", "VRS QC Later", "Front|Back", "fujitsu FI-7160 - isis", " Front " });
			Action<Form> oNewSource = oDialog =>
			{
				Find<TextEdit>(oDialog, "textSourceName").Text = oNames.Dequeue();
				Find<SpinEdit>(oDialog, "spinEditCompressionQuality").Value = 90;
				Click(oDialog, "simpleButtonOk");
			};
			Action<Form> oEditSource = oDialog =>
			{
				Find<RadioGroup>(oDialog, "radioGroupTIFFJPEGStyle").SelectedIndex = 2;
				Click(oDialog, "simpleButtonOk");
				ScannerConfigUtils.ScannerConfig_GetSourceProperties("Canon DR-C225", "Front", out nType, out nAlign, out nPad, out nQuality, out nStyle);
			};
			string strLog = Path.Combine(VacApplicationSettings.GetInstance().LogFilePath, "VAC.log");
			// The log length before the console starts marks where this test's log output begins.
			long nLogLength = File.Exists(strLog) ? new FileInfo(strLog).Length : 0;
			using (AdminConsoleForm oForm = StartConsole())
			{
				Focus(Tree(Panel(oForm)), "Canon DR-C225");
				// The sources dialog takes its next step. Other forms get a name while names
				// remain, and after that they are the properties dialog. Message boxes are
				// answered Yes, which also confirms the delete.
				List<string> oMessages = Dialogs.Run(() => Click(Panel(oForm), "simpleButtonConfigureSources"), DialogResult.Yes, oDialog =>
				{
					if (oDialog is ConfigureSources)
						oSourcesSteps.Dequeue()(oDialog);
					else if (oNames.Count > 0)
						oNewSource(oDialog);
					else
						oEditSource(oDialog);
				});

				Assert.Equal(new[]
				{
					"Invalid Source Name: Enter a source name.",
					"Invalid Source Name: The source name VRS QC Later is reserved. Enter another name.",
					"Invalid Source Name: A source name cannot contain any of these characters: [ ] | = ;",
					"Duplicate Source Name: The scanner Fujitsu fi-7160 already has a source of this name.",
					"Delete Source: Do you want to delete the source Front?",
				}, oMessages);
				// The quality of 90 set on creation and the style of 2 set in the properties
				// dialog are read back from the database.
				Assert.Equal(new[] { 90, 2 }, new[] { nQuality, nStyle });
				// After Front is deleted, only the standard sources from Create remain, and the
				// first of them is the default.
				Assert.Equal(new[] { "Canon DR-C225 - ISIS", "Canon DR-C225 - ISIS QC LATER" }, Sources("Canon DR-C225"));
				Assert.Equal("Canon DR-C225 - ISIS", Default((sb, n) => ScannerConfigUtils.ScannerConfig_GetScannerDefaultSource("Canon DR-C225", sb, n)));
				// Help writes a not-found line to the log; only the text written after the
				// recorded length is searched.
				Assert.Contains("VRS_help/c_configuresources.html (context 25621) not found", File.ReadAllText(strLog).Substring((int)nLogLength));
			}
		}
	}
}
