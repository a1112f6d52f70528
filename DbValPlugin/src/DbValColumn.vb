''' <summary>
''' Holds one lookup column's settings: its name, an optional internal name, the index field it is
''' mapped to, and display-only, numeric and date flags. A column counts as mapped only when its
''' index field is non-empty and it is not display-only. Setting DisplayOnly to True also clears the
''' index field through RemoveMapping, and IsMapped stays False while DisplayOnly is True even if an
''' index field is set later. The validation loader fills these from stored column elements, and the
''' store step writes a column back only when it is mapped, display-only or the table's match
''' column.
''' </summary>
Friend Class DbValColumn : Implements IDbVal

    Private m_strName As String
    Private m_strIndexField As String
    Private m_bDisplayOnly As Boolean
    Private m_bIsNumeric As Boolean
    Private m_bIsDate As Boolean
    Private m_strInternalName As String

    Public Property Name() As String
        Get
            Name = m_strName
        End Get
        Set(ByVal Value As String)
            m_strName = Value
        End Set
    End Property

    Public Property InternalName() As String
        Get
            InternalName = m_strInternalName
        End Get
        Set(ByVal Value As String)
            m_strInternalName = Value
        End Set
    End Property

    Public Property DisplayOnly() As Boolean
        Get
            DisplayOnly = m_bDisplayOnly
        End Get
        Set(ByVal Value As Boolean)
            m_bDisplayOnly = Value
            If Value Then RemoveMapping()
        End Set
    End Property

    Public Property IndexField() As String
        Get
            IndexField = m_strIndexField
        End Get
        Set(ByVal Value As String)
            m_strIndexField = Value
        End Set
    End Property

    Public ReadOnly Property IsMapped() As Boolean
        Get
            IsMapped = Not String.IsNullOrEmpty(m_strIndexField) And Not m_bDisplayOnly
        End Get
    End Property

    Public Property IsNumeric() As Boolean
        Get
            IsNumeric = m_bIsNumeric
        End Get
        Set(ByVal Value As Boolean)
            m_bIsNumeric = Value
        End Set
    End Property

    Public Property IsDate() As Boolean
        Get
            IsDate = m_bIsDate
        End Get
        Set(ByVal Value As Boolean)
            m_bIsDate = Value
        End Set
    End Property

    Public Sub RemoveMapping()
        m_strIndexField = Nothing
    End Sub

End Class
