/*
 * Rewrites stored capture settings (image and release directories, connection strings, custom
 * property values, release link paths, text constants and external field data) using old-to-new
 * pairs read from the application configuration or entered in a dialog. The constructor loads
 * literal and regex pairs, and builds an XSLT from the same configuration that swaps matching
 * Connection and Workgroup attributes. Each batch class goes through SubstituteImageDir,
 * SubstituteReleaseSetups (custom properties, setup columns, release links) and
 * SubstituteExternalFields inside a database transaction. The same walk runs in a load mode that
 * only collects candidate values for a dialog, and in a write mode that stores the results.
 */
using Galtarix.ACConfiguration;
using Galtarix.ASBU.Log;
using Galtarix.ASBU.Error;
using Galtarix.CaptureDataObjects;
using Galtarix.IKdoLib;
using Microsoft.Win32;
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Xml;
using System.Xml.XPath;
using System.Xml.Xsl;
using System.Text.RegularExpressions;
using System.Collections.Generic;
using Galtarix.SharePoint.ConnectorInterface.Validation;
using System.IO;
using System.Linq;
using Galtarix.ASBU;
using Galtarix.ASBU.Globalization;
using System.Diagnostics;
using System.Windows.Forms;
using System.Reflection;

namespace Galtarix.AscentCapture.AdminDataSubstitution
{
    /// <summary>
    /// Holds state shared by its methods during a run: the mode flag m_bIsLoadForm, the release
    /// setups of the batch class being processed and the external field maps. Each batch class
    /// overwrites the previous one's setups in that state.
    /// </summary>
    public class PathSubstitutions
    {
        #region Private members

        /// <summary>
        /// Column names of ReleaseSetup; they also serve as keys for GetRelSetupDir,
        /// CompareDirWithLinks and the release link passes.
        /// </summary>
        private const string m_cstrCONNECT_STRING = "ConnectString";
        private const string m_cstrRELEASE_DIR = "ReleaseDir";
        private const string m_cstrTEXT_FILE_DIR = "TextFileDir";
        private const string m_cstrGALTARIX_PDF_DIR = "GaltarixPDFDir";
        /// <summary>
        /// Link keys used as Destination prefixes in ReleaseLink rows, written in the form
        /// "key#position#total".
        /// </summary>
        private const string m_cstrDEFAULT_STORAGE_FOLDER = "Default Storage Folder";
        private const string m_cstrDEFAULT_FILE_NAME = "Default File Name";
        private const string m_cstrTextConstant = "TextConstant";
        /// <summary>
        /// Prefix that marks a Hashtable key as a regular expression rather than a literal value.
        /// </summary>
        private const string m_cstrREGEX = "regex:";
        private const string cm_strActivate = "<activation-key>";

        /// <summary>
        /// Case-insensitive map from old value to new value. Keys carrying the regex prefix hold
        /// patterns; all others are compared literally. Filled from configuration in the
        /// constructor and extended by UpdateSubstitutions with the dialog's edits, which overwrite
        /// config entries that have the same key.
        /// </summary>
        private Hashtable substitutions;
        /// <summary>
        /// True while collecting candidates for the dialog (LoadDataSubstitution), false while
        /// writing (SaveDataSubstitution). Every Substitute* method branches on it. DoSubstitutions
        /// does not set it, so it runs in whichever mode was last set; on a new instance that is
        /// false.
        /// </summary>
        private bool m_bIsLoadForm;
        /// <summary>
        /// Compiled from a stylesheet generated in the constructor; XmlSubstitution runs documents
        /// through it to rewrite Connection and Workgroup attributes.
        /// </summary>
        private XslCompiledTransform xslCustomStringStorageTransform;
        /// <summary>
        /// Candidates shown in the dialog, keyed by the original value. Keys compare ordinally and
        /// case-sensitively, unlike substitutions. One item per distinct value collects every place
        /// where that value occurs.
        /// </summary>
        private Dictionary<string, SubstitutionItem> m_SubstitutedItemColl = new Dictionary<string, SubstitutionItem>();
        /// <summary>
        /// When true, substituted values of path fields are checked with ValidateSubstitutionPath,
        /// and an unreachable path aborts the transaction.
        /// </summary>
        private bool m_bValidatePath;
        /// <summary>
        /// Release setups of the batch class currently being processed, keyed by RelSetupID.
        /// SubstituteReleaseSetups clears and refills it; SubstituteValues,
        /// SubstituteCustomProperties and the release link passes read it.
        /// </summary>
        private Dictionary<int, ReleaseSetup> m_oReleaseSetupList = new Dictionary<int, ReleaseSetup>();
        /// <summary>
        /// External field XML and plugin assembly path per FieldDefID, filled by
        /// SubstituteExternalFields. They are not cleared between batch classes, so entries
        /// accumulate over a run.
        /// </summary>
        private Dictionary<int, string> m_oExternalFieldDataCol = new Dictionary<int, string>();
        private Dictionary<int, string> m_oExternalFieldAssemblyCol = new Dictionary<int, string>();
        /// <summary>
        /// External field objects parsed for the current batch class only. They are cleared in
        /// ExternalField_SubstitutableValues and handed by ref to the plugin factory, which may
        /// change them before they are serialized back.
        /// </summary>
        private Dictionary<int, IExternalField> m_oExternalFieldCol = new Dictionary<int, IExternalField>();

        /// <summary>
        /// Set to false only when the ExpandCustomStorageDir attribute equals "0". A missing
        /// attribute or a missing section keeps expansion of release setup directories into release
        /// links enabled.
        /// </summary>
        private bool m_bExpandDirToReleaseLink = true;

        public PathSubstitutions()
        {
            // Case-insensitive, so a Replace with Old "C:\Data" also matches a stored "c:\data" in
            // the exact lookup of Substitution.
            substitutions = CollectionsUtil.CreateCaseInsensitiveHashtable();

            xslCustomStringStorageTransform = new XslCompiledTransform();

            XmlDocument doc = new XmlDocument();

            ACConfiguration.IACConfig oConfig = new ACConfiguration.ACConfig();
            oConfig.Initialize(null, null);
            // Reads the whole configuration XML; both the Replace pairs and the stylesheet source
            // come from this one document.
            doc.LoadXml(oConfig.Read());


            XmlNode nodeDataSub = doc.SelectSingleNode("/ACConfig/AdminDataSubstitution");
            if (nodeDataSub != null)
            {
                m_bExpandDirToReleaseLink = (nodeDataSub.Attributes["ExpandCustomStorageDir"]?.Value == "0") ? false : true;
            }

            // Only Replace elements whose Old and New are both non-empty are loaded into the
            // Hashtable.
            XmlNodeList nodeList = doc.SelectNodes("/ACConfig/AdminDataSubstitution/Replace[@Old != '' and @New != '']");

            foreach (XmlNode childNode in nodeList)
            {
                string strOld = childNode.Attributes["Old"].Value;
                string strNew = childNode.Attributes["New"].Value;

                try
                {
                    // UseRegex="1" stores the pair under the regex prefix plus Old, so
                    // Substitution tries it as a pattern. Any other value, or no attribute, stores
                    // Old as a literal key. A later Replace with the same key overwrites an
                    // earlier one.
                    if (childNode.Attributes["UseRegex"] != null)
                    {
                        if (childNode.Attributes["UseRegex"].Value == "1")
                        {
                            try
                            {
                                // Test-compiles the pattern only so that a bad expression gets
                                // logged. The pair is stored either way, and Substitution later
                                // skips patterns that fail to compile.
                                Regex test = new Regex(strOld);
                            }
                            catch (Exception e)
                            {
                                CaptureLog oLog = new CaptureLog();
                                oLog.LogError("Regex ", new StackFrame().GetFileLineNumber(),0,0,0,0,e.Message,"","");
                            }
                            substitutions[m_cstrREGEX + strOld] = strNew;
                        }
                        else
                        {
                            substitutions[strOld] = strNew;
                        }
                    }
                    else
                    {
                        substitutions[strOld] = strNew;
                    }
                }
                catch
                {
                    // If reading the attribute throws, the pair falls back to a literal entry.
                    substitutions[strOld] = strNew;
                }
            }

            // A stylesheet that writes another stylesheet. The output holds an identity template
            // plus one template per Replace element; each template matches a Connection or
            // Workgroup attribute equal to Old, ignoring A-Z case through translate, and rewrites
            // it as New. Example: Old "srv1", New "SRV2" turns Connection="Srv1" into
            // Connection="SRV2". Its select has no non-empty or UseRegex filter, so regex entries
            // are compared here as literal text.
            string strTemp = "<?xml version=\"1.0\" encoding=\"utf-16\"?>" +
                            "<xsl:stylesheet version=\"1.0\" xmlns:xsl=\"http://www.w3.org/1999/XSL/Transform\">" +
                               "<xsl:output method=\"xml\" encoding=\"utf-16\" omit-xml-declaration=\"no\" indent=\"yes\"/>" +
                               "<xsl:template match=\"/\"><xsl:element name=\"xsl:stylesheet\">" +
                                  "<xsl:attribute name=\"version\">1.0</xsl:attribute>" +
                                  "<xsl:element name=\"xsl:output\">" +
                                     "<xsl:attribute name=\"method\">xml</xsl:attribute>" +
                                     "<xsl:attribute name=\"encoding\">utf-16</xsl:attribute>" +
                                     "<xsl:attribute name=\"omit-xml-declaration\">yes</xsl:attribute>" +
                                  "</xsl:element>" +
                                  "<xsl:element name=\"xsl:template\">" +
                                     "<xsl:attribute name=\"match\">@*|node()</xsl:attribute>" +
                                     "<xsl:element name=\"xsl:copy\">" +
                                        "<xsl:element name=\"xsl:apply-templates\">" +
                                           "<xsl:attribute name=\"select\">@*|node()</xsl:attribute>" +
                                        "</xsl:element>" +
                                     "</xsl:element>" +
                                  "</xsl:element>" +
                                  "<xsl:apply-templates select=\"ACConfig/AdminDataSubstitution/Replace\"/>" +
                               "</xsl:element></xsl:template>" +
                               "<xsl:template match=\"Replace\">" +
                                  "<xsl:element name=\"xsl:template\">" +
                                     "<xsl:attribute name=\"match\">@Connection[translate(.,'ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz')=translate('<xsl:value-of select=\"@Old\"/>','ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz')]|@Workgroup[translate(.,'ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz')=translate('<xsl:value-of select=\"@Old\"/>','ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz')]</xsl:attribute>" +
                                     "<xsl:element name=\"xsl:attribute\">" +
                                        "<xsl:attribute name=\"name\">{name()}</xsl:attribute>" +
                                        "<xsl:element name=\"xsl:text\"><xsl:value-of select=\"@New\"/></xsl:element>" +
                                     "</xsl:element>" +
                                  "</xsl:element>" +
                               "</xsl:template>" +
                                "</xsl:stylesheet>";
            XmlDocument templateDoc = new XmlDocument();
            templateDoc.LoadXml(strTemp);

            XPathNavigator style = templateDoc.CreateNavigator();

            XslCompiledTransform xtConfigTransform = new XslCompiledTransform();
            // Compiles the generating stylesheet with no settings and no resolver.
            xtConfigTransform.Load(style, null, null);

            // Next use the configuration file as the input document, run it through the transform
            // and process the output.
            StringWriter stream = new StringWriter();
            XmlTextWriter wtr = new XmlTextWriter(stream);
            // Runs the configuration through the generating stylesheet; the text written to the
            // StringWriter is the second stylesheet.
            xtConfigTransform.Transform(doc.CreateNavigator(), null, wtr);

            XmlDocument doc2 = new XmlDocument();
            doc2.LoadXml(stream.ToString());

            // Compiles the generated stylesheet once; XmlSubstitution reuses it on every call.
            xslCustomStringStorageTransform.Load(doc2.CreateNavigator(), null, null);

        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Write-only switch copied into m_bValidatePath. Set it before DoSubstitutions or the save
        /// pass so that validation applies.
        /// </summary>
        public bool ValidatePath
        {
            set { m_bValidatePath = value; }
        }

        /// <summary>
        /// Counts configured and dialog-entered pairs. DoSubstitutions uses it together with
        /// ShouldExpand to skip batch classes that have nothing to do.
        /// </summary>
        public bool HasSubstitution()
        {
            return substitutions.Count > 0;
        }

        /// <summary>
        /// Returns the new value for value, or defaultValue when none applies. An exact
        /// case-insensitive key match wins and is returned as stored, even if empty. Otherwise each
        /// regex key is tried in Hashtable order; the first matching pattern replaces all its
        /// matches and the search stops. Example: key "regex:^C:" with new "D:" turns "C:\In" into
        /// "D:\In". A null or empty value, no match, or a regex result of "" all give defaultValue.
        /// </summary>
        public string Substitution(string value, string defaultValue)
        {
            if (!string.IsNullOrEmpty(value) && substitutions.Contains(value))
            {
                return (string)substitutions[value];
            }
            else if (!string.IsNullOrEmpty(value))
            {
                IEnumerator ie = substitutions.Keys.GetEnumerator();
                string strRet = "";
                while (ie.MoveNext())
                {
                    string strKeyName = ie.Current.ToString();
                    string strValue = (string)substitutions[strKeyName];
                    if (strKeyName.StartsWith(m_cstrREGEX))
                    {
                        strKeyName = strKeyName.Substring(m_cstrREGEX.Length);
                        try
                        {
                            // Patterns are rebuilt on every call. A pattern that throws is skipped
                            // by the empty catch, and the next key is tried.
                            Regex myRegex = new Regex(strKeyName);
                            if (myRegex.IsMatch(value))
                            {
                                strRet = myRegex.Replace(value, strValue);
                                // Each successful regex match is written to the capture log along
                                // with the pattern text.
                                CaptureLog oLog = new CaptureLog();
                                oLog.LogError("Regex ", new StackFrame().GetFileLineNumber(), 0, 0, 0, 0, strKeyName, "", "");
                                break;
                            }
                        }
                        catch { }
                    }
                }

                if (string.IsNullOrEmpty(strRet))
                {
                    return defaultValue;
                }
                return strRet;
            }
            return defaultValue; 
        }

        /// <summary>
        /// Load-mode counterpart of Substitution. It finds the proposed value the same way, without
        /// logging, but uses "" when nothing applies, then records value with Description in
        /// m_SubstitutedItemColl. The first occurrence creates the item with its proposed value;
        /// later occurrences only add descriptions, so the dialog shows one row per distinct value.
        /// Null or empty values are not recorded.
        /// </summary>
        public void LoadSubstitution(string value, SubstitutionDescription Description)
        {
            string strReplacedString;
            if (!string.IsNullOrEmpty(value) && substitutions.Contains(value))
            {
               
                strReplacedString = (string)substitutions[value];
             
            }
            else if (!string.IsNullOrEmpty(value))
            {
                IEnumerator ie = substitutions.Keys.GetEnumerator();
                string strRet = "";
                while (ie.MoveNext())
                {
                    string strKeyName = ie.Current.ToString();
                    string strValue = (string)substitutions[strKeyName];
                    if (strKeyName.StartsWith(m_cstrREGEX))
                    {
                        strKeyName = strKeyName.Substring(m_cstrREGEX.Length);
                        try
                        {
                            Regex myRegex = new Regex(strKeyName);
                            if (myRegex.IsMatch(value))
                            {
                                strRet = myRegex.Replace(value, strValue);
                                break;
                            }
                        }
                        catch { }
                    }
                }

                if (string.IsNullOrEmpty(strRet))
                {
                    strReplacedString = "";
                }
                else
                {
                    strReplacedString = strRet;
                }

            }
            else
                strReplacedString = "";

            if (!string.IsNullOrEmpty(value))
            {
                if (!m_SubstitutedItemColl.ContainsKey(value))
                {
                    SubstitutionItem oItem = new SubstitutionItem();
                    oItem.m_strCurrentItem = value;
                    oItem.m_strNewItem = strReplacedString;
                    oItem.m_oDescriptionColl = new List<SubstitutionDescription>();
                    oItem.m_oDescriptionColl.Add(Description);
                    m_SubstitutedItemColl.Add(value, oItem);
                }
                else
                {
                    // The proposed value from the first occurrence is kept; a lookup for the same
                    // value would give the same result anyway.
                    m_SubstitutedItemColl[value].m_oDescriptionColl.Add(Description);
                }
            }
        }

        /// <summary>
        /// Handles the external field definitions of one batch class. It reads their stored XML and
        /// assembly path and lets the plugin report substitutable values. Load mode records those
        /// values for the dialog. Write mode maps old values to new ones, lets the plugin apply the
        /// map, and writes each field's XML back. Callers wrap this method in an empty catch, so a
        /// failure here (such as a missing plugin or a null value map) leaves the rest of the
        /// transaction in place.
        /// </summary>
        private void SubstituteExternalFields(IKdoDatabase oKdoDatabase, int nBatchDefId)
        {
            // Get external field data from FieldDefCustomStringStorage
            HashSet<int> oExternalFieldIDCol = new HashSet<int>();
            KdoCommand command = oKdoDatabase.GetNewCommand("#", CommandType.kdoCmdSQLStatement);
            using (new KcCommand(ref command))
            {
                // Selects custom string rows for the user fields of this batch class and the index
                // fields of its document classes, limited to field definitions whose OriginalName
                // is empty or null. String.Format fills {0} with the integer batch class ID.
                string strSQL = @"SELECT * FROM FieldDefCustomStringStorage WHERE FieldDefID IN ( 
SELECT DISTINCT FieldDefID FROM UserFldDef WHERE FieldDefID IN (Select FieldDefID FROM FieldDef WHERE OriginalName='' OR OriginalName IS NULL) AND BatchDefID = {0} 
UNION 
SELECT DISTINCT FieldDefID FROM IndexField WHERE FieldDefID IN (Select FieldDefID FROM FieldDef WHERE OriginalName='' OR OriginalName IS NULL) AND DocDefID IN (SELECT DocDefID FROM BatchDef_DocDef WHERE BatchDefID = {0}))";
                command.Command = String.Format(strSQL, nBatchDefId);
                KdoRecordset rsExternalField = command.OpenRecordset();
                using (new KcRecordset(ref rsExternalField))
                {
                    rsExternalField.Table = @"FieldDefCustomStringStorage";
                    while (!rsExternalField.EOF)
                    {
                        string strName = rsExternalField.get_FieldValueString("Name");
                        // Only these two row names are used. A field enters oExternalFieldIDCol
                        // through its Data row, and its Assembly row supplies the plugin path
                        // checked later. Names compare ordinally, so case must match.
                        if (strName.Equals("Galtarix.ExternalField.Data", StringComparison.Ordinal))
                        {
                            string strValue = rsExternalField.get_FieldValueString("Value");
                            int nFieldDefId = rsExternalField.get_FieldValueLong("FieldDefID");
                            m_oExternalFieldDataCol[nFieldDefId] = strValue;
                            oExternalFieldIDCol.Add(nFieldDefId);

                        }
                        if (strName.Equals("Galtarix.ExternalField.Assembly", StringComparison.Ordinal))
                        {
                            string strValue = rsExternalField.get_FieldValueString("Value");
                            int nFieldDefId = rsExternalField.get_FieldValueLong("FieldDefID");
                            m_oExternalFieldAssemblyCol[nFieldDefId] = strValue;
                        }
                        rsExternalField.MoveNext();
                    }

                    rsExternalField.Close();
                }
            }

            // Map of property name to current value returned by the plugin; both are cast to
            // string.
            Hashtable oDataCol = ExternalField_SubstitutableValues(ref oExternalFieldIDCol);
            if (m_bIsLoadForm)
            {
                foreach (DictionaryEntry pair in oDataCol)
                {
                    string strPropName = (string)pair.Key;
                    string strValue = (string)pair.Value;

                    SubstitutionDescription oDescription = new SubstitutionDescription();
                    oDescription.m_strConnectorName = "";
                    oDescription.m_strConnectorType = "";
                    // The batch class name is fetched with a separate query for each value.
                    oDescription.m_strBatchClass = GetBatchDefName(oKdoDatabase, nBatchDefId);
                    oDescription.m_strDocClass = "";
                    oDescription.m_strType = "Microsoft SharePoint";
                    oDescription.m_strProperty = strPropName;
                    LoadSubstitution(strValue, oDescription);
                }
            }
            else
            {
                // Keyed by old value, so two properties with the same old value share one entry.
                // Values without a substitution are left out.
                Hashtable oNewDataCol= new Hashtable();
                foreach (DictionaryEntry pair in oDataCol)
                {
                    string strValue = (string)pair.Value;
                    string strNewValue = Substitution(strValue, "");
                    if (strNewValue.CompareTo("") != 0)
                    {
                        oNewDataCol[strValue] = strNewValue;
                    }
                }
                ExternalField_DoSubstitution(ref oNewDataCol);
                // Writes back every field kept in m_oExternalFieldCol, whether it changed or not.
                foreach (int nFieldDefId in m_oExternalFieldCol.Keys)
                {
                    UpdateExternalField(oKdoDatabase, nFieldDefId, m_oExternalFieldCol[nFieldDefId].ToXml());
                }
            }
        }

        /// <summary>
        /// Loads the plugin assembly named by a registry value under LocalMachine, creates its
        /// first type implementing IFieldFactory, and parses each listed field's XML into
        /// m_oExternalFieldCol. A field is kept only if parsing yields an object and its stored
        /// assembly path equals the registry path under a culture-sensitive CompareTo. A listed
        /// field without an Assembly row makes the indexer throw. Returns the factory's value map,
        /// or null when the registry value is missing or the instance is not a factory.
        /// </summary>
        private Hashtable ExternalField_SubstitutableValues(ref HashSet<int> oExternalFieldIDCol)
        {
            RegistryKey rkChildKey = Registry.LocalMachine.OpenSubKey("Software\\\\Galtarix Image Products\\\\Validation Plugins\\\\SharePoint\\\\", false);
            string strPluginAssemblyPath = (string)rkChildKey.GetValue(@"Assembly");
            rkChildKey.Close();
            if (strPluginAssemblyPath == null)
                return null;

            Assembly oPluginAssembly = System.Reflection.Assembly.LoadFrom(strPluginAssemblyPath);
            Type oExternalFieldFactoryType = oPluginAssembly.GetTypes().First(p => typeof(IFieldFactory).IsAssignableFrom(p));
            if (oExternalFieldFactoryType == null)
                return null;

            if (Activator.CreateInstance(oExternalFieldFactoryType) is IFieldFactory oExternalFieldFactory)
            {
                // Only this batch class's fields are reported and substituted.
                m_oExternalFieldCol.Clear();
                foreach (int nFieldDefId in oExternalFieldIDCol)
                {
                    IExternalField oExternalField = oExternalFieldFactory.FromXml(m_oExternalFieldDataCol[nFieldDefId]);
                    if ((oExternalField!=null) && (strPluginAssemblyPath.CompareTo(m_oExternalFieldAssemblyCol[nFieldDefId]) == 0))
                        m_oExternalFieldCol[nFieldDefId] = oExternalField;
                }
                return oExternalFieldFactory.SubstitutableValues(ref m_oExternalFieldCol);
            }
            return null;
        }

        /// <summary>
        /// Repeats the plugin lookup and passes the old-to-new map and m_oExternalFieldCol to the
        /// factory's DoSubstitution. It uses whatever that dictionary holds, so
        /// ExternalField_SubstitutableValues must fill it first. Returns false when the registry
        /// value is missing or no factory instance is created; otherwise returns the factory's
        /// result.
        /// </summary>
        public bool ExternalField_DoSubstitution( ref Hashtable oDataCol)
        {
            RegistryKey rkChildKey = Registry.LocalMachine.OpenSubKey("Software\\\\Galtarix Image Products\\\\Validation Plugins\\\\SharePoint\\\\", false);
            string strPluginAssemblyPath = (string)rkChildKey.GetValue(@"Assembly");
            rkChildKey.Close();
            if (strPluginAssemblyPath == null)
                return false;

            Assembly oPluginAssembly = System.Reflection.Assembly.LoadFrom(strPluginAssemblyPath);
            Type oExternalFieldFactoryType = oPluginAssembly.GetTypes().First(p => typeof(IFieldFactory).IsAssignableFrom(p));
            if (oExternalFieldFactoryType == null)
                return false;

            if (Activator.CreateInstance(oExternalFieldFactoryType) is IFieldFactory oExternalFieldFactory)
            {
                return oExternalFieldFactory.DoSubstitution(ref oDataCol, ref m_oExternalFieldCol);
            }
            return false;
        }

        /// <summary>
        /// Parses value as XML and returns the transformed text, with Connection and Workgroup
        /// attributes that match a configured Old value replaced by New. Malformed XML makes the
        /// XPathDocument constructor throw.
        /// </summary>
        public string XmlSubstitution(string value)
        {
            StringReader oReader = new StringReader(value);
            XPathDocument doc = new XPathDocument(oReader);

            // Now transform.
            StringWriter stream = new StringWriter();
            XmlTextWriter wtr = new XmlTextWriter(stream);

            xslCustomStringStorageTransform.Transform(doc, null, wtr);
            return stream.ToString();
        }

        /// <summary>
        /// Processes the first nBatchClassCount IDs of nBatchIDs. With bCheckNewBatchClass, the
        /// whole set goes through the dialog path, where loading and saving each use one
        /// transaction for all IDs. Otherwise each batch class gets its own DoSubstitutions
        /// transaction, so earlier classes stay committed when a later one fails. A count larger
        /// than the array throws IndexOutOfRangeException.
        /// </summary>
        public void DoSubstitutionsEx(IKdoDatabase oKdoDatabase, Int32[] nBatchIDs, int nBatchClassCount, bool bCheckNewBatchClass)
        {
            try
            {
                if (bCheckNewBatchClass)
                {
                    ArrayList batchesDefIdCol = new ArrayList();

                    for (int nIndex = 0; nIndex < nBatchClassCount; nIndex++)
                    {
                        batchesDefIdCol.Add(nBatchIDs[nIndex]);
                    }
                    DoSubstitutionsWithUI(oKdoDatabase, batchesDefIdCol);
                }
                else
                {
                    for (int nIndex = 0; nIndex < nBatchClassCount; nIndex++)
                    {
                        DoSubstitutions(oKdoDatabase, nBatchIDs[nIndex]);
                    }
                }
            }
            catch (Exception)
            {
                // A failed batch class has been rolled back; the caller is told.
                throw;
            }
        }

        //The release setup dir will override the value stored in the database.
        private bool ShouldExpand(Dictionary<int, ReleaseSetup> relList)
        {
            // Null, which DoSubstitutions passes when expansion is disabled, means there is
            // nothing to expand.
            if (relList != null)
            {
                foreach (KeyValuePair<int, ReleaseSetup> item in relList)
                {
                    if (item.Value.HasReleaseSetupDir())
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Runs the write pass for one batch class in its own transaction. Release setups are read
        /// up front only when expansion is enabled. The class is skipped when there are no
        /// substitution pairs and no setup has a directory column set. The image directory, then
        /// the release setups, then the external fields are processed. An external field failure is
        /// ignored; any other exception rolls back and is rethrown.
        /// </summary>
        public void DoSubstitutions(IKdoDatabase kdoDb, int batchDefId)
        {
            Dictionary<int, ReleaseSetup> relSetups = null;
            if (m_bExpandDirToReleaseLink)
            {
                relSetups = GetReleaseSetups(kdoDb, batchDefId);
            }

            if (HasSubstitution() || ShouldExpand(relSetups))
            {
                try
                {
                    // Seeds the shared list; SubstituteReleaseSetups then clears and refills it
                    // from the same relSetups.
                    m_oReleaseSetupList.Clear();
                    if (relSetups != null)
                    {
                        foreach (KeyValuePair<int, ReleaseSetup> item in relSetups)
                        {
                            m_oReleaseSetupList[item.Key] = item.Value;
                        }
                    }

                    kdoDb.BeginTransaction();
                    SubstituteImageDir(kdoDb, batchDefId);
                    // When relSetups is null (expansion off), SubstituteReleaseSetups reads the
                    // setups itself.
                    SubstituteReleaseSetups(kdoDb, batchDefId, relSetups);

                    try
                    {
                        SubstituteExternalFields(kdoDb, batchDefId);
                    }
                    catch {}
                    // The commit runs even after an external field failure, because that failure
                    // is swallowed above.
                    kdoDb.CommitTransaction();
                }
                catch (Exception)
                {
                    kdoDb.RollbackTransaction();
                    throw;
                }
            }
        }

        #endregion

        #region Private Methods
        /// <summary>
        /// Dialog flow: a load pass collects every candidate value for all batch classes, and the
        /// form edits them through a reference to m_SubstitutedItemColl. On OK, the edits become
        /// substitution pairs and a write pass applies them to the same batch classes. On cancel
        /// nothing more runs, and m_bIsLoadForm stays true.
        /// </summary>
        private void DoSubstitutionsWithUI(IKdoDatabase oKdoDatabase, ArrayList batchesDefIdCol)
        {
            DataSubstitutionForm oForm = new DataSubstitutionForm();

            LoadDataSubstitution(oKdoDatabase, batchesDefIdCol);

            oForm.SetData(ref m_SubstitutedItemColl);

            if (oForm.ShowDialog() == DialogResult.OK)
            {
                m_SubstitutedItemColl.Clear();

                // Copies the form's items before UpdateSubstitutions, since m_SubstitutedItemColl
                // was just cleared.
                List<SubstitutionItem> oSubstitutionItemsColl = new List<SubstitutionItem>(oForm.GetData());
                UpdateSubstitutions(ref oSubstitutionItemsColl);
                SaveDataSubstitution(oKdoDatabase, batchesDefIdCol);
            }
        }

        private void LoadDataSubstitution(IKdoDatabase oKdoDatabase, ArrayList batchesDefIdCol)
        {
            m_bIsLoadForm = true;
            ExecuteDatabase(oKdoDatabase, batchesDefIdCol);
        }

        private void SaveDataSubstitution(IKdoDatabase oKdoDatabase, ArrayList batchesDefIdCol)
        {
            m_bIsLoadForm = false;
            ExecuteDatabase(oKdoDatabase, batchesDefIdCol);
        }

        /// <summary>
        /// Adds each edited pair as a literal key, overwriting any configured pair with the same
        /// case-insensitive key. Items left unchanged after trimming add nothing, so the write pass
        /// still uses the configured pairs for them.
        /// </summary>
        private void UpdateSubstitutions(ref List<SubstitutionItem> oSubstitutionItemsColl)
        {
            foreach (SubstitutionItem item in oSubstitutionItemsColl)
            {

                //  Trim the strings to ignore the line breaks at the beginning or at the end
                //  of item and substitution strings.
                string strOld = item.m_strCurrentItem.Trim();
                string strNew = item.m_strNewItem.Trim();
                if (strOld != strNew)
                {
                     substitutions[strOld] = strNew;
                }

            }
        }

        /// <summary>
        /// Runs image directory, release setup and external field processing for every batch class
        /// in one transaction, in the mode the caller set. The candidate list is cleared first, so
        /// each load starts empty. Passing null relSetups makes each class reread its release
        /// setups. Any exception outside the external field step rolls back every class and is
        /// rethrown.
        /// </summary>
        private void ExecuteDatabase(IKdoDatabase oKdoDatabase, ArrayList batchesDefIdCol)
        {
            try
            {
                oKdoDatabase.BeginTransaction();
                m_SubstitutedItemColl.Clear();

                foreach (object batchDefId in batchesDefIdCol)
                {
                    // The IDs arrive boxed in an ArrayList, and Convert.ToInt32 unboxes them.
                    Int32 nBatchDefId = Convert.ToInt32(batchDefId);

                    SubstituteImageDir(oKdoDatabase, nBatchDefId);
                    SubstituteReleaseSetups(oKdoDatabase, nBatchDefId, null);
                    try
                    {
                        SubstituteExternalFields(oKdoDatabase, nBatchDefId);
                    }
                    catch { }
                }
                oKdoDatabase.CommitTransaction();
            }
            catch (Exception)
            {
                oKdoDatabase.RollbackTransaction();
                throw;
            }
        }

        /// <summary>
        /// Substitutes the ImageDir column of the batch class row. The recordset's Table is not set
        /// here, so SubstituteValues treats it as BatchDef or ReleaseSetup only if the query itself
        /// sets that; otherwise relSetupID stays 0 and the batch name stays empty. ImageDir is not
        /// marked as a path, so it is never validated.
        /// </summary>
        private void SubstituteImageDir(IKdoDatabase oKdoDatabase, int batchDefId)
        {
            KdoCommand command = oKdoDatabase.GetNewCommand("qryBatchDef_FromID", CommandType.kdoCmdQueryDef);
            using (new KcCommand(ref command))
            {
                KdoParameter oParam = command.AddParameter("BatchDefID", batchDefId, 0, ParameterType.kdoParamInput);
                using (new KcParameter(ref oParam)) 
                {
                    KdoRecordset recordset = command.OpenRecordset();
                    using (new KcRecordset(ref recordset))
                    {
                        SubstitutionField[] arrSubstitutionFields = new SubstitutionField[]{
                            new SubstitutionField("ImageDir"),
                        };
                        SubstituteValues(recordset, arrSubstitutionFields);

                        recordset.Close();
                    }
                }
            }
        }

        //-----------------------------------------------------------------
        // Get Release Setup and its release links. identified by batch id.
        //-----------------------------------------------------------------
        private Dictionary<int, ReleaseSetup> GetReleaseSetups(IKdoDatabase oKdoDatabase, int nBatchDefId)
        {
            // Builds ReleaseSetup objects for one batch class from a join that returns one row per
            // release link. The first row of a RelSetupID creates the object with its names,
            // connector type and directory columns; every row adds its link. Because of the inner
            // join with ReleaseLink, a setup without links is absent.
            Dictionary<int, ReleaseSetup> relSetups = new Dictionary<int, ReleaseSetup>();

            KdoCommand command = oKdoDatabase.GetNewCommand("#", CommandType.kdoCmdSQLStatement);
            using (new KcCommand(ref command))
            {
                // ReleaseDir, TextFileDir and GaltarixPDFDir are aliased to ImageDir, OCRDir and
                // PDFDir, the names that ReleaseSetup uses.
                string strSQL = @"SELECT ReleaseScript.DisplayName, ReleaseScript.SetupProgID AS RelSetupProgID,ReleaseLink.Source, ReleaseLink.SourceType, ReleaseLink.Destination, ReleaseSetup.RelSetupID, ReleaseSetup.Name AS RelName, ReleaseSetup.ReleaseDir as ImageDir, ReleaseSetup.TextFileDir as OCRDir, ReleaseSetup.GaltarixPDFDir as PDFDir, DocumentDef.Name AS DocName, ReleaseSetup.UserName, BatchDef.Name AS BatchClassName, BatchDef.BatchDefID 
FROM BatchDef INNER JOIN ReleaseSetup ON BatchDef.BatchDefID = ReleaseSetup.BatchDefID 
 INNER JOIN ReleaseScript ON ReleaseScript.RelScriptID = ReleaseSetup.RelScriptID 
 INNER JOIN DocumentDef ON ReleaseSetup.DocDefID = DocumentDef.DocDefID 
 INNER JOIN ReleaseLink ON ReleaseLink.RelSetupID = ReleaseSetup.RelSetupID 
 WHERE ReleaseSetup.BatchDefID = {0} 
ORDER BY ReleaseSetup.RelSetupID";
                command.Command = String.Format(strSQL, nBatchDefId);

                KdoRecordset recordset = command.OpenRecordset();
                using (new KcRecordset(ref recordset))
                {
                    recordset.Table = "ReleaseLink";
                    while (!recordset.EOF)
                    {
                        ReleaseSetup oRelSetup;
                        int relSetupID = recordset.get_FieldValueLong("RelSetupID");
                        string relName = recordset.get_FieldValueString("RelName");
                        string type = recordset.get_FieldValueString("DisplayName");
                        string batchName = recordset.get_FieldValueString("BatchClassName");
                        string docName = recordset.get_FieldValueString("DocName");

                        // Rows come sorted by RelSetupID, but the dictionary lookup groups links
                        // correctly in any order.
                        if (!relSetups.ContainsKey(relSetupID))
                        {
                            string strImageDir = recordset.get_FieldValueString("ImageDir");
                            string strOCRDir = recordset.get_FieldValueString("OCRDir");
                            string strPDFDir = recordset.get_FieldValueString("PDFDir");
                            string strSetupProgID = recordset.get_FieldValueString("RelSetupProgID");
                            oRelSetup = new ReleaseSetup(relSetupID);
                            oRelSetup.Name = relName;
                            oRelSetup.Type = type;
                            oRelSetup.BatchName = batchName;
                            oRelSetup.DocName = docName;
                            oRelSetup.ImageDir = strImageDir;
                            oRelSetup.OCRDir = strOCRDir;
                            oRelSetup.PDFDir = strPDFDir;
                            oRelSetup.SetupProgId = strSetupProgID;
                            relSetups.Add(relSetupID, oRelSetup);
                        }
                        else
                        {
                            oRelSetup = relSetups[relSetupID];
                        }

                        string destination = recordset.get_FieldValueString("Destination");
                        int srcType = recordset.get_FieldValueLong("SourceType");
                        string source = recordset.get_FieldValueString("Source");
                        // AddReleaseLink puts the link into the bucket for its storage folder
                        // type.
                        ReleaseLink oRelLink = new ReleaseLink(source,srcType,destination);

                        oRelSetup.AddReleaseLink(oRelLink);

                        recordset.MoveNext();
                    }
                    recordset.Close();
                }
            }

            //-----------------------------------------------------------------
            // Get Custom Properties of Release Setup..
            command = oKdoDatabase.GetNewCommand("#", CommandType.kdoCmdSQLStatement);
            using (new KcCommand(ref command))
            {
                // Reads the custom properties of all setups in the database; rows of setups
                // outside this batch class are skipped below.
                string strSQL = @"SELECT * 
FROM CustomProperty 
ORDER BY RelSetupID";
                command.Command = strSQL;

                KdoRecordset recordset = command.OpenRecordset();
                using (new KcRecordset(ref recordset))
                {
                    recordset.Table = "CustomProperty";
                    while (!recordset.EOF)
                    {
                        string name = recordset.get_FieldValueString("Name");
                        int relSetupID = recordset.get_FieldValueLong("RelSetupID");
                        string value = recordset.get_FieldValueString("Value");

                        if (relSetups.ContainsKey(relSetupID))
                        {
                            var relItem = relSetups[relSetupID];
                            // Every property is kept by name, so SupportExpandCustomDir can check
                            // for its key later.
                            relItem.CustomProperties[name] = value;
                            switch (name)
                            {
                                case "IMG Default Storage":
                                    // Boolean.TryParse sets its out value to false on failure, so
                                    // the true initializer never survives. Only text that parses
                                    // as True, in any letter case, gives true; values such as "1"
                                    // or "" give false.
                                    bool outImgSetting = true;
                                    Boolean.TryParse(value, out outImgSetting);
                                    relItem.IsUseDefaultStorageforImage = outImgSetting;
                                        break;
                                case "PDF Default Storage":
                                    bool outPdfSetting = true;
                                    Boolean.TryParse(value, out outPdfSetting);
                                    relItem.IsUseDefaultStorageforPDF = outPdfSetting;
                                    break;
                                case "OCR Default Storage":
                                    bool outOcrSetting = true;
                                    Boolean.TryParse(value, out outOcrSetting);
                                    relItem.IsUseDefaultStorageforOCR = outOcrSetting;
                                    break;
                            }
                        }
                        recordset.MoveNext();
                    }
                    recordset.Close();
                }
            }

            return relSetups;
        }

        //-----------------------------------------------------------------
        // Substitue Release setup. identified by batch id.
        //-----------------------------------------------------------------
        private void SubstituteReleaseSetups(IKdoDatabase oKdoDatabase, int nBatchDefId,Dictionary<int, ReleaseSetup> relSetups)
        {
            // Refills the shared list so the later steps see this batch class's setups, reading
            // them first when the caller passes null.
            m_oReleaseSetupList.Clear();
            if (relSetups == null)
            {
                relSetups = GetReleaseSetups(oKdoDatabase, nBatchDefId);
            }

            foreach (KeyValuePair<int, ReleaseSetup> item in relSetups)
            {
                m_oReleaseSetupList[item.Key] = item.Value;
            }

            // Custom properties are handled first, using the setups just placed in
            // m_oReleaseSetupList for their descriptions and index paths.
            SubstituteCustomProperties(oKdoDatabase, nBatchDefId);

            KdoCommand command = oKdoDatabase.GetNewCommand("qryReleaseSetup_002", CommandType.kdoCmdQueryDef);
            using (new KcCommand(ref command))
            {
                KdoParameter oParam = command.AddParameter("BatchDefID", nBatchDefId, 0, ParameterType.kdoParamInput);
                using (new KcParameter(ref oParam))
                {
                    KdoRecordset recordset = command.OpenRecordset();
                    using (new KcRecordset(ref recordset))
                    {
                        recordset.Table = "ReleaseSetup";

                        // ConnectString is substituted without validation. The three directory
                        // columns are paths and are validated when ValidatePath is set.
                        SubstitutionField[] arrSubstitutionFields = new SubstitutionField[]{
                            new SubstitutionField(m_cstrCONNECT_STRING),
                            new SubstitutionField(m_cstrRELEASE_DIR, true),
                            new SubstitutionField(m_cstrTEXT_FILE_DIR, true),
                            new SubstitutionField(m_cstrGALTARIX_PDF_DIR, true),
                        };
                        SubstituteValues(recordset, arrSubstitutionFields);
                        recordset.Close();
                    }
                }
            }

            // Substitute all release link after substitute release setup...
            SubstituteReleaseLink(oKdoDatabase, nBatchDefId);
        }

        /// <summary>
        /// Names a recordset column to substitute and whether its new value is a filesystem path
        /// for ValidateSubstitutionPath.
        /// </summary>
        internal class SubstitutionField
        {
            #region Private members
            private string m_strFieldName;
            private bool m_bPathSubstitution;
            #endregion

            #region ctor
            public SubstitutionField(string strFieldName)
                : this(strFieldName, false)
            {
            }

            public SubstitutionField(string strFieldName, bool bPathSubstitution)
            {
                m_strFieldName = strFieldName;
                m_bPathSubstitution = bPathSubstitution;
            }
            #endregion

            #region Public members
            public string FieldName
            {
                get { return m_strFieldName; }
            }

            public bool PathSubstitution
            {
                get { return m_bPathSubstitution; }
            }
            #endregion
        }

        /// <summary>
        /// In-memory copy of one release setup. It holds labels for the dialog, the three directory
        /// columns, default-storage flags from custom properties, and its release links sorted into
        /// one list per storage folder type. The path getters assemble a path from those links, and
        /// the dir methods compare a directory column with them or replace it.
        /// </summary>
        internal class ReleaseSetup
        {
            private string m_strName;
            private string m_strType;
            private string m_strBatchClass;
            private string m_strDocClass;

            private int m_nRelSetupID = 0;
            /// <summary>
            /// Default to true; GetReleaseSetups overwrites them only when the matching custom
            /// property exists.
            /// </summary>
            private bool m_bOCRDefaultStorage = true;
            private bool m_bIMGDefaultStorage = true;
            private bool m_bPDFDefaultStorage = true;
            
            private List<ReleaseLink> m_oOCRStorageFolder = new List<ReleaseLink>();
            private List<ReleaseLink> m_oDefaultStorageFolder = new List<ReleaseLink>();
            private List<ReleaseLink> m_oPDFStorageFolder = new List<ReleaseLink>();
            private List<ReleaseLink> m_oIndexStorageFolder = new List<ReleaseLink>();
            private List<ReleaseLink> m_oImageStorageFolder = new List<ReleaseLink>();
            /// <summary>
            /// Links whose storage folder type is UNKOWN and whose source is a text constant;
            /// SubstituteReleaseLink_TextConstant reads this list directly.
            /// </summary>
            public List<ReleaseLink> m_oTextConstantReleaseLink = new List<ReleaseLink>();
            private List<ReleaseLink> m_oDefaultFileName = new List<ReleaseLink>();

            Dictionary<string, string> m_lstCustomProps;

            public ReleaseSetup(int nRelSetupID)
            {
                m_nRelSetupID = nRelSetupID;
                m_lstCustomProps = new Dictionary<string, string>();
            }

            public string Name
            {
                get { return m_strName; }
                set { m_strName = value; }
            }

            public string Type
            {
                get { return m_strType; }
                set { m_strType = value; }
            }
         
            public string BatchName
            {
                get { return m_strBatchClass; }
                set { m_strBatchClass = value; }
            }
            
            public string DocName
            {
                get { return m_strDocClass; }
                set { m_strDocClass = value; }
            }

            /// <summary>
            /// Orders links by Index ascending for List.Sort. Links with different StorageFolder
            /// values throw ArgumentException, so each list passed to BuildPath must hold a single
            /// storage folder type, which AddReleaseLink's bucketing provides.
            /// </summary>
            private static int CompareReleaseLink(ReleaseLink x, ReleaseLink y)
            {
                if (x.StorageFolder != y.StorageFolder)
                {
                    throw new System.ArgumentException("Not the same type.");
                }
                else
                {
                    if ((x == null) || (y == null))
                    {
                        throw new System.ArgumentException("One argument is null.");
                    }
                    else
                    {
                        return x.Index - y.Index;
                    }
                }
            }

            public bool IsUseDefaultStorageforPDF
            {
                get { return m_bPDFDefaultStorage; }
                set { m_bPDFDefaultStorage = value; }
            }

            public bool IsUseDefaultStorageforOCR
            {
                get { return m_bOCRDefaultStorage; }
                set { m_bOCRDefaultStorage = value; }
            }

            public bool IsUseDefaultStorageforImage
            {
                get { return m_bIMGDefaultStorage; }
                set { m_bIMGDefaultStorage = value; }
            }

            public string ImageDir
            {
                get;set;
            }

            public string OCRDir
            {
                get; set;
            }

            public string PDFDir
            {
                get; set;
            }

            public string SetupProgId { get; set; }

            public Dictionary<string, string> CustomProperties
            {
                get
                {
                    return m_lstCustomProps;
                }
            }

            public int RelSetupID
            {
                get
                {
                    return m_nRelSetupID;
                }
            }

            /// <summary>
            /// Used by ShouldExpand: true when any of the three directory columns is non-empty.
            /// </summary>
            public bool HasReleaseSetupDir()
            {
                return !string.IsNullOrEmpty(ImageDir) || !string.IsNullOrEmpty(OCRDir) || !string.IsNullOrEmpty(PDFDir);

            }

            /// <summary>
            /// Expansion applies only to setups whose ProgID is the one listed in the switch
            /// (matched case-sensitively) and that have a "Use Default Storage" custom property,
            /// whatever its value.
            /// </summary>
            public bool SupportExpandCustomDir()
            {
                bool blSupportCustomDir = false;
                switch (SetupProgId)
                {
                    case "TextRel.kfxreleasesetupscript":
                        if (m_lstCustomProps.ContainsKey("Use Default Storage"))
                        {
                            blSupportCustomDir = true;
                        }
                        break;
                    default:
                        break;
                }

                return blSupportCustomDir;
            }

            /// <summary>
            /// Maps the column-name constants to the directory properties. Any other key gives "",
            /// which SubstituteReleaseLink_StorageFolderEx treats as nothing to do.
            /// </summary>
            public string GetRelSetupDir(string dirType)
            {
                switch (dirType)
                {
                    case m_cstrRELEASE_DIR:
                        return ImageDir;
                    case m_cstrTEXT_FILE_DIR:
                        return OCRDir;
                    case m_cstrGALTARIX_PDF_DIR:
                        return PDFDir;
                    default:
                        return "";
                }
            }

            /// <summary>
            /// Unknown keys are ignored. SubstituteValues calls this with the substituted column
            /// value, so the later link pass compares against the new directory.
            /// </summary>
            public void SetRelSetupDir(string dirType, string path)
            {
                switch (dirType)
                {
                    case m_cstrRELEASE_DIR:
                        ImageDir = path;
                        break;
                    case m_cstrTEXT_FILE_DIR:
                        OCRDir = path;
                        break;
                    case m_cstrGALTARIX_PDF_DIR:
                        PDFDir = path;
                        break;
                    default:
                        break;
                }
            }

            /// <summary>
            /// True only when the directory column is non-empty and equals, ignoring case, the path
            /// built from the links the storage flag selects. Example: ImageDir "D:\Out\Img", image
            /// default storage false, and image links displaying "D:", "Out", "Img" build
            /// "D:\Out\Img", so the result is true.
            /// </summary>
            public bool CompareDirWithLinks(string dirType)
            {
                switch (dirType)
                {
                    case m_cstrRELEASE_DIR:
                        return CompareImageDirWithLinks();
                    case m_cstrTEXT_FILE_DIR:
                        return CompareOCRDirWithLinks();
                    case m_cstrGALTARIX_PDF_DIR:
                        return ComparePDFDirWithLinks();

                }
                return false;
            }

            /// <summary>
            /// Clears only the in-memory link list for the type; database rows are removed
            /// separately.
            /// </summary>
            public void ResetReleaseLinkDir(string dirType)
            {
                switch (dirType)
                {
                    case m_cstrRELEASE_DIR:
                        m_oImageStorageFolder.Clear();
                        break;
                    case m_cstrTEXT_FILE_DIR:
                        m_oOCRStorageFolder.Clear();
                        break;
                    case m_cstrGALTARIX_PDF_DIR:
                        m_oPDFStorageFolder.Clear();
                        break;
                    default:
                        break;
                }
            }

            private bool CompareImageDirWithLinks()
            {
                if (!string.IsNullOrEmpty(ImageDir))
                {
                    if (string.Compare(GetImageStoragePath(), ImageDir, true) == 0)
                    {
                        return true;
                    }
                }
                return false;
            }

            private bool CompareOCRDirWithLinks()
            {
                if (!string.IsNullOrEmpty(OCRDir))
                {
                    if (string.Compare(GetOCRStoragePath(), OCRDir, true) == 0)
                    {
                        return true;
                    }
                }
                return false;
            }

            private bool ComparePDFDirWithLinks()
            {
                if (!string.IsNullOrEmpty(PDFDir))
                {
                    if (string.Compare(GetPDFStoragePath(), PDFDir, true) == 0)
                    {
                        return true;
                    }
                }
                return false;
            }

            /// <summary>
            /// Links of type UNKOWN are kept only when their source is a text constant; others are
            /// dropped.
            /// </summary>
            public void AddReleaseLink(ReleaseLink oItem)
            {
                switch (oItem.StorageFolder)
                {
                    case ReleaseLink.StorageFolderType.IMAGE:
                        m_oImageStorageFolder.Add( oItem);
                        break;
                    case ReleaseLink.StorageFolderType.PDF:
                        m_oPDFStorageFolder.Add(oItem);
                        break;
                    case ReleaseLink.StorageFolderType.INDEX:
                        m_oIndexStorageFolder.Add(oItem);
                        break;
                    case ReleaseLink.StorageFolderType.OCR:
                        m_oOCRStorageFolder.Add(oItem);
                        break;
                    case ReleaseLink.StorageFolderType.DEFAULT:
                        m_oDefaultStorageFolder.Add(oItem);
                        break;
                    case ReleaseLink.StorageFolderType.DEFAULT_FILE_NAME:
                        m_oDefaultFileName.Add(oItem);
                        break;
                    case ReleaseLink.StorageFolderType.UNKOWN:
                        if (oItem.SourceType == ReleaseLink.SourceTypeEnum.DORVOLIN_REL_TEXTCONSTANT)
                        {
                            m_oTextConstantReleaseLink.Add(oItem);
                        }
                        break;
                    default:
                        break;
                }
            }

            /// <summary>
            /// Sorts the list in place by Index and joins the displayed texts, adding the separator
            /// only where a part does not already end with it, then trims trailing separators.
            /// Example: parts "\\srv", "share", "dir\" give "\\srv\share\dir". With "" as the
            /// separator, as for file names, EndsWith always holds, so parts join directly; TrimEnd
            /// with an empty array then trims trailing white space instead. An empty list gives "".
            /// </summary>
            private string BuildPath(List<ReleaseLink> oPathList, string strSeparator="\\")
            {
                string strPath = string.Empty;
                oPathList.Sort(CompareReleaseLink);

                for (int i = 0; i < oPathList.Count; ++i)
                {
                    strPath += oPathList[i].GetDisplayedText();
                    if (!strPath.EndsWith(strSeparator))
                    {
                        strPath += strSeparator;
                    }
                }
                return strPath.TrimEnd(strSeparator.ToCharArray());
            }

            /// <summary>
            /// With PDF default storage on, the PDF path is the default storage folder path; the
            /// image and OCR getters below follow the same pattern.
            /// </summary>
            public string GetPDFStoragePath()
            {
                if (m_bPDFDefaultStorage)
                {
                    return BuildPath(m_oDefaultStorageFolder);
                }
                else
                {
                    return BuildPath(m_oPDFStorageFolder);
                }
            }

            public string GetImageStoragePath()
            {
                if (m_bIMGDefaultStorage)
                {
                    return BuildPath(m_oDefaultStorageFolder);
                }
                else
                {
                    return BuildPath(m_oImageStorageFolder);
                }
            }

            public string GetOCRStoragePath()
            {
                if (m_bOCRDefaultStorage)
                {
                    return BuildPath(m_oDefaultStorageFolder);
                }
                else
                {
                    return BuildPath(m_oOCRStorageFolder);
                }
            }

            public string GetIndexStoragePath()
            {
                return BuildPath(m_oIndexStorageFolder);
            }

            public string GetDefaultStoragePath()
            {
                return BuildPath(m_oDefaultStorageFolder);
            }

            /// <summary>
            /// File name parts are joined with no separator.
            /// </summary>
            public string GetDefaultFileName()
            {
                return BuildPath(m_oDefaultFileName,"");
            }

            public void ResetDefaultStoragePath()
            {
                m_oDefaultStorageFolder.Clear();
            }

            public void ResetDefaultFileName()
            {
                m_oDefaultFileName.Clear();
            }
        }
        #endregion

        #region Path Substitution Dataset Helper Methods (private)
        /// <summary>
        /// Walks every row of recordset and handles each listed column. An empty directory column
        /// of a known release setup falls back to the path built from its links. If that setup uses
        /// default storage for that type, the column is skipped entirely. Load mode records the
        /// value. Write mode writes Substitution(curr, curr) back whenever it is non-empty, so an
        /// unmatched value is rewritten unchanged and, for path columns, still validated.
        /// </summary>
        private void SubstituteValues(IKdoRecordset recordset, SubstitutionField[] arrSubstitutionFields)
        {
            while (!recordset.EOF)
            {
                int relSetupID = 0;
                string batchName = "";

                // RelSetupID is read only when the recordset's Table is ReleaseSetup, ignoring
                // case; otherwise it stays 0 and the release setup lookups below miss.
                if (recordset.Table.Equals("ReleaseSetup", StringComparison.CurrentCultureIgnoreCase))
                {
                    relSetupID = recordset.get_FieldValueLong("RelSetupID");
                }

                if (recordset.Table.Equals("BatchDef", StringComparison.CurrentCultureIgnoreCase))
                {
                    batchName = recordset.get_FieldValueString("Name");
                }

                foreach (SubstitutionField field in arrSubstitutionFields)
                {
                    String curr = recordset.get_FieldValueString(field.FieldName);

                    bool blDefaultStorage = false;
                    if (String.IsNullOrEmpty(curr))
                    {
                        // Only the three directory fields have a link fallback; other empty
                        // columns stay empty.
                        if (m_oReleaseSetupList.ContainsKey(relSetupID))
                        {
                            switch (field.FieldName)
                            {
                                case m_cstrRELEASE_DIR:
                                    curr = m_oReleaseSetupList[relSetupID].GetImageStoragePath();
                                    blDefaultStorage = m_oReleaseSetupList[relSetupID].IsUseDefaultStorageforImage;
                                    break;
                                case m_cstrTEXT_FILE_DIR:
                                    curr = m_oReleaseSetupList[relSetupID].GetOCRStoragePath();
                                    blDefaultStorage = m_oReleaseSetupList[relSetupID].IsUseDefaultStorageforOCR;
                                    break;
                                case m_cstrGALTARIX_PDF_DIR:
                                    curr = m_oReleaseSetupList[relSetupID].GetPDFStoragePath();
                                    blDefaultStorage = m_oReleaseSetupList[relSetupID].IsUseDefaultStorageforPDF;
                                    break;
                                default:
                                    break;
                            }
                        }
                    }

                    // blDefaultStorage can only become true through the empty-column fallback, so
                    // non-empty columns are always handled.
                    if (!blDefaultStorage)
                    {
                        if (m_bIsLoadForm)
                        {
                            SubstitutionDescription oDescription = new SubstitutionDescription();
                            if (m_oReleaseSetupList.ContainsKey(relSetupID))
                            {
                                oDescription.m_strConnectorName = m_oReleaseSetupList[relSetupID].Name;
                                oDescription.m_strConnectorType = m_oReleaseSetupList[relSetupID].Type;
                                oDescription.m_strBatchClass = m_oReleaseSetupList[relSetupID].BatchName;
                                oDescription.m_strDocClass = m_oReleaseSetupList[relSetupID].DocName;
                                oDescription.m_strType = "Release Setup";
                            }
                            else
                            {
                                oDescription.m_strConnectorName = "";
                                oDescription.m_strConnectorType = "";
                                oDescription.m_strBatchClass = batchName;
                                oDescription.m_strDocClass = "";
                                // Rows without a known release setup are labelled as the batch
                                // class image directory.
                                oDescription.m_strType = "Image Dir";
                            }
                            oDescription.m_strProperty = field.FieldName;
                            LoadSubstitution(curr, oDescription);
                        }
                        else
                        {
                            string value = Substitution(curr, curr);
                            if (!string.IsNullOrEmpty(value))
                            {
                                // Validation throws DorvolinException on an unreachable path
                                // before the value is written; this ends the pass and rolls back
                                // the caller's transaction.
                                if (m_bValidatePath && field.PathSubstitution)
                                {
                                    ValidateSubstitutionPath(value);
                                }

                                // store the substituted value
                                if (m_bExpandDirToReleaseLink && m_oReleaseSetupList.ContainsKey(relSetupID) && m_oReleaseSetupList[relSetupID].SupportExpandCustomDir())
                                {
                                    // Keeps the substituted directory in the ReleaseSetup, so
                                    // SubstituteReleaseLink_StorageFolderEx can compare it with
                                    // the links and rewrite them.
                                    ReleaseSetup oItem = m_oReleaseSetupList[relSetupID];
                                    switch (field.FieldName)
                                    {
                                        case m_cstrRELEASE_DIR:
                                        case m_cstrTEXT_FILE_DIR:
                                        case m_cstrGALTARIX_PDF_DIR:
                                            oItem.SetRelSetupDir(field.FieldName, value);
                                            break;
                                        default:
                                            break;
                                    }
                                }
                                // Each field is written and saved with its own Update call.
                                recordset.set_FieldValue(field.FieldName, value);
                                recordset.Update();
                            }
                        }
                    }

                }
                recordset.MoveNext();
            }
        }

        /// <summary>
        /// Substitutes custom property values of the batch class's release setups, read through a
        /// stored procedure. The "Custom Index File Name" and "ASCII File Name" properties are also
        /// tried as a full path: the setup's index storage path, a backslash, then the value. In
        /// write mode a plain match updates Value. Otherwise, a match on the full path deletes the
        /// row, and an "Index File Name" row holding the new full path is added once the walk ends.
        /// </summary>
        private void SubstituteCustomProperties(IKdoDatabase kdoDb, int nBatchDefId)
        {
            KdoCommand command = kdoDb.GetNewCommand("procGetReleaseSetupCustomProps", CommandType.kdoCmdStoredProc);
            using (new KcCommand(ref command))
            {
                KdoParameter oParam = command.AddParameter("lBatchDefID", nBatchDefId, 0, ParameterType.kdoParamInput);
                using (new KcParameter(ref oParam))
                {
                    KdoRecordset recordset = command.OpenRecordset();
                    using (new KcRecordset(ref recordset))
                    {
                        Dictionary<int, String> NewIndexFileNameCol = new Dictionary<int, string>();

                        recordset.Table = "CustomProperty";
                        while (!recordset.EOF)
                        {
                            String value = recordset.get_FieldValueString("Value");
                            int relSetupID = recordset.get_FieldValueLong("RelSetupID");

                            if (m_bIsLoadForm)
                            {
                                SubstitutionDescription oDescription = new SubstitutionDescription();
                                if (m_oReleaseSetupList.ContainsKey(relSetupID))
                                {
                                    oDescription.m_strConnectorName = m_oReleaseSetupList[relSetupID].Name;
                                    oDescription.m_strConnectorType = m_oReleaseSetupList[relSetupID].Type;
                                    oDescription.m_strBatchClass = m_oReleaseSetupList[relSetupID].BatchName;
                                    oDescription.m_strDocClass = m_oReleaseSetupList[relSetupID].DocName;
                                    oDescription.m_strProperty = recordset.get_FieldValueString("Name");
                                    oDescription.m_strType = "Release Setup";
                                    LoadSubstitution(value, oDescription);
                                }
                                // A second candidate is recorded for file name properties, using
                                // the combined path and the same description object. Example:
                                // index links "D:", "Idx" and value "out.txt" give
                                // "D:\Idx\out.txt".
                                if ((recordset.get_FieldValueString("Name").Equals("Custom Index File Name", StringComparison.CurrentCultureIgnoreCase) || recordset.get_FieldValueString("Name").Equals("ASCII File Name", StringComparison.CurrentCultureIgnoreCase))
                                    && m_oReleaseSetupList.ContainsKey(relSetupID))
                                {
                                    value = m_oReleaseSetupList[relSetupID].GetIndexStoragePath() + @"\" + value;
                                    oDescription.m_strProperty = recordset.get_FieldValueString("Name");
                                    LoadSubstitution(value, oDescription);
                                }
                            }
                            else
                            {
                                // An empty value, or one with no match, gives "" here, which moves
                                // on to the file name check.
                                string strNewValue = Substitution(value, "");
                                if (strNewValue.Length > 0)
                                {
                                    // The row's PathSubstitution flag decides validation; any
                                    // non-zero value marks a path.
                                    bool bPathSubstitution = (recordset.get_FieldValueShort("PathSubstitution") == 0) ? false : true;

                                    if (m_bValidatePath && bPathSubstitution)
                                    {
                                        ValidateSubstitutionPath(strNewValue);
                                    }

                                    recordset.set_FieldValue("Value", strNewValue);
                                    recordset.Update();
                                }
                                else if (recordset.get_FieldValueString("Name").Equals("Custom Index File Name", StringComparison.CurrentCultureIgnoreCase) || recordset.get_FieldValueString("Name").Equals("ASCII File Name", StringComparison.CurrentCultureIgnoreCase))
                                {
                                    if (m_oReleaseSetupList.ContainsKey(relSetupID))
                                    {
                                        value = m_oReleaseSetupList[relSetupID].GetIndexStoragePath() + @"\" + value;
                                        // Example: with a pair from "D:\Idx\out.txt" to
                                        // "E:\Idx\out.txt", the row is deleted and later replaced
                                        // by an Index File Name row holding "E:\Idx\out.txt".
                                        strNewValue = Substitution(value, "");
                                        if (!string.IsNullOrEmpty(strNewValue))
                                        {
                                            NewIndexFileNameCol.Add(relSetupID, strNewValue);
                                            recordset.Delete();
                                            recordset.Update();
                                        }
                                    }
                                }
                            }

                            recordset.MoveNext();
                        }

                        // Check if the Index File Name need to be added
                        foreach (var item in NewIndexFileNameCol)
                        {
                            // Each recorded setup gets one new row, with its RelSetupID taken from
                            // the dictionary key.
                            recordset.AddNew();
                            recordset.set_FieldValue("Name", "Index File Name");
                            recordset.set_FieldValue("Value", item.Value);
                            recordset.set_FieldValue("RelSetupID", item.Key);
                            recordset.Update();
                        }

                        recordset.Close();
                    }
                }
            }
        }

        /// <summary>
        /// File.GetAttributes throws when the path cannot be reached. That turns into a
        /// DorvolinException with resource message 100, which aborts the current transaction through the
        /// caller's rollback.
        /// </summary>
        private void ValidateSubstitutionPath(string strPath)
        {
            try
            {
                // GetAttributes is called only for its exception; the attributes are discarded,
                // and both files and directories pass.
                File.GetAttributes(strPath);
            }
            catch (Exception e)
            {
                DorvolinResourceManager oResMgr = new DorvolinResourceManager("Galtarix.AscentCapture.AdminDataSubstitution.Resource");
                // The caught exception's message is the format argument, so the underlying reason
                // appears in the error text.
                string message = oResMgr.GetFormattedString(100, e.Message);
                throw new DorvolinException("AdminDataSubstitution", 100, message);
            }
        }

        /// <summary>
        /// Order matters. The default storage folder pass rewrites the in-memory default links
        /// before the directory passes run. For a setup using default storage, those passes build
        /// image, OCR and PDF paths from the default links. Text constants run last.
        /// </summary>
        private void SubstituteReleaseLink(IKdoDatabase kdoDb, int nBatchDefId)
        {
            SubstituteReleaseLink_StorageFolder(kdoDb, nBatchDefId, m_cstrDEFAULT_STORAGE_FOLDER);
            SubstituteReleaseLink_StorageFolder(kdoDb, nBatchDefId, m_cstrDEFAULT_FILE_NAME);
            SubstituteReleaseLink_StorageFolder(kdoDb, nBatchDefId, m_cstrRELEASE_DIR);
            SubstituteReleaseLink_StorageFolder(kdoDb, nBatchDefId, m_cstrTEXT_FILE_DIR);
            SubstituteReleaseLink_StorageFolder(kdoDb, nBatchDefId, m_cstrGALTARIX_PDF_DIR);
            SubstituteReleaseLink_TextConstant(kdoDb, nBatchDefId);
        }

        /// <summary>
        /// Text constant links carry their value in SourceName. Load mode records each one with its
        /// destination as the property. Write mode acts only when the constant changes: it deletes
        /// the setup's link rows whose Destination matches this one through LIKE and inserts one
        /// row with the new text, SourceType 1 and the same destination. The in-memory list keeps
        /// the old constant.
        /// </summary>
        private void SubstituteReleaseLink_TextConstant(IKdoDatabase kdoDb, int nBatchDefId)
        {
            foreach (int relSetupID in m_oReleaseSetupList.Keys)
            {
                ReleaseSetup oRelSetup = m_oReleaseSetupList[relSetupID];
                List<ReleaseLink> oTextConstants = oRelSetup.m_oTextConstantReleaseLink;

                for (int i = 0; i < oTextConstants.Count; ++i)
                {
                    string constant = oTextConstants[i].SourceName;

                    if (m_bIsLoadForm)
                    {

                        SubstitutionDescription oDescription = new SubstitutionDescription();
                        oDescription.m_strConnectorName = m_oReleaseSetupList[relSetupID].Name;
                        oDescription.m_strConnectorType = m_oReleaseSetupList[relSetupID].Type;
                        oDescription.m_strBatchClass = m_oReleaseSetupList[relSetupID].BatchName;
                        oDescription.m_strDocClass = m_oReleaseSetupList[relSetupID].DocName;
                        oDescription.m_strProperty = oTextConstants[i].Destination;
                        oDescription.m_strType = "Text Constant";
                        LoadSubstitution(constant, oDescription);
                    }
                    else
                    {
                        string strNewText = Substitution(constant, constant);
                        if (constant == strNewText)
                        {
                            continue;
                        }
                        KdoCommand command = kdoDb.GetNewCommand("#", CommandType.kdoCmdSQLStatement);
                        using (new KcCommand(ref command))
                        {
                            // Destination goes to LIKE as given, with no wildcard added.
                            command.Command = "DELETE FROM ReleaseLink WHERE RelSetupID=" + kdoDb.FormatCommandValue("ReleaseLink", "RelSetupID", relSetupID, command) + " AND Destination LIKE " + kdoDb.FormatCommandValue("ReleaseLink", "Destination", oTextConstants[i].Destination, command);
                            command.Execute(false);

                            KdoRecordset recordset = kdoDb.OpenTableForInsert("ReleaseLink");
                            using (new KcRecordset(ref recordset))
                            {
                                recordset.AddNew();
                                recordset.set_FieldValue("RelSetupID", relSetupID);
                                recordset.set_FieldValue("Source", strNewText);
                                recordset.set_FieldValue("SourceType", 1);
                                recordset.set_FieldValue("Destination", oTextConstants[i].Destination);

                                recordset.Update();
                                recordset.Close();
                            }
                        }
                    }

                }

            }
        }

        /// <summary>
        /// Returns the batch class Name from its first row, or an empty string when the ID has no
        /// row.
        /// </summary>
        private string GetBatchDefName(IKdoDatabase oKdoDatabase, int nBatchDefId)
        {
            string strBatchDefName = string.Empty;
            KdoCommand command = oKdoDatabase.GetNewCommand("qryBatchDef_FromID", CommandType.kdoCmdQueryDef);
            using (new KcCommand(ref command))
            {
                KdoParameter oParam = command.AddParameter("BatchDefID", nBatchDefId, 0, ParameterType.kdoParamInput);
                using (new KcParameter(ref oParam))
                {
                    KdoRecordset recordset = command.OpenRecordset();
                    using (new KcRecordset(ref recordset))
                    {
                        if (!recordset.EOF)
                        {
                            strBatchDefName = recordset.get_FieldValueString("Name");
                        }
                        recordset.Close();
                    }
                }
            }
            return strBatchDefName;
        }

        /// <summary>
        /// Assigns the serialized XML to the Value column of each Data row stored for the field.
        /// </summary>
        private void UpdateExternalField(IKdoDatabase kdoDb, int nFieldDefId, string strExternalFieldXml)
        {
            KdoCommand command = kdoDb.GetNewCommand("#", CommandType.kdoCmdSQLStatement);
            using (new KcCommand(ref command))
            {
                command.Command = @"SELECT * 
FROM FieldDefCustomStringStorage 
WHERE FieldDefID=" + kdoDb.FormatCommandValue ("FieldDefCustomStringStorage", "FieldDefID", nFieldDefId, command) + 
@" AND Name=" + kdoDb.FormatCommandValue("FieldDefCustomStringStorage", "Name", "Galtarix.ExternalField.Data", command);
                KdoRecordset recordset = command.OpenRecordset();
                using (new KcRecordset(ref recordset))
                {
                    recordset.Table = "FieldDefCustomStringStorage";
                    while (!recordset.EOF)
                    {
                        recordset.set_FieldValue("Value", strExternalFieldXml);
                        recordset.MoveNext();
                    }
                    recordset.Close();
                }
            }
        }

        /// <summary>
        /// Expands one directory column of a setup into storage folder release links. If the
        /// directory already equals the path built from the links, the column in ReleaseSetup is
        /// only cleared. Otherwise the column is cleared, the matching links are deleted, and one
        /// link per path segment is inserted. An empty directory, or a key other than the three
        /// directory names, returns without change.
        /// </summary>
        private void SubstituteReleaseLink_StorageFolderEx(IKdoDatabase kdoDb, int nBatchDefId, ReleaseSetup oRelSetup, string strKey)
        {
            if (string.IsNullOrEmpty(oRelSetup.GetRelSetupDir(strKey)))
            {
                return;
            }

            bool bSave2Db = false;
            bool bHasReleaseLink = false;
            string strStorageType = "";
            switch (strKey)
            {
                case m_cstrRELEASE_DIR:
                    strStorageType = "IMG Storage Folder";
                    break;
                case m_cstrTEXT_FILE_DIR:
                    strStorageType = "OCR Storage Folder";
                    break;
                case m_cstrGALTARIX_PDF_DIR:
                    strStorageType = "PDF Storage Folder";
                    break;
                default:
                    return;
            }

            if ( oRelSetup.CompareDirWithLinks(strKey))
            {
                bHasReleaseLink = true;
                bSave2Db = false;
            }
            else
            {
                // Always true here because of the early return, so the UPDATE below runs in both
                // cases.
                bHasReleaseLink = !string.IsNullOrEmpty(oRelSetup.GetRelSetupDir(strKey));
                bSave2Db = true;
            }
            
            if (bHasReleaseLink)
            {
                KdoCommand command = kdoDb.GetNewCommand("#", CommandType.kdoCmdSQLStatement);
                using (new KcCommand(ref command))
                {
                    // strKey is one of the three column-name constants and is concatenated into
                    // the SQL as a column name.
                    command.Command = "UPDATE ReleaseSetup SET " + strKey + "=" + command.Database.FormatCommandValue("ReleaseSetup", strKey, "", command) + " WHERE RelSetupID=" + command.Database.FormatCommandValue("ReleaseSetup", "RelSetupID", oRelSetup.RelSetupID, command);
                    command.Execute(false);
                }
            }

            if (bSave2Db)
            {
                string strDir = oRelSetup.GetRelSetupDir(strKey);
                // Splitting drops empty parts, so repeated or leading backslashes vanish; the UNC
                // prefix is restored on the first part below.
                string[] dirArray = strDir.Split(new char[] { '\\' }).Where(v => !string.IsNullOrEmpty(v)).ToArray();

                // delete all existing storage folder release links and recreate them from the release setup folder
                oRelSetup.ResetReleaseLinkDir(strKey);
                KdoCommand command = kdoDb.GetNewCommand("#", CommandType.kdoCmdSQLStatement);
                using (new KcCommand(ref command))
                {
                    // Deletes links whose Destination starts with the storage type and '#', the
                    // prefix of the "type#position#total" names written below.
                    command.Command = "DELETE FROM ReleaseLink WHERE RelSetupID=" + kdoDb.FormatCommandValue("ReleaseLink", "RelSetupID", oRelSetup.RelSetupID, command) + " AND Destination LIKE " + kdoDb.FormatCommandValue("ReleaseLink", "Destination", strStorageType + "#%", command);
                    command.Execute(false);
                    KdoRecordset recordset = kdoDb.OpenTableForInsert("ReleaseLink");
                    bool bStartWithUNCPath = strDir.StartsWith(@"\\");
                    using (new KcRecordset(ref recordset))
                    {
                        int nIndex = 0;
                        foreach (string v in dirArray)
                        {
                            ReleaseLink item = new ReleaseLink(v);
                            // Example: "\\srv\share\img" gives parts "srv", "share", "img" and
                            // destinations "IMG Storage Folder#1#3" through "IMG Storage
                            // Folder#3#3", with the first link built from "\\srv".
                            string strStorageFolderName = string.Format("{0}#{1}#{2}", strStorageType, nIndex + 1, dirArray.Length);
                            item.Destination = strStorageFolderName;
                            if (bStartWithUNCPath && (nIndex == 0)) 
                            {
                                // The first part of a UNC path gets its leading backslashes back
                                // and uses source type 1.
                                item = new ReleaseLink(@"\\" + v, 1, strStorageFolderName);
                            }

                            recordset.AddNew();
                            recordset.set_FieldValue("RelSetupID", oRelSetup.RelSetupID);
                            recordset.set_FieldValue("Source", item.SourceName);
                            recordset.set_FieldValue("SourceType", item.SourceType);
                            recordset.set_FieldValue("Destination", item.Destination);
                            recordset.Update();
                            ++nIndex;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Handles one link key for every release setup of the batch class. The two default keys
        /// work on the path built from their links: load mode records it, and write mode
        /// substitutes it and, if it changes, replaces the matching link rows and in-memory links.
        /// The three directory keys only call SubstituteReleaseLink_StorageFolderEx for setups that
        /// support expansion, in either mode. Any other key returns.
        /// </summary>
        private void SubstituteReleaseLink_StorageFolder(IKdoDatabase kdoDb, int nBatchDefId, string strKey)
        {
            foreach (int relSetupID in m_oReleaseSetupList.Keys)
            {
                ReleaseSetup oRelSetup = m_oReleaseSetupList[relSetupID];
                string oldValue = "";
                switch (strKey)
                {
                    case m_cstrDEFAULT_STORAGE_FOLDER:
                        oldValue = oRelSetup.GetDefaultStoragePath();
                        break;
                    case m_cstrDEFAULT_FILE_NAME:
                        oldValue = oRelSetup.GetDefaultFileName();
                        break;
                    case m_cstrRELEASE_DIR:
                    case m_cstrTEXT_FILE_DIR:
                    case m_cstrGALTARIX_PDF_DIR:
                        if (m_bExpandDirToReleaseLink && oRelSetup.SupportExpandCustomDir())
                        {
                            SubstituteReleaseLink_StorageFolderEx(kdoDb, nBatchDefId, oRelSetup, strKey);
                        }
                        // continue skips the record-or-write code below, which applies only to the
                        // default keys.
                        continue;
                    default:
                        return;
                }


                if (m_bIsLoadForm)
                {
                    SubstitutionDescription oDescription = new SubstitutionDescription();
                    oDescription.m_strConnectorName = m_oReleaseSetupList[relSetupID].Name;
                    oDescription.m_strConnectorType = m_oReleaseSetupList[relSetupID].Type;
                    oDescription.m_strBatchClass = m_oReleaseSetupList[relSetupID].BatchName;
                    oDescription.m_strDocClass = m_oReleaseSetupList[relSetupID].DocName;
                    oDescription.m_strProperty = strKey;
                    oDescription.m_strType = "Release Setup";

                    LoadSubstitution(oldValue, oDescription);
                }
                else
                {
                    // Unlike column substitution, unchanged values are not written here.
                    string newValue = Substitution(oldValue, oldValue);
                    if (oldValue != newValue)
                    {
                        KdoCommand command = kdoDb.GetNewCommand("#", CommandType.kdoCmdSQLStatement);
                        using (new KcCommand(ref command))
                        {
                            // Removes every link of this key for the setup, using the same
                            // "key#position#total" destination prefix that the inserts below
                            // produce.
                            command.Command = "DELETE FROM ReleaseLink WHERE RelSetupID=" + kdoDb.FormatCommandValue("ReleaseLink", "RelSetupID", relSetupID, command) + " AND Destination LIKE " + kdoDb.FormatCommandValue("ReleaseLink", "Destination", strKey + "#%", command);
                            command.Execute(false);
                            bool bSubFolderExists = false;
                            KdoRecordset recordset = kdoDb.OpenTableForInsert("ReleaseLink");
                            using (new KcRecordset(ref recordset))
                            {
                                switch (strKey)
                                {
                                    case m_cstrDEFAULT_STORAGE_FOLDER:
                                        // Example: old "C:\Rel" with new "\\nas\rel\out" writes
                                        // "\\nas" as "Default Storage Folder#1#3", then "rel" as
                                        // #2#3 and "out" as #3#3, and rebuilds the in-memory
                                        // default links the same way.
                                        string[] arrFolder = newValue.Split(new char[] { '\\' }).Where(v => !string.IsNullOrEmpty(v)).ToArray();

                                        // A value with no segments, such as "" or "\\", inserts no
                                        // rows; the in-memory links are then set to the single raw
                                        // value below.
                                        if (arrFolder.Length > 0)
                                        {
                                            oRelSetup.ResetDefaultStoragePath();

                                            bool bStartWithUNCPath = newValue.StartsWith(@"\\");

                                            string value = "";
                                            for (int nIndex = 0; nIndex < arrFolder.Length; ++nIndex)
                                            {
                                                recordset.AddNew();
                                                recordset.set_FieldValue("RelSetupID", relSetupID);
                                                value = arrFolder[nIndex];

                                                if (bStartWithUNCPath && (nIndex == 0))
                                                {
                                                    value = @"\\" + value;
                                                }

                                                recordset.set_FieldValue("Source", value);
                                                recordset.set_FieldValue("SourceType", 1);
                                                string destination = string.Format("{0}#{1}#{2}", strKey, nIndex + 1, arrFolder.Length);
                                                recordset.set_FieldValue("Destination", destination);
                                                recordset.Update();

                                                oRelSetup.AddReleaseLink(new ReleaseLink(value, 1, destination));
                                            }

                                            bSubFolderExists = true;
                                        }
                                        break;
                                    default:
                                        // The default file name is stored whole, as one link with
                                        // destination "Default File Name#1#1".
                                        recordset.AddNew();
                                        recordset.set_FieldValue("RelSetupID", relSetupID);
                                        recordset.set_FieldValue("Source", newValue);
                                        recordset.set_FieldValue("SourceType", 1);
                                        recordset.set_FieldValue("Destination", strKey + "#1#1");
                                        recordset.Update();
                                        break;
                                }

                                recordset.Close();
                            }

                            if (strKey == m_cstrDEFAULT_STORAGE_FOLDER)
                            {
                                if (!bSubFolderExists)
                                {
                                    oRelSetup.ResetDefaultStoragePath();
                                    oRelSetup.AddReleaseLink(new ReleaseLink(newValue, 1, strKey + "#1#1"));
                                }
                            }
                            else if (strKey == m_cstrDEFAULT_FILE_NAME)
                            {
                                // Replaces the in-memory file name links, so later calls to
                                // GetDefaultFileName return the new value.
                                oRelSetup.ResetDefaultFileName();
                                oRelSetup.AddReleaseLink(new ReleaseLink(newValue, 1, strKey + "#1#1"));
                            }
                        }
                    }
                }
            }
        }
        #endregion
    }
}
