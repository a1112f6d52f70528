// Stand-in for the scanner configuration library (the native ScannerConfig.dll and its wrapper
// ScannerConfigUtils), which drives the scanner drivers and cannot be had here. It keeps the
// scanners, their sources, the defaults and the driver settings in the plain file ScannerConfig.txt
// beside the program (its first lines describe the format); no device is driven.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace Galtarix.VRS.Administration.Console.ScannerConfiguration
{
	public static class ScannerConfigUtils
	{
		public enum DisplayReason
		{
			Init,
			FilterChange,
			MfgChange
		}

		public enum ErrorCodes
		{
			scNoError = 0,
			scInvalidParameter = -1,
			scSourceNotFound = -3,
			scSourceExists = -4,
			scNoMoreDrivers = -5,
			scTooManySources = -181
		}

		/// <summary>
		/// The VRS support types of the drivers.
		/// </summary>
		public enum ScannerDriverType
		{
			NO_HARDWARE_DRIVER = 0,
			ISIS = 1,
			TWAIN = 2,
			SCSI = 3,
			SANE = 4,
			INFOLOB = 5,
			X100 = 6
		}

		/// <summary>
		/// The source types, numbered as the console's ScannerSourceType codes.
		/// </summary>
		public enum SourceType
		{
			ISIS_QC_LATER = 0,
			ISIS = 1,
			X100 = 2,
			SANE = 3,
			TWAIN_QC_LATER = 4,
			TWAIN = 5,
			TWAIN_QC_NOW = 6,
			TWAINEXTERN = 7,
			VRS_QC_NOW = 8,
			SANE_SCAN_LOG_FILE = 9,
			VRS_QC_LATER = 10,
			X100_SCAN_LOG_FILE = 11
		}

		private const int c_nMaxSources = 100;

		private static readonly string sm_strFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ScannerConfig.txt");
		private static Database sm_oOpen;
		private static int sm_nNextDriver;

		/// <summary>
		/// The hardware VRS (SCSI) scanners of Fujitsu in the database.
		/// </summary>
		public static string[] scannersPFU_HVRS = Load().Scanners
			.Where(oScanner => oScanner[1] == "Fujitsu" && oScanner[5] == ((int)ScannerDriverType.SCSI).ToString())
			.Select(oScanner => oScanner[0]).ToArray();

		#region Database

		/// <summary>
		/// The file's entries by kind, each split into its fields after the kind; the comment
		/// lines at its top are kept.
		/// </summary>
		private class Database
		{
			public readonly List<string> Comments = new List<string>();
			public readonly List<string[]> Scanners = new List<string[]>();
			public readonly List<string[]> Sources = new List<string[]>();
			public readonly Dictionary<string, string> DefaultSources = new Dictionary<string, string>();
			public readonly Dictionary<string, string> Twain = new Dictionary<string, string>();
			public string DefaultScanner = string.Empty;

			public string[] FindSource(string strSource)
			{
				return Sources.FirstOrDefault(oSource => oSource[1].Equals(strSource, StringComparison.OrdinalIgnoreCase));
			}

			public string[] FindSource(string strScanner, string strSource)
			{
				return Sources.FirstOrDefault(oSource => oSource[0] == strScanner && oSource[1] == strSource);
			}
		}

		private static Database Load()
		{
			Database oData = new Database();
			foreach (string strLine in File.Exists(sm_strFile) ? File.ReadAllLines(sm_strFile) : new string[0])
			{
				string[] astrFields = strLine.Split('|');
				string[] astrValues = astrFields.Skip(1).ToArray();
				switch (astrFields[0])
				{
					case "Scanner": oData.Scanners.Add(astrValues); break;
					case "Source": oData.Sources.Add(astrValues); break;
					case "DefaultSource": oData.DefaultSources[astrValues[0]] = astrValues[1]; break;
					case "Twain": oData.Twain[astrValues[0]] = astrValues[1]; break;
					case "Default": oData.DefaultScanner = astrValues[0]; break;
					default:
						if (strLine.StartsWith("#"))
							oData.Comments.Add(strLine);
						break;
				}
			}
			return oData;
		}

		private static int Save(Database oData)
		{
			List<string> oLines = new List<string>(oData.Comments);
			oLines.AddRange(oData.Scanners.Select(astrValues => "Scanner|" + string.Join("|", astrValues)));
			oLines.AddRange(oData.Sources.Select(astrValues => "Source|" + string.Join("|", astrValues)));
			oLines.AddRange(oData.DefaultSources.Select(oPair => "DefaultSource|" + oPair.Key + "|" + oPair.Value));
			oLines.AddRange(oData.Twain.Select(oPair => "Twain|" + oPair.Key + "|" + oPair.Value));
			if (oData.DefaultScanner.Length > 0)
				oLines.Add("Default|" + oData.DefaultScanner);
			File.WriteAllLines(sm_strFile, oLines);
			return (int)ErrorCodes.scNoError;
		}

		/// <summary>
		/// Puts the text into a buffer of the given size, cut to leave room for the terminator.
		/// </summary>
		private static void Fill(StringBuilder sb, int nSize, string strValue)
		{
			sb.Length = 0;
			sb.Append(strValue.Length < nSize ? strValue : strValue.Substring(0, Math.Max(nSize - 1, 0)));
		}

		#endregion

		#region Scanner list

		public static int ScannerConfig_Open()
		{
			sm_oOpen = Load();
			return (int)ErrorCodes.scNoError;
		}

		/// <summary>
		/// Reads the scanner list again.
		/// </summary>
		public static int ScannerConfig_UpdateScannerList()
		{
			return ScannerConfig_Open();
		}

		public static int ScannerConfig_Close()
		{
			sm_oOpen = null;
			return (int)ErrorCodes.scNoError;
		}

		/// <summary>
		/// Gives the first driver's scanner, or the next one; scNoMoreDrivers after the last.
		/// </summary>
		public static int ScannerConfig_GetDriverInfo(bool bFirst, StringBuilder sbDriver, int nDriverSize, StringBuilder sbManufacturer, int nManufacturerSize,
			StringBuilder sbName, int nNameSize, out int nInstalled, out int nCertified, out int nVrsSupportType)
		{
			nInstalled = nCertified = nVrsSupportType = 0;
			Database oData = sm_oOpen ?? Load();
			sm_nNextDriver = bFirst ? 0 : sm_nNextDriver;
			if (sm_nNextDriver >= oData.Scanners.Count)
				return (int)ErrorCodes.scNoMoreDrivers;

			string[] astrScanner = oData.Scanners[sm_nNextDriver++];
			Fill(sbName, nNameSize, astrScanner[0]);
			Fill(sbManufacturer, nManufacturerSize, astrScanner[1]);
			Fill(sbDriver, nDriverSize, astrScanner[2]);
			nInstalled = int.Parse(astrScanner[3]);
			nCertified = int.Parse(astrScanner[4]);
			nVrsSupportType = int.Parse(astrScanner[5]);
			return (int)ErrorCodes.scNoError;
		}

		/// <summary>
		/// 1 while the database lists VRS certified scanners, else 0.
		/// </summary>
		public static int ScannerConfig_CertifiedListExists()
		{
			return Load().Scanners.Any(astrScanner => astrScanner[4] == "1") ? 1 : 0;
		}

		/// <summary>
		/// The names of the VRS certified scanners, each ended by a NUL; nSize goes in as the
		/// buffer's size and comes back as the bytes filled. The database keeps no OEM lists, so
		/// every OEM gets the whole certified list.
		/// </summary>
		public static int ScannerConfig_GetVRSScannerList(string strReserved, bool bReserved, string strOEM, byte[] abNames, ref int nSize)
		{
			byte[] abList = Encoding.Default.GetBytes(string.Concat(Load().Scanners.Where(astrScanner => astrScanner[4] == "1").Select(astrScanner => astrScanner[0] + "\0")));
			if (abList.Length > nSize)
			{
				nSize = 0;
				return (int)ErrorCodes.scInvalidParameter;
			}
			abList.CopyTo(abNames, 0);
			nSize = abList.Length;
			return (int)ErrorCodes.scNoError;
		}

		#endregion

		#region Default scanner

		/// <summary>
		/// The default scanner's name, empty while there is none.
		/// </summary>
		public static int ScannerConfig_GetDefaultScanner(StringBuilder sbScanner, int nSize)
		{
			Fill(sbScanner, nSize, Load().DefaultScanner);
			return (int)ErrorCodes.scNoError;
		}

		public static int ScannerConfig_ResetDefaultScanner()
		{
			Database oData = Load();
			oData.DefaultScanner = string.Empty;
			return Save(oData);
		}

		/// <summary>
		/// Makes the scanner the default one.
		/// </summary>
		public static int ScannerConfig_ConfigScanner(string strScanner, string strDriver, int nScanType, int nReserved, bool bReserved)
		{
			if (string.IsNullOrEmpty(strScanner))
				return (int)ErrorCodes.scInvalidParameter;

			Database oData = Load();
			oData.DefaultScanner = strScanner;
			return Save(oData);
		}

		/// <summary>
		/// As ScannerConfig_ConfigScanner, for the capture product's own scanner setting.
		/// </summary>
		public static int ScannerConfig_ConfigScanner_ForAscent(string strScanner, string strDriver, int nScanType, int nReserved, bool bReserved)
		{
			return ScannerConfig_ConfigScanner(strScanner, strDriver, nScanType, nReserved, bReserved);
		}

		#endregion

		#region Sources

		/// <summary>
		/// 1 when the scanner has sources, else 0.
		/// </summary>
		public static int ScannerConfig_DeviceHasSources(string strScanner)
		{
			return Load().Sources.Any(astrSource => astrSource[0] == strScanner) ? 1 : 0;
		}

		/// <summary>
		/// The scanner's source names and their types, each list joined by ';'. More sources than
		/// fit give scTooManySources with the lists cut.
		/// </summary>
		public static int ScannerConfig_GetScannerSources(string strScanner, StringBuilder sbSources, int nSourcesSize, StringBuilder sbTypes, int nTypesSize)
		{
			List<string[]> oSources = Load().Sources.Where(astrSource => astrSource[0] == strScanner).ToList();
			string strSources = string.Join(";", oSources.Select(astrSource => astrSource[1]));
			string strTypes = string.Join(";", oSources.Select(astrSource => astrSource[2]));
			Fill(sbSources, nSourcesSize, strSources);
			Fill(sbTypes, nTypesSize, strTypes);
			return oSources.Count > c_nMaxSources || strSources.Length >= nSourcesSize || strTypes.Length >= nTypesSize
				? (int)ErrorCodes.scTooManySources : (int)ErrorCodes.scNoError;
		}

		public static int ScannerConfig_GetScannerDefaultSource(string strScanner, StringBuilder sbSource, int nSize)
		{
			string strSource;
			Fill(sbSource, nSize, Load().DefaultSources.TryGetValue(strScanner, out strSource) ? strSource : string.Empty);
			return (int)ErrorCodes.scNoError;
		}

		public static int ScannerConfig_SetScannerDefaultSource(string strScanner, string strSource)
		{
			Database oData = Load();
			if (oData.FindSource(strScanner, strSource) == null)
				return (int)ErrorCodes.scSourceNotFound;

			oData.DefaultSources[strScanner] = strSource;
			return Save(oData);
		}

		/// <summary>
		/// 1 when a source of that name exists on any scanner, with the scanner's name, else 0.
		/// </summary>
		public static int ScannerConfig_SourceExists(string strSource, StringBuilder sbScanner, int nSize)
		{
			string[] astrSource = Load().FindSource(strSource);
			Fill(sbScanner, nSize, astrSource == null ? string.Empty : astrSource[0]);
			return astrSource == null ? 0 : 1;
		}

		/// <summary>
		/// Adds a source with the default formatting: no width alignment, 8 bytes pad, quality 82
		/// and TIFF-JPEG. Source names are unique over all scanners.
		/// </summary>
		public static int ScannerConfig_CreateSource(string strScanner, string strSource, string strDriver, int nSourceType, int nCertified)
		{
			Database oData = Load();
			int nResult = AddSource(oData, strScanner, strSource, nSourceType);
			return nResult == (int)ErrorCodes.scNoError ? Save(oData) : nResult;
		}

		private static int AddSource(Database oData, string strScanner, string strSource, int nSourceType)
		{
			if (string.IsNullOrWhiteSpace(strSource) || nSourceType < 0 || strSource.IndexOfAny(new[] { '|', ';' }) >= 0)
				return (int)ErrorCodes.scInvalidParameter;
			if (oData.FindSource(strSource) != null)
				return (int)ErrorCodes.scSourceExists;

			oData.Sources.Add(new[] { strScanner, strSource, nSourceType.ToString(), "0", "1", "82", "0" });
			return (int)ErrorCodes.scNoError;
		}

		/// <summary>
		/// Removes the source; a default source leaves its scanner without one.
		/// </summary>
		public static int ScannerConfig_DeleteSource(string strScanner, string strSource)
		{
			Database oData = Load();
			if (!oData.Sources.Remove(oData.FindSource(strScanner, strSource)))
				return (int)ErrorCodes.scSourceNotFound;

			string strDefault;
			if (oData.DefaultSources.TryGetValue(strScanner, out strDefault) && strDefault == strSource)
				oData.DefaultSources.Remove(strScanner);
			return Save(oData);
		}

		/// <summary>
		/// Adds the standard sources of the scanner's driver type that it does not have yet:
		/// one a source type, named after the scanner and the type. The first one becomes the
		/// default source when the scanner has none. A device that is not in the database, as
		/// File Import, gets the import source.
		/// </summary>
		public static int ScannerConfig_CreateStandardSources(string strScanner, string strDriver)
		{
			Database oData = Load();
			string[] astrScanner = oData.Scanners.FirstOrDefault(astrValues => astrValues[0] == strScanner);
			ScannerDriverType eDriverType = astrScanner == null ? ScannerDriverType.NO_HARDWARE_DRIVER : (ScannerDriverType)int.Parse(astrScanner[5]);
			foreach (SourceType eType in GetStandardSourceTypes(eDriverType))
			{
				string strSource = strScanner + " - " + eType.ToString().Replace('_', ' ');
				if (oData.FindSource(strScanner, strSource) == null)
				{
					int nResult = AddSource(oData, strScanner, strSource, (int)eType);
					if (nResult != (int)ErrorCodes.scNoError)
						return nResult;
				}
				if (!oData.DefaultSources.ContainsKey(strScanner))
					oData.DefaultSources[strScanner] = strSource;
			}
			return Save(oData);
		}

		/// <summary>
		/// Puts the scanner's sources back to its standard sources.
		/// </summary>
		public static int ScannerConfig_RestoreDefaults(string strScanner, string strDriver)
		{
			Database oData = Load();
			oData.Sources.RemoveAll(astrSource => astrSource[0] == strScanner);
			oData.DefaultSources.Remove(strScanner);
			Save(oData);
			return ScannerConfig_CreateStandardSources(strScanner, strDriver);
		}

		private static SourceType[] GetStandardSourceTypes(ScannerDriverType eDriverType)
		{
			switch (eDriverType)
			{
				case ScannerDriverType.ISIS: return new[] { SourceType.ISIS, SourceType.ISIS_QC_LATER };
				case ScannerDriverType.TWAIN: return new[] { SourceType.TWAIN, SourceType.TWAIN_QC_LATER };
				case ScannerDriverType.INFOLOB: return new[] { SourceType.TWAIN };
				case ScannerDriverType.SANE: return new[] { SourceType.SANE, SourceType.VRS_QC_LATER };
				case ScannerDriverType.SCSI: return new[] { SourceType.VRS_QC_NOW };
				case ScannerDriverType.X100: return new[] { SourceType.X100 };
				default: return new[] { SourceType.VRS_QC_LATER };
			}
		}

		public static int ScannerConfig_GetSourceProperties(string strScanner, string strSource, out int nSourceType, out int nWidthAlignment, out int nPad,
			out int nQuality, out int nTiffJpegStyle)
		{
			string[] astrSource = Load().FindSource(strScanner, strSource);
			int[] anValues = astrSource == null ? new int[5] : astrSource.Skip(2).Select(int.Parse).ToArray();
			nSourceType = anValues[0];
			nWidthAlignment = anValues[1];
			nPad = anValues[2];
			nQuality = anValues[3];
			nTiffJpegStyle = anValues[4];
			return astrSource == null ? (int)ErrorCodes.scSourceNotFound : (int)ErrorCodes.scNoError;
		}

		public static int ScannerConfig_SetSourceProperties(string strScanner, string strSource, int nWidthAlignment, int nPad, int nQuality, int nTiffJpegStyle)
		{
			Database oData = Load();
			string[] astrSource = oData.FindSource(strScanner, strSource);
			if (astrSource == null)
				return (int)ErrorCodes.scSourceNotFound;

			new[] { nWidthAlignment, nPad, nQuality, nTiffJpegStyle }.Select(n => n.ToString()).ToArray().CopyTo(astrSource, 3);
			return Save(oData);
		}

		/// <summary>
		/// Whether the driver's sources show the TWAIN interface (1) or not (0, also the start).
		/// </summary>
		public static int ScannerConfig_GetSourceProperty_TwainSourceEnable(string strDriver, out int nEnable)
		{
			string strEnable;
			nEnable = Load().Twain.TryGetValue(strDriver, out strEnable) ? int.Parse(strEnable) : 0;
			return (int)ErrorCodes.scNoError;
		}

		public static int ScannerConfig_SetSourceProperty_TwainSourceEnable(string strDriver, int nEnable)
		{
			Database oData = Load();
			oData.Twain[strDriver] = nEnable.ToString();
			return Save(oData);
		}

		#endregion

		#region Profile strings

		/// <summary>
		/// Reads a key of a section of an INI file into the buffer, or the default when it is not
		/// there; nRead gives the characters read. Non-zero when the file cannot be read.
		/// </summary>
		public static int KCLGetProfileStringEx(string strSection, string strKey, string strDefault, StringBuilder sbValue, int nSize, string strFile, out int nRead)
		{
			string strValue = strDefault;
			try
			{
				strValue = ReadIni(strFile).Where(oEntry => oEntry.Item1 == strSection && oEntry.Item2 == strKey).Select(oEntry => oEntry.Item3).DefaultIfEmpty(strDefault).Last();
			}
			catch (IOException)
			{
				nRead = 0;
				return (int)ErrorCodes.scInvalidParameter;
			}
			Fill(sbValue, nSize, strValue.Trim());
			nRead = sbValue.Length;
			return (int)ErrorCodes.scNoError;
		}

		/// <summary>
		/// Writes a key of a section of an INI file, adding the section or the file as needed.
		/// </summary>
		public static int KCLSetProfileString(string strSection, string strKey, string strValue, string strFile)
		{
			List<Tuple<string, string, string>> oEntries = File.Exists(strFile) ? ReadIni(strFile) : new List<Tuple<string, string, string>>();
			oEntries.RemoveAll(oEntry => oEntry.Item1 == strSection && oEntry.Item2 == strKey);
			oEntries.Add(Tuple.Create(strSection, strKey, strValue));
			File.WriteAllLines(strFile, oEntries.GroupBy(oEntry => oEntry.Item1)
				.SelectMany(oSection => new[] { "[" + oSection.Key + "]" }.Concat(oSection.Select(oEntry => oEntry.Item2 + "=" + oEntry.Item3))));
			return (int)ErrorCodes.scNoError;
		}

		/// <summary>
		/// The file's keys as (section, key, value).
		/// </summary>
		private static List<Tuple<string, string, string>> ReadIni(string strFile)
		{
			List<Tuple<string, string, string>> oEntries = new List<Tuple<string, string, string>>();
			string strSection = string.Empty;
			foreach (string strLine in File.ReadAllLines(strFile).Select(strText => strText.Trim()))
			{
				int nEquals = strLine.IndexOf('=');
				if (strLine.StartsWith("[") && strLine.EndsWith("]"))
					strSection = strLine.Substring(1, strLine.Length - 2);
				else if (nEquals > 0)
					oEntries.Add(Tuple.Create(strSection, strLine.Substring(0, nEquals), strLine.Substring(nEquals + 1)));
			}
			return oEntries;
		}

		#endregion
	}
}
