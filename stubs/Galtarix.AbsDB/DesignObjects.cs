// Stand-in for the capture product's admin object model (AbsDB): batch classes, document and folder classes,
// field types and their custom storage (see AbsAdminSession.cs).
using System.Collections.Generic;

namespace Galtarix.AbsDB
{
    public class AbsBatchDefColl : List<AbsBatchDef> { }
    public class AbsDocumentDefColl : List<AbsDocumentDef> { }
    public class AbsFolderDefColl : List<AbsFolderDef> { }
    public class AbsFieldDefColl : List<AbsFieldDef> { }

    public class AbsBatchDef
    {
        private readonly AbsAdminSession m_oSession;

        internal AbsBatchDef(AbsAdminSession oSession, int nBatchDefID, string strName)
        {
            m_oSession = oSession;
            BatchDefID = nBatchDefID;
            Name = strName;
        }

        public int BatchDefID { get; private set; }
        public string Name { get; private set; }

        public AbsDocumentDefColl GetDocumentDefColl(int nOrder, AbsCollType eCollType)
        {
            AbsDocumentDefColl oDocumentDefs = new AbsDocumentDefColl();
            m_oSession.Fill(oDocumentDefs, oRecordset => new AbsDocumentDef(oRecordset.get_FieldValueLong("DocDefID")),
                            "SELECT DocDefID FROM BatchDef_DocDef WHERE BatchDefID = {0}", BatchDefID);
            return oDocumentDefs;
        }

        public AbsFolderDefColl GetFolderDefColl(int nOrder, AbsCollType eCollType)
        {
            AbsFolderDefColl oFolderDefs = new AbsFolderDefColl();
            m_oSession.Fill(oFolderDefs, oRecordset => new AbsFolderDef(oRecordset.get_FieldValueLong("FolderDefID")),
                            "SELECT FolderDefID FROM FolderDef WHERE BatchDefID = {0}", BatchDefID);
            return oFolderDefs;
        }
    }

    public class AbsDocumentDef
    {
        internal AbsDocumentDef(int nDocDefID)
        {
            DocDefID = nDocDefID;
        }

        public int DocDefID { get; private set; }
    }

    public class AbsFolderDef
    {
        internal AbsFolderDef(int nFolderDefID)
        {
            FolderDefID = nFolderDefID;
        }

        public int FolderDefID { get; private set; }
    }

    /// <summary>
    /// A field type; its settings are written to the database as they are set.
    /// </summary>
    public class AbsFieldDef
    {
        private readonly AbsAdminSession m_oSession;

        internal AbsFieldDef(AbsAdminSession oSession, int nFieldDefID)
        {
            m_oSession = oSession;
            FieldDefID = nFieldDefID;
        }

        public int FieldDefID { get; private set; }

        public int Width
        {
            set { m_oSession.Execute("UPDATE FieldDef SET Width = {0} WHERE FieldDefID = {1}", value, FieldDefID); }
        }

        public int Type
        {
            set { m_oSession.Execute("UPDATE FieldDef SET Type = {0} WHERE FieldDefID = {1}", value, FieldDefID); }
        }

        public void AddFieldDefCustomStringStorage(string strName, string strValue)
        {
            m_oSession.Insert("FieldDefCustomStringStorage", "StorageID", "FieldDefID", FieldDefID, "Name", strName, "Value", strValue);
        }

        /// <summary>
        /// The field type's custom string of that name, or null.
        /// </summary>
        public AbsFieldDefCustomStringStorage GetFieldDefCustomStringStorageFromName(string strName)
        {
            List<AbsFieldDefCustomStringStorage> oStorage = new List<AbsFieldDefCustomStringStorage>();
            m_oSession.Fill(oStorage, oRecordset => new AbsFieldDefCustomStringStorage(m_oSession, oRecordset.get_FieldValueLong("StorageID"), oRecordset.get_FieldValueString("Value")),
                            "SELECT StorageID, Value FROM FieldDefCustomStringStorage WHERE FieldDefID = {0} AND Name = {1}", FieldDefID, strName);
            return oStorage.Count > 0 ? oStorage[0] : null;
        }
    }

    public class AbsFieldDefCustomStringStorage
    {
        private readonly AbsAdminSession m_oSession;
        private readonly int m_nStorageID;
        private string m_strValue;

        internal AbsFieldDefCustomStringStorage(AbsAdminSession oSession, int nStorageID, string strValue)
        {
            m_oSession = oSession;
            m_nStorageID = nStorageID;
            m_strValue = strValue;
        }

        public string Value
        {
            get { return m_strValue; }
            set
            {
                m_oSession.Execute("UPDATE FieldDefCustomStringStorage SET Value = {0} WHERE StorageID = {1}", value, m_nStorageID);
                m_strValue = value;
            }
        }
    }
}
