// Stand-in for the OCR engine SDK's document API (Galtarix.OmniPageCSDK.CAPI.RecAPIPlus), which is
// native and can't be had here: documents of recognized pages, converted to DOCX, XLSX and PPTX
// (DocumentFormat.OpenXml) or to a searchable PDF (PDFsharp).
using System;
using System.Collections.Generic;
using Galtarix.OmniPageCSDK.ArgTypes;

namespace Galtarix.OmniPageCSDK.CAPI
{
    public static class RecAPIPlus
    {
        private static string[] sm_arrOutputFormats =
        {
            "Converters.Text.DOCX", "Converters.Text.XLSX", "Converters.Text.PPTX", "Converters.Text.PDF", "Converters.Text.PDFImageOnText"
        };

        public static RECERR RecInitPlus(string strCompanyName, string strProductName)
        {
            return RECERR.REC_OK;
        }

        /// <summary>Drops every open handle, settings collection and recognizer.</summary>
        public static RECERR RecQuitPlus()
        {
            EngineState.Clear();
            return RECERR.REC_OK;
        }

        /// <summary>Chooses what RecConvert2Doc writes; its name is the root of the converter's settings.</summary>
        public static RECERR RecSetOutputFormat(int sid, string strFormat)
        {
            return Array.IndexOf(sm_arrOutputFormats, strFormat) < 0
                ? EngineState.Fail(RECERR.REC_PARAMETER_ERR, "Unknown output format " + strFormat)
                : EngineState.Set(sid, "OutputFormat", strFormat);
        }

        public static RECERR RecSetOutputLevel(int sid, OUTPUTLEVEL level)
        {
            return EngineState.Set(sid, "OutputLevel", level);
        }

        public static RECERR RecCreateDoc(int sid, string strFileName, out IntPtr hDoc, DOCOPENMODE mode)
        {
            hDoc = EngineState.Add(new List<RecPage>());
            return RECERR.REC_OK;
        }

        /// <summary>Inserts a loaded page at nPos, or appends it with -1.</summary>
        public static RECERR RecInsertPage(int sid, IntPtr hDoc, IntPtr hPage, int nPos)
        {
            List<RecPage> document = EngineState.Get<List<RecPage>>(hDoc);
            RecPage page = EngineState.Get<RecPage>(hPage);
            if (document == null || page == null)
            {
                return EngineState.Fail(RECERR.REC_INVALID_HANDLE_ERR, "No document " + hDoc + " or page " + hPage);
            }
            document.Insert(nPos < 0 || nPos > document.Count ? document.Count : nPos, page);
            return RECERR.REC_OK;
        }

        /// <summary>Writes the document's pages to strOutputFile in the output format of sid.</summary>
        public static RECERR RecConvert2Doc(int sid, IntPtr hDoc, string strOutputFile)
        {
            List<RecPage> document = EngineState.Get<List<RecPage>>(hDoc);
            Settings settings = EngineState.GetSettings(sid);
            if (document == null || settings == null)
            {
                return EngineState.Fail(RECERR.REC_INVALID_HANDLE_ERR, "No document " + hDoc + " or settings collection " + sid);
            }
            string strFormat = settings.Text("OutputFormat");
            try
            {
                switch (strFormat)
                {
                    case "Converters.Text.DOCX":
                        OfficeOutput.WriteDocx(strOutputFile, document, settings, strFormat);
                        return RECERR.REC_OK;
                    case "Converters.Text.XLSX":
                        OfficeOutput.WriteXlsx(strOutputFile, document, settings, strFormat);
                        return RECERR.REC_OK;
                    case "Converters.Text.PPTX":
                        OfficeOutput.WritePptx(strOutputFile, document, settings, strFormat);
                        return RECERR.REC_OK;
                    case null:
                        return EngineState.Fail(RECERR.REC_PARAMETER_ERR, "No output format is set");
                }
            }
            catch (Exception ex)
            {
                return EngineState.Fail(RECERR.REC_WRITE_ERR, "Writing " + strOutputFile + " failed: " + ex.Message);
            }

            // "Converters.Text.PDF" puts the text over the page image, "...PDFImageOnText" under it;
            // Pictures 0 leaves the image out.
            PdfOutput pdf = new PdfOutput(strOutputFile);
            foreach (RecPage page in document)
            {
                pdf.AddPage(page, settings.Int(strFormat + ".Pictures", 1) != 0, strFormat.EndsWith("ImageOnText"));
            }
            return pdf.Save(settings, strFormat + ".Doc", strFormat + ".PDFSecurity");
        }

        /// <summary>Closes a document and frees its pages.</summary>
        public static RECERR RecCloseDoc(int sid, IntPtr hDoc)
        {
            List<RecPage> document = EngineState.Get<List<RecPage>>(hDoc);
            if (document == null)
            {
                return EngineState.Fail(RECERR.REC_INVALID_HANDLE_ERR, "No document " + hDoc);
            }
            foreach (RecPage page in document)
            {
                page.Image.Dispose();
            }
            EngineState.Remove(hDoc);
            return RECERR.REC_OK;
        }
    }
}
