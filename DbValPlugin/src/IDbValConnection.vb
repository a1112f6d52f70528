''' <summary>
''' A connection to the data source of a validation: lists its tables and their columns, and lets the user
''' browse for one.
''' </summary>
Friend Interface IDbValConnection
    Inherits IDisposable

    ReadOnly Property IsValid() As Boolean

    ''' <summary>
    ''' True when this connection serves config too, so the factory hands it out again.
    ''' </summary>
    Function ShouldUseAsSame(ByVal config As DbValConnectionConfig) As Boolean

    Function Browse(ByVal owner As IWin32Window, ByRef strConnection As String, ByRef strUserName As String, ByRef strPassword As String, ByRef strSelectedTable As String) As DialogResult

    ''' <summary>
    ''' Fills the collection with the data source's tables, or with only the selected table and its columns.
    ''' </summary>
    Sub LoadTables(ByRef oTableCollection As Dictionary(Of String, DbValTable), Optional ByVal oSelectedTable As DbValTable = Nothing)

    Sub LoadColumns(ByRef oTable As DbValTable)
End Interface
