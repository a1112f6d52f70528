// Stand-in for the Kdo library's recordset (see KdoDatabase.cs): the rows are read when it opens; edits are
// written back to its table by primary key when Update, MoveNext or Close is called.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Mono.Data.Sqlite;

namespace Galtarix.IKdoLib
{
    public interface IKdoRecordset
    {
        bool EOF { get; }
        string Table { get; set; }
        void MoveNext();
        void Close();
        string get_FieldValueString(string strField);
        int get_FieldValueLong(string strField);
        short get_FieldValueShort(string strField);
        void set_FieldValue(string strField, object oValue);
        void AddNew();
        void Update();
        void Delete();
    }

    public class KdoRecordset : IKdoRecordset
    {
        private readonly KdoDatabase m_oDatabase;
        private readonly List<Dictionary<string, object>> m_oRows = new List<Dictionary<string, object>>();
        private readonly Dictionary<string, object> m_oChanges = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private int m_nRow;
        private bool m_bAddNew;

        internal KdoRecordset(KdoDatabase oDatabase, string strTable, SqliteDataReader oReader)
        {
            m_oDatabase = oDatabase;
            Table = strTable;
            while (oReader.Read())
            {
                Dictionary<string, object> oRow = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                for (int i = 0; i < oReader.FieldCount; i++)
                {
                    oRow[oReader.GetName(i)] = oReader.GetValue(i);
                }
                m_oRows.Add(oRow);
            }
        }

        public bool EOF
        {
            get { return m_nRow >= m_oRows.Count; }
        }

        public string Table { get; set; }

        public void MoveNext()
        {
            Update();
            m_nRow++;
        }

        public void Close()
        {
            Update();
        }

        public string get_FieldValueString(string strField)
        {
            object oValue = m_oRows[m_nRow][strField];
            return oValue is DBNull || oValue == null ? "" : Convert.ToString(oValue, CultureInfo.InvariantCulture);
        }

        public int get_FieldValueLong(string strField)
        {
            object oValue = m_oRows[m_nRow][strField];
            return oValue is DBNull || oValue == null ? 0 : Convert.ToInt32(oValue, CultureInfo.InvariantCulture);
        }

        public short get_FieldValueShort(string strField)
        {
            return (short) get_FieldValueLong(strField);
        }

        public void set_FieldValue(string strField, object oValue)
        {
            if (oValue is Enum)
            {
                oValue = Convert.ToInt32(oValue);
            }
            m_oRows[m_nRow][strField] = oValue;
            m_oChanges[strField] = oValue;
        }

        public void AddNew()
        {
            Update();
            m_oRows.Add(new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase));
            m_nRow = m_oRows.Count - 1;
            m_bAddNew = true;
        }

        /// <summary>
        /// Inserts the new row after AddNew (and reads back its key), else updates the changed fields of the
        /// current row.
        /// </summary>
        public void Update()
        {
            if (m_oChanges.Count == 0)
            {
                return;
            }
            KdoCommand oCommand = new KdoCommand(m_oDatabase, "", "");
            string[] arrValues = m_oChanges.Select(oChange => m_oDatabase.FormatCommandValue(Table, oChange.Key, oChange.Value, oCommand)).ToArray();
            if (m_bAddNew)
            {
                oCommand.Command = "INSERT INTO " + Table + " (" + string.Join(", ", m_oChanges.Keys) + ") VALUES (" + string.Join(", ", arrValues) + ")";
                oCommand.Execute(false);
                string strKey = KeyColumn();
                if (strKey != null)
                {
                    m_oRows[m_nRow][strKey] = new KdoCommand(m_oDatabase, "SELECT last_insert_rowid() AS RowID", "").OpenRecordset().get_FieldValueLong("RowID");
                }
            }
            else
            {
                oCommand.Command = "UPDATE " + Table + " SET " + string.Join(", ", m_oChanges.Keys.Select((strField, i) => strField + " = " + arrValues[i])) + WhereKey(oCommand);
                oCommand.Execute(false);
            }
            m_oChanges.Clear();
            m_bAddNew = false;
        }

        public void Delete()
        {
            m_oChanges.Clear();
            KdoCommand oCommand = new KdoCommand(m_oDatabase, "", "");
            oCommand.Command = "DELETE FROM " + Table + WhereKey(oCommand);
            oCommand.Execute(false);
        }

        private string WhereKey(KdoCommand oCommand)
        {
            string strKey = KeyColumn();
            return " WHERE " + strKey + " = " + m_oDatabase.FormatCommandValue(Table, strKey, m_oRows[m_nRow][strKey], oCommand);
        }

        private string KeyColumn()
        {
            KdoCommand oCommand = new KdoCommand(m_oDatabase, "SELECT name FROM pragma_table_info(@Table) WHERE pk = 1", "");
            oCommand.AddParameter("Table", Table, 0, ParameterType.kdoParamInput);
            KdoRecordset oKey = oCommand.OpenRecordset();
            return oKey.EOF ? null : oKey.get_FieldValueString("name");
        }
    }
}
