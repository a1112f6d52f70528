''' <summary>
''' Raised by HandleNoMatch for an unrecognised no-match setting; each constructor ends in the
''' two-argument one, which sets a fixed HResult.
''' </summary>
Friend Class InvalidNoMatchBehaviorException
   Inherits Exception

   Public Sub New()
      Me.New(Nothing, Nothing)
   End Sub

   Public Sub New(ByVal message As String)
      Me.New(message, Nothing)
   End Sub

   Public Sub New(ByVal message As String, ByVal innerException As Exception)
      MyBase.New(message, innerException)
      HResult = -2147212498
   End Sub
End Class
