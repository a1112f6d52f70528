/*
 * Declares the contracts of the OCR component: an engine that queues files, runs recognition and
 * can be configured or cancelled; a settings profile shared by every output format; a profile
 * manager that adds, removes, lists, loads and saves profiles for each format; and a language
 * description. The PDF, DOCX, XLSX and PPTX profile interfaces each extend IOcrEngineSettings with
 * options for their format, and EngineSettingsExtensions compares them field by field. Most
 * options are typed as plain int or bool, so these declarations put no limit on their ranges.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Galtarix.Vrs.Ocr
{
    /// <summary>
    /// Processing is driven through this interface: files are queued, recognition is run, and a
    /// caller can request cancellation through CancelRequested.
    /// </summary>
    public interface IOcrEngine
    {
        /// <summary>
        /// Takes a file path and returns an int; what that number means is left to the
        /// implementation.
        /// </summary>
        int Ocr_Enqueue(string strFilePath);

        /// <summary>
        /// ReverseCallback maps one string to another and is supplied by the caller.
        /// </summary>
        void ProcessReverse(ReverseCallback callback);

        /// <summary>
        /// A read-write flag, so the code that runs the engine and the code that asks it to stop
        /// can both reach it through this interface.
        /// </summary>
        bool CancelRequested
        {
            get;
            set;
        }

        /// <summary>
        /// Initialize and UnInitialize report their outcome as a bool rather than by throwing
        /// through this contract.
        /// </summary>
        bool Initialize();

        bool UnInitialize();

        /// <summary>
        /// The IWin32Window parent lets a Windows Forms caller pass an owner window, and OcrType
        /// picks the output format being configured.
        /// </summary>
        bool ConfigureEngine(IWin32Window parent, OcrType eOcrType);

        // reset the current settings
        bool Ocr_ResetSettings();

        // do the ocr processing
        int Ocr_Execute(String strOutputFilePath, OcrType ocrType, bool bFireCompletedEvent, BackgroundWorker worker);
    }


    /// <summary>
    /// Every format profile inherits these members, and the shared SettingsEquals overload compares
    /// each of the ones it checks for all four formats.
    /// </summary>
    public interface IOcrEngineSettings /* aka OcrProfile */
    {
        /// <summary>
        /// version of the class fields, use current version when creating a new instance
        /// or cloning to the latest version.
        /// </summary>
        int ClassVersion
        {
            get;
            set;
        }

        // common profile settings
        String Name
        {
            get;
            set;
        }

        /// <summary>
        /// Stored as the ProfileType enum, while many other options below are plain ints.
        /// </summary>
        ProfileType ProfileType
        {
            get;
            set;
        }

        /// <summary>
        /// Held as an int; SettingsEquals compares it by exact value only.
        /// </summary>
        int EnginePerformance            // fast, balanced, accurate
        {
            get;
            set;
        }

        bool OcrEnabled
        {
            get;
            set;
        }

        /// <summary>
        /// SettingsEquals sorts this array in place when it compares profiles, so the order stored
        /// here can change after a comparison.
        /// </summary>
        IOcrLanguage[] Languages
        {
            get;
            set;
        }

        /// <summary>
        /// DocAuthor and the other Doc metadata strings are compared ignoring case.
        /// </summary>
        String DocAuthor
        {
            get;
            set;
        }

        String DocCategory
        {
            get;
            set;
        }

        String DocComments
        {
            get;
            set;
        }

        String DocCompany
        {
            get;
            set;
        }

        String DocKeywords
        {
            get;
            set;
        }

        String DocManager
        {
            get;
            set;
        }

        String DocSubject
        {
            get;
            set;
        }

        String DocTitle
        {
            get;
            set;
        }

        /// <summary>
        /// ImageRotation and the other int options below are compared as raw numbers, with no range
        /// check in these interfaces.
        /// </summary>
        int ImageRotation
        {
            get;
            set;
        }

        int ImageResolutionEnhancement
        {
            get;
            set;
        }

        int Pictures
        {
            get;
            set;
        }

        int RetainColor
        {
            get;
            set;
        }

        int TextDirection
        {
            get;
            set;
        }

        int TextType
        {
            get;
            set;
        }

        /// <summary>
        /// CodePage is a string compared ignoring case, while SystemCodePage is a separate bool.
        /// </summary>
        String CodePage
        {
            get;
            set;
        }

        bool SystemCodePage
        {
            get;
            set;
        }

        bool LineNumberingZones
        {
            get;
            set;
        }

        // copy this object
        object MakeCopy();
    }

    /// <summary>
    /// Profiles are kept per output format, each with its own add, remove and get methods.
    /// </summary>
    public interface IOcrProfileMgr
    {
        // manage profile settings
        int AddDocxOcrProfile(IDocxOcrProfileSettings profile);

        /// <summary>
        /// Removal takes only the profile name; ProfileNameExists adds the ProfileType to say which
        /// format's list to look in.
        /// </summary>
        bool RemoveDocxOcrProfile(String strProfileName);

        int AddPdfOcrProfile(IPdfOcrProfileSettings profile);

        bool RemovePdfOcrProfile(String strProfileName);


        int AddPptxOcrProfile(IPptxOcrProfileSettings profile);

        bool RemovePptxOcrProfile(String strProfileName);

        int AddXlsxOcrProfile(IXlsxOcrProfileSettings profile);

        bool RemoveXlsxOcrProfile(String strProfileName);


        bool ProfileNameExists(String strProfileName, ProfileType profileType);

        // manage the profiles
        bool LoadProfiles();

        /// <summary>
        /// Each getter returns an array of the interface type for one format.
        /// </summary>
        IDocxOcrProfileSettings[] GetDocxProfiles();

        IPdfOcrProfileSettings[] GetPdfProfiles();

        IPptxOcrProfileSettings[] GetPptxProfiles();

        IXlsxOcrProfileSettings[] GetXlsxProfiles();

        bool SaveProfiles();
    }

    /// <summary>
    /// LanguageEquals compares all four of these properties.
    /// </summary>
    public interface IOcrLanguage
    {
        int ClassVersion // version of the class fields, use current version when creating a new instance
        {
            get;
            set;
        }  // or cloning to the latest version.

        int LangID
        {
            get;
            set;
        }

        /// <summary>
        /// ToDelimitedString joins languages by this Name, and the profile comparison ignores its
        /// case.
        /// </summary>
        String Name
        {
            get;
            set;
        }

        String Description
        {
            get;
            set;
        }

        // copy this object
        object MakeCopy();
    }


    /// <summary>
    /// Adds PDF permissions, passwords, compression and security options to the shared settings.
    /// </summary>
    public interface IPdfOcrProfileSettings : IOcrEngineSettings
    {
        bool AllowCopyExtract
        {
            get;
            set;
        }

        bool AllowModify
        {
            get;
            set;
        }

        bool AllowPrint
        {
            get;
            set;
        }

        /// <summary>
        /// Unlike most strings in these profiles, both passwords are compared with case.
        /// </summary>
        String OpenPassword
        {
            get;
            set;
        }

        String PermissionPassword
        {
            get;
            set;
        }

        // pdf options
        int Compatibility
        {
            get;
            set;
        }

        int PictureColor
        {
            get;
            set;
        }

        int ColorImageQuality
        {
            get;
            set;
        }

        /// <summary>
        /// The names in the trailing comment match the members of the Compression enum.
        /// </summary>
        int BlackAndWhiteCompression     // JPEG, JPEG2000, TIF_G4, JBIG2
        {
            get;
            set;
        }

        int ColorAndGrayscaleCompression // JPEG, JPEG2000, TIF_G4, JBIG2
        {
            get;
            set;
        }

        int PageContent
        {
            get;
            set;
        }

        /// <summary>
        /// The names in the trailing comment match the members of the PdfSecurity enum.
        /// </summary>
        int SecurityMode             // PDFSECURITYNONE, PDFSECURITY40BITS, PDFSECURITY128BITS, PDFSECURITYAES, or PDFSECURITYAES256
        {
            get;
            set;
        }
    }

    /// <summary>
    /// Adds the DOCX layout, character and splitting options to the shared settings.
    /// </summary>
    public interface IDocxOcrProfileSettings : IOcrEngineSettings
    {
        bool RemovePictures
        {
            get;
            set;
        }

        bool LineBreaks
        {
            get;
            set;
        }

        bool PageBreaks
        {
            get;
            set;
        }

        int OutputMode
        {
            get;
            set;
        }

        bool Bullets
        {
            get;
            set;
        }

        bool CharColors
        {
            get;
            set;
        }

        bool CharScaling
        {
            get;
            set;
        }

        bool CharSpacing
        {
            get;
            set;
        }

        /// <summary>
        /// The DOCX SettingsEquals overload does not read this property.
        /// </summary>
        bool Crossrefs
        {
            get;
            set;
        }

        bool ColumnBreaks
        {
            get;
            set;
        }

        bool ConsolidatePages
        {
            get;
            set;
        }

        bool DropCaps
        {
            get;
            set;
        }

        bool FieldCodes
        {
            get;
            set;
        }

        int HeadersFooters
        {
            get;
            set;
        }

        bool PageColor
        {
            get;
            set;
        }

        bool RuleLines
        {
            get;
            set;
        }


        /// <summary>
        /// SplitMaxPages and SplitMaxSize are ints compared by exact value.
        /// </summary>
        int SplitMaxPages
        {
            get;
            set;
        }

        int SplitMaxSize
        {
            get;
            set;
        }

        bool Styles
        {
            get;
            set;
        }

        int Tables
        {
            get;
            set;
        }

        bool Tabs
        {
            get;
            set;
        }
    }

    /// <summary>
    /// Adds the worksheet naming and page options to the shared settings.
    /// </summary>
    public interface IXlsxOcrProfileSettings : IOcrEngineSettings
    {
        bool PageColor
        {
            get;
            set;
        }

        /// <summary>
        /// Compared ignoring case, like SheetNamePrefix.
        /// </summary>
        String OverviewSheetName
        {
            get;
            set;
        }

        String SheetNamePrefix
        {
            get;
            set;
        }

        bool Bullets
        {
            get;
            set;
        }

        int HeadersFooters
        {
            get;
            set;
        }

        bool PageBreaks
        {
            get;
            set;
        }

        bool RemovePictures
        {
            get;
            set;
        }

        int SplitMaxPages
        {
            get;
            set;
        }

        int SplitMaxSize
        {
            get;
            set;
        }
    }


    /// <summary>
    /// Adds the PPTX options to the shared settings; the PPTX SettingsEquals overload also compares
    /// the inherited Pictures and LineNumberingZones.
    /// </summary>
    public interface IPptxOcrProfileSettings : IOcrEngineSettings
    {

        bool Bullets
        {
            get;
            set;
        }

        bool CharColors
        {
            get;
            set;
        }

        int HeadersFooters
        {
            get;
            set;
        }

        int OutputMode
        {
            get;
            set;
        }

        bool LineBreaks
        {
            get;
            set;
        }

        bool PageBreaks
        {
            get;
            set;
        }

        bool RemovePictures
        {
            get;
            set;
        }

        int SplitMaxPages
        {
            get;
            set;
        }

        int SplitMaxSize
        {
            get;
            set;
        }

        bool Styles
        {
            get;
            set;
        }

        int Tables
        {
            get;
            set;
        }

        bool Tabs
        {
            get;
            set;
        }
    }


}
