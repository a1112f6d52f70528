''' <summary>
''' Carries the connection settings for a lookup database: database type, connection name, workgroup
''' file, credentials, a remote-connection flag and an optional preselected table. The parameterless
''' constructor leaves the type as Access and the user name as "Admin", with the other fields unset.
''' The full constructor replaces all of these with the values given, including the user name. The
''' connection factory reads DatabaseType to choose between a SharePoint connection and a database
''' connection. OpenConnection passes SelectedTable to LoadTables in modes other than Runtime and
''' Setup. SetupDataName is copied from the owning validation when its stored database element is
''' loaded.
''' </summary>
Friend Class DbValConnectionConfig
    Protected m_eType As modEnums.DorvolinDbType = modEnums.DorvolinDbType.DorvolinDbTypeAccess
    Private m_strName As String
    Private m_strWorkgroup As String
    Private m_strUserName As String = "Admin"
    Private m_strPassword As String
    Private m_bConnectRemotely As Boolean
    Private m_oSelectedTable As DbValTable


    Public Sub New(eType As modEnums.DorvolinDbType, strName As String, strWorkgroup As String, strUserName As String, strPassword As String, Optional oSelectedTable As DbValTable = Nothing)
        MyBase.New()
        m_eType = eType
        m_strName = strName
        m_strWorkgroup = strWorkgroup
        m_strUserName = strUserName
        m_strPassword = strPassword
        m_oSelectedTable = oSelectedTable
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property DatabaseType() As modEnums.DorvolinDbType
        Get
            DatabaseType = m_eType
        End Get
        Set(ByVal Value As modEnums.DorvolinDbType)
            m_eType = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = m_strName
        End Get
        Set(ByVal Value As String)
            m_strName = Value
        End Set
    End Property

    Public Property WorkgroupFilename() As String
        Get
            WorkgroupFilename = m_strWorkgroup
        End Get
        Set(ByVal Value As String)
            m_strWorkgroup = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = m_strUserName
        End Get
        Set(ByVal Value As String)
            m_strUserName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Password = m_strPassword
        End Get
        Set(ByVal Value As String)
            m_strPassword = Value
        End Set
    End Property

    Public Property ConnectRemotely() As Boolean
        Get
            ConnectRemotely = m_bConnectRemotely
        End Get
        Set(ByVal Value As Boolean)
            m_bConnectRemotely = Value
        End Set
    End Property

    Public Property SelectedTable() As DbValTable
        Get
            SelectedTable = m_oSelectedTable
        End Get
        Set(ByVal Value As DbValTable)
            m_oSelectedTable = Value
        End Set
    End Property

    Friend Property SetupDataName As String
End Class
