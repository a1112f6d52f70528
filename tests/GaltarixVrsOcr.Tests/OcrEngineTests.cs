/*
 * Runs the OCR engine plugin end to end: a class fixture draws three test pages, switches on the
 * engine's debug log and loads the factory once, while each test's constructor initializes the
 * engine and takes its shared instance. The Execute helper queues files, runs the engine with a
 * progress-reporting worker and collects every OcrEventArgs it reports, and results are checked by
 * reading the written documents back as text through TestPages. Tests that change engine state
 * (OCR off through type -1, uninitialize, cancel) restore it before finishing, because the same
 * engine object serves every test in the class.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Galtarix.Vrs.Ocr;
using Xunit;

namespace GaltarixVrsOcr.Tests
{
    /// <summary>
    /// The OmniPage engine as the loader finds it in OmniPage/, with the debug log switched on
    /// before it is made, and three drawn pages: two in a TIFF and one in a PNG.
    /// </summary>
    public class OcrEngineFixture : IDisposable
    {
        /// <summary>
        /// The page texts in output order: the first two go into the TIFF, the third into the PNG.
        /// </summary>
        public static readonly string[] Texts = { "Invoice number 4712", "Delivery note 815", "Thank you Galtarix" };

        public readonly string PluginFolder = Path.Combine(Path.GetDirectoryName(typeof(OcrEngineLoader).Assembly.Location), "OmniPage");
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "GaltarixVrsOcr.Tests-" + Guid.NewGuid().ToString("N"));
        public readonly OCREngineFactory Factory;
        public readonly string Tiff;
        public readonly string Png;

        public OcrEngineFixture()
        {
            Directory.CreateDirectory(Folder);
            // Written before GetOCREngineFactory is called so the engine is created with its debug
            // log on; Dispose removes the marker along with the logs.
            File.WriteAllText(Path.Combine(PluginFolder, "vrs_ocr.debug"), string.Empty);
            Tiff = TestPages.SaveTiff(Path.Combine(Folder, "pages.tif"), Texts[0], Texts[1]);
            Png = TestPages.SavePng(Path.Combine(Folder, "page.png"), Texts[2]);
            Factory = OcrEngineLoader.GetInstance().GetOCREngineFactory();
        }

        public IEnumerable<string> DebugLogs
        {
            // Only logs named with this process's id are matched, so logs from other runs left in
            // the plugin folder are neither counted nor deleted.
            get { return Directory.GetFiles(PluginFolder, "OCR_*_" + Process.GetCurrentProcess().Id + "_Debug.log"); }
        }

        public void Dispose()
        {
            File.Delete(Path.Combine(PluginFolder, "vrs_ocr.debug"));
            foreach (string strLog in DebugLogs)
            {
                File.Delete(strLog);
            }
            // The recursive delete also removes every output document the tests wrote into the
            // folder.
            Directory.Delete(Folder, true);
        }
    }

    public class OcrEngineTests : IClassFixture<OcrEngineFixture>
    {
        private readonly OcrEngineFixture m_fixture;
        private readonly IOcrEngine m_engine;

        public OcrEngineTests(OcrEngineFixture fixture)
        {
            m_fixture = fixture;
            Assert.NotNull(fixture.Factory);
            // Runs before every test, which also brings the engine back after tests that
            // uninitialize it.
            Assert.True(fixture.Factory.InitializeEngine());
            m_engine = fixture.Factory.GetEngine();
        }

        private string Output(string strName)
        {
            return Path.Combine(m_fixture.Folder, strName);
        }

        /// <summary>
        /// Progress reports arrive through the worker's ProgressChanged event with the OcrEventArgs
        /// as UserState; the list keeps them in arrival order, so Last() is the final report.
        /// nResult is Ocr_Execute's return value, which these tests expect to be 1 on success and 0
        /// on failure.
        /// </summary>
        private List<OcrEventArgs> Execute(string strOutput, OcrType type, out int nResult, params string[] arrFiles)
        {
            foreach (string strFile in arrFiles)
            {
                m_engine.Ocr_Enqueue(strFile);
            }
            List<OcrEventArgs> events = new List<OcrEventArgs>();
            BackgroundWorker worker = new BackgroundWorker { WorkerReportsProgress = true };
            worker.ProgressChanged += (sender, e) => events.Add((OcrEventArgs)e.UserState);
            nResult = m_engine.Ocr_Execute(strOutput, type, true, worker);
            return events;
        }

        /// <summary>Asserts that the text holds the texts in order.</summary>
        private static void AssertTexts(string strText, params string[] arrTexts)
        {
            // Splitting with a null separator array splits on whitespace, so line breaks and
            // repeated spaces from the documents collapse to single spaces; a line break between
            // Invoice and number becomes one space.
            strText = string.Join(" ", strText.Split((char[])null, StringSplitOptions.RemoveEmptyEntries));
            int nAt = 0;
            foreach (string strExpected in arrTexts)
            {
                int nFound = strText.IndexOf(strExpected, nAt, StringComparison.Ordinal);
                Assert.True(nFound >= 0, string.Format("\"{0}\" is not in \"{1}\" after {2}", strExpected, strText, nAt));
                // The next search starts just past this match, so the texts must appear in the
                // given order without overlapping; after finding Invoice number 4712 at 0, the
                // search resumes at 19.
                nAt = nFound + strExpected.Length;
            }
        }

        [Fact]
        public void LoaderFindsThePluginSignedWithItsKeyAndInitializesIt()
        {
            Assert.Equal("OmniPageOCREngineFactory", m_fixture.Factory.GetType().Name);
            Assert.True(m_fixture.Factory.UnInitializeEngine());
            Assert.True(m_fixture.Factory.InitializeEngine());
            // Uninitializing and initializing again keep the same engine object, which is why
            // m_engine taken in the constructor stays usable.
            Assert.Same(m_engine, m_fixture.Factory.GetEngine());
        }

        [Fact]
        public void FactoryMakesNoEngineForAnotherKey()
        {
            byte[] arrKey = typeof(OcrEngineLoader).Assembly.GetName().GetPublicKey();
            // Flipping the lowest bit of the last key byte gives a key one bit away from the
            // loader's; a factory built with it must refuse to give or initialize an engine.
            arrKey[arrKey.Length - 1] ^= 1;
            char[] arrLic = "KfxOcr.lcxz".ToCharArray();
            char[] arrEngineKey = "REPLACE_WITH_ENGINE_KEY".ToCharArray();
            // The factory's own type is built by reflection from the key, the licence chars and
            // the engine key chars, each followed by its length.
            OCREngineFactory factory = (OCREngineFactory)Activator.CreateInstance(m_fixture.Factory.GetType(),
                arrKey, arrKey.Length, arrLic, arrLic.Length, arrEngineKey, arrEngineKey.Length);

            Assert.Null(factory.GetEngine());
            Assert.False(factory.InitializeEngine());
            Assert.False(factory.UnInitializeEngine());
        }

        [Theory]
        [InlineData(OcrType.DOCX, "out.docx")]
        [InlineData(OcrType.XLSX, "out.xlsx")]
        [InlineData(OcrType.PPTX, "out.pptx")]
        [InlineData(OcrType.PDF, "out.pdf")]
        public void ExecuteWritesTheRecognizedPagesInOrder(OcrType type, string strName)
        {
            int nResult;
            List<OcrEventArgs> events = Execute(Output(strName), type, out nResult, m_fixture.Tiff, m_fixture.Png);

            // The TIFF's two pages come before the PNG's, matching the enqueue order.
            Assert.Equal(1, nResult);
            Assert.True(events.Last().Completed);
            AssertTexts(TestPages.ReadText(Output(strName)), OcrEngineFixture.Texts);
        }

        [Fact]
        public void ImageOnlyPdfHasEveryPageAndNoText()
        {
            int nResult;
            // -1 is not a named OcrType; this run writes an image-only PDF.
            List<OcrEventArgs> events = Execute(Output("images.pdf"), (OcrType)(-1), out nResult, m_fixture.Tiff, m_fixture.Png);
            // Type -1 turns OCR off in the PDF settings until the engine is initialized anew.
            m_fixture.Factory.UnInitializeEngine();
            m_fixture.Factory.InitializeEngine();

            Assert.True(events.Last().Completed);
            Assert.Equal(3, events.Last().TotalPage);
            string strText = TestPages.ReadText(Output("images.pdf"));
            // pdftotext ends each page with a form feed, so three form feeds mean all three pages
            // (two from the TIFF, one from the PNG) were written, and nothing else is left after
            // trimming.
            Assert.Equal(3, strText.Count(c => c == '\f'));
            Assert.Equal(string.Empty, strText.Trim());
        }

        [Fact]
        public void OutputThatCannotBeWrittenFailsTheRun()
        {
            int nResult;
            // The folder named missing is never created, so the output cannot be written and no
            // report may claim completion.
            List<OcrEventArgs> events = Execute(Output(Path.Combine("missing", "out.docx")), OcrType.DOCX, out nResult, m_fixture.Png);
            Assert.Equal(0, nResult);
            Assert.DoesNotContain(events, e => e.Completed);

            Execute(Output(Path.Combine("missing", "images.pdf")), (OcrType)(-1), out nResult, m_fixture.Png);
            // The engine is brought back to normal before the assertion, so a failure here does
            // not leave OCR off for later tests.
            m_fixture.Factory.UnInitializeEngine();
            m_fixture.Factory.InitializeEngine();
            Assert.Equal(0, nResult);
        }

        [Fact]
        public void ProgressCountsPagesWithFormattedStatusTexts()
        {
            int nResult;
            List<OcrEventArgs> events = Execute(Output("progress.docx"), OcrType.DOCX, out nResult, m_fixture.Tiff, m_fixture.Png);

            // Distinct keeps first-seen order, so page numbers must rise 0, 1, 2, 3 without gaps;
            // only the first report may lack the total of 3.
            Assert.Equal(new[] { 0, 1, 2, 3 }, events.Select(e => e.CurrentPage).Distinct());
            Assert.All(events.Skip(1), e => Assert.Equal(3, e.TotalPage));
            Assert.Contains(events, e => e.CurrentStatus == "Loading pages.tif");
            Assert.Contains(events, e => e.CurrentStatus == "Loading page.png");
            // Ensures status templates were filled with the file name and not reported raw.
            Assert.DoesNotContain(events, e => e.CurrentStatus.Contains("{0}"));
            Assert.Single(events, e => e.Completed);
        }

        [Fact]
        public void EachRunOcrsOnlyTheFilesQueuedForIt()
        {
            int nResult;
            Execute(Output("first.docx"), OcrType.DOCX, out nResult, m_fixture.Png);
            // The second output must hold only the TIFF's texts: the PNG queued for the first run
            // is not carried over.
            Execute(Output("second.docx"), OcrType.DOCX, out nResult, m_fixture.Tiff);

            string strSecond = TestPages.ReadText(Output("second.docx"));
            AssertTexts(strSecond, OcrEngineFixture.Texts[0], OcrEngineFixture.Texts[1]);
            Assert.DoesNotContain("Galtarix", strSecond);
        }

        [Fact]
        public void FilesThatAreMissingOrNoImagesAreLeftOut()
        {
            string strNoImage = Path.Combine(m_fixture.Folder, "note.png");
            File.WriteAllText(strNoImage, "not an image");

            // A file that does not exist is refused at enqueue time with 0, while the text file
            // named like a PNG is accepted and only skipped during the run, leaving one page.
            Assert.Equal(0, m_engine.Ocr_Enqueue(Path.Combine(m_fixture.Folder, "missing.png")));
            int nResult;
            List<OcrEventArgs> events = Execute(Output("some.docx"), OcrType.DOCX, out nResult, strNoImage, m_fixture.Png);

            Assert.Equal(1, events.Last().TotalPage);
            AssertTexts(TestPages.ReadText(Output("some.docx")), OcrEngineFixture.Texts[2]);
        }

        [Fact]
        public void CancelledRunWritesNothing()
        {
            // Set before the run so the cancellation is seen at once; the finally resets it
            // because the engine is shared with the rest of the class.
            m_engine.CancelRequested = true;
            try
            {
                int nResult;
                List<OcrEventArgs> events = Execute(Output("cancelled.docx"), OcrType.DOCX, out nResult, m_fixture.Png);

                Assert.Equal(0, nResult);
                Assert.True(events.Last().Cancelled);
                Assert.False(File.Exists(Output("cancelled.docx")));
            }
            finally
            {
                m_engine.CancelRequested = false;
            }
        }

        [Fact]
        public void ResetSettingsNeedsAnInitializedEngineAndKeepsItWorking()
        {
            Assert.True(m_engine.Ocr_ResetSettings());
            int nResult;
            Execute(Output("reset.docx"), OcrType.DOCX, out nResult, m_fixture.Png);
            AssertTexts(TestPages.ReadText(Output("reset.docx")), OcrEngineFixture.Texts[2]);

            m_fixture.Factory.UnInitializeEngine();
            // Once uninitialized, reset reports false, enqueue throws VrsOcrException and execute
            // returns 0 even with no worker.
            Assert.False(m_engine.Ocr_ResetSettings());
            Assert.Throws<VrsOcrException>(() => m_engine.Ocr_Enqueue(m_fixture.Png));
            Assert.Equal(0, m_engine.Ocr_Execute(Output("none.docx"), OcrType.DOCX, true, null));
            // Reinitializes so the shared engine is usable again.
            Assert.True(m_fixture.Factory.InitializeEngine());
        }

        [Fact]
        public void ProcessReverseCallsBackOnceWithAnEmptyString()
        {
            List<string> calls = new List<string>();
            // The callback's return value is not checked; only the arguments it was called with
            // are recorded.
            m_engine.ProcessReverse(s => { calls.Add(s); return "reply"; });
            Assert.Equal(new[] { string.Empty }, calls);
        }

        [Fact]
        public void DebugLogRecordsTheRefusedLicenceAndTheEngineGoesOn()
        {
            // Exactly one debug log must exist for this process, showing both the licence refusal
            // and that initialization was still reached.
            string strLog = File.ReadAllText(Assert.Single(m_fixture.DebugLogs));
            Assert.Contains("kSL: REC_LICENSE_ERR", strLog);
            Assert.Contains("Initialize()", strLog);
        }
    }
}
