' Handles setup-time host events: opening the properties dialog, and two publish passes that load
' the validation settings against the data source and report problems through ReturnMessage. The
' warnings pass reports connection failures and stays silent on missing columns, and the errors
' pass does the reverse. The errors pass then checks that the input index field exists and, if it
' does, that each non-display-only column's field exists, stopping at the first missing one. Both
' passes load in publish mode with both Load flags True and dispose the validation object
' afterwards.
Imports Galtarix.ValPMgr
Imports Galtarix.ASBU.Error

<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ProgId("DbValPlugin.DbValPluginSetup")> _
<System.Runtime.InteropServices.Guid("AB235C41-9F8A-4324-B5BD-8464FBC6F5B1")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class DbValPluginSetup
   Implements IValPluginSetup

   ''' <exclude/>
   Public Sub SetupEvent( _
         ByVal nEventType As Galtarix.ValPMgr.DorvolinValPluginSetupEvent, _
         ByVal oSetupData As Galtarix.ValPMgr.ValPluginSetupData) _
         Implements Galtarix.ValPMgr.IValPluginSetup.SetupEvent

      ' Event types other than these three are ignored.
      Select Case nEventType
         Case DorvolinValPluginSetupEvent.DorvolinVpSetupShowPropertiesDialog
            ShowPropertiesDialog(oSetupData)
         Case DorvolinValPluginSetupEvent.DorvolinVpSetupPublishWarnings
            PublishWarnings(oSetupData)
         Case DorvolinValPluginSetupEvent.DorvolinVpSetupPublishErrors
            PublishErrors(oSetupData)
      End Select
   End Sub

   ''' <summary>
   ''' Only DorvolinException is shown to the user. Other exceptions reach the host.
   ''' </summary>
   Private Sub ShowPropertiesDialog(ByRef oSetupData As ValPluginSetupData)
      Try
         Using prop As DbvProp = New DbvProp()
            prop.FormShow(oSetupData)
         End Using
      Catch ex As DorvolinException
         System.Windows.Forms.MessageBox.Show(ex.Message,
                                              My.Resources.strDatabaseValidation,
                                              System.Windows.Forms.MessageBoxButtons.OK,
                                              System.Windows.Forms.MessageBoxIcon.Exclamation)
      End Try
   End Sub

   Private Sub PublishWarnings(ByRef oSetupData As Galtarix.ValPMgr.ValPluginSetupData)
      Using validation As DbValidation = New DbValidation()
         validation.Mode = modEnums.DorvolinDbValMode.DorvolinDbValModePublish
         Try
            validation.SetupDataName = oSetupData.Name
            validation.Load(oSetupData, True, True)
         Catch ex As System.Data.Common.DbException
            ' Two messages are published: the generic unable-to-connect text, then the driver's
            ' own message.
            oSetupData.ReturnMessage(My.Resources.strUnableToConnect)
            oSetupData.ReturnMessage(ex.Message)
            Return
         Catch ex As ColumnNotFoundException
            ' We will get this again in PublishErrors
            Return
         End Try
      End Using
   End Sub


   Private Sub PublishErrors(ByRef oSetupData As Galtarix.ValPMgr.ValPluginSetupData)
      Dim column As DbValColumn
      Dim validation As New DbValidation()
      Try
         validation.Mode = modEnums.DorvolinDbValMode.DorvolinDbValModePublish
         Try
            validation.SetupDataName = oSetupData.Name
            validation.Load(oSetupData, True, True)
         Catch ex As System.Data.Common.DbException
            ' We've already reported this problem in PublishWarnings
            Return
         Catch ex As ColumnNotFoundException
            oSetupData.ReturnMessage(My.Resources.strMissingColumn)
            Return
         End Try

         'Don't bother with input or column index if input index field is missing
         If CheckIndexField(oSetupData, validation.InputIndexField) Then
            'Now check column index fields
            For Each column In validation.LookupTable.Columns.Values
               ' Don't bother to check column if column is configured for display only.
               If Not column.DisplayOnly Then
                  ' Stops at the first missing column field, so at most one missing-field message
                  ' comes from the column loop however many are missing.
                  If Not CheckIndexField(oSetupData, column.IndexField) Then
                     Exit For
                  End If
               End If
            Next column
         End If
      Finally
         ' Runs on the early Returns in the inner catch blocks too, so the validation is disposed
         ' on every path.
         If validation IsNot Nothing Then validation.Dispose()
      End Try
   End Sub

   Private Function CheckIndexField(ByVal oSetupData As Galtarix.ValPMgr.IValPluginSetupData, ByVal strIndexField As String) As Boolean
      ' Check if input index field exists in index field set.
      On Error GoTo err1
      Dim fld As Galtarix.ValPMgr.IIndexFieldDefinition

      ' An empty name counts as present, so an unconfigured index field passes the check.
      If strIndexField <> "" Then
         ' Only whether this indexer raises matters; a name it resolves leads to True.
         fld = oSetupData.IndexFieldDefinitions(strIndexField)
      End If
      Return (True)

err1:
      oSetupData.ReturnMessage(My.Resources.strMissingIndexField)
      Return (False)
   End Function
End Class
