using System.Linq;

namespace Galtarix.Vrs.Ocr
{
	/// <summary>
	/// The constructors of <c>OcrEngineSettings</c>.
	/// </summary>
	public partial class OcrEngineSettings
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="OcrEngineSettings"/> class.
		/// </summary>
		public OcrEngineSettings()
		{
		}

		/// <summary>
		/// Constructs object using other object: copies the common fields, and the languages one
		/// by one, so the copy shares no language object with the original.
		/// </summary>
		/// <param name="other">object to be copied</param>
		protected OcrEngineSettings(OcrEngineSettings other)
		{
			ClassVersion = other.ClassVersion;
			Name = other.Name;
			ProfileType = other.ProfileType;
			EnginePerformance = other.EnginePerformance;
			OcrEnabled = other.OcrEnabled;
			ImageRotation = other.ImageRotation;
			ImageResolutionEnhancement = other.ImageResolutionEnhancement;
			DocAuthor = other.DocAuthor;
			DocCategory = other.DocCategory;
			DocComments = other.DocComments;
			DocCompany = other.DocCompany;
			DocKeywords = other.DocKeywords;
			DocManager = other.DocManager;
			DocSubject = other.DocSubject;
			DocTitle = other.DocTitle;
			Pictures = other.Pictures;
			RetainColor = other.RetainColor;
			TextType = other.TextType;
			CodePage = other.CodePage;
			SystemCodePage = other.SystemCodePage;
			LineNumberingZones = other.LineNumberingZones;
			UserCodePage = other.UserCodePage;
			TextDirection = other.TextDirection;
			if (other.Languages != null)
			{
				Languages = other.Languages.Select(lang => (IOcrLanguage)lang.MakeCopy()).ToArray();
			}
		}
	}
}
