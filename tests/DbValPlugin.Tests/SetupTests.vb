''' <summary>
''' The plug-in's setup as the validation host runs it: the properties dialog, driven through its controls, and
''' publishing.
''' </summary>
<Xunit.Collection("Validation host")>
Public Class SetupTests
   ''' <summary>
   ''' Counts Applied events of the setup data that ShowProperties makes. xUnit builds a new
   ''' instance for each test, so the count starts at 0 in every test.
   ''' </summary>
   Private m_nApplied As Integer

   ''' <summary>
   ''' Shows the properties dialog for the setup data; the answerer drives it and whatever it opens.
   ''' </summary>
   Private Function ShowProperties(ByVal oAnswerer As Answerer, Optional ByVal strStorage As String = "") As ValPluginSetupData
      Dim oSetup As New ValPluginSetupData(DbValHost.Program.IndexFields) With {.Name = "Customer lookup", .CustomStorageString = strStorage}
      AddHandler oSetup.Applied, Sub(s, e) m_nApplied += 1
      Using oAnswerer
         ' Returns only after the modal dialog has closed; the answerer acts on it while it is
         ' shown.
         CType(New DbValPluginSetup(), IValPluginSetup).SetupEvent(DorvolinValPluginSetupEvent.DorvolinVpSetupShowPropertiesDialog, oSetup)
         Assert.True(oAnswerer.Done)
      End Using
      Return oSetup
   End Function

   ''' <summary>
   ''' Chooses a data source on the database page and moves to the table settings page, which connects.
   ''' </summary>
   Private Shared Sub Connect(ByVal oDialog As Form, ByVal nType As Integer, ByVal strConnection As String, Optional ByVal strPassword As String = "dbval")
      ' The tests pass 1 for an ODBC data source, the only type that gets a login here, and 2 for
      ' a SharePoint site.
      Find(Of ComboBox)(oDialog, "cboDatabaseTypes").SelectedIndex = nType
      Find(Of TextBox)(oDialog, "txtConnection").Text = strConnection
      If nType = 1 Then
         Find(Of TextBox)(oDialog, "txtUserName").Text = "dbval"
         Find(Of TextBox)(oDialog, "txtPassword").Text = strPassword
      End If
      ' Moving to the second tab is what connects, with whatever the boxes hold at that moment.
      Find(Of TabControl)(oDialog, "tabDatabase").SelectedIndex = 1
   End Sub

   Private Shared Sub ChooseTable(ByVal oDialog As Form, ByVal strField As String, ByVal strTable As String, ByVal strColumn As String, ParamArray arrMappings() As String)
      Find(Of ComboBox)(oDialog, "cboIndexFields").SelectedItem = strField
      Find(Of ComboBox)(oDialog, "cboTables").SelectedItem = strTable
      Find(Of ComboBox)(oDialog, "cboColumns").SelectedItem = strColumn
      Find(Of CheckBox)(oDialog, "chkAutoFill").Checked = True
      Dim oGrid As DataGridView = Find(Of DataGridView)(oDialog, "databaseColumnDataGridView")
      For Each strMapping As String In arrMappings
         ' Each mapping is column=field: the grid row whose first cell holds the column gets the
         ' field in its second cell, and First throws if no row has that column.
         oGrid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = strMapping.Split("="c)(0)).Cells(1).Value = strMapping.Split("="c)(1)
      Next
   End Sub

   Private Shared Function IsProperties(ByVal oForm As Form) As Boolean
      Return oForm.Name = "DbvProp"
   End Function

   Private Shared Sub Click(ByVal oForm As Form, ByVal strButton As String)
      Find(Of Button)(oForm, strButton).PerformClick()
   End Sub

   <Fact>
   Public Sub PropertiesDialogSavesAnOdbcValidationThatFillsTheDocument()
      Dim oSetup As ValPluginSetupData = ShowProperties(New Answerer().On(AddressOf IsProperties,
         Sub(f)
            Connect(f, 1, "lookupdb")
            ChooseTable(f, "CustomerId", "customers", "id", "name=Name", "city=City", "balance=Balance")
            Click(f, "cmdOK")
         End Sub))

      Assert.Equal(41, oSetup.RuntimeEventsCaught)
      Assert.Equal(1, m_nApplied)
      ' The login's text does not appear in the stored settings.
      Assert.DoesNotContain("dbval", oSetup.CustomStorageString)
      ' The match column is stored with IsNumeric 1, since id is a numeric column.
      Assert.Equal("1", XElement.Parse(oSetup.CustomStorageString).Descendants("Column").Single(Function(c) c.Attribute("Match") IsNot Nothing).Attribute("IsNumeric")?.Value)
      Dim oDocument As ValPluginRuntimeData = Nothing
      Assert.Equal(DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom, RunDocument(oSetup.CustomStorageString, oDocument, "CustomerId=1003"))
      Assert.Equal({"Miller", "Munich", "87.25"}, {"Name", "City", "Balance"}.Select(Function(n) oDocument.IndexFields(n).Value))
      ' Filled fields get a confidence of 100.
      Assert.Equal(100, oDocument.IndexFields("City").Confidence)
   End Sub

   <Fact>
   Public Sub DatabasePageRefusesAMissingDataSourceAndAWrongLogin()
      Dim oAnswerer As New Answerer()
      Dim nPage As Integer = -1
      ' First an empty data source, then a wrong password: each is refused with a message and the
      ' dialog stays open, and then Cancel's save question is answered No.
      ShowProperties(oAnswerer.On(AddressOf IsProperties, Sub(f) Connect(f, 1, "")).OnMessage(DialogResult.OK) _
         .On(AddressOf IsProperties, Sub(f) Connect(f, 1, "lookupdb", "wrong")).OnMessage(DialogResult.OK) _
         .On(AddressOf IsProperties,
            Sub(f)
               nPage = Find(Of TabControl)(f, "tabDatabase").SelectedIndex
               Click(f, "cmdCancel")
            End Sub).OnMessage(DialogResult.No))

      ' The refused connects kept the dialog on the database page.
      Assert.Equal(0, nPage)
      Assert.Equal("Enter the name of an ODBC data source.", oAnswerer.Messages(0))
      Assert.Contains("password authentication failed", oAnswerer.Messages(1))
      Assert.Equal("Do you want to save your changes?", oAnswerer.Messages(2))
      Assert.Equal(0, m_nApplied)
   End Sub

   ''' <summary>
   ''' A click of the mouse in the middle of the rectangle, by the window messages that Mono's X11 driver sends the
   ''' control (the control takes the focus before it takes the click).
   ''' </summary>
   Private Shared Sub MouseClick(ByVal oControl As Control, ByVal oRectangle As Drawing.Rectangle)
      ' The point is packed with y in the high word and x in the low word.
      Dim oPoint As New IntPtr((oRectangle.Top + oRectangle.Height \ 2) << 16 Or (oRectangle.Left + oRectangle.Width \ 2))
      Dim oWndProc As Reflection.MethodInfo = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
      ' WndProc is protected, so reflection reaches it; both messages carry the same point and
      ' arrive in this order, as they would from the driver.
      oWndProc.Invoke(oControl, {Message.Create(oControl.Handle, &H201, New IntPtr(1), oPoint)})
      oWndProc.Invoke(oControl, {Message.Create(oControl.Handle, &H202, IntPtr.Zero, oPoint)})
   End Sub

   <Fact>
   Public Sub MouseClicksOnTheNextTabAndOnApplyShowAWrongLogin()
      Dim oAnswerer As New Answerer()
      ShowProperties(oAnswerer.On(AddressOf IsProperties,
         Sub(f)
            Find(Of ComboBox)(f, "cboDatabaseTypes").SelectedIndex = 1
            Find(Of TextBox)(f, "txtConnection").Text = "lookupdb"
            Find(Of TextBox)(f, "txtUserName").Text = "dbval"
            Find(Of TextBox)(f, "txtPassword").Text = "wrong"
            ' The focus is in the password box when the click on the tab strip arrives.
            Find(Of TextBox)(f, "txtPassword").Select()
            MouseClick(Find(Of TabControl)(f, "tabDatabase"), Find(Of TabControl)(f, "tabDatabase").GetTabRect(1))
         End Sub).OnMessage(DialogResult.OK) _
         .On(AddressOf IsProperties, Sub(f) MouseClick(Find(Of Button)(f, "cmdApply"), Find(Of Button)(f, "cmdApply").ClientRectangle)).OnMessage(DialogResult.OK) _
         .On(AddressOf IsProperties, Sub(f) Click(f, "cmdCancel")).OnMessage(DialogResult.No))

      ' The tab click and the Apply click each try to connect, and each reports the failed login.
      Assert.Equal(2, oAnswerer.Messages.Where(Function(s) s.Contains("password authentication failed")).Count())
   End Sub

   <Fact>
   Public Sub TableSettingsPageRefusesAMissingFieldAndAFieldMappedTwice()
      Dim oAnswerer As New Answerer()
      ShowProperties(oAnswerer.On(AddressOf IsProperties,
         Sub(f)
            Connect(f, 1, "lookupdb")
            ' OK with no input field chosen is refused.
            Click(f, "cmdOK")
         End Sub).OnMessage(DialogResult.OK) _
         .On(AddressOf IsProperties,
            Sub(f)
               ' Two columns mapped to the same field are refused on OK.
               ChooseTable(f, "CustomerId", "customers", "id", "name=Name", "city=Name")
               Click(f, "cmdOK")
            End Sub).OnMessage(DialogResult.OK) _
         .On(AddressOf IsProperties,
            Sub(f)
               ' The display-only choice counts as no field, so this mapping is accepted.
               ChooseTable(f, "CustomerId", "customers", "id", "city=(display only)")
               Click(f, "cmdOK")
            End Sub))

      Assert.Equal({"Select the index field to validate.", "The index field Name is mapped to more than one column."}, oAnswerer.Messages)
      ' Only the last OK saved.
      Assert.Equal(1, m_nApplied)
   End Sub

   <Fact>
   Public Sub BrowseFillsInTheChosenOdbcDataSourceAndTheTablesAreThoseOfTheRestrictedSchema()
      Dim strConnection As String = Nothing, arrTables As String() = Nothing, bRemote As Boolean
      ShowProperties(New Answerer().On(AddressOf IsProperties,
         Sub(f)
            Find(Of ComboBox)(f, "cboDatabaseTypes").SelectedIndex = 1
            Click(f, "cmdConnectionBrowse")
         End Sub) _
         .On(Function(f) f.GetType().Name = "ODBC",
            Sub(f)
               ' The ODBC dialog's controls have no names, so they are found by type; the first
               ' text box is the user name and the second the password, in the order the dialog
               ' adds them.
               AllControls(f).OfType(Of ListBox)().Single().SelectedItem = "lookupdb"
               Dim arrBoxes As TextBox() = AllControls(f).OfType(Of TextBox)().ToArray()
               arrBoxes(0).Text = "dbval"
               arrBoxes(1).Text = "dbval"
               Answer(f, DialogResult.OK)
            End Sub) _
         .On(AddressOf IsProperties,
            Sub(f)
               strConnection = Find(Of TextBox)(f, "txtConnection").Text & ";" & Find(Of TextBox)(f, "txtUserName").Text & ";" & Find(Of TextBox)(f, "txtPassword").Text
               Find(Of TabControl)(f, "tabDatabase").SelectedIndex = 1
               arrTables = Find(Of ComboBox)(f, "cboTables").Items.Cast(Of String)().ToArray()
               bRemote = Find(Of GroupBox)(f, "fraACIServer").Enabled
               Click(f, "cmdCancel")
            End Sub).OnMessage(DialogResult.No))

      ' Browse filled the connection, the user name and the password from the ODBC dialog.
      Assert.Equal("lookupdb;dbval;dbval", strConnection)
      ' Only the tables of the schema that the login is restricted to are listed.
      Assert.Equal({"customers"}, arrTables)
      ' The remote group is enabled for ODBC, while the SharePoint test below finds it disabled.
      Assert.True(bRemote)
   End Sub

   <Fact>
   Public Sub SharePointValidationLooksUpTheListOfTheSite()
      ' The site is a folder of list files; this one gives a list titled Customers whose fields
      ' have titles that differ from their names.
      Dim strSite As String = Path.Combine(TestHost.Folder, "Site")
      Directory.CreateDirectory(strSite)
      File.WriteAllText(Path.Combine(strSite, "customers.xml"), "<List Id=""customers"" Title=""Customers""><Field Name=""Title"" Title=""Customer Id""/><Field Name=""Town"" Title=""City""/>" &
                        "<Item Title=""1001"" Town=""Berlin""/><Item Title=""1003"" Town=""Munich""/></List>")
      Dim bRemoteEnabled As Boolean = True
      Dim oSetup As ValPluginSetupData = ShowProperties(New Answerer().On(AddressOf IsProperties,
         Sub(f)
            ' The folder's file URI serves as the site URL.
            Connect(f, 2, New Uri(strSite).AbsoluteUri)
            bRemoteEnabled = Find(Of GroupBox)(f, "fraACIServer").Enabled
            ' Table and columns are chosen by title, the list's Title and the fields' titles,
            ' which LoadColumns stores as column names.
            ChooseTable(f, "CustomerId", "Customers", "Customer Id", "City=City")
            Click(f, "cmdOK")
         End Sub))

      Assert.False(bRemoteEnabled)
      Dim oDocument As ValPluginRuntimeData = Nothing
      RunDocument(oSetup.CustomStorageString, oDocument, "CustomerId=1003")
      Assert.Equal("Munich", oDocument.IndexFields("City").Value)
      ' An id with no item in the list leaves City empty.
      RunDocument(oSetup.CustomStorageString, oDocument, "CustomerId=1002")
      Assert.Equal("", oDocument.IndexFields("City").Value)
   End Sub

   <Fact>
   Public Sub PublishingReportsAWrongLoginAMissingColumnAndAMissingIndexField()
      Dim fnPublish As Func(Of String, List(Of String)) =
         Function(strStorage)
            ' Both publish events run on the same setup data, so their messages gather in one
            ' list.
            Dim oSetup As New ValPluginSetupData(DbValHost.Program.IndexFields) With {.Name = "Customer lookup", .CustomStorageString = strStorage}
            Dim oPlugin As IValPluginSetup = New DbValPluginSetup()
            oPlugin.SetupEvent(DorvolinValPluginSetupEvent.DorvolinVpSetupPublishWarnings, oSetup)
            oPlugin.SetupEvent(DorvolinValPluginSetupEvent.DorvolinVpSetupPublishErrors, oSetup)
            Return oSetup.Messages
         End Function

      Assert.Empty(fnPublish(Storage("CustomerId", "id")))
      ' A wrong password gives the connect failure first and then the driver's own text.
      Dim oMessages As List(Of String) = fnPublish(Storage("CustomerId", "id").Replace("Password=""dbval""", "Password=""wrong"""))
      Assert.Equal("Unable to connect to the database of this database validation.", oMessages(0))
      Assert.Contains("password authentication failed", oMessages(1))
      ' Renaming the stored city column points it at a column the table lacks.
      Assert.Equal({"A column of this database validation is no longer in the lookup table."}, fnPublish(Storage("CustomerId", "id").Replace("""city""", """town""")))
      ' Renaming the City field points the mapping at an index field the document class lacks.
      Assert.Equal({"An index field of this database validation is not defined for the document class."}, fnPublish(Storage("CustomerId", "id").Replace("""City""", """Town""")))
   End Sub

   <Fact>
   Public Sub TableSettingsAreKeptAcrossACredentialChange()
      Dim oSetup As ValPluginSetupData = ShowProperties(New Answerer().On(AddressOf IsProperties,
         Sub(f)
            ' The password is changed and set back, which counts as a credential change, before
            ' the table page connects again.
            Find(Of TextBox)(f, "txtPassword").Text = "changed"
            Find(Of TextBox)(f, "txtPassword").Text = "dbval"
            Find(Of TabControl)(f, "tabDatabase").SelectedIndex = 1
            Click(f, "cmdOK")
         End Sub), Storage("City", "city"))

      Dim oDocument As ValPluginRuntimeData = Nothing
      RunDocument(oSetup.CustomStorageString, oDocument, "City=Hamburg")
      ' Looking up by City fills the id and the name, so the input field, the table and the
      ' mappings outlived the reconnect.
      Assert.Equal({"1002", "Schmidt"}, {oDocument.IndexFields("CustomerId").Value, oDocument.IndexFields("Name").Value})
   End Sub
End Class
