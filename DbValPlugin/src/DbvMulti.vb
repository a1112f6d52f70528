Friend Class DbvMulti
    Inherits System.Windows.Forms.Form
    Private dataTable As System.Data.DataTable
    Private headers As String()
    Private m_oCurrentRow As System.Data.DataRowView = Nothing

    ''' <summary>
    ''' Returns OK or Cancel from the buttons; read SelectedRow only after OK.
    ''' </summary>
    Public Function ShowForm(ByVal strValidationName As String, _
        ByVal dataTable As System.Data.DataTable, _
        ByVal columnHeaders As String()) As DialogResult
        Me.txtDatabaseLookup.Text = strValidationName
        Me.dataTable = dataTable
        Me.headers = columnHeaders
        Return Me.ShowDialog()
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Runs during ShowDialog, so ShowForm has already stored the table and headers.
        LoadGrid()
    End Sub

    Private Sub LoadGrid()
        Dim columnOrder As Integer

        If Me.headers IsNot Nothing Then
            ' If the first column does not contain the default columns move it 
            ' to the position where the default column should be.
            For columnOrder = 0 To Me.headers.Length - 1
                ' The first column caption is the column name
                If dataTable.Columns(0).Caption = Me.headers(columnOrder) Then
                    ' Only column 0 moves, and the columns it passes shift right. With headers
                    ' {"A","B","C"} and column 0 captioned "B", it moves to index 1.
                    dataTable.Columns(0).SetOrdinal(columnOrder)
                    Exit For
                End If
            Next columnOrder
        End If

        ' Bound after reordering so the generated grid columns follow the new ordinal order.
        Me.matchDataGridView.DataSource = dataTable

        ' Set the columns headers names.
        If Me.headers IsNot Nothing Then
            For columnOrder = 0 To Me.headers.Length - 1
                ' Headers are applied by position, so the array must not be longer than the grid's
                ' column count.
                Me.matchDataGridView.Columns(columnOrder).HeaderText = Me.headers(columnOrder)
            Next columnOrder
        End If

        ' Automatically resize the set of columns and set the width to ideal.
        Me.matchDataGridView.AutoResizeColumns()
    End Sub

    Public ReadOnly Property SelectedRow() As System.Data.DataRow
        Get
            If Me.m_oCurrentRow IsNot Nothing Then
                ' Set when the Enter key is pressed and stores the current row.
                ' This is required because a row can be fully selected and the
                ' current row is not considered as selected by the UI.
                Return Me.m_oCurrentRow.Row
            Else
                ' Check the selected row
                Dim rowView As System.Data.DataRowView = _
                    CType(Me.matchDataGridView.CurrentRow.DataBoundItem, System.Data.DataRowView)
                Return rowView.Row
            End If
        End Get
    End Property

    Private Sub matchDataGridView_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles matchDataGridView.CellDoubleClick
        AcceptButton.PerformClick()
    End Sub

    Private Sub matchDataGridView_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles matchDataGridView.PreviewKeyDown
        If e.KeyCode = Keys.Enter Then
            ' Captured before the grid handles Enter itself, so SelectedRow returns this row.
            m_oCurrentRow = CType(matchDataGridView.CurrentRow.DataBoundItem, System.Data.DataRowView)
            AcceptButton.PerformClick()
        End If
    End Sub
#Region "Help System"
    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Help.ShowRuntime(156688)
    End Sub

    ''' <summary>
    ''' Same F1 fallback as the error dialog.
    ''' </summary>
    Protected Overrides Sub OnHelpRequested(ByVal hevent As HelpEventArgs)
        MyBase.OnHelpRequested(hevent)
        If Not hevent.Handled Then
            cmdHelp.PerformClick()
            hevent.Handled = True
        End If
    End Sub
#End Region

End Class
