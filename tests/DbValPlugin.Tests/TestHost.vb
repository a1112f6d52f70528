<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The installation the test classes share, set up before the first test and removed after the last: its folders
''' are a temporary folder whose ACConfig.xml restricts table lists to the public schema, keeps mappings across
''' credential changes and names an ACI service.
''' </summary>
<Xunit.CollectionDefinition("Validation host")>
Public Class Installation
   Implements Xunit.ICollectionFixture(Of Installation), IDisposable

   Public Sub New()
      Directory.CreateDirectory(Folder)
      Environment.SetEnvironmentVariable("GALTARIX_SERVER_PATH", Folder)
      Environment.SetEnvironmentVariable("GALTARIX_LOCAL_PATH", Folder)
      File.WriteAllText(Path.Combine(Folder, "ACConfig.xml"), "<ACConfig><DBValidation ClearMappingOnCredentialsChanged=""0""/><DBValRestrictions Enable=""1"" Schema=""public""/>" &
                        "<Services><ACIS><Service Key=""ACIS\ACI Service""/></ACIS></Services></ACConfig>")
      MonoFixes.OdbcSchema.Apply()
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      Directory.Delete(Folder, True)
   End Sub
End Class

''' <summary>
''' The validation host's part for the tests, as examples/DbValHost does it, against the lookup database that
''' .ci/run creates (ODBC data source lookupdb, user dbval).
''' </summary>
Friend Module TestHost
   Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "DbValPlugin.Tests." & Process.GetCurrentProcess().Id)

   ''' <summary>
   ''' A stored ODBC validation of table customers as the plug-in writes it (with a plain login, which it also
   ''' reads), matching on one column and mapping id, name, city and balance to CustomerId, Name, City and Balance.
   ''' </summary>
   Public Function Storage(ByVal strInput As String, ByVal strMatch As String, Optional ByVal strAttributes As String = "", Optional ByVal strDatabase As String = "") As String
      Dim strColumns As String = String.Concat({"id CustomerId", "name Name", "city City", "balance Balance"}.Select(
         Function(s) String.Format("<Column Name=""{0}"" IndexField=""{1}""{2}/>", s.Split(" "c)(0), s.Split(" "c)(1), If(s.StartsWith(strMatch & " "), " Match=""1""", ""))))
      Return Stamp(String.Format("<Validation InputIndexField=""{0}"" AutoFill=""1"" Trigger=""3"" {1} DbChecksum=""0""><Database Type=""2"" Connection=""lookupdb"" UserName=""dbval"" Password=""dbval"" {2}>" &
                                 "<Table Name=""customers"" Owner=""public""><Columns>{3}</Columns></Table></Database></Validation>", strInput, strAttributes, strDatabase, strColumns))
   End Function

   Public Function Stamp(ByVal strXml As String) As String
      Return strXml.Replace("DbChecksum=""0""", "DbChecksum=""" & New DBLookupMgr().GenerateChecksum(strXml, "DbChecksum") & """")
   End Function

   ''' <summary>
   ''' One document with the given field values through the validation's runtime events (field post-process);
   ''' a window that the test does not answer is closed after a while.
   ''' </summary>
   Public Function RunDocument(ByVal strStorage As String, ByRef oDocument As ValPluginRuntimeData, ParamArray arrFields() As String) As DorvolinValPluginRuntimeResult
      oDocument = New ValPluginRuntimeData(DbValHost.Program.IndexFields) With {.Name = "Customer lookup", .CustomStorageString = strStorage}
      oDocument.IndexFieldName = XElement.Parse(strStorage).Attribute("InputIndexField").Value
      For Each strField As String In arrFields
         oDocument.IndexFields(strField.Split("="c)(0)).Value = strField.Split("="c)(1)
      Next
      Using New Answerer()
         Return DbValHost.Program.RunDocument(41, oDocument)
      End Using
   End Function

   Public Function Find(Of T As Control)(ByVal oForm As Form, ByVal strName As String) As T
      Return CType(oForm.Controls.Find(strName, True)(0), T)
   End Function

   ''' <summary>
   ''' The text of a message box (Mono draws it; it is no control).
   ''' </summary>
   Public Function MessageText(ByVal oForm As Form) As String
      Return CStr(oForm.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(oForm))
   End Function

   Public Function IsMessageBox(ByVal oForm As Form) As Boolean
      Return oForm.GetType().Name = "MessageBoxForm"
   End Function

   ''' <summary>
   ''' Clicks the button of a message box or dialog named after that result (Mono's message box buttons don't
   ''' all carry their result).
   ''' </summary>
   Public Sub Answer(ByVal oForm As Form, ByVal eResult As DialogResult)
      AllControls(oForm).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = eResult.ToString()).PerformClick()
   End Sub

   Public Function AllControls(ByVal oParent As Control) As IEnumerable(Of Control)
      Return oParent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
   End Function
End Module

''' <summary>
''' Answers the windows that a call of the plug-in opens, in order: while the call runs, each step waits for the
''' newest visible window to be one it handles, then acts on it (a step may open further windows, which later
''' steps answer). The texts of the message boxes met are kept. After half a minute,
''' windows are closed unanswered.
''' </summary>
Friend Class Answerer
   Implements IDisposable

   Private ReadOnly m_oSteps As New List(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
   Private WithEvents m_oTimer As New Timer With {.Interval = 100}
   Private ReadOnly m_dtmGiveUp As Date = Date.Now.AddSeconds(30)
   Public ReadOnly Messages As New List(Of String)

   Public Sub New()
      m_oTimer.Start()
   End Sub

   Public Function [On](ByVal fnHandles As Func(Of Form, Boolean), ByVal oAction As Action(Of Form)) As Answerer
      m_oSteps.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(fnHandles, oAction))
      Return Me
   End Function

   ''' <summary>
   ''' A message box, which is answered with that result.
   ''' </summary>
   Public Function OnMessage(ByVal eResult As DialogResult) As Answerer
      Return [On](AddressOf IsMessageBox, Sub(f) Answer(f, eResult))
   End Function

   Public ReadOnly Property Done() As Boolean
      Get
         Return m_oSteps.Count = 0
      End Get
   End Property

   Private Sub m_oTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_oTimer.Tick
      Dim oForm As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible)
      If oForm IsNot Nothing AndAlso Date.Now > m_dtmGiveUp Then
         ' A window that no step answers: close it, so that the test fails instead of waiting.
         oForm.Close()
         Return
      End If
      If oForm Is Nothing OrElse m_oSteps.Count = 0 OrElse Not m_oSteps(0).Key(oForm) Then Return
      Dim oAction As Action(Of Form) = m_oSteps(0).Value
      m_oSteps.RemoveAt(0)
      If IsMessageBox(oForm) Then Messages.Add(MessageText(oForm))
      ' Run from the form's message loop: Mono's timer does not tick again until its handler returns, and the
      ' action may open a window that a later step answers.
      oForm.BeginInvoke(oAction, oForm)
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      m_oTimer.Dispose()
   End Sub
End Class
