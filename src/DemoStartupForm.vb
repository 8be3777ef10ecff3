''' <summary>
''' Lets a demo user pick one of three starting options, shown as stacked panels: the checked
''' option's panel expands and the other two collapse to 30 pixels. On load the form selects the
''' option from DemoType, hides module and temperature controls, moves the remaining controls up to
''' close the gaps, and builds the banner and text labels. Help links and buttons pass a unit system
''' to routines on FORMMDI, or to Get_ExamplesHelp, LaunchApp or LaunchWebVideos. Both build buttons
''' and the example browser close the form with OK, but only the example browser sets FileToOpen, so
''' a caller can tell the two cases apart by that field.
''' </summary>
Public Class DemoStartupForm
    Inherits System.Windows.Forms.Form
	' Purpose: Choose an initial option for demo
    Public FileToOpen As String

    Private Sub DemoStartup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' Display the appropriate selection
		' This will make the OptionClicked events run.
		Select Case DemoType
			' DemoType 2 or 3 selects that option, and any other value, including 0 or 1, falls to
			' option 1. Setting Checked raises the CheckedChanged handlers, so the panel heights
			' are already set before the rest of Load runs.
			Case 2
				OPT_Option2.Checked = True
			Case 3
				OPT_Option3.Checked = True
			Case Else
				OPT_Option1.Checked = True
		End Select

        'Change pngs
        PictureBox1.Image = My.Resources.AFT_Header_Arrow_Demo

		'Set button and panel header colors
		PNL_WhereToStartBanner.GradientButtonHoverDark = Color.Green
		PNL_WhereToStartBanner.GradientButtonNormalDark = Color.Green
		PNL_AboutBanner.GradientButtonHoverDark = Color.Green
		PNL_AboutBanner.GradientButtonNormalDark = Color.Green
		PNL_DemoOptionslBanner.GradientButtonHoverDark = Color.Green
		PNL_DemoOptionslBanner.GradientButtonNormalDark = Color.Green
		PNL_GettingHelpBanner.GradientButtonHoverDark = Color.Green
        PNL_GettingHelpBanner.GradientButtonNormalDark = Color.Green

        CHK_O1_XTS.Visible = False 'modules not available to Fathom .. make not visible
        CHK_O1_SSL.Visible = False
        ' With the XTS and SSL boxes hidden, the frame is shrunk so that its bottom edge sits 10
        ' pixels under the GSC check box.
        FRM_O1_Modules.Height = CHK_O1_GSC.Top + CHK_O1_GSC.Height + 10
        FRM_O1_Modules.Text = "Enable Module"

        CHK_O2_XTS.Visible = False 'modules not available to Fathom .. make not visible
        CHK_O2_SSL.Visible = False
        FRM_O2_Modules.Height = CHK_O2_GSC.Top + CHK_O2_GSC.Height + 10
        FRM_O2_Modules.Text = "Enable Module"

        LBL_O1_FluidTemperature.Visible = False 'temp options not available to Fathom .. make not visible
        TXT_O1_Temperature.Visible = False
        CMB_O1_TemperatureUnits.Visible = False
        CHK_O1_HeatTransfer.Visible = False

        ' Order matters because each value reads the one before it. The no-fluid option moves to 7
        ' pixels under Water, then the fluid frame ends 10 pixels under that option, then the
        ' units and modules frames start 10 pixels under the fluid frame. For example, if
        ' Water.Top is 20 and Water.Height is 17, NoFluid.Top becomes 44.
        OPT_O1_NoFluid.Top = OPT_O1_Water.Top + OPT_O1_Water.Height + 7
        FRM_O1_Fluid.Height = OPT_O1_NoFluid.Top + OPT_O1_NoFluid.Height + 10
        FRM_O1_Units.Top = FRM_O1_Fluid.Height + FRM_O1_Fluid.Top + 10
        FRM_O1_Modules.Top = FRM_O1_Units.Top

        LBL_O2_FluidTemperature.Visible = False 'temp options not available to Fathom .. make not visible
        TXT_O2_Temperature.Visible = False
        CMB_O2_TemperatureUnits.Visible = False
        CHK_O2_HeatTransfer.Visible = False
        ' Option 2 has no no-fluid option to move, so its fluid frame ends 10 pixels below the
        ' Water option.
        FRM_O2_Fluid.Height = OPT_O2_Water.Top + OPT_O2_Water.Height + 10
        FRM_O2_Units.Top = FRM_O2_Fluid.Height + FRM_O2_Fluid.Top + 10
        FRM_O2_Modules.Top = FRM_O2_Units.Top

        'custom fluid names
        OPT_O1_Water.Text = "Use AFT Standard " & Chr(34) & "Air" & Chr(34)
        ' Chr(34) is a double quote, so the caption reads Use AFT Standard "Air".
        OPT_O2_Water.Text = "Use AFT Standard " & Chr(34) & "Air" & Chr(34)

        'About Version

        PNL_AboutBanner.Caption = "  ABOUT AFT " & UCase(AppNameVer)

        ' s is reused to build the text of two labels, and each pair of vbCrLf leaves a blank line
        ' between paragraphs.
        Dim s As String = ""

        s = s & "This is a working demo. All features of the commercial package are available in" & _
        " this demo. To allow you access to all the features, three different demo options are" & _
        " made available. If you would like to change the demo option, choose 'Change Demo Option'" & _
        " from the Help menu." & vbCrLf & vbCrLf

        s = s & "Information on contacting BrimeRia or your local representative" & _
        " can be found under the Help menu topic 'How to Order AFT " & AppName & "'." & vbCrLf & vbCrLf

        s = s & "To begin using the demo, choose one of the three options below and click the Start Building Model button." & vbCrLf & vbCrLf

        s = s & "There are help files, tutorial videos and online content to assist you. These can be found on the right."

        LBL_WhereToStartText.Text = s

        '****************************

        s = ""

        ' Only the version string from VERSION and the line breaks vary here; the rest of the
        ' welcome text is fixed.
        s = s & "Welcome to the " & VERSION.GetAppVersionString(6) & " demo! AFT Arrow (TM) is a powerful compressible flow" & _
        " modeling package for pipe network systems. AFT Arrow offers an advanced" & _
        " graphical user interface design built on simple drag-and-drop operations." & _
        " Sophisticated solution techniques are employed to simultaneously solve the" & _
        " governing equations of compressible fluid flow in pipes." & vbCrLf & vbCrLf

        s = s & "AFT Arrow is completely documented in the on-line Help system accessible" & _
        " from the Help menu. A 30-minute Walk-Through Example Problem in the Help" & _
        " system will take you through the basics of building a model" & _
        " in AFT Arrow step-by-step." & vbCrLf & vbCrLf

        s = s & "Many people find it easiest to select the Walk-Through topic and to" & _
        " print it out for guidance (the above buttons will do this for you). " & _
        " Any Help topic can be printed by selecting" & _
        " 'Print Topic' from the Help system File menu."

        LBL_AboutText.Text = s

        ' Because the D labels are hidden just here, the checks below place Purpose 15 pixels
        ' under the C label.
        LBL_O1_D.Visible = False
        LBL_O2_D.Visible = False


        ' Labels A to C stack with 7-pixel gaps, and Purpose follows after a 15-pixel gap. For
        ' example, if A.Top is 10 and A.Height is 20, B.Top becomes 37.
        LBL_O1_B.Top = LBL_O1_A.Top + LBL_O1_A.Height + 7

        LBL_O1_C.Top = LBL_O1_B.Top + LBL_O1_B.Height + 7

        If LBL_O1_D.Visible = True Then
            LBL_O1_D.Top = LBL_O1_C.Top + LBL_O1_C.Height + 7
            LBL_O1_Purpose.Top = LBL_O1_D.Top + LBL_O1_D.Height + 15
        Else
            LBL_O1_Purpose.Top = LBL_O1_C.Top + LBL_O1_C.Height + 15
        End If


        LBL_O2_B.Top = LBL_O2_A.Top + LBL_O2_A.Height + 7

        LBL_O2_C.Top = LBL_O2_B.Top + LBL_O2_B.Height + 7

        If LBL_O2_D.Visible = True Then
            LBL_O2_D.Top = LBL_O2_C.Top + LBL_O2_C.Height + 7
            LBL_O2_Purpose.Top = LBL_O2_D.Top + LBL_O2_D.Height + 15
        Else
            LBL_O2_Purpose.Top = LBL_O2_C.Top + LBL_O2_C.Height + 15
        End If

        ' Option 3's purpose text is set in code so that it carries the application name.
        LBL_O3_Purpose.Text = "Purpose: To allow you to examine and execute different types of models that can be assembled with AFT " & AppName & "."

    End Sub

    ''' <summary>
    ''' The early exit stops recursion. Unchecking the other two options below raises their
    ''' handlers, and those return at once because their box is now unchecked. Panel 1 then expands
    ''' to 250 pixels and the others collapse to 30.
    ''' </summary>
    Private Sub OPT_Option1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OPT_Option1.CheckedChanged

        If OPT_Option1.Checked = False Then Exit Sub

        OPT_Option2.Checked = False
        OPT_Option3.Checked = False


        PNL_Option1.Height = 250
        PNL_Option2.Height = 30
        PNL_Option3.Height = 30


    End Sub

    ''' <summary>
    ''' Same pattern as option 1, but the expanded height is 220.
    ''' </summary>
    Private Sub OPT_Option2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OPT_Option2.CheckedChanged

        If OPT_Option2.Checked = False Then Exit Sub

        OPT_Option1.Checked = False
        OPT_Option3.Checked = False


        PNL_Option1.Height = 30
        PNL_Option2.Height = 220
        PNL_Option3.Height = 30


    End Sub

    ''' <summary>
    ''' Same pattern as option 1, but the expanded height is 205.
    ''' </summary>
    Private Sub OPT_Option3_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OPT_Option3.CheckedChanged

        If OPT_Option3.Checked = False Then Exit Sub

        OPT_Option1.Checked = False
        OPT_Option2.Checked = False


        PNL_Option1.Height = 30
        PNL_Option2.Height = 30
        PNL_Option3.Height = 205

    End Sub

    Private Sub LLBL_QuickStartEnglish_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LLBL_QuickStartEnglish.LinkClicked
        ' Uses the same routine as the Quick Start Guide menu item, with English units.
        FORMMDI.MNU_HelpQuickStartGuide(unitsystemEnum.unitsystemEnglish)
    End Sub

    Private Sub LLBL_QuickStartSI_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LLBL_QuickStartSI.LinkClicked
        ' Same as the English link, but with SI units.
        FORMMDI.MNU_HelpQuickStartGuide(unitsystemEnum.unitsystemSI)
    End Sub


    Private Sub LLBL_AppHelpFileEng_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LLBL_AppHelpFileEng.LinkClicked

        FORMMDI.MNU_HelpOverview()

    End Sub



    Private Sub LLBL_ExampleHelpEnglish_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LLBL_ExampleHelpEnglish.LinkClicked
        ' The same call as BTN_OpenHelpEnglish, so the link and the button open the same example
        ' help.
        Call Get_ExamplesHelp(unitsystemEnum.unitsystemEnglish, 4001)
    End Sub

    Private Sub LBL_ExampleHelpSI_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LBL_ExampleHelpSI.LinkClicked
        Call Get_ExamplesHelp(unitsystemEnum.unitsystemSI, 4001)
    End Sub

    Private Sub LLBL_OnlineTutorials_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LLBL_OnlineTutorials.LinkClicked
        Dim status As Boolean

        ' Opens the online video tutorials page through LaunchApp.
        status = LaunchApp("http://www.vendor.example/learning-center/video-tutorials", 1, False, Nothing)

    End Sub

    Private Sub LLBL_QSVideoEnglish_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LLBL_QSVideoEnglish.LinkClicked
        Dim status As Boolean
        ' Opens the Quick Start videos for English units through LaunchWebVideos.
        status = LaunchWebVideos(unitsystemEnum.unitsystemEnglish)
    End Sub

    Private Sub LLBL_QSVideoSI_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LLBL_QSVideoSI.LinkClicked
        Dim status As Boolean
        status = LaunchWebVideos(unitsystemEnum.unitsystemSI)
    End Sub


    Private Sub BTN_O1_BuildModel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_O1_BuildModel.Click
        ' Closes with OK and leaves FileToOpen unset, unlike the examples button.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub BTN_O2_BuildModel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_O2_BuildModel.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub BTN_ShowExamples_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_ShowExamples.Click

        Dim MessageType, ExampleName, ExampleDir As String

        Try
            ' Points the file browser at the Examples folder under the application directory. If
            ' that fails, it falls back to the application directory, and if that also fails, the
            ' current directory stays as it was.
            Environment.CurrentDirectory = My.Application.Info.DirectoryPath & "\Examples"
        Catch
            Try
                Environment.CurrentDirectory = My.Application.Info.DirectoryPath
            Catch ex As Exception
                'Ignore error
            End Try
        End Try

        MessageType = "Open Example Model"
        ' If the browse is cancelled, the form stays open and FileToOpen is left as it was.
        If BrowseToFile(MessageType, ExampleName, ExampleDir) <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        ' Only the name returned by BrowseToFile is kept, and ExampleDir is not read here.
        FileToOpen = ExampleName

        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()

    End Sub

    Private Sub BTN_OpenHelpEnglish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_OpenHelpEnglish.Click
        Call Get_ExamplesHelp(unitsystemEnum.unitsystemEnglish, 4001)
    End Sub

    Private Sub BTN_OpenHelpMetric_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_OpenHelpMetric.Click
        Call Get_ExamplesHelp(unitsystemEnum.unitsystemSI, 4001)
    End Sub

    Private Sub OPT_O1_NoFluid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OPT_O1_NoFluid.CheckedChanged

    End Sub

    Private Sub OPT_O1_Water_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OPT_O1_Water.CheckedChanged

    End Sub

    Private Sub LLBL_ProductDatasheet_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LLBL_ProductDatasheet.LinkClicked
        Dim status As Boolean


        ' Opens the product datasheet page through LaunchApp.
        status = LaunchApp("http://www.vendor.example/products/arrow", 1, False, Nothing)

    End Sub
End Class
