''' <summary>
''' A SharePoint site as a validation's data source (its URL is the connection name): its lists are the tables,
''' their fields the columns. Each table carries its list's description as AdditionalData, which the lookup
''' library reads back from the stored settings.
''' </summary>
Friend Class SpValConnection
   Implements IDbValConnection

   ''' <summary>
   ''' The settings this connection was made for; Name holds the site URL that Lists connects to and
   ''' that ShouldUseAsSame compares.
   ''' </summary>
   Private config As DbValConnectionConfig
   ''' <summary>
   ''' Created on the first call to Lists and reused by later calls on the same instance; Dispose
   ''' drops it.
   ''' </summary>
   Private m_oConnector As Connector

   Public Sub New(ByVal config As DbValConnectionConfig)
      Me.config = config
   End Sub

   ''' <summary>
   ''' Always True: the site is reached when its lists are loaded.
   ''' </summary>
   Public ReadOnly Property IsValid() As Boolean Implements IDbValConnection.IsValid
      Get
         Return True
      End Get
   End Property

   Public Function ShouldUseAsSame(ByVal otherConfig As DbValConnectionConfig) As Boolean Implements IDbValConnection.ShouldUseAsSame
      ' Matching is by type and by the URL text as compared with =, so the same site written with
      ' an extra trailing slash counts as another connection.
      Return otherConfig.DatabaseType = DorvolinDbType.DorvolinDbTypeSharePoint AndAlso otherConfig.Name = config.Name
   End Function

   ''' <summary>
   ''' Asks for the site URL and one of its lists.
   ''' </summary>
   Public Function Browse(ByVal owner As IWin32Window, ByRef strConnection As String, ByRef strUserName As String, ByRef strPassword As String, ByRef strSelectedTable As String) As DialogResult Implements IDbValConnection.Browse
      ' The dialog opens with the current URL filled in. The ByRef arguments change only on OK, so
      ' a cancel leaves the caller's values as they were, and user name and password are never
      ' touched.
      Using dlg As New SharePointBrowser(strConnection)
         Dim ret As DialogResult = dlg.ShowDialog(owner)
         If ret = DialogResult.OK Then
            strConnection = dlg.SiteURL
            strSelectedTable = dlg.SelectedList
         End If
         Return ret
      End Using
   End Function

   Public Sub LoadTables(ByRef oTableCollection As Dictionary(Of String, DbValTable), Optional ByVal oSelectedTable As DbValTable = Nothing) Implements IDbValConnection.LoadTables
      ' Emptied first, so after the call the collection holds only what the site lists now.
      oTableCollection.Clear()
      For Each oList As BackendLibrary In Lists(config.Name)
         ' With a selected table, only the list whose title equals its Name is taken; if no list
         ' has that title, the collection stays empty.
         If oSelectedTable Is Nothing OrElse oSelectedTable.Name = oList.Title Then
            ' The selected table is updated in place and gets its columns, so the caller's object
            ' carries the new data. The other tables get only a name and AdditionalData, and their
            ' columns wait for LoadColumns.
            Dim oTable As DbValTable = If(oSelectedTable, New DbValTable())
            oTable.Name = oList.Title
            oTable.Owner = String.Empty
            oTable.AdditionalData = Serialize(oList)
            If oSelectedTable IsNot Nothing Then LoadColumns(oTable)
            ' Keyed by title, so if two lists share a title only the last one remains.
            oTableCollection(oTable.Name) = oTable
         End If
      Next
   End Sub

   ''' <summary>
   ''' The columns are the fields of the list that AdditionalData describes: Name is the field's title,
   ''' InternalName its name.
   ''' </summary>
   Public Sub LoadColumns(ByRef oTable As DbValTable) Implements IDbValConnection.LoadColumns
      oTable.Columns.Clear()
      ' The columns are read from the serialized list in AdditionalData, not from the site, so no
      ' connection is needed here; AdditionalData must hold what Serialize wrote.
      Using oReader As New StringReader(oTable.AdditionalData)
         Using oXml As Xml.XmlReader = Xml.XmlReader.Create(oReader)
            Dim oList As BackendLibrary = CType(Serializer().ReadObject(oXml), BackendLibrary)
            For Each oField As BackendField In oList.Fields
               ' A field whose title is already taken is skipped, so the first field with a given
               ' title wins.
               If Not oTable.Columns.ContainsKey(oField.Title) Then
                  Dim oColumn As New DbValColumn()
                  oColumn.Name = oField.Title
                  oColumn.InternalName = oField.Name
                  ' Number and Currency fields count as numeric and DateTime as a date; every
                  ' other field type leaves both flags False.
                  oColumn.IsNumeric = oField.Type = IBackendField.TypeEnum.Number OrElse oField.Type = IBackendField.TypeEnum.Currency
                  oColumn.IsDate = oField.Type = IBackendField.TypeEnum.DateTime
                  oTable.Columns.Add(oColumn.Name, oColumn)
               End If
            Next
         End Using
      End Using
   End Sub

   Public Sub Dispose() Implements IDisposable.Dispose
      m_oConnector = Nothing
   End Sub

   Private Function Lists(ByVal strSiteURL As String) As List(Of BackendLibrary)
      If m_oConnector Is Nothing Then
         m_oConnector = New Connector()
         ' New Uri throws on a string that isn't an absolute URI, so a malformed site URL fails at
         ' this point.
         m_oConnector.Connect(Nothing, Nothing, New Uri(strSiteURL), Nothing, True, Nothing, Nothing, False)
      End If
      Return m_oConnector.GetLibraries()
   End Function

   ''' <summary>
   ''' As the lookup library reads it: BackendLibrary with the known types BackendField and BackendContainer.
   ''' </summary>
   Private Shared Function Serializer() As DataContractSerializer
      ' A new serializer on each call. Serialize and LoadColumns both go through here, so writing
      ' and reading use the same known types.
      Return New DataContractSerializer(GetType(BackendLibrary), {GetType(BackendField), GetType(BackendContainer)})
   End Function

   Private Shared Function Serialize(ByVal oList As BackendLibrary) As String
      Using oWriter As New StringWriter()
         ' Omitting the declaration keeps AdditionalData to the bare element the serializer
         ' writes.
         Using oXml As Xml.XmlWriter = Xml.XmlWriter.Create(oWriter, New Xml.XmlWriterSettings With {.OmitXmlDeclaration = True})
            Serializer().WriteObject(oXml, oList)
         End Using
         ' Read only after the XmlWriter has been disposed, which flushes its output into the
         ' StringWriter.
         Return oWriter.ToString()
      End Using
   End Function

   ''' <summary>
   ''' The site URL and, once its lists are shown, one of them.
   ''' </summary>
   Private Class SharePointBrowser
      Inherits Form

      Private txtSiteURL As New TextBox With {.Location = New Point(12, 28), .Size = New Size(256, 20)}
      Private WithEvents cmdShowLists As New Button With {.Text = My.Resources.strShowLists, .Location = New Point(274, 26), .Size = New Size(86, 24)}
      Private WithEvents lstLists As New ListBox With {.Location = New Point(12, 74), .Size = New Size(348, 120), .Sorted = True}
      ''' <summary>
      ''' Disabled until a list is selected, so an OK close always comes with a value in
      ''' SelectedList.
      ''' </summary>
      Private cmdOK As New Button With {.Text = My.Resources.strOK, .Location = New Point(204, 204), .Size = New Size(75, 25), .DialogResult = DialogResult.OK, .Enabled = False}

      Public Sub New(ByVal strSiteURL As String)
         Text = My.Resources.DataBaseTypeSharePoint
         FormBorderStyle = FormBorderStyle.FixedDialog
         MaximizeBox = False
         MinimizeBox = False
         ShowInTaskbar = False
         StartPosition = FormStartPosition.CenterParent
         ClientSize = New Size(372, 240)
         txtSiteURL.Text = strSiteURL
         Dim cmdCancel As New Button With {.Text = My.Resources.strCancel, .Location = New Point(285, 204), .Size = New Size(75, 25), .DialogResult = DialogResult.Cancel}
         Controls.AddRange(New Control() {New Label With {.Text = My.Resources.SharePointUrl, .Location = New Point(12, 9), .AutoSize = True}, txtSiteURL, cmdShowLists,
                                          New Label With {.Text = My.Resources.strLists, .Location = New Point(12, 56), .AutoSize = True}, lstLists, cmdOK, cmdCancel})
         AcceptButton = cmdOK
         CancelButton = cmdCancel
      End Sub

      Public ReadOnly Property SiteURL() As String
         Get
            Return txtSiteURL.Text
         End Get
      End Property

      Public ReadOnly Property SelectedList() As String
         Get
            Return CStr(lstLists.SelectedItem)
         End Get
      End Property

      Private Sub cmdShowLists_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdShowLists.Click
         ' Emptied first, so a failed listing leaves no lists from an earlier URL, and the cleared
         ' selection disables OK again.
         lstLists.Items.Clear()
         Try
            ' A throwaway connection for the typed URL, disposed after listing. Only the titles
            ' are kept, and LoadTables looks up the chosen title again.
            Using oSite As New SpValConnection(New DbValConnectionConfig(DorvolinDbType.DorvolinDbTypeSharePoint, txtSiteURL.Text, "", "", ""))
               For Each oList As BackendLibrary In oSite.Lists(txtSiteURL.Text)
                  lstLists.Items.Add(oList.Title)
               Next
            End Using
         Catch ex As Exception
            ' Any failure, such as a malformed URL or an unreachable site, is shown as a warning,
            ' and the dialog stays open for another try.
            MessageBox.Show(ex.Message, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)
         End Try
      End Sub

      Private Sub lstLists_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstLists.SelectedIndexChanged
         cmdOK.Enabled = lstLists.SelectedIndex >= 0
      End Sub
   End Class
End Class
