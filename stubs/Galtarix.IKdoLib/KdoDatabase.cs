// Stand-in for the capture product's Kdo data-access COM library (IKdoLib), which can't be had here.
// The admin database is a SQLite file reached through Mono's ADO.NET provider; AdminDB.sql holds its tables
// and the named queries. Values that callers format into SQL become parameters of their command.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using Mono.Data.Sqlite;

namespace Galtarix.IKdoLib
{
    public enum CommandType
    {
        kdoCmdSQLStatement,
        kdoCmdQueryDef,
        kdoCmdStoredProc,
        SQL = kdoCmdSQLStatement,
        DorvolinCmdStoredProcedure = kdoCmdStoredProc
    }

    public enum ParameterType
    {
        kdoParamInput
    }

    public interface IKdoDatabase
    {
        KdoCommand GetNewCommand(string strNameOrSql, CommandType eType);
        string FormatCommandValue(string strTable, string strColumn, object oValue, KdoCommand oCommand);
        KdoRecordset OpenTableForInsert(string strTable);
        void BeginTransaction();
        void CommitTransaction();
        void RollbackTransaction();
    }

    public class KdoDatabase : IKdoDatabase
    {
        /// <summary>
        /// One connection and transaction for each database file, shared by all its KdoDatabase objects in
        /// the process, so that their writes never lock each other out.
        /// </summary>
        private sealed class Connection
        {
            public SqliteConnection m_oSqlite;
            public SqliteTransaction m_oTransaction;
            public int m_nTransactionDepth;
        }

        private static readonly Dictionary<string, Connection> sm_oConnections = new Dictionary<string, Connection>();
        private Connection m_oConnection;

        public bool DisabledResourceLookup { get; set; }

        /// <summary>
        /// Opens the database file, creating its tables and query definitions where they are missing.
        /// </summary>
        public void Open(string strFile)
        {
            strFile = Path.GetFullPath(strFile);
            if (sm_oConnections.TryGetValue(strFile, out m_oConnection))
            {
                return;
            }
            m_oConnection = sm_oConnections[strFile] = new Connection { m_oSqlite = new SqliteConnection("Data Source=" + strFile) };
            m_oConnection.m_oSqlite.Open();
            using (StreamReader oReader = new StreamReader(typeof(KdoDatabase).Assembly.GetManifestResourceStream("AdminDB.sql")))
            {
                new KdoCommand(this, oReader.ReadToEnd(), "").Execute(false);
            }
        }

        /// <summary>
        /// "#" gives an empty SQL command whose text is set later; a query or procedure name is looked up in
        /// KdoQueryDef.
        /// </summary>
        public KdoCommand GetNewCommand(string strNameOrSql, CommandType eType)
        {
            if (eType == CommandType.kdoCmdSQLStatement)
            {
                return new KdoCommand(this, strNameOrSql == "#" ? "" : strNameOrSql, "");
            }
            KdoCommand oLookup = new KdoCommand(this, "SELECT BaseTable, SqlText FROM KdoQueryDef WHERE Name = @Name", "");
            oLookup.AddParameter("Name", strNameOrSql, 0, ParameterType.kdoParamInput);
            KdoRecordset oQueryDef = oLookup.OpenRecordset();
            if (oQueryDef.EOF)
            {
                throw new COMException("Unknown query definition: " + strNameOrSql);
            }
            return new KdoCommand(this, oQueryDef.get_FieldValueString("SqlText"), oQueryDef.get_FieldValueString("BaseTable"));
        }

        public string FormatCommandValue(string strTable, string strColumn, object oValue, KdoCommand oCommand)
        {
            return oCommand.AddParameter("p" + oCommand.ParameterCount, oValue, 0, ParameterType.kdoParamInput).Name;
        }

        public KdoRecordset OpenTableForInsert(string strTable)
        {
            return new KdoCommand(this, "SELECT * FROM " + strTable + " WHERE 0", strTable).OpenRecordset();
        }

        /// <summary>
        /// Transactions nest: only the outermost Begin and Commit reach the database; a rollback undoes them
        /// all. Commit or rollback outside a transaction does nothing.
        /// </summary>
        public void BeginTransaction()
        {
            if (m_oConnection.m_nTransactionDepth++ == 0)
            {
                m_oConnection.m_oTransaction = m_oConnection.m_oSqlite.BeginTransaction();
            }
        }

        public void CommitTransaction()
        {
            if (m_oConnection.m_nTransactionDepth > 0 && --m_oConnection.m_nTransactionDepth == 0)
            {
                m_oConnection.m_oTransaction.Commit();
                m_oConnection.m_oTransaction = null;
            }
        }

        public void RollbackTransaction()
        {
            if (m_oConnection.m_oTransaction != null)
            {
                m_oConnection.m_oTransaction.Rollback();
                m_oConnection.m_oTransaction = null;
            }
            m_oConnection.m_nTransactionDepth = 0;
        }

        internal SqliteCommand CreateCommand(string strSql)
        {
            SqliteCommand oCommand = m_oConnection.m_oSqlite.CreateCommand();
            oCommand.CommandText = strSql;
            oCommand.Transaction = m_oConnection.m_oTransaction;
            return oCommand;
        }
    }

    /// <summary>
    /// The Kdo database object that opens the installation's admin database (AdminDB.sqlite in the server
    /// folder: GALTARIX_SERVER_PATH, else "Galtarix Capture/Server" in the home folder, as ASBU's AscentInfo
    /// has it). Like the real one, it opens only after an activation password was set.
    /// </summary>
    public class KdoDatabaseClass : KdoDatabase
    {
        private string m_strActivatePassword;

        public string ActivatePassword
        {
            set { m_strActivatePassword = value; }
        }

        public void Open()
        {
            if (m_strActivatePassword == null)
            {
                throw new COMException("The database has not been activated.");
            }
            string strServerPath = Environment.GetEnvironmentVariable("GALTARIX_SERVER_PATH") ??
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Galtarix Capture", "Server");
            Directory.CreateDirectory(strServerPath);
            Open(Path.Combine(strServerPath, "AdminDB.sqlite"));
        }
    }
}
