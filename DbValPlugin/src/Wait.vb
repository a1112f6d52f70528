''' <summary>
''' The modeless window shown while a data source's tables are listed.
''' </summary>
Friend Class Wait
   Inherits Form

   Public Sub New()
      Text = My.Resources.strDatabaseValidation
      FormBorderStyle = FormBorderStyle.FixedDialog
      ControlBox = False
      ShowInTaskbar = False
      StartPosition = FormStartPosition.CenterScreen
      ClientSize = New Size(320, 60)
      Controls.Add(New Label With {.Text = My.Resources.strLoadingTables, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
   End Sub

   ''' <summary>
   ''' The tables are listed on this thread right after Show, so the window paints itself at once.
   ''' </summary>
   Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
      MyBase.SetVisibleCore(value)
      If value Then Refresh()
   End Sub
End Class
