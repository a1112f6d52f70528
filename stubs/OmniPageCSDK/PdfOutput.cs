// Stand-in for the OCR engine SDK's PDF output: writes image-only and searchable PDFs with PDFsharp.
using System.Drawing.Imaging;
using System.IO;
using Galtarix.OmniPageCSDK.ArgTypes;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Security;
using PdfSharp.Snippets.Font;

namespace Galtarix.OmniPageCSDK
{
    /// <summary>
    /// A PDF being written: one page per page image, with the recognized words as a text layer.
    /// </summary>
    internal class PdfOutput
    {
        private string m_strPath;
        private PdfDocument m_oDocument = new PdfDocument();

        /// <summary>The settings collection the pages were saved with.</summary>
        public int Sid = -1;

        static PdfOutput()
        {
            // There are no system fonts for PDFsharp here; it takes the fonts its package ships.
            if (GlobalFontSettings.FontResolver == null)
            {
                GlobalFontSettings.FontResolver = new FailsafeFontResolver();
            }
        }

        public PdfOutput(string strPath)
        {
            m_strPath = strPath;
        }

        /// <summary>
        /// Adds a page the size of its image. The words go under the image (bTextUnderImage), where
        /// the image hides them, or over it in a transparent colour. Either way they can be searched.
        /// </summary>
        public void AddPage(RecPage page, bool bImage, bool bTextUnderImage)
        {
            double dScaleX = 72.0 / page.Image.HorizontalResolution;
            double dScaleY = 72.0 / page.Image.VerticalResolution;
            PdfPage pdfPage = m_oDocument.AddPage();
            pdfPage.Width = XUnit.FromPoint(page.Image.Width * dScaleX);
            pdfPage.Height = XUnit.FromPoint(page.Image.Height * dScaleY);
            using (XGraphics graphics = XGraphics.FromPdfPage(pdfPage))
            {
                XBrush brush = bTextUnderImage ? XBrushes.Black : new XSolidBrush(XColor.FromArgb(0, 0, 0, 0));
                if (!bTextUnderImage && bImage)
                {
                    DrawImage(graphics, page, pdfPage);
                }
                foreach (RecLine line in page.Lines)
                {
                    foreach (RecWord word in line)
                    {
                        XFont font = new XFont("Arial", word.Box.Height * dScaleY);
                        XSize size = graphics.MeasureString(word.Text, font);
                        XGraphicsState state = graphics.Save();
                        graphics.TranslateTransform(word.Box.X * dScaleX, word.Box.Bottom * dScaleY);
                        graphics.ScaleTransform(word.Box.Width * dScaleX / size.Width, 1);
                        graphics.DrawString(word.Text, font, brush, 0, 0, XStringFormats.BaseLineLeft);
                        graphics.Restore(state);
                    }
                }
                if (bTextUnderImage && bImage)
                {
                    DrawImage(graphics, page, pdfPage);
                }
            }
        }

        /// <summary>
        /// Writes the file with the document information under strInfoPrefix (Author, Creator,
        /// Keywords, Subject, Title) and the security under strSecurityRoot: Type 1 RC4 40 bits,
        /// 2 RC4 128 bits, 3 AES 128 bits, 4 AES 256 bits, with the passwords and Enable* rights.
        /// </summary>
        public RECERR Save(Settings settings, string strInfoPrefix, string strSecurityRoot)
        {
            PdfDocumentInformation info = m_oDocument.Info;
            info.Author = settings.Text(strInfoPrefix + "Author") ?? string.Empty;
            info.Creator = settings.Text(strInfoPrefix + "Creator") ?? string.Empty;
            info.Keywords = settings.Text(strInfoPrefix + "Keywords") ?? string.Empty;
            info.Subject = settings.Text(strInfoPrefix + "Subject") ?? string.Empty;
            info.Title = settings.Text(strInfoPrefix + "Title") ?? string.Empty;

            int nSecurityType = settings.Int(strSecurityRoot + ".Type");
            if (nSecurityType >= 1 && nSecurityType <= 4)
            {
                PdfSecuritySettings security = m_oDocument.SecuritySettings;
                security.UserPassword = settings.Text(strSecurityRoot + ".UserPassword");
                security.OwnerPassword = settings.Text(strSecurityRoot + ".OwnerPassword");
                security.PermitAnnotations = settings.Int(strSecurityRoot + ".EnableAdd", 1) != 0;
                security.PermitAssembleDocument = settings.Int(strSecurityRoot + ".EnableAssemble", 1) != 0;
                security.PermitExtractContent = settings.Int(strSecurityRoot + ".EnableCopy", 1) != 0;
                security.PermitFormsFill = settings.Int(strSecurityRoot + ".EnableForms", 1) != 0;
                security.PermitModifyDocument = settings.Int(strSecurityRoot + ".EnableModify", 1) != 0;
                security.PermitPrint = settings.Int(strSecurityRoot + ".EnablePrint", 1) != 0;
                security.PermitFullQualityPrint = settings.Int(strSecurityRoot + ".EnablePrintQ", 1) != 0;
                PdfStandardSecurityHandler handler = m_oDocument.SecurityHandler;
                switch (nSecurityType)
                {
                    case 1: handler.SetEncryptionToV2(40); break;
                    case 2: handler.SetEncryptionToV2With128Bits(); break;
                    case 3: handler.SetEncryptionToV4UsingAES(); break;
                    default: handler.SetEncryptionToV5(); break;
                }
            }

            try
            {
                m_oDocument.Save(m_strPath);
                return RECERR.REC_OK;
            }
            catch (System.Exception ex)
            {
                return EngineState.Fail(RECERR.REC_WRITE_ERR, "Writing " + m_strPath + " failed: " + ex.Message);
            }
        }

        private static void DrawImage(XGraphics graphics, RecPage page, PdfPage pdfPage)
        {
            using (MemoryStream png = new MemoryStream())
            {
                page.Image.Save(png, ImageFormat.Png);
                png.Position = 0;
                using (XImage image = XImage.FromStream(png))
                {
                    graphics.DrawImage(image, 0, 0, pdfPage.Width.Point, pdfPage.Height.Point);
                }
            }
        }
    }
}
