/*
 * Checks the OCR profile manager's add, remove, save and load rules against a profile file in a
 * per-test temp folder. The constructor points the static ProfilesStorageMgr.ProfilesFilePath
 * there and Dispose points it back, so every test starts without a file. Reload builds a new
 * manager and loads from disk, which stands for a restart and shows what SaveProfiles actually
 * wrote.
 */
using System;
using System.IO;
using System.Linq;
using Galtarix.Vrs.Ocr;
using ProfilesStorageMgr = Galtarix.Vrs.OcrProfile.Serialization.ProfilesStorageMgr;
using Xunit;

namespace GaltarixVrsOcr.Tests
{
    /// <summary>
    /// Saved OCR profiles, kept in a profile file of the test's own, and the settings objects the
    /// profiles are edited in.
    /// </summary>
    public class OcrProfileTests : IDisposable
    {
        private readonly string m_strFolder = Path.Combine(Path.GetTempPath(), "GaltarixVrsOcr.Tests-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Captured when the instance is built, before the constructor changes the static path, so
        /// Dispose can put back the value it had.
        /// </summary>
        private readonly string m_strDefaultPath = ProfilesStorageMgr.ProfilesFilePath;

        public OcrProfileTests()
        {
            // The Vrs subfolder is not created here; saving has to create it, and a test that
            // never saves leaves no folder at all.
            ProfilesStorageMgr.ProfilesFilePath = Path.Combine(m_strFolder, "Vrs", "OcrProfiles.xml");
        }

        public void Dispose()
        {
            ProfilesStorageMgr.ProfilesFilePath = m_strDefaultPath;
            // Checked first because tests that never save create nothing.
            if (Directory.Exists(m_strFolder))
            {
                Directory.Delete(m_strFolder, true);
            }
        }

        private static OcrProfileMgr Reload()
        {
            OcrProfileMgr profiles = new OcrProfileMgr();
            // LoadProfiles must succeed even when no file exists yet, giving empty lists.
            Assert.True(profiles.LoadProfiles());
            return profiles;
        }

        private static IOcrLanguage[] Languages()
        {
            return new IOcrLanguage[] { new OcrLanguage { LangID = 0, Name = "English", Description = "English" }, new OcrLanguage { LangID = 1, Name = "German", Description = "German" } };
        }

        [Fact]
        public void ProfilesOfEachTypeAreSavedAndComeBackAfterARestart()
        {
            OcrProfileMgr profiles = Reload();
            Assert.True(profiles.AddDocxOcrProfile(new DocxOcrProfileSettings { Name = "Letters", Languages = Languages(), Crossrefs = false, OutputMode = 4 }) > 0);
            Assert.True(profiles.AddPdfOcrProfile(new PdfOcrProfileSettings { Name = "Archive", PictureColor = 2, SecurityMode = 3, OpenPassword = "open1234" }) > 0);
            Assert.True(profiles.AddPptxOcrProfile(new PptxOcrProfileSettings { Name = "Slides", Tables = 1 }) > 0);
            Assert.True(profiles.AddXlsxOcrProfile(new XlsxOcrProfileSettings { Name = "Sheets", SheetNamePrefix = "Page" }) > 0);
            Assert.True(profiles.SaveProfiles());

            OcrProfileMgr reloaded = Reload();
            IDocxOcrProfileSettings docx = Assert.Single(reloaded.GetDocxProfiles());
            Assert.Equal(ProfileType.Docx, docx.ProfileType);
            Assert.False(docx.Crossrefs);
            Assert.Equal(4, docx.OutputMode);
            // Languages come back with their IDs in saved order; 0 and 1 are the IDs given in
            // Languages().
            Assert.Equal(new[] { 0, 1 }, docx.Languages.Select(l => l.LangID));
            IPdfOcrProfileSettings pdf = Assert.Single(reloaded.GetPdfProfiles());
            Assert.Equal(2, pdf.PictureColor);
            Assert.Equal("open1234", pdf.OpenPassword);
            // A copy of the PDF profile has an empty permission password, since none was set when
            // it was added.
            Assert.Equal(string.Empty, ((IPdfOcrProfileSettings)pdf.MakeCopy()).PermissionPassword);
            Assert.Equal("Slides", Assert.Single(reloaded.GetPptxProfiles()).Name);
            IXlsxOcrProfileSettings xlsx = Assert.Single(reloaded.GetXlsxProfiles());
            Assert.Equal("Page", ((IXlsxOcrProfileSettings)xlsx.MakeCopy()).SheetNamePrefix);
            // Name lookup ignores case but is limited to one profile type.
            Assert.True(reloaded.ProfileNameExists("archive", ProfileType.Pdf));
            Assert.False(reloaded.ProfileNameExists("Archive", ProfileType.Docx));
        }

        [Fact]
        public void NamesMustBeGivenAndUniquePerType()
        {
            OcrProfileMgr profiles = Reload();
            Assert.True(profiles.AddDocxOcrProfile(new DocxOcrProfileSettings { Name = "Letters" }) > 0);

            // Add returns a positive value on success and zero or less on refusal: a name
            // differing only in case, or an empty name, is refused within Docx, while the same
            // name is still free for Pdf; a null settings object gives -1.
            Assert.True(profiles.AddDocxOcrProfile(new DocxOcrProfileSettings { Name = "LETTERS" }) <= 0);
            Assert.True(profiles.AddDocxOcrProfile(new DocxOcrProfileSettings { Name = string.Empty }) <= 0);
            Assert.True(profiles.AddPdfOcrProfile(new PdfOcrProfileSettings { Name = "Letters" }) > 0);
            Assert.Equal(-1, profiles.AddXlsxOcrProfile(null));
        }

        [Fact]
        public void RemovedProfileIsGoneFromTheFileOnlyOnceSaved()
        {
            OcrProfileMgr profiles = Reload();
            profiles.AddPptxOcrProfile(new PptxOcrProfileSettings { Name = "Slides" });
            profiles.SaveProfiles();

            // Removing needs the right type and ignores case; the removal is only in memory, so a
            // reload from disk still finds the profile until SaveProfiles runs.
            Assert.False(profiles.RemoveDocxOcrProfile("Slides"));
            Assert.True(profiles.RemovePptxOcrProfile("slides"));
            Assert.Empty(profiles.GetPptxProfiles());
            Assert.Single(Reload().GetPptxProfiles());
            profiles.SaveProfiles();
            Assert.Empty(Reload().GetPptxProfiles());
        }

        [Fact]
        public void LoadingGivesEmptyListsWithoutAFileAndFailsOnABrokenOne()
        {
            OcrProfileMgr profiles = Reload();
            Assert.Empty(profiles.GetDocxProfiles());
            Assert.Empty(profiles.GetXlsxProfiles());

            Directory.CreateDirectory(Path.GetDirectoryName(ProfilesStorageMgr.ProfilesFilePath));
            // An unfinished XML element makes the file unreadable, and LoadProfiles reports that
            // with false instead of throwing.
            File.WriteAllText(ProfilesStorageMgr.ProfilesFilePath, "<broken");
            Assert.False(new OcrProfileMgr().LoadProfiles());
        }
    }
}
