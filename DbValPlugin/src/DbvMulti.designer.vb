<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DbvMulti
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
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdHelp As System.Windows.Forms.Button
    Public WithEvents fraGrid As System.Windows.Forms.GroupBox
    Public WithEvents txtDatabaseLookup As System.Windows.Forms.Label
    Public WithEvents lblDatabaseLookup As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DbvMulti))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdHelp = New System.Windows.Forms.Button
        Me.fraGrid = New System.Windows.Forms.GroupBox
        Me.matchDataGridView = New System.Windows.Forms.DataGridView
        Me.txtDatabaseLookup = New System.Windows.Forms.Label
        Me.lblDatabaseLookup = New System.Windows.Forms.Label
        Me.tlpDatabaseLookup = New System.Windows.Forms.TableLayoutPanel
        Me.fraGrid.SuspendLayout()
        CType(Me.matchDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpDatabaseLookup.SuspendLayout()
        Me.SuspendLayout()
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
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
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
        'fraGrid
        '
        Me.fraGrid.Controls.Add(Me.matchDataGridView)
        resources.ApplyResources(Me.fraGrid, "fraGrid")
        Me.fraGrid.Name = "fraGrid"
        Me.fraGrid.TabStop = False
        '
        'matchDataGridView
        '
        Me.matchDataGridView.AllowUserToAddRows = False
        Me.matchDataGridView.AllowUserToDeleteRows = False
        Me.matchDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        resources.ApplyResources(Me.matchDataGridView, "matchDataGridView")
        Me.matchDataGridView.MultiSelect = False
        Me.matchDataGridView.Name = "matchDataGridView"
        Me.matchDataGridView.ReadOnly = True
        Me.matchDataGridView.RowHeadersVisible = False
        Me.matchDataGridView.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Window
        Me.matchDataGridView.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.SystemColors.WindowText
        Me.matchDataGridView.RowTemplate.DefaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight
        Me.matchDataGridView.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.matchDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'txtDatabaseLookup
        '
        resources.ApplyResources(Me.txtDatabaseLookup, "txtDatabaseLookup")
        Me.txtDatabaseLookup.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtDatabaseLookup.Cursor = System.Windows.Forms.Cursors.Default
        Me.txtDatabaseLookup.Name = "txtDatabaseLookup"
        '
        'lblDatabaseLookup
        '
        resources.ApplyResources(Me.lblDatabaseLookup, "lblDatabaseLookup")
        Me.lblDatabaseLookup.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDatabaseLookup.Name = "lblDatabaseLookup"
        '
        'tlpDatabaseLookup
        '
        resources.ApplyResources(Me.tlpDatabaseLookup, "tlpDatabaseLookup")
        Me.tlpDatabaseLookup.Controls.Add(Me.lblDatabaseLookup, 0, 0)
        Me.tlpDatabaseLookup.Controls.Add(Me.txtDatabaseLookup, 1, 0)
        Me.tlpDatabaseLookup.Name = "tlpDatabaseLookup"
        '
        'DbvMulti
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.tlpDatabaseLookup)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdHelp)
        Me.Controls.Add(Me.fraGrid)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DbvMulti"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.fraGrid.ResumeLayout(False)
        CType(Me.matchDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpDatabaseLookup.ResumeLayout(False)
        Me.tlpDatabaseLookup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents matchDataGridView As System.Windows.Forms.DataGridView
    Friend WithEvents tlpDatabaseLookup As System.Windows.Forms.TableLayoutPanel
#End Region
End Class
