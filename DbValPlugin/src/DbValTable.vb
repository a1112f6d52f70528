''' <summary>
''' Describes one lookup table: its name, owner, an extra data string, the name of its match column,
''' and its columns keyed by column name. The Columns dictionary is handed out directly, so the
''' connection's LoadColumns and the runtime loader add entries to it in place. The store step
''' writes the Data attribute only when AdditionalData is non-empty.
''' </summary>
Friend Class DbValTable : Implements IDbVal

    Private m_strName As String
    Private m_strOwner As String
    Private m_strMatchColumn As String
    Private m_oColumns As New Dictionary(Of String, DbValColumn)
    Private m_strData As String

    Public Property Name() As String
        Get
            Name = m_strName
        End Get
        Set(ByVal Value As String)
            m_strName = Value
        End Set
    End Property

    Public Property MatchColumn() As String
        Get
            MatchColumn = m_strMatchColumn
        End Get
        Set(ByVal Value As String)
            m_strMatchColumn = Value
        End Set
    End Property

    Public ReadOnly Property Columns() As Dictionary(Of String, DbValColumn)
        Get
            Columns = m_oColumns
        End Get
    End Property

    Public Property Owner() As String
        Get
            Owner = m_strOwner
        End Get
        Set(ByVal Value As String)
            m_strOwner = Value
        End Set
    End Property

    Public Property AdditionalData() As String
        Get
            AdditionalData = m_strData
        End Get
        Set(ByVal Value As String)
            m_strData = Value
        End Set
    End Property

End Class
