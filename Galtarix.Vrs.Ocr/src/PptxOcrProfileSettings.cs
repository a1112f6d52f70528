using System;
using System.Security.Cryptography;

namespace Galtarix.Vrs.Ocr
{
	/// <summary>
	/// Represents OCR <c>Pptx</c> profile settings.
	/// </summary>
	public class PptxOcrProfileSettings 
		: OcrEngineSettings
		, IOcrEngineSettings
		, IPptxOcrProfileSettings
		, IEquatable<PptxOcrProfileSettings>
		, IComparable
		, IComparable<PptxOcrProfileSettings>
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="PptxOcrProfileSettings"/> class.
		/// </summary>
		public PptxOcrProfileSettings()
		{
			// Fixing ProfileType to Pptx lets the profile kind be read through the
			// OcrEngineSettings base. None of the Pptx options has an initializer, so a new Pptx
			// profile starts with every flag false and every number at 0. This differs from the
			// Docx profile, where most import flags start true.
			ProfileType = ProfileType.Pptx;
		}

        /// <summary>
        /// Constructs object using other object
        /// </summary>
        /// <param name="other">object to be copied</param>
        protected PptxOcrProfileSettings(PptxOcrProfileSettings other)
            : base(other)
        {
            // Sets the bullets option.
            Bullets = other.Bullets;

            // Sets the options of the char colors.
            CharColors = other.CharColors;

            // Sets the headers and footers option.
            HeadersFooters = other.HeadersFooters;

            // Sets output mode. 
            OutputMode = other.OutputMode;

            // Sets the line breaks option.
            LineBreaks = other.LineBreaks;

            // Sets the page breaks option.
            PageBreaks = other.PageBreaks;

            // Sets the remove pictures option.
            RemovePictures = other.RemovePictures;

            // Sets the options of the split max pages.
            SplitMaxPages = other.SplitMaxPages;

            // Sets the options of the split max size.
            SplitMaxSize = other.SplitMaxSize;

            // Sets the styles option of the Pptx profile settings. 
            Styles = other.Styles;

            // Sets the the tables option of the Pptx profile settings.
            Tables = other.Tables;

            // Sets the options of the Pptx profile settings.
            Tabs = other.Tabs;
        }

        /// <summary>
        /// Sets/gets whether to import bullets(Bullets) option of the Pptx profile settings.
        /// </summary>
        public bool Bullets { get; set; }

        /// <summary>
        /// Sets/gets whether to import the char colors (CharColors) of the Pptx profile settings.
        /// </summary>
        public bool CharColors { get; set; }

        /// <summary>
        /// Sets/gets whether to import 
        /// headers and footers(HeadersFooters) option of the Pptx profile settings.
        /// </summary>
        public int HeadersFooters { get; set; }

        /// <summary>
        /// Sets/gets the output mode(OutputMode) of Pptx OCR profile settings.
        /// </summary>
        public int OutputMode { get; set; }
    
        /// <summary>
        /// Sets/gets whether OCR inserts line breaks at the end of each line. <br />
        /// TRUE result in OCR inserting line breaks at the end of each line. <br />
        /// FALSE result in paragraph beginning by detecting indentation and lines ending
        /// by detecting logical line breaks.
        /// </summary>
        public bool LineBreaks { get; set; }

        /// <summary>
        /// Sets/gets whether one page of Pptx is mapped to one worksheet in XLS or not. <br />
        /// TRUE means one page corresponds to one worksheet. <br />
        /// FALSE means whole Pptx is placed into one worksheet. <br />
        /// </summary>
        public bool PageBreaks { get; set; }

        /// <summary>
        /// Sets/gets whether remove picture (RemovePictures) OCR removes
        /// the pictures that get result of Pptx OCR.
        /// </summary>
        public bool RemovePictures { get; set; }

        /// <summary>
        /// Sets/gets the case the output Pptx is split, and specifies the number of pages per file.
        /// </summary>
        public int SplitMaxPages { get; set; }
    
        /// <summary>
        /// Sets/gets the case the output Pptx is split, and specifies the file size of each output Pptx.
        /// This is specified in units of 1 MB.
        /// </summary>
        public int SplitMaxSize { get; set; }

        /// <summary>
        /// Sets/gets a value indicating whether to import the paragraph style of the source
        /// document, or import the setting by Recognition. <br />
        /// TRUE import the paragraph style of the source document. <br />
        /// FALSE is to import by setting.
        /// </summary>
        public bool Styles { get; set; }

        /// <summary>
        /// Sets/gets whether the column is mapped to each worksheet or all contents are placed into
        /// worksheets even if the text has columns. <br />
        /// TRUE Columns are mapped to each Pptx page, and when the number of columns accumulated
        /// is greater than the number of macro columns, they are mapped to new worksheets. <br />
        /// FALSE result in all the columns in the text being mapped to each worksheet.
        /// </summary>
        public int Tables { get; set; }

        /// <summary>
        /// Sets/gets a value indicating whether to import tab characters or not. <br />
        /// TRUE results in representing the tab character in the source image by the tab key. <br />
        /// FALSE spaces or sending messages as the TAB code will be used instead of the tab key.<br />
        /// </summary>
        public bool Tabs { get; set; }

		/// <summary>
		/// Overridden the <c>ToString()</c> method to return Name.
		/// </summary>
		/// <returns>Name</returns>
		public override string ToString()
		{
			// Name alone identifies a profile. Equals, GetHashCode and both CompareTo overloads
			// compare this string, so two Pptx profiles with the same Name but different options
			// are equal.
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
				PptxOcrProfileSettings pptxOcrProfileSettings = obj as PptxOcrProfileSettings;
				return Equals(pptxOcrProfileSettings);
			}
		}

		/// <summary>
		/// Compares this Pptx settings with another OcrEngine.
		/// </summary>
		/// <param name="other">The settings to compare to this settings.</param>
		/// <returns>True if equals; otherwise false.</returns>
		public bool Equals(PptxOcrProfileSettings other)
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
		/// Compares this object with another <c>PptxOcrProfileSettings</c>.
		/// </summary>
		/// <param name="other">Another <c>PptxOcrProfileSettings</c> to compare with.</param>
		/// <returns>
		/// A signed number indicating the relative values of this instance and the <c>Name</c> property of the other.
		/// </returns>
		public int CompareTo(PptxOcrProfileSettings other)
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
				// An argument that isn't a Pptx profile becomes null and is treated like null,
				// which returns 1 and sorts it before this instance.
				PptxOcrProfileSettings s = obj as PptxOcrProfileSettings;
				return CompareTo(s);
			}
		}

		/// <summary>
		/// Makes a copy of this <c>PptxOcrProfileSettings</c>.
		/// </summary>
		/// <returns>Copy of <c>this</c> object.</returns>
		public override object MakeCopy()
		{
			// The protected copy constructor copies each Pptx option one by one. A new property
			// left out of it comes back at its default in every copy. For example, Tabs set to
			// true would reappear as false, and a SplitMaxSize of 10 would reappear as 0.
			return new PptxOcrProfileSettings(this);
		}
	}
}
