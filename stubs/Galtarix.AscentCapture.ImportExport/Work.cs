// Stand-in for the capture product's batch-class import/export engine. A package (.cab) is a zip file that
// holds Package.xml: one <BatchClass Name> element per batch class, with one element per row of its tables
// (element name = table, attributes = columns). An import inserts the rows with new keys and points the
// copied rows at them. The package holds batch classes only: the stand-in database has no remote-site or
// user profiles. A batch class owns the document classes, folder classes and field types it uses.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml;
using Galtarix.IKdoLib;

namespace Galtarix.AscentCapture.ImportExport
{
    public class Work : IDisposable
    {
        public enum TransferModes
        {
            Copy,
            AdminTransferSkip,
            AdminTransferRenameSame,
            AdminTransferRenameNew
        }

        private const string cm_strFolder = "ImportExport";
        private const string cm_strPackageFile = "Package.xml";
        private const string cm_strFieldsOfBatchClass = "FieldDefID IN (SELECT FieldDefID FROM UserFldDef WHERE BatchDefID = {0} UNION " +
            "SELECT FieldDefID FROM IndexField WHERE DocDefID IN (SELECT DocDefID FROM BatchDef_DocDef WHERE BatchDefID = {0}))";
        private const string cm_strSetupsOfBatchClass = "RelSetupID IN (SELECT RelSetupID FROM ReleaseSetup WHERE BatchDefID = {0})";
        private const string cm_strDocumentsOfBatchClass = "DocDefID IN (SELECT DocDefID FROM BatchDef_DocDef WHERE BatchDefID = {0})";

        /// <summary>
        /// The tables of a batch class, each before the tables that refer to it: table, key, rows ({0} = BatchDefID).
        /// </summary>
        private static readonly string[,] sm_arrTables =
        {
            { "BatchDef", "BatchDefID", "BatchDefID = {0}" },
            { "DocumentDef", "DocDefID", cm_strDocumentsOfBatchClass },
            { "FolderDef", "FolderDefID", "BatchDefID = {0}" },
            { "FieldDef", "FieldDefID", cm_strFieldsOfBatchClass },
            { "FieldDefCustomStringStorage", "StorageID", cm_strFieldsOfBatchClass },
            { "BatchDef_DocDef", "BatchDocDefID", "BatchDefID = {0}" },
            { "UserFldDef", "UserFldDefID", "BatchDefID = {0}" },
            { "IndexField", "IndexFieldID", cm_strDocumentsOfBatchClass },
            { "ReleaseSetup", "RelSetupID", "BatchDefID = {0}" },
            { "ReleaseLink", "ReleaseLinkID", cm_strSetupsOfBatchClass },
            { "CustomProperty", "CustomPropertyID", cm_strSetupsOfBatchClass },
        };

        private KdoDatabase m_oDatabase;
        private XmlDocument m_oPackage;
        private string m_strUnpackFolder;
        private readonly List<string> m_oSourceNames = new List<string>();
        private readonly List<string> m_oNames = new List<string>();
        private readonly List<string> m_oTransferredNames = new List<string>();
        private readonly Dictionary<string, int> m_oNewBatchDefIDs = new Dictionary<string, int>();

        public string SourceDirectory { get; set; }
        public string DestinationDirectory { get; set; }
        public bool ImportExportBatchClassData { get; set; }
        public bool ImportBatchClassAssignmentData { get; set; }
        public bool ImportExportKCNSProfile { get; set; }
        public bool ImportExportUserProfile { get; set; }
        public bool CopySamplePages { get; set; }
        public TransferModes TransferMode { get; set; }
        public TransferModes KCNSTransferMode { get; set; }

        /// <summary>
        /// The administrator may import batch class assignments.
        /// </summary>
        public bool HaveBatchDefRights
        {
            get { return true; }
        }

        public bool HaveKCNSProfiles
        {
            get { return false; }
        }

        public bool HaveUserProfiles
        {
            get { return false; }
        }

        public int Count
        {
            get { return m_oSourceNames.Count; }
        }

        public string[] TranferredBatchClassNames
        {
            get { return m_oTransferredNames.ToArray(); }
        }

        public string[] TranferredUserProfileNames
        {
            get { return new string[0]; }
        }

        public string[] TranferredGroupProfileNames
        {
            get { return new string[0]; }
        }

        public void SetDatabase(KdoDatabase oDatabase)
        {
            m_oDatabase = oDatabase;
        }

        public void RemoveAll()
        {
            m_oNames.Clear();
        }

        public void Add(string strBatchClassName)
        {
            m_oNames.Add(strBatchClassName);
        }

        public string Item(int nIndex)
        {
            return m_oSourceNames[nIndex];
        }

        public void ClearDestinationDirectory()
        {
            if (Directory.Exists(Path.Combine(DestinationDirectory, cm_strFolder)))
            {
                Directory.Delete(Path.Combine(DestinationDirectory, cm_strFolder), true);
            }
        }

        public void CreateDestinationDirectory()
        {
            Directory.CreateDirectory(Path.Combine(DestinationDirectory, cm_strFolder));
        }

        /// <summary>
        /// Lists the batch classes of the unpacked package.
        /// </summary>
        public void PopFromSrc()
        {
            m_oSourceNames.Clear();
            m_oSourceNames.AddRange(m_oPackage.DocumentElement.ChildNodes.OfType<XmlElement>().Select(oClass => oClass.GetAttribute("Name")));
        }

        /// <summary>
        /// 0 for a name that was not imported.
        /// </summary>
        public int GetNewBatchDefIDFromOldName(string strOldName)
        {
            int nBatchDefID;
            return m_oNewBatchDefIDs.TryGetValue(strOldName, out nBatchDefID) ? nBatchDefID : 0;
        }

        public void Dispose()
        {
            if (m_strUnpackFolder != null && Directory.Exists(m_strUnpackFolder))
            {
                Directory.Delete(m_strUnpackFolder, true);
            }
        }

        internal void Unpack(string strCabFile)
        {
            m_strUnpackFolder = Path.Combine(SourceDirectory, cm_strFolder);
            Dispose();
            ZipFile.ExtractToDirectory(strCabFile, m_strUnpackFolder);
            m_oPackage = new XmlDocument();
            m_oPackage.Load(Path.Combine(m_strUnpackFolder, cm_strPackageFile));
        }

        internal void Export(string strCabFile)
        {
            XmlDocument oPackage = new XmlDocument();
            oPackage.AppendChild(oPackage.CreateElement("Package"));
            foreach (string strName in m_oNames)
            {
                XmlElement oClass = oPackage.CreateElement("BatchClass");
                oClass.SetAttribute("Name", strName);
                oPackage.DocumentElement.AppendChild(oClass);
                int nBatchDefID = FindBatchDefID(strName);
                for (int nTable = 0; nTable < sm_arrTables.GetLength(0); nTable++)
                {
                    List<string> oColumns = Columns(sm_arrTables[nTable, 0]);
                    for (IKdoRecordset oRows = Rows(nTable, nBatchDefID); !oRows.EOF; oRows.MoveNext())
                    {
                        XmlElement oRow = oPackage.CreateElement(sm_arrTables[nTable, 0]);
                        oColumns.ForEach(strColumn => oRow.SetAttribute(strColumn, oRows.get_FieldValueString(strColumn)));
                        oClass.AppendChild(oRow);
                    }
                }
                m_oTransferredNames.Add(strName);
            }
            string strFolder = Path.Combine(DestinationDirectory, cm_strFolder);
            oPackage.Save(Path.Combine(strFolder, cm_strPackageFile));
            File.Delete(strCabFile);
            ZipFile.CreateFromDirectory(strFolder, strCabFile);
        }

        /// <summary>
        /// Imports the chosen batch classes of the package in one transaction. A batch class whose name
        /// exists is skipped, imported under a new name, or replaces the existing one, by TransferMode.
        /// </summary>
        internal void Import()
        {
            m_oDatabase.BeginTransaction();
            try
            {
                foreach (string strName in m_oNames)
                {
                    string strNewName = strName;
                    int nExistingID = FindBatchDefID(strName);
                    if (nExistingID != 0 && TransferMode == TransferModes.AdminTransferSkip)
                    {
                        continue;
                    }
                    if (nExistingID != 0 && TransferMode == TransferModes.AdminTransferRenameNew)
                    {
                        for (int n = 2; FindBatchDefID(strNewName) != 0; n++)
                        {
                            strNewName = string.Format("{0} ({1})", strName, n);
                        }
                    }
                    else if (nExistingID != 0)
                    {
                        DeleteBatchClass(nExistingID);
                    }
                    m_oNewBatchDefIDs[strName] = InsertBatchClass(m_oPackage.DocumentElement.ChildNodes.OfType<XmlElement>().First(oClass => oClass.GetAttribute("Name") == strName), strNewName);
                    m_oTransferredNames.Add(strNewName);
                }
                m_oDatabase.CommitTransaction();
            }
            catch (Exception)
            {
                m_oDatabase.RollbackTransaction();
                throw;
            }
        }

        /// <summary>
        /// Inserts the rows with new keys; a column named as a key already copied takes that row's new key.
        /// </summary>
        private int InsertBatchClass(XmlElement oClass, string strNewName)
        {
            Dictionary<string, string> oNewKeys = new Dictionary<string, string>();
            foreach (XmlElement oRow in oClass.ChildNodes.OfType<XmlElement>())
            {
                string strKey = sm_arrTables[Enumerable.Range(0, sm_arrTables.GetLength(0)).First(nTable => sm_arrTables[nTable, 0] == oRow.Name), 1];
                KdoRecordset oRecordset = m_oDatabase.OpenTableForInsert(oRow.Name);
                oRecordset.AddNew();
                foreach (XmlAttribute oColumn in oRow.Attributes.OfType<XmlAttribute>().Where(oColumn => oColumn.Name != strKey))
                {
                    string strValue;
                    if (!oNewKeys.TryGetValue(oColumn.Name + "=" + oColumn.Value, out strValue))
                    {
                        strValue = oRow.Name == "BatchDef" && oColumn.Name == "Name" ? strNewName : oColumn.Value;
                    }
                    oRecordset.set_FieldValue(oColumn.Name, strValue);
                }
                oRecordset.Update();
                oNewKeys[strKey + "=" + oRow.GetAttribute(strKey)] = oRecordset.get_FieldValueString(strKey);
                oRecordset.Close();
            }
            return int.Parse(oNewKeys["BatchDefID=" + ((XmlElement) oClass.SelectSingleNode("BatchDef")).GetAttribute("BatchDefID")]);
        }

        /// <summary>
        /// Reads every table's rows of the batch class first, then deletes them, children first.
        /// </summary>
        private void DeleteBatchClass(int nBatchDefID)
        {
            List<IKdoRecordset> oTables = Enumerable.Range(0, sm_arrTables.GetLength(0)).Select(nTable => Rows(nTable, nBatchDefID)).ToList();
            oTables.Reverse();
            foreach (IKdoRecordset oRows in oTables)
            {
                for (; !oRows.EOF; oRows.MoveNext())
                {
                    oRows.Delete();
                }
            }
        }

        private IKdoRecordset Rows(int nTable, int nBatchDefID)
        {
            KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.SQL);
            oCommand.Command = "SELECT * FROM " + sm_arrTables[nTable, 0] + " WHERE " +
                string.Format(sm_arrTables[nTable, 2], m_oDatabase.FormatCommandValue(sm_arrTables[nTable, 0], "BatchDefID", nBatchDefID, oCommand));
            KdoRecordset oRows = oCommand.OpenRecordset();
            oRows.Table = sm_arrTables[nTable, 0];
            return oRows;
        }

        private List<string> Columns(string strTable)
        {
            List<string> oColumns = new List<string>();
            KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.SQL);
            oCommand.Command = "SELECT name FROM pragma_table_info(" + m_oDatabase.FormatCommandValue("", "", strTable, oCommand) + ")";
            for (IKdoRecordset oRows = oCommand.OpenRecordset(); !oRows.EOF; oRows.MoveNext())
            {
                oColumns.Add(oRows.get_FieldValueString("name"));
            }
            return oColumns;
        }

        private int FindBatchDefID(string strName)
        {
            KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.SQL);
            oCommand.Command = "SELECT BatchDefID FROM BatchDef WHERE Name = " + m_oDatabase.FormatCommandValue("BatchDef", "Name", strName, oCommand);
            IKdoRecordset oRows = oCommand.OpenRecordset();
            return oRows.EOF ? 0 : oRows.get_FieldValueLong("BatchDefID");
        }
    }
}
