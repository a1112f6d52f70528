''' <summary>
''' A column of the stored settings is not in the table. Without a message, the resource text is used.
''' </summary>
Friend Class ColumnNotFoundException
   Inherits Exception

   Public Sub New(ByVal message As String, ByVal columnName As String, ByVal innerException As Exception)
      MyBase.New(String.Format(If(String.IsNullOrEmpty(message), My.Resources.strColumnNotFound, message), columnName), innerException)
   End Sub
End Class

''' <summary>
''' The table of the stored settings is not in the database. Without a message, the resource text is used.
''' </summary>
Friend Class TableNotInDatabaseException
   Inherits Exception

   Public Sub New(ByVal message As String, ByVal tableName As String)
      MyBase.New(String.Format(If(String.IsNullOrEmpty(message), My.Resources.strTableNotInDatabase, message), tableName))
   End Sub
End Class
