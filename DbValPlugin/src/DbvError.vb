''' <summary>
''' Shows a validation failure as a dialog: the constructor fills the validation name and details
''' boxes and enables Retry only when the caller allows it. Pressing F1, when no control has handled
''' it, clicks Help, which opens runtime help topic 156689.
''' </summary>
Friend Class DbvError

    Public Sub New(ByVal strValidationName As String, _
                   ByVal strDetails As String, _
                   ByVal bEnableRetry As Boolean)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.txtValidationName.Text = strValidationName
        Me.txtDetails.Text = strDetails
        Me.cmdRetry.Enabled = bEnableRetry
    End Sub

    Private Sub cmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHelp.Click
        Help.ShowRuntime(156689)
    End Sub

    Protected Overrides Sub OnHelpRequested(ByVal hevent As HelpEventArgs)
        MyBase.OnHelpRequested(hevent)
        If Not hevent.Handled Then
            cmdHelp.PerformClick()
            hevent.Handled = True
        End If
    End Sub

End Class
