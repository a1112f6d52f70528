''' <summary>
''' A column of the stored settings is not in the table. Without a message, the resource text is used.
''' </summary>
Friend Class ColumnNotFoundException
   Inherits Exception

   Private m_columnName As String

   Public Sub New(ByVal message As String, ByVal columnName As String, ByVal innerException As Exception)
      MyBase.New(String.Format(If(String.IsNullOrEmpty(message), My.Resources.strColumnNotFound, message), columnName), innerException)
      m_columnName = columnName
   End Sub

   Public ReadOnly Property ColumnName() As String
      Get
         Return m_columnName
      End Get
   End Property
End Class

''' <summary>
''' The table of the stored settings is not in the database. Without a message, the resource text is used.
''' </summary>
Friend Class TableNotInDatabaseException
   Inherits Exception

   Private m_tableName As String

   Public Sub New(ByVal message As String, ByVal tableName As String)
      MyBase.New(String.Format(If(String.IsNullOrEmpty(message), My.Resources.strTableNotInDatabase, message), tableName))
      m_tableName = tableName
   End Sub

   Public ReadOnly Property TableName() As String
      Get
         Return m_tableName
      End Get
   End Property
End Class
