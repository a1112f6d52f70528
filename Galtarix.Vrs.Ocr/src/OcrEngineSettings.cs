namespace Galtarix.Vrs.Ocr
{
	/// <summary>
	/// Represents the OCR engine settings common to all profile types.
	/// </summary>
	public partial class OcrEngineSettings : IOcrEngineSettings
	{
		/// <summary>
		/// Sets/gets the class version.
		/// </summary>
		public int ClassVersion { get; set; }

		/// <summary>
		/// Sets/gets the profile name.
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// Sets/gets the profile type.
		/// </summary>
		public ProfileType ProfileType { get; set; }

		/// <summary>
		/// Sets/gets the engine performance.
		/// </summary>
		public int EnginePerformance { get; set; }

		/// <summary>
		/// Sets/gets whether OCR is enabled.
		/// </summary>
		public bool OcrEnabled { get; set; }

		/// <summary>
		/// Sets/gets the image rotation.
		/// </summary>
		public int ImageRotation { get; set; }

		/// <summary>
		/// Sets/gets the image resolution enhancement.
		/// </summary>
		public int ImageResolutionEnhancement { get; set; }

		/// <summary>
		/// Sets/gets the document author.
		/// </summary>
		public string DocAuthor { get; set; }

		/// <summary>
		/// Sets/gets the document category.
		/// </summary>
		public string DocCategory { get; set; }

		/// <summary>
		/// Sets/gets the document comments.
		/// </summary>
		public string DocComments { get; set; }

		/// <summary>
		/// Sets/gets the document company.
		/// </summary>
		public string DocCompany { get; set; }

		/// <summary>
		/// Sets/gets the document keywords.
		/// </summary>
		public string DocKeywords { get; set; }

		/// <summary>
		/// Sets/gets the document manager.
		/// </summary>
		public string DocManager { get; set; }

		/// <summary>
		/// Sets/gets the document subject.
		/// </summary>
		public string DocSubject { get; set; }

		/// <summary>
		/// Sets/gets the document title.
		/// </summary>
		public string DocTitle { get; set; }

		/// <summary>
		/// Sets/gets the pictures option.
		/// </summary>
		public int Pictures { get; set; }

		/// <summary>
		/// Sets/gets the retain color option.
		/// </summary>
		public int RetainColor { get; set; }

		/// <summary>
		/// Sets/gets the text type.
		/// </summary>
		public int TextType { get; set; }

		/// <summary>
		/// Sets/gets the code page.
		/// </summary>
		public string CodePage { get; set; }

		/// <summary>
		/// Sets/gets whether the system code page is used.
		/// </summary>
		public bool SystemCodePage { get; set; }

		/// <summary>
		/// Sets/gets whether line numbering zones are used.
		/// </summary>
		public bool LineNumberingZones { get; set; }

		/// <summary>
		/// Sets/gets the user code page.
		/// </summary>
		public string UserCodePage { get; set; }

		/// <summary>
		/// Sets/gets the recognition languages.
		/// </summary>
		public IOcrLanguage[] Languages { get; set; }

		/// <summary>
		/// Sets/gets the text direction.
		/// </summary>
		public int TextDirection { get; set; }

		/// <summary>
		/// Makes a copy of this <c>OcrEngineSettings</c>.
		/// </summary>
		/// <returns>Copy of <c>this</c> object.</returns>
		public virtual object MakeCopy()
		{
			// Virtual so that a copy keeps its runtime type. Each profile class overrides this to
			// call its own protected copy constructor, which chains to the OcrEngineSettings copy
			// constructor through base(other). A settings class that doesn't override it yields a
			// plain OcrEngineSettings copy without its own fields. A new common property must be
			// copied in the OcrEngineSettings copy constructor for every profile type to carry it.
			// The result is typed object, so callers cast it back to the profile type they hold.
			return new OcrEngineSettings(this);
		}
	}
}
