''' <summary>
''' Defines three ODBC exception types. The connection exception passes its message through
''' unchanged. The environment exception uses a resource text only when the message is Nothing. The
''' failed exception uses its resource when built with no arguments, or through its two-argument
''' form with a null or empty message.
''' </summary>
Friend Class OdbcConnectionException
   Inherits Exception

   Public Sub New()
      Me.New(Nothing, Nothing)
   End Sub

   Public Sub New(ByVal message As String)
      Me.New(message, Nothing)
   End Sub

   Public Sub New(ByVal message As String, ByVal innerException As Exception)
      MyBase.New(message, innerException)
   End Sub
End Class

Friend Class OdbcEnvironmentException
   Inherits Exception

   Public Sub New()
      Me.New(Nothing, Nothing)
   End Sub

   Public Sub New(ByVal message As String)
      Me.New(message, Nothing)
   End Sub

   Public Sub New(ByVal message As String, ByVal innerException As Exception)
      ' IIf evaluates both branches, so the resource string is read even when a message is given.
      MyBase.New(CStr(IIf(message Is Nothing, My.Resources.strOdbcEnvironmentError, message)), innerException)
   End Sub
End Class

Friend Class OdbcFailedException
   Inherits Exception

   Public Sub New()
      MyBase.New(My.Resources.strOdbcFailed)
   End Sub

   Public Sub New(ByVal message As String)
      ' This overload passes Nothing or an empty message through as it is, with no resource
      ' fallback.
      MyBase.New(message)
   End Sub

   Public Sub New(ByVal message As String, ByVal innerException As Exception)
      MyBase.New(CStr(IIf(String.IsNullOrEmpty(message), My.Resources.strOdbcFailed, message)), innerException)
   End Sub
End Class
