// Placeholder until issue 12 builds the settings dialogs of src/Vrs/OmniPageOcr, which need the
// DevExpress stand-in: the four dialogs OmniPageOcrEngine.ConfigureEngine opens, as far as it calls
// them. Showing one throws. Delete this file when the dialogs join the build.
using System;
using System.Windows.Forms;
using Galtarix.Vrs.Ocr;

namespace Galtarix.Vrs.OmniPageOcr
{
    public class PendingSettingsDlg<TSettings> : IDisposable
    {
        public IOcrLanguage[] EngineLanguages { get; set; }
        public string[] EngineCodePages { get; set; }
        public TSettings Settings { get; set; }

        public DialogResult ShowDialog(IWin32Window owner)
        {
            throw new NotSupportedException("The OCR settings dialogs are not built yet.");
        }

        public void Dispose()
        {
        }
    }

    public class DocxSettingsDlg : PendingSettingsDlg<IDocxOcrProfileSettings> { }
    public class PdfSettingsDlg : PendingSettingsDlg<IPdfOcrProfileSettings> { }
    public class PptxSettingsDlg : PendingSettingsDlg<IPptxOcrProfileSettings> { }
    public class XlsxSettingsDlg : PendingSettingsDlg<IXlsxOcrProfileSettings> { }
}
