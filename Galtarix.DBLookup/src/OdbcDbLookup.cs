/*
 * Runs lookups against Access files through OLE DB and against ODBC data sources. The constructor
 * opens the connection and reads the provider's identifier quote character, which every later
 * command text uses. GetTableCommand and GetCustomCommand build an OdbcDbCommand holding a type
 * name and two texts, one for a value and one for null. ExecuteCommand turns such a command into a
 * provider command, binds the value as one positional parameter and loads the rows into a
 * DataTable. All these members share the single connection, so Dispose must come last.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.Data.OleDb;
using System.Threading;
using Galtarix.ASBU.Xml;
using Galtarix.ASBU.Log;

namespace Galtarix.DBLookup
{
	internal class OdbcDbLookup : IDbLookup
	{
		private readonly DbProviderFactory _dbFactory;
		private readonly DbLookup.DorvolinDbType _dbType;
		private readonly DbConnection _dbConnection;

        #region ODBC

        /// <summary>
        /// Builds the connection string for the backend type; any type other than Access or ODBC
        /// throws DBLookupException.
        /// </summary>
        public static string GetConnectionIdentifier(DbLookup.DorvolinDbType eDbType, string strDataSource, string strWorkgroup, string strUsername, string strPassword)
		{
            string strConnection;
			switch (eDbType)
			{
				case DbLookup.DorvolinDbType.DorvolinDbTypeAccess:
                    bool bAccessDb2007 = false;
                    // A ".accdb" file uses the ACE provider, and any other file the Jet 4.0
                    // provider; the choice also decides which password keyword is appended below.
                    if (strDataSource.ToLower().EndsWith(".accdb"))
                    {
                        bAccessDb2007 = true;
                        strConnection = string.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Mode=Read;User ID={1}", strDataSource, strUsername);
                    }
                    else 
                    {
					    strConnection = string.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Mode=Read;User ID={1}", strDataSource, strUsername);
                        
                    }

					if (string.IsNullOrEmpty(strWorkgroup) == false)
					{
						strConnection += ";Jet OLEDB:System Database=" + strWorkgroup;
					}

					if (string.IsNullOrEmpty(strPassword) == false)
					{
						if(bAccessDb2007)
							strConnection += ";Jet OLEDB:Database Password=" + strPassword;
						else
							strConnection += ";Password=" + strPassword;
					}
					break;

#pragma warning disable CS0618 // Type or member is obsolete
                // For ODBC the data source is a DSN name, so "MyDsn" with user "u" becomes
                // "DSN=MyDsn;uid=u", and the password is added only when non-empty.
                case DbLookup.DorvolinDbType.DorvolinDbTypeODBC:
#pragma warning restore CS0618 // Type or member is obsolete
                    strConnection = "DSN=" + strDataSource;

					if (string.IsNullOrEmpty(strUsername) == false)
					{
						strConnection += ";uid=" + strUsername;
					}

					if (string.IsNullOrEmpty(strPassword) == false)
					{
						strConnection += ";pwd=" + strPassword;
					}
					break;

				default:
					throw new DBLookupException(null,DBLookupException.ErrorsENUM.UndefinedConnectionType);
			}
			return strConnection;
		}

        #endregion ODBC

        /// <summary>
        /// Access connections get OleDbFactory and all other types OdbcFactory, so commands and
        /// parameters made later match the connection's provider.
        /// </summary>
        internal OdbcDbLookup(DbLookup.DorvolinDbType eDbType, string strConnection)
		{
			_dbType = eDbType;
			if (eDbType == DbLookup.DorvolinDbType.DorvolinDbTypeAccess)
			{
				_dbFactory = OleDbFactory.Instance;
			}
			else
			{
				_dbFactory = OdbcFactory.Instance;
			}

        _dbConnection = _dbFactory.CreateConnection();
        _dbConnection.ConnectionString = strConnection;

			// Only Access retries a failed Open: "10 > i++" holds for i = 0 through 9, giving up
			// to 11 attempts one second apart. ODBC gets a single attempt.
			Exception exLast = null;
			int i = 0;
			bool bKeepTrying = false;
			do
			{
				try
				{
					bKeepTrying = false;
					_dbConnection.Open();
				}
				catch (Exception ex)
				{
					if (DbLookup.DorvolinDbType.DorvolinDbTypeAccess == _dbType)
					{
						if (10 > i++)
						{
							Thread.Sleep(1000);
							bKeepTrying = true;
						}
					}
					exLast = ex;
				}
			}
			while (bKeepTrying);

			// Failure is detected by the connection state rather than by the catch, and the last
			// caught exception is wrapped in the thrown DBLookupException.
			if (_dbConnection.State != ConnectionState.Open)
			{
				throw new DBLookupException(exLast);
			}

			GetIdentifierQuote();
		}

		/// <summary>
		/// Reads the first character of the provider's QuotedIdentifierPattern once and caches it.
		/// If the pattern is DBNull the quote stays empty, identifiers go unquoted, and the empty
		/// value causes a fresh schema query on the next call.
		/// </summary>
		internal string GetIdentifierQuote()
		{
			if (String.IsNullOrEmpty(IdentifierQuote))
			{
				IdentifierQuote = string.Empty;
				if (_dbConnection != null)
				{
					DataTable dtSchemaTable = _dbConnection.GetSchema(DbMetaDataCollectionNames.DataSourceInformation);

					if (!Convert.IsDBNull(dtSchemaTable.Rows[0][DbMetaDataColumnNames.QuotedIdentifierPattern]))
					{
						string strQuotedPattern = Regex.Unescape((string)dtSchemaTable.Rows[0][DbMetaDataColumnNames.QuotedIdentifierPattern]);
					
						if (!string.IsNullOrEmpty(strQuotedPattern))
						{
							IdentifierQuote = strQuotedPattern.Substring(0, 1);
						}

						// An empty unescaped pattern falls back to a double quote.
						if (IdentifierQuote.Length == 0)
						{
							IdentifierQuote = "\"";
						}
					}
				}
			}

			return IdentifierQuote;
		}

		private string IdentifierQuote { get; set; }

		/// <summary>
		/// Runs "SELECT match FROM table WHERE match IS NULL" only to read the reader's schema, and
		/// returns the matching column's DataType as text, such as "System.Int32". The comparison
		/// uses the unquoted name and is case-sensitive. It returns an empty string when no schema
		/// row matches.
		/// </summary>
		private string GetColumnDataType(string strTableOwner, string strTableName, string strColumnName)
		{
			DbCommand oCommand = CreateCommand(BuildCommandText(strTableOwner, strTableName, strColumnName, null, true));
			using (DbDataReader oReader = oCommand.ExecuteReader())
			{
				DataTable schemaTable = oReader.GetSchemaTable();

				if (schemaTable != null)
				{
					for (int i = 0; i < schemaTable.Rows.Count; i++)
					{
						string strName = schemaTable.Rows[i].ItemArray[schemaTable.Columns["ColumnName"].Ordinal].ToString();
						if (strName == strColumnName)
						{
							return schemaTable.Rows[i].ItemArray[schemaTable.Columns["DataType"].Ordinal].ToString();
						}
					}
				}
			}
			return string.Empty;
		}

		private DbCommand CreateCommand(string commandText)
		{
			DbCommand command = _dbFactory.CreateCommand();
			command.Connection = _dbConnection;
			command.CommandText = commandText;
            return command;
        }

		/// <summary>
		/// The command picks its text from the value. A non-null value is added as a single unnamed
		/// parameter, which fills the one "?" placeholder that BuildCommandText puts in non-null
		/// texts. Any failure is logged and the table loaded so far is returned, possibly empty, so
		/// callers never see an exception from here.
		/// </summary>
		public DataTable ExecuteCommand(DbLookupCommand oCommand, object oValue)
		{
			OdbcDbCommand oOdbcCommand = (OdbcDbCommand)oCommand;
			DataTable dtResult = new DataTable();
			try
			{
    			using (DbCommand oDbCmd = CreateCommand(oOdbcCommand.GetCommandText(oValue)))
				{
				    if (oValue != null)
                    {
                        DbParameter oDbParameter = _dbFactory.CreateParameter();
                        oDbParameter.Value = oValue;
                        oDbCmd.Parameters.Add(oDbParameter);
                    }

					using (DbDataReader oReader = oDbCmd.ExecuteReader())
					{

						try
						{	
							// Placing the table in a DataSet with EnforceConstraints off lets Load
							// keep rows that would break keys or nullability inferred from the
							// reader's schema.
							DataSet ds = new DataSet();
							ds.Tables.Add(dtResult);
							ds.EnforceConstraints = false;
							dtResult.Load(oReader);
						}
						catch
						{
							// Rebuild the columns from the reader's schema and load again.
							dtResult.Columns.Clear();
							var schemaTable = oReader.GetSchemaTable();
							foreach (System.Data.DataRowView row in schemaTable.DefaultView)
							{
								string strColName = row["ColumnName"].ToString();
								Type type = (Type)row["DataType"];
								dtResult.Columns.Add(strColName, type);
							}
							// The second Load reads from the same reader into columns typed only
							// by name and DataType.
							dtResult.Load(oReader);
						}
					}
				}
			}
			catch (Exception Ex)
			{
				Galtarix.ASBU.Log.CaptureLog catCaptureLog = new Galtarix.ASBU.Log.CaptureLog();
				catCaptureLog.LogError(System.Reflection.MethodBase.GetCurrentMethod().Name, 0, 0, 0, 0, 0, Ex.Source, Ex.Message, Ex.StackTrace);
			}
			return dtResult;
		}

		/// <summary>
		/// Resolves the match column's type first, then builds two texts. With quote '"', owner
		/// "dbo", table "Parts", match "Id" and a column "Name", they are SELECT "Id","Name" FROM
		/// "dbo"."Parts" WHERE "Id" = ? and the same ending in IS NULL.
		/// </summary>
		public DbLookupCommand GetTableCommand(string strTableOwner, string strTableName, string strTableData, string strMatchColumn, List<DataElement> oColumnElements)
		{
			string strMatchColumnDataType = GetColumnDataType(strTableOwner, strTableName, strMatchColumn);

			string strCommandText = BuildCommandText(strTableOwner, strTableName, strMatchColumn, oColumnElements, false);

			string strNullCommandText = BuildCommandText(strTableOwner, strTableName, strMatchColumn, oColumnElements, true);
			return new OdbcDbCommand(strMatchColumnDataType, strCommandText, strNullCommandText);
		}

		public DbLookupCommand GetCustomCommand(string strTableData, string strCommandText, string strDataType)
		{
			// A custom query uses the caller's text for both the value and the null case, with the
			// caller's type name.
			return new OdbcDbCommand(strDataType, strCommandText, strCommandText);
		}


		public bool IsValid()
		{
			return _dbConnection.State == ConnectionState.Open;
		}

		/// <summary>
		/// Closes the connection if needed and disposes it, ignoring any exception, so calling it
		/// twice does nothing harmful.
		/// </summary>
		public void Dispose()
		{
            try
            {
                if (_dbConnection != null)
                {
                    if (_dbConnection.State != ConnectionState.Closed)
                    {
                        _dbConnection.Close();
                    }
                    _dbConnection.Dispose();
                }
            }
            catch
            {
            }
        }

        private string GetTableName(string strTableOwner, string strTableName)
        {
            strTableName = PutQuotesAroundIdentifier(strTableName);
            // An empty owner yields only the quoted table name; the owner must not be null, since
            // Length is read.
            if (strTableOwner.Length > 0)
            {
                strTableOwner = PutQuotesAroundIdentifier(strTableOwner);
                strTableName = string.Format("{0}.{1}", strTableOwner, strTableName);
            }
            return strTableName;
        }

        private string BuildCommandText(string strTableOwner, string strTableName, string strMatchColumn, IEnumerable<DataElement> columns, bool bNullParameter)
        {
            string strParameters = string.Empty;
            if (columns != null)
            {
                // Columns whose Match attribute is "1" are skipped because the match column is
                // already selected first. Each remaining Name is quoted and prefixed with a comma,
                // giving "" when none remain.
                strParameters = columns.Where(c => c.GetStringAttribute("Match") != "1").Select(c => PutQuotesAroundIdentifier(c.GetStringAttribute("Name"))).Aggregate(new StringBuilder(), (sb, n) => sb.Append(",").Append(n), sb => sb.ToString());
            }
            strTableName = GetTableName(strTableOwner, strTableName);
            strMatchColumn = PutQuotesAroundIdentifier(strMatchColumn);
            return string.Format("SELECT {0}{1} FROM {2} WHERE {3} {4}", strMatchColumn, strParameters, strTableName, strMatchColumn, ((bNullParameter) ? "IS NULL" : "= ?"));
        }

		private string PutQuotesAroundIdentifier(string strIdentifier)
		{
			return string.Format("{0}{1}{0}", IdentifierQuote, strIdentifier);
		}
	}
}
