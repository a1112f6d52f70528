/*
 * Wraps a native OCR engine, driven through the CSDK RecAPI calls, behind IOcrEngine and turns
 * queued image files into DOCX, PDF, PPTX or XLSX files. Initialize starts the engine and creates
 * the one settings collection (handle m_nSid) that every later call writes to. It also fills four
 * per-format profiles with defaults and caches the lists the settings dialogs show.
 * ConfigureEngine edits a copy of one profile, and Ocr_Enqueue queues paths. Ocr_Execute copies
 * the chosen profile into the collection, then either recognizes each page into an engine document
 * that is converted to the output path, or saves page images straight into an image-only PDF.
 * Either way it always empties the queue.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Galtarix.OmniPageCSDK.ArgTypes;
using Galtarix.Vrs.Ocr;
using Galtarix.Vrs.OmniPageOcr;
using Galtarix.Vrs.OmniPageOcr.Properties;
using CSDK = Galtarix.OmniPageCSDK;

namespace Galtarix.VrsOmniPageOcr
{
    /// <summary>
    /// One instance owns one engine session. Every public method except the constructor,
    /// CancelRequested and ProcessReverse depends on Initialize having run and set m_bInitialized.
    /// Before that, the Apply, Configure and Execute methods log and return false or 0, while
    /// Ocr_Enqueue and ApplyCommonSettings throw VrsOcrException.
    /// </summary>
    class OmniPageOcrEngine : IOcrEngine
    {
        /// <summary>
        /// Filled in the constructor from EngineFileLogger.GetInstance. AppendToLogFile checks it
        /// for null and writes nothing while it is unset, so logging can never make a method fail
        /// here.
        /// </summary>
        private EngineFileLogger m_EngineLogger = null;
        #region Constructor/Destructor
        /// <summary>
        /// The two character arrays are turned into strings here. The first one becomes the last
        /// segment of the folder path under CommonApplicationData\Galtarix\Vrs, and both are passed
        /// to kRecSetLicense.
        /// </summary>
        public OmniPageOcrEngine(char[] arrLxcz, char[] cark)
        {
            // The logger is fetched before anything else so that the constructor's own entries,
            // including the license result below, reach the log.
            m_EngineLogger = EngineFileLogger.GetInstance();

            AppendToLogFile("OmniPageOcrEngine()");

            // The queue starts empty. Ocr_Enqueue appends to it, and Ocr_Execute clears it in its
            // finally block.
            m_oListFiles = new List<string>();
            m_bInitialized = false;
            m_bCancelRequested = false;
            // -1 is the marker for "no settings collection". Ocr_ResetSettings returns false while
            // it holds, and UnInitialize puts it back after deleting the collection.
            m_nSid = -1;

            // This is only a starting value. ApplyCommonSettings overwrites it with the filling
            // method it picks from the profile's TextType each time OCR is enabled.
            m_FillingMethod = FILLINGMETHOD.FM_OMNIFONT;
            // Stays -1 until ApplyCommonSettings copies TextDirection from a profile that has OCR
            // enabled.
            m_nTextDirection = -1;

            m_oProfilesMgr = new OcrProfileMgr();

            string strAPPDATA = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            string OCR_SN = new string(arrLxcz);
            string OCR_Key = new string(cark);
            // Path.Combine joins three parts below the common application-data folder. The middle
            // argument already holds a backslash, so the result is four folder levels deep, ending
            // with the first character array turned into a string.
            string strLicensePath = Path.Combine(strAPPDATA, "Galtarix\\Vrs", OCR_SN);

            // The constructor does not fail on this result. The RECERR is only written to the log,
            // so whether licensing succeeded is not visible to the caller here.
            RECERR err = CSDK.CAPI.RecAPI.kRecSetLicense(strLicensePath, OCR_Key);
            AppendToLogFile(string.Format("kSL: {0}", err.ToString()));
        }
        #endregion

        #region IOcrEngine
        #region Initial
        /// <summary>
        /// Initializes the OCR engine.
        /// </summary>
        /// <returns></returns>
        public bool Initialize()
        {
            // A second call on an initialized instance returns true at once. It neither starts the
            // engine again nor rebuilds the profiles, so settings edited through ConfigureEngine
            // survive it. After UnInitialize the flag is false and the full setup runs again.
            if (m_bInitialized)
                return true;

            AppendToLogFile("Initialize()");

            RECERR err = RECERR.REC_OK;
            // The engine is started with two null arguments. The switch below treats REC_OK and
            // two further RECERR codes as success. Any other code leaves m_bInitialized false.
            err = CSDK.CAPI.RecAPIPlus.RecInitPlus(null, null);
            switch (err)
            {
                // All three accepted codes share one path. Any code not listed goes to the default
                // branch, which logs the error symbol and returns false without creating a
                // settings collection.
                case RECERR.REC_OK:
                case (RECERR)312324:
                case (RECERR)312352:
                    // Creates the collection every setting in this class is written to. Its handle
                    // in m_nSid is passed to every later kRec and Rec call, so it has to exist
                    // before the code page, profile defaults and language array are used.
                    m_nSid = CSDK.CAPI.RecAPI.kRecCreateSettingsCollection(-1);
                    // One slot per language ID, indexed directly by ID in ApplyCommonSettings. The
                    // highest ID handed out by GetEngineSupportedLanguages is 126, which fits. An
                    // ID of 127 or more would throw IndexOutOfRangeException there.
                    m_arrLangENAs = new LANG_ENA[127];
                    // The fresh collection gets the Unicode code page. Ocr_ResetSettings repeats
                    // this after recreating the collection, so both paths start from the same
                    // state.
                    err = CSDK.CAPI.RecAPI.kRecSetCodePage(m_nSid, "Unicode");

                    // The four profile objects must exist before the Init calls below. Each Init
                    // method casts its field to OcrEngineSettings and writes through it, and
                    // InitializeCommonSettings reads retain-color from the collection created
                    // above.
                    m_DocxSettings = new DocxOcrProfileSettings();
                    m_PdfSettings = new PdfOcrProfileSettings();
                    m_PptxSettings = new PptxOcrProfileSettings();
                    m_XlsxSettings = new XlsxOcrProfileSettings();
                    InitDocxOcrEngineSettings();
                    InitPdfOcrEngineSettings();
                    InitPptxOcrEngineSettings();
                    InitXlsxOcrEngineSettings();

                    // The language list is built in code, and the code pages are enumerated from
                    // the engine. ConfigureEngine's dialogs convert both to arrays, which is one
                    // reason it refuses to run before Initialize.
                    m_oEngineSupportedLanguages = GetEngineSupportedLanguages();
                    m_oEngineCodePages = GetEngineSupportedCodePages();

                    // Set only after every step above has run. If any of them throws, the instance
                    // stays uninitialized and a later call starts over.
                    m_bInitialized = true;
                    return true;
                default:
                    {
                        // Failure path: the error is turned into its symbol for the log only. The
                        // caller just sees false, and m_nSid keeps -1 because no collection was
                        // created.
                        OmniPageErrorInfo errorInfo = new OmniPageErrorInfo(err);
                        AppendToLogFile(string.Format("An error has occurred during Engine initialization: {0}", errorInfo.ErrSym));

                        return false;
                    }
            }
        }

        /// <summary>
        /// Replaces the settings collection with a new one holding only the Unicode code page. This
        /// drops everything the Apply methods wrote. The four profile objects are untouched, and
        /// the next Ocr_Execute writes them into the new collection again. The method returns false
        /// only when m_nSid is -1 (before Initialize or after UnInitialize). Otherwise it returns
        /// true, whatever the three engine calls report.
        /// </summary>
        public bool Ocr_ResetSettings()
        {
            if (m_nSid != -1)
            {
                RECERR err = RECERR.REC_OK;
                err = CSDK.CAPI.RecAPI.kRecDeleteSettingsCollection(m_nSid);
                m_nSid = CSDK.CAPI.RecAPI.kRecCreateSettingsCollection(-1);
                err = CSDK.CAPI.RecAPI.kRecSetCodePage(m_nSid, "Unicode");
                return true;
            }
            return false;
        }
        /// <summary>
        /// Request engine to cancel the current operation.
        /// </summary>
        public bool CancelRequested
        {
            // Backed by a volatile field, so a write from the UI thread is seen by a
            // BackgroundWorker running Ocr_Execute. It is only polled at checkpoints between
            // files, never inside a page. Nothing in this class sets it back to false after a
            // cancel. A later Ocr_Execute then stops at its first check until the caller clears
            // it.
            get
            {
                return m_bCancelRequested;
            }
            set
            {
                m_bCancelRequested = value;
            }
        }

        /// <summary>
        /// Releases the OCR engine.
        /// </summary>
        /// <returns></returns>
        public bool UnInitialize()
        {
            // Always clears the queue and resets the flags. The engine calls run only when
            // initialized, so a repeated call just logs and returns true. The profile objects are
            // not released, but the next Initialize rebuilds them with defaults, so dialog edits
            // do not carry over.
            AppendToLogFile("UnInitialize()");
            m_oListFiles.Clear();
            if (m_bInitialized)
            {
                RECERR err = RECERR.REC_OK;
                // The collection is deleted while the engine is still running, then RecQuitPlus
                // shuts the engine down. Both results are only logged; the method returns true
                // regardless.
                err = CSDK.CAPI.RecAPI.kRecDeleteSettingsCollection(m_nSid);
                OmniPageErrorInfo errorInfo = new OmniPageErrorInfo(err);
                AppendToLogFile(string.Format("kRecDeleteSettingsCollection: {0} - {1}", errorInfo.ErrSym, errorInfo.ErrSym));
                err = CSDK.CAPI.RecAPIPlus.RecQuitPlus();
                errorInfo = new OmniPageErrorInfo(err);
                AppendToLogFile(string.Format("RecQuitPlus: {0} - {1}", errorInfo.ErrSym, errorInfo.ErrSym));

                AppendToLogFile("Engine unloaded.\r\n\r\n");
            }

            // Reset outside the if so the instance always ends in the uninitialized state.
            // Ocr_ResetSettings then returns false, and Initialize performs a full start.
            m_bInitialized = false;
            m_nSid = -1;
            return true;
        }
        #endregion
        /// <summary>
        /// IOcrEngine interface method.
        /// Brings up the OCR configuration dialog for the given output type.
        /// </summary>
        /// <param name="parent">Parent</param>
        /// <param name="eOcrType"> OCR document type such as PDF, WORD, EXCEL, POWERPOINT.</param>
        /// <returns></returns>
        #region OCR Settings
        public bool ConfigureEngine(System.Windows.Forms.IWin32Window parent, Galtarix.Vrs.Ocr.OcrType eOcrType)
        {
            // Routes to one of four dialogs by output type. The dialogs need the cached language
            // and code-page lists, which exist only after Initialize. OcrType.Unknow is treated as
            // image-only PDF and shares the PDF dialog.
            if (m_bInitialized)
            {
                if (eOcrType == OcrType.DOCX)
                {
                    return ShowDocxOcrEngineSettings(parent);
                }
                else if (eOcrType == OcrType.PDF || eOcrType == OcrType.Unknow)
                {
                    if (eOcrType == OcrType.Unknow)
                    {
                        // Written on the live PDF profile before the dialog copies it, so the
                        // dialog opens with OCR off. The change persists even if the user cancels,
                        // and later PDF runs go image-only until OcrEnabled is turned back on.
                        m_PdfSettings.OcrEnabled = false;
                    }
                    return ShowPdfOcrEngineSettings(parent);
                }
                else if (eOcrType == OcrType.PPTX)
                {
                    return ShowPptxOcrEngineSettings(parent);
                }
                else if (eOcrType == OcrType.XLSX)
                {
                    return ShowXlsxOcrEngineSettings(parent);
                }
            }
            // Reached both when the engine is not initialized and when eOcrType matches none of
            // the four branches. Either way the caller gets false.
            AppendToLogFile("Engine has not initialized.");
            return false;
        }
        /// <summary>
        /// Applies the DOCX OCR settings to the engine.
        /// </summary>
        /// <returns>bool, true for successful completion. false, unsuccessfull.</returns>
        private bool ApplyDocxOcrEngineSettings()
        {
            // Copies the DOCX profile into the settings collection. Common recognition settings go
            // first, then the output format, then the converter keys, which all sit under
            // Converters.Text.DOCX. Every engine result is only logged, so once the engine is
            // initialized the method returns true whatever the engine accepted.
            if (!m_bInitialized)
            {
                AppendToLogFile("Engine has not initialized.");
                return false;
            }
            AppendToLogFile("ApplyDocxOcrEngineSettings()");

            // The profile object is handed over as its base settings type. ApplyCommonSettings
            // never reassigns its ref parameter, so the cast and ref only give it access to the
            // shared fields.
            OcrEngineSettings baseSettings = (OcrEngineSettings)m_DocxSettings;
            ApplyCommonSettings(ref baseSettings);

            //Recognition settings
            RECERR err = RECERR.REC_OK;
            // The output format is chosen before the converter-specific keys are written.
            err = CSDK.CAPI.RecAPIPlus.RecSetOutputFormat(m_nSid, "Converters.Text.DOCX");
            AppendToLogFile(string.Format("RecSetOutputFormat(Converters.Text.DOCX) returns RecApi Error Code: {0}.", err));

            //Page layout
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.Bullets", (m_DocxSettings.Bullets ? 1 : 0));
            // Boolean profile fields are sent as 1 or 0, because kRecSetIntSetting only takes
            // integers.
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.Bullets, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.Bullets, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.CharColors", (m_DocxSettings.CharColors ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.CharColors, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.CharColors, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.CharScaling", (m_DocxSettings.CharScaling ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.CharScaling, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.CharScaling, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.CharSpacing", (m_DocxSettings.CharSpacing ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.CharSpacing, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.CharSpacing, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.ColumnBreaks", (m_DocxSettings.ColumnBreaks ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.ColumnBreaks, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.ColumnBreaks, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.Crossrefs", (m_DocxSettings.Crossrefs ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.Crossrefs, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.Crossrefs, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.ConsolidatePages", (m_DocxSettings.ConsolidatePages ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.ConsolidatePages, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.ConsolidatePages, err));

            //Document Info
            if (!string.IsNullOrEmpty(m_DocxSettings.DocAuthor))
            {
                // Each document property is sent only when non-empty. A blank field therefore
                // leaves whatever the collection already holds for that key, such as a value
                // written by an earlier run on the same collection.
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.DOCX.DocAuthor", m_DocxSettings.DocAuthor);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.DOCX.DocAuthor) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_DocxSettings.DocCategory))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.DOCX.DocCategory", m_DocxSettings.DocCategory);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.DOCX.DocCategory) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_DocxSettings.DocComments))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.DOCX.DocComments", m_DocxSettings.DocComments);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.DOCX.DocComments) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_DocxSettings.DocCompany))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.DOCX.DocCompany", m_DocxSettings.DocCompany);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.DOCX.DocCompany) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_DocxSettings.DocKeywords))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.DOCX.DocKeywords", m_DocxSettings.DocKeywords);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.DOCX.DocKeywords) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_DocxSettings.DocManager))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.DOCX.DocManager", m_DocxSettings.DocManager);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.DOCX.DocManager) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_DocxSettings.DocSubject))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.DOCX.DocSubject", m_DocxSettings.DocSubject);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.DOCX.DocSubject) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_DocxSettings.DocTitle))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.DOCX.DocTitle", m_DocxSettings.DocTitle);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.DOCX.DocTitle) returns RecApi Error Code: {0}.", err));
            }
            //Formatting
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.DropCaps", (m_DocxSettings.DropCaps ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.DropCaps, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.DropCaps, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.FieldCodes", (m_DocxSettings.FieldCodes ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.FieldCodes, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.FieldCodes, err));
            // Unlike the flags around it, HeadersFooters is an integer choice and is passed
            // through unchanged. The DOCX default from InitDocxOcrEngineSettings is 1.
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.HeadersFooters", m_DocxSettings.HeadersFooters);
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.HeadersFooters, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.HeadersFooters, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.LineBreaks", (m_DocxSettings.LineBreaks ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.LineBreaks, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.LineBreaks, err));
            // The profile's OutputMode integer is cast straight to OUTPUTLEVEL, so profile values
            // must match the engine's enum numbering. The chosen level also drives the page-break
            // mapping below.
            OUTPUTLEVEL nOutputLevel = (OUTPUTLEVEL)this.m_DocxSettings.OutputMode;
            err = CSDK.CAPI.RecAPIPlus.RecSetOutputLevel(m_nSid, nOutputLevel);
            AppendToLogFile(string.Format("RecSetOutputLevel({0}) returns RecApi Error Code: {1}.", nOutputLevel, err));

            //Pages 
            R2_PAGEBREAKS nInsertBreaks = (R2_PAGEBREAKS)0;
            // The page-break value depends on both the flag and the output level. With PageBreaks
            // true, level 2 gives 1, level 4 gives 2 and level 3 gives 1. Any other level, or
            // PageBreaks false, keeps 0.
            if (m_DocxSettings.PageBreaks == true)
            {
                if (nOutputLevel == (OUTPUTLEVEL)2)
                {
                    nInsertBreaks = (R2_PAGEBREAKS)1;
                }
                else if (nOutputLevel == (OUTPUTLEVEL)4)
                {
                    nInsertBreaks = (R2_PAGEBREAKS)2;
                }
                else if (nOutputLevel == (OUTPUTLEVEL)3)
                {
                    nInsertBreaks = (R2_PAGEBREAKS)1;
                }
            }
            // Sent as the integer of the value picked above. For example, PageBreaks true with
            // output level 4 writes 2.
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.PageBreaks", (int)nInsertBreaks);
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.PageBreaks, {0}) returns RecApi Error Code: {1}.", nInsertBreaks, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.PageColor", (m_DocxSettings.PageColor ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.PageColor, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.PageColor, err));

            //Pictures 
            R2_PICTURES_DPI picturesMode = (R2_PICTURES_DPI)0; //Discard all pictures and image zones
            // RemovePictures overrides the Pictures choice. When it is true, 0 is written no
            // matter what Pictures holds; otherwise the Pictures integer is cast and sent.
            if (m_DocxSettings.RemovePictures == true)
            {
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.Pictures", (int)picturesMode);
                AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.Pictures, {0}) returns RecApi Error Code: {1}.", picturesMode, err));
            }
            else
            {
                // The Pictures value is passed through unchanged. The DOCX default is
                // OcrPicture.Original cast to int.
                picturesMode = (R2_PICTURES_DPI)this.m_DocxSettings.Pictures;
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.Pictures", (int)picturesMode);
                AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.Pictures, {0}) returns RecApi Error Code: {1}.", picturesMode, err));
            }

            //Sections 
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.RetainLineNumberingZones", ((m_DocxSettings.LineNumberingZones) ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.RetainLineNumberingZones, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.LineNumberingZones, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.RuleLines", (m_DocxSettings.RuleLines ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.RuleLines, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.RuleLines, err));
            // Both split limits are sent raw. The defaults from InitDocxOcrEngineSettings are 0
            // for each.
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.SplitMaxPages", m_DocxSettings.SplitMaxPages);
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.SplitMaxPages, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.SplitMaxPages, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.SplitMaxSize", m_DocxSettings.SplitMaxSize);
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.SplitMaxSize, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.SplitMaxSize, err));

            //Tables 
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.Styles", (m_DocxSettings.Styles ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.Styles, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.Styles, err));
            // Tables is an integer choice sent unchanged; the default is 1.
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.Tables", m_DocxSettings.Tables);
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.Tables, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.Tables, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.DOCX.Tabs", (m_DocxSettings.Tabs ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.DOCX.Tabs, {0}) returns RecApi Error Code: {1}.", m_DocxSettings.Tabs, err));

            // True only means the engine was initialized. Individual setting failures appear only
            // in the log.
            return true;
        }

        /// <summary>
        /// Applies the PDF OCR settings to the engine.
        /// </summary>
        /// <returns>bool, true for successful completion. false, unsuccessfull.</returns>
        private bool ApplyPdfOcrEngineSettings()
        {
            // Applies the shared settings, then PDF compression and output level, and finally
            // branches on OcrEnabled. The image-only branch writes Kernel.IMF.PDF keys; the
            // searchable branch selects a PDF converter and writes keys under its name.
            if (!m_bInitialized)
            {
                AppendToLogFile("Engine has not initialized.");
                return false;
            }
            AppendToLogFile("ApplyPdfOcrEngineSettings()");

            OcrEngineSettings baseSettings = (OcrEngineSettings)m_PdfSettings;
            ApplyCommonSettings(ref baseSettings);

            {
                RECERR err = RECERR.REC_OK;
                // The compression trade-off starts at 1 and becomes 0 when
                // BlackAndWhiteCompression is 3 or 1. The default profile holds 3, so a default
                // run writes 0.
                COMPRESSION_TRADEOFF comptrade = (COMPRESSION_TRADEOFF)1;
                if (m_PdfSettings.BlackAndWhiteCompression == 3 ||
                    m_PdfSettings.BlackAndWhiteCompression == 1)
                {
                    comptrade = (COMPRESSION_TRADEOFF)0;
                }
                err = CSDK.CAPI.RecAPI.kRecSetCompressionTradeoff(m_nSid, comptrade);
                AppendToLogFile(string.Format("kRecSetCompressionTradeoff({0}): {1}", (int)comptrade, err));
                // The compression level is fixed at 3 for every PDF run; no profile field changes
                // it.
                err = CSDK.CAPI.RecAPI.kRecSetCompressionLevel(m_nSid, 3);
                AppendToLogFile(string.Format("kRecSetCompressionLevel(3): {0}", err));

                //Set output level
                err = CSDK.CAPI.RecAPIPlus.RecSetOutputLevel(m_nSid, (OUTPUTLEVEL)3);
                // This reads the same OcrEnabled flag that ApplyCommonSettings just used to choose
                // between its OCR-on and OCR-off branches. Ocr_Execute reads it again afterwards
                // to pick between the document path and GeneratesPdfImageOnly.
                if (m_PdfSettings.OcrEnabled == false)
                {
                    ApplyImagesOnlyPdfSettings();
                }
                else
                {
                    ApplySearchablePdfSettings();
                }
            }
            return true;
        }

        /// <summary>
        /// Prepares the collection so pages pass through without recognition and then carries the
        /// PDF options over as Kernel.IMF.PDF keys. It is only called when the PDF profile has OCR
        /// off.
        /// </summary>
        private void ApplyImagesOnlyPdfSettings()
        {
            RECERR err = RECERR.REC_OK;
            // ApplyCommonSettings has already made these decomposition, filling-method and
            // language calls for this profile, since its OCR-off branch is the only one that leads
            // here. The values written are the same.
            err = CSDK.CAPI.RecAPI.kRecSetDecompMethod(m_nSid, IMG_DECOMP.DCM_FAST);
            AppendToLogFile(string.Format("kRecSetDecompMethod(IMG_DECOMP.DCM_FAST): {0}", err));

            err = CSDK.CAPI.RecAPI.kRecSetDefaultFillingMethod(m_nSid, FILLINGMETHOD.FM_NO_OCR);
            AppendToLogFile(string.Format("kRecSetDefaultFillingMethod(FILLINGMETHOD.FM_NO_OCR): {0}", err));

            // Disable recognition
            for (int i = 0; i < m_arrLangENAs.Length; ++i)
            {
                // Every language is switched off so that no recognition language remains active.
                m_arrLangENAs[i] = LANG_ENA.LR_NO;
            }
            err = CSDK.CAPI.RecAPI.kRecSetLanguages(m_nSid, m_arrLangENAs);
            AppendToLogFile(string.Format("kRecSetLanguages() returns RecApi Error Code: {0}.", err));

            // Deskew is set to 0 for image-only output.
            IMG_DESKEW deskew = (IMG_DESKEW)0;
            err = CSDK.CAPI.RecAPI.kRecSetImgDeskew(m_nSid, deskew);
            AppendToLogFile(string.Format("kRecSetImgDeskew({0}): {1}", deskew, err));

            // Reduce unnecessary extra processing.
            err = CSDK.CAPI.RecAPI.kRecSetPageDescription(m_nSid, PAGEDESCRIPTION.LZ_GRAPHICS_ONE);
            AppendToLogFile(string.Format("kRecSetPageDescription(PAGEDESCRIPTION.LZ_GRAPHICS_ONE): {0}", err));
            // Full post-processing is disabled here. ApplyCommonSettings writes 0 to the same key
            // when OCR is on, so a later searchable run turns it back on.
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.OcrMgr.DisableFullPostProc", 1 /*TRUE*/);
            AppendToLogFile(string.Format("kRecSetIntSetting(\"Kernel.OcrMgr.DisableFullPostProc\", 1): {0}", err));

            //PDF version
            int nAppSettingValue = m_PdfSettings.Compatibility;
            // The profile's Compatibility value is sent unchanged. Its default is 1.
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.Imf.PDF.Compatibility", nAppSettingValue);
            AppendToLogFile(string.Format("kRecSetIntSetting(\"Kernel.Imf.PDF.Compatibility\", {0}): {1}", nAppSettingValue, err));

            //Black & white image compression format
            nAppSettingValue = 3;
            // The black-and-white format is 3 when BlackAndWhiteCompression is 3, and 2 for any
            // other value. For example, a profile value of 1 writes 2.
            if (m_PdfSettings.BlackAndWhiteCompression != 3)
            {
                nAppSettingValue = 2;
            }
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.IMF.PDF.BWFormat", nAppSettingValue);
            AppendToLogFile(string.Format("kRecSetIntSetting(\"Kernel.IMF.PDF.BWFormat\", {0}): {1}", nAppSettingValue, err));

            //Color/grayscale image compression format
            nAppSettingValue = 1;
            // The color format is 1 only when ColorAndGrayscaleCompression is 1, and 0 otherwise.
            // The default profile holds 1, so a default run writes 1.
            if (this.m_PdfSettings.ColorAndGrayscaleCompression != 1)
            {
                nAppSettingValue = 0;
            }
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.IMF.PDF.ColorFormat", nAppSettingValue);
            AppendToLogFile(string.Format("kRecSetIntSetting(\"Kernel.IMF.PDF.ColorFormat\", {0}): {1}", nAppSettingValue, err));

            // Security
            int nSecurityMode = m_PdfSettings.SecurityMode;
            string pwdOpen = m_PdfSettings.OpenPassword;
            // Security keys are written only when an open password exists and the mode is not
            // PDFSECURITYNONE. Modes 1 to 4 map to the same type number, and any other mode leaves
            // the type at 0. For example, mode 2 gives type 2.
            if (!string.IsNullOrEmpty(pwdOpen) && nSecurityMode != (int)PdfSecurity.PDFSECURITYNONE) // set password mode
            {
                int nSecurityType = 0;
                switch (nSecurityMode)
                {
                    case 3:
                        nSecurityType = 3;
                        break;
                    case 4:
                        nSecurityType = 4;
                        break;
                    case 1:
                        nSecurityType = 1;
                        break;
                    case 2:
                        nSecurityType = 2;
                        break;
                }
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.IMF.PDF.PDFSecurity.Type", nSecurityType);
                AppendToLogFile(string.Format("kRecSetIntSetting(\"Kernel.IMF.PDF.PDFSecurity.Type\", {0}): {1}", nSecurityType, err));

                // Three profile flags fan out to eight permission keys. AllowModify drives
                // EnableAdd, EnableAssemble and EnableModify. AllowCopyExtract drives EnableCopy,
                // EnableForms and EnableExtract. AllowPrint drives EnablePrint and EnablePrintQ.
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.IMF.PDF.PDFSecurity.EnableAdd", (m_PdfSettings.AllowModify ? 1 : 0));
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.IMF.PDF.PDFSecurity.EnableAdd, %ld) returns RecApi Error Code: %ld.\n", (m_PdfSettings.AllowModify ? 1 : 0), err));

                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.IMF.PDF.PDFSecurity.EnableAssemble", (m_PdfSettings.AllowModify ? 1 : 0));
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.IMF.PDF.PDFSecurity.EnableAssemble, %ld) returns RecApi Error Code: %ld.\n", (m_PdfSettings.AllowModify ? 1 : 0), err));

                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.IMF.PDF.PDFSecurity.EnableCopy", (m_PdfSettings.AllowCopyExtract ? 1 : 0));
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.IMF.PDF.PDFSecurity.EnableCopy, %ld) returns RecApi Error Code: %ld.\n", (m_PdfSettings.AllowCopyExtract ? 1 : 0), err));

                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.IMF.PDF.PDFSecurity.EnableForms", (m_PdfSettings.AllowCopyExtract ? 1 : 0));
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.IMF.PDF.PDFSecurity.EnableForms, %ld) returns RecApi Error Code: %ld.\n", (m_PdfSettings.AllowCopyExtract ? 1 : 0), err));

                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.IMF.PDF.PDFSecurity.EnableExtract", (m_PdfSettings.AllowCopyExtract ? 1 : 0));
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.IMF.PDF.PDFSecurity.EnableExtract, %ld) returns RecApi Error Code: %ld.\n", (m_PdfSettings.AllowCopyExtract ? 1 : 0), err));

                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.IMF.PDF.PDFSecurity.EnableModify", (m_PdfSettings.AllowModify ? 1 : 0));
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.IMF.PDF.PDFSecurity.EnableModify, %ld) returns RecApi Error Code: %ld.\n", (m_PdfSettings.AllowModify ? 1 : 0), err));

                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.IMF.PDF.PDFSecurity.EnablePrint", (m_PdfSettings.AllowPrint ? 1 : 0));
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.IMF.PDF.PDFSecurity.EnablePrint, %ld) returns RecApi Error Code: %ld.\n", (m_PdfSettings.AllowPrint ? 1 : 0), err));

                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.IMF.PDF.PDFSecurity.EnablePrintQ", (m_PdfSettings.AllowPrint ? 1 : 0));
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.IMF.PDF.PDFSecurity.EnablePrintQ, %ld) returns RecApi Error Code: %ld.\n", (m_PdfSettings.AllowPrint ? 1 : 0), err));

                // The owner password comes from PermissionPassword, and the user password from
                // OpenPassword.
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Kernel.IMF.PDF.PDFSecurity.OwnerPassword", m_PdfSettings.PermissionPassword);
                AppendToLogFile(string.Format("kRecSetStringSetting(Kernel.IMF.PDF.PDFSecurity.OwnerPassword) returns RecApi Error Code: %ld.\n", err));

                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Kernel.IMF.PDF.PDFSecurity.UserPassword", m_PdfSettings.OpenPassword);
                AppendToLogFile(string.Format("kRecSetStringSetting(Kernel.IMF.PDF.PDFSecurity.UserPassword) returns RecApi Error Code: %ld.\n", err));
            }

            //Document Info
            string strSetting = "Kernel.IMF.PDF";
            // Document properties are written under keys formed from Kernel.IMF.PDF plus a suffix,
            // such as Kernel.IMF.PDF.Title. Each is written only when the profile field is
            // non-empty.
            if (!String.IsNullOrEmpty(m_PdfSettings.DocAuthor))
            {
                string strPdfSetting = string.Format("{0}.Author", strSetting);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, m_PdfSettings.DocAuthor);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, m_PdfSettings.DocAuthor, err));
            }
            // Creator and Producer both receive the Windows user name of the running process, not
            // a profile field. Category and comments are not written on this image-only path.
            string pdfCreator = Environment.UserName;
            if (!String.IsNullOrEmpty(pdfCreator))
            {
                string strPdfSetting = string.Format("{0}.Creator", strSetting);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, pdfCreator);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, pdfCreator, err));
            }
            if (!String.IsNullOrEmpty(m_PdfSettings.DocKeywords))
            {
                string strPdfSetting = string.Format("{0}.Keywords", strSetting);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, m_PdfSettings.DocKeywords);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, m_PdfSettings.DocKeywords, err));
            }
            if (!String.IsNullOrEmpty(pdfCreator))
            {
                string strPdfSetting = string.Format("{0}.Producer", strSetting);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, pdfCreator);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, pdfCreator, err));
            }
            if (!String.IsNullOrEmpty(m_PdfSettings.DocSubject))
            {
                string strPdfSetting = string.Format("{0}.Subject", strSetting);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, m_PdfSettings.DocSubject);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, m_PdfSettings.DocSubject, err));
            }
            if (!String.IsNullOrEmpty(m_PdfSettings.DocTitle))
            {
                string strPdfSetting = string.Format("{0}.Title", strSetting);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, m_PdfSettings.DocTitle);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, m_PdfSettings.DocTitle, err));
            }

            // Image settings: Rotation
            err = CSDK.CAPI.RecAPI.kRecSetImgRotation(m_nSid, (IMG_ROTATE)m_PdfSettings.ImageRotation);
            // Rotation and resolution enhancement are written again from the same PDF profile
            // fields that ApplyCommonSettings already applied.
            AppendToLogFile(string.Format("kRecSetImgRotation({0}) returns RecApi Error Code: {1}", m_PdfSettings.ImageRotation, err));

            // Image settings: Resolution enhancement
            err = CSDK.CAPI.RecAPI.kRecSetImgResolEnhancement(m_nSid, (IMG_RESENH)m_PdfSettings.ImageResolutionEnhancement);
            AppendToLogFile(string.Format("kRecSetImgResolEnhancement({0}) returns RecApi Error Code: {1}", m_PdfSettings.ImageResolutionEnhancement, err));
            // RetainColor values 2 and 1 pass through unchanged. Every other value, including
            // negatives, becomes 0.
            if (m_PdfSettings.RetainColor == 2)
            {
                err = CSDK.CAPI.RecAPI.kRecSetRetainColor(m_nSid, (RETAINCOLOR)2);
            }
            else if (m_PdfSettings.RetainColor == 1)
            {
                err = CSDK.CAPI.RecAPI.kRecSetRetainColor(m_nSid, (RETAINCOLOR)1);
            }
            else
            {
                err = CSDK.CAPI.RecAPI.kRecSetRetainColor(m_nSid, (RETAINCOLOR)0);
            }
            AppendToLogFile(string.Format("kRecSetRetainColor({0}): {1}", m_PdfSettings.RetainColor, err));
        }

        /// <summary>
        /// Prepares searchable PDF output. Deskew and rotation are forced to 0, which replaces the
        /// profile's ImageRotation that ApplyCommonSettings wrote, so profile rotation has no
        /// effect on this path. It then picks the converter and writes its keys.
        /// </summary>
        private void ApplySearchablePdfSettings()
        {
            RECERR err = RECERR.REC_OK;

            IMG_DESKEW deskew = (IMG_DESKEW)0;
            err = CSDK.CAPI.RecAPI.kRecSetImgDeskew(m_nSid, deskew);
            OmniPageErrorInfo errorInfo = new OmniPageErrorInfo(err);
            AppendToLogFile(string.Format("kRecSetImgDeskew(0): {1}", deskew, errorInfo.ErrSym));

            IMG_ROTATE rotation = (IMG_ROTATE)0;
            err = CSDK.CAPI.RecAPI.kRecSetImgRotation(m_nSid, rotation);
            errorInfo = new OmniPageErrorInfo(err);
            AppendToLogFile(string.Format("kRecSetImgRotation({0}): {1}", rotation, errorInfo.ErrSym));

            string strOutputFormat = string.Empty;
            string strSettingRoot = string.Empty;

            // ImageOnText selects the Converters.Text.PDFImageOnText converter; any other
            // PageContent selects Converters.Text.PDF. The default profile uses ImageOnText.
            if (m_PdfSettings.PageContent == (int)PageContent.ImageOnText)
            {
                strOutputFormat = "Converters.Text.PDFImageOnText";
            }
            else
            {
                strOutputFormat = "Converters.Text.PDF";
            }
            // The converter name doubles as the key root passed below. For example, the default
            // profile writes keys such as Converters.Text.PDFImageOnText.DocTitle.
            err = CSDK.CAPI.RecAPIPlus.RecSetOutputFormat(m_nSid, strOutputFormat);
            ApplyCommonPdfSettings(strOutputFormat);
        }

        /// <summary>
        /// Writes the converter-level PDF options under strSettingRoot: document properties,
        /// compatibility, picture handling, image compression and security. Properties with empty
        /// values and compression choices outside the handled values are skipped, leaving what the
        /// collection already holds.
        /// </summary>
        void ApplyCommonPdfSettings(string strSettingRoot)
        {
            string strPdfSetting = string.Empty;
            RECERR err = RECERR.REC_OK;
            //Document Info
            if (!String.IsNullOrEmpty(m_PdfSettings.DocAuthor))
            {
                // Keys on this path use Doc-prefixed names (DocAuthor, DocTitle, and so on),
                // unlike the Kernel.IMF.PDF keys on the image-only path.
                strPdfSetting = String.Format("{0}.DocAuthor", strSettingRoot);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, m_PdfSettings.DocAuthor);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, m_PdfSettings.DocAuthor, err));
            }

            if (!String.IsNullOrEmpty(m_PdfSettings.DocCategory))
            {
                strPdfSetting = String.Format("{0}.DocCategory", strSettingRoot);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, m_PdfSettings.DocCategory);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, m_PdfSettings.DocCategory, err));
            }

            OmniPageErrorInfo errorInfo;
            // As on the image-only path, the process's user name becomes both DocCreator and
            // DocProducer.
            string pdfCreator = Environment.UserName;
            if (!String.IsNullOrEmpty(pdfCreator))
            {
                strPdfSetting = String.Format("{0}.DocCreator", strSettingRoot);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, pdfCreator);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, pdfCreator, err));
            }

            if (!String.IsNullOrEmpty(m_PdfSettings.DocKeywords))
            {
                strPdfSetting = String.Format("{0}.DocKeywords", strSettingRoot);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, m_PdfSettings.DocKeywords);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, m_PdfSettings.DocKeywords, err));
            }

            if (!String.IsNullOrEmpty(pdfCreator))
            {
                strPdfSetting = String.Format("{0}.DocProducer", strSettingRoot);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, pdfCreator);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, pdfCreator, err));
            }

            if (!String.IsNullOrEmpty(m_PdfSettings.DocSubject))
            {
                strPdfSetting = String.Format("{0}.DocSubject", strSettingRoot);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, m_PdfSettings.DocSubject);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, m_PdfSettings.DocSubject, err));
            }

            if (!String.IsNullOrEmpty(m_PdfSettings.DocTitle))
            {
                strPdfSetting = String.Format("{0}.DocTitle", strSettingRoot);
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, m_PdfSettings.DocTitle);
                AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", {1}): {2}", strPdfSetting, m_PdfSettings.DocTitle, err));
            }

            //PDF version
            strPdfSetting = String.Format("{0}.Compatibility", strSettingRoot);
            // Compatibility is sent unchanged. The log line uses ErrStr rather than the raw code.
            int nCompatib = m_PdfSettings.Compatibility;
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, nCompatib);
            errorInfo = new OmniPageErrorInfo(err);
            AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, nCompatib, errorInfo.ErrStr));

            //Picture scaling settings for PDF
            strPdfSetting = String.Format("{0}.Pictures", strSettingRoot);
            // The Pictures integer is cast to R2_PICTURES_DPI and sent without mapping.
            R2_PICTURES_DPI nPictures = (R2_PICTURES_DPI)m_PdfSettings.Pictures;
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, (int)nPictures);
            errorInfo = new OmniPageErrorInfo(err);
            AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, (int)nPictures, errorInfo.ErrStr));
            //Black & white image compression format
            if (this.m_PdfSettings.BlackAndWhiteCompression == 2)
            {
                // BlackAndWhiteCompression 2 turns Flate on and JBIG2 off, and 3 does the reverse.
                // Any other value writes neither key. The default is 3, so JBIG2 is on and Flate
                // off.
                String strBWImageCompr = "Compression.UseFlate";
                string strPdfBWImageCompr = String.Format("{0}.{1}", strSettingRoot, strBWImageCompr);
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfBWImageCompr, 1 /*TRUE*/);
                AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfBWImageCompr, 1/* TRUE*/, err));
                strBWImageCompr = "Compression.UseJBIG2";
                string strPdfBWImageCompr2 = String.Format("{0}.{1}", strSettingRoot, strBWImageCompr);
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfBWImageCompr2, 0 /*FALSE*/);
                AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfBWImageCompr2, 0/* FALSE*/, err));
            }
            else if (this.m_PdfSettings.BlackAndWhiteCompression == 3)
            {
                String strBWImageCompr = "Compression.UseFlate";
                string strPdfBWImageCompr = String.Format("{0}.{1}", strSettingRoot, strBWImageCompr);
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfBWImageCompr, 0 /*FALSE*/);
                AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfBWImageCompr, 0/* FALSE*/, err));

                strBWImageCompr = "Compression.UseJBIG2";
                string strPdfBWImageCompr2 = String.Format("{0}.{1}", strSettingRoot, strBWImageCompr);
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfBWImageCompr2, 1 /*TRUE*/);
                AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfBWImageCompr2, 1/* TRUE*/, err));
            }

            //Color/grayscale image compression format
            if (this.m_PdfSettings.ColorAndGrayscaleCompression == 1)
            {
                // ColorAndGrayscaleCompression 1 turns JPEG2000 on and 0 turns it off. Other
                // values leave the key untouched.
                String wszStrColorImageComp = "Compression.UseJPEG2000";
                string strPdfColorImageComp = String.Format("{0}.{1}", strSettingRoot, wszStrColorImageComp);
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfColorImageComp, 1 /*TRUE*/);
                AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfColorImageComp,1/* TRUE*/, err));
            }
            else if (this.m_PdfSettings.ColorAndGrayscaleCompression == 0)
            {
                String wszStrColorImageComp = "Compression.UseJPEG2000";
                String strPdfColorImageComp = String.Format("{0}.{1}", strSettingRoot, wszStrColorImageComp);
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfColorImageComp, 0 /*FALSE*/);
                AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfColorImageComp,0/* FALSE*/, err));
            }

            //JPEG compression quality
            strPdfSetting = String.Format("{0}.ColorQuality", strSettingRoot);
            TColorQValues nQuality = (TColorQValues)this.m_PdfSettings.ColorImageQuality;
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, (int)nQuality);
            AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, (int)nQuality, err));

            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, 1);
            AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, 1, err));

            //Security
            TPDFSecurityValues nSecurityMode = (TPDFSecurityValues)this.m_PdfSettings.SecurityMode;
            // Security applies only for modes 1 to 4 and only with a non-empty open password. The
            // mode number is sent unchanged as the security type. Passwords are logged as "***".
            // The permission flags fan out as on the image-only path.
            if (nSecurityMode == (TPDFSecurityValues)1 || nSecurityMode == (TPDFSecurityValues)2
                 || nSecurityMode == (TPDFSecurityValues)3 || nSecurityMode == (TPDFSecurityValues)4)
            {
                if (!String.IsNullOrEmpty(m_PdfSettings.OpenPassword))
                {
                    strPdfSetting = String.Format("{0}.PDFSecurity.Type", strSettingRoot);
                    err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, (int)nSecurityMode);
                    AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, (int)nSecurityMode, err));

                    strPdfSetting = String.Format("{0}.PDFSecurity.OwnerPassword", strSettingRoot);
                    err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, m_PdfSettings.PermissionPassword);
                    AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", encrypted: {1}): {2}", strPdfSetting, "***", err));

                    strPdfSetting = String.Format("{0}.PDFSecurity.UserPassword", strSettingRoot);
                    err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, strPdfSetting, m_PdfSettings.OpenPassword);
                    AppendToLogFile(string.Format("kRecSetStringSetting(\"{0}\", encrypted: {1}): {2}", strPdfSetting, "***", err));

                    strPdfSetting = String.Format("{0}.PDFSecurity.EnableAdd", strSettingRoot);
                    err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, (m_PdfSettings.AllowModify ? 1 : 0));
                    AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, (m_PdfSettings.AllowModify ? 1 : 0), err));

                    strPdfSetting = String.Format("{0}.PDFSecurity.EnableAssemble", strSettingRoot);
                    err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, (m_PdfSettings.AllowModify ? 1 : 0));
                    AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, (m_PdfSettings.AllowModify ? 1 : 0), err));

                    strPdfSetting = String.Format("{0}.PDFSecurity.EnableCopy", strSettingRoot);
                    err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, (m_PdfSettings.AllowCopyExtract ? 1 : 0));
                    AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, (m_PdfSettings.AllowCopyExtract ? 1 : 0), err));

                    strPdfSetting = String.Format("{0}.PDFSecurity.EnableExtract", strSettingRoot);
                    err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, (m_PdfSettings.AllowCopyExtract ? 1 : 0));
                    AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, (m_PdfSettings.AllowCopyExtract ? 1 : 0), err));

                    strPdfSetting = String.Format("{0}.PDFSecurity.EnableForms", strSettingRoot);
                    err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, (m_PdfSettings.AllowCopyExtract ? 1 : 0));
                    AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, (m_PdfSettings.AllowCopyExtract ? 1 : 0), err));

                    strPdfSetting = String.Format("{0}.PDFSecurity.EnableModify", strSettingRoot);
                    err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, (m_PdfSettings.AllowModify ? 1 : 0));
                    AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, (m_PdfSettings.AllowModify ? 1 : 0), err));

                    strPdfSetting = String.Format("{0}.PDFSecurity.EnablePrint", strSettingRoot);
                    err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, (m_PdfSettings.AllowPrint ? 1 : 0));
                    AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, (m_PdfSettings.AllowPrint ? 1 : 0), err));

                    strPdfSetting = String.Format("{0}.PDFSecurity.EnablePrintQ", strSettingRoot);
                    err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, strPdfSetting, (m_PdfSettings.AllowPrint ? 1 : 0));
                    AppendToLogFile(string.Format("kRecSetIntSetting(\"{0}\", {1}): {2}", strPdfSetting, (m_PdfSettings.AllowPrint ? 1 : 0), err));
                }
            }
        }

        /// <summary>
        /// Follows the same pattern as the DOCX method but with the PPTX key set. Page breaks are
        /// sent as a plain 1 or 0, without the DOCX mapping from output level.
        /// </summary>
        private bool ApplyPptxOcrEngineSettings()
        {
            if (!m_bInitialized)
            {
                AppendToLogFile("Engine has not initialized.");
                return false;
            }
            AppendToLogFile("ApplyPptxOcrEngineSettings()");

            OcrEngineSettings baseSettings = (OcrEngineSettings)m_PptxSettings;
            ApplyCommonSettings(ref baseSettings);
            // Forced to true after ApplyCommonSettings has copied the profile's flag. The
            // recognition settings themselves were already chosen inside that call from the
            // profile's own OcrEnabled.
            m_bOcrEnabled = true;

            RECERR err = RECERR.REC_OK;
            // Set the PPTX OCR engine settings.
            err = CSDK.CAPI.RecAPIPlus.RecSetOutputFormat(m_nSid, "Converters.Text.PPTX");
            AppendToLogFile(string.Format("RecSetOutputFormat(Converters.Text.PPTX) returns RecApi Error Code: {0}.", err));

            //Page layout
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.Bullets", (m_PptxSettings.Bullets ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.Bullets, {0}) returns RecApi Error Code: {1}.", m_PptxSettings.Bullets, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.CharColors", (m_PptxSettings.CharColors ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.CharColors, {0}) returns RecApi Error Code: {1}.", m_PptxSettings.CharColors, err));

            //Document Info
            if (!string.IsNullOrEmpty(m_PptxSettings.DocAuthor))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.PPTX.DocAuthor", m_PptxSettings.DocAuthor);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.PPTX.DocAuthor) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_PptxSettings.DocCategory))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.PPTX.DocCategory", m_PptxSettings.DocCategory);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.PPTX.DocCategory) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_PptxSettings.DocComments))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.PPTX.DocComments", m_PptxSettings.DocComments);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.PPTX.DocComments) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_PptxSettings.DocCompany))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.PPTX.DocCompany", m_PptxSettings.DocCompany);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.PPTX.DocCompany) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_PptxSettings.DocKeywords))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.PPTX.DocKeywords", m_PptxSettings.DocKeywords);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.PPTX.DocKeywords) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_PptxSettings.DocManager))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.PPTX.DocManager", m_PptxSettings.DocManager);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.PPTX.DocManager) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_PptxSettings.DocSubject))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.PPTX.DocSubject", m_PptxSettings.DocSubject);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.PPTX.DocSubject) returns RecApi Error Code: {0}.", err));
            }
            if (!string.IsNullOrEmpty(m_PptxSettings.DocTitle))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.PPTX.DocTitle", m_PptxSettings.DocTitle);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.PPTX.DocTitle) returns RecApi Error Code: {0}.", err));
            }

            //Formatting
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.HeadersFooters", (m_PptxSettings.HeadersFooters));
            // HeadersFooters is an integer choice passed unchanged. PPTX and XLSX default to 5,
            // where DOCX defaults to 1.
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX., {0}) returns RecApi Error Code: {1}.", m_PptxSettings.HeadersFooters, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.LineBreaks", (m_PptxSettings.LineBreaks ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.LineBreaks, {0}) returns RecApi Error Code: {1}.", m_PptxSettings.LineBreaks, err));
            // As for DOCX, the profile OutputMode is cast straight to OUTPUTLEVEL. The PPTX
            // default is OcrOutputMode.Auto.
            OUTPUTLEVEL nOutputLevel = (OUTPUTLEVEL)this.m_PptxSettings.OutputMode;
            err = CSDK.CAPI.RecAPIPlus.RecSetOutputLevel(m_nSid, nOutputLevel);
            AppendToLogFile(string.Format("RecSetOutputLevel({0}) returns RecApi Error Code: {1}.", nOutputLevel, err));

            //Pages 
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.PageBreaks", (m_PptxSettings.PageBreaks ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.PageBreaks, {0}) returns RecApi Error Code: {1}.", m_PptxSettings.PageBreaks, err));

            //Pictures 
            R2_PICTURES_DPI picturesMode = (R2_PICTURES_DPI)0; //Discard all pictures and image zones
            // RemovePictures true writes 0 and ignores Pictures; otherwise the Pictures value is
            // cast and sent.
            if (m_PptxSettings.RemovePictures == true)
            {
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.Pictures", (int)picturesMode);
                AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.Pictures, {0}) returns RecApi Error Code: {1}.", picturesMode, err));
            }
            else
            {
                picturesMode = (R2_PICTURES_DPI)this.m_PptxSettings.Pictures;
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.Pictures", (int)picturesMode);
                AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.Pictures, {0}) returns RecApi Error Code: {1}.", picturesMode, err));
            }

            //Sections 
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.RetainLineNumberingZones", ((m_PptxSettings.LineNumberingZones) ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.RetainLineNumberingZones, {0}) returns RecApi Error Code: {1}.", m_PptxSettings.LineNumberingZones, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.SplitMaxPages", m_PptxSettings.SplitMaxPages);
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.SplitMaxPages, {0}) returns RecApi Error Code: {1}.", m_PptxSettings.SplitMaxPages, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.SplitMaxSize", m_PptxSettings.SplitMaxSize);
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.SplitMaxSize, {0}) returns RecApi Error Code: {1}.", m_PptxSettings.SplitMaxSize, err));

            //Tables 
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.Styles", (m_PptxSettings.Styles ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.Styles, {0}) returns RecApi Error Code: {1}.", m_PptxSettings.Styles, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.Tables", m_PptxSettings.Tables);
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.Tables, {0}) returns RecApi Error Code: {1}.", m_PptxSettings.Tables, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.PPTX.Tabs", (m_PptxSettings.Tabs ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.PPTX.Tabs, {0}) returns RecApi Error Code: {1}.", m_PptxSettings.Tabs, err));
            return true;
        }

        /// <summary>
        /// Applies the XLSX key set. The output level is not taken from the profile: it is always
        /// set to OL_SPREADSHEET after the page and section keys.
        /// </summary>
        private bool ApplyXlsxOcrEngineSettings()
        {
            if (!m_bInitialized)
            {
                AppendToLogFile("Engine has not initialized.");
                return false;
            }
            AppendToLogFile("ApplyXlsxOcrEngineSettings()");

            OcrEngineSettings baseSettings = (OcrEngineSettings)m_XlsxSettings;
            ApplyCommonSettings(ref baseSettings);
            // As in the PPTX method, this overrides the flag ApplyCommonSettings copied from the
            // profile.
            m_bOcrEnabled = true;

            RECERR err = RECERR.REC_OK;
            // Set the XLSX OCR engine settings.
            err = CSDK.CAPI.RecAPIPlus.RecSetOutputFormat(m_nSid, "Converters.Text.XLSX");
            AppendToLogFile(string.Format("RecSetOutputFormat(Converters.Text.XLSX) returns RecApi Error Code: {0}.", err));

            //Page layout
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.XLSX.Bullets", (m_XlsxSettings.Bullets ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.XLSX.Bullets, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.Bullets, err));

            //Document Info
            if (!string.IsNullOrEmpty(m_XlsxSettings.DocAuthor))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.XLSX.DocAuthor", m_XlsxSettings.DocAuthor);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.XLSX.DocAuthor, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.DocAuthor, err));
            }
            if (!string.IsNullOrEmpty(m_XlsxSettings.DocCategory))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.XLSX.DocCategory", m_XlsxSettings.DocCategory);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.XLSX.DocCategory, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.DocCategory, err));
            }
            if (!string.IsNullOrEmpty(m_XlsxSettings.DocComments))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.XLSX.DocComments", m_XlsxSettings.DocComments);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.XLSX.DocComments, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.DocComments, err));
            }
            if (!string.IsNullOrEmpty(m_XlsxSettings.DocCompany))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.XLSX.DocCompany", m_XlsxSettings.DocCompany);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.XLSX.DocCompany, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.DocCompany, err));
            }
            if (!string.IsNullOrEmpty(m_XlsxSettings.DocKeywords))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.XLSX.DocKeywords", m_XlsxSettings.DocKeywords);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.XLSX.DocKeywords, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.DocKeywords, err));
            }
            if (!string.IsNullOrEmpty(m_XlsxSettings.DocManager))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.XLSX.DocManager", m_XlsxSettings.DocManager);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.XLSX.DocManager, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.DocManager, err));
            }
            if (!string.IsNullOrEmpty(m_XlsxSettings.DocSubject))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.XLSX.DocSubject", m_XlsxSettings.DocSubject);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.XLSX.DocSubject, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.DocSubject, err));
            }
            if (!string.IsNullOrEmpty(m_XlsxSettings.DocTitle))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.XLSX.DocTitle", m_XlsxSettings.DocTitle);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.XLSX.DocTitle, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.DocTitle, err));
            }

            //Formatting
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.XLSX.HeadersFooters", (m_XlsxSettings.HeadersFooters));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.XLSX.HeadersFooters, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.HeadersFooters, err));
            // The overview sheet name and the sheet name prefix are written only when non-empty.
            // Their defaults come from resource strings set in InitXlsxOcrEngineSettings.
            if (!string.IsNullOrEmpty(m_XlsxSettings.OverviewSheetName))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.XLSX.OverviewSheetName", m_XlsxSettings.OverviewSheetName);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.XLSX.OverviewSheetName, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.OverviewSheetName, err));
            }

            //Pages 
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.XLSX.PageBreaks", (m_XlsxSettings.PageBreaks ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.XLSX.PageBreaks, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.PageBreaks, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.XLSX.PageColor", (m_XlsxSettings.PageColor ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.XLSX.PageColor, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.PageColor, err));

            //Sections 
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.XLSX.RetainLineNumberingZones", ((m_XlsxSettings.LineNumberingZones) ? 1 : 0));
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.XLSX.RetainLineNumberingZones, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.LineNumberingZones, err));
            if (!string.IsNullOrEmpty(m_XlsxSettings.SheetNamePrefix))
            {
                err = CSDK.CAPI.RecAPI.kRecSetStringSetting(m_nSid, "Converters.Text.XLSX.SheetNamePrefix", m_XlsxSettings.SheetNamePrefix);
                AppendToLogFile(string.Format("kRecSetStringSetting(Converters.Text.XLSX.SheetNamePrefix, {0}) returns RecApi Error Code: {1}.", m_XlsxSettings.SheetNamePrefix, err));
            }
            
            // The fixed spreadsheet level is written after the other XLSX keys, so the XLSX
            // profile's OutputMode field plays no part.
            err = CSDK.CAPI.RecAPIPlus.RecSetOutputLevel(m_nSid, OUTPUTLEVEL.OL_SPREADSHEET);
            AppendToLogFile(string.Format("RecSetOutputLevel(OUTPUTLEVEL.OL_SPREADSHEET) returns RecApi Error Code: {0}.", err));
            
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.XLSX.SplitMaxPages", m_XlsxSettings.SplitMaxPages);
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.XLSX.SplitMaxPages, {0}) returns RecApi Error Code: %ld.", m_XlsxSettings.SplitMaxPages, err));
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Converters.Text.XLSX.SplitMaxSize", m_XlsxSettings.SplitMaxSize);
            AppendToLogFile(string.Format("kRecSetIntSetting(Converters.Text.XLSX.SplitMaxSize, {0}) returns RecApi Error Code: %ld.", m_XlsxSettings.SplitMaxSize, err));

            return true;
        }
        #endregion

        #region utility
        /// <summary>
        /// Brings up the DOCX OCR configuration dialog for this engine before scanning
        /// </summary> 
        /// <param name="parent">Window for the dialog to be modal to</param>
        /// <returns>bool, true for successful completion. false, unsuccessfull.</returns>
        private bool ShowDocxOcrEngineSettings(System.Windows.Forms.IWin32Window parent)
        {
            // The dialog works on a MakeCopy of the live profile, so Cancel leaves the profile
            // untouched. The using block disposes the dialog on every path. Edits reach the engine
            // only when the next Ocr_Execute calls the matching Apply method.
            using (DocxSettingsDlg dlg = new DocxSettingsDlg())
            {
                dlg.EngineLanguages = this.m_oEngineSupportedLanguages.ToArray<IOcrLanguage>();
                dlg.EngineCodePages = this.m_oEngineCodePages.ToArray<string>();
                IDocxOcrProfileSettings copySettings = this.m_DocxSettings.MakeCopy() as IDocxOcrProfileSettings;
                dlg.Settings = copySettings;
                DialogResult dr = dlg.ShowDialog(parent);
                if (dr == DialogResult.OK)
                {
                    // On OK the field is replaced by the object the dialog holds, which becomes
                    // the live profile from then on.
                    this.m_DocxSettings = dlg.Settings;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Brings up the PdfOcr configuration dialog for this engine before scanning
        /// </summary>
        /// <param name="parent">Window for the dialog to be modal to</param>
        /// <returns>bool, true for successful completion. false, unsuccessfull.</returns>
        private bool ShowPdfOcrEngineSettings(System.Windows.Forms.IWin32Window parent)
        {
            using (PdfSettingsDlg dlg = new PdfSettingsDlg())
            {
                dlg.EngineLanguages = this.m_oEngineSupportedLanguages.ToArray<IOcrLanguage>();
                dlg.EngineCodePages = this.m_oEngineCodePages.ToArray<string>();
                IPdfOcrProfileSettings copySettings = this.m_PdfSettings.MakeCopy() as IPdfOcrProfileSettings;
                dlg.Settings = copySettings;
                DialogResult dr = dlg.ShowDialog(parent);
                if (dr == DialogResult.OK)
                {
                    // Whatever OcrEnabled value the dialog returns decides, at the next run,
                    // whether PDF output is searchable or image-only.
                    this.m_PdfSettings = dlg.Settings;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Brings up the OCR configuration dialog for this engine before scanning
        /// </summary> 
        /// <param name="parent">Window for the dialog to be modal to</param>
        /// <returns>bool, true for successful completion. false, unsuccessfull.</returns>
        private bool ShowPptxOcrEngineSettings(System.Windows.Forms.IWin32Window parent)
        {
            using (PptxSettingsDlg dlg = new PptxSettingsDlg())
            {
                dlg.EngineLanguages = this.m_oEngineSupportedLanguages.ToArray<IOcrLanguage>();
                dlg.EngineCodePages = this.m_oEngineCodePages.ToArray<string>();
                IPptxOcrProfileSettings copySettings = this.m_PptxSettings.MakeCopy() as IPptxOcrProfileSettings;
                dlg.Settings = copySettings;
                DialogResult dr = dlg.ShowDialog(parent);
                if (dr == DialogResult.OK)
                {
                    this.m_PptxSettings = dlg.Settings;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Brings up the OCR configuration dialog for this engine before scanning
        /// </summary> 
        /// <param name="parent">Window for the dialog to be modal to</param>
        /// <returns>bool, true for successful completion. false, unsuccessfull.</returns>
        private bool ShowXlsxOcrEngineSettings(System.Windows.Forms.IWin32Window parent)
        {
            using (XlsxSettingsDlg dlg = new XlsxSettingsDlg())
            {
                dlg.EngineLanguages = this.m_oEngineSupportedLanguages.ToArray<IOcrLanguage>();
                dlg.EngineCodePages = this.m_oEngineCodePages.ToArray<string>();
                IXlsxOcrProfileSettings copySettings = this.m_XlsxSettings.MakeCopy() as IXlsxOcrProfileSettings;
                dlg.Settings = copySettings;
                DialogResult dr = dlg.ShowDialog(parent);
                if (dr == DialogResult.OK)
                {
                    this.m_XlsxSettings = dlg.Settings;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// initialized all engine settings.
        /// </summary>
        bool InitDocxOcrEngineSettings()
        {
            // Resets the DOCX profile to its defaults. InitializeCommonSettings sets the shared
            // fields (language, code page, rotation, retain color, text type), and the lines below
            // set the DOCX-only ones. It runs once per Initialize, after the settings collection
            // exists.
            AppendToLogFile("InitDocxOcrEngineSettings()");

            OcrEngineSettings baseSettings = (OcrEngineSettings)m_DocxSettings;
            InitializeCommonSettings(ref baseSettings);

            m_DocxSettings.EnginePerformance = (int)EnginePerformance.BALANCED;
            m_DocxSettings.OcrEnabled = true;

            m_DocxSettings.LineNumberingZones = false;
            m_DocxSettings.Pictures = (int)OcrPicture.Original;
            m_DocxSettings.Bullets = true;
            m_DocxSettings.CharColors = true;
            m_DocxSettings.CharScaling = true;
            m_DocxSettings.CharSpacing = true;
            m_DocxSettings.ColumnBreaks = false;
            m_DocxSettings.ConsolidatePages = false;
            m_DocxSettings.Crossrefs = true;
            m_DocxSettings.DropCaps = true;
            m_DocxSettings.FieldCodes = true;
            m_DocxSettings.HeadersFooters = 1;
            m_DocxSettings.LineBreaks = false;
            // FlowingDocument is stored as an int. ApplyDocxOcrEngineSettings casts it to
            // OUTPUTLEVEL, and that level then decides the page-break value.
            m_DocxSettings.OutputMode = (int)OcrOutputMode.FlowingDocument;
            m_DocxSettings.PageBreaks = true;
            m_DocxSettings.PageColor = false;
            m_DocxSettings.RemovePictures = false;
            m_DocxSettings.RuleLines = true;
            // Split limits default to 0 for every format.
            m_DocxSettings.SplitMaxPages = 0;
            m_DocxSettings.SplitMaxSize = 0;
            m_DocxSettings.Styles = true;
            m_DocxSettings.Tables = 1;
            m_DocxSettings.Tabs = true;
            return true;
        }

        /// <summary>
        /// initialized all engine settings.
        /// </summary>
        bool InitPdfOcrEngineSettings()
        {
            // PDF defaults, traced through ApplyPdfOcrEngineSettings. Black-and-white compression
            // 3 gives trade-off 0 and JBIG2 on. Color compression 1 gives JPEG2000 on. ImageOnText
            // selects the PDFImageOnText converter, and security NONE writes no security keys.
            AppendToLogFile("InitPdfOcrEngineSettings()");

            OcrEngineSettings baseSettings = (OcrEngineSettings)m_PdfSettings;
            InitializeCommonSettings(ref baseSettings);

            m_PdfSettings.EnginePerformance = (int)EnginePerformance.BALANCED;
            // OCR starts enabled, so PDF runs are searchable until ConfigureEngine or an Unknow
            // run sets this to false.
            m_PdfSettings.OcrEnabled = true;

            m_PdfSettings.LineNumberingZones = false;
            m_PdfSettings.Compatibility = 1;
            m_PdfSettings.PictureColor = 0;
            m_PdfSettings.Pictures = (int)OcrPicture.Original;
            m_PdfSettings.BlackAndWhiteCompression = 3;
            m_PdfSettings.ColorAndGrayscaleCompression = 1;
            m_PdfSettings.ColorImageQuality = 0;
            m_PdfSettings.PageContent = (int)PageContent.ImageOnText;
            m_PdfSettings.SecurityMode = (int)PdfSecurity.PDFSECURITYNONE;
            m_PdfSettings.AllowCopyExtract = true;
            m_PdfSettings.AllowModify = true;
            m_PdfSettings.AllowPrint = true;
            return true;
        }

        /// <summary>
        /// initialized all engine settings.
        /// </summary>
        bool InitPptxOcrEngineSettings()
        {
            AppendToLogFile("InitPptxOcrEngineSettings()");

            OcrEngineSettings baseSettings = (OcrEngineSettings)m_PptxSettings;
            InitializeCommonSettings(ref baseSettings);

            m_PptxSettings.EnginePerformance = (int)EnginePerformance.BALANCED;
            m_PptxSettings.OcrEnabled = true;

            m_PptxSettings.LineNumberingZones = false;
            m_PptxSettings.Pictures = (int)OcrPicture.Original;
            m_PptxSettings.Bullets = true;
            m_PptxSettings.CharColors = true;
            // PPTX uses 5 for HeadersFooters. The value is passed to the engine unchanged.
            m_PptxSettings.HeadersFooters = 5;
            m_PptxSettings.LineBreaks = false;
            m_PptxSettings.OutputMode = (int)OcrOutputMode.Auto;
            m_PptxSettings.PageBreaks = false;
            m_PptxSettings.RemovePictures = false;
            m_PptxSettings.SplitMaxPages = 0;
            m_PptxSettings.SplitMaxSize = 0;
            m_PptxSettings.Styles = false;
            m_PptxSettings.Tables = 1;
            m_PptxSettings.Tabs = true;
            return true;
        }

        /// <summary>
        /// initialized all engine settings.
        /// </summary>
        bool InitXlsxOcrEngineSettings()
        {
            AppendToLogFile("InitXlsxOcrEngineSettings()");

            OcrEngineSettings baseSettings = (OcrEngineSettings)m_XlsxSettings;
            InitializeCommonSettings(ref baseSettings);

            m_XlsxSettings.EnginePerformance = (int)EnginePerformance.BALANCED;
            m_XlsxSettings.OcrEnabled = true;

            m_XlsxSettings.LineNumberingZones = false;
            m_XlsxSettings.Pictures = (int)OcrPicture.Original;
            m_XlsxSettings.Bullets = true;
            m_XlsxSettings.HeadersFooters = 5;
            // Both sheet-name defaults come from resource strings. The Apply method sends them
            // only when they are non-empty.
            m_XlsxSettings.OverviewSheetName = Resources.EXCEL_OVERVIEW_SHEETNAME;
            m_XlsxSettings.PageBreaks = false;
            m_XlsxSettings.PageColor = false;
            m_XlsxSettings.SheetNamePrefix = Resources.EXCEL_SHEETNAME_PREFIX;
            m_XlsxSettings.SplitMaxPages = 0;
            m_XlsxSettings.SplitMaxSize = 0;
            return true;
        }
        #endregion
        /// <summary>
        /// IOcrEngine interface method.
        /// Adds a file to the queue of files to OCR.
        /// </summary>
        /// <param name="strFilePath">File to add to the OCR queue.</param>
        /// <returns>Number of queued files.</returns>
        public int Ocr_Enqueue(string strFilePath)
        {
            // Unlike the other work methods, this throws VrsOcrException when the engine is not
            // initialized. A path whose file does not exist is skipped without an error.
            // Duplicates are kept and processed twice. The return is the queue length after the
            // call; for example, queuing an existing file and then a missing one returns 1 both
            // times.
            if (!m_bInitialized)
            {
                throw new VrsOcrException("Engine has not initialized.");
            }

            // Existence is checked now. ValidateFiles checks again when the run starts, so a file
            // deleted in between is dropped at that point.
            FileInfo fileInfo = new FileInfo(strFilePath);

            // Make sure the file exists, and then add it to the file list.
            if (fileInfo.Exists)
            {
                m_oListFiles.Add(strFilePath);
            }
            return m_oListFiles.Count;
        }

        /// <summary>
        /// IOcrEngine interface method.
        /// Processes all files on the OCR queue.
        /// </summary>
        /// <returns>OmniPage result.</returns>
        #region Executes OCR
        public int Ocr_Execute(string strOutputFilePath, OcrType ocrType, bool bFireCompletedEvent, BackgroundWorker worker)
        {
            if (!m_bInitialized)
            {
                AppendToLogFile("Engine has not initialized.");
                // A 0 return means the engine was not initialized, or that the run was cancelled
                // or failed. A successful run returns 1 from the end of the method.
                return 0;
            }
            try
            {
                //Apply the custom options
                if (ocrType == OcrType.DOCX)
                {
                    // Each branch writes one profile into the collection. An ocrType matching none
                    // of them leaves the collection as the last run set it.
                    ApplyDocxOcrEngineSettings();
                }
                else if (ocrType == OcrType.PDF)
                {
                    ApplyPdfOcrEngineSettings();
                }
                else if (ocrType == OcrType.Unknow)
                {
                    // This writes to the live PDF profile and is not undone. A later PDF run, or
                    // the PDF dialog, still sees OCR off.
                    m_PdfSettings.OcrEnabled = false;
                    ApplyPdfOcrEngineSettings();
                }
                else if (ocrType == OcrType.PPTX)
                {
                    ApplyPptxOcrEngineSettings();
                }
                else if (ocrType == OcrType.XLSX)
                {
                    ApplyXlsxOcrEngineSettings();
                }
                RECERR err = RECERR.REC_OK;

                // DOCX, PPTX and XLSX always take the document path. PDF takes it only while the
                // profile has OCR enabled. Unknow never does, because OCR was just switched off.
                // PDF with OCR off and Unknow both go to GeneratesPdfImageOnly below.
                if ((m_PdfSettings.OcrEnabled != false) || (ocrType != OcrType.Unknow && ocrType != OcrType.PDF))
                {
                    IntPtr hDocument = new IntPtr(0);
                    int currentPage = 0;
                    bool cancelPending = m_bCancelRequested;

                    // Creates the engine document that recognized pages are inserted into. It is
                    // later converted to strOutputFilePath and closed.
                    err = CSDK.CAPI.RecAPIPlus.RecCreateDoc(m_nSid, "", out hDocument, (DOCOPENMODE)0);
                    OmniPageErrorInfo errorInfo = new OmniPageErrorInfo(err);

                    if (errorInfo.RetCodeInfo == RETCODEINFO.RET_OK)
                    {
                        // This first report uses the file count as its total because page counts
                        // are not known yet. The report after ValidateFiles switches to the page
                        // total.
                        ReportProgressChanged(worker, 0, m_oListFiles.Count, "");
                        List<string> failedFiles = new List<string>();
                        // ValidateFiles opens every queued file to read its page count. Unreadable
                        // files are left out of the result rather than added to failedFiles, so
                        // they do not stop the run.
                        List<ImageFileInfo> listFiles = ValidateFiles(this.m_oListFiles);
                        cancelPending = m_bCancelRequested;
                        // The first cancel checkpoint comes after validation. The document is
                        // closed without writing, and cancellation is reported.
                        if (cancelPending == true)
                        {
                            err = CSDK.CAPI.RecAPIPlus.RecCloseDoc(m_nSid, hDocument);
                            ReportProgressChanged(worker, 0, 0, "", true); //report cancelled!
                            return 0;
                        }

                        // The total is the sum of page counts. For example, files with 3 and 2
                        // pages give 5, and the report sent while page index 2 loads shows 100*2/5
                        // = 40 percent.
                        int totalPage = 0;
                        foreach (ImageFileInfo eachFile in listFiles)
                        {
                            totalPage += eachFile.PageCount;
                        }
                        ReportProgressChanged(worker, 0, totalPage, "");

                        foreach (ImageFileInfo eachFile in listFiles)
                        {
                            IntPtr hImageFile = new IntPtr(0);
                            // Each file is opened again here because ValidateFiles closed its
                            // handle. The page loop below then loads pages in order with
                            // IMGF_NEXTPAGE.
                            err = CSDK.CAPI.RecAPI.kRecOpenImgFile(eachFile.FileName, out hImageFile, (FILEOPENMODE)0, (IMF_FORMAT)0);
                            errorInfo = new OmniPageErrorInfo(err);

                            if (errorInfo.RetCodeInfo == RETCODEINFO.RET_OK)
                            {
                                // The count stored by ValidateFiles is reused, not queried again.
                                int totalCount = eachFile.PageCount;
                                for (int pageNo = 0; pageNo < totalCount; ++pageNo)
                                {
                                    IntPtr hPage = new IntPtr(0);
                                    ReportProgressChanged(worker, currentPage, totalPage, string.Format(Resources.ZLOADING_IMAGE, Path.GetFileName(eachFile.FileName)));
                                    err = CSDK.CAPI.RecAPI.kRecLoadImg(m_nSid, hImageFile,
                                                         out hPage, RecAPIConstants.IMGF_NEXTPAGE);

                                    // let ocr to process...
                                    if (err == RECERR.REC_OK)
                                    {
                                        ReportProgressChanged(worker, currentPage, totalPage, Resources.ZSTARTING_RECOGNITION);
                                        // Pages are recognized and inserted into the document in
                                        // load order, with -1 passed as the position.
                                        err = CSDK.CAPI.RecAPI.kRecRecognize(m_nSid, hPage);

                                        err = CSDK.CAPI.RecAPIPlus.RecInsertPage(m_nSid, hDocument, hPage, -1);
                                        ReportProgressChanged(worker, currentPage, totalPage, string.Format(Resources.ZRECONSTRUCT_DOCUMENT, Path.GetFileName(strOutputFilePath)));
                                    }
                                    else
                                    {
                                        // The first page that fails to load marks the whole file
                                        // as failed and reports with the cancelled flag. The loop
                                        // leaves the rest of the file, and the outer loop stops
                                        // after closing it.
                                        failedFiles.Add(eachFile.FileName);
                                        ReportProgressChanged(worker, currentPage, totalPage, "An error has occurred.", true);
                                        break;
                                    }
                                    // currentPage counts pages across all files and only drives
                                    // progress. Reports made while a page is in work show the
                                    // pages finished so far.
                                    ++currentPage;
                                }
                            }
                            // The image file is closed after its pages, whether they succeeded or
                            // not, before the failure and cancel checks.
                            err = CSDK.CAPI.RecAPI.kRecCloseImgFile(hImageFile);
                            hImageFile = new IntPtr(0);

                            if (failedFiles.Count > 0)
                            {
                                break;
                            }
                            // The second cancel checkpoint comes after each file, so a cancel
                            // takes effect only once the current file's pages are done.
                            cancelPending = m_bCancelRequested;
                            if (cancelPending == true)
                            {
                                break;
                            }
                        }


                        // The document is converted and written to strOutputFilePath only if no
                        // cancel was seen and no file failed. Otherwise it is closed without
                        // writing, cancellation is reported and the run returns 0.
                        if (cancelPending == false && failedFiles.Count == 0)
                        {
                            ReportProgressChanged(worker, currentPage, totalPage, Resources.ZPREPROCESS_EXPORT);
                            // Conversion writes the output file from the document built above. The
                            // result is captured before RecCloseDoc reuses err.
                            err = CSDK.CAPI.RecAPIPlus.RecConvert2Doc(m_nSid, hDocument, strOutputFilePath);
                            bool bConverted = (err == RECERR.REC_OK);
                            err = CSDK.CAPI.RecAPIPlus.RecCloseDoc(m_nSid, hDocument);
                            // A failed conversion or write is reported as the failed pages are,
                            // and the run returns 0.
                            if (!bConverted)
                            {
                                ReportProgressChanged(worker, currentPage, totalPage, "An error has occurred.", true);
                                return 0;
                            }
                            if (bFireCompletedEvent)
                            {
                                // Only bFireCompletedEvent decides whether the final report
                                // carries the completed flag. Without it the last report has
                                // neither flag set.
                                ReportProgressChanged(worker, currentPage, totalPage, "", false, true);
                            }
                            else
                            {
                                ReportProgressChanged(worker, currentPage, totalPage, "", false, false);
                            }
                        }
                        else
                        {
                            err = CSDK.CAPI.RecAPIPlus.RecCloseDoc(m_nSid, hDocument);
                            ReportProgressChanged(worker, currentPage, totalPage, "", true);
                            return 0;
                        }
                    }
                }
                else if (GeneratesPdfImageOnly(worker, strOutputFilePath) != 0)
                {
                    // Only a nonzero result from GeneratesPdfImageOnly gives 0 here. A cancelled
                    // or partly failed image-only run returns 0 from that method and ends in the
                    // final return 1.
                    return 0;
                }
            }
            catch (Exception ex)
            {
                // Any exception, including one thrown by an Apply method or by
                // ApplyCommonSettings, is logged by message and turned into a 0 result. The
                // finally block still empties the queue.
                AppendToLogFile(string.Format("Ocr_Execute->Exception: {0}", ex.Message));
                return 0;
            }
            finally
            {
                // The queue belongs to this run, so the next run starts with only the files queued
                // after it.
                m_oListFiles.Clear();
            }
            return 1;
        }

        /// <summary>
        /// IOcrEngine interface method.
        /// Performs user defined OCR operations.
        /// </summary>
        /// <param name="callback"></param>
        public void ProcessReverse(ReverseCallback callback)
        {
            //OmniPage does not use this methodology.
            string strResponse = string.Empty;
            // Calls the callback once with an empty string and discards its answer. No engine
            // state is read or changed.
            strResponse = callback(strResponse);
        }

        #endregion
        #endregion

        #region Engine
        /// <summary>
        /// Do some engine option initialization
        /// </summary>
        /// <param name="settings"></param>
        /// <returns></returns>
        protected bool InitializeCommonSettings(ref OcrEngineSettings settings)
        {
            // Fills the fields every profile shares: English as the only language, the default
            // code page, no rotation or resolution enhancement, and text type 4. Retain-color is
            // read from the current collection, so it requires m_nSid to exist. When that read
            // fails, 0 is used.
            AppendToLogFile("InitializeCommonSettings(ref OcrEngineSettings settings)");

            List<IOcrLanguage> languages = new List<IOcrLanguage>();
            OcrLanguage lang = new OcrLanguage();
            lang.LangID = (int)LANG_ID.LANG_ENG;
            lang.Name = Resources.LANG_ENG;
            lang.Description = Resources.LANG_ENG;
            languages.Add(lang);
            // A one-element array. ApplyCommonSettings later sets LR_YES at LANG_ENG's index and
            // LR_NO everywhere else.
            settings.Languages = languages.ToArray<IOcrLanguage>();
            settings.CodePage = OmniPageConstants.DEFAULT_CODEPAGE;
            settings.ImageResolutionEnhancement = 0;
            settings.ImageRotation = 0;

            RETAINCOLOR rc;
            RECERR err = CSDK.CAPI.RecAPI.kRecGetRetainColor(m_nSid, out rc);
            if (err == RECERR.REC_OK)
            {
                // The engine's current retain-color value becomes the profile default, so a new
                // profile first mirrors the collection.
                settings.RetainColor = (int)rc;
            }
            else
            {
                settings.RetainColor = 0;
            }

            //4 for quality, used as default
            settings.TextType = 4;
            return true;
        }

        /// <summary>
        /// OCR process
        /// </summary>
        /// <param name="settings"></param>
        /// <returns></returns>
        protected bool ApplyCommonSettings(ref OcrEngineSettings settings)
        {
            // Turns a profile's shared fields into collection settings. With OCR on, it sets the
            // code page, languages, recognition method, layout and engine preference. With OCR
            // off, it switches recognition off. Pixel limits, rotation, resolution enhancement and
            // retain-color are written in both cases. It throws instead of returning false when
            // not initialized.
            AppendToLogFile("--> ApplyCommonSettings(ref OcrEngineSettings settings)");

            if (!m_bInitialized)
            {
                throw new VrsOcrException("Engine has not initialized.");
            }

            RECERR err = RECERR.REC_OK;
            OmniPageErrorInfo errorInfo = null;

            // Records the profile's OcrEnabled flag. The PPTX and XLSX methods overwrite it with
            // true right after this call returns.
            m_bOcrEnabled = settings.OcrEnabled;
            // The following OmniPage CSDK settings will only be applied if OCR is enabled.
            // This is necessary because output types such as "OCR Image Only PDF" bypass 
            // regular OCR, and instead apply a the setting:
            // m_arrLangENAs[i] = LANG_ENA.LR_NO
            // Which means OCR is disabled.  All of the following settings are invalid if OCR is disabled.
            if (settings.OcrEnabled == true)
            {
                // Character filter ("Find Text", e.g. RECOGNITION FILTER)
                err = CSDK.CAPI.RecAPI.kRecSetDefaultFilter(m_nSid, CHR_FILTER.FILTER_ALL);
                AppendToLogFile(string.Format("kRecSetDefaultFilter(CHR_FILTER.FILTER_ALL) returns RecApi Error Code: {0}.", err));

                // The filter, filling method and module set here are written again near the end of
                // this branch with values picked from TextType. For text type 4 without special
                // languages, they end up the same.
                err = CSDK.CAPI.RecAPI.kRecSetDefaultFillingMethod(m_nSid, FILLINGMETHOD.FM_OMNIFONT);
                AppendToLogFile(string.Format("kRecSetDefaultFillingMethod(FILLINGMETHOD.FM_OMNIFONT) returns RecApi Error Code: {0}.", err));

                err = CSDK.CAPI.RecAPI.kRecSetDefaultRecognitionModule(m_nSid, RECOGNITIONMODULE.RM_OMNIFONT_PLUS3W);
                AppendToLogFile(string.Format("kRecSetDefaultRecognitionModule(RECOGNITIONMODULE.RM_OMNIFONT_PLUS3W) returns RecApi Error Code: {0}.", err));

                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "APIPlus.HPAGE.SaveFlags", 65535);
                AppendToLogFile(string.Format("kRecSetIntSetting(\"APIPlus.HPAGE.SaveFlags\", HPAGESaveFlags.HPSF_SaveAll) returns RecApi Error Code: {0}.", err));

                string strCode = settings.CodePage;
                // When SystemCodePage is set, no code page is written and the collection keeps its
                // current one. That is Unicode after Initialize or a reset, or the code page an
                // earlier run applied. It is read back only for the log.
                if (settings.SystemCodePage == true)
                {
                    string strSystemCP;
                    err = CSDK.CAPI.RecAPI.kRecGetCodePage(m_nSid, out strSystemCP);
                    AppendToLogFile(string.Format("kRecSetCodePage() is skipped, using default '{0}'.", strSystemCP));
                }
                else
                {
                    err = CSDK.CAPI.RecAPI.kRecSetCodePage(m_nSid, strCode);
                    AppendToLogFile(string.Format("kRecSetCodePage('{0}') returns RecApi Error Code: {1}.", strCode, err));
                }

                IOcrLanguage[] arrLanguages = settings.Languages;
                // A null Languages array leaves the flags from the previous call in place and
                // sends them again. An empty array turns every language off. An ID outside 0 to
                // 126 throws IndexOutOfRangeException, which Ocr_Execute catches and turns into 0.
                if (arrLanguages != null)
                {
                    for (int i = 0; i < m_arrLangENAs.Length; ++i)
                    {
                        m_arrLangENAs[i] = LANG_ENA.LR_NO;
                    }

                    foreach (IOcrLanguage ocrLangInfo in arrLanguages)
                    {
                        int nSupportedLangID = ocrLangInfo.LangID;
                        m_arrLangENAs[nSupportedLangID] = LANG_ENA.LR_YES;
                    }
                }

                err = CSDK.CAPI.RecAPI.kRecSetLanguages(m_nSid, m_arrLangENAs);
                AppendToLogFile(string.Format("kRecSetLanguages returns RecApi Error Code: {0}.", err));

                //check freeform Mode
                bool OmniPageDevMode = false;
                bool isFreeformMode = true;
                bool ts_asian = false;
                // Index 124 is the ID GetEngineSupportedLanguages gives the Resources.LANG_ARA
                // entry. When it is enabled, the freeform page description below is skipped, and
                // text types 0 and 4 use recognition module 17 unless an Asian language is also
                // enabled.
                if (m_arrLangENAs[124] == LANG_ENA.LR_YES)
                {
                    isFreeformMode = false;
                    OmniPageDevMode = true;
                }
                AppendToLogFile(string.Format("freeform: {0}.", (isFreeformMode == true ? 1 : 0)));

                // Any of the four listed languages sets ts_asian, which wins over the index-124
                // case. For example, Japanese plus index 124 with text type 4 gives FM_OMNIFONT
                // and module 14.
                if (m_arrLangENAs[(int)LANG_ID.LANG_CHS] == LANG_ENA.LR_YES ||
                    m_arrLangENAs[((int)LANG_ID.LANG_CHT)] == LANG_ENA.LR_YES ||
                    m_arrLangENAs[((int)LANG_ID.LANG_JPN)] == LANG_ENA.LR_YES ||
                    m_arrLangENAs[((int)LANG_ID.LANG_KRN)] == LANG_ENA.LR_YES)
                {
                    ts_asian = true;
                }
                AppendToLogFile(string.Format("ts_asian: {0}.", (ts_asian == true ? 1 : 0)));

                //Different ways for recgonize under two text types        / text type 0 is speed, 4 is quality, 4 will be used as default
                CHR_FILTER eCharFilter = CHR_FILTER.FILTER_ALL;
                FILLINGMETHOD nFillingMethod = FILLINGMETHOD.FM_OMNIFONT;
                RECOGNITIONMODULE nRecognitionModule = RECOGNITIONMODULE.RM_OMNIFONT_PLUS3W;

                #region  tt_speed

                // TextType picks the filter, filling method and module. Values 0 to 7 each have a
                // branch; any other value keeps the defaults set just above. Every branch uses
                // FILTER_ALL. Only types 0 and 4 react to the language flags.
                if (settings.TextType == 0)
                {
                    eCharFilter = CHR_FILTER.FILTER_ALL;

                    // For text type 0 with no special language enabled, filling method 17 is
                    // paired with RM_OMNIFONT_PLUS3W.
                    nFillingMethod = (FILLINGMETHOD)17;
                    nRecognitionModule = RECOGNITIONMODULE.RM_OMNIFONT_PLUS3W;
                    if (ts_asian)
                    {
                        nFillingMethod = FILLINGMETHOD.FM_OMNIFONT;
                        nRecognitionModule = (RECOGNITIONMODULE)14;
                    }
                    else if (OmniPageDevMode)
                    {
                        nFillingMethod = FILLINGMETHOD.FM_OMNIFONT;
                        nRecognitionModule = (RECOGNITIONMODULE)17;
                    }
                }
                #endregion

                #region tt_universal

                else if (settings.TextType == 1)
                {
                    eCharFilter = CHR_FILTER.FILTER_ALL;
                    nFillingMethod = (FILLINGMETHOD)5;
                    nRecognitionModule = (RECOGNITIONMODULE)6;
                }
                #endregion

                #region tt_numbers

                else if (settings.TextType == 2)
                {
                    eCharFilter = CHR_FILTER.FILTER_ALL;
                    nFillingMethod = (FILLINGMETHOD)15;
                    nRecognitionModule = (RECOGNITIONMODULE)9;
                }
                #endregion

                #region tt_handprint
                else if (settings.TextType == 3)
                {
                    eCharFilter = CHR_FILTER.FILTER_ALL;
                    nFillingMethod = (FILLINGMETHOD)10;
                    nRecognitionModule = (RECOGNITIONMODULE)9;
                }
                #endregion

                #region tt_unlv

                else if (settings.TextType == 4)
                {
                    // Type 4 is the default written by InitializeCommonSettings, so untouched
                    // profiles always take this branch.
                    eCharFilter = CHR_FILTER.FILTER_ALL;
                    nFillingMethod = FILLINGMETHOD.FM_OMNIFONT;
                    nRecognitionModule = RECOGNITIONMODULE.RM_OMNIFONT_PLUS3W;

                    //Japanese and Chinese processing
                    if (ts_asian)
                    {
                        nFillingMethod = FILLINGMETHOD.FM_OMNIFONT;
                        nRecognitionModule = (RECOGNITIONMODULE)14;
                    }
                    else if (OmniPageDevMode)
                    {
                        nFillingMethod = FILLINGMETHOD.FM_OMNIFONT;
                        nRecognitionModule = (RECOGNITIONMODULE)17;
                    }
                }
                #endregion

                #region tt_title

                else if (settings.TextType == 5)
                {
                    eCharFilter = CHR_FILTER.FILTER_ALL;
                    nFillingMethod = (FILLINGMETHOD)12;
                    nRecognitionModule = (RECOGNITIONMODULE)9;
                }
                #endregion

                #region tt_bizcard

                else if (settings.TextType == 6)
                {
                    eCharFilter = CHR_FILTER.FILTER_ALL;
                    nFillingMethod = (FILLINGMETHOD)8;
                    nRecognitionModule = RECOGNITIONMODULE.RM_OMNIFONT_PLUS3W;
                }
                #endregion

                #region tt_td7license

                else if (settings.TextType == 7)
                {
                    eCharFilter = CHR_FILTER.FILTER_ALL;
                    nFillingMethod = (FILLINGMETHOD)9;
                    nRecognitionModule = RECOGNITIONMODULE.RM_OMNIFONT_PLUS3W;
                }
                #endregion

                // Stores the chosen filling method before it is written to the collection.
                m_FillingMethod = nFillingMethod;

                err = CSDK.CAPI.RecAPI.kRecSetDefaultFilter(m_nSid, eCharFilter);
                AppendToLogFile(string.Format("kRecSetDefaultFilter({0}) returns RecApi Error Code: {1}.", eCharFilter, err));
                err = CSDK.CAPI.RecAPI.kRecSetDefaultFillingMethod(m_nSid, nFillingMethod);
                AppendToLogFile(string.Format("kRecSetDefaultFilter({0}) returns RecApi Error Code: {1}.", nFillingMethod, err));
                err = CSDK.CAPI.RecAPI.kRecSetDefaultRecognitionModule(m_nSid, nRecognitionModule);
                AppendToLogFile(string.Format("kRecSetDefaultRecognitionModule({0}) returns RecApi Error Code: {1}.", nRecognitionModule, err));

                // Preprocessing trade-off 0 and decomposition method 2 are applied on every
                // OCR-enabled run, whatever the profile says.
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.OcrMgr.TradeOff.Preproc", 0);
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.OcrMgr.TradeOff.Preproc, {0}) returns RecApi Error Code: {1}.", 0, err));
                err = CSDK.CAPI.RecAPI.kRecSetDecompMethod(m_nSid, (IMG_DECOMP)2);
                AppendToLogFile(string.Format("kRecSetDecompMethod({0}) returns RecApi Error Code: {1}.", 2, err));

                // The page description is only written in freeform mode. When index 124 is
                // enabled, the collection keeps its previous description, for example
                // LZ_GRAPHICS_ONE left by an earlier image-only run on the same collection.
                if (isFreeformMode)
                {
                    int ePageDescription = 33619968;
                    err = CSDK.CAPI.RecAPI.kRecSetPageDescription(m_nSid, (PAGEDESCRIPTION)ePageDescription);
                    AppendToLogFile(string.Format("kRecSetPageDescription({0}) returns RecApi Error Code: {1}.", ePageDescription, err));
                }
                // Writes 0 to the post-processing key, undoing the 1 that the image-only paths
                // write.
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.OcrMgr.DisableFullPostProc", 0);
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.OcrMgr.DisableFullPostProc, FALSE) returns RecApi Error Code: {0}.", err));

                bool preferFastEngine = false;
                bool preferAccurateEngine = false;
                RMTRADEOFF preferSpeedOrAccuracy = RMTRADEOFF.TO_ACCURATE;
                // FAST sets PreferFastEngine to 1 and ACCURATE sets PreferAccurateEngine to 1.
                // BALANCED, every profile's default, leaves both at 0. The trade-off itself is
                // always TO_ACCURATE.
                if (settings.EnginePerformance == (int)EnginePerformance.FAST)
                {
                    preferFastEngine = true;
                }
                else if (settings.EnginePerformance == (int)EnginePerformance.ACCURATE)
                {
                    preferAccurateEngine = true;
                }
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.OcrMgr.PreferFastEngine", (preferFastEngine == true ? 1 : 0));
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.OcrMgr.PreferFastEngine, {0}) returns RecApi Error Code: {1}.", preferFastEngine, err));
                err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.OcrMgr.PreferAccurateEngine", (preferAccurateEngine == true ? 1 : 0));
                AppendToLogFile(string.Format("kRecSetIntSetting(Kernel.OcrMgr.PreferAccurateEngine, {0}) returns RecApi Error Code: {1}.", preferAccurateEngine, err));
                err = CSDK.CAPI.RecAPI.kRecSetRMTradeoff(m_nSid, preferSpeedOrAccuracy);
                AppendToLogFile(string.Format("kRecSetRMTradeoff(TO_ACCURATE) returns RecApi Error Code: {0}", err));

                // Copied for later use only when OCR is enabled. With OCR off, the previous value
                // stays.
                m_nTextDirection = settings.TextDirection;
            }
            else
            {
                // With OCR off, the method uses fast decomposition, no-OCR filling, a single
                // graphics zone and no languages. This matches the first half of
                // ApplyImagesOnlyPdfSettings.
                err = CSDK.CAPI.RecAPI.kRecSetDecompMethod(m_nSid, IMG_DECOMP.DCM_FAST);
                AppendToLogFile(string.Format("kRecSetDecompMethod(IMG_DECOMP.DCM_FAST) returns RecApi Error Code: {0}.", err));
                err = CSDK.CAPI.RecAPI.kRecSetDefaultFillingMethod(m_nSid, FILLINGMETHOD.FM_NO_OCR);
                AppendToLogFile(string.Format("kRecSetDefaultFillingMethod(FILLINGMETHOD.FM_NO_OCR) returns RecApi Error Code: {0}.", err));

                // Reduce unnecessary extra processing.
                err = CSDK.CAPI.RecAPI.kRecSetPageDescription(m_nSid, PAGEDESCRIPTION.LZ_GRAPHICS_ONE);
                AppendToLogFile(string.Format("kRecSetPageDescription(PAGEDESCRIPTION.LZ_GRAPHICS_ONE) returns RecApi Error Code: {0}.", err));

                // Disable recognition
                int i = 0;
                for (i = 0; i < m_arrLangENAs.Length; ++i)
                {
                    m_arrLangENAs[i] = LANG_ENA.LR_NO;
                }
                err = CSDK.CAPI.RecAPI.kRecSetLanguages(m_nSid, m_arrLangENAs);
                AppendToLogFile(string.Format("kRecSetLanguages returns RecApi Error Code: {0}.", err));
            }

            // The 32000-pixel limits on X and Y are written on every call, with OCR on or off.
            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.Img.Max.Pix.X", 32000);
            errorInfo = new OmniPageErrorInfo(err);
            AppendToLogFile(string.Format("kRecSetIntSetting(\"Kernel.Img.Max.Pix.X\", 32000): {0}", errorInfo.ErrSym));

            err = CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.Img.Max.Pix.Y", 32000);
            errorInfo = new OmniPageErrorInfo(err);
            AppendToLogFile(string.Format("kRecSetIntSetting(\"Kernel.Img.Max.Pix.Y\", 32000): {0}", errorInfo.ErrSym));

            err = CSDK.CAPI.RecAPI.kRecSetImgRotation(m_nSid, (IMG_ROTATE)settings.ImageRotation);
            AppendToLogFile(string.Format("kRecSetImgRotation({0}) returns RecApi Error Code: {1}", settings.ImageRotation, err));

            err = CSDK.CAPI.RecAPI.kRecSetImgResolEnhancement(m_nSid, (IMG_RESENH)settings.ImageResolutionEnhancement);
            AppendToLogFile(string.Format("kRecSetRMTradeoff({0}) returns RecApi Error Code: {1}", settings.ImageResolutionEnhancement, err));

            // The same mapping as the PDF path: 2 and 1 pass through, and anything else becomes 0.
            if (settings.RetainColor == 2)
            {
                err = CSDK.CAPI.RecAPI.kRecSetRetainColor(m_nSid, (RETAINCOLOR)2);
            }
            else if (settings.RetainColor == 1)
            {
                err = CSDK.CAPI.RecAPI.kRecSetRetainColor(m_nSid, (RETAINCOLOR)1);
            }
            else
            {
                err = CSDK.CAPI.RecAPI.kRecSetRetainColor(m_nSid, (RETAINCOLOR)0);
            }
            errorInfo = new OmniPageErrorInfo(err);
            AppendToLogFile(string.Format("kRecSetRetainColor({0}): {1}", settings.RetainColor, errorInfo.ErrSym));

            AppendToLogFile("<-- ApplyCommonSettings(ref OcrEngineSettings settings)");

            return true;
        }


        /// <summary>
        /// SetRecognitionSettings_v22
        /// </summary>
        /// <param name="enginePerformance"></param>
        /// <param name="isFormOrTable">add on  for less noise</param>
        /// <param name="disableGraphics">less noise</param>
        protected void SetRecognitionSettings_v22(EnginePerformance enginePerformance, bool isFormOrTable = true, bool disableGraphics = true)
        {
            // Configure document layout analysis  
            CSDK.CAPI.RecAPI.kRecSetDecompMethod(m_nSid, (IMG_DECOMP)2);

            // The page description is built by OR-ing flags. Both defaults give 65536 | 33554432 =
            // 33619968, the same number ApplyCommonSettings writes in freeform mode. Only
            // isFormOrTable gives 33554432, and both false gives 0. No engine result in this
            // method is checked or logged.
            int pd = 0;
            // Disable graphic recognition

            if (disableGraphics)
                pd = 65536;
            if (isFormOrTable)
                pd = pd | 33554432;
            CSDK.CAPI.RecAPI.kRecSetPageDescription(m_nSid, (PAGEDESCRIPTION)pd);

            // Using Speed or Accuracy Engine(fast or Accurate)
            bool fastEngine = false;
            bool accurateEngine = false;
            RMTRADEOFF speedOrAccuracy = RMTRADEOFF.TO_ACCURATE;

            // The same performance mapping as ApplyCommonSettings: FAST or ACCURATE turns on one
            // preference, and anything else leaves both off.
            if (enginePerformance == EnginePerformance.FAST)
                fastEngine = true;
            else if (enginePerformance == EnginePerformance.ACCURATE)
                accurateEngine = true;

            CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.OcrMgr.PreferFastEngine", fastEngine ? 1 : 0);
            CSDK.CAPI.RecAPI.kRecSetIntSetting(m_nSid, "Kernel.OcrMgr.PreferAccurateEngine", accurateEngine ? 1 : 0);
            CSDK.CAPI.RecAPI.kRecSetRMTradeoff(m_nSid, speedOrAccuracy);
        }

        /// <summary>
        /// Generates a list of languages supported by the engine.
        /// </summary>
        /// <returns>List of Languages.</returns>
        protected IList<IOcrLanguage> GetEngineSupportedLanguages()
        {
            // Builds a new list on every call. IDs come from LANG_ID, plus three literal IDs 124
            // to 126, all inside the 127-slot m_arrLangENAs array. Dialogs receive the entries in
            // this order. Each entry's name and description are the same resource string.
            List<IOcrLanguage> languageList = new List<IOcrLanguage>()
                                                            {
                                                                CreateLanguage((int)LANG_ID.LANG_ENG, Resources.LANG_ENG),
                                                                CreateLanguage((int)LANG_ID.LANG_GER, Resources.LANG_GER),
                                                                CreateLanguage((int)LANG_ID.LANG_FRE, Resources.LANG_FRE),
                                                                CreateLanguage((int)LANG_ID.LANG_DUT, Resources.LANG_DUT),
                                                                CreateLanguage((int)LANG_ID.LANG_NOR, Resources.LANG_NOR),
                                                                CreateLanguage((int)LANG_ID.LANG_SWE, Resources.LANG_SWE),
                                                                CreateLanguage((int)LANG_ID.LANG_FIN, Resources.LANG_FIN),
                                                                CreateLanguage((int)LANG_ID.LANG_DAN, Resources.LANG_DAN),
                                                                CreateLanguage((int)LANG_ID.LANG_ICE, Resources.LANG_ICE),
                                                                CreateLanguage((int)LANG_ID.LANG_POR, Resources.LANG_POR),
                                                                CreateLanguage((int)LANG_ID.LANG_SPA, Resources.LANG_SPA),
                                                                CreateLanguage((int)LANG_ID.LANG_CAT, Resources.LANG_CAT),
                                                                CreateLanguage((int)LANG_ID.LANG_GAL, Resources.LANG_GAL),
                                                                CreateLanguage((int)LANG_ID.LANG_ITA, Resources.LANG_ITA),
                                                                CreateLanguage((int)LANG_ID.LANG_MAL, Resources.LANG_MAL),
                                                                CreateLanguage((int)LANG_ID.LANG_GRE, Resources.LANG_GRE),
                                                                CreateLanguage((int)LANG_ID.LANG_POL, Resources.LANG_POL),
                                                                CreateLanguage((int)LANG_ID.LANG_CZH, Resources.LANG_CZH),
                                                                CreateLanguage((int)LANG_ID.LANG_SLK, Resources.LANG_SLK),
                                                                CreateLanguage((int)LANG_ID.LANG_HUN, Resources.LANG_HUN),
                                                                CreateLanguage((int)LANG_ID.LANG_SLN, Resources.LANG_SLN),
                                                                CreateLanguage((int)LANG_ID.LANG_CRO, Resources.LANG_CRO),
                                                                CreateLanguage((int)LANG_ID.LANG_ROM, Resources.LANG_ROM),
                                                                CreateLanguage((int)LANG_ID.LANG_ALB, Resources.LANG_ALB),
                                                                CreateLanguage((int)LANG_ID.LANG_TUR, Resources.LANG_TUR),
                                                                CreateLanguage((int)LANG_ID.LANG_EST, Resources.LANG_EST),
                                                                CreateLanguage((int)LANG_ID.LANG_LAT, Resources.LANG_LAT),
                                                                CreateLanguage((int)LANG_ID.LANG_LIT, Resources.LANG_LIT),
                                                                CreateLanguage((int)LANG_ID.LANG_ESP, Resources.LANG_ESP),
                                                                CreateLanguage((int)LANG_ID.LANG_SRL, Resources.LANG_SRL),
                                                                CreateLanguage((int)LANG_ID.LANG_SRB, Resources.LANG_SRB),
                                                                CreateLanguage((int)LANG_ID.LANG_MAC, Resources.LANG_MAC),
                                                                CreateLanguage((int)LANG_ID.LANG_MOL, Resources.LANG_MOL),
                                                                CreateLanguage((int)LANG_ID.LANG_BUL, Resources.LANG_BUL),
                                                                CreateLanguage((int)LANG_ID.LANG_BEL, Resources.LANG_BEL),
                                                                CreateLanguage((int)LANG_ID.LANG_UKR, Resources.LANG_UKR),
                                                                CreateLanguage((int)LANG_ID.LANG_RUS, Resources.LANG_RUS),
                                                                CreateLanguage((int)LANG_ID.LANG_CHE, Resources.LANG_CHE),
                                                                CreateLanguage((int)LANG_ID.LANG_KAB, Resources.LANG_KAB),
                                                                CreateLanguage((int)LANG_ID.LANG_AFR, Resources.LANG_AFR),
                                                                CreateLanguage((int)LANG_ID.LANG_AYM, Resources.LANG_AYM),
                                                                CreateLanguage((int)LANG_ID.LANG_BAS, Resources.LANG_BAS),
                                                                CreateLanguage((int)LANG_ID.LANG_BEM, Resources.LANG_BEM),
                                                                CreateLanguage((int)LANG_ID.LANG_BLA, Resources.LANG_BLA),
                                                                CreateLanguage((int)LANG_ID.LANG_BRE, Resources.LANG_BRE),
                                                                CreateLanguage((int)LANG_ID.LANG_BRA, Resources.LANG_BRA),
                                                                CreateLanguage((int)LANG_ID.LANG_BUG, Resources.LANG_BUG),
                                                                CreateLanguage((int)LANG_ID.LANG_CHA, Resources.LANG_CHA),
                                                                CreateLanguage((int)LANG_ID.LANG_CHU, Resources.LANG_CHU),
                                                                CreateLanguage((int)LANG_ID.LANG_COR, Resources.LANG_COR),
                                                                CreateLanguage((int)LANG_ID.LANG_CRW, Resources.LANG_CRW),
                                                                CreateLanguage((int)LANG_ID.LANG_ESK, Resources.LANG_ESK),
                                                                CreateLanguage((int)LANG_ID.LANG_FAR, Resources.LANG_FAR),
                                                                CreateLanguage((int)LANG_ID.LANG_FIJ, Resources.LANG_FIJ),
                                                                CreateLanguage((int)LANG_ID.LANG_FRI, Resources.LANG_FRI),
                                                                CreateLanguage((int)LANG_ID.LANG_FRU, Resources.LANG_FRU),
                                                                CreateLanguage((int)LANG_ID.LANG_GLI, Resources.LANG_GLI),
                                                                CreateLanguage((int)LANG_ID.LANG_GLS, Resources.LANG_GLS),
                                                                CreateLanguage((int)LANG_ID.LANG_GAN, Resources.LANG_GAN),
                                                                CreateLanguage((int)LANG_ID.LANG_GUA, Resources.LANG_GUA),
                                                                CreateLanguage((int)LANG_ID.LANG_HAN, Resources.LANG_HAN),
                                                                CreateLanguage((int)LANG_ID.LANG_HAW, Resources.LANG_HAW),
                                                                CreateLanguage((int)LANG_ID.LANG_IDO, Resources.LANG_IDO),
                                                                CreateLanguage((int)LANG_ID.LANG_IND, Resources.LANG_IND),
                                                                CreateLanguage((int)LANG_ID.LANG_INT, Resources.LANG_INT),
                                                                CreateLanguage((int)LANG_ID.LANG_KAS, Resources.LANG_KAS),
                                                                CreateLanguage((int)LANG_ID.LANG_KAW, Resources.LANG_KAW),
                                                                CreateLanguage((int)LANG_ID.LANG_KIK, Resources.LANG_KIK),
                                                                CreateLanguage((int)LANG_ID.LANG_KON, Resources.LANG_KON),
                                                                CreateLanguage((int)LANG_ID.LANG_KPE, Resources.LANG_KPE),
                                                                CreateLanguage((int)LANG_ID.LANG_KUR, Resources.LANG_KUR),
                                                                CreateLanguage((int)LANG_ID.LANG_LTN, Resources.LANG_LTN),
                                                                CreateLanguage((int)LANG_ID.LANG_LUB, Resources.LANG_LUB),
                                                                CreateLanguage((int)LANG_ID.LANG_LUX, Resources.LANG_LUX),
                                                                CreateLanguage((int)LANG_ID.LANG_MLG, Resources.LANG_MLG),
                                                                CreateLanguage((int)LANG_ID.LANG_MLY, Resources.LANG_MLY),
                                                                CreateLanguage((int)LANG_ID.LANG_MLN, Resources.LANG_MLN),
                                                                CreateLanguage((int)LANG_ID.LANG_MAO, Resources.LANG_MAO),
                                                                CreateLanguage((int)LANG_ID.LANG_MAY, Resources.LANG_MAY),
                                                                CreateLanguage((int)LANG_ID.LANG_MIA, Resources.LANG_MIA),
                                                                CreateLanguage((int)LANG_ID.LANG_MIN, Resources.LANG_MIN),
                                                                CreateLanguage((int)LANG_ID.LANG_MOH, Resources.LANG_MOH),
                                                                CreateLanguage((int)LANG_ID.LANG_NAH, Resources.LANG_NAH),
                                                                CreateLanguage((int)LANG_ID.LANG_NYA, Resources.LANG_NYA),
                                                                CreateLanguage((int)LANG_ID.LANG_OCC, Resources.LANG_OCC),
                                                                CreateLanguage((int)LANG_ID.LANG_OJI, Resources.LANG_OJI),
                                                                CreateLanguage((int)LANG_ID.LANG_PAP, Resources.LANG_PAP),
                                                                CreateLanguage((int)LANG_ID.LANG_PID, Resources.LANG_PID),
                                                                CreateLanguage((int)LANG_ID.LANG_PRO, Resources.LANG_PRO),
                                                                CreateLanguage((int)LANG_ID.LANG_QUE, Resources.LANG_QUE),
                                                                CreateLanguage((int)LANG_ID.LANG_RHA, Resources.LANG_RHA),
                                                                CreateLanguage((int)LANG_ID.LANG_ROY, Resources.LANG_ROY),
                                                                CreateLanguage((int)LANG_ID.LANG_RUA, Resources.LANG_RUA),
                                                                CreateLanguage((int)LANG_ID.LANG_RUN, Resources.LANG_RUN),
                                                                CreateLanguage((int)LANG_ID.LANG_SAM, Resources.LANG_SAM),
                                                                CreateLanguage((int)LANG_ID.LANG_SAR, Resources.LANG_SAR),
                                                                CreateLanguage((int)LANG_ID.LANG_SHO, Resources.LANG_SHO),
                                                                CreateLanguage((int)LANG_ID.LANG_SIO, Resources.LANG_SIO),
                                                                CreateLanguage((int)LANG_ID.LANG_SMI, Resources.LANG_SMI),
                                                                CreateLanguage((int)LANG_ID.LANG_SML, Resources.LANG_SML),
                                                                CreateLanguage((int)LANG_ID.LANG_SMN, Resources.LANG_SMN),
                                                                CreateLanguage((int)LANG_ID.LANG_SMS, Resources.LANG_SMS),
                                                                CreateLanguage((int)LANG_ID.LANG_SOM, Resources.LANG_SOM),
                                                                CreateLanguage((int)LANG_ID.LANG_SOT, Resources.LANG_SOT),
                                                                CreateLanguage((int)LANG_ID.LANG_SUN, Resources.LANG_SUN),
                                                                CreateLanguage((int)LANG_ID.LANG_SWA, Resources.LANG_SWA),
                                                                CreateLanguage((int)LANG_ID.LANG_SWZ, Resources.LANG_SWZ),
                                                                CreateLanguage((int)LANG_ID.LANG_TAG, Resources.LANG_TAG),
                                                                CreateLanguage((int)LANG_ID.LANG_TAH, Resources.LANG_TAH),
                                                                CreateLanguage((int)LANG_ID.LANG_TIN, Resources.LANG_TIN),
                                                                CreateLanguage((int)LANG_ID.LANG_TON, Resources.LANG_TON),
                                                                CreateLanguage((int)LANG_ID.LANG_TUN, Resources.LANG_TUN),
                                                                CreateLanguage((int)LANG_ID.LANG_VIS, Resources.LANG_VIS),
                                                                CreateLanguage((int)LANG_ID.LANG_WEL, Resources.LANG_WEL),
                                                                CreateLanguage((int)LANG_ID.LANG_WEN, Resources.LANG_WEN),
                                                                CreateLanguage((int)LANG_ID.LANG_WOL, Resources.LANG_WOL),
                                                                CreateLanguage((int)LANG_ID.LANG_XHO, Resources.LANG_XHO),
                                                                CreateLanguage((int)LANG_ID.LANG_ZAP, Resources.LANG_ZAP),
                                                                CreateLanguage((int)LANG_ID.LANG_ZUL, Resources.LANG_ZUL),
                                                                CreateLanguage((int)LANG_ID.LANG_JPN, Resources.LANG_JPN),
                                                                CreateLanguage((int)LANG_ID.LANG_CHS, Resources.LANG_CHS),
                                                                CreateLanguage((int)LANG_ID.LANG_CHT, Resources.LANG_CHT),
                                                                CreateLanguage((int)LANG_ID.LANG_KRN, Resources.LANG_KRN),
                                                                CreateLanguage((int)LANG_ID.LANG_THA, Resources.LANG_THA),
                                                                CreateLanguage(124, Resources.LANG_ARA),
                                                                CreateLanguage(125, Resources.LANG_HEB),
                                                                CreateLanguage(126, Resources.LANG_VIE)
                                                            };

            return languageList;
        }

        /// <summary>
        /// Generates a list of code pages supported by the engine.
        /// </summary>
        /// <returns>List of CodePages.</returns>
        protected IList<string> GetEngineSupportedCodePages()
        {
            // Enumerates code pages with a first call, then next calls until one stops returning
            // REC_OK. If the first call fails, the list is empty. The result is sorted with the
            // default string comparer before it is cached.
            List<string> codePageList = new List<string>();
            RECERR err = RECERR.REC_OK;
            string codePage;
            err = CSDK.CAPI.RecAPI.kRecGetFirstCodePage(out codePage);
            if (err == RECERR.REC_OK)
            {
                codePageList.Add(codePage);
                while ((err = CSDK.CAPI.RecAPI.kRecGetNextCodePage(out codePage)) == RECERR.REC_OK)
                {
                    codePageList.Add(codePage);
                }
            }
            codePageList.Sort();
            return codePageList;
        }

        /// <summary>
        /// Creates a new instance of an IOcrLanguage object.
        /// </summary>
        /// <param name="nLangID">Language Number.</param>
        /// <param name="strName">Language Name.</param>
        /// <returns>IOcrLanguage.</returns>
        private IOcrLanguage CreateLanguage(int nLangID, string strName)
        {
            // ClassVersion is fixed at 1 for every language entry built here.
            return new OcrLanguage()
            {
                ClassVersion = 1,
                LangID = nLangID,
                Name = strName,
                Description = strName
            };
        }

        /// <summary>
        /// Returns one ImageFileInfo per queued file that exists and whose page count the engine
        /// can read. Files failing either check are silently left out. An exception is logged and
        /// stops the scan, returning the files gathered so far. Every handle opened here is closed
        /// in the finally block.
        /// </summary>
        private List<ImageFileInfo> ValidateFiles(List<string> files)
        {
            List<ImageFileInfo> fileList = new List<ImageFileInfo>();
            RECERR err = RECERR.REC_OK;
            OmniPageErrorInfo errorInfo = null;

            foreach (string eachFile in m_oListFiles)
            {
                if (!string.IsNullOrEmpty(eachFile) && File.Exists(eachFile))
                {
                    // A page count of 1 is only a placeholder. The entry is added to the result
                    // only after the real count replaces it.
                    ImageFileInfo fileInfo = new ImageFileInfo(eachFile, 1, string.Empty);
                    IntPtr hImageFile = new IntPtr(0);
                    try
                    {
                        err = CSDK.CAPI.RecAPI.kRecOpenImgFile(eachFile, out hImageFile, (FILEOPENMODE)0, (IMF_FORMAT)0);
                        errorInfo = new OmniPageErrorInfo(err);
                        if (errorInfo.RetCodeInfo == RETCODEINFO.RET_OK)
                        {
                            int pageCount = 0;
                            err = CSDK.CAPI.RecAPI.kRecGetImgFilePageCount(hImageFile, out pageCount);
                            errorInfo = new OmniPageErrorInfo(err);
                            if (errorInfo.RetCodeInfo == RETCODEINFO.RET_OK)
                            {
                                fileInfo.PageCount = pageCount;
                                fileList.Add(fileInfo);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        AppendToLogFile(string.Format("ValidateFiles->Exception: {0}: {1}\r\n{2}", eachFile, errorInfo.RetCodeInfo, ex.Message));
                        break;
                    }
                    finally
                    {
                        // Runs on success, failure and exception alike, so no file handle stays
                        // open after validation.
                        if (hImageFile != IntPtr.Zero)
                        {
                            err = CSDK.CAPI.RecAPI.kRecCloseImgFile(hImageFile);
                            errorInfo = new OmniPageErrorInfo(err);
                            AppendToLogFile(string.Format("ValidateFiles->kRecCloseImgFile: {0}: {1}", eachFile, errorInfo.RetCodeInfo));
                            hImageFile = IntPtr.Zero;
                        }
                    }
                }
            }
            return fileList;
        }

        /// <summary>
        /// Writes image-only PDF output: the output file is opened first, then every page of every
        /// valid file is loaded and saved into it. The return is the RECERR of the output open when
        /// that fails, otherwise the RECERR of the output close. Ocr_Execute treats any nonzero
        /// value as failure.
        /// </summary>
        private int GeneratesPdfImageOnly(BackgroundWorker worker, string strOutputFilePath)
        {
            RECERR err = RECERR.REC_OK;
            RECERR releaseErr = RECERR.REC_OK;
            string processFile = string.Empty;
            IntPtr hOutputImageFile;
            bool cancelPending = m_bCancelRequested;

            // Opened with mode 2 and format 41. The same format number is passed to every
            // kRecSaveImg below, so pages are appended to this one file.
            err = CSDK.CAPI.RecAPI.kRecOpenImgFile(strOutputFilePath, out hOutputImageFile, (FILEOPENMODE)2, (IMF_FORMAT)41);
            AppendToLogFile(string.Format("kRecOpenImgFile.1: {0}: {1}", strOutputFilePath, err));

            if (err == RECERR.REC_OK)
            {
                ReportProgressChanged(worker, 0, m_oListFiles.Count, "");
                List<string> failedFiles = new List<string>();
                List<ImageFileInfo> listFiles = ValidateFiles(this.m_oListFiles);
                int totalPage = 0;
                foreach (ImageFileInfo eachFile in listFiles)
                {
                    totalPage += eachFile.PageCount;
                }
                ReportProgressChanged(worker, 0, totalPage, "");
                int currentPage = 0;

                foreach (ImageFileInfo eachFile in listFiles)
                {
                    // Cancel is checked before each file, unlike the main path, which checks after
                    // each file. A cancel reports with the cancelled flag and leaves the loop
                    // before the next file is opened.
                    cancelPending = m_bCancelRequested;
                    if (cancelPending == true)
                    {
                        ReportProgressChanged(worker, currentPage, totalPage, "", true);
                        break;
                    }

                    IntPtr hImageFile = new IntPtr(0);
                    err = CSDK.CAPI.RecAPI.kRecOpenImgFile(eachFile.FileName, out hImageFile, (FILEOPENMODE)0, (IMF_FORMAT)0);
                    AppendToLogFile(string.Format("kRecOpenImgFile.2: {0}: {1}", eachFile.FileName, err));

                    if (err == RECERR.REC_OK)
                    {
                        int pageCount = 0;
                        // The page count is queried again here instead of reusing the one
                        // ValidateFiles stored.
                        err = CSDK.CAPI.RecAPI.kRecGetImgFilePageCount(hImageFile, out pageCount);
                        AppendToLogFile(string.Format("kRecGetImgFilePageCount: nPageCount {0}: {1}", pageCount, err));

                        for (int pageNumber = 0; pageNumber < pageCount; ++pageNumber)
                        {
                            // Incremented before reporting, so the first page of a 4-page run
                            // reports 1 of 4, which is 25 percent. The document path reports the
                            // index before incrementing.
                            ++currentPage;
                            ReportProgressChanged(worker, currentPage, totalPage, string.Format(Resources.ZLOADING_IMAGE, Path.GetFileName(eachFile.FileName)));
                            IntPtr hImage = new IntPtr(0);
                            err = CSDK.CAPI.RecAPI.kRecLoadImg(m_nSid, hImageFile, out hImage, RecAPIConstants.IMGF_NEXTPAGE);
                            AppendToLogFile(string.Format("kRecLoadImg: Page {0} => {1}", pageNumber, err));
                            if (err == RECERR.REC_OK)
                            {
                                ReportProgressChanged(worker, currentPage, totalPage, string.Format(Resources.ZWRITING_DOCUMENT, Path.GetFileName(strOutputFilePath)));
                                err = CSDK.CAPI.RecAPI.kRecSaveImg(m_nSid, hOutputImageFile, (IMF_FORMAT)41, hImage, (IMAGEINDEX)2, true);
                                AppendToLogFile(string.Format("kRecSaveImg: Page {0} => {1}", pageNumber, err));
                                // Each loaded page is freed right after its save, whether the save
                                // succeeded or not, so at most one page image is held at a time.
                                releaseErr = CSDK.CAPI.RecAPI.kRecFreeImg(hImage);
                                AppendToLogFile(string.Format("kRecFreeImg: Page {0} => {1}", pageNumber, releaseErr));
                                if (err != RECERR.REC_OK)
                                {
                                    // A failed save records the file and its name, and the loop
                                    // moves on to the file's next page.
                                    failedFiles.Add(eachFile.FileName);
                                    processFile = eachFile.FileName;
                                }
                            }
                        }
                        //Frees the image file and its resources.
                        releaseErr = CSDK.CAPI.RecAPI.kRecCloseImgFile(hImageFile);
                        AppendToLogFile(string.Format("kRecCloseImgFile.1: {0}, {1}", eachFile.FileName, err));
                        hImageFile = new IntPtr(0);

                        ReportProgressChanged(worker, currentPage, totalPage, "");
                        if (err == RECERR.REC_OK && failedFiles.Count > 0)
                        {
                            break;
                        }
                    }
                }

                // Completion is reported even after a cancel or a failed save, and the method
                // returns 0 in those cases too. Only a failed open or close of the output file
                // returns the nonzero error code.
                ReportProgressChanged(worker, currentPage, totalPage, "", false, true);
                releaseErr = CSDK.CAPI.RecAPI.kRecCloseImgFile(hOutputImageFile);
                AppendToLogFile(string.Format("kRecCloseImgFile.2: File {0} => {1}", strOutputFilePath, releaseErr.ToString()));
                hOutputImageFile = new IntPtr(0);
                // Returns the close result of the output file as an int. REC_OK is 0 here, which
                // lets Ocr_Execute reach its success return.
                return (int)releaseErr;
            }
            // The RECERR of the failed output open is returned as an int. Ocr_Execute returns 0
            // for any nonzero value.
            return (int)err;
        }

        /// <summary>
        /// Sends progress through the worker only when one is given and it reports progress.
        /// BackgroundWorker.ReportProgress throws InvalidOperationException when
        /// WorkerReportsProgress is false. The percentage uses integer division and is 0 when the
        /// total is 0; for example, page 3 of 8 gives 300/8 = 37.
        /// </summary>
        private void ReportProgressChanged(BackgroundWorker worker, int nCurrentPage, int nTotalPage, string strStatus, bool cancelled = false, bool completed = false, bool engineError = false)
        {
            int percentProgress = (nTotalPage == 0) ? 0 : (100 * nCurrentPage) / (nTotalPage);
            if (worker != null && worker.WorkerReportsProgress)
            {
                OcrEventArgs ocrArgs = new OcrEventArgs();
                ocrArgs.CurrentPage = nCurrentPage;
                ocrArgs.CurrentStatus = strStatus;
                ocrArgs.TotalPage = nTotalPage;
                ocrArgs.Cancelled = cancelled;
                ocrArgs.Completed = completed;
                ocrArgs.EngineError = engineError;

                worker.ReportProgress(percentProgress, ocrArgs);
            }
        }

        /// <summary>
        /// Append log message
        /// </summary>
        /// <param name="strToLog">Message string</param>
        /// <param name="sourceFilePath">(Optional) File name</param>
        /// <param name="memberName">(Optional) Method name</param>
        /// <param name="sourceLineNumber">(Optional) Line number</param>
        private void AppendToLogFile(string strToLog,
            [CallerFilePath] string sourceFilePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int sourceLineNumber = 0)
        {
            if (m_EngineLogger != null)
            {
                string fileName = sourceFilePath;

                if (!string.IsNullOrEmpty(fileName))
                {
                    int lastpath = fileName.LastIndexOf("\\");
                    if (lastpath > -1) fileName = fileName.Substring(lastpath + 1);
                    fileName = fileName.Replace(".cs", "");
                }

                string info = string.Format("[{0}, ({1,4:0000}), {2}]: {3}", fileName, sourceLineNumber, memberName, strToLog);
                m_EngineLogger.AppendLog(info);
            }
        }

        #endregion

        #region Private

        /// <summary>
        /// Queued image files.
        /// </summary>
        private List<string> m_oListFiles;
        /// <summary>
        /// Gate for all engine work. It is set only at the end of a successful Initialize and
        /// cleared by UnInitialize.
        /// </summary>
        private bool m_bInitialized;
        /// <summary>
        /// The settings collection handle, or -1 when none exists. Every setting call in this class
        /// goes through it.
        /// </summary>
        private int m_nSid;
        /// <summary>
        /// Written by ApplyCommonSettings from the profile, then forced to true by the PPTX and
        /// XLSX apply methods.
        /// </summary>
        private bool m_bOcrEnabled;
        /// <summary>
        /// The four live profiles. Initialize creates them with defaults, and ConfigureEngine
        /// replaces a profile object when its dialog returns OK. Ocr_Execute reads the one matching
        /// the output type.
        /// </summary>
        private IDocxOcrProfileSettings m_DocxSettings;
        private IPdfOcrProfileSettings m_PdfSettings;
        private IPptxOcrProfileSettings m_PptxSettings;
        private IXlsxOcrProfileSettings m_XlsxSettings;
        private IOcrProfileMgr m_oProfilesMgr;
        /// <summary>
        /// Cached by Initialize and handed to every settings dialog as arrays. They are null before
        /// the first Initialize.
        /// </summary>
        private IList<IOcrLanguage> m_oEngineSupportedLanguages;
        private IList<string> m_oEngineCodePages;
        /// <summary>
        /// Null until Initialize allocates 127 slots. It is shared across runs, so a call that
        /// leaves it untouched reuses the previous flags.
        /// </summary>
        private LANG_ENA[] m_arrLangENAs = null;
        private FILLINGMETHOD m_FillingMethod;
        private int m_nTextDirection;
        /// <summary>
        /// Volatile, so the worker thread running Ocr_Execute sees a cancel set from another thread
        /// at its next checkpoint.
        /// </summary>
        private volatile bool m_bCancelRequested;
        #endregion
    }
}
