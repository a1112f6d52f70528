' Extends the grid so callers can hold plugin setup data on it and run its Validating handlers on
' demand.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class DatabaseColumnDataGridView
   Inherits DataGridView

   Private m_setupData As Galtarix.ValPMgr.ValPluginSetupData

   Public Sub New()
   End Sub

   Public Property SetupData() As Galtarix.ValPMgr.ValPluginSetupData
      Get
         Return m_setupData
      End Get
      Set(ByVal value As Galtarix.ValPMgr.ValPluginSetupData)
         m_setupData = value
      End Set
   End Property

   Public Sub PerformValidation()
      ' The new, uncancelled args are discarded afterwards, so a handler setting Cancel has no
      ' effect on the caller.
      OnValidating(New CancelEventArgs())
   End Sub
End Class
