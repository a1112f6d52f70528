// Stand-in for the Kdo library's command object (see KdoDatabase.cs).
using System;
using System.Collections.Generic;
using Mono.Data.Sqlite;

namespace Galtarix.IKdoLib
{
    public class KdoParameter
    {
        internal KdoParameter(string strName, object oValue)
        {
            Name = strName;
            Value = oValue is Enum ? Convert.ToInt32(oValue) : oValue;
        }

        internal string Name { get; private set; }
        internal object Value { get; private set; }
    }

    public class KdoCommand
    {
        private readonly KdoDatabase m_oDatabase;
        private readonly string m_strBaseTable;
        private readonly List<KdoParameter> m_oParameters = new List<KdoParameter>();

        internal KdoCommand(KdoDatabase oDatabase, string strSql, string strBaseTable)
        {
            m_oDatabase = oDatabase;
            m_strBaseTable = strBaseTable;
            Command = strSql;
        }

        public string Command { get; set; }

        public IKdoDatabase Database
        {
            get { return m_oDatabase; }
        }

        internal int ParameterCount
        {
            get { return m_oParameters.Count; }
        }

        /// <summary>
        /// The SQL names the parameter as @name.
        /// </summary>
        public KdoParameter AddParameter(string strName, object oValue, int nSize, ParameterType eType)
        {
            KdoParameter oParameter = new KdoParameter("@" + strName, oValue);
            m_oParameters.Add(oParameter);
            return oParameter;
        }

        public KdoRecordset OpenRecordset()
        {
            using (SqliteCommand oCommand = CreateCommand())
            using (SqliteDataReader oReader = oCommand.ExecuteReader())
            {
                return new KdoRecordset(m_oDatabase, m_strBaseTable, oReader);
            }
        }

        public void Execute(bool bAsync)
        {
            using (SqliteCommand oCommand = CreateCommand())
            {
                oCommand.ExecuteNonQuery();
            }
        }

        private SqliteCommand CreateCommand()
        {
            SqliteCommand oCommand = m_oDatabase.CreateCommand(Command);
            foreach (KdoParameter oParameter in m_oParameters)
            {
                oCommand.Parameters.Add(new SqliteParameter(oParameter.Name, oParameter.Value ?? DBNull.Value));
            }
            return oCommand;
        }
    }
}
