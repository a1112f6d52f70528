// Work-around for a defect of Mono's ODBC provider (not part of the product): Mono's System.Data lacks the
// embedded metadata description that OdbcConnection.GetSchema reads, so every GetSchema call throws
// ArgumentNullException (xmlStream). Apply() patches the provider's metadata factory with Harmony to read this
// description instead: the collections DataSourceInformation, DataTypes, Tables, Views and Columns, which the
// provider fills from the driver (SQLGetInfo, SQLGetTypeInfo, SQLTables, SQLColumns). It does nothing where the
// provider has its own.
using System;
using System.Data;
using System.Data.Common;
using System.Data.Odbc;
using System.IO;
using System.Reflection;
using HarmonyLib;

namespace MonoFixes
{
    public static class OdbcSchema
    {
        private static bool sm_bApplied;

        public static void Apply()
        {
            lock (typeof(OdbcSchema))
            {
                Assembly oSystemData = typeof(OdbcConnection).Assembly;
                if (sm_bApplied || oSystemData.GetManifestResourceInfo("System.Data.Odbc.OdbcMetaData.xml") != null)
                {
                    return;
                }
                MethodInfo oTarget = oSystemData.GetType("System.Data.Odbc.OdbcConnectionFactory")
                    .GetMethod("CreateMetaDataFactory", BindingFlags.Instance | BindingFlags.NonPublic);
                new Harmony("MonoFixes.OdbcSchema").Patch(oTarget, new HarmonyMethod(typeof(OdbcSchema).GetMethod("CreateMetaDataFactory", BindingFlags.Static | BindingFlags.NonPublic)));
                sm_bApplied = true;
            }
        }

        /// <summary>
        /// Harmony prefix: builds the metadata factory as the provider does, over this description.
        /// </summary>
        private static bool CreateMetaDataFactory(object internalConnection, ref bool cacheMetaDataFactory, ref object __result)
        {
            OdbcConnection oConnection = (OdbcConnection) internalConnection.GetType()
                .GetProperty("OuterConnection", BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(internalConnection, null);
            string strVersion = oConnection.ServerVersion;
            __result = Activator.CreateInstance(typeof(OdbcConnection).Assembly.GetType("System.Data.Odbc.OdbcMetaDataFactory"),
                BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public, null,
                new object[] { Description(), strVersion, strVersion, oConnection }, null);
            cacheMetaDataFactory = false;
            return false;
        }

        private static Stream Description()
        {
            DataSet oSet = new DataSet("MetaData");
            DataTable oCollections = oSet.Tables.Add(DbMetaDataCollectionNames.MetaDataCollections);
            oCollections.Columns.Add(DbMetaDataColumnNames.CollectionName);
            oCollections.Columns.Add(DbMetaDataColumnNames.NumberOfRestrictions, typeof(int));
            oCollections.Columns.Add(DbMetaDataColumnNames.NumberOfIdentifierParts, typeof(int));
            oCollections.Columns.Add("PopulationMechanism");
            oCollections.Columns.Add("PopulationString");
            oCollections.Rows.Add(DbMetaDataCollectionNames.MetaDataCollections, 0, 0, "DataTable", DbMetaDataCollectionNames.MetaDataCollections);
            oCollections.Rows.Add(DbMetaDataCollectionNames.DataSourceInformation, 0, 0, "PrepareCollection", "");
            oCollections.Rows.Add(DbMetaDataCollectionNames.Restrictions, 0, 0, "DataTable", DbMetaDataCollectionNames.Restrictions);
            oCollections.Rows.Add(DbMetaDataCollectionNames.DataTypes, 0, 0, "PrepareCollection", "");
            // The description that .NET embeds for this provider also lists the collections
            // Indexes, Procedures, ProcedureColumns and ProcedureParameters. None of them has a
            // row here, so GetSchema asked for any of them throws an ArgumentException for an
            // undefined collection instead of returning what the driver reports.
            oCollections.Rows.Add("Tables", 3, 3, "PrepareCollection", "");
            oCollections.Rows.Add("Views", 3, 3, "PrepareCollection", "");
            oCollections.Rows.Add("Columns", 4, 4, "PrepareCollection", "");

            DataTable oRestrictions = oSet.Tables.Add(DbMetaDataCollectionNames.Restrictions);
            oRestrictions.Columns.Add("CollectionName");
            oRestrictions.Columns.Add("RestrictionName");
            oRestrictions.Columns.Add("RestrictionDefault");
            oRestrictions.Columns.Add("RestrictionNumber", typeof(int));
            foreach (string strCollection in new[] { "Tables", "Views", "Columns" })
            {
                oRestrictions.Rows.Add(strCollection, "Catalog", "TABLE_CAT", 1);
                oRestrictions.Rows.Add(strCollection, "Owner", "TABLE_SCHEM", 2);
                oRestrictions.Rows.Add(strCollection, "Table", "TABLE_NAME", 3);
            }
            oRestrictions.Rows.Add("Columns", "Column", "COLUMN_NAME", 4);

            // No rows: the provider adds one for each type that the driver lists.
            DataTable oTypes = oSet.Tables.Add(DbMetaDataCollectionNames.DataTypes);
            foreach (string strColumn in new[] { DbMetaDataColumnNames.TypeName, DbMetaDataColumnNames.CreateParameters, DbMetaDataColumnNames.DataType,
                DbMetaDataColumnNames.LiteralPrefix, DbMetaDataColumnNames.LiteralSuffix })
            {
                oTypes.Columns.Add(strColumn);
            }
            foreach (string strColumn in new[] { DbMetaDataColumnNames.IsAutoIncrementable, DbMetaDataColumnNames.IsCaseSensitive, DbMetaDataColumnNames.IsFixedLength,
                DbMetaDataColumnNames.IsFixedPrecisionScale, DbMetaDataColumnNames.IsLong, DbMetaDataColumnNames.IsNullable, DbMetaDataColumnNames.IsSearchable,
                DbMetaDataColumnNames.IsSearchableWithLike, DbMetaDataColumnNames.IsUnsigned })
            {
                oTypes.Columns.Add(strColumn, typeof(bool));
            }
            oTypes.Columns.Add(DbMetaDataColumnNames.ProviderDbType, typeof(int));
            oTypes.Columns.Add(DbMetaDataColumnNames.ColumnSize, typeof(long));
            oTypes.Columns.Add(DbMetaDataColumnNames.MaximumScale, typeof(short));
            oTypes.Columns.Add(DbMetaDataColumnNames.MinimumScale, typeof(short));
            oTypes.Columns.Add("SQLType", typeof(short));

            // One row, which the provider fills from the driver.
            DataTable oInformation = oSet.Tables.Add(DbMetaDataCollectionNames.DataSourceInformation);
            foreach (string strColumn in new[] { DbMetaDataColumnNames.CompositeIdentifierSeparatorPattern, DbMetaDataColumnNames.DataSourceProductName,
                DbMetaDataColumnNames.DataSourceProductVersion, DbMetaDataColumnNames.DataSourceProductVersionNormalized, DbMetaDataColumnNames.IdentifierPattern,
                DbMetaDataColumnNames.ParameterMarkerFormat, DbMetaDataColumnNames.ParameterMarkerPattern, DbMetaDataColumnNames.ParameterNamePattern,
                DbMetaDataColumnNames.QuotedIdentifierPattern, DbMetaDataColumnNames.StatementSeparatorPattern, DbMetaDataColumnNames.StringLiteralPattern })
            {
                oInformation.Columns.Add(strColumn);
            }
            oInformation.Columns.Add(DbMetaDataColumnNames.GroupByBehavior, typeof(GroupByBehavior));
            oInformation.Columns.Add(DbMetaDataColumnNames.IdentifierCase, typeof(IdentifierCase));
            oInformation.Columns.Add(DbMetaDataColumnNames.OrderByColumnsInSelect, typeof(bool));
            oInformation.Columns.Add(DbMetaDataColumnNames.ParameterNameMaxLength, typeof(int));
            oInformation.Columns.Add(DbMetaDataColumnNames.QuotedIdentifierCase, typeof(IdentifierCase));
            oInformation.Columns.Add(DbMetaDataColumnNames.SupportedJoinOperators, typeof(SupportedJoinOperators));
            oInformation.Rows.Add(oInformation.NewRow());

            MemoryStream oStream = new MemoryStream();
            oSet.WriteXml(oStream, XmlWriteMode.WriteSchema);
            oStream.Position = 0;
            return oStream;
        }
    }
}
