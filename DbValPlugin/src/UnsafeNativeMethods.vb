Friend NotInheritable Class UnsafeNativeMethods
   ''' <summary>
   ''' The application's active window, or Nothing.
   ''' </summary>
   Public Shared Function GetActiveWindow() As IWin32Window
      Return Form.ActiveForm
   End Function
End Class
