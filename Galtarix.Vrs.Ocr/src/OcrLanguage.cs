using System;
using System.Security.Cryptography;

namespace Galtarix.Vrs.Ocr
{
	/// <summary>
	/// Represents OCR language.
	/// </summary>
	public class OcrLanguage 
		: IOcrLanguage
		, IEquatable<OcrLanguage>
		, IComparable
		, IComparable<OcrLanguage>
	{
		/// <summary>
		/// The language name.
		/// </summary>
		public string Name { get; set; } = string.Empty;

		/// <summary>
		/// The language identification number. A unique number for each language supported.<br />
		/// This ID number value is used internally the OCR engine.
		/// </summary>
		public int LangID { get; set; }

		/// <summary>
		/// The description of the language. This value may not be
		/// applicable for all languages; in such cases this value will be set to string.Empty
		/// </summary>
		public string Description { get; set; } = string.Empty;

		/// <summary>
		/// This value will always be 1.
		/// </summary>
		public int ClassVersion { get; set; } = 1;

		/// <summary>
		/// Overridden the <c>ToString()</c> method to return Name.
		/// </summary>
		/// <returns>Name</returns>
		public override string ToString()
		{
			// Name is the sole identity. Equality, hash code and ordering all go through this
			// string, so LangID, Description and ClassVersion never affect them. Two entries with
			// the same Name but different LangID compare equal.
			return Name;
		}

		/// <summary>
		/// Gets Hash code of this object based on Name.
		/// </summary>
		/// <returns>Name.GetHashCode()</returns>
		public override int GetHashCode()
		{
			return ToString().GetHashCode();
		}

		/// <summary>
		/// Compares two objects.
		/// </summary>
		/// <param name="obj">The object to compare with.</param>
		/// <returns>True if objects are equal; otherwise false.</returns>
		public override bool Equals(Object obj)
		{
			if (obj == null)
			{
				return false;
			}
			else
			{
				OcrLanguage ocrLang = obj as OcrLanguage;
				// An object that isn't an OcrLanguage becomes null here and so compares unequal.
				return Equals(ocrLang);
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
				// Null, or an argument that isn't an OcrLanguage, sorts before this instance.
				return 1;
			}
			else
			{
				OcrLanguage ocrLang = obj as OcrLanguage;
				return CompareTo(ocrLang);
			}
		}

		/// <summary>
		/// Compares this object with another <c>OcrLanguage</c>.
		/// </summary>
		/// <param name="other">Another <c>OcrLanguage</c> to compare with.</param>
		/// <returns>
		/// A signed number indicating the relative values of this instance and the <c>Name</c> property of the other.
		/// </returns>
		public int CompareTo(OcrLanguage other)
		{
			if (other == null)
			{
				return 1;
			}
			else
			{
				// String.CompareTo compares under the current culture, whereas Equals compares
				// ordinally.
				return ToString().CompareTo(other.ToString());
			}
		}

		/// <summary>
		/// Equals to the <c>obj</c> object.
		/// </summary>
		/// <param name="other">The object to compare to this object.</param>
		/// <returns>True if equals; otherwise false.</returns>
		public bool Equals(OcrLanguage other)
		{
			if (other == null)
			{
				return false;
			}
			else
			{
				return ToString().Equals(other.ToString());
			}
		}

		/// <summary>
		/// Makes a copy of this <c>OcrLanguage</c>.
		/// </summary>
		/// <returns>Copy of <c>this</c> object.</returns>
		public object MakeCopy()
		{
			// This is a shallow copy. Every member is a string or an int, and strings are
			// immutable, so the copy shares nothing that can change.
			return MemberwiseClone();
		}
	}
}
