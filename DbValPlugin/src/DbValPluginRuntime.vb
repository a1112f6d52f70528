' Handles the validation host's runtime events. Loading reads the database validation settings
' from the runtime data. Each document or field pre/post-process event looks up the configured
' input index field's value through the shared lookup manager, turns the returned XML into a
' string table, and copies mapped columns into index fields. Each entry point stores its runtime
' data and event type in fields that every helper reads, so those fields must be set before any
' helper runs. Failures show a dialog that offers a retry; otherwise they are rethrown or turned
' into accept or reject by the validation's fatal-error and no-match settings. A small
' dictionary-based ErrorProvider class is also defined here.
Imports Galtarix.ValPMgr
Imports Galtarix.ASBU.Error
Imports Galtarix.ASBU.Xml
Imports Galtarix.DBLookup
Imports System.Windows.Forms

Imports System.Data.Odbc

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ProgId("DbValPlugin.DbValPluginRuntime")> _
<System.Runtime.InteropServices.Guid("75663BDC-4656-426E-9171-CC968CFF8123")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class DbValPluginRuntime
   Implements Galtarix.ValPMgr.IValPluginRuntime
   Implements IDisposable

   ''' <summary>
   ''' Runtime data from the latest host call; the helpers and the error dialog read it instead of
   ''' taking it as a parameter.
   ''' </summary>
   Private m_oRuntimeData As ValPluginRuntimeData
   ''' <summary>
   ''' Created with the instance, filled by LoadValidation and released by Dispose, so it lives
   ''' across many events.
   ''' </summary>
   Private m_oValidation As New DbValidation
   ''' <summary>
   ''' Latest event type; ValidationApplies compares it with the configured trigger.
   ''' </summary>
   Private m_lEventType As DorvolinValPluginRuntimeEvent
   Private m_strMatchColumn As String


   ''' <exclude/>
   Private Function IValPluginRuntime_RuntimeEvent( _
         ByVal nEventType As Galtarix.ValPMgr.DorvolinValPluginRuntimeEvent, _
         ByVal oRuntimeData As Galtarix.ValPMgr.ValPluginRuntimeData) _
         As Galtarix.ValPMgr.DorvolinValPluginRuntimeResult _
         Implements Galtarix.ValPMgr.IValPluginRuntime.RuntimeEvent

      ' Stored before dispatch so the helpers and the catch block, which takes the dialog title
      ' from the name, all see this call's data.
      m_oRuntimeData = oRuntimeData
      m_lEventType = nEventType

      ' The loop serves only the retry path: Continue Do reruns the dispatch with the same stored
      ' data, and every other path in the body returns or throws.
      Do
         Dim eResult As Galtarix.ValPMgr.DorvolinValPluginRuntimeResult = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom
         Try
            Select Case nEventType
               Case DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeLoadValidation
                  eResult = LoadValidation()
               Case DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeUnloadValidation
                  eResult = UnloadValidation()
               ' All four pre/post-process events go to the same routine; ValidationApplies then
               ' uses the stored event type to decide whether this validation's trigger matches.
               Case DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeDocumentPreProcess
                  eResult = DoDatabaseValidation()
               Case DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeFieldPreProcess
                  eResult = DoDatabaseValidation()
               Case DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeFieldPostProcess
                  eResult = DoDatabaseValidation()
               Case DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeDocumentPostProcess
                  eResult = DoDatabaseValidation()
               Case DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeSaveDocument
                  eResult = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom
               Case Else
                  eResult = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom
            End Select
            Return eResult
         Catch ex As Exception
            Dim strMsg As String = ex.Message

            ' An error naming the ACE OLE DB provider is shown as the strAccess2010Missing
            ' resource text, with product tokens filled in, instead of the raw message.
            If ex.Message.Contains("Microsoft.ACE.OLEDB.12.0") Then
               strMsg = Galtarix.ASBU.Error.DorvolinResourceManager.ReplaceProductTokens(My.Resources.strAccess2010Missing)
            End If
            ' Choosing Retry in this dialog restarts the whole dispatch; any other answer falls
            ' through to the settings-based handling below.
            Dim dlg As New DbvError(m_oRuntimeData.Name, strMsg, True)
            If DialogResult.Retry = dlg.ShowDialog Then Continue Do

            ' Conversion errors (format, overflow, or an ODBC error whose message has one of these
            ' codes) go back to the host when fatal errors go to QC. Otherwise they never show the
            ' lookup-failure box: Continue accepts silently and any other no-match setting
            ' rejects.
            If TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException OrElse _
               ((TypeOf ex Is System.Data.Odbc.OdbcException) AndAlso _
                (ex.Message.Contains("CLI0111E") OrElse _
                 ex.Message.Contains("CLI0112E") OrElse _
                 ex.Message.Contains("CLI0113E") OrElse _
                 ex.Message.Contains("CLI0114E") OrElse _
                 ex.Message.Contains("SQL0420N"))) Then
               ' Formaterror, overflow, 22018 http error, or errors converting value due to incorrect db interface
               If m_oValidation Is Nothing OrElse m_oValidation.FatalErrorToQC Then
                  Throw
               Else
                  If m_oValidation.NoMatchBehavior = modEnums.DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue Then
                     Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom
                  Else
                     Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultReject
                  End If
               End If
            Else
               ' Any other error is rethrown when fatal errors go to QC or the no-match setting is
               ' RemainOnField. Continue shows the lookup-failure box and accepts, and any
               ' remaining setting rejects.
               If m_oValidation Is Nothing OrElse m_oValidation.FatalErrorToQC OrElse m_oValidation.NoMatchBehavior = modEnums.DorvolinDbValNoMatch.DorvolinDbValNoMatchRemainOnField Then Throw
               If m_oValidation.NoMatchBehavior = modEnums.DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue Then
                  MessageBox.Show(My.Resources.strLookupFailure, My.Resources.strDatabaseValidation, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                  Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom
               Else
                  Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultReject
               End If
            End If
         End Try
         Exit Do
      Loop
   End Function

   ''' <exclude/>
   Private Function IValPluginRuntime_RuntimeScriptEvent( _
         ByVal oRuntimeData As Galtarix.ValPMgr.ValPluginRuntimeData, _
         ByVal strParam As String) As String _
         Implements Galtarix.ValPMgr.IValPluginRuntime.RuntimeScriptEvent
      ' Creates a DataTable from the RuntimeParam and passes it to the
      ' vbs function for display
      Dim strXML = String.Empty

      ' Marks this as a script event; this path never calls ValidationApplies, which raises on
      ' that type.
      m_oRuntimeData = oRuntimeData
      m_lEventType = DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeScriptEvent

      Dim strIndexValue As String
      ' With no input index field configured, the lookup gets an empty match value and the field
      ' collection is not indexed.
      If String.IsNullOrEmpty(m_oValidation.InputIndexField) Then
         strIndexValue = ""
      Else
         strIndexValue = m_oRuntimeData.IndexFields(m_oValidation.InputIndexField).Value
      End If
      ' The lookup manager is module-wide and created on first use, shared with DoDatabaseLookup;
      ' Init is called again on every lookup.
      If g_oLookup Is Nothing Then
         g_oLookup = New Galtarix.DBLookup.DBLookupMgr()
      End If
      g_oLookup.Init(False)
      ' The validation merges the stored configuration string with the script's parameter, and the
      ' lookup runs with the result.
      Dim strParams As String = m_oValidation.UpdateRuntimeParam(m_oRuntimeData.CustomStorageString, strParam)
      strXML = g_oLookup.Lookup(strParams, strIndexValue)

      Dim mDT As New System.Data.DataTable
      ' XMLStringToDataTable rewrites strXML by reference, so the returned XML carries dates and
      ' numbers reformatted for the current culture.
      If Len(strXML) > 0 Then mDT = XMLStringToDataTable(strXML)
      ' The script gets the XML as rewritten by XMLStringToDataTable; an empty lookup result comes
      ' back empty and unchanged.
      Return strXML
   End Function

   ''' <exclude/>
   Public Function LoadValidation() As Galtarix.ValPMgr.DorvolinValPluginRuntimeResult
      ' Runtime mode and name are set before Load reads the settings from the runtime data; both
      ' Load flags are False here, while the setup publish passes use True for both.
      m_oValidation.Mode = modEnums.DorvolinDbValMode.DorvolinDbValModeRuntime
      m_oValidation.Name = m_oRuntimeData.Name
      m_oValidation.Load(m_oRuntimeData, False, False)
      Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom
   End Function

   ''' <exclude/>
   Public Function UnloadValidation() As Galtarix.ValPMgr.DorvolinValPluginRuntimeResult
      ' Sends the ClearConnectionCache command as a lookup so the shared manager drops cached
      ' connections; the manager itself stays assigned for other validations.
      If g_oLookup IsNot Nothing Then
         g_oLookup.Lookup("ClearConnectionCache", "")
      End If
      Dispose()
      Return DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom
   End Function

   ''' <exclude/>
   Public Function DoDatabaseValidation() As Galtarix.ValPMgr.DorvolinValPluginRuntimeResult
      Dim lngCustomError As Integer
      Dim strDebugString As String = String.Empty

      ' Starts as Reject and becomes NonCustom (accept) when the validation doesn't apply to this
      ' event or when the lookup returns True.
      DoDatabaseValidation = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultReject

      If ValidationApplies() Then
         If DoDatabaseLookup(lngCustomError) Then DoDatabaseValidation = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom
      Else
         DoDatabaseValidation = DorvolinValPluginRuntimeResult.DorvolinValPluginRuntimeResultNonCustom
      End If
   End Function

   ''' <exclude/>
   Public Function ValidationApplies() As Boolean
      ' False only when the caller is verification and ApplyToVerification is off; every other
      ' caller passes this check.
      If Not (m_oValidation.ApplyToVerification Or Not m_oRuntimeData.Caller = DorvolinValPluginRuntimeCaller.DorvolinVpRuntimeCallerVerification) Then
         Return False
      End If

      ' Field events apply only while the current field is the configured input field; document
      ' events ignore which field is current.
      Dim fIsValidationField As Boolean = m_oRuntimeData.IndexFieldName = m_oValidation.InputIndexField

      Select Case m_lEventType
         Case DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeDocumentPreProcess
            ValidationApplies = (m_oValidation.Trigger = modEnums.DorvolinDbValTrigger.DorvolinDbValDocumentPreProcess)
         Case DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeDocumentPostProcess
            ValidationApplies = (m_oValidation.Trigger = modEnums.DorvolinDbValTrigger.DorvolinDbValDocumentPostProcess)
         Case DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeFieldPreProcess
            ' And binds after =, so this reads (Trigger = FieldPreProcess) And fIsValidationField,
            ' with both operands plain Booleans.
            ValidationApplies = m_oValidation.Trigger = modEnums.DorvolinDbValTrigger.DorvolinDbValFieldPreProcess And fIsValidationField
         Case DorvolinValPluginRuntimeEvent.DorvolinVpRuntimeFieldPostProcess
            ValidationApplies = m_oValidation.Trigger = modEnums.DorvolinDbValTrigger.DorvolinDbValFieldPostProcess And fIsValidationField
         Case Else
            ' Only reached if a helper runs with some other event type stored; it raises an error
            ' with this fixed code.
            Err.Raise(-2147212496)
      End Select
   End Function

   Public Function DoDatabaseLookup(ByRef lngCustomError As Integer) As Boolean
      ' The input index field's current value is the match criterion, and the stored configuration
      ' string is the lookup's first argument.
      Dim strMatchCriteria As String = m_oRuntimeData.IndexFields(m_oValidation.InputIndexField).Value

      ' g_oLookup is instantiated by user-configurable plugin setup and validation data
      ' It can be shared between DB and Library validations
      ' It also caches database connections and lookup results
      If g_oLookup Is Nothing Then
         g_oLookup = New Galtarix.DBLookup.DBLookupMgr()
      End If
      g_oLookup.Init(False)

      Dim strRecordSet As String = g_oLookup.Lookup(m_oRuntimeData.CustomStorageString, strMatchCriteria)
      Dim mDT As New System.Data.DataTable

      ' An empty result string leaves the table empty, so it is handled as no match.
      If Len(strRecordSet) > 0 Then
         mDT = XMLStringToDataTable(strRecordSet)
      End If

      ' Exactly one row fills the mapped fields and accepts; zero or several rows go to the
      ' configured behaviour, where True means accept and False reject.
      If mDT.Rows.Count = 0 Then
         Return HandleNoMatch()
      ElseIf mDT.Rows.Count > 1 Then
         Return HandleMultipleMatch(mDT)
      Else
         FillIndexFields(mDT.Rows(0))
         Return True
      End If
   End Function

   Private Function HandleNoMatch() As Boolean
      ' RemainOnField rejects with a message naming the match column, and Continue accepts with
      ' fields untouched. Any other setting throws, and RuntimeEvent's catch handles it.
      Select Case m_oValidation.NoMatchBehavior
         Case modEnums.DorvolinDbValNoMatch.DorvolinDbValNoMatchRemainOnField
            m_oRuntimeData.ErrorMessage = String.Format(My.Resources.strNoMatch, m_oValidation.LookupTable.MatchColumn)
            Return False
         Case modEnums.DorvolinDbValNoMatch.DorvolinDbValNoMatchContinue
            Return True
         Case Else
            Throw New InvalidNoMatchBehaviorException
      End Select
   End Function

   Private Function HandleMultipleMatch(ByVal dataTable As DataTable) As Boolean
      Select Case m_oValidation.MultipleMatchBehavior
         Case modEnums.DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchChoose
            Dim dlg As New DbvMulti()
            ' The chooser gets every configured column name, mapped or not, in the column
            ' dictionary's order.
            Dim columns As String() = m_oValidation.LookupTable.Columns.Values.Select(Function(c) c.Name).ToArray()
            ' Only OK fills fields from the chosen row; closing the dialog any other way rejects
            ' with the user-cancel message.
            If DialogResult.OK = dlg.ShowForm(m_oValidation.Name, dataTable, columns) Then
               FillIndexFields(dlg.SelectedRow)
               Return True
            Else
               m_oRuntimeData.ErrorMessage = My.Resources.strUserCancel
               Return False
            End If
         Case modEnums.DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchRemainOnField
            m_oRuntimeData.ErrorMessage = String.Format(My.Resources.strMultipleMatch, m_oValidation.LookupTable.MatchColumn)
            Return False
         ' Continue accepts without choosing a row, so no index field changes.
         Case modEnums.DorvolinDbValMultipleMatch.DorvolinDbValMultipleMatchContinue
            Return True
         Case Else
            Throw New InvalidMultipleMatchBehaviorException
      End Select
   End Function

   Public Sub FillIndexFields(ByVal dataRow As DataRow)
      ' for each mapped column
      '     get column value
      '     if matching index field is empty or not configured as NeverOverwrite then
      '         set index field

      For Each oColumn As DbValColumn In m_oValidation.LookupTable.Columns.Values
         If oColumn.IsMapped Then
            Dim indexField As Galtarix.ValPMgr.IIndexField
            Try
               ' A configured field name the runtime data can't resolve becomes
               ' IndexFieldNotFoundException carrying that name, with the original error as inner
               ' exception.
               indexField = m_oRuntimeData.IndexFields(oColumn.IndexField)
            Catch ex As Exception
               Throw New IndexFieldNotFoundException(Nothing, oColumn.IndexField, ex)
            End Try
            Dim fieldValue As String = String.Empty
            Try
               ' The row is read by InternalName when set, otherwise by Name; the not-found
               ' exception still reports Name.
               Dim columnName As String = If(String.IsNullOrEmpty(oColumn.InternalName), oColumn.Name, oColumn.InternalName)
               Dim objCol As Object = dataRow(columnName)
               ' DBNull leaves the value empty, so a null database column writes an empty string
               ' into the field.
               If Not IsDBNull(objCol) Then fieldValue = objCol
            Catch ex As ArgumentException
               Throw New ColumnNotFoundException(Nothing, oColumn.Name, ex)
            End Try

            ' Or evaluates both sides: the field is written when NeverOverwrite is off or the
            ' field is empty. For example, with NeverOverwrite on, a field holding A keeps A,
            ' while an empty field takes the column value. Each written value gets confidence 100.
            If Not m_oValidation.NeverOverwrite Or String.IsNullOrEmpty(indexField.Value) Then
               indexField.Value = fieldValue
               indexField.Confidence = 100
            End If
         End If
      Next oColumn
   End Sub

   Private Function XMLStringToDataTable(ByRef strXML As String) As DataTable
      Dim mDT As New DataTable

      Dim oDataElement As New DataElement
      oDataElement.SetXmlString(strXML)

      ' The column set comes from the first Row found under Rows, and every column is typed
      ' String.
      Dim oRows As DataElement = oDataElement.FindSingleChildElementByName("Rows")
      Dim oColumns As DataElement = oRows.FindSingleChildElementByName("Row/Columns")

      Dim lstColumns As List(Of DataElement) = oColumns.FindAllChildElementsByName("Column")

      Dim strColumnName As String
      Dim strDataType As String
      Dim element As DataElement

      For Each element In lstColumns
         strColumnName = element.GetStringAttribute("Name", String.Empty)
         mDT.Columns.Add(strColumnName, GetType(String))
      Next element

      Dim lstRows As List(Of DataElement) = oDataElement.FindAllChildElementsByName("Rows/Row")
      Dim row As DataElement
      Dim dRow As DataRow

      For Each row In lstRows
         lstColumns = row.FindAllChildElementsByName("Columns/Column")
         dRow = mDT.NewRow
         ' Each row's columns are looked up by name, so a row naming a column the first row lacked
         ' makes the DataRow indexer throw.
         For Each element In lstColumns
            strColumnName = element.GetStringAttribute("Name", String.Empty)
            strDataType = element.GetStringAttribute("DBDataType", String.Empty)
            ' Empty text is stored as it is, with no date or number conversion.
            If Len(element.ElementText) > 0 Then
               If strDataType = "System.DateTime" Then
                  ' Dates are parsed and re-rendered with CDate and CStr under the current
                  ' culture, and the element text is rewritten too, so the returned XML matches
                  ' the table.
                  Dim dtValue As Date = CDate(element.ElementText)
                  Dim strDate As String = CStr(dtValue)
                  dRow(strColumnName) = strDate
                  element.ElementText = strDate
               ElseIf (strDataType = "System.Double") Or (strDataType = "System.Single") Or (strDataType = "System.Decimal") Then
                  Dim dblValue As Double = 0.0
                  ' The invariant parse comes first, so a dot decimal is read correctly. For
                  ' example, 1234.5 renders as 1234,5 under a comma-decimal culture. It takes no
                  ' thousands separators, so a comma decimal goes to the current culture's parse.
                  ' Unparseable text is kept as is.
                  If Double.TryParse(element.ElementText, Globalization.NumberStyles.Number And Not Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture.NumberFormat, dblValue) Then
                     dRow(strColumnName) = dblValue.ToString(Globalization.CultureInfo.CurrentUICulture.NumberFormat)
                     element.ElementText = dblValue.ToString(Globalization.CultureInfo.CurrentUICulture.NumberFormat)
                  ElseIf Double.TryParse(element.ElementText, dblValue) Then
                     dRow(strColumnName) = dblValue.ToString(Globalization.CultureInfo.CurrentUICulture.NumberFormat)
                     element.ElementText = dblValue.ToString(Globalization.CultureInfo.CurrentUICulture.NumberFormat)
                  Else
                     ' Text that neither parse accepts is stored unchanged in the table and left
                     ' as it is in the XML.
                     dRow(strColumnName) = element.ElementText
                  End If
               Else
                  dRow(strColumnName) = element.ElementText
               End If
            Else
               dRow(strColumnName) = element.ElementText
            End If
         Next element
         mDT.Rows.Add(dRow)
      Next

      ' Returns the rewritten XML through the ByRef parameter, so callers holding the string see
      ' the reformatted values.
      strXML = oDataElement.GetXmlString()

      Return mDT
   End Function

   Public Sub Dispose() Implements System.IDisposable.Dispose
      m_oValidation.Dispose()
   End Sub
End Class


''' <summary>
''' Keeps error text per control in a dictionary and displays nothing.
''' </summary>
Friend Class ErrorProvider
   Dim items As Dictionary(Of Control, String) = New Dictionary(Of Control, String)

   Public Sub New(ByVal container As System.ComponentModel.IContainer)
      ' In Deployment we don't have a container for the Setup dailog box
   End Sub

   Public Sub Clear()
      Me.items.Clear()
   End Sub
   Public Sub SetError(ByVal control As Control, ByVal value As String)
      ' Setting a control again replaces its earlier text; an empty string is stored, not removed.
      Me.items(control) = value
   End Sub
   ''' <summary>
   ''' Controls never set return an empty string.
   ''' </summary>
   Public Function GetError(ByVal control As Control) As String
      If Me.items.ContainsKey(control) Then
         Return Me.items(control)
      Else
         Return String.Empty
      End If
   End Function
End Class
