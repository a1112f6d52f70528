/*
 * Keeps an in-memory catalogue of scanner drivers grouped by manufacturer, filled either from a
 * native scanner-configuration layer or from a persisted profile file. Refresh opens the native
 * layer, asks it to update its list, pulls drivers one at a time into ScannerInfo objects and
 * files each one under a Manufacturer that it finds or creates by name. It then sorts the
 * manufacturers, and the scanners within each, by name. Serialize and Deserialize move the same
 * catalogue to and from numbered keys in a "Scanners" section, with ScannerInfo.ToString and Parse
 * as the line format. Every list method shares m_MfgList, which stays null until the first
 * manufacturer is added.
 */
using System;
using System.IO;
using System.Collections;
using System.Text;
using System.Windows.Forms;
using Galtarix.VRS.Administration.Console.ScannerConfiguration.Properties;
using System.Resources;

namespace Galtarix.VRS.Administration.Console.ScannerConfiguration
{
    public class ScannerData
    {
        /// <summary>
        /// The TIFF-JPEG styles of a source.
        /// </summary>
        public enum ScannerConstants { JPEG_TIFFW, JPEG_JFIF, TIFF }

        #region Member data

        /// <summary>
        /// Manufacturer objects, each owning its scanners; null until AddManufacturer first runs,
        /// so every reader checks for null before use.
        /// </summary>
        private ArrayList m_MfgList;
        /// <summary>
        /// Set to true here and never changed in this class, so Serialize returns without writing
        /// and BuildList always rebuilds from the native layer.
        /// </summary>
        private bool c_NoPersist = true;

        #endregion

        #region Class Manufacturer

        /// <summary>
        /// Groups the ScannerInfo entries that share one manufacturer name; the name is fixed at
        /// construction and used for lookup and sorting.
        /// </summary>
        public class Manufacturer : IComparable
        {
            private string m_strMfgName;
            private ArrayList m_Scanners;

            public int CompareTo(object obj)
            {
                // A null argument fails the is test, so it raises ArgumentException rather than
                // sorting first.
                if (obj is Manufacturer)
                {
                    Manufacturer mfg2 = obj as Manufacturer;
                    // Calls the typed overload below; string.CompareTo is culture-sensitive, and a
                    // null Name on this side throws NullReferenceException.
                    return this.Name.CompareTo(mfg2.Name);
                }
                else
                {
                    throw new ArgumentException(Resources.Exception_ObjectNotManufacturer);
                }

            }

            public int CompareTo(Manufacturer mfg2)
            {
                return this.Name.CompareTo(mfg2.Name);
            }

            public string Name
            {
                get
                {
                    return m_strMfgName;
                }
            }
            public ArrayList ScannerList
            {
                get
                {
                    return m_Scanners;
                }
            }

            public Manufacturer(string name)
            {
                m_strMfgName = name;
                // The scanner list is created up front, so ScannerList is never null for a
                // constructed Manufacturer.
                m_Scanners = new ArrayList();
            }
            /// <summary>
            /// Leaves Name null; such an instance throws when it is sorted, and it can only be
            /// matched by a lookup for a null name.
            /// </summary>
            public Manufacturer()
                : this(null)
            {
            }

            public void AddScanner(ScannerInfo ci)
            {
                // Adds without checking for duplicates or order; Sort puts the list in order after
                // a refresh.
                m_Scanners.Add(ci);
            }

        }
        #endregion

        #region Class ManufacturerComparer

        //Compares to Manufacturer Objects

        public class ManufacturerComparer : IComparer
        {

            /// <summary>
            /// Used by Sort; both arguments must be Manufacturer instances, and a null or any other
            /// type gives ArgumentException, so the list must hold nothing else.
            /// </summary>
            public int Compare(object x, object y)
            {
                Manufacturer mfg1 = x is Manufacturer ? x as Manufacturer : null;
                Manufacturer mfg2 = y is Manufacturer ? y as Manufacturer : null;
                if ((mfg1 == null) || (mfg2 == null))
                {
                    throw new ArgumentException(Resources.Exception_ObjectNotManufacturer);
                }
                return mfg1.CompareTo(mfg2);
            }
        }

        #endregion

        #region Class ScannerInfo

        //Stores Information about attached scanners.

        public class ScannerInfo : IComparable
        {
            #region Member Data

            private string m_strMfg;
            private string m_strName;
            private string m_strDriver;
            private bool m_bVRSCertified;
            private bool m_bDriverInstalled;
            #endregion

            #region Comparison

            public int CompareTo(object obj)
            {
                if (obj is ScannerInfo)
                {
                    ScannerInfo si2 = obj as ScannerInfo;
                    return this.Name.CompareTo(si2.Name);
                }
                else
                {
                    throw new ArgumentException(Resources.Exception_ObjectNotScannerInfo);
                }

            }

            public int CompareTo(ScannerInfo si2)
            {
                return this.Name.CompareTo(si2.Name);
            }
            #endregion

            #region supported types of scanner
            /// <summary>
            /// -1 means no recognised support type; Parse also falls back to it for any value it
            /// doesn't accept.
            /// </summary>
            private int m_nVrsSupportType = -1;
            #endregion

            #region Constructors

            public ScannerInfo()
            {
                // Default constructor

            }

            #endregion
            #region Serialization


            /// <summary>
            /// Builds the one-line record that Serialize stores and Parse reads back, as key=value
            /// pairs joined by '$' with no trailing '$'. Note that the Name key carries the driver
            /// and PrettyName carries the display name. Example: driver "drv", type 2, manufacturer
            /// "X", name "Y", certified, not installed gives
            /// "Name=drv$Type=2$Mfg=X$PrettyName=Y$VRSCert=Yes$Installed=No". A null string field
            /// appends as empty.
            /// </summary>
            public override string ToString()
            {
                StringBuilder SerString = new StringBuilder("Name=" + m_strDriver +"$");
                SerString.Append("Type=");
                SerString.Append(m_nVrsSupportType);
                SerString.Append("$");
                SerString.Append("Mfg=" + m_strMfg + "$");
                SerString.Append("PrettyName=" + m_strName + "$");

                SerString.Append("VRSCert=");
                if (m_bVRSCertified)
                {
                    SerString.Append("Yes");
                }
                else
                {
                    SerString.Append("No");
                }
                SerString.Append("$");

                SerString.Append("Installed=");
                if (m_bDriverInstalled)
                {
                    SerString.Append("Yes");
                }
                else
                {
                    SerString.Append("No");
                }

                return SerString.ToString();
            }

            /// <summary>
            /// Fills only the fields whose keys appear, so absent keys leave their current values.
            /// Values must not contain '$' or '=', because both characters split tokens and would
            /// shift keys and values out of step.
            /// </summary>
            public void Parse(string s)
            {
                // Example: "Name=drv$Type=2" splits into ["Name","drv","Type","2"]. Each known key
                // consumes the next token as its value, and a key in the last slot has no value
                // and changes nothing.
                string[] valList = s.Split('$', '=');
                //the above array alternates between the key and the value

                for (int i = 0; i < valList.Length; i++)
                {

                    // Tokens that match no key, such as values already passed or unknown keys,
                    // fall through and are skipped one at a time.
                    switch (valList[i])
                    {
                        case "Name":
                            {					//driver name
                                i++;
                                if (i < valList.Length)
                                {
                                    m_strDriver = valList[i];
                                }
                                break;
                            }
                        case "Type":
                            {					//vrs support type
                                i++;
                                if (i < valList.Length)
                                {
                                    string typeVal = valList[i];
                                    // Only the exact strings "1" to "6" are accepted; any other
                                    // text, including "7" or a blank, sets -1.
                                    switch (typeVal)
                                    {
                                        case "1":
                                            {
                                                m_nVrsSupportType = 1;
                                                break;
                                            }
                                        case "2":
                                            {
                                                m_nVrsSupportType = 2;
                                                break;
                                            }
                                        case "3":
                                            {
                                                m_nVrsSupportType = 3;
                                                break;
                                            }
                                        case "4":
                                            {
                                                m_nVrsSupportType = 4;
                                                break;
                                            }
                                        case "5":
                                            {
                                                m_nVrsSupportType = 5;
                                                break;
                                            }
                                        case "6":
                                            {
                                                m_nVrsSupportType = 6;
                                                break;
                                            }
                                        default:
                                            {
                                                m_nVrsSupportType = -1;
                                                break;
                                            }
                                    }
                                }
                                break;
                            }
                        case "Mfg":
                            {					//manufacturer name
                                i++;
                                if (i < valList.Length)
                                {
                                    m_strMfg = valList[i];
                                }
                                break;
                            }
                        case "PrettyName":
                            {					//scanner name
                                i++;
                                if (i < valList.Length)
                                {
                                    m_strName = valList[i];
                                }
                                break;
                            }
                        case "VRSCert":
                            {					//VRS Certified
                                i++;
                                if (i < valList.Length)
                                {
                                    // The comparison is ordinal and exact, so "yes" or "YES" reads
                                    // back as false.
                                    m_bVRSCertified = ("Yes" == valList[i]);
                                }
                                break;
                            }
                        case "Installed":
                            {					//Driver Installed
                                i++;
                                if (i < valList.Length)
                                {
                                    m_bDriverInstalled = ("Yes" == valList[i]);
                                }
                                break;
                            }
                    }
                }
            }

            #endregion

            #region Properties

            public string Manufacturer
            {
                get
                {
                    return m_strMfg;
                }
                set
                {
                    m_strMfg = value;
                }
            }
            public string Name
            {
                get
                {
                    return m_strName;
                }
                set
                {
                    m_strName = value;
                }
            }
            public string Driver
            {
                get
                {
                    return m_strDriver;
                }
                set
                {
                    m_strDriver = value;
                }
            }
            public bool VRSCertified
            {
                get
                {
                    return m_bVRSCertified;
                }
                set
                {
                    m_bVRSCertified = value;
                }
            }
            public bool DriverInstalled
            {
                get
                {
                    return m_bDriverInstalled;
                }
                set
                {
                    m_bDriverInstalled = value;
                }
            }

            public int VrsSupportType
            {
                get { return m_nVrsSupportType; }
                set { m_nVrsSupportType = value; }
            }
            #endregion
        }
        #endregion

        #region Class FileImport

        //Stores information about a dummy scanner used to import a file as if it had been scanned.
        public class FileImport : ScannerInfo
        {
            public FileImport()
            {
                Name = "File Import";
                Driver = "disk.kpm";
                this.Manufacturer = "Galtarix";
                VRSCertified = true;
                DriverInstalled = true;				//always installed
                this.VrsSupportType = 7;
            }
        }

        #endregion

        #region Class ScannerInfoComparer

        /// <summary>
        /// Mirrors ManufacturerComparer for the per-manufacturer scanner lists: it orders by Name,
        /// and a non-ScannerInfo argument or a null one gives ArgumentException.
        /// </summary>
        public class ScannerInfoComparer : IComparer
        {

            public int Compare(object x, object y)
            {
                ScannerInfo si1 = x is ScannerInfo ? x as ScannerInfo : null;
                ScannerInfo si2 = y is ScannerInfo ? y as ScannerInfo : null;
                if ((si1 == null) || (si2 == null))
                {
                    throw new ArgumentException(Resources.Exception_ObjectNotScannerInfo);
                }
                return si1.CompareTo(si2);
            }
        }

        #endregion

        #region Other Scanner List stuff

        #region ScannerData constructors

        public ScannerData()
            : this(-1)
        {
        }

        public ScannerData(int i)
        {
        }


        #endregion

        //Check to see if the scanner list has been created
        public bool CertifiedListExists()
        {
            // The native call returns an int, and any non-zero value is taken as true.
            return ScannerConfigUtils.ScannerConfig_CertifiedListExists() != 0;
        }

        //Build the list from the persisted file
        public bool Deserialize()
        {
            // Returns false without touching the list when the profile file is absent. Resolving
            // the path also creates the folders as a side effect.
            if (!File.Exists(GetPersistedScannerListFileName()))
            {
                return false;
            }
            int ndx = 0;
            int iReadBytes = 0;
            // Capacity 200 with maximum 300; the native read is told the buffer holds 200
            // characters.
            StringBuilder sb = new StringBuilder(200, 300);
            string kpmProfileNameToRead = GetPersistedScannerListFileName();
            string key = ndx.ToString();
            // Keys are read as "0", "1", "2" and so on, with " " as the default.
            int result = ScannerConfigUtils.KCLGetProfileStringEx("Scanners", key, " ", sb, 200, kpmProfileNameToRead, out iReadBytes);
            // Reading stops at the first failed or empty read, so it depends on the contiguous
            // numbering that Serialize writes; a gap in the keys ends the load early.
            while (result == 0 && sb.Length != 0)
            {
                // Entries are added to whatever m_MfgList already holds; nothing is cleared, so
                // two loads in a row duplicate the entries.
                ScannerInfo ds = new ScannerInfo();
                ds.Parse(sb.ToString());
                ndx++;
                // Manufacturer matching is exact and case-sensitive, so "X" and "x" become two
                // groups.
                Manufacturer mfg = FindManufacturer(ds.Manufacturer);
                if (mfg != null)
                {
                    mfg.AddScanner(ds);
                }
                else
                {
                    mfg = new Manufacturer(ds.Manufacturer);
                    mfg.AddScanner(ds);
                    AddManufacturer(mfg);
                }

                key = ndx.ToString();
                // A fresh builder for each key keeps one entry's text from carrying into the next
                // read.
                sb = new StringBuilder(200, 300);
                iReadBytes = 0;
                result = ScannerConfigUtils.KCLGetProfileStringEx("Scanners", key, " ", sb, 200, kpmProfileNameToRead, out iReadBytes);
            }
            return true;
        }

        /// <summary>
        /// Builds the path CommonApplicationData\Galtarix\ScannerConfig\scannerlist.ini and creates
        /// any folder on it that is missing. If the special folder path is empty, it returns the
        /// bare file name, which is resolved against the current directory.
        /// </summary>
        private string GetPersistedScannerListFileName()
        {
            string program_data = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            if (!Directory.Exists(program_data))
            {
                Directory.CreateDirectory(program_data);
            }
            if (!string.IsNullOrEmpty(program_data))
            {
                string path = new string(' ', 512);
                path = program_data + @"\Galtarix";
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }
                path += @"\ScannerConfig";
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }
                path += @"\scannerlist.ini";
                return path;
            }
            else
            {
                return "scannerlist.ini";
            }


        }
        /// <summary>
        /// Writes each scanner as "Scanners"/n, numbering straight across all manufacturers in list
        /// order. With manufacturers A (two scanners) and B (one), the keys are 0 and 1 for A and 2
        /// for B. That numbering is what lets Deserialize's loop read them back in order.
        /// </summary>
        public bool Serialize()
        {
            // Reports success without writing anything while persistence is switched off.
            if (this.c_NoPersist)
            {
                return true;
            }
            if (m_MfgList == null)
            {
                // Returns false when no list has been built yet, unlike the no-persist case above.
                return false;
            }
            //Get a file name for the list...
            int iTotal = 0;
            string kpmProfileNameToWrite = GetPersistedScannerListFileName();
            //iterate through the list of manufacturers.
            foreach (Manufacturer mfg in m_MfgList)
            {
                //Iterate through the List of Scanners.
                foreach (ScannerInfo ds in mfg.ScannerList)
                {
                    string key = iTotal.ToString();
                    ScannerConfigUtils.KCLSetProfileString("Scanners", key, ds.ToString(), kpmProfileNameToWrite);
                    iTotal++;
                }
            }
            return true;
        }

        public int DoRefresh()
        {
            // Public entry point for a rebuild; it returns 0 on success or the first non-zero code
            // from the native layer.
            return Refresh();
        }

        /// <summary>
        /// Returns 1 whether or not a refresh ran, and the refresh's own result code is dropped.
        /// </summary>
        public int BuildList()
        {
            if (this.c_NoPersist)
            {
                Refresh();
            }
            return 1;
        }

        /// <summary>
        /// The native calls must come in order: open, update, enumerate drivers, then close. Each
        /// non-zero code from open or update returns at once, before the list is cleared, so the
        /// old list stays in place.
        /// </summary>
        private int Refresh()
        {
            int i = ScannerConfigUtils.ScannerConfig_Open();

            if (i != 0)
            {
                return i;
            }
            i = ScannerConfigUtils.ScannerConfig_UpdateScannerList();
            if (i != 0)
            {
                return i;
            }
            if (this.m_MfgList != null)
            {
                // Clears in place rather than replacing the list, so callers holding the ArrayList
                // from GetManufacturers see the new contents.
                this.m_MfgList.Clear();
            }

            bool bFirst = true;
            // One size, 100, is given to all three text buffers, and the same value is passed to
            // the native call as their length.
            int iBufferSize = 100;
            int iInstalled = 0;
            int iCertified = 0;
            StringBuilder sbDriver = new StringBuilder(string.Empty, iBufferSize);
            StringBuilder sbMfg = new StringBuilder(string.Empty, iBufferSize);
            StringBuilder sbName = new StringBuilder(string.Empty, iBufferSize);

            int vrsSupportType = 0;

            // The first call passes bFirst true to start the enumeration, and each later call
            // passes false to get the next driver. A non-zero return ends the loop, so with no
            // drivers the list stays as it was after clearing.
            i = ScannerConfigUtils.ScannerConfig_GetDriverInfo(bFirst, sbDriver, iBufferSize,
                sbMfg, iBufferSize,
                sbName, iBufferSize,
                out iInstalled, out iCertified, out vrsSupportType);
            bFirst = false;
            while (i == 0)
            {
                //capture the data....
                ScannerInfo si = new ScannerInfo();
                // The three builders are reused across calls, so their text is copied out here
                // before the next call refills them.
                si.Manufacturer = sbMfg.ToString();
                si.Name = sbName.ToString();
                si.Driver = sbDriver.ToString();
                si.VRSCertified = (iCertified != 0);
                si.DriverInstalled = ((iInstalled != 0));
                si.VrsSupportType = vrsSupportType;

                //now stash the data in the list....
                Manufacturer mfg = FindManufacturer(si.Manufacturer);
                if (mfg != null)
                {
                    mfg.AddScanner(si);
                }
                else
                {
                    mfg = new Manufacturer(si.Manufacturer);
                    mfg.AddScanner(si);
                    AddManufacturer(mfg);
                }
                //get the next item...
                i = ScannerConfigUtils.ScannerConfig_GetDriverInfo(bFirst, sbDriver, iBufferSize,
                    sbMfg, iBufferSize,
                    sbName, iBufferSize,
                    out iInstalled, out iCertified, out vrsSupportType);
            }
            // Sorting happens once, after all entries are in, rather than on each insert.
            Sort();
            ScannerConfigUtils.ScannerConfig_Close();
            return 0;
        }

        /// <summary>
        /// Orders manufacturers by name and then each manufacturer's scanners by name, in both
        /// cases through string.CompareTo. Every Name must be non-null for these comparisons to
        /// succeed.
        /// </summary>
        private void Sort()
        {
            if (this.m_MfgList == null)
            {
                return;
            }

            //First sort out the manufacturers....
            ManufacturerComparer mfgCompare = new ManufacturerComparer();
            this.m_MfgList.Sort(mfgCompare);

            //Now iterate through the Manufactures and sort out the individual scanners
            ScannerInfoComparer scannerCompare = new ScannerInfoComparer();
            foreach (Manufacturer mfg in this.m_MfgList)
            {
                if (mfg.ScannerList != null)
                {
                    mfg.ScannerList.Sort(scannerCompare);
                }
            }
        }


        /// <summary>
        /// Creates the list on first use; callers must check FindManufacturer first, because this
        /// method adds duplicates as given.
        /// </summary>
        private void AddManufacturer(Manufacturer mfg)
        {
            if (this.m_MfgList == null)
            {
                this.m_MfgList = new ArrayList();
            }
            this.m_MfgList.Add(mfg);
        }

        /// <summary>
        /// Linear scan returning the first manufacturer whose name equals mfgName exactly; it
        /// returns null when no list exists yet or nothing matches.
        /// </summary>
        private Manufacturer FindManufacturer(string mfgName)
        {
            //if we haven't begun to build a list....
            if (this.m_MfgList == null)
            {
                return null;
            }
            //otherwise iterate through the list looking for a match and return when we find.
            foreach (Manufacturer mfg in this.m_MfgList)
            {
                if (mfg.Name == mfgName)
                {
                    return mfg;
                }
            }
            return null;
        }

        /// <summary>
        /// Searches every manufacturer for a display name equal to scannerName, case-sensitive. It
        /// returns false before any list has been built, and an entry with a null Name throws on
        /// the Equals call.
        /// </summary>
        public bool ScannerExists(string scannerName)
        {
            //if we haven't begun to build a list....
            if (this.m_MfgList == null)
            {
                return false;
            }
            //otherwise iterate through the list looking for a match and return when we find.
            foreach (Manufacturer mfg in this.m_MfgList)
            {
                foreach (ScannerInfo si in mfg.ScannerList)
                {
                    if (si.Name.Equals(scannerName))
                    {
                        return true;
                    }
                }
            }
            return false;
        }
        public ArrayList GetManufacturers()
        {
            // Hands out the live list itself, not a copy, so changes made by the caller affect
            // this object; the result is null until the first manufacturer is added.
            return m_MfgList;
        }

        #endregion
    }
}
