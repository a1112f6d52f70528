''' <summary>
''' The table settings (input field, table, match column, mappings) kept while the connection is reopened
''' after a credential change.
''' </summary>
Friend Class TableSettingCache
   Private m_oAutoIndexFields As New Dictionary(Of String, String)

   Public Property IndexFieldName() As String
   Public Property TableName() As String
   Public Property ColumnName() As String
   Public Property AutoFill() As Boolean

   ''' <summary>
   ''' Mapped column name to index field name.
   ''' </summary>
   Public ReadOnly Property AutoIndexFields() As Dictionary(Of String, String)
      Get
         Return m_oAutoIndexFields
      End Get
   End Property

   Public ReadOnly Property HasData() As Boolean
      Get
         Return Not String.IsNullOrEmpty(TableName)
      End Get
   End Property

   Public Sub Clear()
      IndexFieldName = Nothing
      TableName = Nothing
      ColumnName = Nothing
      AutoFill = False
      m_oAutoIndexFields.Clear()
   End Sub

   ''' <summary>
   ''' Reads the settings from a validation's custom storage XML; an empty string leaves the cache empty.
   ''' </summary>
   Public Sub InitFromXmlString(ByVal strXml As String)
      Clear()
      If String.IsNullOrEmpty(strXml) Then Return
      Dim oValidation As New Galtarix.ASBU.Xml.DataElement()
      oValidation.SetXmlString(strXml)
      IndexFieldName = oValidation.GetStringAttribute("InputIndexField")
      AutoFill = oValidation.GetBooleanAttribute("AutoFill")
      Dim oTable As Galtarix.ASBU.Xml.DataElement = oValidation.FindSingleChildElementByName("Database/Table")
      If oTable.IsNull() Then Return
      TableName = oTable.GetStringAttribute("Name")
      For Each oColumn As Galtarix.ASBU.Xml.DataElement In oTable.FindAllChildElementsByName("Columns/Column")
         If oColumn.GetBooleanAttribute("Match", False) Then ColumnName = oColumn.GetStringAttribute("Name")
         If oColumn.GetStringAttribute("IndexField") <> "" Then m_oAutoIndexFields(oColumn.GetStringAttribute("Name")) = oColumn.GetStringAttribute("IndexField")
      Next
   End Sub
End Class
