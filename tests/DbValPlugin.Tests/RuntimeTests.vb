''' <summary>
''' The plug-in's runtime events for one document, as the validation host sends them, against the lookup table.
''' </summary>
<Xunit.Collection("Validation host")>
Public Class RuntimeTests
   Private Const NonCustom As DorvolinValPluginRuntimeResult = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom
   Private Const Reject As DorvolinValPluginRuntimeResult = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultReject
   ''' <summary>
   ''' The document of the latest run; RunDocument fills it through its ByRef argument, and Field
   ''' reads from it.
   ''' </summary>
   Private m_oDocument As ValPluginRuntimeData

   ''' <summary>
   ''' Runs the document while the answerer deals with the windows the plug-in opens.
   ''' </summary>
   Private Function Run(ByVal oAnswerer As Answerer, ByVal strStorage As String, ParamArray arrFields() As String) As DorvolinValPluginRuntimeResult
      Using oAnswerer
         ' Assigning to the function name sets the result but goes on, so Done is still checked
         ' before the answerer is disposed.
         Run = RunDocument(strStorage, m_oDocument, arrFields)
         Assert.True(oAnswerer.Done)
      End Using
   End Function

   Private Function Field(ByVal strName As String) As String
      Return m_oDocument.IndexFields(strName).Value
   End Function

   <Fact>
   Public Sub NoMatchRejectsWithTheMessageOrContinues()
      ' NoMatch 0 rejects an id the table lacks and sets the document's error message.
      Assert.Equal(Reject, RunDocument(Storage("CustomerId", "id", "NoMatch=""0"""), m_oDocument, "CustomerId=4711", "City=Old"))
      Assert.Equal("No record matches this id.", m_oDocument.ErrorMessage)
      ' NoMatch 1 lets the same document through, and its other fields keep their values.
      Assert.Equal(NonCustom, RunDocument(Storage("CustomerId", "id", "NoMatch=""1"""), m_oDocument, "CustomerId=4711", "City=Old"))
      Assert.Equal("Old", Field("City"))
      ' An empty input value is rejected too.
      Assert.Equal(Reject, RunDocument(Storage("CustomerId", "id", "NoMatch=""0"""), m_oDocument, "CustomerId="))
   End Sub

   <Fact>
   Public Sub MultipleMatchesRejectOrLetTheUserChoose()
      ' The name matches more than one record, so MultipleMatch 0 rejects.
      Assert.Equal(Reject, RunDocument(Storage("Name", "name", "MultipleMatch=""0"""), m_oDocument, "Name=Miller"))
      Assert.Equal("More than one record matches this name.", m_oDocument.ErrorMessage)

      Dim fnChooser As Func(Of Form, Boolean) = Function(f) f.Name = "DbvMulti"
      Assert.Equal(NonCustom, Run(New Answerer().On(fnChooser,
         Sub(f)
            Dim oGrid As DataGridView = Find(Of DataGridView)(f, "matchDataGridView")
            ' The row is picked by its city, not its position, so the chooser's row order doesn't
            ' matter; the chosen record then fills both the id and the city.
            oGrid.CurrentCell = oGrid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells("city").Value) = "Munich").Cells(0)
            Answer(f, DialogResult.OK)
         End Sub), Storage("Name", "name", "MultipleMatch=""2"""), "Name=Miller"))
      Assert.Equal({"1003", "Munich"}, {Field("CustomerId"), Field("City")})

      ' Cancelling the chooser rejects the document with a message of its own.
      Assert.Equal(Reject, Run(New Answerer().On(fnChooser, Sub(f) Answer(f, DialogResult.Cancel)), Storage("Name", "name", "MultipleMatch=""2"""), "Name=Miller"))
      Assert.Equal("No record was chosen.", m_oDocument.ErrorMessage)
   End Sub

   <Fact>
   Public Sub ErrorDialogRetriesTheLookupThenTheValidationRejectsOrWarns()
      ' Renaming the table in the stored text alters the settings, so the lookup fails its
      ' checksum and the error dialog opens.
      Dim strAltered As String = Storage("CustomerId", "id").Replace("customers", "clients")
      Dim fnError As Func(Of Form, Boolean) = Function(f) f.Name = "DbvError"
      Dim strDetails As String = Nothing
      ' Two handlers for the same dialog: the first answers Retry, which repeats the lookup and
      ' brings the dialog back, and the second answers OK.
      Dim oAnswerer As Answerer = New Answerer().On(fnError,
         Sub(f)
            strDetails = Find(Of TextBox)(f, "txtDetails").Text
            Answer(f, DialogResult.Retry)
         End Sub).On(fnError, Sub(f) Answer(f, DialogResult.OK))
      ' After OK on the repeated error, the exception leaves the run, and the dialog's details
      ' showed the checksum text.
      Assert.Throws(Of DBLookupException)(Sub() Run(oAnswerer, strAltered, "CustomerId=1001"))
      Assert.Equal("The database validation settings have been altered (checksum error).", strDetails)

      oAnswerer = New Answerer().On(fnError, Sub(f) Answer(f, DialogResult.OK)).OnMessage(DialogResult.OK)
      ' With NoMatch 1, OK on the error dialog lets the document through, and a message box warns
      ' that it goes on without validation.
      Assert.Equal(NonCustom, Run(oAnswerer, Storage("CustomerId", "id", "NoMatch=""1""").Replace("customers", "clients"), "CustomerId=1001"))
      Assert.Equal({"The database lookup failed. The document continues without validation."}, oAnswerer.Messages)
   End Sub

   <Fact>
   Public Sub AValueOfTheWrongTypeRejectsWithoutWarningUnlessItGoesToQualityControl()
      Dim fnError As Func(Of Form, Boolean) = Function(f) f.Name = "DbvError"
      Dim oAnswerer As Answerer = New Answerer().On(fnError, Sub(f) Answer(f, DialogResult.OK))
      ' A non-numeric value for the numeric match column rejects after the error dialog, with no
      ' message box.
      Assert.Equal(Reject, Run(oAnswerer, Storage("CustomerId", "id"), "CustomerId=abc"))
      Assert.Empty(oAnswerer.Messages)
      ' With FatalErrorToQC 1, the FormatException is not caught and leaves the run.
      Assert.Throws(Of FormatException)(Sub() Run(New Answerer().On(fnError, Sub(f) Answer(f, DialogResult.OK)), Storage("CustomerId", "id", "FatalErrorToQC=""1"""), "CustomerId=abc"))
   End Sub

   <Fact>
   Public Sub VerificationAndFilledFieldsAreLeftAsConfigured()
      ' Built by hand instead of through RunDocument, so that the caller can be verification.
      m_oDocument = New ValPluginRuntimeData(DbValHost.Program.IndexFields) With {.CustomStorageString = Storage("CustomerId", "id"), .IndexFieldName = "CustomerId",
                                                                               .Caller = DorvolinValPluginRuntimeCaller.DorvolinVpRuntimeCallerVerification}
      m_oDocument.IndexFields("CustomerId").Value = "1001"
      Assert.Equal(NonCustom, DbValHost.Program.RunDocument(41, m_oDocument))
      ' Called from verification, the lookup leaves Name empty although the id matches a record.
      Assert.Equal("", Field("Name"))

      ' NeverOverwrite 1 fills the empty Name but keeps the value City already has.
      RunDocument(Storage("CustomerId", "id", "NeverOverwrite=""1"""), m_oDocument, "CustomerId=1001", "City=Kept")
      Assert.Equal({"Miller", "Kept"}, {Field("Name"), Field("City")})
   End Sub

   <Fact>
   Public Sub ScriptLookupReturnsTheRowsOfItsQuery()
      Dim oData As New ValPluginRuntimeData(DbValHost.Program.IndexFields) With {.CustomStorageString = Storage("Name", "name"), .IndexFieldName = "Name"}
      Dim oRuntime As IValPluginRuntime = New DbValPluginRuntime()
      ' The script event runs between loading and unloading the validation.
      oRuntime.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeLoadValidation, oData)
      oData.IndexFields("Name").Value = "Miller"
      ' The query's parameter takes the value of the Name field, and each row's columns come back
      ' in order, so two rows give four values.
      Dim oResult As XElement = XElement.Parse(oRuntime.RuntimeScriptEvent(oData, "<Q><CommandText ParameterDataType=""System.String"">SELECT id, balance FROM customers WHERE name = ? ORDER BY id</CommandText></Q>"))
      Assert.Equal({"1001", "1234.5", "1003", "87.25"}, oResult.Descendants("Column").Select(Function(c) c.Value))

      ' Text that isn't a query raises no error; the result still has two rows.
      oResult = XElement.Parse(oRuntime.RuntimeScriptEvent(oData, "not a query"))
      Assert.Equal(2, oResult.Descendants("Row").Count())
      oRuntime.RuntimeEvent(DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeUnloadValidation, oData)
   End Sub
End Class
