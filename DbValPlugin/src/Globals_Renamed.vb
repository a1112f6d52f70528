' Holds plugin constants, the lookup manager shared by all runtime instances, and IsInteger, which
' accepts only an optional minus and digits, such as -42.
Imports System.Text.RegularExpressions

Module Globals_Renamed
   Public Const g_strAdminUserName As String = "Admin"
   Public Const g_strHelpFile As String = "DbvPlug.chm"
   Public Const g_strProject As String = "DbValPlugin"

   Public g_oLookup As Galtarix.DBLookup.DBLookupMgr

   Public Function IsInteger(ByVal strValue As String) As Boolean
      Return Regex.IsMatch(strValue, "^[-]?\d+$")
   End Function
End Module
