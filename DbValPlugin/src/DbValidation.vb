''' <summary>
''' Holds one validation's settings and its lookup-database connection, and converts them to and
''' from an XML string with a Validation root. Load reads the root attributes, or applies defaults
''' when nothing is stored. Next, LoadDatabase builds a connection config, and OpenConnection
''' replaces the connection through the factory and loads the table list. Finally, LoadLookupTable
''' resolves the stored table and its columns against that list. Store walks the reverse path
''' through StoreDatabase and StoreTable and stamps a checksum over the result. Mode must be set
''' before Load because it decides whether tables are queried, and SetupDataName must be set before
''' Load because it is copied into the config.
''' </summary>
Friend Class DbValidation
    Implements IDisposable

    ''' <summary>
    ''' Passed to ACUtil together with ENCRYPT in StoreDatabase and DECRYPT in LoadDatabase for the
    ''' user name and password attributes, so both paths must use the same value.
    ''' </summary>
    Private Const INIT_STR As String = "p#obst%er9"

    'ENUM translations
    Private Const ENCRYPT As Short = 1
    Private Const DECRYPT As Short = 0

    Private m_strName As String
    Private m_strInputIndexField As String
    ''' <summary>
    ''' Starts as an empty Access config so Config never returns Nothing before a load; LoadDatabase
    ''' and OpenConnection later replace it with a new object.
    ''' </summary>
    Private m_oConfig As DbValConnectionConfig = New DbValConnectionConfig
    ''' <summary>
    ''' Starts as a live object because OpenConnection and Dispose call Dispose on it
    ''' unconditionally, even before anything has been loaded.
    ''' </summary>
    Private m_oConnection As IDbValConnection = New DbValConnection
    Private m_bAutoFill As Boolean
    Private m_eTrigger As modEnums.DorvolinDbValTrigger
    Private m_eNoMatchBehavior As modEnums.DorvolinDbValNoMatch
    ''' <summary>
    ''' Filled by LoadTables inside OpenConnection; outside Runtime mode, LoadTable looks up the
    ''' stored table name here.
    ''' </summary>
    Private m_oTables As New Dictionary(Of String, DbValTable)
    Private m_oLookupTable As DbValTable
    Private m_eMode As modEnums.DorvolinDbValMode
    ''' <summary>
    ''' Cache sizes and timeouts default to 100 results and 60 in both Load and LoadDefaults when no
    ''' stored value exists.
    ''' </summary>
    Private m_nWorkstationCacheResults As Integer
    Private m_nWorkstationCacheTimeout As Integer
    Private m_nServiceCacheResults As Integer
    Private m_nServiceCacheTimeout As Integer
    Private m_bServiceCacheEnabled As Boolean
    Private m_bWorkstationCacheEnabled As Boolean
    Private m_bServiceCacheUserDefinedTimeout As Boolean
    Private m_bWorkstationCacheUserDefinedTimeout As Boolean
    Private m_eMultipleMatchBehavior As modEnums.DorvolinDbValMultipleMatch
    Private m_bNeverOverwrite As Boolean
    Private m_bApplyToVerification As Boolean
    Private m_bFatalErrorToQC As Boolean

    'XML strings
    Private Const m_strXmlValidation As String = "Validation" 'xml root node
    Private Const m_strXmlVersion As String = "Version"
    Private Const m_strXmlVersionValue As String = "1.1" 'current xml version
    Private Const m_strXmlDbChecksum As String = "DbChecksum"
    Private Const m_strXmlWorkstationCacheResults As String = "WorkstationCacheResults"
    Private Const m_strXmlWorkstationCacheTimeout As String = "WorkstationCacheTimeout"
    Private Const m_strXmlWorkstationCacheEnabled As String = "WorkstationCacheEnabled"
    Private Const m_strXmlWorkstationCacheUserDefinedTimeout As String = "WorkstationCacheUserDefinedTimeout"
    Private Const m_strXmlServiceCacheResults As String = "ServiceCacheResults"
    Private Const m_strXmlServiceCacheTimeout As String = "ServiceCacheTimeout"
    Private Const m_strXmlServiceCacheEnabled As String = "ServiceCacheEnabled"
    Private Const m_strXmlServiceCacheUserDefinedTimeout As String = "ServiceCacheUserDefinedTimeout"
    Private Const m_strXmlInputIndexField As String = "InputIndexField"
    Private Const m_strXmlAutoFill As String = "AutoFill"
    Private Const m_strXmlTrigger As String = "Trigger"
    Private Const m_strXmlNoMatch As String = "NoMatch"
    Private Const m_strXmlMultipleMatch As String = "MultipleMatch"
    Private Const m_strXmlNeverOverwrite As String = "NeverOverwrite"
    Private Const m_strXmlApplyToVerification As String = "ApplyToVerification"
    Private Const m_strXmlFatalErrorToQC As String = "FatalErrorToQC"

    Private Const m_strXmlDatabase As String = "Database"
    Private Const m_strXmlType As String = "Type"
    Private Const m_strXmlConnection As String = "Connection" 'friendly name for database (also for ODBC)
    Private Const m_strXmlWorkgroup As String = "Workgroup"
    Private Const m_strXmlUserName As String = "UserName"
    Private Const m_strXmlPassword As String = "Password"
    Private Const m_strXmlUserNameEnc As String = "UserNameEnc"
    Private Const m_strXmlPasswordEnc As String = "PasswordEnc"
    Private Const m_strXmlConnectRemotely As String = "ConnectRemotely"
    Private Const m_strXmlIdentifierQuoteChar As String = "IdentifierQuoteChar"
    Private Const m_strXmlTable As String = "Table"
    Private Const m_strXmlTableOwner As String = "Owner"
    Private Const m_strXmlTableAdditionalData As String = "Data"
    Private Const m_strXmlName As String = "Name"
    Private Const m_strXmlInternalName As String = "InternalName"
    Private Const m_strXmlColumns As String = "Columns"
    Private Const m_strXmlColumn As String = "Column"
    Private Const m_strXmlMatch As String = "Match"
    Private Const m_strXmlDisplayOnly As String = "DisplayOnly"
    Private Const m_strXmlIndexField As String = "IndexField"
    Private Const m_strXmlIsNumeric As String = "IsNumeric"
    Private Const m_strXmlIsDate As String = "IsDate"
    Private Const m_strXmlRuntimeParameter As String = "RuntimeParameter"

    ''' <summary>
    ''' Kept from the last LoadDatabase so that LoadLookupTable can map the stored table whenever it
    ''' is called; stays Nothing until a database element has been loaded.
    ''' </summary>
    Private m_oLookupTableElement As Galtarix.ASBU.Xml.DataElement

    Public Sub New()

    End Sub

    ''' <summary>
    ''' LoadDatabase copies this into the new config, so it must be set before Load for the
    ''' connection to receive it.
    ''' </summary>
    Public Property SetupDataName As String

    Public Property Name() As String
        Get
            Name = m_strName
        End Get
        Set(ByVal Value As String)
            m_strName = Value
        End Set
    End Property

    Public Property InputIndexField() As String
        Get
            InputIndexField = m_strInputIndexField
        End Get
        Set(ByVal Value As String)
            m_strInputIndexField = Value
        End Set
    End Property

    Public ReadOnly Property Connection() As IDbValConnection
        Get
            Connection = m_oConnection
        End Get
    End Property

    Public ReadOnly Property Config() As DbValConnectionConfig
        Get
            Config = m_oConfig
        End Get
    End Property

    'can be set to Nothing if no table selected yet!
    Public Property LookupTable() As DbValTable
        Get
            LookupTable = m_oLookupTable
        End Get
        Set(ByVal Value As DbValTable)
            m_oLookupTable = Value
        End Set
    End Property

    'key is table name, data is DbTable pointer
    Public ReadOnly Property Tables() As Dictionary(Of String, DbValTable)
        Get
            Tables = m_oTables
        End Get
    End Property

    Public Property AutoFill() As Boolean
        Get
            AutoFill = m_bAutoFill
        End Get
        Set(ByVal Value As Boolean)
            m_bAutoFill = Value
        End Set
    End Property

    Public Property Trigger() As modEnums.DorvolinDbValTrigger
        Get
            Trigger = m_eTrigger
        End Get
        Set(ByVal Value As modEnums.DorvolinDbValTrigger)
            m_eTrigger = Value
        End Set
    End Property

    Public Property NoMatchBehavior() As modEnums.DorvolinDbValNoMatch
        Get
            NoMatchBehavior = m_eNoMatchBehavior
        End Get
        Set(ByVal Value As modEnums.DorvolinDbValNoMatch)
            m_eNoMatchBehavior = Value
        End Set
    End Property

    Public Property MultipleMatchBehavior() As modEnums.DorvolinDbValMultipleMatch
        Get
            MultipleMatchBehavior = m_eMultipleMatchBehavior
        End Get
        Set(ByVal Value As modEnums.DorvolinDbValMultipleMatch)
            m_eMultipleMatchBehavior = Value
        End Set
    End Property

    Public Property NeverOverwrite() As Boolean
        Get
            NeverOverwrite = m_bNeverOverwrite
        End Get
        Set(ByVal Value As Boolean)
            m_bNeverOverwrite = Value
        End Set
    End Property

    Public Property ApplyToVerification() As Boolean
        Get
            ApplyToVerification = m_bApplyToVerification
        End Get
        Set(ByVal Value As Boolean)
            m_bApplyToVerification = Value
        End Set
    End Property

    Public Property FatalErrorToQC() As Boolean
        Get
            FatalErrorToQC = m_bFatalErrorToQC
        End Get
        Set(ByVal Value As Boolean)
            m_bFatalErrorToQC = Value
        End Set
    End Property

    Public Property Mode() As modEnums.DorvolinDbValMode
        Get
            Mode = m_eMode
        End Get
        Set(ByVal Value As modEnums.DorvolinDbValMode)
            m_eMode = Value
        End Set
    End Property

    Public Property WorkstationCacheResults As Integer
        Get
            WorkstationCacheResults = m_nWorkstationCacheResults
        End Get
        Set(ByVal Value As Integer)
            m_nWorkstationCacheResults = Value
        End Set
    End Property

    Public Property WorkstationCacheTimeout As Integer
        Get
            WorkstationCacheTimeout = m_nWorkstationCacheTimeout
        End Get
        Set(ByVal Value As Integer)
            m_nWorkstationCacheTimeout = Value
        End Set
    End Property

    Public Property WorkstationCacheEnabled As Boolean
        Get
            WorkstationCacheEnabled = m_bWorkstationCacheEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_bWorkstationCacheEnabled = Value
        End Set
    End Property

    Public Property WorkstationCacheUserDefinedTimeout As Boolean
        Get
            WorkstationCacheUserDefinedTimeout = m_bWorkstationCacheUserDefinedTimeout
        End Get
        Set(ByVal Value As Boolean)
            m_bWorkstationCacheUserDefinedTimeout = Value
        End Set
    End Property

    Public Property ServiceCacheResults As Integer
        Get
            ServiceCacheResults = m_nServiceCacheResults
        End Get
        Set(ByVal Value As Integer)
            m_nServiceCacheResults = Value
        End Set
    End Property

    Public Property ServiceCacheTimeout As Integer
        Get
            ServiceCacheTimeout = m_nServiceCacheTimeout
        End Get
        Set(ByVal Value As Integer)
            m_nServiceCacheTimeout = Value
        End Set
    End Property
    Public Property ServiceCacheEnabled As Boolean
        Get
            ServiceCacheEnabled = m_bServiceCacheEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_bServiceCacheEnabled = Value
        End Set
    End Property

    Public Property ServiceCacheUserDefinedTimeout As Boolean
        Get
            ServiceCacheUserDefinedTimeout = m_bServiceCacheUserDefinedTimeout
        End Get
        Set(ByVal Value As Boolean)
            m_bServiceCacheUserDefinedTimeout = Value
        End Set
    End Property

    'load from data object
    'if bCheckErrorOnly is True, we're just checking for fatal errors, in which case avoid
    '  doing stuff like loading the table
    Public Sub Load(ByVal oData As Galtarix.ValPMgr.IValPluginData, ByVal bIgnoreConnectionError As Boolean, Optional ByVal bCheckErrorOnly As Boolean = False)
        ' An empty storage string means nothing was saved yet. LoadDefaults resets the fields but
        ' leaves the config, connection and tables untouched, so no connection is opened on this
        ' path.
        If String.IsNullOrEmpty(oData.CustomStorageString) Then
            LoadDefaults()
            Return
        End If

        With New Galtarix.ASBU.Xml.DataElement(m_strXmlValidation)
            .SetXmlString(oData.CustomStorageString)

            ' Enum settings are stored as Long attributes and assigned straight back to the enum
            ' fields.
            m_strInputIndexField = .GetStringAttribute(m_strXmlInputIndexField)
            m_bAutoFill = .GetBooleanAttribute(m_strXmlAutoFill)
            m_eTrigger = .GetLongAttribute(m_strXmlTrigger)
            m_eNoMatchBehavior = .GetLongAttribute(m_strXmlNoMatch)
            m_eMultipleMatchBehavior = .GetLongAttribute(m_strXmlMultipleMatch)
            m_bNeverOverwrite = .GetBooleanAttribute(m_strXmlNeverOverwrite)
            m_bApplyToVerification = .GetBooleanAttribute(m_strXmlApplyToVerification)
            m_bFatalErrorToQC = .GetBooleanAttribute(m_strXmlFatalErrorToQC)

            ' The string form is checked first so that an absent or empty attribute gets the
            ' default rather than a parsed value; for example, no WorkstationCacheResults
            ' attribute gives 100.
            If Len(.GetStringAttribute(m_strXmlWorkstationCacheResults)) > 0 Then
                m_nWorkstationCacheResults = .GetLongAttribute(m_strXmlWorkstationCacheResults)
            Else
                m_nWorkstationCacheResults = 100
            End If

            If Len(.GetStringAttribute(m_strXmlWorkstationCacheTimeout)) > 0 Then
                m_nWorkstationCacheTimeout = .GetLongAttribute(m_strXmlWorkstationCacheTimeout)
            Else
                m_nWorkstationCacheTimeout = 60
            End If

            ' Unlike LoadDefaults, which sets the UserDefinedTimeout flags to True, these flags
            ' come straight from the attributes even when the attributes are absent.
            m_bWorkstationCacheEnabled = .GetBooleanAttribute(m_strXmlWorkstationCacheEnabled)
            m_bWorkstationCacheUserDefinedTimeout = .GetBooleanAttribute(m_strXmlWorkstationCacheUserDefinedTimeout)

            If Len(.GetStringAttribute(m_strXmlServiceCacheResults)) > 0 Then
                m_nServiceCacheResults = .GetLongAttribute(m_strXmlServiceCacheResults)
            Else
                m_nServiceCacheResults = 100
            End If

            If Len(.GetStringAttribute(m_strXmlServiceCacheTimeout)) > 0 Then
                m_nServiceCacheTimeout = .GetLongAttribute(m_strXmlServiceCacheTimeout)
            Else
                m_nServiceCacheTimeout = 60
            End If

            m_bServiceCacheEnabled = .GetBooleanAttribute(m_strXmlServiceCacheEnabled)
            m_bServiceCacheUserDefinedTimeout = .GetBooleanAttribute(m_strXmlServiceCacheUserDefinedTimeout)

            Dim oElement As Galtarix.ASBU.Xml.DataElement = .FindSingleChildElementByName(m_strXmlDatabase)

            ' LoadDatabase opens the connection and maps the lookup table, so Load ends either
            ' with a live connection or with an exception from that path.
            LoadDatabase(oElement, bCheckErrorOnly)
        End With
    End Sub

    ''' <summary>
    ''' Also clears m_strName, which Load never reads from storage.
    ''' </summary>
    Private Sub LoadDefaults()
        m_strName = String.Empty
        m_strInputIndexField = String.Empty
        m_bAutoFill = False
        m_eTrigger = modEnums.DorvolinDbValTrigger.DorvolinDbValFieldPostProcess
        m_eNoMatchBehavior = modEnums.DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue
        m_eMultipleMatchBehavior = modEnums.DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchChoose
        m_bNeverOverwrite = False
        m_bApplyToVerification = False
        m_bFatalErrorToQC = False
        m_nWorkstationCacheTimeout = 60
        m_nWorkstationCacheResults = 100
        m_nServiceCacheTimeout = 60
        m_nServiceCacheResults = 100
        m_bWorkstationCacheEnabled = False
        m_bWorkstationCacheUserDefinedTimeout = True
        m_bServiceCacheEnabled = False
        m_bServiceCacheUserDefinedTimeout = True
    End Sub

    ''' <summary>
    ''' Rebuilds the connection config from the stored Database element, reopens the connection with
    ''' it, and then maps the stored lookup table.
    ''' </summary>
    Private Sub LoadDatabase(ByRef oDatabaseElement As Galtarix.ASBU.Xml.DataElement, Optional ByVal bCheckErrorOnly As Boolean = False)

        Dim oUtil As New Galtarix.ACConfiguration.ACConfigUtil
        Dim eType As modEnums.DorvolinDbType
        Dim strConnection As String
        Dim strWorkgroup As String
        Dim strUserName As String
        Dim strPassword As String
        Dim strUserNameEnc As String
        Dim strPasswordEnc As String
        Dim bConnectRemotely As Boolean

        With oDatabaseElement
            eType = .GetLongAttribute(m_strXmlType)
            strConnection = .GetStringAttribute(m_strXmlConnection)
            strWorkgroup = .GetStringAttribute(m_strXmlWorkgroup)
            ' The encoded attributes are decoded first. When a decoded value is empty, the plain
            ' UserName or Password attribute is used instead, so either stored form loads.
            strUserNameEnc = oUtil.ACUtil(DECRYPT, INIT_STR, .GetStringAttribute(m_strXmlUserNameEnc))
            strPasswordEnc = oUtil.ACUtil(DECRYPT, INIT_STR, .GetStringAttribute(m_strXmlPasswordEnc))
            strUserName = strUserNameEnc
            strPassword = strPasswordEnc
            If Len(strUserName) < 1 Then strUserName = .GetStringAttribute(m_strXmlUserName)
            If Len(strPassword) < 1 Then strPassword = .GetStringAttribute(m_strXmlPassword)
            bConnectRemotely = .GetBooleanAttribute(m_strXmlConnectRemotely)
        End With

        ' Kept in a field because LoadLookupTable reads it after OpenConnection has filled
        ' m_oTables.
        m_oLookupTableElement = oDatabaseElement.FindSingleChildElementByName(m_strXmlTable)

        Dim oTable As DbValTable = Nothing

        'if just checking for errors, skip some stuff
        If bCheckErrorOnly Then
            ' In check-only mode, the config carries a table built from just the stored name, with
            ' the user name as owner. OpenConnection hands it to LoadTables in modes other than
            ' Runtime and Setup; otherwise SelectedTable is Nothing.
            oTable = New DbValTable
            oTable.Name = m_oLookupTableElement.GetStringAttribute(m_strXmlName)
            oTable.Owner = strUserName
        End If

        m_oConfig = New DbValConnectionConfig(eType, strConnection, strWorkgroup, strUserName, strPassword, oTable)
        m_oConfig.ConnectRemotely = bConnectRemotely
        ' Copied before OpenConnection so the connection created from this config sees it.
        m_oConfig.SetupDataName = Me.SetupDataName

        ' Must run before LoadLookupTable: it replaces m_oConnection and, outside Runtime mode,
        ' fills m_oTables, where LoadTable looks up the stored table.
        OpenConnection(m_oConfig)

        LoadLookupTable()
    End Sub

    ''' <summary>
    ''' Rebuilds m_oLookupTable from a stored Table element. In Runtime mode it creates bare table
    ''' and column objects from the stored names without querying anything. In other modes it takes
    ''' the table from m_oTables and the column objects from the connection.
    ''' </summary>
    Private Sub LoadTable(ByRef oTableElement As Galtarix.ASBU.Xml.DataElement)
        Dim strTable As String
        Dim strName As String
        Dim bDisplayOnly As Boolean
        Dim lstColumns As List(Of Galtarix.ASBU.Xml.DataElement)
        Dim col As DbValColumn
        Dim oColE As Galtarix.ASBU.Xml.DataElement
        Dim p As Galtarix.ASBU.Xml.DataElement
        Dim err As ColumnNotFoundException = Nothing

        Try
            strTable = oTableElement.GetStringAttribute(m_strXmlName)

            If m_eMode = modEnums.DorvolinDbValMode.DorvolinDbValModeRuntime Then
                'no lookup to do, just create table object
                m_oLookupTable = New DbValTable
                m_oLookupTable.Name = strTable
            Else
                ' A stored table that is no longer in the loaded table list aborts the load; the
                ' outer Catch then clears m_oLookupTable.
                If Not m_oTables.TryGetValue(strTable, m_oLookupTable) Then
                    Throw New TableNotInDatabaseException(Nothing, strTable)
                End If
            End If

            p = oTableElement.FindSingleChildElementByName(m_strXmlColumns)
            lstColumns = p.FindAllChildElementsByName(m_strXmlColumn)

            'load columns contained in each table
            For Each oColE In lstColumns
                With oColE
                    strName = .GetStringAttribute(m_strXmlName)

                    Try
                        'if in runtime mode, just create the column object
                        If m_eMode = modEnums.DorvolinDbValMode.DorvolinDbValModeRuntime Then
                            Dim c As New DbValColumn

                            c.Name = strName
                            ' A duplicate stored column name makes Add throw ArgumentException.
                            ' The inner Catch does not handle it, so the outer Catch clears the
                            ' lookup table and rethrows.
                            m_oLookupTable.Columns.Add(strName, c)
                            col = c
                        Else
                            If m_oLookupTable.Columns.Count = 0 Then
                                'need to load columns in this table if we haven't yet
                                m_oConnection.LoadColumns(m_oLookupTable)
                            End If

                            ' A column that has been dropped from the database makes this
                            ' dictionary indexer throw KeyNotFoundException.
                            col = m_oLookupTable.Columns(strName)
                        End If
                    Catch ex As KeyNotFoundException
                        ' Only the first missing column is recorded, and the remaining columns are
                        ' still mapped. For example, with stored columns A, B and C and column A
                        ' gone, B and C are configured and a ColumnNotFoundException naming A is
                        ' thrown after the loop.
                        If err Is Nothing Then
                            err = New ColumnNotFoundException(Nothing, strName, ex)
                        End If

                        'just skip columns that don't exist any more
                        Continue For
                    End Try

                    ' DisplayOnly is applied first because its setter clears any mapping. The
                    ' index field is read only for other columns, and an absent attribute gives an
                    ' empty string, which leaves the column unmapped.
                    bDisplayOnly = .GetBooleanAttribute(m_strXmlDisplayOnly, False)
                    col.DisplayOnly = bDisplayOnly

                    If Not bDisplayOnly Then
                        col.IndexField = .GetStringAttribute(m_strXmlIndexField, "")
                    End If

                    col.InternalName = .GetStringAttribute(m_strXmlInternalName, "")

                    Dim blnMatch As Boolean = .GetBooleanAttribute(m_strXmlMatch, False)

                    ' If several stored columns carry Match, the last one processed becomes the
                    ' table's match column.
                    If blnMatch Then
                        m_oLookupTable.MatchColumn = strName
                    End If
                End With
            Next
        Catch ex As Exception
            ' Any other failure leaves no half-built lookup table behind.
            m_oLookupTable = Nothing
            Throw
        End Try

        ' Thrown outside the Try so the partly mapped lookup table is kept while the caller still
        ' learns about the missing column.
        If err IsNot Nothing Then
            Throw err
        End If
    End Sub

    ''' <summary>
    ''' Skipped when the connection is not valid or no Table element has been loaded; in that case
    ''' m_oLookupTable is left as it was.
    ''' </summary>
    Public Sub LoadLookupTable()
        If m_oConnection.IsValid And m_oLookupTableElement IsNot Nothing Then
            LoadTable(m_oLookupTableElement)
        End If
    End Sub

    Public Function Store() As String

        Dim xData As New Galtarix.ASBU.Xml.DataElement(m_strXmlValidation)
        Dim oDatabaseElement As Galtarix.ASBU.Xml.DataElement
        Dim oDbLookup As Galtarix.DBLookup.DBLookupMgr = New Galtarix.DBLookup.DBLookupMgr

        With xData
            .SetStringAttribute(m_strXmlInputIndexField, m_strInputIndexField)
            .SetBooleanAttribute(m_strXmlAutoFill, m_bAutoFill)
            .SetLongAttribute(m_strXmlTrigger, m_eTrigger)
            .SetLongAttribute(m_strXmlNoMatch, m_eNoMatchBehavior)
            .SetLongAttribute(m_strXmlMultipleMatch, m_eMultipleMatchBehavior)
            .SetBooleanAttribute(m_strXmlApplyToVerification, m_bApplyToVerification)
            .SetBooleanAttribute(m_strXmlNeverOverwrite, m_bNeverOverwrite)
            .SetBooleanAttribute(m_strXmlFatalErrorToQC, m_bFatalErrorToQC)
            ' Written on every store, but Load does not read it back.
            .SetStringAttribute(m_strXmlVersion, m_strXmlVersionValue)
            .SetLongAttribute(m_strXmlWorkstationCacheResults, m_nWorkstationCacheResults)
            .SetLongAttribute(m_strXmlWorkstationCacheTimeout, m_nWorkstationCacheTimeout)
            .SetBooleanAttribute(m_strXmlWorkstationCacheEnabled, m_bWorkstationCacheEnabled)
            .SetBooleanAttribute(m_strXmlWorkstationCacheUserDefinedTimeout, m_bWorkstationCacheUserDefinedTimeout)
            .SetLongAttribute(m_strXmlServiceCacheResults, m_nServiceCacheResults)
            .SetLongAttribute(m_strXmlServiceCacheTimeout, m_nServiceCacheTimeout)
            .SetBooleanAttribute(m_strXmlServiceCacheEnabled, m_bServiceCacheEnabled)
            .SetBooleanAttribute(m_strXmlServiceCacheUserDefinedTimeout, m_bServiceCacheUserDefinedTimeout)


            ' Written as 0 first so the string passed to GenerateChecksum already contains this
            ' attribute with a fixed value; the computed checksum then overwrites it.
            .SetLongAttribute(m_strXmlDbChecksum, 0)

            oDatabaseElement = .CreateChildElement(m_strXmlDatabase)
            StoreDatabase(oDatabaseElement)

            .SetLongAttribute(m_strXmlDbChecksum, oDbLookup.GenerateChecksum(xData.GetXmlString(False), m_strXmlDbChecksum))

            Store = .GetXmlString(False)
        End With
    End Function

    ''' <summary>
    ''' Sets the text of the RuntimeParameter child in an already stored XML string, creating the
    ''' child if it is absent. Returns the string with a freshly computed DbChecksum attribute.
    ''' </summary>
    Public Function UpdateRuntimeParam(ByVal strXml As String, ByVal strParam As String) As String
        Dim xData As New Galtarix.ASBU.Xml.DataElement
        Dim xNode As Galtarix.ASBU.Xml.DataElement
        Dim oDbLookup As Galtarix.DBLookup.DBLookupMgr = New Galtarix.DBLookup.DBLookupMgr

        xData.SetXmlString(strXml)

        xNode = xData.FindChildElementByName(m_strXmlRuntimeParameter)
        If xNode Is Nothing OrElse xNode.IsNull() Then
            xNode = xData.CreateChildElement(m_strXmlRuntimeParameter)
        End If

        xNode.ElementText = strParam

        xData.SetLongAttribute(m_strXmlDbChecksum, oDbLookup.GenerateChecksum(xData.GetXmlString(), m_strXmlDbChecksum))

        Return xData.GetXmlString()
    End Function

    ''' <summary>
    ''' Credentials are written only to the encoded attributes; the plain UserName and Password
    ''' attributes that LoadDatabase falls back to are never written here.
    ''' </summary>
    Private Sub StoreDatabase(ByRef oDatabaseElement As Galtarix.ASBU.Xml.DataElement)
        Dim pAcSecUtil As New Galtarix.ACConfiguration.ACConfigUtil
        With oDatabaseElement
            .SetLongAttribute(m_strXmlType, m_oConfig.DatabaseType)
            .SetStringAttribute(m_strXmlConnection, m_oConfig.Name)
            .SetStringAttribute(m_strXmlWorkgroup, m_oConfig.WorkgroupFilename)
            .SetStringAttribute(m_strXmlUserNameEnc, pAcSecUtil.ACUtil(ENCRYPT, INIT_STR, m_oConfig.UserName))
            .SetStringAttribute(m_strXmlPasswordEnc, pAcSecUtil.ACUtil(ENCRYPT, INIT_STR, m_oConfig.Password))
            .SetBooleanAttribute(m_strXmlConnectRemotely, m_oConfig.ConnectRemotely)
            ' Always written as a double quote character; LoadDatabase does not read it.
            .SetStringAttribute(m_strXmlIdentifierQuoteChar, """")

            Dim oTableElement As Galtarix.ASBU.Xml.DataElement
            oTableElement = .CreateChildElement(m_strXmlTable)
            StoreTable(oTableElement)
        End With
    End Sub

    Private Sub StoreTable(ByRef oTableElement As Galtarix.ASBU.Xml.DataElement)
        Dim blnMatch As Boolean
        Dim p As Galtarix.ASBU.Xml.DataElement
        Dim x As Galtarix.ASBU.Xml.DataElement

        ' With no lookup table selected, the Table element is left empty, and a later LoadTable
        ' finds no Columns child in it.
        If Not m_oLookupTable Is Nothing Then
            oTableElement.SetStringAttribute(m_strXmlName, m_oLookupTable.Name)
            oTableElement.SetStringAttribute(m_strXmlTableOwner, m_oLookupTable.Owner)

            If Not String.IsNullOrEmpty(m_oLookupTable.AdditionalData) Then
                oTableElement.SetStringAttribute(m_strXmlTableAdditionalData, m_oLookupTable.AdditionalData)
            End If

            'store columns contained in each table
            p = oTableElement.CreateChildElement(m_strXmlColumns)

            For Each c As DbValColumn In m_oLookupTable.Columns.Values
                With c
                    'whether or not to write this column metadata
                    blnMatch = (.Name = m_oLookupTable.MatchColumn)

                    ' Only match, mapped or display-only columns are written. For example, if A is
                    ' mapped to an index field, B is plain and C is the match column, then A and C
                    ' are stored and a later load leaves B unconfigured.
                    If blnMatch Or .IsMapped Or .DisplayOnly Then
                        x = p.CreateChildElement(m_strXmlColumn)
                        x.SetStringAttribute(m_strXmlName, .Name)

                        If Not String.IsNullOrEmpty(.InternalName) Then
                            x.SetStringAttribute(m_strXmlInternalName, .InternalName)
                        End If

                        If .IsMapped Then
                            x.SetStringAttribute(m_strXmlIndexField, .IndexField)
                        End If

                        If .DisplayOnly Then
                            x.SetBooleanAttribute(m_strXmlDisplayOnly, True)
                        End If

                        If blnMatch Then
                            x.SetBooleanAttribute(m_strXmlMatch, True)

                            ' The numeric and date flags are written only for the match column.
                            If .IsNumeric Then
                                x.SetBooleanAttribute(m_strXmlIsNumeric, True)
                            End If

                            If .IsDate Then
                                x.SetBooleanAttribute(m_strXmlIsDate, True)
                            End If
                        End If
                    End If
                End With
            Next
        End If
    End Sub


    ''' <summary>
    ''' Disposes the current connection, adopts the given config and gets a connection from the
    ''' factory, which may return its cached instance. Runtime mode loads no tables, and Setup mode
    ''' lists every table behind a wait window. Any other mode passes config.SelectedTable to
    ''' LoadTables.
    ''' </summary>
    Public Sub OpenConnection(config As DbValConnectionConfig)
        m_oConnection.Dispose()
        m_oConfig = config
        m_oConnection = DbValConnectionFactory.Create(m_oConfig)

        If m_eMode = modEnums.DorvolinDbValMode.DorvolinDbValModeRuntime Then
            ' nothing to load at run time.
        ElseIf m_eMode = modEnums.DorvolinDbValMode.DorvolinDbValModeSetup Then
            ' The wait window is shown over the active window, and Using closes it even if
            ' LoadTables throws.
            Using oWait As New Wait
                oWait.Show(UnsafeNativeMethods.GetActiveWindow())
                m_oConnection.LoadTables(m_oTables, Nothing)
            End Using
        ElseIf m_eMode <> modEnums.DorvolinDbValMode.DorvolinDbValModeRuntime Then
            m_oConnection.LoadTables(m_oTables, config.SelectedTable)
        End If
    End Sub

    ''' <summary>
    ''' Disposes only the connection; the config, tables and lookup table stay referenced.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_oConnection.Dispose()
    End Sub
End Class
