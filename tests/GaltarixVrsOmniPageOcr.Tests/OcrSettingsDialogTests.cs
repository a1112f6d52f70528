/*
 * Drives the OCR engine's settings dialogs through ConfigureEngine and checks both what the
 * dialogs refuse and what reaches the engine's next run. Each test gets its own temp folder
 * holding the profile file and a two-page TIFF, and the constructor uninitializes and
 * reinitializes the shared engine so earlier changes are gone. Configure hands every dialog that
 * appears to the next queued step; each step first checks the dialog's class, then sets private
 * controls found by reflection and clicks buttons, while message texts are collected for
 * AssertMessages. Effects are checked by running the engine and reading its output, by reading the
 * engine's private settings fields, and by loading the profile file with a new OcrProfileMgr.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using Galtarix.Vrs.Ocr;
using GaltarixVRSAdministrationConsole.Tests;
using GaltarixVrsOcr.Tests;
using ProfilesStorageMgr = Galtarix.Vrs.OcrProfile.Serialization.ProfilesStorageMgr;
using Xunit;

namespace GaltarixVrsOmniPageOcr.Tests
{
    /// <summary>
    /// The OCR engine's settings dialogs, opened by ConfigureEngine as a host opens them, with the
    /// OCR profiles in a file of the tests' own and a drawn two-page TIFF to OCR.
    /// </summary>
    public class OcrSettingsDialogTests : IDisposable
    {
        private readonly string m_strFolder = Path.Combine(Path.GetTempPath(), "GaltarixVrsOmniPageOcr.Tests-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Read before the constructor body changes the static path, so Dispose can restore it.
        /// </summary>
        private readonly string m_strDefaultPath = ProfilesStorageMgr.ProfilesFilePath;
        private readonly OCREngineFactory m_factory;
        private readonly IOcrEngine m_engine;
        private readonly string m_strPages;
        /// <summary>
        /// Replaced by each Configure call, so AssertMessages only sees that call's message boxes.
        /// </summary>
        private List<string> m_messages;

        public OcrSettingsDialogTests()
        {
            Directory.CreateDirectory(m_strFolder);
            ProfilesStorageMgr.ProfilesFilePath = Path.Combine(m_strFolder, "OcrProfiles.xml");
            m_strPages = TestPages.SaveTiff(Path.Combine(m_strFolder, "pages.tif"), "Invoice number 4712", "Delivery note 815");
            m_factory = OcrEngineLoader.GetInstance().GetOCREngineFactory();
            // Each test starts from the engine's own settings.
            m_factory.UnInitializeEngine();
            Assert.True(m_factory.InitializeEngine());
            m_engine = m_factory.GetEngine();
        }

        public void Dispose()
        {
            ProfilesStorageMgr.ProfilesFilePath = m_strDefaultPath;
            // The engine is left initialized here; the next test's constructor resets it.
            Directory.Delete(m_strFolder, true);
        }

        #region Helpers

        /// <summary>A step of a user on the dialog of that class.</summary>
        private static Action<Form> On(string strForm, Action<Form> act)
        {
            return dlg =>
            {
                // Checking the class name first makes a dialog that comes up out of turn fail at
                // this step instead of being driven by the wrong actions.
                Assert.Equal(strForm, dlg.GetType().Name);
                act(dlg);
            };
        }

        private static T Get<T>(Form form, string strField)
        {
            // Controls are private fields, reached by name on the form's concrete type.
            return (T)form.GetType().GetField(strField, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        private static void Click(Form form, string strButton)
        {
            Get<SimpleButton>(form, strButton).PerformClick();
        }

        /// <summary>
        /// Opens the engine's dialog for the type, as a host does, and hands the dialogs that come
        /// up to the steps in turn; message boxes are answered Yes (or their only button) and kept
        /// in m_messages. Returns ConfigureEngine's result.
        /// </summary>
        private bool Configure(OcrType type, params Action<Form>[] arrSteps)
        {
            Queue<Action<Form>> steps = new Queue<Action<Form>>(arrSteps);
            bool bResult = false;
            // bResult is set inside the action passed to Dialogs.Run; each dialog that comes up
            // takes the next step, so one dialog more than there are steps makes Dequeue throw on
            // the empty queue.
            m_messages = Dialogs.Run(() => bResult = m_engine.ConfigureEngine(null, type), DialogResult.Yes, dlg => steps.Dequeue()(dlg));
            // Every step must have been used: a dialog sequence that ended early leaves steps
            // behind and fails here.
            Assert.Empty(steps);
            return bResult;
        }

        /// <summary>The message boxes of the last Configure said these texts, in this order.</summary>
        private void AssertMessages(params string[] arrTexts)
        {
            // Counts must match and each message must contain its fragment at the same position,
            // so both the number and the order of message boxes matter.
            Assert.Equal(arrTexts.Length, m_messages.Count);
            for (int i = 0; i < arrTexts.Length; i++)
                Assert.Contains(arrTexts[i], m_messages[i]);
        }

        /// <summary>The settings of a type that the engine's next run applies.</summary>
        private T EngineSettings<T>(string strField)
        {
            // Reads the engine's private per-type settings field, the one the next Ocr_Execute
            // applies.
            return (T)m_engine.GetType().GetField(strField, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(m_engine);
        }

        private static void SelectItem(ComboBoxEdit comboBox, string strText)
        {
            comboBox.SelectedIndex = comboBox.FindStringExact(strText);
        }

        /// <summary>Moves a language from one list to the other as a user does: focus, select, button.</summary>
        private static void MoveLanguage(Form dlg, string strList, string strLanguage, string strButton)
        {
            ListBoxControl listBox = Get<ListBoxControl>(dlg, strList);
            listBox.Focus();
            listBox.SelectedIndex = listBox.FindStringExact(strLanguage);
            Click(dlg, strButton);
        }

        private static string[] ProfileNames(Form dlg)
        {
            // Lists the profile names the combo box offers, in its own order.
            return Get<ComboBoxEdit>(dlg, "cboEditProfileName").Items.Cast<object>().Select(item => item.ToString()).ToArray();
        }

        private static string ZipEntry(string strPath, string strEntry)
        {
            // Returns one part of a zip package as text; GetEntry gives null for a missing name,
            // so a wrong part name fails when it is opened.
            using (ZipArchive zip = ZipFile.OpenRead(strPath))
            using (StreamReader reader = new StreamReader(zip.GetEntry(strEntry).Open()))
                return reader.ReadToEnd();
        }

        private string Run(OcrType type, string strName)
        {
            string strOutput = Path.Combine(m_strFolder, strName);
            // The TIFF is queued again for every run, since each run only handles the files queued
            // for it.
            m_engine.Ocr_Enqueue(m_strPages);
            // Every run must succeed with 1 before its output is inspected.
            Assert.Equal(1, m_engine.Ocr_Execute(strOutput, type, true, new BackgroundWorker { WorkerReportsProgress = true }));
            return strOutput;
        }

        #endregion

        [Fact]
        public void PdfDialogOkAppliesToTheNextRunAndCancelLeavesIt()
        {
            Assert.True(Configure(OcrType.PDF, On("PdfSettingsDlg", dlg =>
            {
                // Turning searchable off and pressing OK makes the next PDF image-only, so its
                // text is empty.
                Get<CheckEdit>(dlg, "chkEditMakePdfSearchable").Checked = false;
                Click(dlg, "btnOK");
            })));
            Assert.Equal(string.Empty, TestPages.ReadText(Run(OcrType.PDF, "images.pdf")).Trim());

            // Cancel returns false and discards the checkbox change, so the following PDF is still
            // without text.
            Assert.False(Configure(OcrType.PDF, On("PdfSettingsDlg", dlg =>
            {
                Get<CheckEdit>(dlg, "chkEditMakePdfSearchable").Checked = true;
                Click(dlg, "btnCancel");
            })));
            Assert.Equal(string.Empty, TestPages.ReadText(Run(OcrType.PDF, "still.pdf")).Trim());
        }

        [Fact]
        public void DocxDialogOkAppliesToTheNextRunAndCancelLeavesIt()
        {
            Assert.True(Configure(OcrType.DOCX, On("DocxSettingsDlg", dlg =>
            {
                Get<CheckEdit>(dlg, "chkEditPageBreakAsPageSep").Checked = false;
                Click(dlg, "btnOK");
            })));
            // w:type="page" marks a WordprocessingML page break; with page breaks as separators
            // off, none appears in the body.
            Assert.DoesNotContain("w:type=\"page\"", ZipEntry(Run(OcrType.DOCX, "nobreaks.docx"), "word/document.xml"));

            Assert.False(Configure(OcrType.DOCX, On("DocxSettingsDlg", dlg =>
            {
                Get<CheckEdit>(dlg, "chkEditPageBreakAsPageSep").Checked = true;
                Click(dlg, "btnCancel");
            })));
            Assert.DoesNotContain("w:type=\"page\"", ZipEntry(Run(OcrType.DOCX, "still.docx"), "word/document.xml"));
        }

        [Fact]
        public void PptxDialogOkAppliesToTheNextRunAndCancelLeavesIt()
        {
            Assert.True(Configure(OcrType.PPTX, On("PptxSettingsDlg", dlg =>
            {
                Get<CheckEdit>(dlg, "chkEditPageBreaks").Checked = true;
                SelectItem(Get<ComboBoxEdit>(dlg, "cboEditResolution"), "150 DPI");
                Click(dlg, "btnOK");
            })));
            Assert.False(Configure(OcrType.PPTX, On("PptxSettingsDlg", dlg =>
            {
                Get<CheckEdit>(dlg, "chkEditPageBreaks").Checked = false;
                Click(dlg, "btnCancel");
            })));

            // Neither setting shows plainly in the slides, so both are read from the engine's
            // settings field; the cancelled dialog must not have undone PageBreaks or the 150 DPI
            // picture choice, and the run only proves text still comes through.
            IPptxOcrProfileSettings settings = EngineSettings<IPptxOcrProfileSettings>("m_PptxSettings");
            Assert.True(settings.PageBreaks);
            Assert.Equal((int)PictureResolution.DPI150, settings.Pictures);
            Assert.Contains("Invoice number 4712", TestPages.ReadText(Run(OcrType.PPTX, "slides.pptx")));
        }

        [Fact]
        public void XlsxDialogOkAppliesToTheNextRunAndCancelLeavesIt()
        {
            Assert.True(Configure(OcrType.XLSX, On("XlsxSettingsDlg", dlg =>
            {
                Get<TextEdit>(dlg, "txtEditOverviewSheetName").Text = "Summary";
                Click(dlg, "btnOK");
            })));
            Assert.False(Configure(OcrType.XLSX, On("XlsxSettingsDlg", dlg =>
            {
                Get<TextEdit>(dlg, "txtEditOverviewSheetName").Text = "Other";
                Click(dlg, "btnCancel");
            })));
            // The overview sheet name set with OK appears as a sheet name in workbook.xml; Other
            // from the cancelled dialog does not replace it.
            Assert.Contains("name=\"Summary\"", ZipEntry(Run(OcrType.XLSX, "book.xlsx"), "xl/workbook.xml"));
        }

        [Fact]
        public void ExcelSheetNamesMayNotBeEmpty()
        {
            Assert.False(Configure(OcrType.XLSX,
                On("XlsxSettingsDlg", dlg =>
                {
                    // A name of only a space is refused and the dialog comes up again, which is
                    // why the next step expects XlsxSettingsDlg once more; the second OK is
                    // refused for the empty prefix.
                    Get<TextEdit>(dlg, "txtEditOverviewSheetName").Text = " ";
                    Click(dlg, "btnOK");
                }),
                On("XlsxSettingsDlg", dlg =>
                {
                    Get<TextEdit>(dlg, "txtEditOverviewSheetName").Text = "Summary";
                    Get<TextEdit>(dlg, "txtEditSheetNamePrefix").Text = string.Empty;
                    Click(dlg, "btnOK");
                }),
                On("XlsxSettingsDlg", dlg => Click(dlg, "btnCancel"))));
            // Each refusal produced one message box, the overview one first and the prefix one
            // second.
            AssertMessages("Overview", "Page");
        }

        [Fact]
        public void ProfilesAreSavedAsChosenSavedAndDeletedAndKeptInTheProfileFile()
        {
            Assert.False(Configure(OcrType.XLSX,
                On("XlsxSettingsDlg", dlg =>
                {
                    // The default profile is read-only.
                    Assert.Equal(new[] { "Default" }, ProfileNames(dlg));
                    // A change on the read-only default leaves Save and Delete disabled, so Save
                    // As is the only way to keep it.
                    Get<CheckEdit>(dlg, "chkEditPageColor").Checked = true;
                    Assert.False(Get<SimpleButton>(dlg, "btnSave").Enabled);
                    Assert.False(Get<SimpleButton>(dlg, "btnDelete").Enabled);
                    Click(dlg, "btnSaveAs");
                }),
                On("SaveAsProfile", dlg =>
                {
                    Get<TextEdit>(dlg, "txtEditProfileName").Text = "Archive";
                    Click(dlg, "btnOK");
                }),
                On("XlsxSettingsDlg", dlg =>
                {
                    // After Save As, the new profile is the selected one.
                    Assert.Equal("Archive", Get<ComboBoxEdit>(dlg, "cboEditProfileName").Text);
                    Get<CheckEdit>(dlg, "chkEditBullets").Checked = false;
                    Click(dlg, "btnSave");
                    // Save writes the change and disables itself again until the next edit.
                    Assert.False(Get<SimpleButton>(dlg, "btnSave").Enabled);
                    // Cancel still makes Configure return false, but the profile file already
                    // holds Archive with both changes.
                    Click(dlg, "btnCancel");
                })));

            OcrProfileMgr profiles = new OcrProfileMgr();
            Assert.True(profiles.LoadProfiles());
            IXlsxOcrProfileSettings archive = profiles.GetXlsxProfiles().Single(p => p.Name == "Archive");
            Assert.True(archive.PageColor);
            Assert.False(archive.Bullets);

            Assert.True(Configure(OcrType.XLSX,
                On("XlsxSettingsDlg", dlg =>
                {
                    // The dialog opens with the engine's settings, which the cancelled dialog
                    // never changed; choosing Archive loads its stored values into the controls.
                    Assert.False(Get<CheckEdit>(dlg, "chkEditPageColor").Checked);
                    SelectItem(Get<ComboBoxEdit>(dlg, "cboEditProfileName"), "Archive");
                    Assert.True(Get<CheckEdit>(dlg, "chkEditPageColor").Checked);
                    // Delete asks for confirmation, which Configure answers Yes; the dialog then
                    // comes up again with only Default, which is selected.
                    Click(dlg, "btnDelete");
                }),
                On("XlsxSettingsDlg", dlg =>
                {
                    Assert.Equal(new[] { "Default" }, ProfileNames(dlg));
                    Assert.Equal("Default", Get<ComboBoxEdit>(dlg, "cboEditProfileName").Text);
                    Click(dlg, "btnOK");
                })));
            // The only message box was that confirmation, quoting the profile name.
            AssertMessages("\"Archive\"");

            // Loading again into the same manager reads the file anew, and Archive is gone from
            // it.
            Assert.True(profiles.LoadProfiles());
            Assert.Equal(new[] { "Default" }, profiles.GetXlsxProfiles().Select(p => p.Name));
        }

        [Fact]
        public void SaveAsRefusesAnEmptyOrExistingNameAndStaysOpen()
        {
            Assert.False(Configure(OcrType.DOCX,
                On("DocxSettingsDlg", dlg => Click(dlg, "btnSaveAs")),
                On("SaveAsProfile", dlg =>
                {
                    // Whitespace counts as an empty name, and DEFAULT matches the existing Default
                    // whatever its case; each refusal shows a message and brings the Save As
                    // dialog back.
                    Get<TextEdit>(dlg, "txtEditProfileName").Text = "  ";
                    Click(dlg, "btnOK");
                }),
                On("SaveAsProfile", dlg =>
                {
                    Get<TextEdit>(dlg, "txtEditProfileName").Text = "DEFAULT";
                    Click(dlg, "btnOK");
                }),
                On("SaveAsProfile", dlg => Click(dlg, "btnCancel")),
                On("DocxSettingsDlg", dlg => Click(dlg, "btnCancel"))));
            AssertMessages("name is empty", "\"DEFAULT\" already exists");

            OcrProfileMgr profiles = new OcrProfileMgr();
            Assert.True(profiles.LoadProfiles());
            // Nothing was saved, so only the default Docx profile is in the file.
            Assert.Equal(new[] { "Default" }, profiles.GetDocxProfiles().Select(p => p.Name));
        }

        [Fact]
        public void LanguagesDialogSetsLanguagesCharacterSetAndTextDirection()
        {
            Assert.True(Configure(OcrType.DOCX,
                On("DocxSettingsDlg", dlg => Click(dlg, "btnSelectLanguages")),
                On("Languages", dlg =>
                {
                    MoveLanguage(dlg, "lbAvailableLanguages", "German", "btnAdd");
                    // Text direction stays disabled with German added and is enabled only once
                    // Arabic is selected.
                    Assert.False(Get<GroupControl>(dlg, "grbTextDirection").Enabled);
                    MoveLanguage(dlg, "lbAvailableLanguages", "Arabic", "btnAdd");
                    Assert.True(Get<GroupControl>(dlg, "grbTextDirection").Enabled);
                    Get<RadioGroup>(dlg, "rdoGroupTextDirection").SelectedIndex = 1;
                    // Character set index 0 disables the code page list; in the engine settings
                    // this shows as SystemCodePage true.
                    Get<RadioGroup>(dlg, "rdoGroupCharSet").SelectedIndex = 0;
                    Assert.False(Get<ComboBoxEdit>(dlg, "cboEditCodePage").Enabled);
                    Click(dlg, "btnOK");
                }),
                On("DocxSettingsDlg", dlg =>
                {
                    // The languages field lists the selected names alphabetically, separated by a
                    // semicolon and a space.
                    Assert.Equal("Arabic; English; German", Get<TextEdit>(dlg, "txtEditLanguages").Text);
                    Click(dlg, "btnOK");
                })));

            IDocxOcrProfileSettings settings = EngineSettings<IDocxOcrProfileSettings>("m_DocxSettings");
            // IDs are sorted before comparing, so only the set of stored languages is checked, not
            // their order.
            Assert.Equal(new[] { 0, 1, 124 }, settings.Languages.Select(l => l.LangID).OrderBy(id => id));
            Assert.Equal(1, settings.TextDirection);
            Assert.True(settings.SystemCodePage);
        }

        [Fact]
        public void LanguagesAreOneToFiveAndTextDirectionGoesBackWithoutARightToLeftLanguage()
        {
            Assert.False(Configure(OcrType.PDF,
                On("PdfSettingsDlg", dlg => Click(dlg, "btnSelectLanguages")),
                On("Languages", dlg =>
                {
                    // With English removed the list is empty; OK is refused with a message and the
                    // Languages dialog comes up again.
                    MoveLanguage(dlg, "lbSelectedLanguages", "English", "btnRemove");
                    Click(dlg, "btnOK");
                }),
                On("Languages", dlg =>
                {
                    MoveLanguage(dlg, "lbAvailableLanguages", "Hebrew", "btnAdd");
                    // Removing the only right-to-left language disables text direction and resets
                    // it to the first choice.
                    Get<RadioGroup>(dlg, "rdoGroupTextDirection").SelectedIndex = 2;
                    MoveLanguage(dlg, "lbSelectedLanguages", "Hebrew", "btnRemove");
                    Assert.False(Get<GroupControl>(dlg, "grbTextDirection").Enabled);
                    Assert.Equal(0, Get<RadioGroup>(dlg, "rdoGroupTextDirection").SelectedIndex);
                    // The first five fit; adding Swedish as a sixth is refused with the up to 5
                    // languages message.
                    foreach (string strLanguage in new[] { "German", "French", "Dutch", "Danish", "Finnish", "Swedish" })
                        MoveLanguage(dlg, "lbAvailableLanguages", strLanguage, "btnAdd");
                }),
                On("Languages", dlg =>
                {
                    Assert.Equal(5, Get<ListBoxControl>(dlg, "lbSelectedLanguages").Items.Count);
                    Click(dlg, "btnCancel");
                }),
                On("PdfSettingsDlg", dlg =>
                {
                    // Cancel on Languages leaves the PDF dialog's language text at English.
                    Assert.Equal("English", Get<TextEdit>(dlg, "txtEditLanguages").Text);
                    Click(dlg, "btnCancel");
                })));
            AssertMessages("is required for OCR", "up to 5 languages");
        }

        [Fact]
        public void AdvancedDialogSetsPerformanceRotationEnhancementAndTextType()
        {
            Assert.True(Configure(OcrType.PPTX,
                On("PptxSettingsDlg", dlg => Click(dlg, "btnAdvancedOcr")),
                On("AdvancedOcrSettingsDlg", dlg =>
                {
                    // Performance index 2 is stored as EnginePerformance.ACCURATE, Reverse
                    // rotation as 3, enhancement Yes as 1 and text type index 1 as 1.
                    Get<RadioGroup>(dlg, "rdoGroupPerformance").SelectedIndex = 2;
                    SelectItem(Get<ComboBoxEdit>(dlg, "cboEditRotation"), "Reverse rotation");
                    SelectItem(Get<ComboBoxEdit>(dlg, "cboEditResolutionEnhancement"), "Yes");
                    Get<RadioGroup>(dlg, "rdoGroupTextType").SelectedIndex = 1;
                    Click(dlg, "btnOK");
                }),
                On("PptxSettingsDlg", dlg => Click(dlg, "btnOK"))));

            IPptxOcrProfileSettings settings = EngineSettings<IPptxOcrProfileSettings>("m_PptxSettings");
            Assert.Equal((int)EnginePerformance.ACCURATE, settings.EnginePerformance);
            Assert.Equal(3, settings.ImageRotation);
            Assert.Equal(1, settings.ImageResolutionEnhancement);
            Assert.Equal(1, settings.TextType);
        }

        [Fact]
        public void PdfPasswordsAreConfirmedAndAMismatchedRetypeKeepsTheConfirmationOpen()
        {
            Assert.True(Configure(OcrType.PDF,
                On("PdfSettingsDlg", dlg =>
                {
                    SelectItem(Get<ComboBoxEdit>(dlg, "cboEditEncryption"), "AES 128 bits");
                    Get<TextEdit>(dlg, "txtEditOpenPassword").Text = "Open1234";
                    Get<TextEdit>(dlg, "txtEditPermissionPassword").Text = "Owner5678";
                    // With encryption and both passwords set, OK opens a confirmation for the open
                    // password; a retype differing only in case is refused with a must match
                    // message and the confirmation comes up again, then the permissions password
                    // is confirmed the same way.
                    Click(dlg, "btnOK");
                }),
                On("ConfirmUserPasswordDlg", dlg =>
                {
                    Get<TextEdit>(dlg, "textEditPassword").Text = "open1234";
                    Click(dlg, "btnOK");
                }),
                On("ConfirmUserPasswordDlg", dlg =>
                {
                    Get<TextEdit>(dlg, "textEditPassword").Text = "Open1234";
                    Click(dlg, "btnOK");
                }),
                On("ConfirmUserPasswordDlg", dlg =>
                {
                    Assert.Equal("Permissions Password", dlg.Text);
                    Get<TextEdit>(dlg, "textEditPassword").Text = "Owner5678";
                    Click(dlg, "btnOK");
                })));
            AssertMessages("must match");

            string strPdf = Run(OcrType.PDF, "secret.pdf");
            // The raw PDF carries an /Encrypt entry, and pdftotext output contains none of the
            // page text.
            Assert.Contains("/Encrypt", File.ReadAllText(strPdf));
            Assert.DoesNotContain("Invoice", TestPages.ReadText(strPdf));
        }

        [Fact]
        public void PdfPasswordRulesKeepTheDialogOpen()
        {
            // Each call gives a step that picks AES 256, enters the two passwords and presses OK;
            // every refused pair brings PdfSettingsDlg back for the next step.
            Func<string, string, Action<Form>> enter = (strOpen, strPermissions) => On("PdfSettingsDlg", dlg =>
            {
                SelectItem(Get<ComboBoxEdit>(dlg, "cboEditEncryption"), "AES 256 bits");
                Get<TextEdit>(dlg, "txtEditOpenPassword").Text = strOpen;
                Get<TextEdit>(dlg, "txtEditPermissionPassword").Text = strPermissions;
                Click(dlg, "btnOK");
            });
            // Refused in turn: an open password with a space, one of three characters, a
            // permission password with a space, both empty, and two that are equal apart from
            // case; Good1234 alone passes on to confirmation, whose Cancel returns to the settings
            // dialog.
            Assert.False(Configure(OcrType.PDF,
                enter("ab cd", string.Empty), enter("abc", string.Empty), enter("abcd", "wx yz"), enter(string.Empty, string.Empty),
                enter("Same1234", "sAME1234"), enter("Good1234", string.Empty), On("ConfirmUserPasswordDlg", dlg => Click(dlg, "btnCancel")),
                On("PdfSettingsDlg", dlg => Click(dlg, "btnCancel"))));
            // The five fragments line up one to one with the five refused entries above.
            AssertMessages("correct open password", "no more than 32", "correct permission password", "Cannot specify empty string", "cannot be the same");
        }
    }
}
