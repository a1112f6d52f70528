-- Stand-in for the capture product's admin database: the tables and named queries the admin code uses.
CREATE TABLE IF NOT EXISTS BatchDef(BatchDefID INTEGER PRIMARY KEY, Name TEXT, ImageDir TEXT);
CREATE TABLE IF NOT EXISTS DocumentDef(DocDefID INTEGER PRIMARY KEY, Name TEXT);
CREATE TABLE IF NOT EXISTS BatchDef_DocDef(BatchDocDefID INTEGER PRIMARY KEY, BatchDefID INTEGER, DocDefID INTEGER);
CREATE TABLE IF NOT EXISTS FolderDef(FolderDefID INTEGER PRIMARY KEY, BatchDefID INTEGER, Name TEXT);
CREATE TABLE IF NOT EXISTS ReleaseScript(RelScriptID INTEGER PRIMARY KEY, DisplayName TEXT, SetupProgID TEXT, SupportsCustomEncryption INTEGER DEFAULT 0);
CREATE TABLE IF NOT EXISTS ReleaseSetup(RelSetupID INTEGER PRIMARY KEY, BatchDefID INTEGER, DocDefID INTEGER, RelScriptID INTEGER, Name TEXT,
    ConnectString TEXT DEFAULT '', ReleaseDir TEXT DEFAULT '', TextFileDir TEXT DEFAULT '', GaltarixPDFDir TEXT DEFAULT '', UserName TEXT DEFAULT '', Password TEXT DEFAULT '');
CREATE TABLE IF NOT EXISTS ReleaseLink(ReleaseLinkID INTEGER PRIMARY KEY, RelSetupID INTEGER, Source TEXT, SourceType INTEGER, Destination TEXT);
CREATE TABLE IF NOT EXISTS CustomProperty(CustomPropertyID INTEGER PRIMARY KEY, RelSetupID INTEGER, Name TEXT, Value TEXT, PathSubstitution INTEGER DEFAULT 0);
CREATE TABLE IF NOT EXISTS FieldDef(FieldDefID INTEGER PRIMARY KEY, Name TEXT, OriginalName TEXT, Width INTEGER, Type INTEGER);
CREATE TABLE IF NOT EXISTS UserFldDef(UserFldDefID INTEGER PRIMARY KEY, BatchDefID INTEGER, FieldDefID INTEGER);
CREATE TABLE IF NOT EXISTS IndexField(IndexFieldID INTEGER PRIMARY KEY, DocDefID INTEGER, FieldDefID INTEGER);
CREATE TABLE IF NOT EXISTS FieldDefCustomStringStorage(StorageID INTEGER PRIMARY KEY, FieldDefID INTEGER, Name TEXT, Value TEXT);
-- The release script installed with the product.
INSERT OR IGNORE INTO ReleaseScript VALUES(1, 'Text Export', 'TextRel.kfxreleasesetupscript', 0);
CREATE TABLE IF NOT EXISTS ExportCredentials(ExportCredentialsID INTEGER PRIMARY KEY AUTOINCREMENT, ConnectorType TEXT, UserName TEXT, Password TEXT,
    BatchClass TEXT, DocumentClass TEXT, ConnectorName TEXT, ModifiedData TEXT);
-- Query definitions and stored procedures, by name: the table a recordset of the query writes to, and its SQL (@name = parameter).
CREATE TABLE IF NOT EXISTS KdoQueryDef(Name TEXT PRIMARY KEY, BaseTable TEXT, SqlText TEXT);
INSERT OR REPLACE INTO KdoQueryDef VALUES('qryBatchDef_FromID', 'BatchDef', 'SELECT * FROM BatchDef WHERE BatchDefID = @BatchDefID');
INSERT OR REPLACE INTO KdoQueryDef VALUES('qryReleaseSetup_002', 'ReleaseSetup', 'SELECT * FROM ReleaseSetup WHERE BatchDefID = @BatchDefID ORDER BY RelSetupID');
INSERT OR REPLACE INTO KdoQueryDef VALUES('procGetReleaseSetupCustomProps', 'CustomProperty',
    'SELECT CustomProperty.* FROM CustomProperty INNER JOIN ReleaseSetup ON ReleaseSetup.RelSetupID = CustomProperty.RelSetupID WHERE ReleaseSetup.BatchDefID = @lBatchDefID ORDER BY CustomProperty.RelSetupID');
-- The central sites of a distributed installation; the primary one answers remote database validation lookups.
CREATE TABLE IF NOT EXISTS CentralSite(CentralSiteID INTEGER PRIMARY KEY, SiteURL TEXT, IsPrimary INTEGER DEFAULT 0);
INSERT OR REPLACE INTO KdoQueryDef VALUES('procGetPrimaryCentralSite', 'CentralSite', 'SELECT SiteURL FROM CentralSite WHERE IsPrimary = 1');
