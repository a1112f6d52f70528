<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DbvError
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdHelp As System.Windows.Forms.Button
    Public WithEvents cmdRetry As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents txtDetails As System.Windows.Forms.TextBox
    Public WithEvents txtValidationName As System.Windows.Forms.TextBox
    Public WithEvents lblDetails As System.Windows.Forms.Label
    Public WithEvents lblValidationName As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DbvError))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.cmdRetry = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.txtDetails = New System.Windows.Forms.TextBox
        Me.txtValidationName = New System.Windows.Forms.TextBox
        Me.lblDetails = New System.Windows.Forms.Label
        Me.lblValidationName = New System.Windows.Forms.Label
        Me.tlpCommands = New System.Windows.Forms.TableLayoutPanel
        Me.tlpValidationError = New System.Windows.Forms.TableLayoutPanel
        Me.tlpCommands.SuspendLayout()
        Me.tlpValidationError.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdHelp
        '
        resources.ApplyResources(Me.cmdHelp, "cmdHelp")
        Me.cmdHelp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdHelp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHelp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdHelp.Name = "cmdHelp"
        Me.cmdHelp.UseVisualStyleBackColor = True
        '
        'cmdRetry
        '
        resources.ApplyResources(Me.cmdRetry, "cmdRetry")
        Me.cmdRetry.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRetry.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRetry.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.cmdRetry.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRetry.Name = "cmdRetry"
        Me.cmdRetry.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'txtDetails
        '
        Me.txtDetails.AcceptsReturn = True
        resources.ApplyResources(Me.txtDetails, "txtDetails")
        Me.txtDetails.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDetails.Name = "txtDetails"
        Me.txtDetails.ReadOnly = True
        '
        'txtValidationName
        '
        Me.txtValidationName.AcceptsReturn = True
        resources.ApplyResources(Me.txtValidationName, "txtValidationName")
        Me.txtValidationName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtValidationName.Name = "txtValidationName"
        Me.txtValidationName.ReadOnly = True
        '
        'lblDetails
        '
        resources.ApplyResources(Me.lblDetails, "lblDetails")
        Me.lblDetails.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDetails.Name = "lblDetails"
        '
        'lblValidationName
        '
        resources.ApplyResources(Me.lblValidationName, "lblValidationName")
        Me.lblValidationName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblValidationName.Name = "lblValidationName"
        '
        'tlpCommands
        '
        resources.ApplyResources(Me.tlpCommands, "tlpCommands")
        Me.tlpCommands.Controls.Add(Me.cmdHelp, 2, 0)
        Me.tlpCommands.Controls.Add(Me.cmdOK, 0, 0)
        Me.tlpCommands.Controls.Add(Me.cmdRetry, 1, 0)
        Me.tlpCommands.Name = "tlpCommands"
        '
        'tlpValidationError
        '
        resources.ApplyResources(Me.tlpValidationError, "tlpValidationError")
        Me.tlpValidationError.Controls.Add(Me.lblValidationName, 0, 0)
        Me.tlpValidationError.Controls.Add(Me.txtDetails, 1, 1)
        Me.tlpValidationError.Controls.Add(Me.txtValidationName, 1, 0)
        Me.tlpValidationError.Controls.Add(Me.lblDetails, 0, 1)
        Me.tlpValidationError.Name = "tlpValidationError"
        '
        'DbvError
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.tlpValidationError)
        Me.Controls.Add(Me.tlpCommands)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DbvError"
        Me.ShowInTaskbar = False
        Me.tlpCommands.ResumeLayout(False)
        Me.tlpCommands.PerformLayout()
        Me.tlpValidationError.ResumeLayout(False)
        Me.tlpValidationError.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tlpCommands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpValidationError As System.Windows.Forms.TableLayoutPanel
#End Region
End Class
