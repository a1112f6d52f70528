' Lists the tables, views and columns of an Access file or an ODBC data source, and lets the user
' pick one of those sources. DbValConnection builds a provider connection from its config.
' LoadTables merges schema rows into a name-keyed table dictionary, and for non-Access sources it
' adds extra entries through ADODB. LoadColumns fills one table's columns and flags numeric and
' date types. Optional schema or table restrictions come from configuration XML. That XML is read
' once into a Shared dictionary, and ReadConfigSettings must run before IsEnableRestriction or
' BuildUpRestrictions can see any entry.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Data.Odbc
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

''' <summary>
''' One named restriction entry read from configuration. Either Schema is set, or Restrictions holds
''' positional GetSchema values used only while Schema is empty.
''' </summary>
Friend Class DbValRestriction

    Public Const c_strDefaultResName = "{F91140FE-4862-4489-A4FE-EBACEA692D19}"         ' If no resource name was provided by user we will define {F91140FE-4862-4489-A4FE-EBACEA692D19}

    Public Property Name() As String
    Public Property Schema() As String
    Public Property Enabled() As Boolean
    Public Property Restrictions() As ArrayList

    ''' <summary>
    ''' Returns a three-slot array with only slot 1 (the schema) set. When Schema is empty and
    ''' Restrictions has items, it returns one slot per item instead, with empty items as Nothing.
    ''' For example, Schema "" and Restrictions {"", "sales", "Orders"} give {Nothing, "sales",
    ''' "Orders"}.
    ''' </summary>
    Public Function GetRestrictionString() As String()
        Dim arRestrictions(2) As String

        arRestrictions(1) = Schema

        ' Only when Schema is empty we will start handle table resctrtions
        '--------------------------------------------------------------------------
        If Not Restrictions Is Nothing Then
            If Restrictions.Count > 0 And String.IsNullOrEmpty(Schema) Then
                ' ReDim without Preserve drops the schema slot set above, which is empty on this
                ' path anyway.
                ReDim arRestrictions(Restrictions.Count - 1)
                For i As Integer = 0 To Restrictions.Count - 1
                    If String.IsNullOrEmpty(Restrictions(i)) Then
                        arRestrictions(i) = Nothing
                    Else
                        arRestrictions(i) = Restrictions(i)
                    End If
                Next
            End If
        End If

        Return arRestrictions
    End Function

End Class

Friend Class DbValConnection
    Implements IDbValConnection

    ''' <summary>
    ''' Per instance, so AppendAliases opens its ADODB connection with the string built by this
    ''' instance's constructor.
    ''' </summary>
    Private m_strConnectionString As String
    ''' <summary>
    ''' Stays Nothing when the parameterless constructor is used, so IsValid is False and the load
    ''' methods need the config constructor.
    ''' </summary>
    Private dbConnection As Common.DbConnection
    Private config As DbValConnectionConfig
    Private m_bEnableRetrictions As Boolean = False              ' Indicates if Restrictions are enabled (Used by Schema only)
    Private m_strRestrictionSchema As String                     ' User Schema for restictions
    ''' <summary>
    ''' Shared across all instances and filled once per process by ReadConfigSettings. The fallback
    ''' schema it stores therefore comes from the UserName of whichever instance loaded it first.
    ''' </summary>
    Private Shared m_oSchemaRestriction As Dictionary(Of String, DbValRestriction) = Nothing
    ''' <summary>
    ''' Chooses the OLE DB factory for the Access type and the ODBC factory for every other type,
    ''' then builds the matching connection string. It creates the connection but does not open it.
    ''' </summary>
    Public Sub New(ByVal config As DbValConnectionConfig)
        Me.config = config
        Dim dbFactory As Common.DbProviderFactory
        'See if we need to use OLE DB or ODBC
        Select Case config.DatabaseType
            Case DorvolinDbType.DorvolinDbTypeAccess
                dbFactory = System.Data.OleDb.OleDbFactory.Instance
                Dim bIsAccDB As Boolean = False
                ' The extension test ignores case. A ".accdb" file uses the ACE provider, and any
                ' other name, such as ".mdb", uses the Jet provider; both open with Mode=Read.
                If config.Name.ToLower.EndsWith(".accdb") Then
                    bIsAccDB = True
                    m_strConnectionString = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Mode=Read;User ID={1}", config.Name, config.UserName)
                Else
                    m_strConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Mode=Read;User ID={1}", config.Name, config.UserName)
                End If

                If Not String.IsNullOrEmpty(config.WorkgroupFilename) Then
                    m_strConnectionString = m_strConnectionString + ";Jet OLEDB:System Database=" + config.WorkgroupFilename
                End If

                If Not String.IsNullOrEmpty(config.Password) Then
                    ' The password key depends on the file kind: ".accdb" files get the
                    ' database-password key, while other files pass it as the user password.
                    If bIsAccDB Then
                        m_strConnectionString = m_strConnectionString + ";Jet OLEDB:Database Password=" + config.Password
                    Else
                        m_strConnectionString = m_strConnectionString + ";Password=" + config.Password
                    End If
                End If


            Case Else
                dbFactory = System.Data.Odbc.OdbcFactory.Instance
                ' For ODBC, config.Name is used as a DSN name, and uid and pwd are appended only
                ' when they are non-empty.
                m_strConnectionString = "DSN=" & config.Name

                If Not String.IsNullOrEmpty(config.UserName) Then
                    m_strConnectionString = m_strConnectionString + ";uid=" + config.UserName
                End If

                If Not String.IsNullOrEmpty(config.Password) Then
                    m_strConnectionString = m_strConnectionString + ";pwd=" + config.Password
                End If

        End Select
        dbConnection = dbFactory.CreateConnection
        dbConnection.ConnectionString = m_strConnectionString
    End Sub

    ''' <summary>
    ''' Only a default config is created here, with no connection, so Browse can run before any
    ''' source is chosen.
    ''' </summary>
    Public Sub New()
        config = New DbValConnectionConfig
    End Sub

    'Added in v 5.2
    ' Reads DbVal plugin instance configuration data.

    Private Sub ReadConfigSettings()

        ' The check guards the Shared dictionary, so the configuration is parsed once per process,
        ' not once per instance.
        If Not m_oSchemaRestriction Is Nothing Then
            Return
        End If

        ' The dictionary is assigned before the Try, so a read or parse failure leaves it empty or
        ' partly filled, and later calls will not retry.
        m_oSchemaRestriction = New Dictionary(Of String, DbValRestriction)()

        Try
            Dim ACConfig As Galtarix.ACConfiguration.IACConfig = New Galtarix.ACConfiguration.ACConfig()
            ACConfig.Initialize("", "")

            Dim document = New System.Xml.XmlDocument()
            document.LoadXml(ACConfig.Read())

            Dim oneElement As New Galtarix.ASBU.Xml.DataElement()
            ' Every DBValRestrictions element directly under the ACConfig root becomes one entry,
            ' keyed by its Name attribute.
            Dim snodes As System.Xml.XmlNodeList = document.SelectNodes("//ACConfig/DBValRestrictions")
            If Not snodes Is Nothing Then
                For Each node As System.Xml.XmlNode In snodes
                    Dim oRestriction As New DbValRestriction

                    Dim strName As String = ""
                    If Not node.Attributes("Name") Is Nothing Then
                        strName = node.Attributes("Name").Value
                    End If

                    ' A missing or empty Name is stored under the default key. For both named and
                    ' unnamed entries, the first node with a given key wins and later duplicates
                    ' are skipped whole.
                    If String.IsNullOrEmpty(strName) Then
                        ' if no naem then use default
                        If Not m_oSchemaRestriction.ContainsKey(DbValRestriction.c_strDefaultResName) Then
                            m_oSchemaRestriction(DbValRestriction.c_strDefaultResName) = oRestriction
                            oRestriction.Name = DbValRestriction.c_strDefaultResName
                        Else
                            Continue For
                        End If
                    Else
                        If Not m_oSchemaRestriction.ContainsKey(strName) Then
                            m_oSchemaRestriction(strName) = oRestriction
                            oRestriction.Name = strName
                        Else
                            Continue For
                        End If
                    End If

                    ' Enabled is True only when the Enable attribute is exactly "1"; a missing
                    ' attribute or any other text gives False.
                    oRestriction.Enabled = Not (node.Attributes("Enable") Is Nothing) AndAlso (node.Attributes("Enable").Value.Equals("1"))

                    If Not node.Attributes("Schema") Is Nothing Then
                        oRestriction.Schema = node.Attributes("Schema").Value
                    End If

                    ' With no Schema attribute, the Restriction child elements supply positional
                    ' restriction values, trimmed, and other child element names are ignored. A
                    ' node with no children falls back to the connection's user name as the
                    ' schema.
                    If String.IsNullOrEmpty(oRestriction.Schema) Then
                        If node.ChildNodes.Count > 0 Then
                            oRestriction.Restrictions = New ArrayList()
                            For Each xNodeRestriction As System.Xml.XmlNode In node.ChildNodes
                                If xNodeRestriction.Name.Equals("Restriction") Then
                                    oRestriction.Restrictions.Add(xNodeRestriction.InnerText.Trim())
                                End If
                            Next
                        Else
                            oRestriction.Schema = config.UserName
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' Configuration errors are logged and swallowed, so loading goes on without
            ' restrictions for entries that were not reached.
            Dim oLog As New Galtarix.ASBU.Log.CaptureLog()
            oLog.LogError(System.Reflection.MethodBase.GetCurrentMethod().Name, 0, 0, 0, 0, 0, ex.Source, ex.Message, ex.StackTrace)
        End Try


    End Sub
    ' Returns True if Restrictions are enabled for schema
    Private Function IsEnableRestriction() As Boolean

        If Not m_oSchemaRestriction Is Nothing AndAlso m_oSchemaRestriction.Count > 0 Then
            If m_oSchemaRestriction.ContainsKey(config.SetupDataName) Then
                Return m_oSchemaRestriction(config.SetupDataName).Enabled
            ElseIf m_oSchemaRestriction.ContainsKey(DbValRestriction.c_strDefaultResName) Then
                Return m_oSchemaRestriction(DbValRestriction.c_strDefaultResName).Enabled
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds the restriction array that GetSchema and ADODB OpenSchema receive. It follows the
    ''' same rules as DbValRestriction.GetRestrictionString, but picks the entry by SetupDataName
    ''' with the default entry as fallback. With an empty SetupDataName, only slot 1 is set, to "".
    ''' </summary>
    Private Function BuildUpRestrictions() As String()

        Dim arRestrictions(2) As String

        arRestrictions(1) = ""

        If String.IsNullOrEmpty(config.SetupDataName) = False Then

            Try
                Dim oRestriction As DbValRestriction = Nothing

                ' The caller must have run ReadConfigSettings first; otherwise the Shared
                ' dictionary is Nothing and this lookup throws, which the Catch below logs and
                ' rethrows.
                If m_oSchemaRestriction.ContainsKey(config.SetupDataName) Then
                    oRestriction = m_oSchemaRestriction(config.SetupDataName)
                ElseIf m_oSchemaRestriction.ContainsKey(DbValRestriction.c_strDefaultResName) Then
                    oRestriction = m_oSchemaRestriction(DbValRestriction.c_strDefaultResName)
                End If

                If Not oRestriction Is Nothing Then

                    arRestrictions(1) = oRestriction.Schema
                    If Not oRestriction.Restrictions Is Nothing Then
                        If oRestriction.Restrictions.Count > 0 And String.IsNullOrEmpty(oRestriction.Schema) Then
                            ReDim arRestrictions(oRestriction.Restrictions.Count - 1)
                            For i As Integer = 0 To oRestriction.Restrictions.Count - 1
                                If String.IsNullOrEmpty(oRestriction.Restrictions(i)) Then
                                    arRestrictions(i) = Nothing
                                Else
                                    arRestrictions(i) = oRestriction.Restrictions(i)
                                End If
                            Next
                        End If
                    End If

                End If

            Catch ex As Exception
                Dim oLog As New Galtarix.ASBU.Log.CaptureLog()
                oLog.LogError(System.Reflection.MethodBase.GetCurrentMethod().Name, 0, 0, 0, 0, 0, ex.Source, ex.Message, ex.StackTrace)
                ' Pass user a message here both in normal execution sequence or to Validation to display a message.
                Throw
            End Try
        End If

        Return arRestrictions

    End Function

    ''' <summary>
    ''' Disposes only the connection created by the config constructor; the parameterless
    ''' constructor leaves nothing to release.
    ''' </summary>
    Public Sub Dispose() Implements IDbValConnection.Dispose
        If Not dbConnection Is Nothing Then
            dbConnection.Dispose()
        End If


    End Sub

    Public Function ShouldUseAsSame(ByVal otherConfig As DbValConnectionConfig) As Boolean Implements IDbValConnection.ShouldUseAsSame
        ' Returning False makes callers build a separate connection for every config, even an
        ' identical one.
        Return False 'always create new connection
    End Function

    ''' <summary>
    ''' Shows the picker for the configured source type and writes the choice back through the ByRef
    ''' arguments. Other types return DialogResult.None and change nothing.
    ''' </summary>
    Public Function Browse(ByVal owner As IWin32Window, ByRef strConnection As String, ByRef strUserName As String, ByRef strPassword As String, ByRef strSelectedTable As String) As DialogResult Implements IDbValConnection.Browse
        Select Case config.DatabaseType
            Case DorvolinDbType.DorvolinDbTypeAccess
                Return SelectAccessDatabase(owner, strConnection)
            Case DorvolinDbType.DorvolinDbTypeODBC
                Return SelectOdbcDataSource(owner, strConnection, strUserName, strPassword)
            Case Else
                Return DialogResult.None
        End Select
    End Function

    Private Function SelectAccessDatabase(ByVal owner As IWin32Window, ByRef strConnection As String) As DialogResult
        Dim oDlg As New OpenFileDialog
        Try
            With oDlg
                .CheckFileExists = True
                .CheckPathExists = True
                .ShowReadOnly = False
                .Filter = String.Format("{0} (*.accdb;*.mdb)|*.accdb;*.mdb|{1} (*.*)|*.*", My.Resources.strAccessDatabases, My.Resources.strAllFiles)
            End With

            ' A current value ending in ".mdb" or ".accdb" preselects that file and its folder.
            ' Any other non-empty value is treated as a folder to start in, and an empty value
            ' starts at the root of drive C.
            If strConnection <> "" Then
                If strConnection.ToLower.EndsWith(".mdb") Or strConnection.ToLower.EndsWith(".accdb") Then
                    Dim strDir As String = System.IO.Path.GetDirectoryName(strConnection)

                    oDlg.FileName = strConnection
                    If Not String.IsNullOrEmpty(strDir) Then
                        oDlg.InitialDirectory = strDir
                    End If
                Else
                    oDlg.FileName = String.Empty
                    oDlg.InitialDirectory = strConnection
                End If
            Else
                oDlg.FileName = String.Empty
                If String.IsNullOrEmpty(oDlg.InitialDirectory) Then
                    oDlg.InitialDirectory = "C:\"
                End If
            End If

            Dim ret As DialogResult = oDlg.ShowDialog(owner)
            ' strConnection changes only when the user confirms with OK, so Cancel keeps the
            ' caller's previous value.
            If DialogResult.OK = ret Then
                strConnection = oDlg.FileName
                oDlg.InitialDirectory = System.IO.Path.GetDirectoryName(oDlg.FileName)
            End If

            Return ret

        Finally
            If Not oDlg Is Nothing Then
                oDlg.Dispose()
            End If
        End Try
    End Function


    Private Function SelectOdbcDataSource(ByVal owner As IWin32Window, ByRef strConnection As String, ByRef strUserName As String, ByRef strPassword As String) As DialogResult
        Using connectForm As New ODBC
            Dim ret As DialogResult = connectForm.ShowDialog(owner)
            If DialogResult.OK = ret Then
                ' The chosen connection string is split into DSN, user and password. Surrounding
                ' spaces and double quotes are trimmed from each value, and a missing key yields
                ' an empty string.
                strConnection = GetDsnValue(connectForm.ConnectionString, "dsn").Trim(" """.ToCharArray())
                strUserName = GetDsnValue(connectForm.ConnectionString, "uid").Trim(" """.ToCharArray())
                strPassword = GetDsnValue(connectForm.ConnectionString, "pwd").Trim(" """.ToCharArray())
            End If
            Return ret
        End Using
    End Function

    Private Function GetDsnValue(ByVal connectionString As String, ByVal name As String) As String
        ' The pattern matches the key at a word boundary, then the shortest run up to "=", and
        ' captures everything up to the next ";". For example, "DSN=Sales;UID=user1;PWD=x" with
        ' name "uid" gives "user1", case-insensitively. Only the first match is used.
        Dim oMatch As Match = Regex.Match(connectionString, String.Format("\b{0}.*?=(?<{0}>[^;]*)", name), RegexOptions.IgnoreCase)
        Return oMatch.Groups(name).Value
    End Function

    ''' <summary>
    ''' Reports only whether a connection object exists; it does not open or test the connection.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean Implements IDbValConnection.IsValid
        Get
            Return Not dbConnection Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Clears the caller's dictionary and refills it. With no selected table, it holds every table
    ''' and view allowed by the restrictions; otherwise it holds just the given table with freshly
    ''' loaded columns. The connection is closed on every exit path, including exceptions.
    ''' </summary>
    Public Sub LoadTables(ByRef oTableCollection As Dictionary(Of String, DbValTable), Optional ByVal oSelectedTable As DbValTable = Nothing) Implements IDbValConnection.LoadTables
        oTableCollection.Clear()

        Try
            dbConnection.Open()

            If oSelectedTable Is Nothing Then                            ' Selected table is NULL when ValMgr adds new script to table others when it will edit or copy
                ' Restrictions must be read before IsEnableRestriction and BuildUpRestrictions
                ' run, because both depend on the Shared dictionary.
                ReadConfigSettings()

                If IsEnableRestriction() Then
                    Using dt As Data.DataTable = dbConnection.GetSchema("Tables", BuildUpRestrictions)
                        ExtractTableInfo(oTableCollection, dt)
                    End Using
                Else
                    ' Tables are loaded before views. Because ExtractTableInfo keeps the first
                    ' entry for a name, a view with the same name as a table is skipped.
                    Using dt As Data.DataTable = dbConnection.GetSchema("Tables")
                        ExtractTableInfo(oTableCollection, dt)
                    End Using
                End If

                If IsEnableRestriction() Then
                    Using dt As Data.DataTable = dbConnection.GetSchema("Views", BuildUpRestrictions)
                        ExtractTableInfo(oTableCollection, dt)
                    End Using
                Else
                    Using dt As Data.DataTable = dbConnection.GetSchema("Views")
                        ExtractTableInfo(oTableCollection, dt)
                    End Using
                End If
                ' For non-Access sources, a second listing through ADODB adds any names the
                ' ADO.NET schema did not return.
                If config.DatabaseType <> DorvolinDbType.DorvolinDbTypeAccess Then
                    AppendAliases(oTableCollection)
                End If
            Else                                                          ' If selected table is given - load columns for that table
                ReadConfigSettings()
                LoadColumns(oSelectedTable)
                ' The Clear at the top guarantees this Add cannot hit an existing key.
                oTableCollection.Add(oSelectedTable.Name, oSelectedTable) ' if run time table does not exist in collection create one
            End If
        Finally
            dbConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the type from the named column or, failing that, from a column literally named "4".
    ''' With neither, it returns an empty string, so the row passes the system-table filter.
    ''' </summary>
    Private Function GetTableType(ByVal oDataTable As System.Data.DataTable, ByVal tableRow As System.Data.DataRow) As String
        If oDataTable.Columns.Contains("TABLE_TYPE") Then
            Return CType(tableRow("TABLE_TYPE"), String)
        ElseIf oDataTable.Columns.Contains("4") Then
            Return CType(tableRow("4"), String)
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Prefers TABLE_NAME and falls back to a column named "3". Unlike the type lookup, a missing
    ''' name throws, which aborts the whole load.
    ''' </summary>
    Private Function GetTableName(ByVal oDataTable As System.Data.DataTable, ByVal tableRow As System.Data.DataRow) As String
        If oDataTable.Columns.Contains("TABLE_NAME") Then
            Return CType(tableRow("TABLE_NAME"), String)
        ElseIf oDataTable.Columns.Contains("3") Then
            Return CType(tableRow("3"), String)
        End If
        Throw New Exception(My.Resources.strCannotExtractTableName)
    End Function

    Private Sub ExtractTableInfo(ByRef oTableCollection As Dictionary(Of String, DbValTable), ByRef oDataTable As System.Data.DataTable)
        For Each tableRow As System.Data.DataRow In oDataTable.Rows
            Dim tableType As String = GetTableType(oDataTable, tableRow)
            Dim tableName As String = GetTableName(oDataTable, tableRow)

            ' Rows of system or Access-internal types are dropped, and so are names containing
            ' "=".
            If tableType <> "SYSTEM TABLE" AndAlso tableType <> "SYSTEM VIEW" AndAlso tableType <> "ACCESS TABLE" AndAlso _
                Not tableName.Contains("=") Then
                Dim newTable As New DbValTable()
                newTable.Name = tableName

                Dim valueToConver As Object
                ' The owner comes from the first schema column present: TABLE_SCHEMA, then
                ' TABLE_SCHEM, then "2". DBNull or a missing column gives an empty owner.
                If oDataTable.Columns.Contains("TABLE_SCHEMA") Then
                    valueToConver = tableRow("TABLE_SCHEMA")
                ElseIf oDataTable.Columns.Contains("TABLE_SCHEM") Then
                    valueToConver = tableRow("TABLE_SCHEM")
                ElseIf oDataTable.Columns.Contains("2") Then
                    valueToConver = tableRow("2")
                Else
                    valueToConver = DBNull.Value
                End If

                If Convert.IsDBNull(valueToConver) Then
                    newTable.Owner = String.Empty
                Else
                    newTable.Owner = valueToConver.ToString()
                End If

                If Not oTableCollection.ContainsKey(newTable.Name) Then
                    oTableCollection.Add(newTable.Name, newTable)
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Opens a separate ADODB connection with this instance's connection string and merges its
    ''' tables and views into the dictionary, applying the same restrictions when they are enabled.
    ''' A COMException at any step ends the listing quietly and keeps the entries already added.
    ''' </summary>
    Private Sub AppendAliases(ByRef oTableCollection As Dictionary(Of String, DbValTable))
        Dim cnn As New ADODB.Connection
        Dim tables As ADODB.Recordset = Nothing
        Dim views As ADODB.Recordset = Nothing
        Dim bOpened As Boolean = False
        Try
            cnn.ConnectionString = m_strConnectionString
            cnn.Open()
            bOpened = True
            If IsEnableRestriction() Then
                tables = cnn.OpenSchema(ADODB.SchemaEnum.adSchemaTables, BuildUpRestrictions)
            Else
                tables = cnn.OpenSchema(ADODB.SchemaEnum.adSchemaTables)
            End If

            ExtractAliasesInfo(oTableCollection, tables)

            If IsEnableRestriction() Then
                views = cnn.OpenSchema(ADODB.SchemaEnum.adSchemaViews, BuildUpRestrictions)
            Else
                views = cnn.OpenSchema(ADODB.SchemaEnum.adSchemaViews)
            End If

            ExtractAliasesInfo(oTableCollection, views)
        Catch ex As COMException
            'errors totally ignored here
        Finally
            If Not tables Is Nothing AndAlso Marshal.IsComObject(tables) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(tables)
            End If
            If Not views Is Nothing AndAlso Marshal.IsComObject(views) Then
                Runtime.InteropServices.Marshal.ReleaseComObject(views)
            End If
            ' The bOpened flag makes Close run only after Open succeeded. Each COM object is then
            ' released here, so no recordset or connection stays referenced after a failure.
            If bOpened Then
                cnn.Close()
            End If
            If Marshal.IsComObject(cnn) Then Runtime.InteropServices.Marshal.ReleaseComObject(cnn)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the recordset from the first row to EOF and applies the same filter and first-wins
    ''' rule as ExtractTableInfo. The owner comes from whichever of TABLE_SCHEM or TABLE_SCHEMA
    ''' appears first among the fields.
    ''' </summary>
    Private Sub ExtractAliasesInfo(ByRef oTableCollection As Dictionary(Of String, DbValTable), ByRef oTables As ADODB.Recordset)
        ' A COM error from this navigation propagates to AppendAliases, which swallows it.
        oTables.MoveFirst()
        While Not oTables.EOF
            Dim tableType As String = CStr(oTables.Fields("TABLE_TYPE").Value)
            Dim tableName As String = CStr(oTables.Fields("TABLE_NAME").Value)

            If tableType <> "SYSTEM TABLE" AndAlso tableType <> "SYSTEM VIEW" AndAlso tableType <> "ACCESS TABLE" AndAlso _
                Not tableName.Contains("=") Then
                Dim newTable As New DbValTable()
                newTable.Name = tableName
                Dim schema As Object = DBNull.Value
                For Each oField As ADODB.Field In oTables.Fields
                    If oField.Name = "TABLE_SCHEM" Or oField.Name = "TABLE_SCHEMA" Then
                        schema = oField.Value
                        Exit For
                    End If
                Next

                If Convert.IsDBNull(schema) Then
                    newTable.Owner = String.Empty
                Else
                    newTable.Owner = CStr(schema)
                End If

                If Not oTableCollection.ContainsKey(newTable.Name) Then
                    oTableCollection.Add(newTable.Name, newTable)
                End If
            End If
            oTables.MoveNext()
        End While
    End Sub

    ''' <summary>
    ''' Replaces oTable's columns with those the provider reports for its name, optionally limited
    ''' to the configured schema. The connection is opened only if it is closed, so this works both
    ''' alone and from inside LoadTables, and it is always closed afterwards.
    ''' </summary>
    Public Sub LoadColumns(ByRef oTable As DbValTable) Implements IDbValConnection.LoadColumns
        Try
            If dbConnection.State = Data.ConnectionState.Closed Then
                dbConnection.Open()
            End If

            ' The four slots are the catalog, schema, table and column restrictions of the COLUMNS
            ' collection. Only the table slot, and the schema slot when restrictions give one, are
            ' filled; the rest stay Nothing, which places no limit.
            Dim criteria(3) As String

            If IsEnableRestriction() Then
                Dim ar As String() = BuildUpRestrictions()
                ' Only a schema string is carried over; positional table restrictions from
                ' configuration do not apply to column lookup.
                If Not String.IsNullOrEmpty(ar(1)) Then             ' Yes, this is schema string provided by User
                    criteria(1) = ar(1)
                End If
            End If

            criteria(2) = oTable.Name
            oTable.Columns.Clear()
            ' The DataTypes collection is used to turn each column's provider type code into a
            ' .NET type name.
            Dim dtTypes As System.Data.DataTable = dbConnection.GetSchema("DataTypes")

            Using tbl As System.Data.DataTable = dbConnection.GetSchema("COLUMNS", criteria)
                For Each row As System.Data.DataRow In tbl.Rows
                    Dim strColumName As String = CType(row("COLUMN_NAME"), String)
                    Dim iLen As Integer = Len(strColumName)
                    ' Empty column names are skipped, and a name repeated across schemas keeps its
                    ' first row only.
                    If iLen > 0 Then
                        If Not oTable.Columns.ContainsKey(strColumName) Then
                            Dim dbvColumn As New DbValColumn()
                            dbvColumn.Name = strColumName
                            Dim oTypeName As Object = GetDataTypeName(dtTypes, row("DATA_TYPE"))
                            dbvColumn.IsNumeric = IsNumeric(oTypeName)
                            dbvColumn.IsDate = IsDate(oTypeName)
                            oTable.Columns.Add(dbvColumn.Name, dbvColumn)
                        End If
                    End If
                Next
            End Using

        Finally
            dbConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Inside this class, this public member hides the Visual Basic IsNumeric. It compares the
    ''' text of the given type value against the listed type names; any other text gives False.
    ''' </summary>
    Public Function IsNumeric(ByVal dataType As Object) As Boolean
        ' The match is on exact text, so the argument must already be a .NET type name such as
        ' "System.Int32". A raw provider code left by GetDataTypeName gives False.
        Select Case dataType.ToString()
            Case "System.Byte", "System.Byte[]", "System.Decimal", "System.Double", "System.Runtime.InteropServices.ExternalException", _
                "System.Int16", "System.Int32", "System.Int64", "System.Single", _
                "System.SByte", "System.UInt16", "System.UInt32", "System.UInt64"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Inside this class, this hides the Visual Basic IsDate. It is True when the value
    ''' itself is a DateTime or names the DateTime type.
    ''' </summary>
    Public Function IsDate(ByVal dataType As Object) As Boolean
        ' The first test catches a value that is already a DateTime instance; the second catches
        ' the type name that GetDataTypeName returns.
        Return TypeOf dataType Is DateTime OrElse dataType.ToString() = "System.DateTime"
    End Function

    ' Maps a provider type code to the .NET type name listed in the DataTypes collection.
    Private Function GetDataTypeName(ByVal oTypes As System.Data.DataTable, ByVal dataType As Object) As Object
        ' The comparison key is the SQLType column when the DataTypes table has one, otherwise
        ' ProviderDbType. For example, DATA_TYPE 4 matching a row whose key is 4 and whose
        ' DataType is "System.Int32" returns "System.Int32".
        Dim strKey As String = If(oTypes.Columns.Contains("SQLType"), "SQLType", "ProviderDbType")
        For Each typeRow As System.Data.DataRow In oTypes.Rows
            If Not Convert.IsDBNull(typeRow(strKey)) AndAlso typeRow(strKey).ToString() = dataType.ToString() Then
                Return typeRow("DataType")
            End If
        Next
        ' With no match, the original code comes back unchanged, so IsNumeric and IsDate treat the
        ' column as neither numeric nor date unless the code's own text matches.
        Return dataType
    End Function

End Class
