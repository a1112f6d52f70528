-- Two batch classes for the example host: release setups with folders, custom properties, release links and
-- credentials (@User, @Password), and an index field of the example plug-in's field type (@PluginAssembly).
INSERT INTO BatchDef VALUES(1, 'Invoices', 'C:\Capture\Images\Invoices');
INSERT INTO BatchDef VALUES(2, 'Orders', '\\capturesrv\images\orders');
INSERT INTO DocumentDef VALUES(1, 'Invoice');
INSERT INTO DocumentDef VALUES(2, 'Order');
INSERT INTO BatchDef_DocDef VALUES(1, 1, 1);
INSERT INTO BatchDef_DocDef VALUES(2, 2, 2);
INSERT INTO FolderDef VALUES(1, 1, 'Vendor');
INSERT INTO ReleaseSetup VALUES(1, 1, 1, 1, 'Invoice export', 'DSN=Invoices', 'C:\Capture\Release\Invoices', '', '', @User, @Password);
INSERT INTO ReleaseSetup VALUES(2, 2, 2, 1, 'Order export', '', 'C:\Capture\Release\Orders', '', '', @User, @Password);
INSERT INTO ReleaseLink VALUES(1, 1, 'C:', 1, 'Default Storage Folder#1#3');
INSERT INTO ReleaseLink VALUES(2, 1, 'Capture', 1, 'Default Storage Folder#2#3');
INSERT INTO ReleaseLink VALUES(3, 1, 'Default', 1, 'Default Storage Folder#3#3');
INSERT INTO ReleaseLink VALUES(4, 1, 'INV', 1, 'Document Prefix');
INSERT INTO ReleaseLink VALUES(5, 2, 'ORD', 1, 'Document Prefix');
INSERT INTO CustomProperty VALUES(1, 1, 'Backup Folder', 'C:\Capture\Backup', 1);
INSERT INTO CustomProperty VALUES(2, 2, 'Use Default Storage', 'False', 0);
INSERT INTO FieldDef VALUES(1, 'Vendor Site', NULL, 255, 12);
INSERT INTO IndexField VALUES(1, 1, 1);
INSERT INTO FieldDefCustomStringStorage VALUES(1, 1, 'Galtarix.ExternalField.Type', 'Site URL (example)');
INSERT INTO FieldDefCustomStringStorage VALUES(2, 1, 'Galtarix.ExternalField.Assembly', @PluginAssembly);
INSERT INTO FieldDefCustomStringStorage VALUES(3, 1, 'Galtarix.ExternalField.Data', '<UrlField Name="Vendor Site" Url="http://intranet/sites/vendors" />');
