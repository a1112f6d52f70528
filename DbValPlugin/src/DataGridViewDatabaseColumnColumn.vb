''' <summary>
''' The mapping column of the table settings grid: for each database column (the row's DbValColumn) no index
''' field, one of the document's index fields, or "display only". A chosen value is written to the DbValColumn
''' when the edit is committed, at the latest when the grid validates.
''' </summary>
Friend Class DataGridViewDatabaseColumnColumn
   Inherits DataGridViewComboBoxColumn

   Public Sub New()
      MyBase.New()
      CellTemplate = New DataGridViewDatabaseColumnCell()
      HeaderText = My.Resources.strIndexField
      FlatStyle = FlatStyle.Flat
   End Sub

   Protected Overrides Sub OnDataGridViewChanged()
      MyBase.OnDataGridViewChanged()
      Dim grid As DatabaseColumnDataGridView = TryCast(DataGridView, DatabaseColumnDataGridView)
      If grid Is Nothing Then Return
      Items.Clear()
      Items.Add(String.Empty)
      For Each field As Galtarix.ValPMgr.IIndexFieldDefinition In grid.SetupData.IndexFieldDefinitions
         Items.Add(field.Name)
      Next
      Items.Add(My.Resources.strDisplayOnly)
      AddHandler grid.Validating, Sub(sender As Object, e As System.ComponentModel.CancelEventArgs) grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
   End Sub
End Class

Friend Class DataGridViewDatabaseColumnCell
   Inherits DataGridViewComboBoxCell

   Private Function BoundColumn(ByVal rowIndex As Integer) As DbValColumn
      If DataGridView Is Nothing OrElse rowIndex < 0 Then Return Nothing
      Return TryCast(DataGridView.Rows(rowIndex).DataBoundItem, DbValColumn)
   End Function

   Protected Overrides Function GetValue(ByVal rowIndex As Integer) As Object
      Dim column As DbValColumn = BoundColumn(rowIndex)
      If column Is Nothing Then Return MyBase.GetValue(rowIndex)
      If column.DisplayOnly Then Return My.Resources.strDisplayOnly
      Return If(column.IndexField, String.Empty)
   End Function

   Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean
      Dim column As DbValColumn = BoundColumn(rowIndex)
      If column Is Nothing Then Return MyBase.SetValue(rowIndex, value)
      Dim strValue As String = If(TryCast(value, String), String.Empty)
      column.DisplayOnly = (strValue = My.Resources.strDisplayOnly)
      If Not column.DisplayOnly Then column.IndexField = strValue
      Return True
   End Function
End Class
