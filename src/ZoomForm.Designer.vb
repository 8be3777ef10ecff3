<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZoomForm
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
	Public WithEvents CMB_Zoom As AFTComboBox
	Public WithEvents BTN_Cancel As System.Windows.Forms.Button
	Public WithEvents BTN_OK As System.Windows.Forms.Button
	Public WithEvents LBL_ActiveForm As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.BTN_Cancel = New System.Windows.Forms.Button
		Me.BTN_OK = New System.Windows.Forms.Button
		Me.LBL_ActiveForm = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.CMB_Zoom = New CodeBase.AFTComboBox
		Me.SuspendLayout()
		Me.BTN_Cancel.BackColor = System.Drawing.SystemColors.Control
		Me.BTN_Cancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.BTN_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BTN_Cancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_Cancel.Location = New System.Drawing.Point(141, 41)
		Me.BTN_Cancel.Name = "BTN_Cancel"
		Me.BTN_Cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BTN_Cancel.Size = New System.Drawing.Size(90, 23)
		Me.BTN_Cancel.TabIndex = 1
		Me.BTN_Cancel.Text = "&Cancel"
		Me.BTN_Cancel.UseVisualStyleBackColor = False
		Me.BTN_OK.BackColor = System.Drawing.SystemColors.Control
		Me.BTN_OK.Cursor = System.Windows.Forms.Cursors.Default
		Me.BTN_OK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_OK.Location = New System.Drawing.Point(141, 12)
		Me.BTN_OK.Name = "BTN_OK"
		Me.BTN_OK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BTN_OK.Size = New System.Drawing.Size(90, 23)
		Me.BTN_OK.TabIndex = 0
		Me.BTN_OK.Text = "&OK"
		Me.BTN_OK.UseVisualStyleBackColor = False
		Me.LBL_ActiveForm.BackColor = System.Drawing.SystemColors.Control
		Me.LBL_ActiveForm.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_ActiveForm.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_ActiveForm.Location = New System.Drawing.Point(30, 58)
		Me.LBL_ActiveForm.Name = "LBL_ActiveForm"
		Me.LBL_ActiveForm.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_ActiveForm.Size = New System.Drawing.Size(107, 17)
		Me.LBL_ActiveForm.TabIndex = 4
		Me.LBL_ActiveForm.Text = "1"
		Me.LBL_ActiveForm.Visible = False
		Me.Label1.BackColor = System.Drawing.SystemColors.Control
		Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label1.Location = New System.Drawing.Point(10, 12)
		Me.Label1.Name = "Label1"
		Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label1.Size = New System.Drawing.Size(129, 19)
		Me.Label1.TabIndex = 2
		Me.Label1.Text = "New &zoom (%):"
		Me.CMB_Zoom.BackColor = System.Drawing.SystemColors.Window
		Me.CMB_Zoom.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_Zoom.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CMB_Zoom.Location = New System.Drawing.Point(14, 30)
		Me.CMB_Zoom.Name = "CMB_Zoom"
		Me.CMB_Zoom.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_Zoom.Size = New System.Drawing.Size(105, 21)
		Me.CMB_Zoom.TabIndex = 3
		Me.CMB_Zoom.Text = "Combo1"
		Me.AcceptButton = Me.BTN_OK
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.BTN_Cancel
		Me.ClientSize = New System.Drawing.Size(241, 76)
		Me.ControlBox = False
		Me.Controls.Add(CMB_Zoom)
		Me.Controls.Add(BTN_Cancel)
		Me.Controls.Add(BTN_OK)
		Me.Controls.Add(LBL_ActiveForm)
		Me.Controls.Add(Label1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
		Me.ForeColor = System.Drawing.SystemColors.WindowText
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(260, 291)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "ZoomForm"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Custom Zoom"
		Me.ResumeLayout(False)
	End Sub
#End Region 
End Class
