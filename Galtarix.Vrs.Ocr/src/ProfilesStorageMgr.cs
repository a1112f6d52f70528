using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace Galtarix.Vrs.OcrProfile.Serialization
{
	/// <summary>
	/// Holds the stored OCR profiles of all four types in memory and loads and saves them as one
	/// XML file. Names are unique per type, compared without case. Changes reach the file only
	/// through SaveProfiles.
	/// </summary>
	public class ProfilesStorageMgr
	{
		private static XmlSerializer sm_oSerializer = new XmlSerializer(typeof(List<OcrProfileBase>));

		private List<OcrProfileBase> m_oProfiles = new List<OcrProfileBase>();

		/// <summary>
		/// The profile file, by default in the VRS folder under CommonApplicationData (the engine's
		/// licence folder), spelled as the console spells it: on Mono one folder may not stand
		/// under two casings.
		/// A host or test may point it elsewhere before loading.
		/// </summary>
		public static string ProfilesFilePath { get; set; } = Path.Combine(
			Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix", "VRS", "OcrProfiles.xml");

		public IEnumerable<DocxOcrProfile> DocxOcrProfiles { get { return m_oProfiles.OfType<DocxOcrProfile>(); } }
		public IEnumerable<PdfOcrProfile> PdfOcrProfiles { get { return m_oProfiles.OfType<PdfOcrProfile>(); } }
		public IEnumerable<PptxOcrProfile> PptxOcrProfiles { get { return m_oProfiles.OfType<PptxOcrProfile>(); } }
		public IEnumerable<XlsxOcrProfile> XlsxOcrProfiles { get { return m_oProfiles.OfType<XlsxOcrProfile>(); } }

		/// <summary>
		/// Adds a profile. Returns its position in the store (above 0), or -1 when the name is
		/// empty or already used for that type.
		/// </summary>
		public int Add(OcrProfileBase profile)
		{
			if (string.IsNullOrEmpty(profile.Name) || ProfileNameExists(profile.Name, profile.ProfileType))
			{
				return -1;
			}
			m_oProfiles.Add(profile);
			return m_oProfiles.Count;
		}

		public bool ProfileNameExists(string strProfileName, ProfileType profileType)
		{
			return m_oProfiles.Any(p => IsProfile(p, strProfileName, profileType));
		}

		public bool RemoveDocxOcrProfile(string strProfileName) { return Remove(strProfileName, ProfileType.Docx); }
		public bool RemovePdfOcrProfile(string strProfileName) { return Remove(strProfileName, ProfileType.Pdf); }
		public bool RemovePptxOcrProfile(string strProfileName) { return Remove(strProfileName, ProfileType.Pptx); }
		public bool RemoveXlsxOcrProfile(string strProfileName) { return Remove(strProfileName, ProfileType.Xlsx); }

		/// <summary>
		/// Reads the profile file. With no file yet, the store is empty. Throws when the file can't
		/// be read.
		/// </summary>
		public void LoadProfiles()
		{
			if (!File.Exists(ProfilesFilePath))
			{
				m_oProfiles = new List<OcrProfileBase>();
				return;
			}
			using (FileStream stream = File.OpenRead(ProfilesFilePath))
			{
				m_oProfiles = (List<OcrProfileBase>)sm_oSerializer.Deserialize(stream);
			}
		}

		/// <summary>
		/// Writes all profiles to the profile file, creating its folder. Throws when it can't.
		/// </summary>
		public void SaveProfiles()
		{
			Directory.CreateDirectory(Path.GetDirectoryName(ProfilesFilePath));
			using (FileStream stream = File.Create(ProfilesFilePath))
			{
				sm_oSerializer.Serialize(stream, m_oProfiles);
			}
		}

		private bool Remove(string strProfileName, ProfileType profileType)
		{
			return m_oProfiles.RemoveAll(p => IsProfile(p, strProfileName, profileType)) > 0;
		}

		private static bool IsProfile(OcrProfileBase profile, string strProfileName, ProfileType profileType)
		{
			return profile.ProfileType == profileType && string.Equals(profile.Name, strProfileName, StringComparison.OrdinalIgnoreCase);
		}
	}
}
