' Opens help files beside this assembly, Admin.chm for administration and Index.chm for runtime,
' at the given context id.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices

Module Help
   Public Sub ShowAdmin(ByVal contextId As Integer)
      Show("Admin", contextId)
   End Sub

   Public Sub ShowRuntime(ByVal contextId As Integer)
      Show("Index", contextId)
   End Sub

   Private Sub Show(ByVal moduleName As String, ByVal contextId As Integer)
      Dim helper As Galtarix.KHelpFinder.KChmHlp = New Galtarix.KHelpFinder.KChmHlp()
      helper.ShowHelp(Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), moduleName & ".chm"), contextId)
      ' If the helper is a COM object, it is released at once, so no reference outlives the call.
      If Marshal.IsComObject(helper) Then Marshal.FinalReleaseComObject(helper)
   End Sub
End Module
