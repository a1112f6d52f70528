''' <summary>
''' Exception for an index field name the runtime data can't resolve. Every constructor chains to
''' the three-argument one, which builds the message, sets a fixed HResult and records the field
''' name.
''' </summary>
Friend Class IndexFieldNotFoundException
   Inherits Exception

   Private m_indexField As String

   Public Sub New()
      Me.New(Nothing, Nothing, Nothing)
   End Sub

   Public Sub New(ByVal message As String, ByVal indexField As String)
      Me.New(message, indexField, Nothing)
   End Sub

   Public Sub New(ByVal message As String)
      Me.New(message, Nothing, Nothing)
   End Sub

   Public Sub New(ByVal message As String, ByVal innerException As Exception)
      Me.New(message, Nothing, innerException)
   End Sub

   Public Sub New(ByVal message As String, ByVal indexField As String, ByVal innerException As Exception)
      MyBase.New(FormatMessage(message, indexField), innerException)
      HResult = -2147212495
      m_indexField = indexField
   End Sub

   Private Shared Function FormatMessage(ByVal message As String, ByVal indexField As String) As String
      ' A missing message falls back to the resource text, and a field name is inserted with
      ' String.Format, so a supplied message must be a valid format string. FillIndexFields passes
      ' Nothing and the name, so the resource template receives it.
      If String.IsNullOrEmpty(message) Then message = My.Resources.strIndexFieldNotFound
      If String.IsNullOrEmpty(indexField) Then
         Return message
      Else
         Return String.Format(message, indexField)
      End If
   End Function

   Public ReadOnly Property IndexField() As String
      Get
         Return m_indexField
      End Get
   End Property
End Class
