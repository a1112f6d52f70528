/*
 * Defines the stored form of OCR profiles: a type tag, a language record, a base class with the
 * fields every profile shares, and one class per output format that adds its own options. The
 * storage manager serializes a List<OcrProfileBase>, and the XmlInclude list on the base lets that
 * one serializer write and read each derived class, recording which one through xsi:type. A
 * profile's kind is held twice, in its class and in ProfileType, so the caller must set
 * ProfileType to match the class.
 */
using System.Xml.Serialization;

namespace Galtarix.Vrs.OcrProfile.Serialization
{
	/// <summary>
	/// The stored form of a profile's type. Invalid tags no stored profile.
	/// </summary>
	public enum ProfileType
	{
		/// <summary>
		/// As the first member, Invalid is 0 and is the value ProfileType holds until it is set.
		/// The derived classes don't set it, so the storage manager checks a new profile's name
		/// against Invalid profiles unless the caller sets the type first.
		/// </summary>
		Invalid,
		Docx,
		Pdf,
		Pptx,
		Xlsx
	}

	/// <summary>
	/// The stored form of a recognition language; LID holds the engine's language ID.
	/// </summary>
	public class OcrLanguage
	{
		public int ClassVersion { get; set; }
		public string Name { get; set; } = string.Empty;
		public int LID { get; set; }
		public string Description { get; set; } = string.Empty;
	}

	/// <summary>
	/// The stored fields common to every profile type. Strings start empty, so a reloaded profile
	/// never holds null where the settings copy constructors call string.Copy.
	/// </summary>
	[XmlInclude(typeof(DocxOcrProfile)), XmlInclude(typeof(PdfOcrProfile)), XmlInclude(typeof(PptxOcrProfile)), XmlInclude(typeof(XlsxOcrProfile))]
	public class OcrProfileBase
	{
		/// <summary>
		/// XmlSerializer names each element after its property, so renaming a property here leaves
		/// values saved under the old name unread, and they come back at their defaults on load.
		/// </summary>
		public int ClassVersion { get; set; }
		public string Name { get; set; } = string.Empty;
		public ProfileType ProfileType { get; set; }
		/// <summary>
		/// Unlike the strings, the language array has no initializer and stays null until set.
		/// </summary>
		public OcrLanguage[] OcrLanguages { get; set; }
		public bool OcrEnabled { get; set; }
		public int EnginePerformance { get; set; }
		public string DocAuthor { get; set; } = string.Empty;
		public string DocCategory { get; set; } = string.Empty;
		public string DocComments { get; set; } = string.Empty;
		public string DocCompany { get; set; } = string.Empty;
		public string DocKeywords { get; set; } = string.Empty;
		public string DocManager { get; set; } = string.Empty;
		public string DocSubject { get; set; } = string.Empty;
		public string DocTitle { get; set; } = string.Empty;
		public int Pictures { get; set; }
		public int RetainColor { get; set; }
		public int TextDirection { get; set; }
		public int TextType { get; set; }
		public string CodePage { get; set; } = string.Empty;
		public bool SystemCodePage { get; set; }
		public int ImageRotation { get; set; }
		public int ImageResolutionEnhancement { get; set; }
		public bool LineNumberingZones { get; set; }
	}

	/// <summary>
	/// A new profile class must also be added to the XmlInclude list on OcrProfileBase, or
	/// XmlSerializer throws when it meets one in the stored list.
	/// </summary>
	public class DocxOcrProfile : OcrProfileBase
	{
		public bool Bullets { get; set; }
		public bool CharColors { get; set; }
		public bool CharScaling { get; set; }
		public bool CharSpacing { get; set; }
		public bool ColumnBreaks { get; set; }
		public bool ConsolidatePages { get; set; }
		public bool Crossrefs { get; set; }
		public bool DropCaps { get; set; }
		public bool FieldCodes { get; set; }
		public int HeadersFooters { get; set; }
		public bool LineBreaks { get; set; }
		public int OutputMode { get; set; }
		public bool PageBreaks { get; set; }
		public bool PageColor { get; set; }
		public bool RemovePictures { get; set; }
		public bool RuleLines { get; set; }
		public int SplitMaxPages { get; set; }
		public int SplitMaxSize { get; set; }
		public bool Styles { get; set; }
		public int Tables { get; set; }
		public bool Tabs { get; set; }
	}

	public class PdfOcrProfile : OcrProfileBase
	{
		public bool AllowCopyExtract { get; set; }
		public bool AllowModify { get; set; }
		public bool AllowPrint { get; set; }
		/// <summary>
		/// XmlSerializer sets only the elements a file holds, so a profile saved without these
		/// elements reloads with empty passwords rather than null.
		/// </summary>
		public string OpenPassword { get; set; } = string.Empty;
		public string PermissionPassword { get; set; } = string.Empty;
		public int Compatibility { get; set; }
		public int PictureColor { get; set; }
		public int ColorImageQuality { get; set; }
		public int BlackAndWhiteCompression { get; set; }
		public int ColorAndGrayscaleCompression { get; set; }
		public int PageContent { get; set; }
		public int SecurityMode { get; set; }
	}

	public class PptxOcrProfile : OcrProfileBase
	{
		public bool Bullets { get; set; }
		public bool CharColors { get; set; }
		public int HeadersFooters { get; set; }
		public int OutputMode { get; set; }
		public bool LineBreaks { get; set; }
		public bool PageBreaks { get; set; }
		public bool RemovePictures { get; set; }
		public int SplitMaxPages { get; set; }
		public int SplitMaxSize { get; set; }
		public bool Styles { get; set; }
		public int Tables { get; set; }
		public bool Tabs { get; set; }
	}

	public class XlsxOcrProfile : OcrProfileBase
	{
		public bool PageColor { get; set; }
		public string OverviewSheetName { get; set; } = string.Empty;
		public string SheetNamePrefix { get; set; } = string.Empty;
		public bool Bullets { get; set; }
		public int HeadersFooters { get; set; }
		public bool PageBreaks { get; set; }
		public bool RemovePictures { get; set; }
		public int SplitMaxPages { get; set; }
		public int SplitMaxSize { get; set; }
	}
}
