/*
 * Help topic identifiers for the OCR screens and dialogs, each computed as a shared base of 25600
 * plus a per-topic offset.
 */
namespace Galtarix.Vrs.OmniPageOcr
{
    enum HelpID
    {
        c_welcome = 25600 + 7,
        /// <summary>
        /// Offsets jump to 600 here, so this evaluates to 26200.
        /// </summary>
        c_select_doc_type = 25600 + 600,
        c_options = 25600 + 601,
        c_save_scanned_doc = 25600 + 602,
        c_pdf_settings = 25600 + 610,
        c_docx_settings = 25600 + 611,
        c_xlsx_settings = 25600 + 612,
        c_pptx_settings = 25600 + 613,
        c_recognition_lang = 25600 + 614,
        c_advanced_ocr_dialog = 25600 + 615,
        c_save_ocr_profile = 25600 + 616,
    }
}
