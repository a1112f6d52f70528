using System;
using System.Security.Cryptography;

namespace Galtarix.Vrs.Ocr
{
	/// <summary>
	/// Represents OCR <c>Xlsx</c> profile settings.
	/// </summary>
	public class XlsxOcrProfileSettings 
		: OcrEngineSettings
		, IOcrEngineSettings
		, IXlsxOcrProfileSettings
		, IEquatable<XlsxOcrProfileSettings>
		, IComparable
		, IComparable<XlsxOcrProfileSettings>
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="XlsxOcrProfileSettings"/> class.
		/// </summary>
		public XlsxOcrProfileSettings()
		{
			// Fixing ProfileType to Xlsx lets the profile kind be read through the
			// OcrEngineSettings base. The flags start false and the numbers start at 0.
			// OverviewSheetName and SheetNamePrefix start as empty strings rather than null.
			ProfileType = ProfileType.Xlsx;
		}

        /// <summary>
        /// Constructs object using other object
        /// </summary>
        /// <param name="other">object to be copied</param>
        protected XlsxOcrProfileSettings(XlsxOcrProfileSettings other)
            : base(other)
        {
            // Sets the page color of the Xlsx profile settings
            PageColor = other.PageColor;

            // Sets the overview sheet name of Xlsx OCR profile settings.
            OverviewSheetName = other.OverviewSheetName == null ? null : string.Copy(other.OverviewSheetName);

            // Sets string to be added at front of the sheet.
            SheetNamePrefix = other.SheetNamePrefix == null ? null : string.Copy(other.SheetNamePrefix);

            // Sets the bullets option.
            Bullets = other.Bullets;

            // Sets the headers and footers option.
            HeadersFooters = other.HeadersFooters;

            // Sets the page breaks option.
            PageBreaks = other.PageBreaks;

            // Sets the remove pictures option.
            RemovePictures = other.RemovePictures;

            // Sets the options of the split pages.
            SplitMaxPages = other.SplitMaxPages;

            // Sets the options of the split size.
            SplitMaxSize = other.SplitMaxSize;
        }

		/// <summary>
		/// Sets/gets whether to import the color of the Xlsx page(PageColor). 
		/// If TRUE, OCR imports page colors.
		/// </summary>
		public bool PageColor { get; set; }

        /// <summary>
        /// Sets/gets whether to import bullets(Bullets) option of the Xlsx profile settings.
        /// </summary>
        public bool Bullets { get; set; }

        /// <summary>
        /// Sets/gets whether to import 
        /// headers and footers(HeadersFooters) option of the Xlsx profile settings.
        /// </summary>
        public int HeadersFooters { get; set; }

        /// <summary>
        /// Sets/gets whether one page of Xlsx is mapped to one worksheet in XLS or not. <br />
        /// TRUE means one page corresponds to one worksheet. <br />
        /// FALSE means whole Xlsx is placed into one worksheet. <br />
        /// </summary>
        public bool PageBreaks { get; set; }

        /// <summary>
        /// Sets/gets whether remove picture (RemovePictures) OCR removes
        /// the pictures that get result of Xlsx OCR.
        /// </summary>
        public bool RemovePictures { get; set; }

        /// <summary>
        /// Sets/gets the case the output Xlsx is split, and specifies the number of pages per file.
        /// </summary>
        public int SplitMaxPages { get; set; }
    
        /// <summary>
        /// Sets/gets the case the output Xlsx is split, and specifies the file size of each output Xlsx.
        /// This is specified in units of 1 MB.
        /// </summary>
        public int SplitMaxSize { get; set; }

		/// <summary>
		/// Gets or sets the Xlsx overview sheet name (OverviewSheetName).<br/>
		/// The name of worksheet displaying preceding all worksheets created by OCR engine.
		/// A NULL string means an overview requires no name
		/// and an empty string means a worksheet requires default name
		/// </summary>
		public string OverviewSheetName { get; set; } = string.Empty;

        /// <summary>
        /// Sets/gets strings to be placed at the front of each worksheet (SheetNamePrefix)
        /// NULL means not to add any string. 
        /// </summary>
        public string SheetNamePrefix { get; set; } = string.Empty;

		/// <summary>
		/// Overridden the <c>ToString()</c> method to return Name.
		/// </summary>
		/// <returns>Name</returns>
		public override string ToString()
		{
			// Name alone identifies a profile. Equals, GetHashCode and both CompareTo overloads
			// compare this string, so sheet names and other options never affect equality.
			return Name;
		}

		/// <summary>
		/// Gets Hash code of this object based on the string conversion.
		/// </summary>
		/// <returns>Name.GetHashCode()</returns>
		public override int GetHashCode()
		{
			// Name has no initializer, so it must be set before the profile is hashed, compared,
			// or stored in a dictionary or set.
			return ToString().GetHashCode();
		}

		/// <summary>
		/// Compares two objects.
		/// </summary>
		/// <param name="obj">The object to compare with.</param>
		/// <returns>True if objects are equal; otherwise false.</returns>
		public override Boolean Equals(Object obj)
		{
			if (obj == null)
			{
				return false;
			}
			else
			{
				// A profile of another type, even one with the same Name, becomes null here and
				// compares unequal.
				XlsxOcrProfileSettings xlsxOcrProfileSettings = obj as XlsxOcrProfileSettings;
				return Equals(xlsxOcrProfileSettings);
			}
		}

		/// <summary>
		/// Compares this Xlsx settings with another OcrEngine.
		/// </summary>
		/// <param name="other">The settings to compare to this settings.</param>
		/// <returns>True if equals; otherwise false.</returns>
		public bool Equals(XlsxOcrProfileSettings other)
		{
			if (other == null)
			{
				return false;
			}
			else
			{
				// This comparison is ordinal, so names that differ only in case belong to
				// different profiles.
				return ToString().Equals(other.ToString());
			}
		}

		/// <summary>
		/// Compares this object with another <c>XlsxOcrProfileSettings</c>.
		/// </summary>
		/// <param name="other">Another <c>XlsxOcrProfileSettings</c> to compare with.</param>
		/// <returns>
		/// A signed number indicating the relative values of this instance and the <c>Name</c> property of the other.
		/// </returns>
		public int CompareTo(XlsxOcrProfileSettings other)
		{
			if (other == null)
			{
				return 1;
			}
			else
			{
				// String.CompareTo uses the current culture, so the sort order follows that
				// culture's rules and can vary with it.
				return ToString().CompareTo(other.ToString());
			}
		}

		/// <summary>
		/// Compares two objects.
		/// </summary>
		/// <param name="obj">The object to compare with.</param>
		/// <returns>
		/// A signed number indicating the relative values of this instance and the <c>Name</c> property of the specified object.
		/// </returns>
		public int CompareTo(object obj)
		{
			if (obj == null)
			{
				return 1;
			}
			else
			{
				// An argument that isn't an Xlsx profile becomes null and is treated like null,
				// which returns 1 and sorts it before this instance.
				XlsxOcrProfileSettings s = obj as XlsxOcrProfileSettings;
				return CompareTo(s);
			}
		}

		/// <summary>
		/// Makes a copy of this <c>XlsxOcrProfileSettings</c>.
		/// </summary>
		/// <returns>Copy of <c>this</c> object.</returns>
		public override object MakeCopy()
		{
			// The protected copy constructor copies each Xlsx option one by one and gives the copy
			// its own sheet-name string instances through string.Copy. A new property left out of
			// it comes back at its default in every copy. For example, a SplitMaxPages of 5 would
			// reappear as 0.
			return new XlsxOcrProfileSettings(this);
		}
	}
}
