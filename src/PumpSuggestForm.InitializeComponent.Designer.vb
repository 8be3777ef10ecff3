Partial Class PumpSuggestForm
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.TIM_ButtonFlash = New System.Windows.Forms.Timer(components)
		Me.BTN_ApplyPumpData = New System.Windows.Forms.Button
		Me.BTN_ShowPump = New System.Windows.Forms.Button
		Me.BTN_File = New System.Windows.Forms.Button
		Me.BTN_Copy = New System.Windows.Forms.Button
		Me.FRM_Pump = New System.Windows.Forms.GroupBox
		Me.CMB_BasisPump = New AFTComboBox
		Me.LBL_OperatingFlow = New System.Windows.Forms.Label
		Me.LBL_OperatingFlowHeader = New System.Windows.Forms.Label
		Me.LBL_OperatingNPSHA = New System.Windows.Forms.Label
		Me.LBL_OperatingHead = New System.Windows.Forms.Label
		Me.LBL_OperatingNPSHAHeader = New System.Windows.Forms.Label
		Me.LBL_OperatingHeadHeader = New System.Windows.Forms.Label
		Me.BTN_Search = New System.Windows.Forms.Button
		Me.FRM_Criteria = New System.Windows.Forms.GroupBox
		Me.CHK_BEP = New System.Windows.Forms.CheckBox
		Me.CHK_NPSH = New System.Windows.Forms.CheckBox
		Me.FRM_NPSH = New System.Windows.Forms.GroupBox
		Me.TXT_NPSHLow = New System.Windows.Forms.TextBox
		Me.LBL_NPSHLow = New System.Windows.Forms.Label
		Me.FRM_BEP = New System.Windows.Forms.GroupBox
		Me.TXT_BEPHigh = New System.Windows.Forms.TextBox
		Me.TXT_BEPLow = New System.Windows.Forms.TextBox
		Me.LBL_BEPHigh = New System.Windows.Forms.Label
		Me.LBL_BEPLow = New System.Windows.Forms.Label
		Me.FRM_Head = New System.Windows.Forms.GroupBox
		Me.TXT_HeadLow = New System.Windows.Forms.TextBox
		Me.TXT_HeadHigh = New System.Windows.Forms.TextBox
		Me.LBL_HeadLow = New System.Windows.Forms.Label
		Me.LBL_HeadHigh = New System.Windows.Forms.Label
		Me.BTN_Default = New System.Windows.Forms.Button
		Me.BTN_Help = New System.Windows.Forms.Button
		Me.BTN_Close = New System.Windows.Forms.Button
		Me.FRM_SourceDB = New System.Windows.Forms.GroupBox
		Me.CMB_InternetDatabase = New AFTComboBox
		Me.OPT_SourceDBType_Internet = New System.Windows.Forms.RadioButton
		Me.OPT_SourceDBType_AllAvailable = New System.Windows.Forms.RadioButton
		Me.OPT_SourceDBType_AllConnected = New System.Windows.Forms.RadioButton
		Me.BTN_SelectSourceDB = New System.Windows.Forms.Button
		Me.OPT_SourceDBType_AvailableExternal = New System.Windows.Forms.RadioButton
		Me.OPT_SourceDBType_LocalUserDB = New System.Windows.Forms.RadioButton
		Me.OPT_SourceDBType_Other = New System.Windows.Forms.RadioButton
		Me.LBL_SourceDBFileNameHeader = New System.Windows.Forms.Label
		Me.LBL_SourceDBTitleHeader = New System.Windows.Forms.Label
		Me.LBL_SourceDBTitle = New System.Windows.Forms.Label
		Me.LBL_SourceDBFileName = New System.Windows.Forms.Label
		Me.GRD_Pumps = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
		Me.FRM_Sort = New System.Windows.Forms.GroupBox
		Me.OPT_Sort_BEPProximity = New System.Windows.Forms.RadioButton
		Me.OPT_Sort_OPProximity = New System.Windows.Forms.RadioButton
		Me.OPT_Sort_Alphabetically = New System.Windows.Forms.RadioButton
		Me.LBL_DatabaseFile = New System.Windows.Forms.Label
		Me.LBL_Database = New System.Windows.Forms.Label
		Me.cmFlow = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.mVolFlow = New System.Windows.Forms.ToolStripMenuItem()
		Me.mMassFlow = New System.Windows.Forms.ToolStripMenuItem()
		Me.mInUnits = New System.Windows.Forms.ToolStripMenuItem()
		Me.FRM_Pump.SuspendLayout()
		Me.FRM_Criteria.SuspendLayout()
		Me.FRM_NPSH.SuspendLayout()
		Me.FRM_BEP.SuspendLayout()
		Me.FRM_Head.SuspendLayout()
		Me.FRM_SourceDB.SuspendLayout()
		CType(Me.GRD_Pumps, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.FRM_Sort.SuspendLayout()
		Me.cmFlow.SuspendLayout()
		Me.SuspendLayout()
		'
		'TIM_ButtonFlash
		'
		Me.TIM_ButtonFlash.Interval = 250
		'
		'BTN_ApplyPumpData
		'
		Me.BTN_ApplyPumpData.BackColor = System.Drawing.SystemColors.Control
		Me.BTN_ApplyPumpData.Cursor = System.Windows.Forms.Cursors.Default
		Me.BTN_ApplyPumpData.Enabled = False
		Me.BTN_ApplyPumpData.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_ApplyPumpData.Location = New System.Drawing.Point(551, 309)
		Me.BTN_ApplyPumpData.Name = "BTN_ApplyPumpData"
		Me.BTN_ApplyPumpData.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BTN_ApplyPumpData.Size = New System.Drawing.Size(113, 22)
		Me.BTN_ApplyPumpData.TabIndex = 47
		Me.BTN_ApplyPumpData.Text = "Apply Pump Data..."
		Me.BTN_ApplyPumpData.UseVisualStyleBackColor = False
		'
		'BTN_ShowPump
		'
		Me.BTN_ShowPump.BackColor = System.Drawing.SystemColors.Control
		Me.BTN_ShowPump.Cursor = System.Windows.Forms.Cursors.Default
		Me.BTN_ShowPump.Enabled = False
		Me.BTN_ShowPump.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_ShowPump.Location = New System.Drawing.Point(667, 309)
		Me.BTN_ShowPump.Name = "BTN_ShowPump"
		Me.BTN_ShowPump.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BTN_ShowPump.Size = New System.Drawing.Size(112, 22)
		Me.BTN_ShowPump.TabIndex = 48
		Me.BTN_ShowPump.Text = "Sho&w Pump Curve..."
		Me.BTN_ShowPump.UseVisualStyleBackColor = False
		'
		'BTN_File
		'
		Me.BTN_File.BackColor = System.Drawing.SystemColors.Control
		Me.BTN_File.Cursor = System.Windows.Forms.Cursors.Default
		Me.BTN_File.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_File.Location = New System.Drawing.Point(238, 309)
		Me.BTN_File.Name = "BTN_File"
		Me.BTN_File.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BTN_File.Size = New System.Drawing.Size(94, 22)
		Me.BTN_File.TabIndex = 46
		Me.BTN_File.Text = "Send To &File..."
		Me.BTN_File.UseVisualStyleBackColor = False
		'
		'BTN_Copy
		'
		Me.BTN_Copy.BackColor = System.Drawing.SystemColors.Control
		Me.BTN_Copy.Cursor = System.Windows.Forms.Cursors.Default
		Me.BTN_Copy.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_Copy.Location = New System.Drawing.Point(133, 309)
		Me.BTN_Copy.Name = "BTN_Copy"
		Me.BTN_Copy.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BTN_Copy.Size = New System.Drawing.Size(94, 22)
		Me.BTN_Copy.TabIndex = 45
		Me.BTN_Copy.Text = "Cop&y All"
		Me.BTN_Copy.UseVisualStyleBackColor = False
		'
		'FRM_Pump
		'
		Me.FRM_Pump.BackColor = System.Drawing.SystemColors.Control
		Me.FRM_Pump.Controls.Add(Me.CMB_BasisPump)
		Me.FRM_Pump.Controls.Add(Me.LBL_OperatingFlow)
		Me.FRM_Pump.Controls.Add(Me.LBL_OperatingFlowHeader)
		Me.FRM_Pump.Controls.Add(Me.LBL_OperatingNPSHA)
		Me.FRM_Pump.Controls.Add(Me.LBL_OperatingHead)
		Me.FRM_Pump.Controls.Add(Me.LBL_OperatingNPSHAHeader)
		Me.FRM_Pump.Controls.Add(Me.LBL_OperatingHeadHeader)
		Me.FRM_Pump.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FRM_Pump.Location = New System.Drawing.Point(13, 10)
		Me.FRM_Pump.Name = "FRM_Pump"
		Me.FRM_Pump.Padding = New System.Windows.Forms.Padding(0)
		Me.FRM_Pump.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FRM_Pump.Size = New System.Drawing.Size(340, 103)
		Me.FRM_Pump.TabIndex = 2
		Me.FRM_Pump.TabStop = False
		Me.FRM_Pump.Text = "Basis Pump From Model"
		'
		'CMB_BasisPump
		'
		Me.CMB_BasisPump.BackColor = System.Drawing.SystemColors.Window
		Me.CMB_BasisPump.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_BasisPump.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CMB_BasisPump.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CMB_BasisPump.Location = New System.Drawing.Point(17, 19)
		Me.CMB_BasisPump.Name = "CMB_BasisPump"
		Me.CMB_BasisPump.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_BasisPump.Size = New System.Drawing.Size(301, 21)
		Me.CMB_BasisPump.TabIndex = 3
		'
		'LBL_OperatingFlow
		'
		Me.LBL_OperatingFlow.BackColor = System.Drawing.Color.Transparent
		Me.LBL_OperatingFlow.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_OperatingFlow.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_OperatingFlow.Location = New System.Drawing.Point(161, 63)
		Me.LBL_OperatingFlow.Name = "LBL_OperatingFlow"
		Me.LBL_OperatingFlow.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_OperatingFlow.Size = New System.Drawing.Size(166, 19)
		Me.LBL_OperatingFlow.TabIndex = 7
		'
		'LBL_OperatingFlowHeader
		'
		Me.LBL_OperatingFlowHeader.BackColor = System.Drawing.Color.Transparent
		Me.LBL_OperatingFlowHeader.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_OperatingFlowHeader.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_OperatingFlowHeader.Location = New System.Drawing.Point(17, 63)
		Me.LBL_OperatingFlowHeader.Name = "LBL_OperatingFlowHeader"
		Me.LBL_OperatingFlowHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_OperatingFlowHeader.Size = New System.Drawing.Size(133, 19)
		Me.LBL_OperatingFlowHeader.TabIndex = 6
		Me.LBL_OperatingFlowHeader.Text = "Flow Rate:"
		'
		'LBL_OperatingNPSHA
		'
		Me.LBL_OperatingNPSHA.BackColor = System.Drawing.Color.Transparent
		Me.LBL_OperatingNPSHA.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_OperatingNPSHA.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_OperatingNPSHA.Location = New System.Drawing.Point(162, 82)
		Me.LBL_OperatingNPSHA.Name = "LBL_OperatingNPSHA"
		Me.LBL_OperatingNPSHA.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_OperatingNPSHA.Size = New System.Drawing.Size(166, 19)
		Me.LBL_OperatingNPSHA.TabIndex = 9
		'
		'LBL_OperatingHead
		'
		Me.LBL_OperatingHead.BackColor = System.Drawing.Color.Transparent
		Me.LBL_OperatingHead.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_OperatingHead.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_OperatingHead.Location = New System.Drawing.Point(161, 45)
		Me.LBL_OperatingHead.Name = "LBL_OperatingHead"
		Me.LBL_OperatingHead.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_OperatingHead.Size = New System.Drawing.Size(166, 19)
		Me.LBL_OperatingHead.TabIndex = 5
		'
		'LBL_OperatingNPSHAHeader
		'
		Me.LBL_OperatingNPSHAHeader.BackColor = System.Drawing.Color.Transparent
		Me.LBL_OperatingNPSHAHeader.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_OperatingNPSHAHeader.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_OperatingNPSHAHeader.Location = New System.Drawing.Point(17, 82)
		Me.LBL_OperatingNPSHAHeader.Name = "LBL_OperatingNPSHAHeader"
		Me.LBL_OperatingNPSHAHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_OperatingNPSHAHeader.Size = New System.Drawing.Size(133, 19)
		Me.LBL_OperatingNPSHAHeader.TabIndex = 8
		Me.LBL_OperatingNPSHAHeader.Text = "NPSHA:"
		'
		'LBL_OperatingHeadHeader
		'
		Me.LBL_OperatingHeadHeader.BackColor = System.Drawing.Color.Transparent
		Me.LBL_OperatingHeadHeader.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_OperatingHeadHeader.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_OperatingHeadHeader.Location = New System.Drawing.Point(17, 45)
		Me.LBL_OperatingHeadHeader.Name = "LBL_OperatingHeadHeader"
		Me.LBL_OperatingHeadHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_OperatingHeadHeader.Size = New System.Drawing.Size(141, 19)
		Me.LBL_OperatingHeadHeader.TabIndex = 4
		Me.LBL_OperatingHeadHeader.Text = "Operating Point Head Rise:"
		'
		'BTN_Search
		'
		Me.BTN_Search.BackColor = System.Drawing.SystemColors.Control
		Me.BTN_Search.Cursor = System.Windows.Forms.Cursors.Default
		Me.BTN_Search.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_Search.Location = New System.Drawing.Point(14, 309)
		Me.BTN_Search.Name = "BTN_Search"
		Me.BTN_Search.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BTN_Search.Size = New System.Drawing.Size(90, 22)
		Me.BTN_Search.TabIndex = 44
		Me.BTN_Search.Text = "&Search"
		Me.BTN_Search.UseVisualStyleBackColor = False
		'
		'FRM_Criteria
		'
		Me.FRM_Criteria.BackColor = System.Drawing.SystemColors.Control
		Me.FRM_Criteria.Controls.Add(Me.CHK_BEP)
		Me.FRM_Criteria.Controls.Add(Me.CHK_NPSH)
		Me.FRM_Criteria.Controls.Add(Me.FRM_NPSH)
		Me.FRM_Criteria.Controls.Add(Me.FRM_BEP)
		Me.FRM_Criteria.Controls.Add(Me.FRM_Head)
		Me.FRM_Criteria.Controls.Add(Me.BTN_Default)
		Me.FRM_Criteria.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FRM_Criteria.Location = New System.Drawing.Point(13, 118)
		Me.FRM_Criteria.Name = "FRM_Criteria"
		Me.FRM_Criteria.Padding = New System.Windows.Forms.Padding(0)
		Me.FRM_Criteria.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FRM_Criteria.Size = New System.Drawing.Size(340, 183)
		Me.FRM_Criteria.TabIndex = 10
		Me.FRM_Criteria.TabStop = False
		Me.FRM_Criteria.Text = "Database Pumps With Respect to Basis Pump Operating Point"
		'
		'CHK_BEP
		'
		Me.CHK_BEP.BackColor = System.Drawing.SystemColors.Control
		Me.CHK_BEP.Cursor = System.Windows.Forms.Cursors.Default
		Me.CHK_BEP.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CHK_BEP.Location = New System.Drawing.Point(181, 19)
		Me.CHK_BEP.Name = "CHK_BEP"
		Me.CHK_BEP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CHK_BEP.Size = New System.Drawing.Size(90, 17)
		Me.CHK_BEP.TabIndex = 17
		Me.CHK_BEP.Text = "BEP Pro&ximity"
		Me.CHK_BEP.UseVisualStyleBackColor = False
		'
		'CHK_NPSH
		'
		Me.CHK_NPSH.BackColor = System.Drawing.SystemColors.Control
		Me.CHK_NPSH.Cursor = System.Windows.Forms.Cursors.Default
		Me.CHK_NPSH.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CHK_NPSH.Location = New System.Drawing.Point(23, 97)
		Me.CHK_NPSH.Name = "CHK_NPSH"
		Me.CHK_NPSH.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CHK_NPSH.Size = New System.Drawing.Size(98, 17)
		Me.CHK_NPSH.TabIndex = 23
		Me.CHK_NPSH.Text = "N&PSH Proximity"
		Me.CHK_NPSH.UseVisualStyleBackColor = False
		'
		'FRM_NPSH
		'
		Me.FRM_NPSH.BackColor = System.Drawing.SystemColors.Control
		Me.FRM_NPSH.Controls.Add(Me.TXT_NPSHLow)
		Me.FRM_NPSH.Controls.Add(Me.LBL_NPSHLow)
		Me.FRM_NPSH.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FRM_NPSH.Location = New System.Drawing.Point(16, 97)
		Me.FRM_NPSH.Name = "FRM_NPSH"
		Me.FRM_NPSH.Padding = New System.Windows.Forms.Padding(0)
		Me.FRM_NPSH.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FRM_NPSH.Size = New System.Drawing.Size(146, 53)
		Me.FRM_NPSH.TabIndex = 22
		Me.FRM_NPSH.TabStop = False
		'
		'TXT_NPSHLow
		'
		Me.TXT_NPSHLow.AcceptsReturn = True
		Me.TXT_NPSHLow.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_NPSHLow.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_NPSHLow.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_NPSHLow.Location = New System.Drawing.Point(80, 21)
		Me.TXT_NPSHLow.MaxLength = 0
		Me.TXT_NPSHLow.Name = "TXT_NPSHLow"
		Me.TXT_NPSHLow.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_NPSHLow.Size = New System.Drawing.Size(49, 20)
		Me.TXT_NPSHLow.TabIndex = 25
		'
		'LBL_NPSHLow
		'
		Me.LBL_NPSHLow.BackColor = System.Drawing.Color.Transparent
		Me.LBL_NPSHLow.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_NPSHLow.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_NPSHLow.Location = New System.Drawing.Point(11, 26)
		Me.LBL_NPSHLow.Name = "LBL_NPSHLow"
		Me.LBL_NPSHLow.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_NPSHLow.Size = New System.Drawing.Size(64, 19)
		Me.LBL_NPSHLow.TabIndex = 24
		Me.LBL_NPSHLow.Text = "At Least (&%):"
		'
		'FRM_BEP
		'
		Me.FRM_BEP.BackColor = System.Drawing.SystemColors.Control
		Me.FRM_BEP.Controls.Add(Me.TXT_BEPHigh)
		Me.FRM_BEP.Controls.Add(Me.TXT_BEPLow)
		Me.FRM_BEP.Controls.Add(Me.LBL_BEPHigh)
		Me.FRM_BEP.Controls.Add(Me.LBL_BEPLow)
		Me.FRM_BEP.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FRM_BEP.Location = New System.Drawing.Point(174, 19)
		Me.FRM_BEP.Name = "FRM_BEP"
		Me.FRM_BEP.Padding = New System.Windows.Forms.Padding(0)
		Me.FRM_BEP.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FRM_BEP.Size = New System.Drawing.Size(146, 72)
		Me.FRM_BEP.TabIndex = 16
		Me.FRM_BEP.TabStop = False
		'
		'TXT_BEPHigh
		'
		Me.TXT_BEPHigh.AcceptsReturn = True
		Me.TXT_BEPHigh.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_BEPHigh.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_BEPHigh.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_BEPHigh.Location = New System.Drawing.Point(80, 21)
		Me.TXT_BEPHigh.MaxLength = 0
		Me.TXT_BEPHigh.Name = "TXT_BEPHigh"
		Me.TXT_BEPHigh.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_BEPHigh.Size = New System.Drawing.Size(49, 20)
		Me.TXT_BEPHigh.TabIndex = 19
		'
		'TXT_BEPLow
		'
		Me.TXT_BEPLow.AcceptsReturn = True
		Me.TXT_BEPLow.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_BEPLow.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_BEPLow.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_BEPLow.Location = New System.Drawing.Point(81, 45)
		Me.TXT_BEPLow.MaxLength = 0
		Me.TXT_BEPLow.Name = "TXT_BEPLow"
		Me.TXT_BEPLow.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_BEPLow.Size = New System.Drawing.Size(49, 20)
		Me.TXT_BEPLow.TabIndex = 21
		'
		'LBL_BEPHigh
		'
		Me.LBL_BEPHigh.BackColor = System.Drawing.Color.Transparent
		Me.LBL_BEPHigh.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_BEPHigh.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_BEPHigh.Location = New System.Drawing.Point(11, 25)
		Me.LBL_BEPHigh.Name = "LBL_BEPHigh"
		Me.LBL_BEPHigh.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_BEPHigh.Size = New System.Drawing.Size(64, 19)
		Me.LBL_BEPHigh.TabIndex = 18
		Me.LBL_BEPHigh.Text = "A&t Most (%):"
		'
		'LBL_BEPLow
		'
		Me.LBL_BEPLow.BackColor = System.Drawing.Color.Transparent
		Me.LBL_BEPLow.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_BEPLow.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_BEPLow.Location = New System.Drawing.Point(11, 46)
		Me.LBL_BEPLow.Name = "LBL_BEPLow"
		Me.LBL_BEPLow.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_BEPLow.Size = New System.Drawing.Size(68, 19)
		Me.LBL_BEPLow.TabIndex = 20
		Me.LBL_BEPLow.Text = "&At Least (%):"
		'
		'FRM_Head
		'
		Me.FRM_Head.BackColor = System.Drawing.SystemColors.Control
		Me.FRM_Head.Controls.Add(Me.TXT_HeadLow)
		Me.FRM_Head.Controls.Add(Me.TXT_HeadHigh)
		Me.FRM_Head.Controls.Add(Me.LBL_HeadLow)
		Me.FRM_Head.Controls.Add(Me.LBL_HeadHigh)
		Me.FRM_Head.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FRM_Head.Location = New System.Drawing.Point(16, 19)
		Me.FRM_Head.Name = "FRM_Head"
		Me.FRM_Head.Padding = New System.Windows.Forms.Padding(0)
		Me.FRM_Head.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FRM_Head.Size = New System.Drawing.Size(146, 72)
		Me.FRM_Head.TabIndex = 11
		Me.FRM_Head.TabStop = False
		Me.FRM_Head.Text = "Pump Head Proximity"
		'
		'TXT_HeadLow
		'
		Me.TXT_HeadLow.AcceptsReturn = True
		Me.TXT_HeadLow.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_HeadLow.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_HeadLow.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_HeadLow.Location = New System.Drawing.Point(80, 45)
		Me.TXT_HeadLow.MaxLength = 0
		Me.TXT_HeadLow.Name = "TXT_HeadLow"
		Me.TXT_HeadLow.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_HeadLow.Size = New System.Drawing.Size(49, 20)
		Me.TXT_HeadLow.TabIndex = 15
		'
		'TXT_HeadHigh
		'
		Me.TXT_HeadHigh.AcceptsReturn = True
		Me.TXT_HeadHigh.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_HeadHigh.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_HeadHigh.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TXT_HeadHigh.Location = New System.Drawing.Point(80, 21)
		Me.TXT_HeadHigh.MaxLength = 0
		Me.TXT_HeadHigh.Name = "TXT_HeadHigh"
		Me.TXT_HeadHigh.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_HeadHigh.Size = New System.Drawing.Size(49, 20)
		Me.TXT_HeadHigh.TabIndex = 13
		'
		'LBL_HeadLow
		'
		Me.LBL_HeadLow.BackColor = System.Drawing.Color.Transparent
		Me.LBL_HeadLow.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_HeadLow.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_HeadLow.Location = New System.Drawing.Point(10, 46)
		Me.LBL_HeadLow.Name = "LBL_HeadLow"
		Me.LBL_HeadLow.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_HeadLow.Size = New System.Drawing.Size(68, 19)
		Me.LBL_HeadLow.TabIndex = 14
		Me.LBL_HeadLow.Text = "At L&east (%):"
		'
		'LBL_HeadHigh
		'
		Me.LBL_HeadHigh.BackColor = System.Drawing.Color.Transparent
		Me.LBL_HeadHigh.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_HeadHigh.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_HeadHigh.Location = New System.Drawing.Point(11, 25)
		Me.LBL_HeadHigh.Name = "LBL_HeadHigh"
		Me.LBL_HeadHigh.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_HeadHigh.Size = New System.Drawing.Size(64, 19)
		Me.LBL_HeadHigh.TabIndex = 12
		Me.LBL_HeadHigh.Text = "At &Most (%):"
		'
		'BTN_Default
		'
		Me.BTN_Default.BackColor = System.Drawing.SystemColors.Control
		Me.BTN_Default.Cursor = System.Windows.Forms.Cursors.Default
		Me.BTN_Default.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_Default.Location = New System.Drawing.Point(245, 129)
		Me.BTN_Default.Name = "BTN_Default"
		Me.BTN_Default.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BTN_Default.Size = New System.Drawing.Size(75, 22)
		Me.BTN_Default.TabIndex = 26
		Me.BTN_Default.Text = "&Default"
		Me.BTN_Default.UseVisualStyleBackColor = False
		'
		'BTN_Help
		'
		Me.BTN_Help.BackColor = System.Drawing.SystemColors.Control
		Me.BTN_Help.Cursor = System.Windows.Forms.Cursors.Default
		Me.BTN_Help.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_Help.Location = New System.Drawing.Point(690, 46)
		Me.BTN_Help.Name = "BTN_Help"
		Me.BTN_Help.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BTN_Help.Size = New System.Drawing.Size(90, 22)
		Me.BTN_Help.TabIndex = 1
		Me.BTN_Help.Text = "&Help"
		Me.BTN_Help.UseVisualStyleBackColor = False
		'
		'BTN_Close
		'
		Me.BTN_Close.BackColor = System.Drawing.SystemColors.Control
		Me.BTN_Close.Cursor = System.Windows.Forms.Cursors.Default
		Me.BTN_Close.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.BTN_Close.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_Close.Location = New System.Drawing.Point(690, 16)
		Me.BTN_Close.Name = "BTN_Close"
		Me.BTN_Close.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BTN_Close.Size = New System.Drawing.Size(90, 22)
		Me.BTN_Close.TabIndex = 0
		Me.BTN_Close.Text = "Cl&ose"
		Me.BTN_Close.UseVisualStyleBackColor = False
		'
		'FRM_SourceDB
		'
		Me.FRM_SourceDB.BackColor = System.Drawing.SystemColors.Control
		Me.FRM_SourceDB.Controls.Add(Me.CMB_InternetDatabase)
		Me.FRM_SourceDB.Controls.Add(Me.OPT_SourceDBType_Internet)
		Me.FRM_SourceDB.Controls.Add(Me.OPT_SourceDBType_AllAvailable)
		Me.FRM_SourceDB.Controls.Add(Me.OPT_SourceDBType_AllConnected)
		Me.FRM_SourceDB.Controls.Add(Me.BTN_SelectSourceDB)
		Me.FRM_SourceDB.Controls.Add(Me.OPT_SourceDBType_AvailableExternal)
		Me.FRM_SourceDB.Controls.Add(Me.OPT_SourceDBType_LocalUserDB)
		Me.FRM_SourceDB.Controls.Add(Me.OPT_SourceDBType_Other)
		Me.FRM_SourceDB.Controls.Add(Me.LBL_SourceDBFileNameHeader)
		Me.FRM_SourceDB.Controls.Add(Me.LBL_SourceDBTitleHeader)
		Me.FRM_SourceDB.Controls.Add(Me.LBL_SourceDBTitle)
		Me.FRM_SourceDB.Controls.Add(Me.LBL_SourceDBFileName)
		Me.FRM_SourceDB.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FRM_SourceDB.Location = New System.Drawing.Point(359, 10)
		Me.FRM_SourceDB.Name = "FRM_SourceDB"
		Me.FRM_SourceDB.Padding = New System.Windows.Forms.Padding(0)
		Me.FRM_SourceDB.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FRM_SourceDB.Size = New System.Drawing.Size(317, 240)
		Me.FRM_SourceDB.TabIndex = 27
		Me.FRM_SourceDB.TabStop = False
		Me.FRM_SourceDB.Text = "Source Database"
		'
		'CMB_InternetDatabase
		'
		Me.CMB_InternetDatabase.BackColor = System.Drawing.SystemColors.Window
		Me.CMB_InternetDatabase.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_InternetDatabase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CMB_InternetDatabase.ForeColor = System.Drawing.SystemColors.WindowText
		Me.CMB_InternetDatabase.Location = New System.Drawing.Point(79, 110)
		Me.CMB_InternetDatabase.Name = "CMB_InternetDatabase"
		Me.CMB_InternetDatabase.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_InternetDatabase.Size = New System.Drawing.Size(226, 21)
		Me.CMB_InternetDatabase.TabIndex = 35
		'
		'OPT_SourceDBType_Internet
		'
		Me.OPT_SourceDBType_Internet.BackColor = System.Drawing.SystemColors.Control
		Me.OPT_SourceDBType_Internet.Cursor = System.Windows.Forms.Cursors.Default
		Me.OPT_SourceDBType_Internet.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OPT_SourceDBType_Internet.Location = New System.Drawing.Point(12, 112)
		Me.OPT_SourceDBType_Internet.Name = "OPT_SourceDBType_Internet"
		Me.OPT_SourceDBType_Internet.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OPT_SourceDBType_Internet.Size = New System.Drawing.Size(67, 18)
		Me.OPT_SourceDBType_Internet.TabIndex = 34
		Me.OPT_SourceDBType_Internet.TabStop = True
		Me.OPT_SourceDBType_Internet.Tag = "5"
		Me.OPT_SourceDBType_Internet.Text = "Internet:"
		Me.OPT_SourceDBType_Internet.UseVisualStyleBackColor = False
		'
		'OPT_SourceDBType_AllAvailable
		'
		Me.OPT_SourceDBType_AllAvailable.BackColor = System.Drawing.SystemColors.Control
		Me.OPT_SourceDBType_AllAvailable.Cursor = System.Windows.Forms.Cursors.Default
		Me.OPT_SourceDBType_AllAvailable.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OPT_SourceDBType_AllAvailable.Location = New System.Drawing.Point(12, 38)
		Me.OPT_SourceDBType_AllAvailable.Name = "OPT_SourceDBType_AllAvailable"
		Me.OPT_SourceDBType_AllAvailable.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OPT_SourceDBType_AllAvailable.Size = New System.Drawing.Size(197, 18)
		Me.OPT_SourceDBType_AllAvailable.TabIndex = 29
		Me.OPT_SourceDBType_AllAvailable.TabStop = True
		Me.OPT_SourceDBType_AllAvailable.Tag = "4"
		Me.OPT_SourceDBType_AllAvailable.Text = "All A&vailable Databases"
		Me.OPT_SourceDBType_AllAvailable.UseVisualStyleBackColor = False
		'
		'OPT_SourceDBType_AllConnected
		'
		Me.OPT_SourceDBType_AllConnected.BackColor = System.Drawing.SystemColors.Control
		Me.OPT_SourceDBType_AllConnected.Cursor = System.Windows.Forms.Cursors.Default
		Me.OPT_SourceDBType_AllConnected.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OPT_SourceDBType_AllConnected.Location = New System.Drawing.Point(12, 19)
		Me.OPT_SourceDBType_AllConnected.Name = "OPT_SourceDBType_AllConnected"
		Me.OPT_SourceDBType_AllConnected.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OPT_SourceDBType_AllConnected.Size = New System.Drawing.Size(146, 18)
		Me.OPT_SourceDBType_AllConnected.TabIndex = 28
		Me.OPT_SourceDBType_AllConnected.TabStop = True
		Me.OPT_SourceDBType_AllConnected.Tag = "1"
		Me.OPT_SourceDBType_AllConnected.Text = "All &Connected Databases"
		Me.OPT_SourceDBType_AllConnected.UseVisualStyleBackColor = False
		'
		'BTN_SelectSourceDB
		'
		Me.BTN_SelectSourceDB.BackColor = System.Drawing.SystemColors.Control
		Me.BTN_SelectSourceDB.Cursor = System.Windows.Forms.Cursors.Default
		Me.BTN_SelectSourceDB.Enabled = False
		Me.BTN_SelectSourceDB.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_SelectSourceDB.Location = New System.Drawing.Point(176, 82)
		Me.BTN_SelectSourceDB.Name = "BTN_SelectSourceDB"
		Me.BTN_SelectSourceDB.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BTN_SelectSourceDB.Size = New System.Drawing.Size(114, 22)
		Me.BTN_SelectSourceDB.TabIndex = 33
		Me.BTN_SelectSourceDB.Text = "Se&lect Database..."
		Me.BTN_SelectSourceDB.UseVisualStyleBackColor = False
		'
		'OPT_SourceDBType_AvailableExternal
		'
		Me.OPT_SourceDBType_AvailableExternal.BackColor = System.Drawing.SystemColors.Control
		Me.OPT_SourceDBType_AvailableExternal.Cursor = System.Windows.Forms.Cursors.Default
		Me.OPT_SourceDBType_AvailableExternal.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OPT_SourceDBType_AvailableExternal.Location = New System.Drawing.Point(12, 75)
		Me.OPT_SourceDBType_AvailableExternal.Name = "OPT_SourceDBType_AvailableExternal"
		Me.OPT_SourceDBType_AvailableExternal.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OPT_SourceDBType_AvailableExternal.Size = New System.Drawing.Size(167, 18)
		Me.OPT_SourceDBType_AvailableExternal.TabIndex = 31
		Me.OPT_SourceDBType_AvailableExternal.TabStop = True
		Me.OPT_SourceDBType_AvailableExternal.Tag = "0"
		Me.OPT_SourceDBType_AvailableExternal.Text = "Currently Ava&ilable External"
		Me.OPT_SourceDBType_AvailableExternal.UseVisualStyleBackColor = False
		'
		'OPT_SourceDBType_LocalUserDB
		'
		Me.OPT_SourceDBType_LocalUserDB.BackColor = System.Drawing.SystemColors.Control
		Me.OPT_SourceDBType_LocalUserDB.Cursor = System.Windows.Forms.Cursors.Default
		Me.OPT_SourceDBType_LocalUserDB.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OPT_SourceDBType_LocalUserDB.Location = New System.Drawing.Point(12, 57)
		Me.OPT_SourceDBType_LocalUserDB.Name = "OPT_SourceDBType_LocalUserDB"
		Me.OPT_SourceDBType_LocalUserDB.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OPT_SourceDBType_LocalUserDB.Size = New System.Drawing.Size(199, 18)
		Me.OPT_SourceDBType_LocalUserDB.TabIndex = 30
		Me.OPT_SourceDBType_LocalUserDB.TabStop = True
		Me.OPT_SourceDBType_LocalUserDB.Tag = "2"
		Me.OPT_SourceDBType_LocalUserDB.Text = "Local &User Database"
		Me.OPT_SourceDBType_LocalUserDB.UseVisualStyleBackColor = False
		'
		'OPT_SourceDBType_Other
		'
		Me.OPT_SourceDBType_Other.BackColor = System.Drawing.SystemColors.Control
		Me.OPT_SourceDBType_Other.Cursor = System.Windows.Forms.Cursors.Default
		Me.OPT_SourceDBType_Other.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OPT_SourceDBType_Other.Location = New System.Drawing.Point(12, 94)
		Me.OPT_SourceDBType_Other.Name = "OPT_SourceDBType_Other"
		Me.OPT_SourceDBType_Other.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OPT_SourceDBType_Other.Size = New System.Drawing.Size(89, 18)
		Me.OPT_SourceDBType_Other.TabIndex = 32
		Me.OPT_SourceDBType_Other.TabStop = True
		Me.OPT_SourceDBType_Other.Tag = "3"
		Me.OPT_SourceDBType_Other.Text = "Othe&r External"
		Me.OPT_SourceDBType_Other.UseVisualStyleBackColor = False
		'
		'LBL_SourceDBFileNameHeader
		'
		Me.LBL_SourceDBFileNameHeader.BackColor = System.Drawing.Color.Transparent
		Me.LBL_SourceDBFileNameHeader.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_SourceDBFileNameHeader.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_SourceDBFileNameHeader.Location = New System.Drawing.Point(12, 135)
		Me.LBL_SourceDBFileNameHeader.Name = "LBL_SourceDBFileNameHeader"
		Me.LBL_SourceDBFileNameHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_SourceDBFileNameHeader.Size = New System.Drawing.Size(69, 13)
		Me.LBL_SourceDBFileNameHeader.TabIndex = 36
		Me.LBL_SourceDBFileNameHeader.Text = "Filename:"
		'
		'LBL_SourceDBTitleHeader
		'
		Me.LBL_SourceDBTitleHeader.BackColor = System.Drawing.Color.Transparent
		Me.LBL_SourceDBTitleHeader.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_SourceDBTitleHeader.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_SourceDBTitleHeader.Location = New System.Drawing.Point(12, 182)
		Me.LBL_SourceDBTitleHeader.Name = "LBL_SourceDBTitleHeader"
		Me.LBL_SourceDBTitleHeader.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_SourceDBTitleHeader.Size = New System.Drawing.Size(113, 13)
		Me.LBL_SourceDBTitleHeader.TabIndex = 38
		Me.LBL_SourceDBTitleHeader.Text = "Database Name/Title:"
		'
		'LBL_SourceDBTitle
		'
		Me.LBL_SourceDBTitle.BackColor = System.Drawing.SystemColors.Control
		Me.LBL_SourceDBTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.LBL_SourceDBTitle.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_SourceDBTitle.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_SourceDBTitle.Location = New System.Drawing.Point(12, 197)
		Me.LBL_SourceDBTitle.Name = "LBL_SourceDBTitle"
		Me.LBL_SourceDBTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_SourceDBTitle.Size = New System.Drawing.Size(293, 31)
		Me.LBL_SourceDBTitle.TabIndex = 39
		'
		'LBL_SourceDBFileName
		'
		Me.LBL_SourceDBFileName.BackColor = System.Drawing.SystemColors.Control
		Me.LBL_SourceDBFileName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.LBL_SourceDBFileName.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_SourceDBFileName.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_SourceDBFileName.Location = New System.Drawing.Point(12, 149)
		Me.LBL_SourceDBFileName.Name = "LBL_SourceDBFileName"
		Me.LBL_SourceDBFileName.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_SourceDBFileName.Size = New System.Drawing.Size(293, 31)
		Me.LBL_SourceDBFileName.TabIndex = 37
		'
		'GRD_Pumps
		'
		Me.GRD_Pumps.Cols = 9
		Me.GRD_Pumps.ColumnInfo = "9,1,0,0,0,95,Columns:"
		Me.GRD_Pumps.GridColorFixed = System.Drawing.SystemColors.ControlDark
		Me.GRD_Pumps.Location = New System.Drawing.Point(13, 338)
		Me.GRD_Pumps.Name = "GRD_Pumps"
		Me.GRD_Pumps.NodeClosedPicture = Nothing
		Me.GRD_Pumps.NodeOpenPicture = Nothing
		Me.GRD_Pumps.OutlineCol = -1
		Me.GRD_Pumps.Rows = 5
		Me.GRD_Pumps.Size = New System.Drawing.Size(765, 130)
		Me.GRD_Pumps.TabIndex = 49
		Me.GRD_Pumps.TreeColor = System.Drawing.Color.DarkGray
		'
		'FRM_Sort
		'
		Me.FRM_Sort.BackColor = System.Drawing.SystemColors.Control
		Me.FRM_Sort.Controls.Add(Me.OPT_Sort_BEPProximity)
		Me.FRM_Sort.Controls.Add(Me.OPT_Sort_OPProximity)
		Me.FRM_Sort.Controls.Add(Me.OPT_Sort_Alphabetically)
		Me.FRM_Sort.ForeColor = System.Drawing.SystemColors.ControlText
		Me.FRM_Sort.Location = New System.Drawing.Point(359, 254)
		Me.FRM_Sort.Name = "FRM_Sort"
		Me.FRM_Sort.Padding = New System.Windows.Forms.Padding(0)
		Me.FRM_Sort.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FRM_Sort.Size = New System.Drawing.Size(178, 76)
		Me.FRM_Sort.TabIndex = 40
		Me.FRM_Sort.TabStop = False
		Me.FRM_Sort.Text = "Sort List"
		'
		'OPT_Sort_BEPProximity
		'
		Me.OPT_Sort_BEPProximity.BackColor = System.Drawing.SystemColors.Control
		Me.OPT_Sort_BEPProximity.Cursor = System.Windows.Forms.Cursors.Default
		Me.OPT_Sort_BEPProximity.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OPT_Sort_BEPProximity.Location = New System.Drawing.Point(12, 38)
		Me.OPT_Sort_BEPProximity.Name = "OPT_Sort_BEPProximity"
		Me.OPT_Sort_BEPProximity.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OPT_Sort_BEPProximity.Size = New System.Drawing.Size(162, 17)
		Me.OPT_Sort_BEPProximity.TabIndex = 42
		Me.OPT_Sort_BEPProximity.TabStop = True
		Me.OPT_Sort_BEPProximity.Tag = "1"
		Me.OPT_Sort_BEPProximity.Text = "By BEP Proximity to &100%"
		Me.OPT_Sort_BEPProximity.UseVisualStyleBackColor = False
		'
		'OPT_Sort_OPProximity
		'
		Me.OPT_Sort_OPProximity.BackColor = System.Drawing.SystemColors.Control
		Me.OPT_Sort_OPProximity.Cursor = System.Windows.Forms.Cursors.Default
		Me.OPT_Sort_OPProximity.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OPT_Sort_OPProximity.Location = New System.Drawing.Point(12, 20)
		Me.OPT_Sort_OPProximity.Name = "OPT_Sort_OPProximity"
		Me.OPT_Sort_OPProximity.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OPT_Sort_OPProximity.Size = New System.Drawing.Size(162, 17)
		Me.OPT_Sort_OPProximity.TabIndex = 41
		Me.OPT_Sort_OPProximity.TabStop = True
		Me.OPT_Sort_OPProximity.Tag = "0"
		Me.OPT_Sort_OPProximity.Text = "By Operatin&g Point Proximity"
		Me.OPT_Sort_OPProximity.UseVisualStyleBackColor = False
		'
		'OPT_Sort_Alphabetically
		'
		Me.OPT_Sort_Alphabetically.BackColor = System.Drawing.SystemColors.Control
		Me.OPT_Sort_Alphabetically.Cursor = System.Windows.Forms.Cursors.Default
		Me.OPT_Sort_Alphabetically.ForeColor = System.Drawing.SystemColors.ControlText
		Me.OPT_Sort_Alphabetically.Location = New System.Drawing.Point(12, 56)
		Me.OPT_Sort_Alphabetically.Name = "OPT_Sort_Alphabetically"
		Me.OPT_Sort_Alphabetically.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.OPT_Sort_Alphabetically.Size = New System.Drawing.Size(162, 17)
		Me.OPT_Sort_Alphabetically.TabIndex = 43
		Me.OPT_Sort_Alphabetically.TabStop = True
		Me.OPT_Sort_Alphabetically.Tag = "2"
		Me.OPT_Sort_Alphabetically.Text = "Alpha&betically"
		Me.OPT_Sort_Alphabetically.UseVisualStyleBackColor = False
		'
		'LBL_DatabaseFile
		'
		Me.LBL_DatabaseFile.BackColor = System.Drawing.Color.Transparent
		Me.LBL_DatabaseFile.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_DatabaseFile.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_DatabaseFile.Location = New System.Drawing.Point(13, 491)
		Me.LBL_DatabaseFile.Name = "LBL_DatabaseFile"
		Me.LBL_DatabaseFile.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_DatabaseFile.Size = New System.Drawing.Size(775, 18)
		Me.LBL_DatabaseFile.TabIndex = 51
		Me.LBL_DatabaseFile.Text = "Database Filename:"
		'
		'LBL_Database
		'
		Me.LBL_Database.BackColor = System.Drawing.Color.Transparent
		Me.LBL_Database.Cursor = System.Windows.Forms.Cursors.Default
		Me.LBL_Database.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LBL_Database.Location = New System.Drawing.Point(13, 474)
		Me.LBL_Database.Name = "LBL_Database"
		Me.LBL_Database.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LBL_Database.Size = New System.Drawing.Size(773, 18)
		Me.LBL_Database.TabIndex = 50
		Me.LBL_Database.Text = "Database:"
		'
		'cmFlow
		'
		Me.cmFlow.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mVolFlow, Me.mMassFlow, Me.mInUnits})
		Me.cmFlow.Name = "cmFlow"
		Me.cmFlow.Size = New System.Drawing.Size(233, 70)
		'
		'mVolFlow
		'
		Me.mVolFlow.Name = "mVolFlow"
		Me.mVolFlow.Size = New System.Drawing.Size(232, 22)
		Me.mVolFlow.Text = "Volume Flow"
		'
		'mMassFlow
		'
		Me.mMassFlow.Name = "mMassFlow"
		Me.mMassFlow.Size = New System.Drawing.Size(232, 22)
		Me.mMassFlow.Text = "Mass Flow"
		'
		'mInUnits
		'
		Me.mInUnits.Name = "mInUnits"
		Me.mInUnits.Size = New System.Drawing.Size(232, 22)
		Me.mInUnits.Text = "In Units from Compressor Fan"
		'
		'PumpSuggestForm
		'
		Me.AcceptButton = Me.BTN_Close
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.BTN_Close
		Me.ClientSize = New System.Drawing.Size(792, 509)
		Me.Controls.Add(Me.BTN_ApplyPumpData)
		Me.Controls.Add(Me.BTN_ShowPump)
		Me.Controls.Add(Me.BTN_File)
		Me.Controls.Add(Me.BTN_Copy)
		Me.Controls.Add(Me.FRM_Pump)
		Me.Controls.Add(Me.BTN_Search)
		Me.Controls.Add(Me.FRM_Criteria)
		Me.Controls.Add(Me.BTN_Help)
		Me.Controls.Add(Me.BTN_Close)
		Me.Controls.Add(Me.FRM_SourceDB)
		Me.Controls.Add(Me.GRD_Pumps)
		Me.Controls.Add(Me.FRM_Sort)
		Me.Controls.Add(Me.LBL_DatabaseFile)
		Me.Controls.Add(Me.LBL_Database)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Location = New System.Drawing.Point(3, 22)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "PumpSuggestForm"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Suggested Pumps"
		Me.FRM_Pump.ResumeLayout(False)
		Me.FRM_Criteria.ResumeLayout(False)
		Me.FRM_NPSH.ResumeLayout(False)
		Me.FRM_NPSH.PerformLayout()
		Me.FRM_BEP.ResumeLayout(False)
		Me.FRM_BEP.PerformLayout()
		Me.FRM_Head.ResumeLayout(False)
		Me.FRM_Head.PerformLayout()
		Me.FRM_SourceDB.ResumeLayout(False)
		CType(Me.GRD_Pumps, System.ComponentModel.ISupportInitialize).EndInit()
		Me.FRM_Sort.ResumeLayout(False)
		Me.cmFlow.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
