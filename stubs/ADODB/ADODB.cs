// Stand-in for Microsoft's ADO COM library (ADODB), which can't be had here: a connection to an ODBC data source
// ("DSN=...;uid=...;pwd=...") whose OpenSchema lists its tables or views, read through System.Data.Odbc's
// GetSchema (so it needs stubs/MonoFixes under Mono), as a forward-only recordset.
using System.Collections;
using System.Data;
using System.Data.Odbc;
using System.Linq;

namespace ADODB
{
    public enum SchemaEnum
    {
        adSchemaTables = 20,
        adSchemaViews = 23
    }

    public class Connection
    {
        private OdbcConnection m_oConnection;

        public string ConnectionString { get; set; }

        public void Open()
        {
            m_oConnection = new OdbcConnection(ConnectionString);
            m_oConnection.Open();
        }

        /// <summary>
        /// Restrictions: catalog, schema, table name; null or empty entries don't restrict.
        /// </summary>
        public Recordset OpenSchema(SchemaEnum eSchema, object oRestrictions = null)
        {
            string[] arrRestrictions = oRestrictions == null ? null : ((IEnumerable) oRestrictions).Cast<object>()
                .Select(oValue => string.IsNullOrEmpty(oValue as string) ? null : (string) oValue).Take(3).ToArray();
            return new Recordset(m_oConnection.GetSchema(eSchema == SchemaEnum.adSchemaViews ? "Views" : "Tables", arrRestrictions));
        }

        public void Close()
        {
            m_oConnection.Close();
        }
    }

    public class Recordset
    {
        private readonly DataTable m_oTable;
        private int m_nRow;

        internal Recordset(DataTable oTable)
        {
            m_oTable = oTable;
        }

        public bool EOF
        {
            get { return m_nRow >= m_oTable.Rows.Count; }
        }

        public void MoveFirst()
        {
            m_nRow = 0;
        }

        public void MoveNext()
        {
            m_nRow++;
        }

        public Fields Fields
        {
            get { return new Fields(m_oTable.Rows[m_nRow]); }
        }
    }

    /// <summary>
    /// The fields of the current row, by name or in column order.
    /// </summary>
    public class Fields : IEnumerable
    {
        private readonly DataRow m_oRow;

        internal Fields(DataRow oRow)
        {
            m_oRow = oRow;
        }

        public Field this[string strName]
        {
            get { return new Field(strName, m_oRow[strName]); }
        }

        public IEnumerator GetEnumerator()
        {
            return m_oRow.Table.Columns.Cast<DataColumn>().Select(oColumn => new Field(oColumn.ColumnName, m_oRow[oColumn])).GetEnumerator();
        }
    }

    public class Field
    {
        internal Field(string strName, object oValue)
        {
            Name = strName;
            Value = oValue;
        }

        public string Name { get; private set; }
        public object Value { get; private set; }
    }
}
