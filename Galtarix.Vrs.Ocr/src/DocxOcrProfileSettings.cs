using System;
using System.Security.Cryptography;

namespace Galtarix.Vrs.Ocr
{
	/// <summary>
	/// Represents OCR <c>Docx</c> profile settings.
	/// </summary>
	public class DocxOcrProfileSettings 
		: OcrEngineSettings
		, IOcrEngineSettings
		, IDocxOcrProfileSettings
		, IEquatable<DocxOcrProfileSettings>
		, IComparable
		, IComparable<DocxOcrProfileSettings>
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="DocxOcrProfileSettings"/> class.
		/// </summary>
		public DocxOcrProfileSettings()
		{
			// Fixing ProfileType to Docx lets the profile kind be read through the
			// OcrEngineSettings base. Options with "= true" initializers (Bullets, CharColors,
			// CharScaling, CharSpacing, Crossrefs, DropCaps, FieldCodes, PageColor, RuleLines,
			// Styles, Tabs) start enabled. Every other flag starts false and every number starts
			// at 0.
			ProfileType = ProfileType.Docx;
		}

        /// <summary>
        /// Constructs object using other object
        /// </summary>
        /// <param name="other">object to be copied</param>
        protected DocxOcrProfileSettings(DocxOcrProfileSettings other)
            : base(other)
        {
            // Sets the remove picture options.
            RemovePictures = other.RemovePictures;

            // Sets the import line breaks
            LineBreaks = other.LineBreaks;

            // Sets the import page breaks option.
            PageBreaks = other.PageBreaks;

            // Sets output mode.
            OutputMode = other.OutputMode;

            // Sets the import bullets option.
            Bullets = other.Bullets;

            // Sets the import different color option
            CharColors = other.CharColors;

            // Sets the import scaling text option
            CharScaling = other.CharScaling;

            // Sets the import different space option
            CharSpacing = other.CharSpacing;

            //Sets the import cross reference option
            Crossrefs = other.Crossrefs;

            // Sets the import column break option.
            ColumnBreaks = other.ColumnBreaks;

            // Sets the consolidate page option.
            ConsolidatePages = other.ConsolidatePages;

            // Sets the drop cap option.
            DropCaps = other.DropCaps;

            // Sets the import field code option
            FieldCodes = other.FieldCodes;

            // Sets the import headers and footers option.
            HeadersFooters = other.HeadersFooters;

            // Sets the import page color option.
            PageColor = other.PageColor;

            // Sets the import rule lines option.
            RuleLines = other.RuleLines;

            // Sets import max page count for splitting.
            SplitMaxPages = other.SplitMaxPages;

            // Sets import max size for splitting.
            SplitMaxSize = other.SplitMaxSize;

            // Sets the import styles options.
            Styles = other.Styles;

            // Sets the import tables options.
            Tables = other.Tables;

            // Sets the import tab option.
            Tabs = other.Tabs;
        }

		/// <summary>
		/// Sets/gets whether to import pictures.
		/// </summary>
		public bool RemovePictures { get; set; }

		/// <summary>
		/// Sets/gets whether to import line breaks.
		/// </summary>
		public bool LineBreaks { get; set; }

		/// <summary>
		/// Sets/gets whether to import page breaks.
		/// </summary>
		public bool PageBreaks { get; set; }

		/// <summary>
		/// Sets/gets the format of Docx OCR output (OutputMode)
		/// </summary>
		public int OutputMode { get; set; }

		/// <summary>
		/// Sets/gets whether to import bullets.
		/// </summary>
		public bool Bullets { get; set; } = true;

		/// <summary>
		/// Sets/gets whether to import character colors.
		/// </summary>
		public bool CharColors { get; set; } = true;

		/// <summary>
		/// Sets/gets whether to import character scaling.
		/// </summary>
		public bool CharScaling { get; set; } = true;

		/// <summary>
		/// Sets/gets whether to import character spacing.
		/// </summary>
		public bool CharSpacing { get; set; } = true;

		/// <summary>
		/// Sets/gets whether to import cross-refererences.
		/// </summary>
		public bool Crossrefs { get; set; } = true;

		/// <summary>
		/// Sets/gets whether to import column breaks.
		/// </summary>
		public bool ColumnBreaks { get; set; }

		/// <summary>
		/// Sets/gets whether to consolidate pages.
		/// </summary>
		public bool ConsolidatePages { get; set; }

		/// <summary>
		/// Sets/gets whether to import drop caps.
		/// </summary>
		public bool DropCaps { get; set; } = true;

		/// <summary>
		/// Sets/gets whether to import field codes.
		/// </summary>
		public bool FieldCodes { get; set; } = true;

		/// <summary>
		/// Sets/gets whether to import headers and footers.
		/// </summary>
		public int HeadersFooters { get; set; }

		/// <summary>
		/// Sets/gets whether to import page colors.
		/// </summary>
		public bool PageColor { get; set; } = true;

		/// <summary>
		/// Sets/gets whether to import rule lines.
		/// </summary>
		public bool RuleLines { get; set; } = true;

		/// <summary>
		/// Sets/gets the set max page count for splitting
		/// </summary>
		public int SplitMaxPages { get; set; }

		/// <summary>
		/// Sets/gets the set max size for splitting
		/// </summary>
		public int SplitMaxSize { get; set; }

		/// <summary>
		/// Sets/gets whether to import styles.
		/// </summary>
		public bool Styles { get; set; } = true;

		/// <summary>
		/// Sets/gets whether to import tables.
		/// </summary>
		public int Tables { get; set; }

		/// <summary>
		/// Sets/gets whether to import the tabs of docx profile settings
		/// </summary>
		public bool Tabs { get; set; } = true;

		/// <summary>
		/// Overridden the <c>ToString()</c> method to return Name.
		/// </summary>
		/// <returns>Name</returns>
		public override string ToString()
		{
			// Name alone identifies a profile. Equals, GetHashCode and both CompareTo overloads
			// compare this string, so two Docx profiles with the same Name but different options
			// are equal.
			return this.Name;
		}

		/// <summary>
		/// Gets Hash code of this object based on Name.
		/// </summary>
		/// <returns>Name.GetHashCode()</returns>
		public override int GetHashCode()
		{
			// Name has no initializer, so it must be set before the profile is hashed, compared,
			// or stored in a dictionary or set.
			return this.ToString().GetHashCode();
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
				DocxOcrProfileSettings docxOcrProfileSettings = obj as DocxOcrProfileSettings;
				return this.Equals(docxOcrProfileSettings);
			}
		}

		/// <summary>
		/// Compares this Docx settings with another OcrEngine.
		/// </summary>
		/// <param name="other">The settings to compare to this settings.</param>
		/// <returns>True if equals; otherwise false.</returns>
		public bool Equals(DocxOcrProfileSettings other)
		{
			if (other == null)
			{
				return false;
			}
			else
			{
				// This comparison is ordinal, so names that differ only in case belong to
				// different profiles.
				return this.ToString().Equals(other.ToString());
			}
		}

		/// <summary>
		/// Compares this object with another <c>DocxOcrProfileSettings</c>.
		/// </summary>
		/// <param name="other">Another <c>DocxOcrProfileSettings</c> to compare with.</param>
		/// <returns>
		/// A signed number indicating the relative values of this instance and the <c>Name</c> property of the other.
		/// </returns>
		public int CompareTo(DocxOcrProfileSettings other)
		{
			if (other == null)
			{
				return 1;
			}
			else
			{
				// String.CompareTo uses the current culture, so the sort order follows that
				// culture's rules and can vary with it.
				return this.ToString().CompareTo(other.ToString());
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
				// An argument that isn't a Docx profile becomes null and is treated like null,
				// which returns 1 and sorts it before this instance.
				DocxOcrProfileSettings s = obj as DocxOcrProfileSettings;
				return CompareTo(s);
			}
		}

		/// <summary>
		/// Makes a copy of this <c>DocxOcrProfileSettings</c>.
		/// </summary>
		/// <returns>Copy of <c>this</c> object.</returns>
		public override object MakeCopy()
		{
			// The protected copy constructor copies each Docx option one by one. A new property
			// left out of it comes back at its initializer value in every copy. For example,
			// Bullets set to false would reappear as true in the copy.
			return new DocxOcrProfileSettings(this);
		}
	}
}
