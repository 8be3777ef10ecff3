<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class DemoStartupForm
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.PictureBox1 = New System.Windows.Forms.PictureBox()
		Me.PNL_Helps = New AFTPanel()
		Me.LBL_ExampleHelpSI = New System.Windows.Forms.LinkLabel()
		Me.LLBL_ExampleHelpEnglish = New System.Windows.Forms.LinkLabel()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.LBL_OpenHelpFile = New System.Windows.Forms.Label()
		Me.LLBL_AppHelpFileEng = New System.Windows.Forms.LinkLabel()
		Me.LBL_QSVideo = New System.Windows.Forms.Label()
		Me.LBL_QuickStartGuide = New System.Windows.Forms.Label()
		Me.LBL_VideoHeader = New System.Windows.Forms.Label()
		Me.LBL_HelpFilesHeader = New System.Windows.Forms.Label()
		Me.LLBL_QSVideoSI = New System.Windows.Forms.LinkLabel()
		Me.LLBL_QSVideoEnglish = New System.Windows.Forms.LinkLabel()
		Me.LLBL_QuickStartSI = New System.Windows.Forms.LinkLabel()
		Me.LLBL_OnlineTutorials = New System.Windows.Forms.LinkLabel()
		Me.LBL_QuickStartHeader = New System.Windows.Forms.Label()
		Me.LLBL_QuickStartEnglish = New System.Windows.Forms.LinkLabel()
		Me.PNL_GettingHelpBanner = New AFTPanel()
		Me.PNL_DemoOptions = New AFTPanel()
		Me.PNL_Option3 = New AFTPanel()
		Me.BTN_OpenHelpMetric = New System.Windows.Forms.Button()
		Me.BTN_OpenHelpEnglish = New System.Windows.Forms.Button()
		Me.BTN_ShowExamples = New System.Windows.Forms.Button()
		Me.LBL_O3_Purpose = New System.Windows.Forms.Label()
		Me.LBL_O3_B = New System.Windows.Forms.Label()
		Me.LBL_O3_A = New System.Windows.Forms.Label()
		Me.OPT_Option3 = New System.Windows.Forms.RadioButton()
		Me.PNL_Option2 = New AFTPanel()
		Me.LBL_O2_D = New System.Windows.Forms.Label()
		Me.FRM_O2_Modules = New System.Windows.Forms.GroupBox()
		Me.CHK_O2_SSL = New System.Windows.Forms.CheckBox()
		Me.CHK_O2_GSC = New System.Windows.Forms.CheckBox()
		Me.CHK_O2_XTS = New System.Windows.Forms.CheckBox()
		Me.FRM_O2_Units = New System.Windows.Forms.GroupBox()
		Me.RadioButton1 = New System.Windows.Forms.RadioButton()
		Me.RadioButton2 = New System.Windows.Forms.RadioButton()
		Me.FRM_O2_Fluid = New System.Windows.Forms.GroupBox()
		Me.CMB_O2_TemperatureUnits = New AFTComboBox()
		Me.TXT_O2_Temperature = New System.Windows.Forms.TextBox()
		Me.LBL_O2_FluidTemperature = New System.Windows.Forms.Label()
		Me.OPT_O2_Water = New System.Windows.Forms.RadioButton()
		Me.CHK_O2_HeatTransfer = New System.Windows.Forms.CheckBox()
		Me.BTN_O2_BuildModel = New System.Windows.Forms.Button()
		Me.LBL_O2_Purpose = New System.Windows.Forms.Label()
		Me.LBL_O2_C = New System.Windows.Forms.Label()
		Me.LBL_O2_B = New System.Windows.Forms.Label()
		Me.LBL_O2_A = New System.Windows.Forms.Label()
		Me.OPT_Option2 = New System.Windows.Forms.RadioButton()
		Me.PNL_Option1 = New AFTPanel()
		Me.LBL_O1_D = New System.Windows.Forms.Label()
		Me.FRM_O1_Modules = New System.Windows.Forms.GroupBox()
		Me.CHK_O1_SSL = New System.Windows.Forms.CheckBox()
		Me.CHK_O1_GSC = New System.Windows.Forms.CheckBox()
		Me.CHK_O1_XTS = New System.Windows.Forms.CheckBox()
		Me.FRM_O1_Units = New System.Windows.Forms.GroupBox()
		Me.OPT_O1_UnitSystem_BothUS = New System.Windows.Forms.RadioButton()
		Me.OPT_O1_UnitSystem_BothMetric = New System.Windows.Forms.RadioButton()
		Me.FRM_O1_Fluid = New System.Windows.Forms.GroupBox()
		Me.CMB_O1_TemperatureUnits = New AFTComboBox()
		Me.TXT_O1_Temperature = New System.Windows.Forms.TextBox()
		Me.LBL_O1_FluidTemperature = New System.Windows.Forms.Label()
		Me.OPT_O1_NoFluid = New System.Windows.Forms.RadioButton()
		Me.OPT_O1_Water = New System.Windows.Forms.RadioButton()
		Me.CHK_O1_HeatTransfer = New System.Windows.Forms.CheckBox()
		Me.BTN_O1_BuildModel = New System.Windows.Forms.Button()
		Me.LBL_O1_Purpose = New System.Windows.Forms.Label()
		Me.LBL_O1_C = New System.Windows.Forms.Label()
		Me.LBL_O1_B = New System.Windows.Forms.Label()
		Me.LBL_O1_A = New System.Windows.Forms.Label()
		Me.OPT_Option1 = New System.Windows.Forms.RadioButton()
		Me.PNL_DemoOptionslBanner = New AFTPanel()
		Me.AftPanel1 = New AFTPanel()
		Me.PNL_AboutBanner = New AFTPanel()
		Me.PNL_WhereToStartBanner = New AFTPanel()
		Me.LBL_AboutText = New System.Windows.Forms.RichTextBox()
		Me.LBL_WhereToStartText = New System.Windows.Forms.RichTextBox()
		Me.LBL_ProductInfoHeader = New System.Windows.Forms.Label()
		Me.LBL_ProductDatasheet = New System.Windows.Forms.Label()
		Me.LLBL_ProductDatasheet = New System.Windows.Forms.LinkLabel()
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.PNL_Helps.SuspendLayout()
		Me.PNL_DemoOptions.SuspendLayout()
		Me.PNL_Option3.SuspendLayout()
		Me.PNL_Option2.SuspendLayout()
		Me.FRM_O2_Modules.SuspendLayout()
		Me.FRM_O2_Units.SuspendLayout()
		Me.FRM_O2_Fluid.SuspendLayout()
		Me.PNL_Option1.SuspendLayout()
		Me.FRM_O1_Modules.SuspendLayout()
		Me.FRM_O1_Units.SuspendLayout()
		Me.FRM_O1_Fluid.SuspendLayout()
		Me.AftPanel1.SuspendLayout()
		Me.SuspendLayout()
		'
		'PictureBox1
		'
		Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
		Me.PictureBox1.Image = CType(My.Resources.AFT_Header_Arrow_Demo, System.Drawing.Image)
		Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(1022, 75)
		Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.PictureBox1.TabIndex = 5
		Me.PictureBox1.TabStop = False
		'
		'PNL_Helps
		'
		Me.PNL_Helps.BorderColorDark = System.Drawing.Color.Empty
		Me.PNL_Helps.BorderColorLight = System.Drawing.SystemColors.Window
		Me.PNL_Helps.Caption = ""
		Me.PNL_Helps.Controls.Add(Me.LBL_ProductDatasheet)
		Me.PNL_Helps.Controls.Add(Me.LLBL_ProductDatasheet)
		Me.PNL_Helps.Controls.Add(Me.LBL_ProductInfoHeader)
		Me.PNL_Helps.Controls.Add(Me.LBL_ExampleHelpSI)
		Me.PNL_Helps.Controls.Add(Me.LLBL_ExampleHelpEnglish)
		Me.PNL_Helps.Controls.Add(Me.Label2)
		Me.PNL_Helps.Controls.Add(Me.LBL_OpenHelpFile)
		Me.PNL_Helps.Controls.Add(Me.LLBL_AppHelpFileEng)
		Me.PNL_Helps.Controls.Add(Me.LBL_QSVideo)
		Me.PNL_Helps.Controls.Add(Me.LBL_QuickStartGuide)
		Me.PNL_Helps.Controls.Add(Me.LBL_VideoHeader)
		Me.PNL_Helps.Controls.Add(Me.LBL_HelpFilesHeader)
		Me.PNL_Helps.Controls.Add(Me.LLBL_QSVideoSI)
		Me.PNL_Helps.Controls.Add(Me.LLBL_QSVideoEnglish)
		Me.PNL_Helps.Controls.Add(Me.LLBL_QuickStartSI)
		Me.PNL_Helps.Controls.Add(Me.LLBL_OnlineTutorials)
		Me.PNL_Helps.Controls.Add(Me.LBL_QuickStartHeader)
		Me.PNL_Helps.Controls.Add(Me.LLBL_QuickStartEnglish)
		Me.PNL_Helps.Controls.Add(Me.PNL_GettingHelpBanner)
		Me.PNL_Helps.Dock = System.Windows.Forms.DockStyle.Fill
		Me.PNL_Helps.GradientAngle = 90.0!
		Me.PNL_Helps.GradientButtonHoverDark = System.Drawing.SystemColors.Control
		Me.PNL_Helps.GradientButtonHoverLight = System.Drawing.SystemColors.Control
		Me.PNL_Helps.GradientButtonNormalDark = System.Drawing.SystemColors.Control
		Me.PNL_Helps.GradientButtonNormalLight = System.Drawing.SystemColors.Control
		Me.PNL_Helps.Location = New System.Drawing.Point(655, 322)
		Me.PNL_Helps.Name = "PNL_Helps"
		Me.PNL_Helps.Size = New System.Drawing.Size(367, 426)
		Me.PNL_Helps.TabIndex = 4
		Me.PNL_Helps.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LBL_ExampleHelpSI
		'
		Me.LBL_ExampleHelpSI.AutoEllipsis = True
		Me.LBL_ExampleHelpSI.AutoSize = True
		Me.LBL_ExampleHelpSI.BackColor = System.Drawing.Color.Transparent
		Me.LBL_ExampleHelpSI.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_ExampleHelpSI.ForeColor = System.Drawing.Color.Black
		Me.LBL_ExampleHelpSI.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
		Me.LBL_ExampleHelpSI.Location = New System.Drawing.Point(250, 290)
		Me.LBL_ExampleHelpSI.Name = "LBL_ExampleHelpSI"
		Me.LBL_ExampleHelpSI.Size = New System.Drawing.Size(52, 16)
		Me.LBL_ExampleHelpSI.TabIndex = 42
		Me.LBL_ExampleHelpSI.TabStop = True
		Me.LBL_ExampleHelpSI.Text = "(Metric)"
		'
		'LLBL_ExampleHelpEnglish
		'
		Me.LLBL_ExampleHelpEnglish.AutoEllipsis = True
		Me.LLBL_ExampleHelpEnglish.AutoSize = True
		Me.LLBL_ExampleHelpEnglish.BackColor = System.Drawing.Color.Transparent
		Me.LLBL_ExampleHelpEnglish.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LLBL_ExampleHelpEnglish.ForeColor = System.Drawing.Color.Black
		Me.LLBL_ExampleHelpEnglish.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
		Me.LLBL_ExampleHelpEnglish.Location = New System.Drawing.Point(219, 290)
		Me.LLBL_ExampleHelpEnglish.Name = "LLBL_ExampleHelpEnglish"
		Me.LLBL_ExampleHelpEnglish.Size = New System.Drawing.Size(35, 16)
		Me.LLBL_ExampleHelpEnglish.TabIndex = 41
		Me.LLBL_ExampleHelpEnglish.TabStop = True
		Me.LLBL_ExampleHelpEnglish.Text = "(US)"
		'
		'Label2
		'
		Me.Label2.BackColor = System.Drawing.Color.Transparent
		Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.ForeColor = System.Drawing.Color.Black
		Me.Label2.Location = New System.Drawing.Point(73, 290)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(139, 19)
		Me.Label2.TabIndex = 40
		Me.Label2.Text = "Open Example Help File with Descriptions"
		'
		'LBL_OpenHelpFile
		'
		Me.LBL_OpenHelpFile.AutoSize = True
		Me.LBL_OpenHelpFile.BackColor = System.Drawing.Color.Transparent
		Me.LBL_OpenHelpFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_OpenHelpFile.ForeColor = System.Drawing.Color.Black
		Me.LBL_OpenHelpFile.Location = New System.Drawing.Point(73, 265)
		Me.LBL_OpenHelpFile.Name = "LBL_OpenHelpFile"
		Me.LBL_OpenHelpFile.Size = New System.Drawing.Size(98, 16)
		Me.LBL_OpenHelpFile.TabIndex = 39
		Me.LBL_OpenHelpFile.Text = "Open Help File"
		'
		'LLBL_AppHelpFileEng
		'
		Me.LLBL_AppHelpFileEng.AutoEllipsis = True
		Me.LLBL_AppHelpFileEng.AutoSize = True
		Me.LLBL_AppHelpFileEng.BackColor = System.Drawing.Color.Transparent
		Me.LLBL_AppHelpFileEng.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LLBL_AppHelpFileEng.ForeColor = System.Drawing.Color.Black
		Me.LLBL_AppHelpFileEng.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
		Me.LLBL_AppHelpFileEng.Location = New System.Drawing.Point(217, 265)
		Me.LLBL_AppHelpFileEng.Name = "LLBL_AppHelpFileEng"
		Me.LLBL_AppHelpFileEng.Size = New System.Drawing.Size(86, 16)
		Me.LLBL_AppHelpFileEng.TabIndex = 38
		Me.LLBL_AppHelpFileEng.TabStop = True
		Me.LLBL_AppHelpFileEng.Text = "(US && Metric)"
		'
		'LBL_QSVideo
		'
		Me.LBL_QSVideo.AutoSize = True
		Me.LBL_QSVideo.BackColor = System.Drawing.Color.Transparent
		Me.LBL_QSVideo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_QSVideo.ForeColor = System.Drawing.Color.Black
		Me.LBL_QSVideo.Location = New System.Drawing.Point(73, 191)
		Me.LBL_QSVideo.Name = "LBL_QSVideo"
		Me.LBL_QSVideo.Size = New System.Drawing.Size(139, 16)
		Me.LBL_QSVideo.TabIndex = 37
		Me.LBL_QSVideo.Text = "Watch Video (internet)"
		'
		'LBL_QuickStartGuide
		'
		Me.LBL_QuickStartGuide.AutoSize = True
		Me.LBL_QuickStartGuide.BackColor = System.Drawing.Color.Transparent
		Me.LBL_QuickStartGuide.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_QuickStartGuide.ForeColor = System.Drawing.Color.Black
		Me.LBL_QuickStartGuide.Location = New System.Drawing.Point(73, 166)
		Me.LBL_QuickStartGuide.Name = "LBL_QuickStartGuide"
		Me.LBL_QuickStartGuide.Size = New System.Drawing.Size(110, 16)
		Me.LBL_QuickStartGuide.TabIndex = 36
		Me.LBL_QuickStartGuide.Text = "Open PDF Guide"
		'
		'LBL_VideoHeader
		'
		Me.LBL_VideoHeader.BackColor = System.Drawing.Color.Black
		Me.LBL_VideoHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_VideoHeader.ForeColor = System.Drawing.Color.White
		Me.LBL_VideoHeader.Location = New System.Drawing.Point(61, 327)
		Me.LBL_VideoHeader.Name = "LBL_VideoHeader"
		Me.LBL_VideoHeader.Size = New System.Drawing.Size(241, 23)
		Me.LBL_VideoHeader.TabIndex = 35
		Me.LBL_VideoHeader.Text = "  Video Tutorials"
		Me.LBL_VideoHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LBL_HelpFilesHeader
		'
		Me.LBL_HelpFilesHeader.BackColor = System.Drawing.Color.Black
		Me.LBL_HelpFilesHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_HelpFilesHeader.ForeColor = System.Drawing.Color.White
		Me.LBL_HelpFilesHeader.Location = New System.Drawing.Point(61, 228)
		Me.LBL_HelpFilesHeader.Name = "LBL_HelpFilesHeader"
		Me.LBL_HelpFilesHeader.Size = New System.Drawing.Size(241, 23)
		Me.LBL_HelpFilesHeader.TabIndex = 34
		Me.LBL_HelpFilesHeader.Text = "  Help Files"
		Me.LBL_HelpFilesHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LLBL_QSVideoSI
		'
		Me.LLBL_QSVideoSI.AutoEllipsis = True
		Me.LLBL_QSVideoSI.AutoSize = True
		Me.LLBL_QSVideoSI.BackColor = System.Drawing.Color.Transparent
		Me.LLBL_QSVideoSI.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LLBL_QSVideoSI.ForeColor = System.Drawing.Color.Black
		Me.LLBL_QSVideoSI.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
		Me.LLBL_QSVideoSI.Location = New System.Drawing.Point(250, 191)
		Me.LLBL_QSVideoSI.Name = "LLBL_QSVideoSI"
		Me.LLBL_QSVideoSI.Size = New System.Drawing.Size(52, 16)
		Me.LLBL_QSVideoSI.TabIndex = 33
		Me.LLBL_QSVideoSI.TabStop = True
		Me.LLBL_QSVideoSI.Text = "(Metric)"
		'
		'LLBL_QSVideoEnglish
		'
		Me.LLBL_QSVideoEnglish.AutoEllipsis = True
		Me.LLBL_QSVideoEnglish.AutoSize = True
		Me.LLBL_QSVideoEnglish.BackColor = System.Drawing.Color.Transparent
		Me.LLBL_QSVideoEnglish.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LLBL_QSVideoEnglish.ForeColor = System.Drawing.Color.Black
		Me.LLBL_QSVideoEnglish.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
		Me.LLBL_QSVideoEnglish.Location = New System.Drawing.Point(219, 191)
		Me.LLBL_QSVideoEnglish.Name = "LLBL_QSVideoEnglish"
		Me.LLBL_QSVideoEnglish.Size = New System.Drawing.Size(35, 16)
		Me.LLBL_QSVideoEnglish.TabIndex = 32
		Me.LLBL_QSVideoEnglish.TabStop = True
		Me.LLBL_QSVideoEnglish.Text = "(US)"
		'
		'LLBL_QuickStartSI
		'
		Me.LLBL_QuickStartSI.AutoEllipsis = True
		Me.LLBL_QuickStartSI.AutoSize = True
		Me.LLBL_QuickStartSI.BackColor = System.Drawing.Color.Transparent
		Me.LLBL_QuickStartSI.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LLBL_QuickStartSI.ForeColor = System.Drawing.Color.Black
		Me.LLBL_QuickStartSI.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
		Me.LLBL_QuickStartSI.Location = New System.Drawing.Point(250, 166)
		Me.LLBL_QuickStartSI.Name = "LLBL_QuickStartSI"
		Me.LLBL_QuickStartSI.Size = New System.Drawing.Size(52, 16)
		Me.LLBL_QuickStartSI.TabIndex = 31
		Me.LLBL_QuickStartSI.TabStop = True
		Me.LLBL_QuickStartSI.Text = "(Metric)"
		'
		'LLBL_OnlineTutorials
		'
		Me.LLBL_OnlineTutorials.AutoEllipsis = True
		Me.LLBL_OnlineTutorials.BackColor = System.Drawing.Color.Transparent
		Me.LLBL_OnlineTutorials.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LLBL_OnlineTutorials.ForeColor = System.Drawing.Color.Black
		Me.LLBL_OnlineTutorials.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
		Me.LLBL_OnlineTutorials.Location = New System.Drawing.Point(73, 364)
		Me.LLBL_OnlineTutorials.Name = "LLBL_OnlineTutorials"
		Me.LLBL_OnlineTutorials.Size = New System.Drawing.Size(232, 38)
		Me.LLBL_OnlineTutorials.TabIndex = 30
		Me.LLBL_OnlineTutorials.TabStop = True
		Me.LLBL_OnlineTutorials.Text = "Show List of Available Online Video Tutorials (internet)"
		'
		'LBL_QuickStartHeader
		'
		Me.LBL_QuickStartHeader.BackColor = System.Drawing.Color.Black
		Me.LBL_QuickStartHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_QuickStartHeader.ForeColor = System.Drawing.Color.White
		Me.LBL_QuickStartHeader.Location = New System.Drawing.Point(61, 129)
		Me.LBL_QuickStartHeader.Name = "LBL_QuickStartHeader"
		Me.LBL_QuickStartHeader.Size = New System.Drawing.Size(241, 23)
		Me.LBL_QuickStartHeader.TabIndex = 29
		Me.LBL_QuickStartHeader.Text = "  Quick Start Guides"
		Me.LBL_QuickStartHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LLBL_QuickStartEnglish
		'
		Me.LLBL_QuickStartEnglish.AutoEllipsis = True
		Me.LLBL_QuickStartEnglish.AutoSize = True
		Me.LLBL_QuickStartEnglish.BackColor = System.Drawing.Color.Transparent
		Me.LLBL_QuickStartEnglish.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LLBL_QuickStartEnglish.ForeColor = System.Drawing.Color.Black
		Me.LLBL_QuickStartEnglish.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
		Me.LLBL_QuickStartEnglish.Location = New System.Drawing.Point(219, 166)
		Me.LLBL_QuickStartEnglish.Name = "LLBL_QuickStartEnglish"
		Me.LLBL_QuickStartEnglish.Size = New System.Drawing.Size(35, 16)
		Me.LLBL_QuickStartEnglish.TabIndex = 28
		Me.LLBL_QuickStartEnglish.TabStop = True
		Me.LLBL_QuickStartEnglish.Text = "(US)"
		'
		'PNL_GettingHelpBanner
		'
		Me.PNL_GettingHelpBanner.BorderColorDark = System.Drawing.Color.Empty
		Me.PNL_GettingHelpBanner.BorderColorLight = System.Drawing.SystemColors.Window
		Me.PNL_GettingHelpBanner.Caption = "  GETTING HELP"
		Me.PNL_GettingHelpBanner.Dock = System.Windows.Forms.DockStyle.Top
		Me.PNL_GettingHelpBanner.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PNL_GettingHelpBanner.ForeColor = System.Drawing.Color.White
		Me.PNL_GettingHelpBanner.GradientAngle = 90.0!
		Me.PNL_GettingHelpBanner.GradientButtonHoverDark = System.Drawing.SystemColors.HotTrack
		Me.PNL_GettingHelpBanner.GradientButtonHoverLight = System.Drawing.SystemColors.ControlDarkDark
		Me.PNL_GettingHelpBanner.GradientButtonNormalDark = System.Drawing.SystemColors.HotTrack
		Me.PNL_GettingHelpBanner.GradientButtonNormalLight = System.Drawing.SystemColors.ControlDarkDark
		Me.PNL_GettingHelpBanner.Location = New System.Drawing.Point(0, 0)
		Me.PNL_GettingHelpBanner.Name = "PNL_GettingHelpBanner"
		Me.PNL_GettingHelpBanner.Size = New System.Drawing.Size(367, 39)
		Me.PNL_GettingHelpBanner.TabIndex = 1
		Me.PNL_GettingHelpBanner.Text = "  GETTING HELP"
		Me.PNL_GettingHelpBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'PNL_DemoOptions
		'
		Me.PNL_DemoOptions.BorderColorDark = System.Drawing.Color.Empty
		Me.PNL_DemoOptions.BorderColorLight = System.Drawing.SystemColors.Window
		Me.PNL_DemoOptions.Caption = ""
		Me.PNL_DemoOptions.Controls.Add(Me.PNL_Option3)
		Me.PNL_DemoOptions.Controls.Add(Me.PNL_Option2)
		Me.PNL_DemoOptions.Controls.Add(Me.PNL_Option1)
		Me.PNL_DemoOptions.Controls.Add(Me.PNL_DemoOptionslBanner)
		Me.PNL_DemoOptions.Dock = System.Windows.Forms.DockStyle.Left
		Me.PNL_DemoOptions.GradientAngle = 90.0!
		Me.PNL_DemoOptions.GradientButtonHoverDark = System.Drawing.SystemColors.Control
		Me.PNL_DemoOptions.GradientButtonHoverLight = System.Drawing.SystemColors.Control
		Me.PNL_DemoOptions.GradientButtonNormalDark = System.Drawing.SystemColors.Control
		Me.PNL_DemoOptions.GradientButtonNormalLight = System.Drawing.SystemColors.Control
		Me.PNL_DemoOptions.Location = New System.Drawing.Point(0, 322)
		Me.PNL_DemoOptions.Name = "PNL_DemoOptions"
		Me.PNL_DemoOptions.Size = New System.Drawing.Size(655, 426)
		Me.PNL_DemoOptions.TabIndex = 3
		Me.PNL_DemoOptions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'PNL_Option3
		'
		Me.PNL_Option3.BorderColorDark = System.Drawing.Color.Empty
		Me.PNL_Option3.BorderColorLight = System.Drawing.SystemColors.Window
		Me.PNL_Option3.Caption = ""
		Me.PNL_Option3.Controls.Add(Me.BTN_OpenHelpMetric)
		Me.PNL_Option3.Controls.Add(Me.BTN_OpenHelpEnglish)
		Me.PNL_Option3.Controls.Add(Me.BTN_ShowExamples)
		Me.PNL_Option3.Controls.Add(Me.LBL_O3_Purpose)
		Me.PNL_Option3.Controls.Add(Me.LBL_O3_B)
		Me.PNL_Option3.Controls.Add(Me.LBL_O3_A)
		Me.PNL_Option3.Controls.Add(Me.OPT_Option3)
		Me.PNL_Option3.Dock = System.Windows.Forms.DockStyle.Top
		Me.PNL_Option3.GradientAngle = 90.0!
		Me.PNL_Option3.GradientButtonHoverDark = System.Drawing.SystemColors.Control
		Me.PNL_Option3.GradientButtonHoverLight = System.Drawing.SystemColors.Control
		Me.PNL_Option3.GradientButtonNormalDark = System.Drawing.SystemColors.Control
		Me.PNL_Option3.GradientButtonNormalLight = System.Drawing.SystemColors.Control
		Me.PNL_Option3.Location = New System.Drawing.Point(0, 529)
		Me.PNL_Option3.Name = "PNL_Option3"
		Me.PNL_Option3.Size = New System.Drawing.Size(655, 205)
		Me.PNL_Option3.TabIndex = 5
		Me.PNL_Option3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'BTN_OpenHelpMetric
		'
		Me.BTN_OpenHelpMetric.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.BTN_OpenHelpMetric.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BTN_OpenHelpMetric.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_OpenHelpMetric.Location = New System.Drawing.Point(442, 76)
		Me.BTN_OpenHelpMetric.Name = "BTN_OpenHelpMetric"
		Me.BTN_OpenHelpMetric.Size = New System.Drawing.Size(200, 28)
		Me.BTN_OpenHelpMetric.TabIndex = 10
		Me.BTN_OpenHelpMetric.Text = "Open Examples Help (Metric)"
		Me.BTN_OpenHelpMetric.UseVisualStyleBackColor = False
		'
		'BTN_OpenHelpEnglish
		'
		Me.BTN_OpenHelpEnglish.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.BTN_OpenHelpEnglish.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BTN_OpenHelpEnglish.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_OpenHelpEnglish.Location = New System.Drawing.Point(442, 42)
		Me.BTN_OpenHelpEnglish.Name = "BTN_OpenHelpEnglish"
		Me.BTN_OpenHelpEnglish.Size = New System.Drawing.Size(200, 28)
		Me.BTN_OpenHelpEnglish.TabIndex = 9
		Me.BTN_OpenHelpEnglish.Text = "Open Examples Help (English)"
		Me.BTN_OpenHelpEnglish.UseVisualStyleBackColor = False
		'
		'BTN_ShowExamples
		'
		Me.BTN_ShowExamples.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.BTN_ShowExamples.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BTN_ShowExamples.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_ShowExamples.Location = New System.Drawing.Point(39, 152)
		Me.BTN_ShowExamples.Name = "BTN_ShowExamples"
		Me.BTN_ShowExamples.Size = New System.Drawing.Size(173, 38)
		Me.BTN_ShowExamples.TabIndex = 8
		Me.BTN_ShowExamples.Text = "Browse to Examples..."
		Me.BTN_ShowExamples.UseVisualStyleBackColor = False
		'
		'LBL_O3_Purpose
		'
		Me.LBL_O3_Purpose.AutoSize = True
		Me.LBL_O3_Purpose.Location = New System.Drawing.Point(37, 100)
		Me.LBL_O3_Purpose.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O3_Purpose.Name = "LBL_O3_Purpose"
		Me.LBL_O3_Purpose.Size = New System.Drawing.Size(248, 39)
		Me.LBL_O3_Purpose.TabIndex = 4
		Me.LBL_O3_Purpose.Text = "Purpose: To allow you examine and execute different types of model that can be assembled with AFT Arrow."
		'
		'LBL_O3_B
		'
		Me.LBL_O3_B.AutoSize = True
		Me.LBL_O3_B.Location = New System.Drawing.Point(36, 77)
		Me.LBL_O3_B.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O3_B.Name = "LBL_O3_B"
		Me.LBL_O3_B.Size = New System.Drawing.Size(151, 13)
		Me.LBL_O3_B.TabIndex = 2
		Me.LBL_O3_B.Text = "B. Input files cannot be saved."
		'
		'LBL_O3_A
		'
		Me.LBL_O3_A.AutoSize = True
		Me.LBL_O3_A.Location = New System.Drawing.Point(36, 44)
		Me.LBL_O3_A.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O3_A.Name = "LBL_O3_A"
		Me.LBL_O3_A.Size = New System.Drawing.Size(247, 26)
		Me.LBL_O3_A.TabIndex = 1
		Me.LBL_O3_A.Text = "A, Example and Verification files, provided by AFT, can be opened but cannot be modified."
		'
		'OPT_Option3
		'
		Me.OPT_Option3.BackColor = System.Drawing.Color.Black
		Me.OPT_Option3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OPT_Option3.ForeColor = System.Drawing.Color.White
		Me.OPT_Option3.Location = New System.Drawing.Point(3, 3)
		Me.OPT_Option3.Name = "OPT_Option3"
		Me.OPT_Option3.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
		Me.OPT_Option3.Size = New System.Drawing.Size(650, 24)
		Me.OPT_Option3.TabIndex = 0
		Me.OPT_Option3.TabStop = True
		Me.OPT_Option3.Text = "OPTION 3 - Example Models"
		Me.OPT_Option3.UseVisualStyleBackColor = False
		'
		'PNL_Option2
		'
		Me.PNL_Option2.BorderColorDark = System.Drawing.Color.Empty
		Me.PNL_Option2.BorderColorLight = System.Drawing.SystemColors.Window
		Me.PNL_Option2.Caption = ""
		Me.PNL_Option2.Controls.Add(Me.LBL_O2_D)
		Me.PNL_Option2.Controls.Add(Me.FRM_O2_Modules)
		Me.PNL_Option2.Controls.Add(Me.FRM_O2_Units)
		Me.PNL_Option2.Controls.Add(Me.FRM_O2_Fluid)
		Me.PNL_Option2.Controls.Add(Me.BTN_O2_BuildModel)
		Me.PNL_Option2.Controls.Add(Me.LBL_O2_Purpose)
		Me.PNL_Option2.Controls.Add(Me.LBL_O2_C)
		Me.PNL_Option2.Controls.Add(Me.LBL_O2_B)
		Me.PNL_Option2.Controls.Add(Me.LBL_O2_A)
		Me.PNL_Option2.Controls.Add(Me.OPT_Option2)
		Me.PNL_Option2.Dock = System.Windows.Forms.DockStyle.Top
		Me.PNL_Option2.GradientAngle = 90.0!
		Me.PNL_Option2.GradientButtonHoverDark = System.Drawing.SystemColors.Control
		Me.PNL_Option2.GradientButtonHoverLight = System.Drawing.SystemColors.Control
		Me.PNL_Option2.GradientButtonNormalDark = System.Drawing.SystemColors.Control
		Me.PNL_Option2.GradientButtonNormalLight = System.Drawing.SystemColors.Control
		Me.PNL_Option2.Location = New System.Drawing.Point(0, 309)
		Me.PNL_Option2.Name = "PNL_Option2"
		Me.PNL_Option2.Size = New System.Drawing.Size(655, 220)
		Me.PNL_Option2.TabIndex = 4
		Me.PNL_Option2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LBL_O2_D
		'
		Me.LBL_O2_D.AutoSize = True
		Me.LBL_O2_D.Location = New System.Drawing.Point(36, 104)
		Me.LBL_O2_D.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O2_D.Name = "LBL_O2_D"
		Me.LBL_O2_D.Size = New System.Drawing.Size(237, 13)
		Me.LBL_O2_D.TabIndex = 32
		Me.LBL_O2_D.Text = "D. Friction factors are pre-set and not calculated."
		'
		'FRM_O2_Modules
		'
		Me.FRM_O2_Modules.Controls.Add(Me.CHK_O2_SSL)
		Me.FRM_O2_Modules.Controls.Add(Me.CHK_O2_GSC)
		Me.FRM_O2_Modules.Controls.Add(Me.CHK_O2_XTS)
		Me.FRM_O2_Modules.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FRM_O2_Modules.Location = New System.Drawing.Point(436, 135)
		Me.FRM_O2_Modules.Name = "FRM_O2_Modules"
		Me.FRM_O2_Modules.Size = New System.Drawing.Size(206, 95)
		Me.FRM_O2_Modules.TabIndex = 31
		Me.FRM_O2_Modules.TabStop = False
		Me.FRM_O2_Modules.Text = "Enable Modules"
		'
		'CHK_O2_SSL
		'
		Me.CHK_O2_SSL.AutoSize = True
		Me.CHK_O2_SSL.BackColor = System.Drawing.Color.Transparent
		Me.CHK_O2_SSL.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CHK_O2_SSL.ForeColor = System.Drawing.Color.Black
		Me.CHK_O2_SSL.Location = New System.Drawing.Point(13, 69)
		Me.CHK_O2_SSL.Name = "CHK_O2_SSL"
		Me.CHK_O2_SSL.Size = New System.Drawing.Size(155, 20)
		Me.CHK_O2_SSL.TabIndex = 29
		Me.CHK_O2_SSL.Text = "SSL (Settling Slurries)"
		Me.CHK_O2_SSL.UseVisualStyleBackColor = False
		'
		'CHK_O2_GSC
		'
		Me.CHK_O2_GSC.AutoSize = True
		Me.CHK_O2_GSC.BackColor = System.Drawing.Color.Transparent
		Me.CHK_O2_GSC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CHK_O2_GSC.ForeColor = System.Drawing.Color.Black
		Me.CHK_O2_GSC.Location = New System.Drawing.Point(13, 19)
		Me.CHK_O2_GSC.Name = "CHK_O2_GSC"
		Me.CHK_O2_GSC.Size = New System.Drawing.Size(187, 20)
		Me.CHK_O2_GSC.TabIndex = 28
		Me.CHK_O2_GSC.Text = "GSC (Goal Seek && Control)"
		Me.CHK_O2_GSC.UseVisualStyleBackColor = False
		'
		'CHK_O2_XTS
		'
		Me.CHK_O2_XTS.AutoSize = True
		Me.CHK_O2_XTS.BackColor = System.Drawing.Color.Transparent
		Me.CHK_O2_XTS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CHK_O2_XTS.ForeColor = System.Drawing.Color.Black
		Me.CHK_O2_XTS.Location = New System.Drawing.Point(13, 43)
		Me.CHK_O2_XTS.Name = "CHK_O2_XTS"
		Me.CHK_O2_XTS.Size = New System.Drawing.Size(160, 20)
		Me.CHK_O2_XTS.TabIndex = 27
		Me.CHK_O2_XTS.Text = "XTS (Time Simulation)"
		Me.CHK_O2_XTS.UseVisualStyleBackColor = False
		'
		'FRM_O2_Units
		'
		Me.FRM_O2_Units.BackColor = System.Drawing.Color.Transparent
		Me.FRM_O2_Units.Controls.Add(Me.RadioButton1)
		Me.FRM_O2_Units.Controls.Add(Me.RadioButton2)
		Me.FRM_O2_Units.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FRM_O2_Units.ForeColor = System.Drawing.Color.Black
		Me.FRM_O2_Units.Location = New System.Drawing.Point(300, 135)
		Me.FRM_O2_Units.Name = "FRM_O2_Units"
		Me.FRM_O2_Units.Size = New System.Drawing.Size(130, 77)
		Me.FRM_O2_Units.TabIndex = 12
		Me.FRM_O2_Units.TabStop = False
		Me.FRM_O2_Units.Text = "Unit System"
		'
		'RadioButton1
		'
		Me.RadioButton1.AutoSize = True
		Me.RadioButton1.Checked = True
		Me.RadioButton1.Location = New System.Drawing.Point(11, 21)
		Me.RadioButton1.Name = "RadioButton1"
		Me.RadioButton1.Size = New System.Drawing.Size(97, 20)
		Me.RadioButton1.TabIndex = 2
		Me.RadioButton1.TabStop = True
		Me.RadioButton1.Text = "US Defaults"
		Me.RadioButton1.UseVisualStyleBackColor = True
		'
		'RadioButton2
		'
		Me.RadioButton2.AutoSize = True
		Me.RadioButton2.Location = New System.Drawing.Point(11, 47)
		Me.RadioButton2.Name = "RadioButton2"
		Me.RadioButton2.Size = New System.Drawing.Size(114, 20)
		Me.RadioButton2.TabIndex = 3
		Me.RadioButton2.Text = "Metric Defaults"
		Me.RadioButton2.UseVisualStyleBackColor = True
		'
		'FRM_O2_Fluid
		'
		Me.FRM_O2_Fluid.Controls.Add(Me.CMB_O2_TemperatureUnits)
		Me.FRM_O2_Fluid.Controls.Add(Me.TXT_O2_Temperature)
		Me.FRM_O2_Fluid.Controls.Add(Me.LBL_O2_FluidTemperature)
		Me.FRM_O2_Fluid.Controls.Add(Me.OPT_O2_Water)
		Me.FRM_O2_Fluid.Controls.Add(Me.CHK_O2_HeatTransfer)
		Me.FRM_O2_Fluid.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FRM_O2_Fluid.Location = New System.Drawing.Point(300, 36)
		Me.FRM_O2_Fluid.Name = "FRM_O2_Fluid"
		Me.FRM_O2_Fluid.Size = New System.Drawing.Size(342, 93)
		Me.FRM_O2_Fluid.TabIndex = 30
		Me.FRM_O2_Fluid.TabStop = False
		Me.FRM_O2_Fluid.Text = "System Fluid"
		'
		'CMB_O2_TemperatureUnits
		'
		Me.CMB_O2_TemperatureUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CMB_O2_TemperatureUnits.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CMB_O2_TemperatureUnits.FormattingEnabled = True
		Me.CMB_O2_TemperatureUnits.Location = New System.Drawing.Point(223, 40)
		Me.CMB_O2_TemperatureUnits.Name = "CMB_O2_TemperatureUnits"
		Me.CMB_O2_TemperatureUnits.Size = New System.Drawing.Size(90, 24)
		Me.CMB_O2_TemperatureUnits.TabIndex = 35
		'
		'TXT_O2_Temperature
		'
		Me.TXT_O2_Temperature.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_O2_Temperature.Location = New System.Drawing.Point(157, 41)
		Me.TXT_O2_Temperature.Name = "TXT_O2_Temperature"
		Me.TXT_O2_Temperature.Size = New System.Drawing.Size(61, 22)
		Me.TXT_O2_Temperature.TabIndex = 34
		'
		'LBL_O2_FluidTemperature
		'
		Me.LBL_O2_FluidTemperature.AutoSize = True
		Me.LBL_O2_FluidTemperature.BackColor = System.Drawing.Color.Transparent
		Me.LBL_O2_FluidTemperature.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_O2_FluidTemperature.ForeColor = System.Drawing.Color.Black
		Me.LBL_O2_FluidTemperature.Location = New System.Drawing.Point(28, 42)
		Me.LBL_O2_FluidTemperature.Name = "LBL_O2_FluidTemperature"
		Me.LBL_O2_FluidTemperature.Size = New System.Drawing.Size(121, 16)
		Me.LBL_O2_FluidTemperature.TabIndex = 33
		Me.LBL_O2_FluidTemperature.Text = "Fluid Temperature:"
		'
		'OPT_O2_Water
		'
		Me.OPT_O2_Water.AutoSize = True
		Me.OPT_O2_Water.BackColor = System.Drawing.Color.Transparent
		Me.OPT_O2_Water.Checked = True
		Me.OPT_O2_Water.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OPT_O2_Water.ForeColor = System.Drawing.Color.Black
		Me.OPT_O2_Water.Location = New System.Drawing.Point(11, 19)
		Me.OPT_O2_Water.Name = "OPT_O2_Water"
		Me.OPT_O2_Water.Size = New System.Drawing.Size(239, 20)
		Me.OPT_O2_Water.TabIndex = 27
		Me.OPT_O2_Water.TabStop = True
		Me.OPT_O2_Water.Text = "Use AFT Standard ""Water @ 1 atm"""
		Me.OPT_O2_Water.UseVisualStyleBackColor = False
		'
		'CHK_O2_HeatTransfer
		'
		Me.CHK_O2_HeatTransfer.AutoSize = True
		Me.CHK_O2_HeatTransfer.BackColor = System.Drawing.Color.Transparent
		Me.CHK_O2_HeatTransfer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CHK_O2_HeatTransfer.ForeColor = System.Drawing.Color.Black
		Me.CHK_O2_HeatTransfer.Location = New System.Drawing.Point(30, 66)
		Me.CHK_O2_HeatTransfer.Name = "CHK_O2_HeatTransfer"
		Me.CHK_O2_HeatTransfer.Size = New System.Drawing.Size(150, 20)
		Me.CHK_O2_HeatTransfer.TabIndex = 28
		Me.CHK_O2_HeatTransfer.Text = "Model Heat Transfer"
		Me.CHK_O2_HeatTransfer.UseVisualStyleBackColor = False
		'
		'BTN_O2_BuildModel
		'
		Me.BTN_O2_BuildModel.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.BTN_O2_BuildModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BTN_O2_BuildModel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_O2_BuildModel.Location = New System.Drawing.Point(37, 165)
		Me.BTN_O2_BuildModel.Name = "BTN_O2_BuildModel"
		Me.BTN_O2_BuildModel.Size = New System.Drawing.Size(173, 38)
		Me.BTN_O2_BuildModel.TabIndex = 26
		Me.BTN_O2_BuildModel.Text = "Start Building Model"
		Me.BTN_O2_BuildModel.UseVisualStyleBackColor = False
		'
		'LBL_O2_Purpose
		'
		Me.LBL_O2_Purpose.AutoSize = True
		Me.LBL_O2_Purpose.Location = New System.Drawing.Point(36, 125)
		Me.LBL_O2_Purpose.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O2_Purpose.Name = "LBL_O2_Purpose"
		Me.LBL_O2_Purpose.Size = New System.Drawing.Size(250, 26)
		Me.LBL_O2_Purpose.TabIndex = 4
		Me.LBL_O2_Purpose.Text = "Purpose: To allow you to build and execute models of any size, while limiting the property input."
		'
		'LBL_O2_C
		'
		Me.LBL_O2_C.AutoSize = True
		Me.LBL_O2_C.Location = New System.Drawing.Point(36, 84)
		Me.LBL_O2_C.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O2_C.Name = "LBL_O2_C"
		Me.LBL_O2_C.Size = New System.Drawing.Size(236, 13)
		Me.LBL_O2_C.TabIndex = 3
		Me.LBL_O2_C.Text = "C. Friction factors are pre-set and not calculated."
		'
		'LBL_O2_B
		'
		Me.LBL_O2_B.AutoSize = True
		Me.LBL_O2_B.Location = New System.Drawing.Point(36, 64)
		Me.LBL_O2_B.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O2_B.Name = "LBL_O2_B"
		Me.LBL_O2_B.Size = New System.Drawing.Size(193, 13)
		Me.LBL_O2_B.TabIndex = 2
		Me.LBL_O2_B.Text = "B. Compressibilty Factor, Z, fixed at 0.7."
		'
		'LBL_O2_A
		'
		Me.LBL_O2_A.AutoSize = True
		Me.LBL_O2_A.Location = New System.Drawing.Point(36, 44)
		Me.LBL_O2_A.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O2_A.Name = "LBL_O2_A"
		Me.LBL_O2_A.Size = New System.Drawing.Size(188, 13)
		Me.LBL_O2_A.TabIndex = 1
		Me.LBL_O2_A.Text = "A. Physical properties of AIR are used."
		'
		'OPT_Option2
		'
		Me.OPT_Option2.BackColor = System.Drawing.Color.Black
		Me.OPT_Option2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OPT_Option2.ForeColor = System.Drawing.Color.White
		Me.OPT_Option2.Location = New System.Drawing.Point(3, 3)
		Me.OPT_Option2.Name = "OPT_Option2"
		Me.OPT_Option2.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
		Me.OPT_Option2.Size = New System.Drawing.Size(650, 24)
		Me.OPT_Option2.TabIndex = 0
		Me.OPT_Option2.TabStop = True
		Me.OPT_Option2.Text = "OPTION 2 - Physical Property Limitations"
		Me.OPT_Option2.UseVisualStyleBackColor = False
		'
		'PNL_Option1
		'
		Me.PNL_Option1.BorderColorDark = System.Drawing.Color.Empty
		Me.PNL_Option1.BorderColorLight = System.Drawing.SystemColors.Window
		Me.PNL_Option1.Caption = ""
		Me.PNL_Option1.Controls.Add(Me.LBL_O1_D)
		Me.PNL_Option1.Controls.Add(Me.FRM_O1_Modules)
		Me.PNL_Option1.Controls.Add(Me.FRM_O1_Units)
		Me.PNL_Option1.Controls.Add(Me.FRM_O1_Fluid)
		Me.PNL_Option1.Controls.Add(Me.BTN_O1_BuildModel)
		Me.PNL_Option1.Controls.Add(Me.LBL_O1_Purpose)
		Me.PNL_Option1.Controls.Add(Me.LBL_O1_C)
		Me.PNL_Option1.Controls.Add(Me.LBL_O1_B)
		Me.PNL_Option1.Controls.Add(Me.LBL_O1_A)
		Me.PNL_Option1.Controls.Add(Me.OPT_Option1)
		Me.PNL_Option1.Dock = System.Windows.Forms.DockStyle.Top
		Me.PNL_Option1.GradientAngle = 90.0!
		Me.PNL_Option1.GradientButtonHoverDark = System.Drawing.SystemColors.Control
		Me.PNL_Option1.GradientButtonHoverLight = System.Drawing.SystemColors.Control
		Me.PNL_Option1.GradientButtonNormalDark = System.Drawing.SystemColors.Control
		Me.PNL_Option1.GradientButtonNormalLight = System.Drawing.SystemColors.Control
		Me.PNL_Option1.Location = New System.Drawing.Point(0, 39)
		Me.PNL_Option1.Name = "PNL_Option1"
		Me.PNL_Option1.Size = New System.Drawing.Size(655, 270)
		Me.PNL_Option1.TabIndex = 3
		Me.PNL_Option1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LBL_O1_D
		'
		Me.LBL_O1_D.AutoSize = True
		Me.LBL_O1_D.Location = New System.Drawing.Point(36, 104)
		Me.LBL_O1_D.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O1_D.Name = "LBL_O1_D"
		Me.LBL_O1_D.Size = New System.Drawing.Size(230, 13)
		Me.LBL_O1_D.TabIndex = 33
		Me.LBL_O1_D.Text = "D. Cannot print or copy to clipboard any results."
		'
		'FRM_O1_Modules
		'
		Me.FRM_O1_Modules.Controls.Add(Me.CHK_O1_SSL)
		Me.FRM_O1_Modules.Controls.Add(Me.CHK_O1_GSC)
		Me.FRM_O1_Modules.Controls.Add(Me.CHK_O1_XTS)
		Me.FRM_O1_Modules.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FRM_O1_Modules.Location = New System.Drawing.Point(436, 162)
		Me.FRM_O1_Modules.Name = "FRM_O1_Modules"
		Me.FRM_O1_Modules.Size = New System.Drawing.Size(206, 95)
		Me.FRM_O1_Modules.TabIndex = 32
		Me.FRM_O1_Modules.TabStop = False
		Me.FRM_O1_Modules.Text = "Enable Modules"
		'
		'CHK_O1_SSL
		'
		Me.CHK_O1_SSL.AutoSize = True
		Me.CHK_O1_SSL.BackColor = System.Drawing.Color.Transparent
		Me.CHK_O1_SSL.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CHK_O1_SSL.ForeColor = System.Drawing.Color.Black
		Me.CHK_O1_SSL.Location = New System.Drawing.Point(13, 69)
		Me.CHK_O1_SSL.Name = "CHK_O1_SSL"
		Me.CHK_O1_SSL.Size = New System.Drawing.Size(155, 20)
		Me.CHK_O1_SSL.TabIndex = 29
		Me.CHK_O1_SSL.Text = "SSL (Settling Slurries)"
		Me.CHK_O1_SSL.UseVisualStyleBackColor = False
		'
		'CHK_O1_GSC
		'
		Me.CHK_O1_GSC.AutoSize = True
		Me.CHK_O1_GSC.BackColor = System.Drawing.Color.Transparent
		Me.CHK_O1_GSC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CHK_O1_GSC.ForeColor = System.Drawing.Color.Black
		Me.CHK_O1_GSC.Location = New System.Drawing.Point(13, 19)
		Me.CHK_O1_GSC.Name = "CHK_O1_GSC"
		Me.CHK_O1_GSC.Size = New System.Drawing.Size(187, 20)
		Me.CHK_O1_GSC.TabIndex = 28
		Me.CHK_O1_GSC.Text = "GSC (Goal Seek && Control)"
		Me.CHK_O1_GSC.UseVisualStyleBackColor = False
		'
		'CHK_O1_XTS
		'
		Me.CHK_O1_XTS.AutoSize = True
		Me.CHK_O1_XTS.BackColor = System.Drawing.Color.Transparent
		Me.CHK_O1_XTS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CHK_O1_XTS.ForeColor = System.Drawing.Color.Black
		Me.CHK_O1_XTS.Location = New System.Drawing.Point(13, 43)
		Me.CHK_O1_XTS.Name = "CHK_O1_XTS"
		Me.CHK_O1_XTS.Size = New System.Drawing.Size(160, 20)
		Me.CHK_O1_XTS.TabIndex = 27
		Me.CHK_O1_XTS.Text = "XTS (Time Simulation)"
		Me.CHK_O1_XTS.UseVisualStyleBackColor = False
		'
		'FRM_O1_Units
		'
		Me.FRM_O1_Units.BackColor = System.Drawing.Color.Transparent
		Me.FRM_O1_Units.Controls.Add(Me.OPT_O1_UnitSystem_BothUS)
		Me.FRM_O1_Units.Controls.Add(Me.OPT_O1_UnitSystem_BothMetric)
		Me.FRM_O1_Units.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FRM_O1_Units.ForeColor = System.Drawing.Color.Black
		Me.FRM_O1_Units.Location = New System.Drawing.Point(300, 162)
		Me.FRM_O1_Units.Name = "FRM_O1_Units"
		Me.FRM_O1_Units.Size = New System.Drawing.Size(130, 77)
		Me.FRM_O1_Units.TabIndex = 12
		Me.FRM_O1_Units.TabStop = False
		Me.FRM_O1_Units.Text = "Unit System"
		'
		'OPT_O1_UnitSystem_BothUS
		'
		Me.OPT_O1_UnitSystem_BothUS.AutoSize = True
		Me.OPT_O1_UnitSystem_BothUS.Checked = True
		Me.OPT_O1_UnitSystem_BothUS.Location = New System.Drawing.Point(11, 21)
		Me.OPT_O1_UnitSystem_BothUS.Name = "OPT_O1_UnitSystem_BothUS"
		Me.OPT_O1_UnitSystem_BothUS.Size = New System.Drawing.Size(97, 20)
		Me.OPT_O1_UnitSystem_BothUS.TabIndex = 2
		Me.OPT_O1_UnitSystem_BothUS.TabStop = True
		Me.OPT_O1_UnitSystem_BothUS.Text = "US Defaults"
		Me.OPT_O1_UnitSystem_BothUS.UseVisualStyleBackColor = True
		'
		'OPT_O1_UnitSystem_BothMetric
		'
		Me.OPT_O1_UnitSystem_BothMetric.AutoSize = True
		Me.OPT_O1_UnitSystem_BothMetric.Location = New System.Drawing.Point(11, 47)
		Me.OPT_O1_UnitSystem_BothMetric.Name = "OPT_O1_UnitSystem_BothMetric"
		Me.OPT_O1_UnitSystem_BothMetric.Size = New System.Drawing.Size(114, 20)
		Me.OPT_O1_UnitSystem_BothMetric.TabIndex = 3
		Me.OPT_O1_UnitSystem_BothMetric.Text = "Metric Defaults"
		Me.OPT_O1_UnitSystem_BothMetric.UseVisualStyleBackColor = True
		'
		'FRM_O1_Fluid
		'
		Me.FRM_O1_Fluid.Controls.Add(Me.CMB_O1_TemperatureUnits)
		Me.FRM_O1_Fluid.Controls.Add(Me.TXT_O1_Temperature)
		Me.FRM_O1_Fluid.Controls.Add(Me.LBL_O1_FluidTemperature)
		Me.FRM_O1_Fluid.Controls.Add(Me.OPT_O1_NoFluid)
		Me.FRM_O1_Fluid.Controls.Add(Me.OPT_O1_Water)
		Me.FRM_O1_Fluid.Controls.Add(Me.CHK_O1_HeatTransfer)
		Me.FRM_O1_Fluid.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FRM_O1_Fluid.Location = New System.Drawing.Point(300, 36)
		Me.FRM_O1_Fluid.Name = "FRM_O1_Fluid"
		Me.FRM_O1_Fluid.Size = New System.Drawing.Size(326, 120)
		Me.FRM_O1_Fluid.TabIndex = 30
		Me.FRM_O1_Fluid.TabStop = False
		Me.FRM_O1_Fluid.Text = "System Fluid"
		'
		'CMB_O1_TemperatureUnits
		'
		Me.CMB_O1_TemperatureUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CMB_O1_TemperatureUnits.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CMB_O1_TemperatureUnits.FormattingEnabled = True
		Me.CMB_O1_TemperatureUnits.Location = New System.Drawing.Point(223, 40)
		Me.CMB_O1_TemperatureUnits.Name = "CMB_O1_TemperatureUnits"
		Me.CMB_O1_TemperatureUnits.Size = New System.Drawing.Size(90, 24)
		Me.CMB_O1_TemperatureUnits.TabIndex = 32
		'
		'TXT_O1_Temperature
		'
		Me.TXT_O1_Temperature.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_O1_Temperature.Location = New System.Drawing.Point(157, 41)
		Me.TXT_O1_Temperature.Name = "TXT_O1_Temperature"
		Me.TXT_O1_Temperature.Size = New System.Drawing.Size(61, 22)
		Me.TXT_O1_Temperature.TabIndex = 31
		'
		'LBL_O1_FluidTemperature
		'
		Me.LBL_O1_FluidTemperature.AutoSize = True
		Me.LBL_O1_FluidTemperature.BackColor = System.Drawing.Color.Transparent
		Me.LBL_O1_FluidTemperature.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_O1_FluidTemperature.ForeColor = System.Drawing.Color.Black
		Me.LBL_O1_FluidTemperature.Location = New System.Drawing.Point(28, 42)
		Me.LBL_O1_FluidTemperature.Name = "LBL_O1_FluidTemperature"
		Me.LBL_O1_FluidTemperature.Size = New System.Drawing.Size(121, 16)
		Me.LBL_O1_FluidTemperature.TabIndex = 30
		Me.LBL_O1_FluidTemperature.Text = "Fluid Temperature:"
		'
		'OPT_O1_NoFluid
		'
		Me.OPT_O1_NoFluid.AutoSize = True
		Me.OPT_O1_NoFluid.BackColor = System.Drawing.Color.Transparent
		Me.OPT_O1_NoFluid.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OPT_O1_NoFluid.ForeColor = System.Drawing.Color.Black
		Me.OPT_O1_NoFluid.Location = New System.Drawing.Point(11, 92)
		Me.OPT_O1_NoFluid.Name = "OPT_O1_NoFluid"
		Me.OPT_O1_NoFluid.Size = New System.Drawing.Size(286, 20)
		Me.OPT_O1_NoFluid.TabIndex = 29
		Me.OPT_O1_NoFluid.Text = "I Will Select Fluid Later in System Properties"
		Me.OPT_O1_NoFluid.UseVisualStyleBackColor = False
		'
		'OPT_O1_Water
		'
		Me.OPT_O1_Water.AutoSize = True
		Me.OPT_O1_Water.BackColor = System.Drawing.Color.Transparent
		Me.OPT_O1_Water.Checked = True
		Me.OPT_O1_Water.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OPT_O1_Water.ForeColor = System.Drawing.Color.Black
		Me.OPT_O1_Water.Location = New System.Drawing.Point(11, 19)
		Me.OPT_O1_Water.Name = "OPT_O1_Water"
		Me.OPT_O1_Water.Size = New System.Drawing.Size(239, 20)
		Me.OPT_O1_Water.TabIndex = 27
		Me.OPT_O1_Water.TabStop = True
		Me.OPT_O1_Water.Text = "Use AFT Standard ""Water @ 1 atm"""
		Me.OPT_O1_Water.UseVisualStyleBackColor = False
		'
		'CHK_O1_HeatTransfer
		'
		Me.CHK_O1_HeatTransfer.AutoSize = True
		Me.CHK_O1_HeatTransfer.BackColor = System.Drawing.Color.Transparent
		Me.CHK_O1_HeatTransfer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CHK_O1_HeatTransfer.ForeColor = System.Drawing.Color.Black
		Me.CHK_O1_HeatTransfer.Location = New System.Drawing.Point(30, 66)
		Me.CHK_O1_HeatTransfer.Name = "CHK_O1_HeatTransfer"
		Me.CHK_O1_HeatTransfer.Size = New System.Drawing.Size(150, 20)
		Me.CHK_O1_HeatTransfer.TabIndex = 28
		Me.CHK_O1_HeatTransfer.Text = "Model Heat Transfer"
		Me.CHK_O1_HeatTransfer.UseVisualStyleBackColor = False
		'
		'BTN_O1_BuildModel
		'
		Me.BTN_O1_BuildModel.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.BTN_O1_BuildModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BTN_O1_BuildModel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.BTN_O1_BuildModel.Location = New System.Drawing.Point(37, 180)
		Me.BTN_O1_BuildModel.Name = "BTN_O1_BuildModel"
		Me.BTN_O1_BuildModel.Size = New System.Drawing.Size(173, 38)
		Me.BTN_O1_BuildModel.TabIndex = 26
		Me.BTN_O1_BuildModel.Text = "Start Building Model"
		Me.BTN_O1_BuildModel.UseVisualStyleBackColor = False
		'
		'LBL_O1_Purpose
		'
		Me.LBL_O1_Purpose.AutoSize = True
		Me.LBL_O1_Purpose.Location = New System.Drawing.Point(36, 128)
		Me.LBL_O1_Purpose.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O1_Purpose.Name = "LBL_O1_Purpose"
		Me.LBL_O1_Purpose.Size = New System.Drawing.Size(249, 39)
		Me.LBL_O1_Purpose.TabIndex = 4
		Me.LBL_O1_Purpose.Text = "Purpose: To allow you to build and execute small problems for which you may already have results or data."
		'
		'LBL_O1_C
		'
		Me.LBL_O1_C.AutoSize = True
		Me.LBL_O1_C.Location = New System.Drawing.Point(36, 84)
		Me.LBL_O1_C.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O1_C.Name = "LBL_O1_C"
		Me.LBL_O1_C.Size = New System.Drawing.Size(229, 13)
		Me.LBL_O1_C.TabIndex = 3
		Me.LBL_O1_C.Text = "C. Cannot print or copy to clipboard any results."
		'
		'LBL_O1_B
		'
		Me.LBL_O1_B.AutoSize = True
		Me.LBL_O1_B.Location = New System.Drawing.Point(36, 64)
		Me.LBL_O1_B.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O1_B.Name = "LBL_O1_B"
		Me.LBL_O1_B.Size = New System.Drawing.Size(202, 13)
		Me.LBL_O1_B.TabIndex = 2
		Me.LBL_O1_B.Text = "B. Input files cannot be opened or saved."
		'
		'LBL_O1_A
		'
		Me.LBL_O1_A.AutoSize = True
		Me.LBL_O1_A.Location = New System.Drawing.Point(36, 44)
		Me.LBL_O1_A.MaximumSize = New System.Drawing.Size(250, 0)
		Me.LBL_O1_A.Name = "LBL_O1_A"
		Me.LBL_O1_A.Size = New System.Drawing.Size(116, 13)
		Me.LBL_O1_A.TabIndex = 1
		Me.LBL_O1_A.Text = "A. Maximum of 5 pipes."
		'
		'OPT_Option1
		'
		Me.OPT_Option1.BackColor = System.Drawing.Color.Black
		Me.OPT_Option1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.OPT_Option1.ForeColor = System.Drawing.Color.White
		Me.OPT_Option1.Location = New System.Drawing.Point(3, 3)
		Me.OPT_Option1.Name = "OPT_Option1"
		Me.OPT_Option1.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
		Me.OPT_Option1.Size = New System.Drawing.Size(650, 24)
		Me.OPT_Option1.TabIndex = 0
		Me.OPT_Option1.TabStop = True
		Me.OPT_Option1.Text = "OPTION 1 - Five Pipe Maximum"
		Me.OPT_Option1.UseVisualStyleBackColor = False
		'
		'PNL_DemoOptionslBanner
		'
		Me.PNL_DemoOptionslBanner.BorderColorDark = System.Drawing.Color.Empty
		Me.PNL_DemoOptionslBanner.BorderColorLight = System.Drawing.SystemColors.Window
		Me.PNL_DemoOptionslBanner.Caption = "  DEMO OPTIONS"
		Me.PNL_DemoOptionslBanner.Dock = System.Windows.Forms.DockStyle.Top
		Me.PNL_DemoOptionslBanner.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PNL_DemoOptionslBanner.ForeColor = System.Drawing.Color.White
		Me.PNL_DemoOptionslBanner.GradientAngle = 90.0!
		Me.PNL_DemoOptionslBanner.GradientButtonHoverDark = System.Drawing.SystemColors.HotTrack
		Me.PNL_DemoOptionslBanner.GradientButtonHoverLight = System.Drawing.SystemColors.ControlDarkDark
		Me.PNL_DemoOptionslBanner.GradientButtonNormalDark = System.Drawing.SystemColors.HotTrack
		Me.PNL_DemoOptionslBanner.GradientButtonNormalLight = System.Drawing.SystemColors.ControlDarkDark
		Me.PNL_DemoOptionslBanner.Location = New System.Drawing.Point(0, 0)
		Me.PNL_DemoOptionslBanner.Name = "PNL_DemoOptionslBanner"
		Me.PNL_DemoOptionslBanner.Size = New System.Drawing.Size(655, 39)
		Me.PNL_DemoOptionslBanner.TabIndex = 2
		Me.PNL_DemoOptionslBanner.Text = "  DEMO OPTIONS"
		Me.PNL_DemoOptionslBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'AftPanel1
		'
		Me.AftPanel1.BorderColorDark = System.Drawing.Color.Empty
		Me.AftPanel1.BorderColorLight = System.Drawing.SystemColors.Window
		Me.AftPanel1.Caption = ""
		Me.AftPanel1.Controls.Add(Me.PNL_AboutBanner)
		Me.AftPanel1.Controls.Add(Me.PNL_WhereToStartBanner)
		Me.AftPanel1.Controls.Add(Me.LBL_AboutText)
		Me.AftPanel1.Controls.Add(Me.LBL_WhereToStartText)
		Me.AftPanel1.Dock = System.Windows.Forms.DockStyle.Top
		Me.AftPanel1.GradientAngle = 90.0!
		Me.AftPanel1.GradientButtonHoverDark = System.Drawing.SystemColors.Control
		Me.AftPanel1.GradientButtonHoverLight = System.Drawing.SystemColors.Control
		Me.AftPanel1.GradientButtonNormalDark = System.Drawing.SystemColors.Control
		Me.AftPanel1.GradientButtonNormalLight = System.Drawing.SystemColors.Control
		Me.AftPanel1.Location = New System.Drawing.Point(0, 75)
		Me.AftPanel1.Name = "AftPanel1"
		Me.AftPanel1.Size = New System.Drawing.Size(1022, 247)
		Me.AftPanel1.TabIndex = 2
		Me.AftPanel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'PNL_AboutBanner
		'
		Me.PNL_AboutBanner.BorderColorDark = System.Drawing.Color.Empty
		Me.PNL_AboutBanner.BorderColorLight = System.Drawing.SystemColors.Window
		Me.PNL_AboutBanner.Caption = "   ABOUT AFT FATHOM"
		Me.PNL_AboutBanner.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PNL_AboutBanner.ForeColor = System.Drawing.Color.White
		Me.PNL_AboutBanner.GradientAngle = 90.0!
		Me.PNL_AboutBanner.GradientButtonHoverDark = System.Drawing.SystemColors.HotTrack
		Me.PNL_AboutBanner.GradientButtonHoverLight = System.Drawing.SystemColors.ControlDarkDark
		Me.PNL_AboutBanner.GradientButtonNormalDark = System.Drawing.SystemColors.HotTrack
		Me.PNL_AboutBanner.GradientButtonNormalLight = System.Drawing.SystemColors.ControlDarkDark
		Me.PNL_AboutBanner.Location = New System.Drawing.Point(495, 0)
		Me.PNL_AboutBanner.Name = "PNL_AboutBanner"
		Me.PNL_AboutBanner.Size = New System.Drawing.Size(525, 39)
		Me.PNL_AboutBanner.TabIndex = 29
		Me.PNL_AboutBanner.Text = "   ABOUT AFT FATHOM"
		Me.PNL_AboutBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'PNL_WhereToStartBanner
		'
		Me.PNL_WhereToStartBanner.BorderColorDark = System.Drawing.Color.Empty
		Me.PNL_WhereToStartBanner.BorderColorLight = System.Drawing.SystemColors.Window
		Me.PNL_WhereToStartBanner.Caption = "  WHERE TO START"
		Me.PNL_WhereToStartBanner.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.PNL_WhereToStartBanner.ForeColor = System.Drawing.Color.White
		Me.PNL_WhereToStartBanner.GradientAngle = 90.0!
		Me.PNL_WhereToStartBanner.GradientButtonHoverDark = System.Drawing.SystemColors.HotTrack
		Me.PNL_WhereToStartBanner.GradientButtonHoverLight = System.Drawing.SystemColors.ControlDarkDark
		Me.PNL_WhereToStartBanner.GradientButtonNormalDark = System.Drawing.SystemColors.HotTrack
		Me.PNL_WhereToStartBanner.GradientButtonNormalLight = System.Drawing.SystemColors.ControlDarkDark
		Me.PNL_WhereToStartBanner.Location = New System.Drawing.Point(0, 0)
		Me.PNL_WhereToStartBanner.Name = "PNL_WhereToStartBanner"
		Me.PNL_WhereToStartBanner.Size = New System.Drawing.Size(493, 39)
		Me.PNL_WhereToStartBanner.TabIndex = 28
		Me.PNL_WhereToStartBanner.Text = "  WHERE TO START"
		Me.PNL_WhereToStartBanner.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LBL_AboutText
		'
		Me.LBL_AboutText.BackColor = System.Drawing.SystemColors.Control
		Me.LBL_AboutText.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.LBL_AboutText.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_AboutText.Location = New System.Drawing.Point(495, 44)
		Me.LBL_AboutText.Name = "LBL_AboutText"
		Me.LBL_AboutText.Size = New System.Drawing.Size(515, 197)
		Me.LBL_AboutText.TabIndex = 27
		Me.LBL_AboutText.Text = "1" & Global.Microsoft.VisualBasic.ChrW(10) & "2" & Global.Microsoft.VisualBasic.ChrW(10) & "3" & Global.Microsoft.VisualBasic.ChrW(10) & "4" & Global.Microsoft.VisualBasic.ChrW(10) & "5" & Global.Microsoft.VisualBasic.ChrW(10) & "6" & Global.Microsoft.VisualBasic.ChrW(10) & "7" & Global.Microsoft.VisualBasic.ChrW(10) & "8" & Global.Microsoft.VisualBasic.ChrW(10) & "9" & Global.Microsoft.VisualBasic.ChrW(10) & "10"
		'
		'LBL_WhereToStartText
		'
		Me.LBL_WhereToStartText.BackColor = System.Drawing.SystemColors.Control
		Me.LBL_WhereToStartText.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.LBL_WhereToStartText.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_WhereToStartText.Location = New System.Drawing.Point(12, 44)
		Me.LBL_WhereToStartText.Name = "LBL_WhereToStartText"
		Me.LBL_WhereToStartText.Size = New System.Drawing.Size(454, 197)
		Me.LBL_WhereToStartText.TabIndex = 24
		Me.LBL_WhereToStartText.Text = "1" & Global.Microsoft.VisualBasic.ChrW(10) & "2" & Global.Microsoft.VisualBasic.ChrW(10) & "3"
		'
		'LBL_ProductInfoHeader
		'
		Me.LBL_ProductInfoHeader.BackColor = System.Drawing.Color.Black
		Me.LBL_ProductInfoHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_ProductInfoHeader.ForeColor = System.Drawing.Color.White
		Me.LBL_ProductInfoHeader.Location = New System.Drawing.Point(61, 55)
		Me.LBL_ProductInfoHeader.Name = "LBL_ProductInfoHeader"
		Me.LBL_ProductInfoHeader.Size = New System.Drawing.Size(241, 23)
		Me.LBL_ProductInfoHeader.TabIndex = 43
		Me.LBL_ProductInfoHeader.Text = "  Product Information"
		Me.LBL_ProductInfoHeader.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'LBL_ProductDatasheet
		'
		Me.LBL_ProductDatasheet.AutoSize = True
		Me.LBL_ProductDatasheet.BackColor = System.Drawing.Color.Transparent
		Me.LBL_ProductDatasheet.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LBL_ProductDatasheet.ForeColor = System.Drawing.Color.Black
		Me.LBL_ProductDatasheet.Location = New System.Drawing.Point(73, 92)
		Me.LBL_ProductDatasheet.Name = "LBL_ProductDatasheet"
		Me.LBL_ProductDatasheet.Size = New System.Drawing.Size(119, 16)
		Me.LBL_ProductDatasheet.TabIndex = 45
		Me.LBL_ProductDatasheet.Text = "Product Datasheet"
		'
		'LLBL_ProductDatasheet
		'
		Me.LLBL_ProductDatasheet.AutoEllipsis = True
		Me.LLBL_ProductDatasheet.AutoSize = True
		Me.LLBL_ProductDatasheet.BackColor = System.Drawing.Color.Transparent
		Me.LLBL_ProductDatasheet.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LLBL_ProductDatasheet.ForeColor = System.Drawing.Color.Black
		Me.LLBL_ProductDatasheet.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
		Me.LLBL_ProductDatasheet.Location = New System.Drawing.Point(241, 92)
		Me.LLBL_ProductDatasheet.Name = "LLBL_ProductDatasheet"
		Me.LLBL_ProductDatasheet.Size = New System.Drawing.Size(59, 16)
		Me.LLBL_ProductDatasheet.TabIndex = 44
		Me.LLBL_ProductDatasheet.TabStop = True
		Me.LLBL_ProductDatasheet.Text = "(Internet)"
		'
		'DemoStartupForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(1022, 748)
		Me.ControlBox = False
		Me.Controls.Add(Me.PNL_Helps)
		Me.Controls.Add(Me.PNL_DemoOptions)
		Me.Controls.Add(Me.AftPanel1)
		Me.Controls.Add(Me.PictureBox1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Name = "DemoStartupForm"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.PNL_Helps.ResumeLayout(False)
		Me.PNL_Helps.PerformLayout()
		Me.PNL_DemoOptions.ResumeLayout(False)
		Me.PNL_Option3.ResumeLayout(False)
		Me.PNL_Option3.PerformLayout()
		Me.PNL_Option2.ResumeLayout(False)
		Me.PNL_Option2.PerformLayout()
		Me.FRM_O2_Modules.ResumeLayout(False)
		Me.FRM_O2_Modules.PerformLayout()
		Me.FRM_O2_Units.ResumeLayout(False)
		Me.FRM_O2_Units.PerformLayout()
		Me.FRM_O2_Fluid.ResumeLayout(False)
		Me.FRM_O2_Fluid.PerformLayout()
		Me.PNL_Option1.ResumeLayout(False)
		Me.PNL_Option1.PerformLayout()
		Me.FRM_O1_Modules.ResumeLayout(False)
		Me.FRM_O1_Modules.PerformLayout()
		Me.FRM_O1_Units.ResumeLayout(False)
		Me.FRM_O1_Units.PerformLayout()
		Me.FRM_O1_Fluid.ResumeLayout(False)
		Me.FRM_O1_Fluid.PerformLayout()
		Me.AftPanel1.ResumeLayout(False)
		Me.ResumeLayout(False)
	End Sub
	Friend WithEvents AftPanel1 As AFTPanel
	Friend WithEvents PNL_DemoOptions As AFTPanel
	Friend WithEvents PNL_Helps As AFTPanel
	Friend WithEvents LBL_WhereToStartText As System.Windows.Forms.RichTextBox
	Friend WithEvents LBL_AboutText As System.Windows.Forms.RichTextBox
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents PNL_DemoOptionslBanner As AFTPanel
	Friend WithEvents PNL_AboutBanner As AFTPanel
	Friend WithEvents PNL_WhereToStartBanner As AFTPanel
	Friend WithEvents PNL_Option1 As AFTPanel
	Friend WithEvents OPT_Option1 As System.Windows.Forms.RadioButton
	Friend WithEvents LBL_O1_C As System.Windows.Forms.Label
	Friend WithEvents LBL_O1_B As System.Windows.Forms.Label
	Friend WithEvents LBL_O1_A As System.Windows.Forms.Label
	Friend WithEvents LBL_O1_Purpose As System.Windows.Forms.Label
	Friend WithEvents FRM_O1_Units As System.Windows.Forms.GroupBox
	Friend WithEvents OPT_O1_UnitSystem_BothMetric As System.Windows.Forms.RadioButton
	Friend WithEvents OPT_O1_UnitSystem_BothUS As System.Windows.Forms.RadioButton
	Friend WithEvents FRM_O1_Fluid As System.Windows.Forms.GroupBox
	Friend WithEvents OPT_O1_NoFluid As System.Windows.Forms.RadioButton
	Friend WithEvents OPT_O1_Water As System.Windows.Forms.RadioButton
	Friend WithEvents CHK_O1_HeatTransfer As System.Windows.Forms.CheckBox
	Friend WithEvents BTN_O1_BuildModel As System.Windows.Forms.Button
	Friend WithEvents PNL_Option2 As AFTPanel
	Friend WithEvents FRM_O2_Units As System.Windows.Forms.GroupBox
	Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
	Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
	Friend WithEvents FRM_O2_Fluid As System.Windows.Forms.GroupBox
	Friend WithEvents OPT_O2_Water As System.Windows.Forms.RadioButton
	Friend WithEvents CHK_O2_HeatTransfer As System.Windows.Forms.CheckBox
	Friend WithEvents BTN_O2_BuildModel As System.Windows.Forms.Button
	Friend WithEvents LBL_O2_Purpose As System.Windows.Forms.Label
	Friend WithEvents LBL_O2_C As System.Windows.Forms.Label
	Friend WithEvents LBL_O2_B As System.Windows.Forms.Label
	Friend WithEvents LBL_O2_A As System.Windows.Forms.Label
	Friend WithEvents OPT_Option2 As System.Windows.Forms.RadioButton
	Friend WithEvents PNL_Option3 As AFTPanel
	Friend WithEvents LBL_O3_Purpose As System.Windows.Forms.Label
	Friend WithEvents LBL_O3_B As System.Windows.Forms.Label
	Friend WithEvents LBL_O3_A As System.Windows.Forms.Label
	Friend WithEvents OPT_Option3 As System.Windows.Forms.RadioButton
	Friend WithEvents BTN_ShowExamples As System.Windows.Forms.Button
	Friend WithEvents PNL_GettingHelpBanner As AFTPanel
	Friend WithEvents LBL_ExampleHelpSI As System.Windows.Forms.LinkLabel
	Friend WithEvents LLBL_ExampleHelpEnglish As System.Windows.Forms.LinkLabel
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents LBL_OpenHelpFile As System.Windows.Forms.Label
	Friend WithEvents LLBL_AppHelpFileEng As System.Windows.Forms.LinkLabel
	Friend WithEvents LBL_QSVideo As System.Windows.Forms.Label
	Friend WithEvents LBL_QuickStartGuide As System.Windows.Forms.Label
	Friend WithEvents LBL_VideoHeader As System.Windows.Forms.Label
	Friend WithEvents LBL_HelpFilesHeader As System.Windows.Forms.Label
	Friend WithEvents LLBL_QSVideoSI As System.Windows.Forms.LinkLabel
	Friend WithEvents LLBL_QSVideoEnglish As System.Windows.Forms.LinkLabel
	Friend WithEvents LLBL_QuickStartSI As System.Windows.Forms.LinkLabel
	Friend WithEvents LLBL_OnlineTutorials As System.Windows.Forms.LinkLabel
	Friend WithEvents LBL_QuickStartHeader As System.Windows.Forms.Label
	Friend WithEvents LLBL_QuickStartEnglish As System.Windows.Forms.LinkLabel
	Friend WithEvents FRM_O2_Modules As System.Windows.Forms.GroupBox
	Friend WithEvents CHK_O2_SSL As System.Windows.Forms.CheckBox
	Friend WithEvents CHK_O2_GSC As System.Windows.Forms.CheckBox
	Friend WithEvents CHK_O2_XTS As System.Windows.Forms.CheckBox
	Friend WithEvents FRM_O1_Modules As System.Windows.Forms.GroupBox
	Friend WithEvents CHK_O1_SSL As System.Windows.Forms.CheckBox
	Friend WithEvents CHK_O1_GSC As System.Windows.Forms.CheckBox
	Friend WithEvents CHK_O1_XTS As System.Windows.Forms.CheckBox
	Friend WithEvents BTN_OpenHelpMetric As System.Windows.Forms.Button
	Friend WithEvents BTN_OpenHelpEnglish As System.Windows.Forms.Button
	Friend WithEvents CMB_O1_TemperatureUnits As AFTComboBox
	Friend WithEvents TXT_O1_Temperature As System.Windows.Forms.TextBox
	Friend WithEvents LBL_O1_FluidTemperature As System.Windows.Forms.Label
	Friend WithEvents CMB_O2_TemperatureUnits As AFTComboBox
	Friend WithEvents TXT_O2_Temperature As System.Windows.Forms.TextBox
	Friend WithEvents LBL_O2_FluidTemperature As System.Windows.Forms.Label
	Friend WithEvents LBL_O1_D As System.Windows.Forms.Label
	Friend WithEvents LBL_O2_D As System.Windows.Forms.Label
	Friend WithEvents LBL_ProductDatasheet As System.Windows.Forms.Label
	Friend WithEvents LLBL_ProductDatasheet As System.Windows.Forms.LinkLabel
	Friend WithEvents LBL_ProductInfoHeader As System.Windows.Forms.Label
#End Region
End Class
