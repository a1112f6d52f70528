// Stand-in for the capture product's admin object model (AbsDB): an administration session and the design
// objects it hands out, read from and written to the admin database through the Kdo stand-in. The stand-in
// database keeps one version of each batch class, so the version and collection-type arguments select nothing.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Galtarix.IKdoLib;

namespace Galtarix.AbsDB
{
    public enum AbsCollType
    {
        abscolltypeUnfiltered,
        IN_DEFINITION_ORDER
    }

    public enum AbsBatchDefVer
    {
        absbatchdefverLatestExisting = 2
    }

    public class AbsAdminSession
    {
        private readonly KdoDatabase m_oDatabase = new KdoDatabase();

        public AbsAdminSession(string strDatabaseFile)
        {
            m_oDatabase.Open(strDatabaseFile);
        }

        /// <summary>
        /// The session's database, for a caller that gives its activation key.
        /// </summary>
        public KdoDatabase GetKdoDatabase(string strActivationKey)
        {
            if (string.IsNullOrEmpty(strActivationKey))
            {
                throw new COMException("The database is not activated.");
            }
            return m_oDatabase;
        }

        public AbsBatchDefColl GetBatchDefColl(int nVersion, AbsCollType eCollType)
        {
            AbsBatchDefColl oBatchDefs = new AbsBatchDefColl();
            Fill(oBatchDefs, oRecordset => new AbsBatchDef(this, oRecordset.get_FieldValueLong("BatchDefID"), oRecordset.get_FieldValueString("Name")),
                 "SELECT BatchDefID, Name FROM BatchDef ORDER BY BatchDefID");
            return oBatchDefs;
        }

        public AbsFieldDefColl GetFieldDefColl(int nVersion, AbsCollType eCollType)
        {
            AbsFieldDefColl oFieldDefs = new AbsFieldDefColl();
            Fill(oFieldDefs, oRecordset => new AbsFieldDef(this, oRecordset.get_FieldValueLong("FieldDefID")), "SELECT FieldDefID FROM FieldDef ORDER BY FieldDefID");
            return oFieldDefs;
        }

        public void BeginTransaction()
        {
            m_oDatabase.BeginTransaction();
        }

        public void EndTransaction()
        {
            m_oDatabase.CommitTransaction();
        }

        public void CancelTransaction()
        {
            m_oDatabase.RollbackTransaction();
        }

        public AbsFieldDef AddFieldDef(string strName)
        {
            return new AbsFieldDef(this, Insert("FieldDef", "FieldDefID", "Name", strName));
        }

        /// <summary>
        /// Runs a query whose text holds {0}, {1}, ... where the values go, adding one item for each row.
        /// </summary>
        internal void Fill<T>(List<T> oItems, Func<IKdoRecordset, T> fnItem, string strSql, params object[] arrValues)
        {
            IKdoRecordset oRecordset = NewCommand(strSql, arrValues).OpenRecordset();
            for (; !oRecordset.EOF; oRecordset.MoveNext())
            {
                oItems.Add(fnItem(oRecordset));
            }
        }

        internal void Execute(string strSql, params object[] arrValues)
        {
            NewCommand(strSql, arrValues).Execute(false);
        }

        private KdoCommand NewCommand(string strSql, object[] arrValues)
        {
            KdoCommand oCommand = m_oDatabase.GetNewCommand("#", CommandType.SQL);
            oCommand.Command = string.Format(strSql, Array.ConvertAll(arrValues, oValue => (object) m_oDatabase.FormatCommandValue("", "", oValue, oCommand)));
            return oCommand;
        }

        /// <summary>
        /// Inserts one row with the given field and value pairs and returns its key.
        /// </summary>
        internal int Insert(string strTable, string strKey, params object[] arrFieldsAndValues)
        {
            KdoRecordset oRecordset = m_oDatabase.OpenTableForInsert(strTable);
            oRecordset.AddNew();
            for (int i = 0; i < arrFieldsAndValues.Length; i += 2)
            {
                oRecordset.set_FieldValue((string) arrFieldsAndValues[i], arrFieldsAndValues[i + 1]);
            }
            oRecordset.Update();
            return oRecordset.get_FieldValueLong(strKey);
        }
    }
}
