// Stand-in for the OCR engine SDK's kernel API (Galtarix.OmniPageCSDK.CAPI.RecAPI), which is native
// and can't be had here: settings, code pages, image files, recognition and error texts. It holds
// no licence. Options that it has no use for are stored and otherwise ignored.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using Galtarix.OmniPageCSDK.ArgTypes;

namespace Galtarix.OmniPageCSDK.CAPI
{
    public static class RecAPI
    {
        /// <summary>IMF_FORMAT of a PDF, the only format written (image-only, FILEOPENMODE 2).</summary>
        private const int IMF_PDF = 41;

        private static string[] sm_arrCodePages = { "Unicode", "UTF-8", "Windows-1250", "Windows-1251", "Windows-1252" };
        private static int sm_nCodePage;

        #region Licence and errors
        /// <summary>This stand-in holds no licence: it refuses every licence file and key.</summary>
        public static RECERR kRecSetLicense(string strLicenseFile, string strKey)
        {
            return EngineState.Fail(RECERR.REC_LICENSE_ERR, "No OCR engine licence is held here: " + strLicenseFile);
        }

        public static RETCODEINFO kRecGetErrorInfo(RECERR err, out string strErrSym)
        {
            strErrSym = err.ToString();
            if (err == RECERR.REC_OK)
            {
                return RETCODEINFO.RET_OK;
            }
            return Enum.IsDefined(typeof(RECERR), err) ? RETCODEINFO.RET_ERROR : RETCODEINFO.RET_UNKNOWN;
        }

        public static RECERR kRecGetLastError(out int nErrExt, out string strErr)
        {
            nErrExt = (int)EngineState.LastError;
            strErr = EngineState.LastErrorText;
            return RECERR.REC_OK;
        }

        public static RECERR kRecGetErrorUIText(RECERR err, int nErrExt, string strErr, out string strErrUI)
        {
            strErrUI = string.Format("{0}: {1}", err, strErr);
            return RECERR.REC_OK;
        }
        #endregion

        #region Settings
        public static int kRecCreateSettingsCollection(int nBaseSid)
        {
            return EngineState.AddSettings();
        }

        public static RECERR kRecDeleteSettingsCollection(int sid)
        {
            return EngineState.RemoveSettings(sid) ? RECERR.REC_OK : EngineState.Fail(RECERR.REC_INVALID_HANDLE_ERR, "No settings collection " + sid);
        }

        public static RECERR kRecSetIntSetting(int sid, string strSetting, int nValue) { return EngineState.Set(sid, strSetting, nValue); }
        public static RECERR kRecSetStringSetting(int sid, string strSetting, string strValue) { return EngineState.Set(sid, strSetting, strValue); }
        public static RECERR kRecSetLanguages(int sid, LANG_ENA[] arrLanguages) { return EngineState.Set(sid, "Languages", arrLanguages.Clone()); }
        public static RECERR kRecSetDefaultFilter(int sid, CHR_FILTER filter) { return EngineState.Set(sid, "DefaultFilter", filter); }
        public static RECERR kRecSetDefaultFillingMethod(int sid, FILLINGMETHOD method) { return EngineState.Set(sid, "DefaultFillingMethod", method); }
        public static RECERR kRecSetDefaultRecognitionModule(int sid, RECOGNITIONMODULE module) { return EngineState.Set(sid, "DefaultRecognitionModule", module); }
        public static RECERR kRecSetRMTradeoff(int sid, RMTRADEOFF tradeoff) { return EngineState.Set(sid, "RMTradeoff", tradeoff); }
        public static RECERR kRecSetDecompMethod(int sid, IMG_DECOMP method) { return EngineState.Set(sid, "DecompMethod", method); }
        public static RECERR kRecSetPageDescription(int sid, PAGEDESCRIPTION description) { return EngineState.Set(sid, "PageDescription", description); }
        public static RECERR kRecSetImgDeskew(int sid, IMG_DESKEW deskew) { return EngineState.Set(sid, "ImgDeskew", deskew); }
        public static RECERR kRecSetImgRotation(int sid, IMG_ROTATE rotation) { return EngineState.Set(sid, "ImgRotation", rotation); }
        public static RECERR kRecSetImgResolEnhancement(int sid, IMG_RESENH enhancement) { return EngineState.Set(sid, "ImgResolEnhancement", enhancement); }
        public static RECERR kRecSetRetainColor(int sid, RETAINCOLOR retainColor) { return EngineState.Set(sid, "RetainColor", retainColor); }
        public static RECERR kRecSetCompressionTradeoff(int sid, COMPRESSION_TRADEOFF tradeoff) { return EngineState.Set(sid, "CompressionTradeoff", tradeoff); }
        public static RECERR kRecSetCompressionLevel(int sid, int nLevel) { return EngineState.Set(sid, "CompressionLevel", nLevel); }

        public static RECERR kRecGetRetainColor(int sid, out RETAINCOLOR retainColor)
        {
            Settings settings = EngineState.GetSettings(sid);
            retainColor = (RETAINCOLOR)(settings == null ? 0 : settings.Int("RetainColor"));
            return settings == null ? EngineState.Fail(RECERR.REC_INVALID_HANDLE_ERR, "No settings collection " + sid) : RECERR.REC_OK;
        }
        #endregion

        #region Code pages
        public static RECERR kRecSetCodePage(int sid, string strCodePage)
        {
            string strKnown = sm_arrCodePages.FirstOrDefault(cp => string.Equals(cp, strCodePage, StringComparison.OrdinalIgnoreCase));
            return strKnown == null ? EngineState.Fail(RECERR.REC_PARAMETER_ERR, "Unknown code page " + strCodePage) : EngineState.Set(sid, "CodePage", strKnown);
        }

        public static RECERR kRecGetCodePage(int sid, out string strCodePage)
        {
            Settings settings = EngineState.GetSettings(sid);
            strCodePage = settings == null ? null : settings.Text("CodePage");
            return settings == null ? EngineState.Fail(RECERR.REC_INVALID_HANDLE_ERR, "No settings collection " + sid) : RECERR.REC_OK;
        }

        public static RECERR kRecGetFirstCodePage(out string strCodePage)
        {
            sm_nCodePage = 0;
            return kRecGetNextCodePage(out strCodePage);
        }

        public static RECERR kRecGetNextCodePage(out string strCodePage)
        {
            strCodePage = sm_nCodePage < sm_arrCodePages.Length ? sm_arrCodePages[sm_nCodePage++] : null;
            return strCodePage == null ? EngineState.Fail(RECERR.REC_NO_MORE_ITEMS, "No more code pages") : RECERR.REC_OK;
        }
        #endregion

        #region Image files and pages
        /// <summary>
        /// Opens an image file to read its pages (mode 0: TIFF, PNG, JPEG, BMP or GIF), or creates an
        /// image-only PDF (mode 2, format 41) that kRecSaveImg adds pages to.
        /// </summary>
        public static RECERR kRecOpenImgFile(string strFile, out IntPtr hFile, FILEOPENMODE mode, IMF_FORMAT format)
        {
            hFile = IntPtr.Zero;
            if ((int)mode == 2 && (int)format == IMF_PDF)
            {
                hFile = EngineState.Add(new ImageFile { PdfOutput = new PdfOutput(strFile) });
                return RECERR.REC_OK;
            }
            if ((int)mode != 0)
            {
                return EngineState.Fail(RECERR.REC_PARAMETER_ERR, string.Format("Open mode {0} with format {1} is not supported", mode, format));
            }
            if (!File.Exists(strFile))
            {
                return EngineState.Fail(RECERR.REC_FILE_ERR, "File not found: " + strFile);
            }
            try
            {
                Image image = Image.FromFile(strFile);
                int nPages = image.FrameDimensionsList.Contains(FrameDimension.Page.Guid) ? image.GetFrameCount(FrameDimension.Page) : 1;
                hFile = EngineState.Add(new ImageFile { Image = image, PageCount = nPages });
                return RECERR.REC_OK;
            }
            catch (Exception ex)
            {
                return EngineState.Fail(RECERR.REC_FILE_ERR, string.Format("Not a readable image: {0}: {1}", strFile, ex.Message));
            }
        }

        public static RECERR kRecGetImgFilePageCount(IntPtr hFile, out int nPageCount)
        {
            ImageFile file = EngineState.Get<ImageFile>(hFile);
            nPageCount = file == null ? 0 : file.PageCount;
            return file == null ? EngineState.Fail(RECERR.REC_INVALID_HANDLE_ERR, "No image file " + hFile) : RECERR.REC_OK;
        }

        /// <summary>
        /// Loads a page of an open image file: page nPage, or with IMGF_NEXTPAGE the one after the
        /// page loaded last. RetainColor 0 in sid turns it to grayscale.
        /// </summary>
        public static RECERR kRecLoadImg(int sid, IntPtr hFile, out IntPtr hPage, int nPage)
        {
            hPage = IntPtr.Zero;
            ImageFile file = EngineState.Get<ImageFile>(hFile);
            Settings settings = EngineState.GetSettings(sid);
            if (file == null || file.Image == null || settings == null)
            {
                return EngineState.Fail(RECERR.REC_INVALID_HANDLE_ERR, "No image file " + hFile + " or settings collection " + sid);
            }
            int nIndex = nPage == RecAPIConstants.IMGF_NEXTPAGE ? file.NextPage : nPage;
            if (nIndex < 0 || nIndex >= file.PageCount)
            {
                return EngineState.Fail(RECERR.REC_NO_MORE_ITEMS, string.Format("No page {0} of {1}", nIndex + 1, file.PageCount));
            }
            if (file.PageCount > 1)
            {
                file.Image.SelectActiveFrame(FrameDimension.Page, nIndex);
            }
            file.NextPage = nIndex + 1;

            Bitmap bitmap = new Bitmap(file.Image.Width, file.Image.Height, PixelFormat.Format24bppRgb);
            // An image that gives no resolution is taken as 96 dpi, as System.Drawing makes new ones.
            bitmap.SetResolution(file.Image.HorizontalResolution > 0 ? file.Image.HorizontalResolution : 96, file.Image.VerticalResolution > 0 ? file.Image.VerticalResolution : 96);
            using (Graphics graphics = Graphics.FromImage(bitmap))
            using (ImageAttributes attributes = new ImageAttributes())
            {
                if (settings.Int("RetainColor") == 0)
                {
                    attributes.SetColorMatrix(new ColorMatrix(new float[][]
                    {
                        new float[] { 0.299f, 0.299f, 0.299f, 0, 0 },
                        new float[] { 0.587f, 0.587f, 0.587f, 0, 0 },
                        new float[] { 0.114f, 0.114f, 0.114f, 0, 0 },
                        new float[] { 0, 0, 0, 1, 0 },
                        new float[] { 0, 0, 0, 0, 1 }
                    }));
                }
                graphics.Clear(Color.White);
                graphics.DrawImage(file.Image, new Rectangle(0, 0, bitmap.Width, bitmap.Height), 0, 0, bitmap.Width, bitmap.Height, GraphicsUnit.Pixel, attributes);
            }
            hPage = EngineState.Add(new RecPage { Image = bitmap });
            return RECERR.REC_OK;
        }

        /// <summary>
        /// Recognizes a loaded page in the languages of sid, unless its filling method is FM_NO_OCR.
        /// </summary>
        public static RECERR kRecRecognize(int sid, IntPtr hPage)
        {
            RecPage page = EngineState.Get<RecPage>(hPage);
            Settings settings = EngineState.GetSettings(sid);
            if (page == null || settings == null)
            {
                return EngineState.Fail(RECERR.REC_INVALID_HANDLE_ERR, "No page " + hPage + " or settings collection " + sid);
            }
            if ((FILLINGMETHOD)settings.Int("DefaultFillingMethod") == FILLINGMETHOD.FM_NO_OCR)
            {
                return RECERR.REC_OK;
            }
            try
            {
                object languages;
                settings.TryGetValue("Languages", out languages);
                page.Lines = Recognizer.Recognize(page.Image, Recognizer.Languages(languages as LANG_ENA[]));
                return RECERR.REC_OK;
            }
            catch (Exception ex)
            {
                return EngineState.Fail(RECERR.REC_OCR_ERR, "Recognition failed: " + ex.Message);
            }
        }

        /// <summary>Adds a loaded page to an image-only PDF opened with kRecOpenImgFile.</summary>
        public static RECERR kRecSaveImg(int sid, IntPtr hFile, IMF_FORMAT format, IntPtr hPage, IMAGEINDEX index, bool bAppend)
        {
            ImageFile file = EngineState.Get<ImageFile>(hFile);
            RecPage page = EngineState.Get<RecPage>(hPage);
            if (file == null || file.PdfOutput == null || page == null || EngineState.GetSettings(sid) == null)
            {
                return EngineState.Fail(RECERR.REC_INVALID_HANDLE_ERR, "No PDF file " + hFile + ", page " + hPage + " or settings collection " + sid);
            }
            file.PdfOutput.Sid = sid;
            file.PdfOutput.AddPage(page, true, false);
            return RECERR.REC_OK;
        }

        public static RECERR kRecFreeImg(IntPtr hPage)
        {
            RecPage page = EngineState.Get<RecPage>(hPage);
            if (page != null)
            {
                page.Image.Dispose();
                EngineState.Remove(hPage);
            }
            return RECERR.REC_OK;
        }

        /// <summary>
        /// Closes an image file. A PDF opened for writing is written now, with the Kernel.IMF.PDF
        /// document information and security of the collection its pages were saved with.
        /// </summary>
        public static RECERR kRecCloseImgFile(IntPtr hFile)
        {
            ImageFile file = EngineState.Get<ImageFile>(hFile);
            if (file == null)
            {
                return RECERR.REC_OK;
            }
            EngineState.Remove(hFile);
            if (file.Image != null)
            {
                file.Image.Dispose();
                return RECERR.REC_OK;
            }
            return file.PdfOutput.Save(EngineState.GetSettings(file.PdfOutput.Sid) ?? new Settings(), "Kernel.IMF.PDF.", "Kernel.IMF.PDF.PDFSecurity");
        }
        #endregion
    }
}
