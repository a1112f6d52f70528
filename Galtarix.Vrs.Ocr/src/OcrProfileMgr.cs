/*
 * Converts OCR profile settings for four output formats (Docx, Pdf, Pptx, Xlsx) into serializable
 * profile records and back, and hands storage work to a ProfilesStorageMgr. Each Add method copies
 * the settings properties onto a new serialization object, converts the language list through
 * OcrProfileHelper and sets the serialization ProfileType for that format. It then passes the
 * record to the storage manager's Add. Each Get method reads the storage manager's collection for
 * one format and builds fresh settings objects from it. Removal, name lookup, loading and saving
 * are passed straight through, with load and save turning any exception into a false result.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Galtarix.Vrs.OcrProfile.Serialization;
using Serialization = Galtarix.Vrs.OcrProfile.Serialization;

namespace Galtarix.Vrs.Ocr
{
  /// <summary>
  /// Sits between the settings interfaces used by callers and the serialization types held by the
  /// storage manager; every public method either maps between the two models or delegates to
  /// m_oStorageMgr.
  /// </summary>
  public class OcrProfileMgr : IOcrProfileMgr
  {
    /// <summary>
    /// Single storage manager created in the constructor and used by every Add, Remove, Get, Load,
    /// Save and name-lookup call, so all of them act on the same in-memory profile set.
    /// </summary>
    private ProfilesStorageMgr m_oStorageMgr;
    /// <summary>
    /// Converts language lists in both directions: settings to serializable in the Add methods,
    /// serializable to settings in the Get methods.
    /// </summary>
    private OcrProfileHelper m_oOcrProfileHelper;

    /// <summary>
    /// Only creates the two collaborators and does not load anything, so the Get methods return
    /// whatever the storage manager holds until LoadProfiles or an Add call changes it.
    /// </summary>
    public OcrProfileMgr()
    {
      m_oStorageMgr = new ProfilesStorageMgr();
      m_oOcrProfileHelper = new OcrProfileHelper();
    }

    /// <summary>
    /// Returns the integer from the storage manager's Add unchanged, or -1 for a null argument, in
    /// which case storage is not touched; this method does no duplicate-name check itself, and
    /// ProfileNameExists is the separate call for that.
    /// </summary>
    public int AddDocxOcrProfile(IDocxOcrProfileSettings profile)
    {
      if (profile != null)
      {
        // Languages are converted first because the serialization record needs an array of
        // serializable languages, produced by ToArray in the initializer below.
        var languages = m_oOcrProfileHelper.ConvertToSerializableLanguages(profile.Languages);
        // ProfileType is hard-coded to Docx rather than taken from the argument, so a settings
        // object carrying a different ProfileType is still stored as a Docx record.
        var serializedProfile = new DocxOcrProfile()
        {
          ClassVersion = profile.ClassVersion,
          Name = profile.Name,
          ProfileType = Serialization.ProfileType.Docx,
          OcrLanguages = languages.ToArray(),
          OcrEnabled = profile.OcrEnabled,
          EnginePerformance = profile.EnginePerformance,
          DocAuthor = profile.DocAuthor,
          DocCategory = profile.DocCategory,
          DocComments = profile.DocComments,
          DocCompany = profile.DocCompany,
          DocKeywords = profile.DocKeywords,
          DocManager = profile.DocManager,
          DocSubject = profile.DocSubject,
          DocTitle = profile.DocTitle,
          Pictures = profile.Pictures,
          RetainColor = profile.RetainColor,
          TextDirection = profile.TextDirection,
          TextType = profile.TextType,
          CodePage = profile.CodePage,
          SystemCodePage = profile.SystemCodePage,
          ImageRotation = profile.ImageRotation,
          ImageResolutionEnhancement = profile.ImageResolutionEnhancement,
          LineNumberingZones = profile.LineNumberingZones,
          Bullets = profile.Bullets,
          CharColors = profile.CharColors,
          CharScaling = profile.CharScaling,
          CharSpacing = profile.CharSpacing,
          ColumnBreaks = profile.ColumnBreaks,
          ConsolidatePages = profile.ConsolidatePages,
          Crossrefs = profile.Crossrefs,
          DropCaps = profile.DropCaps,
          FieldCodes = profile.FieldCodes,
          HeadersFooters = profile.HeadersFooters,
          LineBreaks = profile.LineBreaks,
          OutputMode = profile.OutputMode,
          PageBreaks = profile.PageBreaks,
          PageColor = profile.PageColor,
          RemovePictures = profile.RemovePictures,
          RuleLines = profile.RuleLines,
          SplitMaxPages = profile.SplitMaxPages,
          SplitMaxSize = profile.SplitMaxSize,
          Styles = profile.Styles,
          Tables = profile.Tables,
          Tabs = profile.Tabs
        };

        // The result is whatever the storage manager's Add reports; no further meaning is given to
        // it here.
        return m_oStorageMgr.Add(serializedProfile);
      }

      // Null input is reported with -1 instead of an exception.
      return -1;
    }

    /// <summary>
    /// Works like AddDocxOcrProfile but copies the Pdf set of properties, including the permission
    /// flags, both password strings, compression and compatibility settings, into the record
    /// exactly as given.
    /// </summary>
    public int AddPdfOcrProfile(IPdfOcrProfileSettings profile)
    {
      if (profile != null)
      {
        var languages = m_oOcrProfileHelper.ConvertToSerializableLanguages(profile.Languages);
        // ProfileType is fixed to Pdf whatever the argument says.
        var serializedProfile = new PdfOcrProfile()
        {
          ClassVersion = profile.ClassVersion,
          Name = profile.Name,
          ProfileType = Serialization.ProfileType.Pdf,
          OcrLanguages = languages.ToArray(),
          OcrEnabled = profile.OcrEnabled,
          EnginePerformance = profile.EnginePerformance,
          ImageRotation = profile.ImageRotation,
          ImageResolutionEnhancement = profile.ImageResolutionEnhancement,
          DocAuthor = profile.DocAuthor,
          DocCategory = profile.DocCategory,
          DocComments = profile.DocComments,
          DocCompany = profile.DocCompany,
          DocKeywords = profile.DocKeywords,
          DocManager = profile.DocManager,
          DocSubject = profile.DocSubject,
          DocTitle = profile.DocTitle,
          Pictures = profile.Pictures,
          RetainColor = profile.RetainColor,
          TextDirection = profile.TextDirection,
          TextType = profile.TextType,
          CodePage = profile.CodePage,
          SystemCodePage = profile.SystemCodePage,
          LineNumberingZones = profile.LineNumberingZones,
          AllowCopyExtract = profile.AllowCopyExtract,
          AllowModify = profile.AllowModify,
          AllowPrint = profile.AllowPrint,
          OpenPassword = profile.OpenPassword,
          PermissionPassword = profile.PermissionPassword,
          Compatibility = profile.Compatibility,
          PictureColor = profile.PictureColor,
          ColorImageQuality = profile.ColorImageQuality,
          BlackAndWhiteCompression = profile.BlackAndWhiteCompression,
          ColorAndGrayscaleCompression = profile.ColorAndGrayscaleCompression,
          PageContent = profile.PageContent,
          SecurityMode = profile.SecurityMode
        };

        // The storage manager's Add result passes through unchanged.
        return m_oStorageMgr.Add(serializedProfile);
      }

      // Null input gives -1 and leaves storage untouched.
      return -1;
    }

    /// <summary>
    /// Works like AddDocxOcrProfile with the Pptx subset of properties; fields such as CharScaling,
    /// DropCaps or RuleLines that the Docx variant copies are not part of this mapping.
    /// </summary>
    public int AddPptxOcrProfile(IPptxOcrProfileSettings profile)
    {
      if (profile != null)
      {
        var languages = m_oOcrProfileHelper.ConvertToSerializableLanguages(profile.Languages);
        // ProfileType is fixed to Pptx whatever the argument says.
        var serializedProfile = new PptxOcrProfile()
        {
          ClassVersion = profile.ClassVersion,
          Name = profile.Name,
          ProfileType = Serialization.ProfileType.Pptx,
          OcrLanguages = languages.ToArray(),
          OcrEnabled = profile.OcrEnabled,
          EnginePerformance = profile.EnginePerformance,
          ImageRotation = profile.ImageRotation,
          ImageResolutionEnhancement = profile.ImageResolutionEnhancement,
          DocAuthor = profile.DocAuthor,
          DocCategory = profile.DocCategory,
          DocComments = profile.DocComments,
          DocCompany = profile.DocCompany,
          DocKeywords = profile.DocKeywords,
          DocManager = profile.DocManager,
          DocSubject = profile.DocSubject,
          DocTitle = profile.DocTitle,
          Pictures = profile.Pictures,
          RetainColor = profile.RetainColor,
          TextDirection = profile.TextDirection,
          TextType = profile.TextType,
          CodePage = profile.CodePage,
          SystemCodePage = profile.SystemCodePage,
          LineNumberingZones = profile.LineNumberingZones,
          Bullets = profile.Bullets,
          CharColors = profile.CharColors,
          HeadersFooters = profile.HeadersFooters,
          OutputMode = profile.OutputMode,
          LineBreaks = profile.LineBreaks,
          PageBreaks = profile.PageBreaks,
          RemovePictures = profile.RemovePictures,
          SplitMaxPages = profile.SplitMaxPages,
          SplitMaxSize = profile.SplitMaxSize,
          Styles = profile.Styles,
          Tables = profile.Tables,
          Tabs = profile.Tabs
        };

        // The storage manager's Add result passes through unchanged.
        return m_oStorageMgr.Add(serializedProfile);
      }

      // Null input gives -1 and leaves storage untouched.
      return -1;
    }

    /// <summary>
    /// Works like AddDocxOcrProfile with the Xlsx subset, which adds OverviewSheetName and
    /// SheetNamePrefix and leaves out the text-layout fields such as Styles, Tables and Tabs.
    /// </summary>
    public int AddXlsxOcrProfile(IXlsxOcrProfileSettings profile)
    {
      if (profile != null)
      {
        var languages = m_oOcrProfileHelper.ConvertToSerializableLanguages(profile.Languages);
        // ProfileType is fixed to Xlsx whatever the argument says.
        var serializedProfile = new XlsxOcrProfile()
        {
          ClassVersion = profile.ClassVersion,
          Name = profile.Name,
          ProfileType = Serialization.ProfileType.Xlsx,
          OcrLanguages = languages.ToArray(),
          OcrEnabled = profile.OcrEnabled,
          EnginePerformance = profile.EnginePerformance,
          ImageRotation = profile.ImageRotation,
          ImageResolutionEnhancement = profile.ImageResolutionEnhancement,
          DocAuthor = profile.DocAuthor,
          DocCategory = profile.DocCategory,
          DocComments = profile.DocComments,
          DocCompany = profile.DocCompany,
          DocKeywords = profile.DocKeywords,
          DocManager = profile.DocManager,
          DocSubject = profile.DocSubject,
          DocTitle = profile.DocTitle,
          Pictures = profile.Pictures,
          RetainColor = profile.RetainColor,
          TextDirection = profile.TextDirection,
          TextType = profile.TextType,
          CodePage = profile.CodePage,
          SystemCodePage = profile.SystemCodePage,
          LineNumberingZones = profile.LineNumberingZones,
          PageColor = profile.PageColor,
          OverviewSheetName = profile.OverviewSheetName,
          SheetNamePrefix = profile.SheetNamePrefix,
          Bullets = profile.Bullets,
          HeadersFooters = profile.HeadersFooters,
          PageBreaks = profile.PageBreaks,
          RemovePictures = profile.RemovePictures,
          SplitMaxPages = profile.SplitMaxPages,
          SplitMaxSize = profile.SplitMaxSize
        };

        // The storage manager's Add result passes through unchanged.
        return m_oStorageMgr.Add(serializedProfile);
      }

      // Null input gives -1 and leaves storage untouched.
      return -1;
    }

    /// <summary>
    /// Returns true only if the storage manager's LoadProfiles finishes without throwing; any
    /// exception is caught and dropped, so the caller sees false with no detail about the cause.
    /// </summary>
    public bool LoadProfiles()
    {
      try
      {
        // Any exception type, not only I/O or format errors, ends up in the empty catch below.
        m_oStorageMgr.LoadProfiles();
        return true;
      }
      catch (Exception)
      {
      }

      return false;
    }

    /// <summary>
    /// Maps the settings-side ProfileType to its serialization counterpart before asking the
    /// storage manager; for example Pdf becomes Serialization.ProfileType.Pdf.
    /// </summary>
    public bool ProfileNameExists(string strProfileName, ProfileType profileType)
    {
      // Starts as Invalid so that a value matching none of the four branches is passed on as
      // Invalid rather than causing an exception here; what the storage manager returns for
      // Invalid is decided there.
      var type = Serialization.ProfileType.Invalid;
      if (profileType == ProfileType.Docx)
      {
        type = Serialization.ProfileType.Docx;
      }
      else if (profileType == ProfileType.Pdf)
      {
        type = Serialization.ProfileType.Pdf;
      }
      else if (profileType == ProfileType.Pptx)
      {
        type = Serialization.ProfileType.Pptx;
      }
      else if (profileType == ProfileType.Xlsx)
      {
        type = Serialization.ProfileType.Xlsx;
      }

      // The name string is passed on unchanged, with no trimming or case handling in this method.
      return m_oStorageMgr.ProfileNameExists(strProfileName, type);
    }

    /// <summary>
    /// Pure pass-through; the boolean comes straight from the storage manager, and nothing is saved
    /// here, since writing is done separately in SaveProfiles.
    /// </summary>
    public bool RemoveDocxOcrProfile(string strProfileName)
    {
      return m_oStorageMgr.RemoveDocxOcrProfile(strProfileName);
    }

    /// <summary>
    /// Pure pass-through to the storage manager's Pdf removal.
    /// </summary>
    public bool RemovePdfOcrProfile(string strProfileName)
    {
      return m_oStorageMgr.RemovePdfOcrProfile(strProfileName);
    }

    /// <summary>
    /// Pure pass-through to the storage manager's Pptx removal.
    /// </summary>
    public bool RemovePptxOcrProfile(string strProfileName)
    {
      return m_oStorageMgr.RemovePptxOcrProfile(strProfileName);
    }

    /// <summary>
    /// Pure pass-through to the storage manager's Xlsx removal.
    /// </summary>
    public bool RemoveXlsxOcrProfile(string strProfileName)
    {
      return m_oStorageMgr.RemoveXlsxOcrProfile(strProfileName);
    }

    /// <summary>
    /// Returns true only if the storage manager's SaveProfiles finishes without throwing; every
    /// exception is caught and dropped, so a false result carries no reason.
    /// </summary>
    public bool SaveProfiles()
    {
      try
      {
        m_oStorageMgr.SaveProfiles();
        return true;
      }
      catch (Exception)
      {
      }

      return false;
    }

    /// <summary>
    /// Builds a new array of new settings objects on each call, so changing a property on a
    /// returned object does not change the stored record unless it is added again.
    /// </summary>
    public IDocxOcrProfileSettings[] GetDocxProfiles()
    {
      var profiles = new List<IDocxOcrProfileSettings>();
      // A null collection from the storage manager results in an empty array, not null.
      var serializedProfiles = m_oStorageMgr.DocxOcrProfiles;
      if (serializedProfiles != null)
      {
        foreach (var profile in serializedProfiles)
        {
          // Null entries in the stored collection are skipped, so the returned array can be
          // shorter than the stored collection; for example three stored entries with one null
          // give two settings objects.
          if (profile != null)
          {
            // Serializable languages are turned back into setting languages before they are
            // assigned as an array.
            var languages = m_oOcrProfileHelper.ConvertToSettingLanguages(profile.OcrLanguages);
            // ProfileType is set to Docx from the collection being read, not copied from the
            // record.
            var settingsProfile = new DocxOcrProfileSettings()
            {
              ClassVersion = profile.ClassVersion,
              Name = profile.Name,
              ProfileType = ProfileType.Docx,
              Languages = languages.ToArray(),
              OcrEnabled = profile.OcrEnabled,
              EnginePerformance = profile.EnginePerformance,
              DocAuthor = profile.DocAuthor,
              DocCategory = profile.DocCategory,
              DocComments = profile.DocComments,
              DocCompany = profile.DocCompany,
              DocKeywords = profile.DocKeywords,
              DocManager = profile.DocManager,
              DocSubject = profile.DocSubject,
              DocTitle = profile.DocTitle,
              Pictures = profile.Pictures,
              ImageRotation = profile.ImageRotation,
              ImageResolutionEnhancement = profile.ImageResolutionEnhancement,
              RetainColor = profile.RetainColor,
              TextDirection = profile.TextDirection,
              TextType = profile.TextType,
              CodePage = profile.CodePage,
              SystemCodePage = profile.SystemCodePage,
              LineNumberingZones = profile.LineNumberingZones,
              Bullets = profile.Bullets,
              CharColors = profile.CharColors,
              CharScaling = profile.CharScaling,
              CharSpacing = profile.CharSpacing,
              ColumnBreaks = profile.ColumnBreaks,
              ConsolidatePages = profile.ConsolidatePages,
              Crossrefs = profile.Crossrefs,
              DropCaps = profile.DropCaps,
              FieldCodes = profile.FieldCodes,
              HeadersFooters = profile.HeadersFooters,
              LineBreaks = profile.LineBreaks,
              OutputMode = profile.OutputMode,
              PageBreaks = profile.PageBreaks,
              PageColor = profile.PageColor,
              RemovePictures = profile.RemovePictures,
              RuleLines = profile.RuleLines,
              SplitMaxPages = profile.SplitMaxPages,
              SplitMaxSize = profile.SplitMaxSize,
              Styles = profile.Styles,
              Tables = profile.Tables,
              Tabs = profile.Tabs
            };

            // Order follows the storage manager's enumeration order.
            profiles.Add(settingsProfile);
          }
        }
      }

      // Copied to an array so the caller gets a snapshot separate from the internal list.
      return profiles.ToArray();
    }

    /// <summary>
    /// Same pattern as GetDocxProfiles, applied to the Pdf collection, and it returns the stored
    /// password strings in the settings objects.
    /// </summary>
    public IPdfOcrProfileSettings[] GetPdfProfiles()
    {
      var profiles = new List<IPdfOcrProfileSettings>();
      // A null collection gives an empty array.
      var serializedProfiles = m_oStorageMgr.PdfOcrProfiles;
      if (serializedProfiles != null)
      {
        foreach (var profile in serializedProfiles)
        {
          // Null entries are skipped, so the result can be shorter than the stored collection.
          if (profile != null)
          {
            var languages = m_oOcrProfileHelper.ConvertToSettingLanguages(profile.OcrLanguages);
            // ProfileType is set to Pdf from the collection being read.
            var settingsProfile = new PdfOcrProfileSettings()
            {
              ClassVersion = profile.ClassVersion,
              Name = profile.Name,
              ProfileType = ProfileType.Pdf,
              Languages = languages.ToArray(),
              OcrEnabled = profile.OcrEnabled,
              EnginePerformance = profile.EnginePerformance,
              DocAuthor = profile.DocAuthor,
              DocCategory = profile.DocCategory,
              DocComments = profile.DocComments,
              DocCompany = profile.DocCompany,
              DocKeywords = profile.DocKeywords,
              DocManager = profile.DocManager,
              DocSubject = profile.DocSubject,
              DocTitle = profile.DocTitle,
              Pictures = profile.Pictures,
              ImageRotation = profile.ImageRotation,
              ImageResolutionEnhancement = profile.ImageResolutionEnhancement,
              RetainColor = profile.RetainColor,
              TextDirection = profile.TextDirection,
              TextType = profile.TextType,
              CodePage = profile.CodePage,
              SystemCodePage = profile.SystemCodePage,
              LineNumberingZones = profile.LineNumberingZones,
              AllowCopyExtract = profile.AllowCopyExtract,
              AllowModify = profile.AllowModify,
              AllowPrint = profile.AllowPrint,
              OpenPassword = profile.OpenPassword,
              PermissionPassword = profile.PermissionPassword,
              Compatibility = profile.Compatibility,
              PictureColor = profile.PictureColor,
              ColorImageQuality = profile.ColorImageQuality,
              BlackAndWhiteCompression = profile.BlackAndWhiteCompression,
              ColorAndGrayscaleCompression = profile.ColorAndGrayscaleCompression,
              PageContent = profile.PageContent,
              SecurityMode = profile.SecurityMode
            };

            profiles.Add(settingsProfile);
          }
        }
      }

      // Returns a fresh array on each call.
      return profiles.ToArray();
    }

    /// <summary>
    /// Same pattern as GetDocxProfiles, applied to the Pptx collection and its property subset.
    /// </summary>
    public IPptxOcrProfileSettings[] GetPptxProfiles()
    {
      var profiles = new List<IPptxOcrProfileSettings>();
      // A null collection gives an empty array.
      var serializedProfiles = m_oStorageMgr.PptxOcrProfiles;
      if (serializedProfiles != null)
      {
        foreach (var profile in serializedProfiles)
        {
          // Null entries are skipped.
          if (profile != null)
          {
            var languages = m_oOcrProfileHelper.ConvertToSettingLanguages(profile.OcrLanguages);
            // ProfileType is set to Pptx from the collection being read.
            var settingsProfile = new PptxOcrProfileSettings()
            {
              ClassVersion = profile.ClassVersion,
              Name = profile.Name,
              ProfileType = ProfileType.Pptx,
              Languages = languages.ToArray(),
              OcrEnabled = profile.OcrEnabled,
              EnginePerformance = profile.EnginePerformance,
              DocAuthor = profile.DocAuthor,
              DocCategory = profile.DocCategory,
              DocComments = profile.DocComments,
              DocCompany = profile.DocCompany,
              DocKeywords = profile.DocKeywords,
              DocManager = profile.DocManager,
              DocSubject = profile.DocSubject,
              DocTitle = profile.DocTitle,
              Pictures = profile.Pictures,
              ImageRotation = profile.ImageRotation,
              ImageResolutionEnhancement = profile.ImageResolutionEnhancement,
              RetainColor = profile.RetainColor,
              TextDirection = profile.TextDirection,
              TextType = profile.TextType,
              CodePage = profile.CodePage,
              SystemCodePage = profile.SystemCodePage,
              LineNumberingZones = profile.LineNumberingZones,
              Bullets = profile.Bullets,
              CharColors = profile.CharColors,
              HeadersFooters = profile.HeadersFooters,
              OutputMode = profile.OutputMode,
              LineBreaks = profile.LineBreaks,
              PageBreaks = profile.PageBreaks,
              RemovePictures = profile.RemovePictures,
              SplitMaxPages = profile.SplitMaxPages,
              SplitMaxSize = profile.SplitMaxSize,
              Styles = profile.Styles,
              Tables = profile.Tables,
              Tabs = profile.Tabs
            };

            profiles.Add(settingsProfile);
          }
        }
      }

      // Returns a fresh array on each call.
      return profiles.ToArray();
    }

    /// <summary>
    /// Same pattern as GetDocxProfiles, applied to the Xlsx collection, and it copies the sheet
    /// naming fields back into the settings objects.
    /// </summary>
    public IXlsxOcrProfileSettings[] GetXlsxProfiles()
    {
      var profiles = new List<IXlsxOcrProfileSettings>();
      // A null collection gives an empty array.
      var serializedProfiles = m_oStorageMgr.XlsxOcrProfiles;
      if (serializedProfiles != null)
      {
        foreach (var profile in serializedProfiles)
        {
          // Null entries are skipped.
          if (profile != null)
          {
            var languages = m_oOcrProfileHelper.ConvertToSettingLanguages(profile.OcrLanguages);
            // ProfileType is set to Xlsx from the collection being read.
            var settingsProfile = new XlsxOcrProfileSettings()
            {
              ClassVersion = profile.ClassVersion,
              Name = profile.Name,
              ProfileType = ProfileType.Xlsx,
              Languages = languages.ToArray(),
              OcrEnabled = profile.OcrEnabled,
              EnginePerformance = profile.EnginePerformance,
              DocAuthor = profile.DocAuthor,
              DocCategory = profile.DocCategory,
              DocComments = profile.DocComments,
              DocCompany = profile.DocCompany,
              DocKeywords = profile.DocKeywords,
              DocManager = profile.DocManager,
              DocSubject = profile.DocSubject,
              DocTitle = profile.DocTitle,
              Pictures = profile.Pictures,
              ImageRotation = profile.ImageRotation,
              ImageResolutionEnhancement = profile.ImageResolutionEnhancement,
              RetainColor = profile.RetainColor,
              TextDirection = profile.TextDirection,
              TextType = profile.TextType,
              CodePage = profile.CodePage,
              SystemCodePage = profile.SystemCodePage,
              LineNumberingZones = profile.LineNumberingZones,
              PageColor = profile.PageColor,
              OverviewSheetName = profile.OverviewSheetName,
              SheetNamePrefix = profile.SheetNamePrefix,
              Bullets = profile.Bullets,
              HeadersFooters = profile.HeadersFooters,
              PageBreaks = profile.PageBreaks,
              RemovePictures = profile.RemovePictures,
              SplitMaxPages = profile.SplitMaxPages,
              SplitMaxSize = profile.SplitMaxSize,
            };

            profiles.Add(settingsProfile);
          }
        }
      }

      // Returns a fresh array on each call; it is empty when nothing Xlsx is stored.
      return profiles.ToArray();

    }
  }
}
