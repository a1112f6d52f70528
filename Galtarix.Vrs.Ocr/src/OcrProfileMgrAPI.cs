using System;
using System.Windows.Forms;

namespace Galtarix.Vrs.Ocr
{
    /// <summary>
    /// The values mirror OcrType one for one: Docx, Pdf, Pptx, Xlsx are 0 to 3 and unknown is -1.
    /// </summary>
    [Flags]
    public enum ProfileType
    {
        Unknown = -1,
        Docx = 0,
        Pdf = 1,
        Pptx = 2,
        Xlsx = 3
    }

    /// <summary>
    /// Same numbering as ProfileType, so a value can be cast between the two enums.
    /// </summary>
    public enum OcrType
    {
        Unknow = -1,
        DOCX = 0,
        PDF = 1,
        PPTX = 2,
        XLSX = 3,
    };

    /// <summary>
    /// The numeric values are stored in IOcrEngineSettings.TextType as int, so existing values must
    /// not be renumbered.
    /// </summary>
    public enum TextType
    {
        TT_Auto = 0, /*!< Automatically detect a text type image */
        TT_HandPrint = 1, /*!< Specify a HandPrint type image */
        TT_CMC7 = 2, /*!< Specify a CMC7 type image */
        TT_E13B = 3, /*!< Specify a E13B type image */
        TT_MachinePrint = 4, /*!< Specify a MachinePrint type image */
        TT_Matrix = 5, /*!< Specify a Matrix type image */
        TT_OCRA = 6, /*!< Specify a OCRA type image */
        TT_OCRB = 7 /*!< Specify a OCRB type image */
    };

    public enum TextDirection
    {
        TD_HorizontalLTR = 0, /*!< Specifies horizontal left to right text image direction */
        TD_HorizontalRTL = 1, /*!< Specifies horizontal right to left text image direction */
        TD_Vertical = 2 /*!< Specifies vertical text image direction */
    }

    /// <summary>
    /// Each member is a position in this list, not a DPI number. For example, DPI150 is stored as
    /// 4.
    /// </summary>
    public enum PictureResolution
    {
        None = 0,
        Original = 1,
        DPI72 = 2,
        DPI100 = 3,
        DPI150 = 4,
        DPI200 = 5,
        DPI300 = 6
    };

    public enum Compression
    {
        JPEG = 0,
        JPEG2000 = 1,
        TIF_G4 = 2,
        JBIG2 = 3,
    }

    public enum CodePage
    {
        /// <summary>
        /// CP_SYSTEM is 0, so an unset value selects the system default code page.
        /// </summary>
        CP_SYSTEM = 0, //!< Use the sythem default code page
        CP_USER = 1   //!< Use the user's specified code page
    }

    // overall performance of the engine, this is in a range of supported values from the engine
    public enum EnginePerformance
    {
        /// <summary>
        /// Numbering starts at 0 and rises in order: BALANCED is 1 and ACCURATE is 2.
        /// IOcrEngineSettings.EnginePerformance holds these as int.
        /// </summary>
        FAST = 0,
        BALANCED,
        ACCURATE
    }


    public enum PdfSecurity
    {
        /// <summary>
        /// These values are stored as int in IPdfOcrProfileSettings.SecurityMode, so their
        /// numbering is persisted with the profile.
        /// </summary>
        PDFSECURITYNONE = 0,            //!< No security. Default.
        PDFSECURITY40BITS = 1,          //!< 40-bits RC-4 encryption
        PDFSECURITY128BITS = 2,         //!< 128-bits RC-4 encryption
        PDFSECURITYAES = 3,             //!< 128-bits AES encryption
        PDFSECURITYAES256 = 4           //!< 256-bits AES encryption, Acrobat 9.0 or higher
    }


    public enum PageContent
    {
        /// <summary>
        /// 0 is the default and is what an unset PageContent int maps to.
        /// </summary>
        ImageOnText = 0, //!< Image over text content. Default.
        TextOnImage = 1  //!< Text over image content.
    }


    /// <summary>
    /// Takes a string and returns the string to be used in its place for reverse processing.
    /// </summary>
    public delegate string ReverseCallback(string s);
}
