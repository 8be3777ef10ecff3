<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SizingDesignRequirementsUC
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BTN_EditConstraintSet = New System.Windows.Forms.Button()
        Me.BTN_CreateConstraintSet = New System.Windows.Forms.Button()
        Me.LBL_ConstraintSets = New System.Windows.Forms.Label()
        Me.FRM_DesignReqDefinition = New System.Windows.Forms.GroupBox()
        Me.CMB_DesignReqParams = New CodeBase.AFTComboBox()
        Me.OPT_MinMaxDReq_Minimum = New System.Windows.Forms.RadioButton()
        Me.OPT_MinMaxDReq_Maximum = New System.Windows.Forms.RadioButton()
        Me.TXT_DesignReqValue = New System.Windows.Forms.TextBox()
        Me.CMB_DesignReqUnits = New CodeBase.AFTComboBox()
        Me.LBL_DesignReqApply = New System.Windows.Forms.Label()
        Me.GRD_DesignReqApply = New CodeBase.AFTGrid()
        Me.LST_ConstraintDataSets = New CodeBase.AFTListBox()
        Me.mEditRangeAndConstraint = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mDeleteSet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mRenameSet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mSaveSet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mSaveAllSets = New System.Windows.Forms.ToolStripMenuItem()
        Me.mLoadSets = New System.Windows.Forms.ToolStripMenuItem()
        Me.FRM_DesignReqDefinition.SuspendLayout()
        CType(Me.GRD_DesignReqApply, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mEditRangeAndConstraint.SuspendLayout()
        Me.SuspendLayout()
        '
        'BTN_EditConstraintSet
        '
        Me.BTN_EditConstraintSet.Location = New System.Drawing.Point(148, 145)
        Me.BTN_EditConstraintSet.Name = "BTN_EditConstraintSet"
        Me.BTN_EditConstraintSet.Size = New System.Drawing.Size(106, 23)
        Me.BTN_EditConstraintSet.TabIndex = 104
        Me.BTN_EditConstraintSet.Text = "  Other &Actions"
        Me.BTN_EditConstraintSet.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BTN_EditConstraintSet.UseVisualStyleBackColor = False
        '
        'BTN_CreateConstraintSet
        '
        Me.BTN_CreateConstraintSet.Location = New System.Drawing.Point(20, 145)
        Me.BTN_CreateConstraintSet.Name = "BTN_CreateConstraintSet"
        Me.BTN_CreateConstraintSet.Size = New System.Drawing.Size(122, 23)
        Me.BTN_CreateConstraintSet.TabIndex = 103
        Me.BTN_CreateConstraintSet.Text = "Cr&eate Requirement..."
        Me.BTN_CreateConstraintSet.UseVisualStyleBackColor = False
        '
        'LBL_ConstraintSets
        '
        Me.LBL_ConstraintSets.AutoSize = True
        Me.LBL_ConstraintSets.Location = New System.Drawing.Point(17, 15)
        Me.LBL_ConstraintSets.Name = "LBL_ConstraintSets"
        Me.LBL_ConstraintSets.Size = New System.Drawing.Size(178, 13)
        Me.LBL_ConstraintSets.TabIndex = 102
        Me.LBL_ConstraintSets.Text = "Design Requirements In This &Model:"
        '
        'FRM_DesignReqDefinition
        '
        Me.FRM_DesignReqDefinition.BackColor = System.Drawing.SystemColors.Control
        Me.FRM_DesignReqDefinition.Controls.Add(Me.CMB_DesignReqParams)
        Me.FRM_DesignReqDefinition.Controls.Add(Me.OPT_MinMaxDReq_Minimum)
        Me.FRM_DesignReqDefinition.Controls.Add(Me.OPT_MinMaxDReq_Maximum)
        Me.FRM_DesignReqDefinition.Controls.Add(Me.TXT_DesignReqValue)
        Me.FRM_DesignReqDefinition.Controls.Add(Me.CMB_DesignReqUnits)
        Me.FRM_DesignReqDefinition.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FRM_DesignReqDefinition.Location = New System.Drawing.Point(264, 26)
        Me.FRM_DesignReqDefinition.Name = "FRM_DesignReqDefinition"
        Me.FRM_DesignReqDefinition.Padding = New System.Windows.Forms.Padding(0)
        Me.FRM_DesignReqDefinition.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FRM_DesignReqDefinition.Size = New System.Drawing.Size(241, 115)
        Me.FRM_DesignReqDefinition.TabIndex = 108
        Me.FRM_DesignReqDefinition.TabStop = False
        '
        'CMB_DesignReqParams
        '
        Me.CMB_DesignReqParams.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_DesignReqParams.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_DesignReqParams.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CMB_DesignReqParams.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_DesignReqParams.Location = New System.Drawing.Point(9, 23)
        Me.CMB_DesignReqParams.Name = "CMB_DesignReqParams"
        Me.CMB_DesignReqParams.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_DesignReqParams.Size = New System.Drawing.Size(220, 21)
        Me.CMB_DesignReqParams.TabIndex = 89
        '
        'OPT_MinMaxDReq_Minimum
        '
        Me.OPT_MinMaxDReq_Minimum.BackColor = System.Drawing.SystemColors.Control
        Me.OPT_MinMaxDReq_Minimum.Cursor = System.Windows.Forms.Cursors.Default
        Me.OPT_MinMaxDReq_Minimum.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OPT_MinMaxDReq_Minimum.Location = New System.Drawing.Point(88, 52)
        Me.OPT_MinMaxDReq_Minimum.Name = "OPT_MinMaxDReq_Minimum"
        Me.OPT_MinMaxDReq_Minimum.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OPT_MinMaxDReq_Minimum.Size = New System.Drawing.Size(75, 17)
        Me.OPT_MinMaxDReq_Minimum.TabIndex = 90
        Me.OPT_MinMaxDReq_Minimum.Tag = "1"
        Me.OPT_MinMaxDReq_Minimum.Text = "Mi&nimum"
        Me.OPT_MinMaxDReq_Minimum.UseVisualStyleBackColor = False
        '
        'OPT_MinMaxDReq_Maximum
        '
        Me.OPT_MinMaxDReq_Maximum.BackColor = System.Drawing.SystemColors.Control
        Me.OPT_MinMaxDReq_Maximum.Checked = True
        Me.OPT_MinMaxDReq_Maximum.Cursor = System.Windows.Forms.Cursors.Default
        Me.OPT_MinMaxDReq_Maximum.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OPT_MinMaxDReq_Maximum.Location = New System.Drawing.Point(11, 52)
        Me.OPT_MinMaxDReq_Maximum.Name = "OPT_MinMaxDReq_Maximum"
        Me.OPT_MinMaxDReq_Maximum.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OPT_MinMaxDReq_Maximum.Size = New System.Drawing.Size(71, 17)
        Me.OPT_MinMaxDReq_Maximum.TabIndex = 91
        Me.OPT_MinMaxDReq_Maximum.TabStop = True
        Me.OPT_MinMaxDReq_Maximum.Tag = "2"
        Me.OPT_MinMaxDReq_Maximum.Text = "Ma&ximum"
        Me.OPT_MinMaxDReq_Maximum.UseVisualStyleBackColor = False
        '
        'TXT_DesignReqValue
        '
        Me.TXT_DesignReqValue.AcceptsReturn = True
        Me.TXT_DesignReqValue.BackColor = System.Drawing.SystemColors.Window
        Me.TXT_DesignReqValue.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TXT_DesignReqValue.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TXT_DesignReqValue.Location = New System.Drawing.Point(8, 77)
        Me.TXT_DesignReqValue.MaxLength = 0
        Me.TXT_DesignReqValue.Name = "TXT_DesignReqValue"
        Me.TXT_DesignReqValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TXT_DesignReqValue.Size = New System.Drawing.Size(75, 20)
        Me.TXT_DesignReqValue.TabIndex = 92
        '
        'CMB_DesignReqUnits
        '
        Me.CMB_DesignReqUnits.BackColor = System.Drawing.SystemColors.Window
        Me.CMB_DesignReqUnits.Cursor = System.Windows.Forms.Cursors.Default
        Me.CMB_DesignReqUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CMB_DesignReqUnits.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CMB_DesignReqUnits.Location = New System.Drawing.Point(89, 77)
        Me.CMB_DesignReqUnits.Name = "CMB_DesignReqUnits"
        Me.CMB_DesignReqUnits.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CMB_DesignReqUnits.Size = New System.Drawing.Size(140, 21)
        Me.CMB_DesignReqUnits.TabIndex = 93
        '
        'LBL_DesignReqApply
        '
        Me.LBL_DesignReqApply.AutoSize = True
        Me.LBL_DesignReqApply.Location = New System.Drawing.Point(17, 193)
        Me.LBL_DesignReqApply.Name = "LBL_DesignReqApply"
        Me.LBL_DesignReqApply.Size = New System.Drawing.Size(161, 13)
        Me.LBL_DesignReqApply.TabIndex = 103
        Me.LBL_DesignReqApply.Text = "Design Requirement Application:"
        '
        'GRD_DesignReqApply
        '
        Me.GRD_DesignReqApply.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Me.GRD_DesignReqApply.ColumnInfo = "10,1,0,0,0,95,Columns:"
        Me.GRD_DesignReqApply.GridCollapsed = True
        Me.GRD_DesignReqApply.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.GRD_DesignReqApply.Location = New System.Drawing.Point(20, 209)
        Me.GRD_DesignReqApply.MouseDownCol = 0
        Me.GRD_DesignReqApply.MouseDownRow = 0
        Me.GRD_DesignReqApply.Name = "GRD_DesignReqApply"
        Me.GRD_DesignReqApply.NodeClosedPicture = Nothing
        Me.GRD_DesignReqApply.NodeOpenPicture = Nothing
        Me.GRD_DesignReqApply.OutlineCol = -1
        Me.GRD_DesignReqApply.Size = New System.Drawing.Size(488, 198)
        Me.GRD_DesignReqApply.TabIndex = 30
        Me.GRD_DesignReqApply.TreeColor = System.Drawing.Color.DarkGray
        '
        'LST_ConstraintDataSets
        '
        Me.LST_ConstraintDataSets.FormattingEnabled = True
        Me.LST_ConstraintDataSets.Location = New System.Drawing.Point(20, 32)
        Me.LST_ConstraintDataSets.Name = "LST_ConstraintDataSets"
        Me.LST_ConstraintDataSets.SelectedIndexLast = 0
        Me.LST_ConstraintDataSets.Size = New System.Drawing.Size(241, 108)
        Me.LST_ConstraintDataSets.TabIndex = 101
        Me.LST_ConstraintDataSets.Tag = "-1"
        '
        'mEditRangeAndConstraint
        '
        Me.mEditRangeAndConstraint.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.mEditRangeAndConstraint.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mDeleteSet, Me.mRenameSet, Me.mSaveSet, Me.mSaveAllSets, Me.mLoadSets})
        Me.mEditRangeAndConstraint.Name = "mEditConstraint"
        Me.mEditRangeAndConstraint.Size = New System.Drawing.Size(146, 114)
        '
        'mDeleteSet
        '
        Me.mDeleteSet.Name = "mDeleteSet"
        Me.mDeleteSet.Size = New System.Drawing.Size(145, 22)
        Me.mDeleteSet.Text = "&Delete Set"
        '
        'mRenameSet
        '
        Me.mRenameSet.Name = "mRenameSet"
        Me.mRenameSet.Size = New System.Drawing.Size(145, 22)
        Me.mRenameSet.Text = "&Rename Set..."
        '
        'mSaveSet
        '
        Me.mSaveSet.Name = "mSaveSet"
        Me.mSaveSet.Size = New System.Drawing.Size(145, 22)
        Me.mSaveSet.Text = "&Save..."
        '
        'mSaveAllSets
        '
        Me.mSaveAllSets.Name = "mSaveAllSets"
        Me.mSaveAllSets.Size = New System.Drawing.Size(145, 22)
        Me.mSaveAllSets.Text = "Sa&ve All..."
        '
        'mLoadSets
        '
        Me.mLoadSets.Name = "mLoadSets"
        Me.mLoadSets.Size = New System.Drawing.Size(145, 22)
        Me.mLoadSets.Text = "&Load..."
        '
        'SizingDesignRequirementsUC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.LBL_ConstraintSets)
        Me.Controls.Add(Me.FRM_DesignReqDefinition)
        Me.Controls.Add(Me.LBL_DesignReqApply)
        Me.Controls.Add(Me.LST_ConstraintDataSets)
        Me.Controls.Add(Me.GRD_DesignReqApply)
        Me.Controls.Add(Me.BTN_EditConstraintSet)
        Me.Controls.Add(Me.BTN_CreateConstraintSet)
        Me.Name = "SizingDesignRequirementsUC"
        Me.Size = New System.Drawing.Size(522, 592)
        Me.FRM_DesignReqDefinition.ResumeLayout(False)
        Me.FRM_DesignReqDefinition.PerformLayout()
        CType(Me.GRD_DesignReqApply, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mEditRangeAndConstraint.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BTN_EditConstraintSet As System.Windows.Forms.Button
    Friend WithEvents BTN_CreateConstraintSet As System.Windows.Forms.Button
    Friend WithEvents LBL_ConstraintSets As System.Windows.Forms.Label
    Friend WithEvents LST_ConstraintDataSets As CodeBase.AFTListBox
    Public WithEvents FRM_DesignReqDefinition As System.Windows.Forms.GroupBox
    Public WithEvents CMB_DesignReqParams As CodeBase.AFTComboBox
    Public WithEvents OPT_MinMaxDReq_Minimum As System.Windows.Forms.RadioButton
    Public WithEvents OPT_MinMaxDReq_Maximum As System.Windows.Forms.RadioButton
    Public WithEvents TXT_DesignReqValue As System.Windows.Forms.TextBox
    Public WithEvents CMB_DesignReqUnits As CodeBase.AFTComboBox
    Friend WithEvents LBL_DesignReqApply As System.Windows.Forms.Label
    Public WithEvents GRD_DesignReqApply As CodeBase.AFTGrid
    Friend WithEvents mEditRangeAndConstraint As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mDeleteSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mRenameSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mSaveSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mSaveAllSets As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mLoadSets As System.Windows.Forms.ToolStripMenuItem

End Class
