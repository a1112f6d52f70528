' Provides the modal settings dialog for a database validation setup. It loads a stored
' configuration into a DbValidation object and mirrors its values into tabbed controls. The user
' can then pick a database, a lookup table, a match column and column-to-index-field mappings, and
' the result is written back into the setup data on OK or Apply. FormShow keeps the setup data and
' calls LoadData, which deserializes it and fills every tab before the form appears. SaveData
' validates the child controls, copies each tab back into m_oValidation, and serializes it through
' StoreSetupData. The Apply button's Enabled state serves as the modified flag: change handlers
' set it, saving clears it, and Cancel reads it. m_oValidation is disposed and rebuilt whenever
' the connection changes, and m_oTableSettingCache can carry table settings across that rebuild.
Imports System.Data.Common
Imports Galtarix.ValPMgr
Imports Galtarix.ASBU
Imports Galtarix.ASBU.Configuration
Imports Galtarix.ASBU.Error
Imports Galtarix.ASBU.Forms
Imports System.Data.Odbc
Imports Galtarix.ASBU.Xml
Imports System.Windows.Forms
Imports Galtarix.SharePoint.Connector.ConnectorInterface

''' <summary>
''' ValPMgr Database Validation plugin settings
''' </summary>
Friend Class DbvProp
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The setup record handed to FormShow. LoadData reads its Name and CustomStorageString, and a
    ''' failed load blanks that string. StoreSetupData writes back the name, the serialized
    ''' validation and the runtime event value, then calls Apply.
    ''' </summary>
    Dim m_oSetupData As ValPluginSetupData

    ''' <summary>
    ''' The working validation object that every tab reads from and saves into. OpenDatabase,
    ''' OkToChangeDb, OnCredentialChanged and SetDatabaseValidationError dispose it and assign a new
    ''' instance, so code must read the field again after any of those calls rather than keep an
    ''' earlier reference.
    ''' </summary>
    Dim m_oValidation As New DbValidation

    ''' <summary>
    ''' LoadData sets this False before the tabs are filled. Only CheckIndexFields sets it True,
    ''' when it drops a stale index field name. LoadData then copies it into cmdApply.Enabled.
    ''' </summary>
    Dim m_bEnableApply As Boolean

    ''' <summary>
    ''' Computed in FormShow before LoadData because SetKCNServerControlEnabledStates, reached from
    ''' LoadKCNServerTab, needs it to enable the service frame.
    ''' </summary>
    Dim m_bACIServerActive As Boolean

    ''' <summary>
    ''' Holds the messages that the Validating handlers attach to controls. ValidateChildren and
    ''' tabDatabase_Deselecting clear it first, and ShowValidationResults reads it back to find the
    ''' first failing control.
    ''' </summary>
    Dim errorProvider As New ErrorProvider(components)

    'row that for selected right side cell in DatabaseColumnDataGridView
    Private databaseColumnSelectedRow As DataGridViewRow

    Public Sub New()
        MyBase.New()

        ' Runs before InitializeComponent so the resources loaded by the designer code come out in
        ' the thread's configured UI language.
        Galtarix.ASBU.Configuration.AscentInfo.SetThreadUILanguage(System.Threading.Thread.CurrentThread)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        DorvolinFormResourceManager.ReplaceProductTokens(Me)
        ' Appended after the items the designer creates. GetDatabaseType maps combo index 2 to
        ' DorvolinDbTypeSharePoint, so this item has to land at that position.
        cboDatabaseTypes.Items.Add(My.Resources.DataBaseTypeSharePoint)
    End Sub


    ''' <summary>
    ''' Stores the setup object and hands it to the grid, fills every tab, and only then shows the
    ''' form modally. ShowDialog returns once the dialog is closed.
    ''' </summary>
    Public Sub FormShow(ByRef oSetupData As ValPluginSetupData)

        m_oSetupData = oSetupData
        databaseColumnDataGridView.SetupData = m_oSetupData
        m_bACIServerActive = ACIServerPresent()

        'Get handle to active window so that the form will be modal and tied to the active window
        Dim hWndParent As System.Windows.Forms.IWin32Window = UnsafeNativeMethods.GetActiveWindow

        ' LoadData runs while the form is still hidden. The Visible checks in OnDbChange and
        ' OnCredentialChanged therefore let the text changes it causes through without asking to
        ' reconnect.
        LoadData()

        Me.ShowDialog(hWndParent) 'Show the form modally

    End Sub

    ''' <summary>
    ''' Table name picked in the connection browse dialog. OnUpdateTables falls back to it when no
    ''' lookup table is loaded, and cboTables_SelectedIndexChanged clears it once the user switches
    ''' tables.
    ''' </summary>
    Dim m_strBrowseSelectedTable As String

    ''' <summary>
    ''' Deserializes the stored configuration into m_oValidation and fills each tab. A load failure
    ''' does not abort: the matching catch empties CustomStorageString and warns, and the tabs are
    ''' still filled from whatever state m_oValidation reached.
    ''' </summary>
    Private Sub LoadData()

        m_oValidation.Mode = DorvolinDbValMode.DorvolinDbValModeSetup
        Try

            ' The table setting cache is seeded from the same stored string before the validation
            ' object loads, so RestoreTableMappingFromCache can use a previously saved snapshot.
            m_oTableSettingCache.InitFromXmlString(m_oSetupData.CustomStorageString)

            m_oValidation.SetupDataName = m_oSetupData.Name

            'This will call the ValPMgr.DatabaseValidation object's Load method.
            'Since it loads from an xml string and not from the database there
            'is no need to test a connection after the config portion is loaded.
            m_oValidation.Load(m_oSetupData, False, False)

        Catch oColumnErr As ColumnNotFoundException

            ' A missing column or a missing table both discard the stored configuration string,
            ' and both show the strMissingColumn text.
            m_oSetupData.CustomStorageString = String.Empty
            MessageBox.Show(My.Resources.strMissingColumn, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Catch oTableErr As TableNotInDatabaseException

            m_oSetupData.CustomStorageString = String.Empty
            MessageBox.Show(My.Resources.strMissingColumn, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Catch oDbErr As DbException

            m_oSetupData.CustomStorageString = String.Empty
            MessageBox.Show(oDbErr.Message, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        Catch oInvOpErr As InvalidOperationException

            Dim strMessage As String = oInvOpErr.Message
            ' When the message names the strACE2010Driver provider, the user sees the
            ' strAccess2010Missing resource with product tokens replaced instead of the raw
            ' exception text.
            If strMessage.Contains(strACE2010Driver) Then
                strMessage = DorvolinResourceManager.ReplaceProductTokens(My.Resources.strAccess2010Missing)
            End If
            m_oSetupData.CustomStorageString = String.Empty
            MessageBox.Show(strMessage, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

        txtName.Text = m_oSetupData.Name
        m_bEnableApply = False

        ' Order matters here. The database tab sets the type that OnUpdateTables and
        ' SetKCNServerControlEnabledStates read back through GetDatabaseType, and the table tab
        ' needs the loaded lookup table.
        LoadDatabaseTab()
        LoadTableSettingsTab()
        LoadOptionsTab()
        LoadWorkstationTab()
        LoadKCNServerTab()

        ' The change handlers fired while the tabs were filled have already set cmdApply.Enabled
        ' to True. This assignment overrides them, so a freshly loaded form looks modified only
        ' when CheckIndexFields removed a stale index field.
        cmdApply.Enabled = m_bEnableApply

    End Sub

    ''' <summary>
    ''' OnUpdateDatabaseType blanks the connection, password and workgroup boxes and sets a default
    ''' user name. It must therefore run before the With block that writes the stored values.
    ''' </summary>
    Private Sub LoadDatabaseTab()

        Dim eDatabaseType As DorvolinDbType

        'Database Name and type:
        eDatabaseType = m_oValidation.Config.DatabaseType
        OnUpdateDatabaseType(eDatabaseType)
        ' Setting the combo raises cboDatabaseTypes_SelectedIndexChanged. That handler returns at
        ' once because the selected type already equals Config.DatabaseType.
        SetDatabaseType(eDatabaseType)

        With m_oValidation.Config

            txtConnection.Text = .Name

            txtWorkgroup.Text = .WorkgroupFilename

            'User name and password
            txtUserName.Text = .UserName
            txtPassword.Text = .Password

        End With

    End Sub

    ''' <summary>
    ''' The combo index is the enum value minus one. The round trip with GetDatabaseType holds only
    ''' while the enum values follow the combo order: Access first, ODBC second, SharePoint third.
    ''' An enum value of 0 gives index -1, which clears the selection.
    ''' </summary>
    Private Sub SetDatabaseType(ByRef eDatabaseType As DorvolinDbType)
        cboDatabaseTypes.SelectedIndex = eDatabaseType - 1
    End Sub

    ''' <summary>
    ''' Builds the grid columns once and drops stale index field names. It then fills the index
    ''' field list from the setup data and loads tables and match columns. The grid is shown only
    ''' when auto-fill is on.
    ''' </summary>
    Private Sub LoadTableSettingsTab()

        Dim oIndexField As IIndexFieldDefinition
        Dim strIndexFieldName = ""
        Dim strCurrentIndexField As String

        With databaseColumnDataGridView
            ' The Count guard keeps repeated loads from adding duplicate columns. Column 0 shows
            ' each DbValColumn's Name read-only, and column 1 is the custom column that
            ' MoveToIndexValueColumn moves the cursor to.
            If .Columns.Count = 0 Then
                .AutoGenerateColumns = False
                .Columns.Add("Column", My.Resources.strDatabaseColumn)
                .Columns(0).DataPropertyName = "Name"
                .Columns(0).ReadOnly = True

                .Columns.Add(New DataGridViewDatabaseColumnColumn())
            End If
        End With

        ' Must run before InputIndexField is read below, since it blanks a field name that the
        ' setup data no longer defines.
        CheckIndexFields()

        strCurrentIndexField = m_oValidation.InputIndexField

        For Each oIndexField In m_oSetupData.IndexFieldDefinitions
            strIndexFieldName = oIndexField.Name
            cboIndexFields.Items.Add(strIndexFieldName)
        Next

        ' An empty name leaves the combo text untouched; tableSettingsTabPage_Validating then
        ' reports strSelectIndexField.
        If strCurrentIndexField <> "" Then
            cboIndexFields.Text = strCurrentIndexField
        End If

        ' LoadTables fills the table list. OnUpdateTables may load the lookup table and selects
        ' its name. OnUpdateMatchColumns then uses the lookup table to fill the columns and bind
        ' the grid.
        LoadTables()
        OnUpdateTables()
        OnUpdateMatchColumns()

        chkAutoFill.Checked = m_oValidation.AutoFill

        databaseColumnDataGridView.Visible = chkAutoFill.Checked

    End Sub

    Private Sub LoadTables()
        ' If either Tables or LookupTable is Nothing, both combos are emptied. Otherwise the table
        ' list is filled and the lookup table's name is selected.
        If m_oValidation.Tables Is Nothing Or m_oValidation.LookupTable Is Nothing Then
            cboTables.Items.Clear()
            cboColumns.Items.Clear()
        Else
            LoadComboBox(cboTables, m_oValidation.Tables.Values, m_oValidation.LookupTable.Name)
        End If
    End Sub

    ''' <summary>
    ''' Verifies that the input index field and every mapped lookup column still name index fields
    ''' defined in the setup data. The indexer throws KeyNotFoundException for a missing name, and
    ''' the catch blanks the stale reference instead of failing the load. One warning appears
    ''' however many names were dropped, and Apply is enabled so the cleaned configuration can be
    ''' saved.
    ''' </summary>
    Public Sub CheckIndexFields()

        Dim bInvalid As New Boolean

        Dim oIndexField As IIndexFieldDefinition
        Dim oColumn As DbValColumn

        bInvalid = False

        If m_oValidation.InputIndexField <> "" Then
            'Check Input index field
            Try
                oIndexField = m_oSetupData.IndexFieldDefinitions(m_oValidation.InputIndexField)
            Catch oKeyErr As KeyNotFoundException
                bInvalid = True
                m_oValidation.InputIndexField = ""
            End Try
        End If

        If Not m_oValidation.LookupTable Is Nothing Then
            ' Only mapped columns are checked, since unmapped ones have no index field to resolve.
            For Each oColumn In m_oValidation.LookupTable.Columns.Values
                If oColumn.IsMapped Then
                    Try
                        oIndexField = m_oSetupData.IndexFieldDefinitions(oColumn.IndexField)
                    Catch oKeyErr As KeyNotFoundException
                        bInvalid = True
                        oColumn.IndexField = ""
                    End Try
                End If
            Next
        End If

        If bInvalid Then
            MessageBox.Show(My.Resources.strMissingSetupIndexField, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            m_bEnableApply = True
        End If

    End Sub


    ''' <summary>
    ''' Replaces the items with each IDbVal's Name, in collection order. A Nothing collection leaves
    ''' the combo empty, and an empty strSelect leaves its text untouched.
    ''' </summary>
    Private Sub LoadComboBox(ByVal cboControl As ComboBox, ByVal oCollection As System.Collections.ICollection, ByRef strSelect As String)

        Dim strName As String

        cboControl.Items.Clear()

        If Not oCollection Is Nothing Then
            For Each oVal As IDbVal In oCollection
                strName = oVal.Name
                cboControl.Items.Add(strName)
            Next
            If strSelect <> "" Then
                cboControl.Text = strSelect
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each radio is set from an equality test, so one radio per group ends up checked when the
    ''' stored value is one of the listed members. DorvolinDbValTriggerNone is shown as the
    ''' script-driven choice, and the three check boxes copy their flags directly.
    ''' </summary>
    Private Sub LoadOptionsTab()

        optDocumentPreprocess.Checked = m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValDocumentPreProcess
        optFieldPreprocess.Checked = m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValFieldPreProcess
        optFieldPostprocess.Checked = m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValFieldPostProcess
        optDocumentPostprocess.Checked = m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValDocumentPostProcess
        optScriptDriven.Checked = m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValTriggerNone

        optNoMatchRemain.Checked = m_oValidation.NoMatchBehavior = DorvolinDbValNoMatch.DorvolinDbValNoMatchRemainOnField
        optNoMatchContinue.Checked = m_oValidation.NoMatchBehavior = DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue

        optMultipleRemain.Checked = m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchRemainOnField
        optMultipleContinue.Checked = m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchContinue
        optMultipleChoose.Checked = m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchChoose

        chkNeverOverwrite.Checked = m_oValidation.NeverOverwrite
        chkVerificationInValidation.Checked = m_oValidation.ApplyToVerification
        chkFatalErrorToQC.Checked = m_oValidation.FatalErrorToQC

    End Sub


    ''' <summary>
    ''' Resets the connection fields and relabels them for the chosen type. DorvolinDbTypeAccess
    ''' gets the file name label, user "Admin" and an enabled workgroup. DorvolinDbTypeSharePoint
    ''' disables user name, password and workgroup. Any other value keeps the current label and user
    ''' name, disables the workgroup and leaves the credentials enabled.
    ''' </summary>
    Public Sub OnUpdateDatabaseType(ByVal eDatabaseType As DorvolinDbType)

        Dim bWorkgroupEnable As Boolean
        Dim bUserPassEnable As Boolean

        bUserPassEnable = True
        ' Clearing these boxes raises their TextChanged handlers, which set the workgroup controls
        ' from the now-empty connection text. The assignments at the end of this method then take
        ' precedence.
        txtConnection.Text = String.Empty
        txtPassword.Text = String.Empty
        txtWorkgroup.Text = String.Empty

        Select Case eDatabaseType

            Case DorvolinDbType.DorvolinDbTypeAccess
                lblConnection.Text = My.Resources.strAccessFilename
                txtUserName.Text = "Admin"
                bWorkgroupEnable = True

            Case DorvolinDbType.DorvolinDbTypeODBC
                lblConnection.Text = My.Resources.strDataSourceName
                txtUserName.Text = String.Empty
                bWorkgroupEnable = False

            Case DorvolinDbType.DorvolinDbTypeSharePoint
                lblConnection.Text = My.Resources.SharePointUrl
                txtUserName.Text = String.Empty
                txtPassword.Text = String.Empty
                bWorkgroupEnable = False
                bUserPassEnable = False

        End Select

        txtWorkgroup.Enabled = bWorkgroupEnable
        lblWorkgroup.Enabled = bWorkgroupEnable
        cmdWorkgroupBrowse.Enabled = bWorkgroupEnable

        lblUserName.Enabled = bUserPassEnable
        txtUserName.Enabled = bUserPassEnable
        lblPassword.Enabled = bUserPassEnable
        txtPassword.Enabled = bUserPassEnable

    End Sub
    ''' <summary>
    ''' Refreshes the dependent cache controls. The same work also runs from
    ''' chkDiscardCachedResultsAfterPeriod_CheckedChanged.
    ''' </summary>
    Private Sub chkDiscardCachedResultsAfterPeriod_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkDiscardCachedResultsAfterPeriod.CheckStateChanged
        SetWorkstationControlEnabledStates()
        cmdApply.Enabled = True
    End Sub
    ''' <summary>
    ''' Opens the type-specific browse dialog, seeded with the current connection text and
    ''' credentials. On OK the returned name, user and password replace the text boxes, which raises
    ''' their TextChanged handlers and may prompt to reconnect. Any exception, including one from
    ''' the factory, is shown as a warning.
    ''' </summary>
    Private Sub cmdConnectionBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdConnectionBrowse.Click

        Dim strDatabaseName As String = txtConnection.Text
        Dim strUserName As String = txtUserName.Text
        Dim strPassword As String = txtPassword.Text

        Try

            Dim oConnectionConfig As New DbValConnectionConfig(GetDatabaseType(), strDatabaseName, txtWorkgroup.Text, strUserName, strPassword, Nothing)
            ' The connection is created only to drive its Browse dialog, and Using disposes it
            ' once the dialog returns.
            Using dbValConnection As IDbValConnection = DbValConnectionFactory.Create(oConnectionConfig)
                If (DialogResult.OK = dbValConnection.Browse(Me, strDatabaseName, strUserName, strPassword, m_strBrowseSelectedTable)) Then
                    txtConnection.Text = strDatabaseName
                    txtUserName.Text = strUserName
                    txtPassword.Text = strPassword

                    ' When ClearOnPasswordChange is True, the browsed table name goes into
                    ' cboTables. Otherwise the table setting cache is emptied so a snapshot taken
                    ' for the previous database is not restored.
                    If ClearOnPasswordChange Then
                        cboTables.Text = m_strBrowseSelectedTable
                    Else
                        m_oTableSettingCache.Clear()
                    End If

                End If
            End Using
        Catch oEx As Exception

            MessageBox.Show(oEx.Message, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub

    ''' <summary>
    ''' Seeds the file dialog from the current workgroup text. For "C:\data\sys.mdw" the last four
    ''' characters are ".mdw", so the folder is "C:\data" and the file is preselected. For "C:\data"
    ''' they are "data", so the whole text is used as the folder. An empty box starts in "C:\", and
    ''' a chosen file marks the form modified.
    ''' </summary>
    Private Sub cmdWorkgroupBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWorkgroupBrowse.Click

        Dim strInitialFolder As String
        Dim strFileName As String
        Dim strExtension As String

        Using dlg As New OpenFileDialog

            dlg.CheckFileExists = True
            dlg.CheckPathExists = True
            dlg.ShowReadOnly = False
            dlg.Filter = String.Format("{0} (*.mda;*.mdw)|*.mda;*.mdw|{1} (*.*)|*.*", My.Resources.strWorkgroupFiles, My.Resources.strAllFiles)

            strFileName = txtWorkgroup.Text

            If Not String.IsNullOrEmpty(strFileName) Then

                ' LCase makes an upper-case ".MDW" match as well.
                strExtension = LCase(Strings.Right(strFileName, 4))

                If strExtension = ".mda" Or strExtension = ".mdw" Then
                    strInitialFolder = IO.Path.GetDirectoryName(strFileName)
                    dlg.FileName = strFileName
                    If Not String.IsNullOrEmpty(strInitialFolder) Then
                        dlg.InitialDirectory = strInitialFolder
                    End If
                Else
                    dlg.FileName = String.Empty
                    dlg.InitialDirectory = strFileName
                End If

            Else
                dlg.FileName = String.Empty
                ' A new dialog has no initial directory, so this branch falls back to the root of
                ' drive C.
                If String.IsNullOrEmpty(dlg.InitialDirectory) Then
                    dlg.InitialDirectory = "C:\"
                End If
            End If

            If DialogResult.OK = dlg.ShowDialog(Me) Then
                txtWorkgroup.Text = dlg.FileName
                dlg.InitialDirectory = IO.Path.GetDirectoryName(dlg.FileName)
                cmdApply.Enabled = True
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Reverses SetDatabaseType by combo position. No selection (index -1) or any further item
    ''' yields DorvolinDbTypeUnknown.
    ''' </summary>
    Private Function GetDatabaseType() As DorvolinDbType

        Select Case cboDatabaseTypes.SelectedIndex
            Case 0
                Return DorvolinDbType.DorvolinDbTypeAccess
            Case 1
                Return DorvolinDbType.DorvolinDbTypeODBC
            Case 2
                Return DorvolinDbType.DorvolinDbTypeSharePoint
            Case Else
                Return DorvolinDbType.DorvolinDbTypeUnknown
        End Select

    End Function

    Private Sub optCacheWorkstationResults_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optCacheWorkstationResults.CheckedChanged
        SetWorkstationControlEnabledStates()
        cmdApply.Enabled = True
    End Sub
    ''' <summary>
    ''' The count spinner and the discard check box follow the caching radio. The period label and
    ''' spinner need both caching on and the discard box checked. For example, with caching on and
    ''' discard off, only the count spinner and the check box are usable.
    ''' </summary>
    Private Sub SetWorkstationControlEnabledStates()

        lblNumCacheResultsPerWorkstation.Enabled = optCacheWorkstationResults.Checked
        numCachedResultsPerWorkstationUpDown.Enabled = optCacheWorkstationResults.Checked

        chkDiscardCachedResultsAfterPeriod.Enabled = optCacheWorkstationResults.Checked

        lblDiscardCachedResultsAfterPeriod.Enabled = (optCacheWorkstationResults.Checked And chkDiscardCachedResultsAfterPeriod.Checked)
        discardCachedResultsAfterPeriodUpDown.Enabled = (optCacheWorkstationResults.Checked And chkDiscardCachedResultsAfterPeriod.Checked)

    End Sub
    Private Sub optDirectDBConnect_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDirectDBConnect.CheckedChanged
        SetKCNServerControlEnabledStates()
        cmdApply.Enabled = True
    End Sub
    Private Sub optNoCacheACIServerResults_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optNoCacheACIServerResults.CheckedChanged
        SetKCNServerControlEnabledStates()
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Throws InvalidOperationException when the connection box is empty. Otherwise it discards
    ''' m_oValidation and everything it held, then opens a connection from the current text boxes.
    ''' Callers load tables afterwards with OnUpdateTables.
    ''' </summary>
    Private Sub OpenDatabase()

        Dim strDatabaseName As String
        Dim eDatabaseType As DorvolinDbType

        strDatabaseName = txtConnection.Text

        If String.IsNullOrEmpty(strDatabaseName) Then
            Throw New InvalidOperationException("No connection string")
        End If

        'Create clean database object by releasing and recreating the 
        'database object.
        m_oValidation.Dispose()
        m_oValidation = New DbValidation

        eDatabaseType = GetDatabaseType()

        'To ensure a successful connection we need set only the name and
        'the type of database in the validation object. This will be enough
        'information for the Connect method to prompt the user for the rest.
        m_oValidation.Name = txtName.Text

        ' Built from the text boxes rather than from Config, so it connects with the unsaved edits
        ' on the Database tab.
        Dim oConnectionConfig As New DbValConnectionConfig(eDatabaseType, txtConnection.Text, txtWorkgroup.Text, txtUserName.Text, txtPassword.Text, Nothing)
        oConnectionConfig.SetupDataName = txtName.Text

        'The validation object will open the database but won't load a table or columns
        m_oValidation.OpenConnection(oConnectionConfig)

    End Sub

    ''' <summary>
    ''' Picks the empty-connection message for the selected type. With no type selected
    ''' (DorvolinDbTypeUnknown) it throws, and databaseTabPage_Validating calls it before any other
    ''' check.
    ''' </summary>
    Private ReadOnly Property NoConnectionMessage() As String
        Get

            Select Case GetDatabaseType()

                Case DorvolinDbType.DorvolinDbTypeAccess
                    Return My.Resources.strNoAccessConnection
                Case DorvolinDbType.DorvolinDbTypeODBC
                    Return My.Resources.strNoODBCConnection
                Case DorvolinDbType.DorvolinDbTypeSharePoint
                    Return My.Resources.NoSharePointConnection
                Case Else
                    Throw New InvalidOperationException("DatabaseType is not DorvolinDbTypeAccess or DorvolinDbTypeODBC")
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Provider name that LoadData and databaseTabPage_Validating look for in exception messages to
    ''' swap in the strAccess2010Missing text.
    ''' </summary>
    Public Const strACE2010Driver As String = "Microsoft.ACE.OLEDB.12.0"

    ''' <summary>
    ''' Resets the table label for the database type, loads the lookup table if none is loaded yet,
    ''' and refills cboTables with it selected. TableNotInDatabaseException and
    ''' ColumnNotFoundException from LoadLookupTable are ignored, which leaves no lookup table.
    ''' Other exceptions reach the caller.
    ''' </summary>
    Private Sub OnUpdateTables()

        Dim strLookupTableName As String
        Dim oLookupTable As DbValTable
        Dim eType As DorvolinDbType = GetDatabaseType()

        If (eType <> DorvolinDbType.DorvolinDbTypeSharePoint) Then
            ' ApplyResources puts back the designer's localized label text, undoing the SharePoint
            ' text if the type was switched away from it.
            Dim ComponentResourceManager As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DbvProp))
            ComponentResourceManager.ApplyResources(Me.lblValidateTable, "lblValidateTable")
        Else
            Me.lblValidateTable.Text = My.Resources.SharePointValidateTableText
        End If


        strLookupTableName = String.Empty

        oLookupTable = m_oValidation.LookupTable
        If oLookupTable Is Nothing Then
            Try
                m_oValidation.LoadLookupTable()
            Catch oTableErr As TableNotInDatabaseException
            Catch oColumnErr As ColumnNotFoundException
            End Try
            oLookupTable = m_oValidation.LookupTable
        End If

        If Not oLookupTable Is Nothing Then
            strLookupTableName = oLookupTable.Name
        End If

        ' For example, if a browse picked "Orders" and no lookup table is loaded, the combo is
        ' filled with "Orders" as its text.
        If String.IsNullOrEmpty(strLookupTableName) Then
            strLookupTableName = m_strBrowseSelectedTable
        End If

        LoadComboBox(cboTables, m_oValidation.Tables.Values, strLookupTableName)

    End Sub
    ''' <summary>
    ''' Loads the lookup table's columns on first use and lists them in cboColumns with MatchColumn
    ''' selected. It then binds the grid to the same collection through a BindingSource, so the grid
    ''' and the combo show the DbValColumn objects that SaveTableSettingsTab and the validation
    ''' handlers later read.
    ''' </summary>
    Private Sub OnUpdateMatchColumns()

        Dim oTable As DbValTable
        cboColumns.Items.Clear()
        oTable = m_oValidation.LookupTable

        If Not oTable Is Nothing Then
            If oTable.Columns.Count = 0 Then
                m_oValidation.Connection.LoadColumns(oTable)
            End If
            LoadComboBox(cboColumns, oTable.Columns.Values, oTable.MatchColumn)
            Dim binding As New BindingSource
            binding.DataSource = oTable.Columns.Values
            databaseColumnDataGridView.DataSource = binding
        End If
        ' Runs even when there is no lookup table, so no grid cell stays selected.
        databaseColumnDataGridView.CurrentCell = Nothing 'to deselect any currently selected cell

    End Sub
    ''' <summary>
    ''' There are three outcomes. With no lookup table loaded, the new table is taken without
    ''' asking. Picking the table already loaded only rewrites its name. Any other change, including
    ''' clearing the selection, asks strOkToChangeDb first. Yes switches the lookup table and drops
    ''' the remembered grid row from the old table; No puts the old name back.
    ''' </summary>
    Private Sub cboTables_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboTables.SelectedIndexChanged

        Dim bOk As Boolean = True
        Dim bChanged As Boolean = True
        Dim strLookupTable As String
        Dim oLookupTable As DbValTable
        Dim oResponse As DialogResult

        oLookupTable = m_oValidation.LookupTable

        If oLookupTable Is Nothing Then

            bChanged = False

        ElseIf cboTables.SelectedIndex >= 0 Then

            strLookupTable = cboTables.Text
            If oLookupTable.Name = strLookupTable Then
                bChanged = False
                bOk = False
            End If
        End If

        If bChanged Then
            oResponse = MessageBox.Show(My.Resources.strOkToChangeDb, My.Resources.strDatabaseValidation, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            bOk = oResponse = DialogResult.Yes
        End If

        If bOk Then

            'The Sender is no longer looking at the same
            'lookup table so the mapping is out of date
            m_strBrowseSelectedTable = Nothing
            OnUpdateLookupTable()
            cmdApply.Enabled = True
            'Reset the databaseColumnSelectedRow
            If Not databaseColumnSelectedRow Is Nothing Then
                databaseColumnSelectedRow.Dispose()

            End If
            databaseColumnSelectedRow = Nothing
        Else
            'The user decided not to change the lookup table
            'Set it back to what it was
            cboTables.Text = m_oValidation.LookupTable.Name

        End If


    End Sub
    ''' <summary>
    ''' Resolves the combo text against Tables by name, or clears the lookup table when nothing is
    ''' selected. It then refreshes the match columns and the grid for the result.
    ''' </summary>
    Private Sub OnUpdateLookupTable()
        With m_oValidation
            If cboTables.SelectedIndex < 0 Then
                .LookupTable = Nothing
            Else
                .LookupTable = .Tables.Item(cboTables.Text)
            End If
        End With
        OnUpdateMatchColumns()
    End Sub

    ''' <summary>
    ''' Hiding the grid keeps the mappings; SaveTableSettingsTab removes them only when auto-fill is
    ''' saved as off.
    ''' </summary>
    Private Sub chkAutoFill_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkAutoFill.CheckStateChanged

        databaseColumnDataGridView.Visible = chkAutoFill.Checked
        'Reset the datagridview selection
        databaseColumnDataGridView.CurrentCell = Nothing

        cmdApply.Enabled = True

    End Sub
    ''' <summary>
    ''' Returns zero when no lookup table is set, otherwise the lookup table's column count.
    ''' </summary>
    Private Function GetColumnCount() As Integer
        Dim oLookupTable As DbValTable

        oLookupTable = m_oValidation.LookupTable

        If oLookupTable Is Nothing Then Return 0 Else Return oLookupTable.Columns.Count
    End Function

    ''' <summary>
    ''' Setting DialogResult to None replaces the result the button requested, which keeps the modal
    ''' dialog open when validation failed so the error can be corrected in place.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If SaveData() Then
            Me.DialogResult = DialogResult.OK
        Else
            Me.DialogResult = DialogResult.None
        End If

    End Sub

    ''' <summary>
    ''' Prompts only when Apply is enabled, that is when there are unsaved edits. Yes saves, and a
    ''' failed save keeps the dialog open. No leaves the edits unsaved. Cancel keeps the dialog
    ''' open.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        If cmdApply.Enabled Then
            Select Case MessageBox.Show(My.Resources.strCancelSave, My.Resources.strDatabaseValidation, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                Case DialogResult.Yes
                    If Not SaveData() Then
                        Me.DialogResult = DialogResult.None
                    End If
                Case DialogResult.Cancel
                    Me.DialogResult = DialogResult.None
            End Select
        End If
    End Sub

    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
        SaveData()
    End Sub

    ''' <summary>
    ''' ValidationConstraints.None runs the Validating handlers of every child, including controls
    ''' on tab pages that are not showing. When all pass it returns True, writing data only if Apply
    ''' is enabled. The tab saves must all finish before StoreSetupData serializes m_oValidation.
    ''' </summary>
    Private Function SaveData() As Boolean

        If ValidateChildren(ValidationConstraints.None) Then

            If cmdApply.Enabled Then

                SaveDatabaseTab()
                SaveTableSettingsTab()
                SaveOptionsTab()
                SaveWorkstationTab()
                SaveACIServerTab()
                StoreSetupData()
                cmdApply.Enabled = False
            End If
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The type is read from the combo. The workgroup file is kept only for DorvolinDbTypeAccess
    ''' and blanked for every other type.
    ''' </summary>
    Private Sub SaveDatabaseTab()

        With m_oValidation.Config

            .DatabaseType = GetDatabaseType() 'save database type

            .Name = txtConnection.Text

            If .DatabaseType = DorvolinDbType.DorvolinDbTypeAccess Then
                .WorkgroupFilename = txtWorkgroup.Text
            Else
                .WorkgroupFilename = ""
            End If

            .UserName = txtUserName.Text
            .Password = txtPassword.Text

        End With

    End Sub

    ''' <summary>
    ''' The lookup table is resolved by exact key; a typed name that is not in Tables stores Nothing
    ''' and skips the match column. With auto-fill off, every lookup column's mapping is removed, so
    ''' saving with auto-fill off discards the mappings made in the grid.
    ''' </summary>
    Private Sub SaveTableSettingsTab()

        Dim strTable As String
        With m_oValidation

            .InputIndexField = cboIndexFields.Text
            strTable = cboTables.Text
            If .Tables.ContainsKey(strTable) Then
                .LookupTable = .Tables(strTable)
            Else
                .LookupTable = Nothing
            End If

            If Not .LookupTable Is Nothing Then
                .LookupTable.MatchColumn = cboColumns.Text
            End If

        End With

        m_oValidation.AutoFill = chkAutoFill.Checked

        'Save Mappings
        Dim column As DbValColumn
        If Not chkAutoFill.Checked Then
            For Each column In m_oValidation.LookupTable.Columns.Values
                column.RemoveMapping()
            Next
        End If

    End Sub

    ''' <summary>
    ''' If no radio in a group is checked, the stored value is left as it was. The check boxes are
    ''' read through CheckState, so Indeterminate (2) counts as set just like Checked (1), and only
    ''' Unchecked (0) gives False.
    ''' </summary>
    Private Sub SaveOptionsTab()

        If optDocumentPreprocess.Checked Then
            m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValDocumentPreProcess
        ElseIf optFieldPreprocess.Checked Then
            m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValFieldPreProcess
        ElseIf optFieldPostprocess.Checked Then
            m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValFieldPostProcess
        ElseIf optDocumentPostprocess.Checked Then
            m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValDocumentPostProcess
        ElseIf optScriptDriven.Checked Then
            m_oValidation.Trigger = DorvolinDbValTrigger.DorvolinDbValTriggerNone
        End If

        If optNoMatchRemain.Checked Then
            m_oValidation.NoMatchBehavior = DorvolinDbValNoMatch.DorvolinDbValNoMatchRemainOnField
        ElseIf optNoMatchContinue.Checked Then
            m_oValidation.NoMatchBehavior = DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue
        End If

        If optMultipleRemain.Checked Then
            m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchRemainOnField
        ElseIf optMultipleContinue.Checked Then
            m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchContinue
        ElseIf optMultipleChoose.Checked Then
            m_oValidation.MultipleMatchBehavior = DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchChoose
        End If

        m_oValidation.NeverOverwrite = (CInt(chkNeverOverwrite.CheckState) <> 0)
        m_oValidation.ApplyToVerification = (CInt(chkVerificationInValidation.CheckState) <> 0)
        m_oValidation.FatalErrorToQC = (CInt(chkFatalErrorToQC.CheckState) <> 0)

    End Sub

    ''' <summary>
    ''' Serializes m_oValidation into CustomStorageString. RuntimeEventsCaught gets a fixed value
    ''' for each of the four process triggers and 0 for DorvolinDbValTriggerNone or any other value.
    ''' Apply is called last, after every property has been set.
    ''' </summary>
    Private Sub StoreSetupData()

        m_oSetupData.Name = txtName.Text

        m_oSetupData.CustomStorageString = m_oValidation.Store

        Select Case m_oValidation.Trigger
            Case DorvolinDbValTrigger.DorvolinDbValDocumentPreProcess
                m_oSetupData.RuntimeEventsCaught = 35
            Case DorvolinDbValTrigger.DorvolinDbValDocumentPostProcess
                m_oSetupData.RuntimeEventsCaught = 49
            Case DorvolinDbValTrigger.DorvolinDbValFieldPreProcess
                m_oSetupData.RuntimeEventsCaught = 37
            Case DorvolinDbValTrigger.DorvolinDbValFieldPostProcess
                m_oSetupData.RuntimeEventsCaught = 41
            Case Else
                m_oSetupData.RuntimeEventsCaught = 0
        End Select

        m_oSetupData.Apply()

    End Sub
    ''' <summary>
    ''' Apply is enabled only while a name is present. txtName_Validating separately blocks saving
    ''' an empty name.
    ''' </summary>
    Private Sub txtName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtName.TextChanged
        cmdApply.Enabled = txtName.Text.Length > 0
    End Sub
    ''' <summary>
    ''' Returns at once when the combo already matches Config.DatabaseType, which also absorbs the
    ''' re-entry caused by SetDatabaseType below and during loading. With no connection name
    ''' configured, the switch needs no confirmation. OkToChangeDb replaces m_oValidation, so the
    ''' new type is written to the new object's Config after that call.
    ''' </summary>
    Private Sub cboDatabaseTypes_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDatabaseTypes.SelectedIndexChanged

        Dim eSelectedDatabaseType As DorvolinDbType

        If GetDatabaseType() = m_oValidation.Config.DatabaseType Then Exit Sub

        If String.IsNullOrEmpty(m_oValidation.Config.Name) OrElse OkToChangeDb() Then

            eSelectedDatabaseType = GetDatabaseType()
            m_oValidation.Config.DatabaseType = eSelectedDatabaseType
            OnUpdateDatabaseType(eSelectedDatabaseType)
            SetKCNServerControlEnabledStates()
            cmdApply.Enabled = True

        Else

            'The user decided not to change databases
            'set the cboDatabaseTypes.SelectedIndex to the previous DatabaseType
            SetDatabaseType(m_oValidation.Config.DatabaseType)

        End If

    End Sub

    ''' <summary>
    ''' With a document or field preprocess trigger, the "remain on field" choices are disabled and
    ''' moved off: no match switches to continue, and a checked multiple-match remain becomes
    ''' choose. Other triggers re-enable both remain radios without changing the selection.
    ''' </summary>
    Private Sub OnUpdateTrigger()
        Dim bEnabled As Boolean

        bEnabled = Not (optDocumentPreprocess.Checked Or optFieldPreprocess.Checked)

        optNoMatchRemain.Enabled = bEnabled
        optMultipleRemain.Enabled = bEnabled

        If Not bEnabled Then
            optNoMatchContinue.Checked = True
            If optMultipleRemain.Checked Then optMultipleChoose.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Both connection boxes go through OnDbChange. The old value passed in is the one stored in
    ''' Config, not the box's previous text.
    ''' </summary>
    Private Sub txtConnection_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConnection.TextChanged
        OnDbChange(txtConnection, m_oValidation.Config.Name)
    End Sub

    Private Sub txtWorkgroup_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtWorkgroup.TextChanged
        OnDbChange(txtWorkgroup, m_oValidation.Config.WorkgroupFilename)
    End Sub

    ''' <summary>
    ''' The credential boxes go through OnCredentialChanged, which behaves differently depending on
    ''' ClearOnPasswordChange.
    ''' </summary>
    Private Sub txtUserName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUserName.TextChanged
        OnCredentialChanged(txtUserName, m_oValidation.Config.UserName)
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        OnCredentialChanged(txtPassword, m_oValidation.Config.Password)
    End Sub
    ''' <summary>
    ''' Shared by all instances, so the configuration is read once and later dialogs reuse the first
    ''' answer.
    ''' </summary>
    Shared m_bClearOnPasswordChange As Nullable(Of Boolean)
    ''' <summary>
    ''' Defaults to True. It becomes False only when the DBValidation element exists and its
    ''' ClearMappingOnCredentialsChanged attribute equals "0"; a value of "1", or no DBValidation
    ''' element at all, gives True.
    ''' </summary>
    Private ReadOnly Property ClearOnPasswordChange() As Boolean
        Get
            If Not m_bClearOnPasswordChange.HasValue Then
                m_bClearOnPasswordChange = True
                Dim clsConfig As New clsConfig()
                Dim rootElement As New DataElement()
                Dim oDbValidationElement As New DataElement()
                rootElement.SetXmlString(clsConfig.ConfigXml)
                oDbValidationElement = rootElement.FindSingleChildElementByName("DBValidation")
                If Not oDbValidationElement.IsNull Then
                    m_bClearOnPasswordChange = oDbValidationElement.GetStringAttribute("ClearMappingOnCredentialsChanged") <> "0"
                End If
            End If
            Return m_bClearOnPasswordChange.Value
        End Get
    End Property
    ''' <summary>
    ''' Snapshot of the index field, table, match column, auto-fill flag and column mappings. It is
    ''' taken before a credential change drops the connection and restored after the Database tab
    ''' reconnects, and it can also come from the stored configuration in LoadData.
    ''' </summary>
    Private m_oTableSettingCache As New TableSettingCache
    ''' <summary>
    ''' Ignores a value that the refilled combo does not list, so a cached name missing from the new
    ''' database leaves the selection as it is.
    ''' </summary>
    Private Sub RestoreComboBox(ByVal cb As ComboBox, ByVal value As String)
        If cb.Items.Contains(value) Then
            cb.Text = value
        End If
    End Sub
    ''' <summary>
    ''' Runs after a reconnect, and only when mappings survive credential changes. It restores the
    ''' three selections, rebinds the grid to the lookup table's columns and reapplies each cached
    ''' index field to the column with the same name; cached names with no matching column are
    ''' skipped. The cache is then emptied so it is applied once.
    ''' </summary>
    Private Sub RestoreTableMappingFromCache()
        If ClearOnPasswordChange Then Exit Sub
        If m_oTableSettingCache.HasData Then
            RestoreComboBox(cboIndexFields, m_oTableSettingCache.IndexFieldName)
            RestoreComboBox(cboTables, m_oTableSettingCache.TableName)
            RestoreComboBox(cboColumns, m_oTableSettingCache.ColumnName)

            Dim lookup As DbValTable = m_oValidation.LookupTable
            If m_oTableSettingCache.AutoFill AndAlso lookup IsNot Nothing Then
                chkAutoFill.Checked = True

                Dim binding As New BindingSource
                binding.DataSource = lookup.Columns.Values
                databaseColumnDataGridView.DataSource = binding

                If m_oTableSettingCache.AutoIndexFields.Count > 0 Then
                    ' For example, an entry "CustNo" to "CustomerId" sets IndexField on the column
                    ' named CustNo, if the new table has such a column.
                    For Each oMapping As KeyValuePair(Of String, String) In m_oTableSettingCache.AutoIndexFields
                        If databaseColumnDataGridView.DataSource IsNot Nothing Then
                            Dim bindingDataSource As BindingSource = CType(databaseColumnDataGridView.DataSource, BindingSource)
                            Dim value As ICollection(Of DbValColumn) = CType(bindingDataSource.DataSource, ICollection(Of DbValColumn))
                            For Each oColumn As DbValColumn In value
                                If oColumn.Name = oMapping.Key Then
                                    oColumn.IndexField = oMapping.Value
                                End If
                            Next
                        End If
                    Next
                End If
            End If

            m_oTableSettingCache.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Copies the current selections and mapped columns from the controls into the cache. It
    ''' returns early when the cache already holds data, so later credential edits keep the first
    ''' snapshot instead of overwriting it with emptied controls.
    ''' </summary>
    Private Sub BackupTableMappingToCache()
        If ClearOnPasswordChange Then Exit Sub
        If m_oTableSettingCache.HasData Then Exit Sub

        m_oTableSettingCache.IndexFieldName = cboIndexFields.Text
        m_oTableSettingCache.TableName = cboTables.Text
        m_oTableSettingCache.ColumnName = cboColumns.Text
        m_oTableSettingCache.AutoFill = chkAutoFill.Checked

        If databaseColumnDataGridView.DataSource IsNot Nothing Then

            Dim bindingDataSource As BindingSource = CType(databaseColumnDataGridView.DataSource, BindingSource)
            Dim value As ICollection(Of DbValColumn) = CType(bindingDataSource.DataSource, ICollection(Of DbValColumn))
            For Each oColumn As DbValColumn In value
                If oColumn.IsMapped Then
                    ' The indexer adds or overwrites by column name, so each column leaves at most
                    ' one entry.
                    m_oTableSettingCache.AutoIndexFields.Item(oColumn.Name) = oColumn.IndexField
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' With ClearOnPasswordChange True, it behaves like OnDbChange: a real change while connected
    ''' needs confirmation or is reverted. Otherwise the connection is dropped without asking; the
    ''' current table settings are backed up first, and then LoadTables and OnUpdateLookupTable
    ''' refresh the table controls for the new, unconnected object.
    ''' </summary>
    Private Sub OnCredentialChanged(ByRef txtChanged As TextBox, ByRef strOldValue As String)
        If ClearOnPasswordChange Then
            If Me.Visible AndAlso m_oValidation.Connection.IsValid AndAlso txtChanged.Text <> strOldValue Then
                If OkToChangeDb() Then
                    cmdApply.Enabled = True
                Else
                    txtChanged.Text = strOldValue
                End If
            Else
                cmdApply.Enabled = True
            End If
        Else
            If Me.Visible AndAlso m_oValidation.Connection.IsValid AndAlso txtChanged.Text <> strOldValue Then
                m_oValidation.Dispose()
                m_oValidation = New DbValidation
                ' Must run before LoadTables, which empties cboTables and cboColumns, the controls
                ' the backup reads, when the new object has no tables.
                BackupTableMappingToCache()
                LoadTables()
                OnUpdateLookupTable()
            Else
                cmdApply.Enabled = True
            End If
        End If
        ' "C:\db\Orders.MDB" lower-cases to end in ".mdb" and enables the workgroup controls.
        ' "C:\db\Orders.accdb" or a data source name disables them.
        Dim bEnabled = txtConnection.Text.ToLower().EndsWith(".mdb")
        cmdWorkgroupBrowse.Enabled = bEnabled
        txtWorkgroup.Enabled = bEnabled
        lblWorkgroup.Enabled = bEnabled
    End Sub

    ''' <summary>
    ''' Asks before discarding a connection only when the form is visible, a connection is valid and
    ''' the text really differs from Config. Declining writes the old value back; the TextChanged
    ''' this raises finds no difference and only enables Apply.
    ''' </summary>
    Private Sub OnDbChange(ByRef txtChanged As TextBox, ByRef strOldValue As String)
        If Me.Visible AndAlso m_oValidation.Connection.IsValid AndAlso txtChanged.Text <> strOldValue Then
            If OkToChangeDb() Then
                cmdApply.Enabled = True
            Else
                txtChanged.Text = strOldValue
            End If
        Else
            cmdApply.Enabled = True
        End If
        Dim bEnabled = txtConnection.Text.ToLower().EndsWith(".mdb")
        cmdWorkgroupBrowse.Enabled = bEnabled
        txtWorkgroup.Enabled = bEnabled
        lblWorkgroup.Enabled = bEnabled

    End Sub

    ''' <summary>
    ''' On Yes it replaces m_oValidation with a new object and refreshes the table controls through
    ''' LoadTables and OnUpdateLookupTable, so callers must read the field again. On No nothing
    ''' changes.
    ''' </summary>
    Private Function OkToChangeDb() As Boolean

        If MessageBox.Show(My.Resources.strOkToChangeDb, My.Resources.strDatabaseValidation, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            'The database has been changed
            'Free the validation object and recreate it
            m_oValidation.Dispose()
            m_oValidation = New DbValidation
            LoadTables()
            OnUpdateLookupTable()
            'Must be run after LoadTables
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub cboIndexFields_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboIndexFields.SelectedIndexChanged
        cmdApply.Enabled = True
    End Sub

    Private Sub cboColumns_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboColumns.SelectedIndexChanged
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Each trigger handler acts only when its radio becomes checked, so the radio being unchecked
    ''' does not run OnUpdateTrigger a second time.
    ''' </summary>
    Private Sub optDocumentPreprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDocumentPreprocess.CheckedChanged
        If optDocumentPreprocess.Checked Then
            OnUpdateTrigger()
            cmdApply.Enabled = True
        End If
    End Sub

    Private Sub optFieldPreprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optFieldPreprocess.CheckedChanged
        If optFieldPreprocess.Checked Then
            OnUpdateTrigger()
            cmdApply.Enabled = True
        End If
    End Sub

    Private Sub optFieldPostprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optFieldPostprocess.CheckedChanged
        If optFieldPostprocess.Checked Then
            OnUpdateTrigger()
            cmdApply.Enabled = True
        End If
    End Sub

    Private Sub optDocumentPostprocess_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDocumentPostprocess.CheckedChanged
        If optDocumentPostprocess.Checked Then
            OnUpdateTrigger()
            cmdApply.Enabled = True
        End If
    End Sub


    Private Sub optScriptDriven_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optScriptDriven.CheckedChanged
        If optScriptDriven.Checked Then
            OnUpdateTrigger()
            cmdApply.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shared handler: a change to any of these options only marks the form modified.
    ''' </summary>
    Private Sub chkNeverOverwrite_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkFatalErrorToQC.CheckedChanged, chkVerificationInValidation.CheckedChanged, chkNeverOverwrite.CheckedChanged, optMultipleChoose.CheckedChanged, optMultipleContinue.CheckedChanged, optMultipleRemain.CheckedChanged, optNoMatchContinue.CheckedChanged, optNoMatchRemain.CheckedChanged, chkDiscardCachedAPIResultsAfterTime.CheckedChanged
        cmdApply.Enabled = True
    End Sub


    ''' <summary>
    ''' The help topic is a fixed base id plus the selected tab index, so each tab opens its own
    ''' topic.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
        Help.ShowAdmin(156673 + tabDatabase.SelectedIndex)
    End Sub

    ''' <summary>
    ''' F1 falls back to the Help button's topic when nothing else handled the request.
    ''' </summary>
    Protected Overrides Sub OnHelpRequested(ByVal hevent As System.Windows.Forms.HelpEventArgs)
        MyBase.OnHelpRequested(hevent)
        If Not hevent.Handled Then
            cmdHelp.PerformClick()
            hevent.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Restores the workstation cache settings. The timeout is copied only when it is positive;
    ''' otherwise the spinner keeps its designer value. Setting NumericUpDown.Value outside Minimum
    ''' to Maximum throws ArgumentOutOfRangeException, so a stored count must fit the spinner's
    ''' range.
    ''' </summary>
    Private Sub LoadWorkstationTab()

        If m_oValidation.WorkstationCacheEnabled = True Then
            optCacheWorkstationResults.Checked = True
        Else
            optNoCacheWorkstationResults.Checked = True
        End If

        ' CInt(True) is -1 in Visual Basic; Math.Abs makes that 1, which converts back to True,
        ' while False gives 0.
        chkDiscardCachedResultsAfterPeriod.Checked = Math.Abs(CInt(m_oValidation.WorkstationCacheUserDefinedTimeout))
        numCachedResultsPerWorkstationUpDown.Value = m_oValidation.WorkstationCacheResults
        If m_oValidation.WorkstationCacheTimeout > 0 Then
            discardCachedResultsAfterPeriodUpDown.Value = m_oValidation.WorkstationCacheTimeout
        End If

        SetWorkstationControlEnabledStates()

    End Sub
    ''' <summary>
    ''' Remote with service caching checks both the service radio and the cache radio. Remote
    ''' without caching checks only the service radio and leaves the cache radios as designed.
    ''' Anything else selects the direct connection. The check box uses the same Abs(CInt())
    ''' conversion as the workstation tab.
    ''' </summary>
    Private Sub LoadKCNServerTab()

        If m_oValidation.Config.ConnectRemotely = True And m_oValidation.ServiceCacheEnabled = True Then
            optDBConnectThruACI.Checked = True
            optCacheACIServerResults.Checked = True
        ElseIf m_oValidation.Config.ConnectRemotely = True Then
            optDBConnectThruACI.Checked = True
        Else
            optDirectDBConnect.Checked = True
        End If

        If m_oValidation.ServiceCacheTimeout > 0 Then
            discardCachedAPIResultsAfterTimeUpDown.Value = m_oValidation.ServiceCacheTimeout
        End If

        numResultsPerACIServiceUpDown.Value = m_oValidation.ServiceCacheResults

        chkDiscardCachedAPIResultsAfterTime.Checked = Math.Abs(CInt(m_oValidation.ServiceCacheUserDefinedTimeout))

        SetKCNServerControlEnabledStates()

    End Sub

    ''' <summary>
    ''' The spinner values and flags are saved whether or not their controls are currently enabled.
    ''' </summary>
    Private Sub SaveWorkstationTab()

        m_oValidation.WorkstationCacheTimeout = Convert.ToInt32(discardCachedResultsAfterPeriodUpDown.Value)
        m_oValidation.WorkstationCacheResults = Convert.ToInt32(numCachedResultsPerWorkstationUpDown.Value)

        m_oValidation.WorkstationCacheEnabled = optCacheWorkstationResults.Checked

        m_oValidation.WorkstationCacheUserDefinedTimeout = chkDiscardCachedResultsAfterPeriod.Checked

    End Sub

    ''' <summary>
    ''' ConnectRemotely follows the service radio even when fraACIServer is disabled, and the cache
    ''' values are saved regardless of their enabled state.
    ''' </summary>
    Private Sub SaveACIServerTab()

        m_oValidation.Config.ConnectRemotely = optDBConnectThruACI.Checked
        m_oValidation.ServiceCacheTimeout = Convert.ToInt32(discardCachedAPIResultsAfterTimeUpDown.Value)
        m_oValidation.ServiceCacheUserDefinedTimeout = chkDiscardCachedAPIResultsAfterTime.Checked
        m_oValidation.ServiceCacheResults = Convert.ToInt32(numResultsPerACIServiceUpDown.Value)
        m_oValidation.ServiceCacheEnabled = optCacheACIServerResults.Checked

    End Sub

    ''' <summary>
    ''' Returns True only when the configuration XML has a Services/ACIS/Service element whose Key
    ''' attribute equals "ACIS\ACI Service". A missing element or any other key gives False.
    ''' </summary>
    Function ACIServerPresent() As Boolean

        Dim oConfig As clsConfig
        Dim oConfigElement As New DataElement
        Dim oNewElement As New DataElement

        oConfig = New clsConfig
        oConfigElement.SetXmlString(oConfig.ConfigXml)

        oNewElement = oConfigElement.FindSingleChildElementByName("Services/ACIS/Service")

        If Not oNewElement.IsNull() Then
            If oNewElement.GetStringAttribute("Key", String.Empty) = "ACIS\ACI Service" Then
                Return True
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Any edit begun in a grid cell marks the form modified, before the value is committed.
    ''' </summary>
    Private Sub databaseColumnDataGridView_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles databaseColumnDataGridView.CurrentCellDirtyStateChanged
        cmdApply.Enabled = True
    End Sub

    Private Sub chkDiscardCachedAPIResultsAfterTime_CheckedChanged(sender As Object, e As EventArgs) Handles chkDiscardCachedAPIResultsAfterTime.CheckedChanged
        SetKCNServerControlEnabledStates()
        cmdApply.Enabled = True
    End Sub

    Private Sub chkDiscardCachedResultsAfterPeriod_CheckedChanged(sender As Object, e As EventArgs) Handles chkDiscardCachedResultsAfterPeriod.CheckedChanged
        SetWorkstationControlEnabledStates()
        cmdApply.Enabled = True
    End Sub

    ''' <summary>
    ''' The outer frame needs the service present and a type other than DorvolinDbTypeSharePoint.
    ''' The inner controls then cascade: the cache radios need the service radio, the count controls
    ''' also need caching, and the discard period controls also need the discard box. While
    ''' fraACIServer is disabled, all of them are unusable regardless of their own Enabled values.
    ''' </summary>
    Private Sub SetKCNServerControlEnabledStates()

        fraACIServer.Enabled = m_bACIServerActive And Not (GetDatabaseType() = DorvolinDbType.DorvolinDbTypeSharePoint)

        fraACICacheOptions.Enabled = optDBConnectThruACI.Checked
        optNoCacheACIServerResults.Enabled = optDBConnectThruACI.Checked
        optCacheACIServerResults.Enabled = optDBConnectThruACI.Checked

        lblNumResultsPerACIService.Enabled = (optDBConnectThruACI.Checked AndAlso optCacheACIServerResults.Checked)
        numResultsPerACIServiceUpDown.Enabled = (optDBConnectThruACI.Checked AndAlso optCacheACIServerResults.Checked)
        chkDiscardCachedAPIResultsAfterTime.Enabled = optDBConnectThruACI.Checked AndAlso optCacheACIServerResults.Checked
        lblDiscardCachedAPIResultsAfterTime.Enabled = (optDBConnectThruACI.Checked AndAlso chkDiscardCachedAPIResultsAfterTime.Checked) AndAlso optCacheACIServerResults.Checked
        discardCachedAPIResultsAfterTimeUpDown.Enabled = (optDBConnectThruACI.Checked AndAlso chkDiscardCachedAPIResultsAfterTime.Checked) AndAlso optCacheACIServerResults.Checked

    End Sub

    ''' <summary>
    ''' DataGridView rejects setting CurrentCell from inside CellEnter as a reentrant cell change.
    ''' The move to column 1 is therefore queued with BeginInvoke and runs after the event finishes.
    ''' </summary>
    Private Sub databaseColumnDataGridView_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles databaseColumnDataGridView.CellEnter
        ' Mono's grid also enters a cell when it is bound before the form has a window; nothing is
        ' queued then.
        If e.ColumnIndex <> 1 AndAlso IsHandleCreated Then
            Me.BeginInvoke(New MethodInvoker(AddressOf MoveToIndexValueColumn))
        End If
    End Sub

    ''' <summary>
    ''' CurrentCellAddress.Y is -1 when no cell is current, for example when OnUpdateMatchColumns
    ''' cleared it before the queued call ran.
    ''' </summary>
    Private Sub MoveToIndexValueColumn()
        If databaseColumnDataGridView.CurrentCellAddress.Y >= 0 Then
            databaseColumnDataGridView.CurrentCell = databaseColumnDataGridView(1, databaseColumnDataGridView.CurrentCellAddress.Y)
        End If
    End Sub

    ''' <summary>
    ''' Runs the Database tab's validation by hand when the user leaves that tab. A failed
    ''' connection then blocks the tab switch, and its message appears at once instead of only on
    ''' save.
    ''' </summary>
    Private Sub tabDatabase_Deselecting(sender As Object, e As TabControlCancelEventArgs) Handles tabDatabase.Deselecting
        If e.TabPage Is databaseTabPage Then
            errorProvider.Clear()
            Dim eventArgs As New System.ComponentModel.CancelEventArgs
            databaseTabPage_Validating(Me, eventArgs)
            e.Cancel = eventArgs.Cancel
            ShowValidationResults(Me.Controls)
        End If
    End Sub

    ''' <summary>
    ''' The checks stop at the first failure: empty connection, empty name, then a connection
    ''' attempt. The attempt happens only when no valid connection exists, so validating again while
    ''' connected does nothing. On success the tables, match columns and any cached mapping are
    ''' loaded in that order; on failure the error is attached to txtConnection.
    ''' </summary>
    Private Sub databaseTabPage_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles databaseTabPage.Validating
        If String.IsNullOrEmpty(txtConnection.Text) Then
            errorProvider.SetError(txtConnection, NoConnectionMessage)
            e.Cancel = True
        ElseIf String.IsNullOrEmpty(txtName.Text) Then
            errorProvider.SetError(txtName, My.Resources.strNameRequired)
            e.Cancel = True
        ElseIf Not m_oValidation.Connection.IsValid Then
            Try
                OpenDatabase()
                OnUpdateTables()
                OnUpdateMatchColumns()
                RestoreTableMappingFromCache()
            Catch errOdbc As OdbcException
                ' Only the first ODBC error in the collection is shown.
                SetDatabaseValidationError(errOdbc.Errors(0).Message)
                e.Cancel = True
            Catch errArg As ArgumentException
                SetDatabaseValidationError(My.Resources.strInvalidDatabaseCharacters)
                e.Cancel = True
            Catch err As Exception
                ' And evaluates both operands, so err.Message is read for every exception type
                ' that reaches here. The message test chooses between the driver-specific text and
                ' the raw message.
                If TypeOf err Is InvalidOperationException And err.Message.Contains(strACE2010Driver) Then
                    SetDatabaseValidationError(DorvolinResourceManager.ReplaceProductTokens(My.Resources.strAccess2010Missing))
                Else
                    SetDatabaseValidationError(err.Message)
                End If
                e.Cancel = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Besides recording the message, it discards the validation object, so the next validation
    ''' starts from a new object rather than one left from the failed attempt.
    ''' </summary>
    Private Sub SetDatabaseValidationError(strMessage As String)
        errorProvider.SetError(txtConnection, strMessage)
        m_oValidation.Dispose()
        m_oValidation = New DbValidation
    End Sub

    ''' <summary>
    ''' Requires an index field, a table and a match column, checked in that order. With auto-fill
    ''' on, it then looks for an index field mapped from two lookup columns, relying on
    ''' Dictionary.Add throwing ArgumentException for a repeated key. For example, if columns A and
    ''' B are both mapped to "Amount", the second Add throws and "Amount" is reported. Display-only
    ''' and unmapped columns are not counted.
    ''' </summary>
    Private Sub tableSettingsTabPage_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles tableSettingsTabPage.Validating
        If String.IsNullOrEmpty(cboIndexFields.Text) Then
            errorProvider.SetError(cboIndexFields, My.Resources.strSelectIndexField)
            e.Cancel = True
        ElseIf String.IsNullOrEmpty(cboTables.Text) Then
            errorProvider.SetError(cboTables, My.Resources.strSelectTable)
            e.Cancel = True
        ElseIf String.IsNullOrEmpty(cboColumns.Text) Then
            errorProvider.SetError(cboColumns, My.Resources.strSelectMatchColumn)
            e.Cancel = True
        Else
            Dim values As New Dictionary(Of String, DbValColumn)()
            If chkAutoFill.Checked AndAlso m_oValidation.LookupTable IsNot Nothing Then
                For Each col As DbValColumn In m_oValidation.LookupTable.Columns.Values
                    Try
                        If Not String.IsNullOrEmpty(col.IndexField) AndAlso Not col.DisplayOnly Then
                            values.Add(col.IndexField, Nothing)
                        End If
                    Catch ex As ArgumentException
                        errorProvider.SetError(databaseColumnDataGridView, String.Format(My.Resources.strIndexFieldMultiplyMatched, col.IndexField))
                        e.Cancel = True
                        Exit Sub
                    End Try
                Next
            End If
        End If
    End Sub

    Private Sub txtName_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtName.Validating
        If String.IsNullOrEmpty(txtName.Text) Then
            errorProvider.SetError(txtName, My.Resources.strNameRequired)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Clears old errors and runs the base validation, which raises each Validating handler. It
    ''' then selects the tab holding the first failing control and focuses that control. The
    ''' returned flag is the base result.
    ''' </summary>
    Public Overrides Function ValidateChildren(validationConstraints As ValidationConstraints) As Boolean
        errorProvider.Clear()
        Dim bSuccessfulValidation = MyBase.ValidateChildren(validationConstraints)
        Dim invalidControl = ShowValidationResults(Me.Controls)
        If invalidControl IsNot Nothing Then
            SelectTabPage(invalidControl)
            invalidControl.Focus()
        End If
        Return bSuccessfulValidation
    End Function

    ''' <summary>
    ''' Searches depth-first in control order, checking a control's children before the control
    ''' itself. The first control with an error gets one message box and is returned, so further
    ''' errors appear only on a later attempt. Errors on txtConnection use the connection-error
    ''' caption.
    ''' </summary>
    Private Function ShowValidationResults(controls As Control.ControlCollection) As Control
        If (controls IsNot Nothing) Then
            For Each ctrl As Control In controls
                Dim invalidControl = ShowValidationResults(ctrl.Controls)
                If invalidControl IsNot Nothing Then
                    Return invalidControl
                End If

                Dim strError As String = errorProvider.GetError(ctrl)
                If Not String.IsNullOrEmpty(strError) Then
                    If ctrl Is Me.txtConnection Then
                        MessageBox.Show(strError, My.Resources.strDatabaseConnectionError, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        MessageBox.Show(strError, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    Return ctrl
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Walks up the parent chain to the nearest TabPage and selects it in tabDatabase. A control
    ''' outside any tab page leaves the selection alone.
    ''' </summary>
    Private Sub SelectTabPage(control As Control)
        If control.Parent IsNot Nothing Then
            If TypeOf control.Parent Is TabPage Then
                tabDatabase.SelectedTab = CType(control.Parent, TabPage)
            Else
                SelectTabPage(control.Parent)
            End If
        End If
    End Sub


    Private Sub databaseColumnDataGridView_CellLeave(sender As Object, e As DataGridViewCellEventArgs) Handles databaseColumnDataGridView.CellLeave
        'This forces all of the cells within the row to validate.  This is necessary for when the user clicks to save, the current cells
        'data is not lost.
        databaseColumnDataGridView.PerformValidation()
    End Sub

    Private Sub databaseColumnDataGridView_Enter(sender As Object, e As EventArgs) Handles databaseColumnDataGridView.Enter
        'NOTE: This handles entering the grid from the Select Table combobox. It selects the previously selected row and column
        If Not databaseColumnSelectedRow Is Nothing Then
            databaseColumnSelectedRow.Selected = True
        End If
    End Sub

    Private Sub databaseColumnDataGridView_Leave(sender As Object, e As EventArgs) Handles databaseColumnDataGridView.Leave
        'NOTE: Need to track the selected row incase the times changes and the previous selected cell may no longer exist.
        databaseColumnSelectedRow = databaseColumnDataGridView.CurrentRow
        databaseColumnDataGridView.ClearSelection()

    End Sub

    Private Sub tabDatabase_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabDatabase.SelectedIndexChanged
        'NOTE: This handles changing the tabs. It does not move the previously selected tab to ensure that the row and column stays the same,
        'due to there could be a time when they change their selected tab after the lookup table changes and the previous selected cell no longer exists
        databaseColumnDataGridView.CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' These handlers also fire while LoadData sets the spinner values; LoadData's final assignment
    ''' to cmdApply.Enabled overrides that.
    ''' </summary>
    Private Sub UpDown_ValueChanged(sender As Object, e As EventArgs) Handles numResultsPerACIServiceUpDown.ValueChanged, discardCachedAPIResultsAfterTimeUpDown.ValueChanged, discardCachedResultsAfterPeriodUpDown.ValueChanged, numCachedResultsPerWorkstationUpDown.ValueChanged
        cmdApply.Enabled = True
    End Sub
End Class
