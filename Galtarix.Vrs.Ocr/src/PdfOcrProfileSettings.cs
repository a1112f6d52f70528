using System;
using System.Security.Cryptography;

namespace Galtarix.Vrs.Ocr
{
	/// <summary>
	/// Represents OCR PDF profile settings.
	/// </summary>
	public class PdfOcrProfileSettings 
		: OcrEngineSettings
		, IOcrEngineSettings
		, IPdfOcrProfileSettings
		, IEquatable<PdfOcrProfileSettings>
		, IComparable
		, IComparable<PdfOcrProfileSettings>
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="PdfOcrProfileSettings"/> class.
		/// </summary>
		public PdfOcrProfileSettings()
		{
			// Fixing ProfileType to Pdf lets the profile kind be read through the
			// OcrEngineSettings base. The Pdf-specific options have no initializers except the
			// passwords, so every flag starts false, every number starts at 0 and both passwords
			// start as empty strings.
			ProfileType = ProfileType.Pdf;
		}

        /// <summary>
        /// Constructs object using other object
        /// </summary>
        /// <param name="other">object to be copied</param>
        protected PdfOcrProfileSettings(PdfOcrProfileSettings other)
            : base(other)
        {
			// Sets the Allow Copy Extract.
			AllowCopyExtract = other.AllowCopyExtract;

            // Sets the Allow Modify.
            AllowModify = other.AllowModify;

            // Sets the Allow Print.
            AllowPrint = other.AllowPrint;

            // Sets the pass word.
            OpenPassword = string.Copy(other.OpenPassword);

            // Sets the permission password.
            PermissionPassword = string.Copy(other.PermissionPassword);

            // Sets the pdf compatibility.
            Compatibility = other.Compatibility;

            // Sets the image color.
            PictureColor = other.PictureColor;

            // Sets the color image quality.
            ColorImageQuality = other.ColorImageQuality;

            // Sets the compression method for black and white output.
            BlackAndWhiteCompression = other.BlackAndWhiteCompression;

            // Sets the compression method for color and grayscale output.
            ColorAndGrayscaleCompression = other.ColorAndGrayscaleCompression;

            // Sets the content of output pdf.
            PageContent = other.PageContent;

            // Sets the security mode.
            SecurityMode = other.SecurityMode;

        }

		/// <summary>
		/// Sets/gets whether the document can be copied or extracted using this profile.<br/>
		/// true means the document can be copied or extracted. Otherwise false.
		/// </summary>
		public bool AllowCopyExtract { get; set; }

		/// <summary>
		/// Sets/gets whether the document can be modified using this profile.<br/>
		/// true means the document can be modified. Otherwise false.
		/// </summary>
		public bool AllowModify { get; set; }

		/// <summary>
		/// Sets/gets whether the document can be printed using this profile.<br/>
		/// true means the document can be printed. Otherwise false.
		/// </summary>
		public bool AllowPrint { get; set; }

        /// <summary>
        /// Sets/gets the open password.
        /// </summary>
        public string OpenPassword { get; set; } = string.Empty;

        /// <summary>
        /// Sets/gets the permission password.
        /// </summary>
        public string PermissionPassword { get; set; } = string.Empty;

		/// <summary>
		/// Sets/gets the Pdf Compatibility(Compatibility) of Pdf OCR profile settings.
		/// </summary>
		public int Compatibility { get; set; }

		/// <summary>
		/// Sets/gets the picture color(PictureColor) of the Pdf profile settings.
		/// </summary>
		public int PictureColor { get; set; }

		/// <summary>
		/// Sets/gets the image quality of the Pdf profile settings.
		/// </summary>
		public int ColorImageQuality { get; set; }

		/// <summary>
		/// Sets/gets the compression method for black and white output.
		/// </summary>
		public int BlackAndWhiteCompression { get; set; }

		/// <summary>
		/// Sets/gets the compression method for color and grayscale output.
		/// </summary>
		public int ColorAndGrayscaleCompression { get; set; }

        /// <summary>
        /// Sets/gets the content of the Pdf file.
        /// <ul type="disc">
        /// <li>ContentText: The content is separated into three layers for .    mostly mixed content (slow). Recommended for final documents.</li>
        /// <li>ContentPrecise: The page background is internally converted to     an image, while text and graphics are drawn separately (moderate).     Recommended for reports and charts</li>
        /// <li>ContentExact: The page background is internally converted to an image     while text and graphics are drawn separately (fast). Recommended for     multiple PDF files containing relatively small amounts of data.    </li>
        /// <li>ContentRecognition: Places the background behind the OCRed text.    </li>
        ///</ul>
        /// </summary>
        public int PageContent { get; set; }

        /// <summary>
        /// <para>Sets/gets the security mode.</para>
        /// <list type="bullet">
        ///     <item>
        ///         <description>
        ///             None: No copy protection - file remains unchanged.
        ///         </description>
        ///     </item>
        ///     <item>
        ///         <description>
        ///             Encrypted: Encrypted document.
        ///             false, Password protects document and restricts content.
        ///         </description>
        ///     </item>
        ///     <item>
        ///         <description>
        ///             EncryptedRequiredPassword: Encrypted document, password required.
        ///             true, Password protects document and restricts content.
        ///         </description>
        ///     </item>
        ///     <item>
        ///         <description>
        ///             Signed: Requires manual action to recognize document.
        ///         </description>
        ///     </item>
        /// </list>
        /// </summary>
		public int SecurityMode { get; set; }

		/// <summary>
		/// Overridden the <c>ToString()</c> method to return Name.
		/// </summary>
		/// <returns>Name</returns>
		public override string ToString()
		{
			// Name alone identifies a profile. Equals, GetHashCode and both CompareTo overloads
			// compare this string, so a profile with passwords and one without compare equal when
			// their names match.
			return this.Name;
		}

		/// <summary>
		/// Gets Hash code of this object based on the string conversion.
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
				PdfOcrProfileSettings pdfOcrProfileSettings = obj as PdfOcrProfileSettings;
				return this.Equals(pdfOcrProfileSettings);
			}
		}

		/// <summary>
		/// Compares this Pdf settings with another OcrEngine.
		/// </summary>
		/// <param name="other">The settings to compare to this settings.</param>
		/// <returns>True if equals; otherwise false.</returns>
		public bool Equals(PdfOcrProfileSettings other)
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
		/// Compares this object with another <c>PdfOcrProfileSettings</c>.
		/// </summary>
		/// <param name="other">Another <c>PdfOcrProfileSettings</c> to compare with.</param>
		/// <returns>
		/// A signed number indicating the relative values of this instance and the <c>Name</c> property of the other.
		/// </returns>
		public int CompareTo(PdfOcrProfileSettings other)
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
				// An argument that isn't a Pdf profile becomes null and is treated like null,
				// which returns 1 and sorts it before this instance.
				PdfOcrProfileSettings s = obj as PdfOcrProfileSettings;
				return CompareTo(s);
			}
		}

		/// <summary>
		/// Makes a copy of this <c>PdfOcrProfileSettings</c>.
		/// </summary>
		/// <returns>Copy of <c>this</c> object.</returns>
		public override object MakeCopy()
		{
			// The protected copy constructor copies each Pdf option one by one and gives the copy
			// its own password string instances through string.Copy. Because string.Copy does not
			// accept null, both passwords must be non-null when a copy is made. A new property
			// left out of that constructor comes back at its default in every copy. For example, a
			// SecurityMode of 2 would reappear as 0.
			return new PdfOcrProfileSettings(this);
		}
	}
}
