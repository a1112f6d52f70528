// Stand-in for the OCR engine SDK's internal state: handles, settings collections, image files,
// pages and recognition. Recognition is Tesseract's, over Debian's libtesseract5 and liblept5.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Galtarix.OmniPageCSDK.ArgTypes;
using Tesseract;

namespace Galtarix.OmniPageCSDK
{
    /// <summary>
    /// Handles of open image files, pages and documents, settings collections by ID, and the last
    /// error that a call recorded.
    /// </summary>
    internal static class EngineState
    {
        private static Dictionary<IntPtr, object> sm_oObjects = new Dictionary<IntPtr, object>();
        private static Dictionary<int, Settings> sm_oSettings = new Dictionary<int, Settings>();
        private static long sm_nLastHandle;
        private static int sm_nLastSid;

        public static RECERR LastError { get; private set; }
        public static string LastErrorText { get; private set; } = string.Empty;

        public static IntPtr Add(object obj)
        {
            IntPtr handle = new IntPtr(++sm_nLastHandle);
            sm_oObjects[handle] = obj;
            return handle;
        }

        public static T Get<T>(IntPtr handle) where T : class
        {
            object obj;
            sm_oObjects.TryGetValue(handle, out obj);
            return obj as T;
        }

        public static void Remove(IntPtr handle)
        {
            sm_oObjects.Remove(handle);
        }

        public static int AddSettings()
        {
            sm_oSettings[++sm_nLastSid] = new Settings();
            return sm_nLastSid;
        }

        public static bool RemoveSettings(int sid)
        {
            return sm_oSettings.Remove(sid);
        }

        public static Settings GetSettings(int sid)
        {
            Settings settings;
            sm_oSettings.TryGetValue(sid, out settings);
            return settings;
        }

        /// <summary>Stores a setting of collection sid under its name.</summary>
        public static RECERR Set(int sid, string strName, object value)
        {
            Settings settings = GetSettings(sid);
            if (settings == null)
            {
                return Fail(RECERR.REC_INVALID_HANDLE_ERR, "No settings collection " + sid);
            }
            settings[strName] = value;
            return RECERR.REC_OK;
        }

        /// <summary>Records an error for kRecGetLastError and returns it.</summary>
        public static RECERR Fail(RECERR err, string strText)
        {
            LastError = err;
            LastErrorText = strText;
            return err;
        }

        /// <summary>Drops every handle, collection and recognizer (RecQuitPlus).</summary>
        public static void Clear()
        {
            sm_oObjects.Clear();
            sm_oSettings.Clear();
            Recognizer.Release();
        }
    }

    /// <summary>
    /// One settings collection: values by name, names without case, so "Kernel.Imf.PDF.X" and
    /// "Kernel.IMF.PDF.X" are one setting.
    /// </summary>
    internal class Settings : Dictionary<string, object>
    {
        public Settings() : base(StringComparer.OrdinalIgnoreCase)
        {
            this["CodePage"] = "Unicode";
            this["DefaultFillingMethod"] = FILLINGMETHOD.FM_OMNIFONT;
            this["RetainColor"] = (RETAINCOLOR)1;
        }

        public int Int(string strName, int nDefault = 0)
        {
            object value;
            return TryGetValue(strName, out value) ? Convert.ToInt32(value) : nDefault;
        }

        public string Text(string strName)
        {
            object value;
            return TryGetValue(strName, out value) ? value as string : null;
        }
    }

    /// <summary>An image file opened for reading, or an image-only PDF opened for writing.</summary>
    internal class ImageFile
    {
        public Image Image;
        public int PageCount;
        public int NextPage;
        public PdfOutput PdfOutput;
    }

    /// <summary>A recognized word and its box in image pixels.</summary>
    internal class RecWord
    {
        public string Text;
        public Rectangle Box;
    }

    /// <summary>A recognized text line.</summary>
    internal class RecLine : List<RecWord>
    {
        public override string ToString()
        {
            return string.Join(" ", this.Select(word => word.Text));
        }
    }

    /// <summary>A loaded page: its image and, once recognized, its text lines.</summary>
    internal class RecPage
    {
        public Bitmap Image;
        public List<RecLine> Lines = new List<RecLine>();
    }

    /// <summary>Recognizes pages with Tesseract, one recognizer per language set.</summary>
    internal static class Recognizer
    {
        private static Dictionary<string, TesseractEngine> sm_oEngines = new Dictionary<string, TesseractEngine>();

        /// <summary>Tesseract's language for each engine LangID that Debian has data for.</summary>
        private static Dictionary<int, string> sm_oLanguages = new Dictionary<int, string>
        {
            { (int)LANG_ID.LANG_ENG, "eng" }, { (int)LANG_ID.LANG_GER, "deu" }, { (int)LANG_ID.LANG_FRE, "fra" },
            { (int)LANG_ID.LANG_DUT, "nld" }, { (int)LANG_ID.LANG_NOR, "nor" }, { (int)LANG_ID.LANG_SWE, "swe" },
            { (int)LANG_ID.LANG_FIN, "fin" }, { (int)LANG_ID.LANG_DAN, "dan" }, { (int)LANG_ID.LANG_ICE, "isl" },
            { (int)LANG_ID.LANG_POR, "por" }, { (int)LANG_ID.LANG_SPA, "spa" }, { (int)LANG_ID.LANG_CAT, "cat" },
            { (int)LANG_ID.LANG_GAL, "glg" }, { (int)LANG_ID.LANG_ITA, "ita" }, { (int)LANG_ID.LANG_MAL, "mlt" },
            { (int)LANG_ID.LANG_GRE, "ell" }, { (int)LANG_ID.LANG_POL, "pol" }, { (int)LANG_ID.LANG_CZH, "ces" },
            { (int)LANG_ID.LANG_SLK, "slk" }, { (int)LANG_ID.LANG_HUN, "hun" }, { (int)LANG_ID.LANG_SLN, "slv" },
            { (int)LANG_ID.LANG_CRO, "hrv" }, { (int)LANG_ID.LANG_ROM, "ron" }, { (int)LANG_ID.LANG_ALB, "sqi" },
            { (int)LANG_ID.LANG_TUR, "tur" }, { (int)LANG_ID.LANG_EST, "est" }, { (int)LANG_ID.LANG_LAT, "lav" },
            { (int)LANG_ID.LANG_LIT, "lit" }, { (int)LANG_ID.LANG_ESP, "epo" }, { (int)LANG_ID.LANG_SRL, "srp_latn" },
            { (int)LANG_ID.LANG_SRB, "srp" }, { (int)LANG_ID.LANG_MAC, "mkd" }, { (int)LANG_ID.LANG_MOL, "ron" },
            { (int)LANG_ID.LANG_BUL, "bul" }, { (int)LANG_ID.LANG_BEL, "bel" }, { (int)LANG_ID.LANG_UKR, "ukr" },
            { (int)LANG_ID.LANG_RUS, "rus" }, { (int)LANG_ID.LANG_AFR, "afr" }, { (int)LANG_ID.LANG_BAS, "eus" },
            { (int)LANG_ID.LANG_BRE, "bre" }, { (int)LANG_ID.LANG_BRA, "por" }, { (int)LANG_ID.LANG_COR, "cos" },
            { (int)LANG_ID.LANG_FAR, "fao" }, { (int)LANG_ID.LANG_FRI, "fry" }, { (int)LANG_ID.LANG_GLI, "gle" },
            { (int)LANG_ID.LANG_GLS, "gla" }, { (int)LANG_ID.LANG_IND, "ind" }, { (int)LANG_ID.LANG_KUR, "kmr" },
            { (int)LANG_ID.LANG_LTN, "lat" }, { (int)LANG_ID.LANG_LUX, "ltz" }, { (int)LANG_ID.LANG_MLY, "msa" },
            { (int)LANG_ID.LANG_MAO, "mri" }, { (int)LANG_ID.LANG_OCC, "oci" }, { (int)LANG_ID.LANG_QUE, "que" },
            { (int)LANG_ID.LANG_SUN, "sun" }, { (int)LANG_ID.LANG_SWA, "swa" }, { (int)LANG_ID.LANG_TAG, "fil" },
            { (int)LANG_ID.LANG_TON, "ton" }, { (int)LANG_ID.LANG_WEL, "cym" }, { (int)LANG_ID.LANG_JPN, "jpn" },
            { (int)LANG_ID.LANG_CHS, "chi_sim" }, { (int)LANG_ID.LANG_CHT, "chi_tra" }, { (int)LANG_ID.LANG_KRN, "kor" },
            { (int)LANG_ID.LANG_THA, "tha" }, { 124, "ara" }, { 125, "heb" }, { 126, "vie" }
        };

        static Recognizer()
        {
            // Tesseract's OpenMP threads spin against each other on a busy machine, where one
            // thread is many times faster. This has to be set before Tesseract is loaded.
            if (Environment.GetEnvironmentVariable("OMP_THREAD_LIMIT") == null)
            {
                Environment.SetEnvironmentVariable("OMP_THREAD_LIMIT", "1");
            }
        }

        /// <summary>Debian's tessdata folder, or TESSDATA_PREFIX where set.</summary>
        private static string TessDataPath
        {
            get { return Environment.GetEnvironmentVariable("TESSDATA_PREFIX") ?? "/usr/share/tesseract-ocr/5/tessdata"; }
        }

        /// <summary>
        /// Tesseract's language string for the enabled languages whose data is installed, such as
        /// "eng+deu"; English when none is.
        /// </summary>
        public static string Languages(LANG_ENA[] arrLanguages)
        {
            IEnumerable<string> codes = Enumerable.Range(0, arrLanguages == null ? 0 : arrLanguages.Length)
                .Where(id => arrLanguages[id] == LANG_ENA.LR_YES && sm_oLanguages.ContainsKey(id))
                .Select(id => sm_oLanguages[id])
                .Where(code => File.Exists(Path.Combine(TessDataPath, code + ".traineddata")))
                .Distinct();
            return codes.Any() ? string.Join("+", codes) : "eng";
        }

        /// <summary>Reads the words of a page, line by line, with their boxes.</summary>
        public static List<RecLine> Recognize(Bitmap image, string strLanguages)
        {
            TesseractEngine engine;
            if (!sm_oEngines.TryGetValue(strLanguages, out engine))
            {
                engine = new TesseractEngine(TessDataPath, strLanguages, EngineMode.Default);
                sm_oEngines[strLanguages] = engine;
            }

            List<RecLine> lines = new List<RecLine>();
            using (MemoryStream png = new MemoryStream())
            {
                image.Save(png, System.Drawing.Imaging.ImageFormat.Png);
                using (Pix pix = Pix.LoadFromMemory(png.ToArray()))
                {
                    pix.XRes = (int)image.HorizontalResolution;
                    pix.YRes = (int)image.VerticalResolution;
                    using (Page page = engine.Process(pix))
                    using (ResultIterator it = page.GetIterator())
                    {
                        it.Begin();
                        do
                        {
                            string strWord = it.GetText(PageIteratorLevel.Word);
                            Rect box;
                            if (string.IsNullOrWhiteSpace(strWord) || !it.TryGetBoundingBox(PageIteratorLevel.Word, out box))
                            {
                                continue;
                            }
                            if (lines.Count == 0 || it.IsAtBeginningOf(PageIteratorLevel.TextLine))
                            {
                                lines.Add(new RecLine());
                            }
                            lines[lines.Count - 1].Add(new RecWord { Text = strWord.Trim(), Box = new Rectangle(box.X1, box.Y1, box.Width, box.Height) });
                        } while (it.Next(PageIteratorLevel.Word));
                    }
                }
            }
            return lines;
        }

        public static void Release()
        {
            foreach (TesseractEngine engine in sm_oEngines.Values)
            {
                engine.Dispose();
            }
            sm_oEngines.Clear();
        }
    }
}
