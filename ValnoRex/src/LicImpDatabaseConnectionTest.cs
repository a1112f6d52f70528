/*
 * Forwards license-related database operations to LicImpDatabaseConnection, building a new
 * connection object for each call from the connection string, server id and boot GUID captured at
 * construction. The constructor asks one such connection to determine the product and keeps the
 * matching query set, which the ID and activation-data calls pass along. The timestamp calls take
 * only the serial number.
 */
using System;
using System.Data.SqlClient;
using System.Security.Cryptography;

namespace ValnoRex
{
    /// <summary>
    /// Provides database connection.
    /// </summary>
    public class LicImpDatabaseConnectionTest
    {
        #region Private Fields

        string _connectionString;
        int _serverId;
        /// <summary>
        /// Held as a boxed ValueType and handed unchanged to every connection this class builds.
        /// </summary>
        ValueType _bootGuid;
        LicProductQueries.IProductQueries _product;

        #endregion Private Fields

        #region Constructors

        public LicImpDatabaseConnectionTest(string connectionString, int serverId, ValueType bootGuid)
        {
            _connectionString = connectionString;
            _serverId = serverId;
            // The fields must be assigned before the product lookup below, because GetConnection
            // reads them to build the connection.
            _bootGuid = bootGuid;

            // Cache for performance.
            _product = LicProductQueries.GetProductQueries(GetConnection().DetermineProduct());
        }

        #endregion Constructors

        #region Public Methods

        /// <summary>
        /// Returns the RDBMS ID.
        /// </summary>
        /// <returns>Returns the RDBMS ID.</returns>
        public string GetDatabaseId()
        {
            // Uses the query set cached in the constructor, so the product is not determined again
            // on each call.
            String id = GetConnection().GetDatabaseId(_product);

            return id;
        }

        /// <summary>
        /// Returns activation data.
        /// </summary>
        /// <returns>Returns activation data.</returns>
        public string GetActivationData()
        {
            String activationData = GetConnection().GetActivationData(_product);

            return activationData;
        }

        /// <summary>
        /// Sets activation data.
        /// </summary>
        public void SetActivationData(String activationData, String serialNumber)
        {
            GetConnection().SetActivationData(_product, activationData, serialNumber);
        }

        /// <summary>
        /// Timestamps session.
        /// </summary>
        public void TouchTimestamp(String serialNumber)
        {
            // Unlike the ID and activation calls, no product query set is passed here.
            GetConnection().TouchTimestamp(serialNumber);
        }

        /// <summary>
        /// Clears the timestamp.
        /// </summary>
        public void ClearTimestamp(String serialNumber)
        {
            GetConnection().ClearTimestamp(serialNumber);
        }
        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Returns database connection.
        /// </summary>
        private LicImpDatabaseConnection GetConnection()
        {
            // A new object is created on every call; none is stored in a field or shared between
            // calls.
            LicImpDatabaseConnection connection = new LicImpDatabaseConnection(
                _connectionString,
                _serverId,
                _bootGuid);

            return connection;
        }

        #endregion Private Methods
    }

}
