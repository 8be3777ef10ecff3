''' <summary>
''' The main window: the menu bar and the dock layer that holds the five primary windows as tabs
''' and the Scenario Manager panel.
''' </summary>
Partial Public Class MDI_Form
    Inherits Form

    ''' <summary>
    ''' The menu items declared WithEvents are the ones whose Click is wired by a Handles clause
    ''' further down in this class; each one has such a handler. The items declared without
    ''' WithEvents are plain fields that Initiialize only places in the menus.
    ''' </summary>
    Friend MainMenu As New MenuStrip
    Friend tb_File As New ToolStripMenuItem("&File")
    ''' <summary>
    ''' The shortcut keys given here (Ctrl+O, Ctrl+S and Ctrl+R on Run Model) act through the menu
    ''' strip once Initiialize makes it the form's MainMenuStrip.
    ''' </summary>
    Friend WithEvents tb_File_Open As New ToolStripMenuItem("&Open...", Nothing, Nothing, Keys.Control Or Keys.O)
    Friend WithEvents tb_File_Save As New ToolStripMenuItem("&Save", Nothing, Nothing, Keys.Control Or Keys.S)
    Friend WithEvents tb_File_SaveAs As New ToolStripMenuItem("Save &As...")
    Friend WithEvents tb_File_ImportGIS As New ToolStripMenuItem("Import &GIS Shapefiles...")
    Friend tb_File_SmartPlant As New ToolStripMenuItem("Import Smart&Plant...")
    Friend WithEvents tb_File_Exit As New ToolStripMenuItem("E&xit")
    Friend tb_Edit As New ToolStripMenuItem("&Edit")
    Friend WithEvents tb_Edit_Renumber As New ToolStripMenuItem("&Renumber")
    Friend WithEvents tb_Edit_PipeFittings As New ToolStripMenuItem("Pipe &Fittings && Losses...")
    Friend tb_View As New ToolStripMenuItem("&View")
    Friend WithEvents tb_View_Zoom As New ToolStripMenuItem("&Zoom...")
    ' Enabled after a run (SolveMod.ViewResults); nothing selects graph data, so it is not in the View menu.
    Friend tb_View_SelectGraphData As New ToolStripMenuItem("Select &Graph Data...") With {.Enabled = False}
    Friend tb_Analysis As New ToolStripMenuItem("&Analysis")
    Friend WithEvents tb_Analysis_RunModel As New ToolStripMenuItem("&Run Model", Nothing, Nothing, Keys.Control Or Keys.R)
    Friend WithEvents tb_Analysis_SizingSetup As New ToolStripMenuItem("Automated &Sizing Setup...")
    Friend WithEvents tb_Analysis_SuggestCompressors As New ToolStripMenuItem("Suggest &Compressors/Fans...")
    Friend tb_Analysis_OptimizationControl As New ToolStripMenuItem("&Optimization Control...")
    Friend tb_Analysis_CostSettings As New ToolStripMenuItem("&Cost Settings...")
    Friend tb_Tools As New ToolStripMenuItem("&Tools")
    Friend WithEvents tb_Tools_BayerLiquors As New ToolStripMenuItem("&Bayer Liquors...")
    ''' <summary>
    ''' Initiialize hides this item whenever EXE_Mode is True.
    ''' </summary>
    Friend TB_DEVELOPER_SOLVERERRORTRAPPING As New ToolStripMenuItem("Solver Error Trapping")
    Friend tb_Help As New ToolStripMenuItem("&Help")
    Friend WithEvents tb_Help_Overview As New ToolStripMenuItem("&Overview...")
    Friend WithEvents tb_Help_ChangeDemoOption As New ToolStripMenuItem("Change &Demo Option...")
    Friend tb_Help_HowtoOrder As New ToolStripMenuItem("&How to Order...")
    Friend tb_Help_WebLatest_Release As New ToolStripMenuItem("Internet: &Latest Release...")
    Friend WithEvents tb_Help_About As New ToolStripMenuItem("&About...")

    ''' <summary>
    ''' displayStatus writes its message into StatusText, which Initiialize adds as the only item of
    ''' this strip.
    ''' </summary>
    Friend StatusBar As New StatusStrip
    Friend StatusText As New ToolStripStatusLabel
    ''' <summary>
    ''' DockLayer stays unset until Initiialize creates it, so Initiialize must run before
    ''' ShowMainForms or SetActiveForm, which both reach into it.
    ''' </summary>
    Friend DockLayer As MDIFormDockLayer
    Friend MDIBackColor As Color = SystemColors.AppWorkspace
    Friend MDIBackColorLight As Color = SystemColors.ControlLight
    ''' <summary>
    ''' ActiveContentChanged keeps this value current. The Zoom command reads it to choose between
    ''' the Visual Report and the Workspace.
    ''' </summary>
    Friend PrimaryWindowActive As PrimaryWindowEnum = PrimaryWindowEnum.WORKSPACE_WINDOW
    Friend AnalysisType As analysisTypeEnum = analysisTypeEnum.analysisTypeSteady
    Friend gscAccess As gscAccessEnum
    Friend APS_ANS_SizingMode As APS_ANS_SizingModeEnum = APS_ANS_SizingModeEnum.APS_ANS_SizingModeNone
    Friend costcalcMode As costcalcmodeEnum = costcalcmodeEnum.costcalcDoNotCalc
    ''' <summary>Whether the model is complete enough to be run.</summary>
    Friend ModelReady As Boolean
    ''' <summary>Whether the extended view is on.</summary>
    Friend ViewExtended As Boolean

    ''' <summary>
    ''' The scenario control belongs to FORMMDIControls, and ShowMainForms is what creates that
    ''' form, so this property gives the hosted control only after that call.
    ''' </summary>
    Friend ReadOnly Property ScenarioMgrControl1() As ScenarioMgrControl
        Get
            Return FORMMDIControls.ScenarioMgrControl1
        End Get
    End Property

    ''' <summary>
    ''' Builds the menu bar and the dock layer.
    ''' </summary>
    Friend Sub Initiialize()
        ' The menus are filled here rather than at declaration, and separators are created inline.
        ' The Edit menu lists Pipe Fittings before Renumber, which differs from the order of the
        ' fields above.
        Size = New Size(1100, 760)
        StartPosition = FormStartPosition.CenterScreen
        tb_File.DropDownItems.AddRange(New ToolStripItem() {tb_File_Open, tb_File_Save, tb_File_SaveAs, New ToolStripSeparator, tb_File_ImportGIS, tb_File_SmartPlant, New ToolStripSeparator, tb_File_Exit})
        tb_Edit.DropDownItems.AddRange(New ToolStripItem() {tb_Edit_PipeFittings, tb_Edit_Renumber})
        tb_View.DropDownItems.Add(tb_View_Zoom)
        tb_Analysis.DropDownItems.AddRange(New ToolStripItem() {tb_Analysis_RunModel, New ToolStripSeparator, tb_Analysis_SuggestCompressors, tb_Analysis_SizingSetup, tb_Analysis_OptimizationControl, tb_Analysis_CostSettings})
        tb_Tools.DropDownItems.AddRange(New ToolStripItem() {tb_Tools_BayerLiquors, TB_DEVELOPER_SOLVERERRORTRAPPING})
        TB_DEVELOPER_SOLVERERRORTRAPPING.Visible = Not EXE_Mode
        tb_Help.DropDownItems.AddRange(New ToolStripItem() {tb_Help_Overview, tb_Help_ChangeDemoOption, tb_Help_HowtoOrder, tb_Help_WebLatest_Release, New ToolStripSeparator, tb_Help_About})
        MainMenu.Items.AddRange(New ToolStripItem() {tb_File, tb_Edit, tb_View, tb_Analysis, tb_Tools, tb_Help})
        ' WinForms docks controls from the back of the z-order to the front. MainMenu and
        ' StatusBar are added after DockLayer, so they sit behind it and take the top and bottom
        ' edges first. The Fill-docked DockLayer then gets only the space that is left between
        ' them.
        DockLayer = New MDIFormDockLayer With {.Dock = DockStyle.Fill}
        Controls.Add(DockLayer)
        StatusBar.Items.Add(StatusText)
        Controls.Add(StatusBar)
        Controls.Add(MainMenu)
        ' Setting MainMenuStrip makes this strip the form's main menu, so its shortcut keys and
        ' merging work for the whole window.
        MainMenuStrip = MainMenu
    End Sub

    ''' <summary>
    ''' Creates the five primary windows and the Scenario Manager's form and hosts each in its
    ''' panel of the dock layer.
    ''' </summary>
    Friend Sub ShowMainForms()
        ' The Graph form is created and handed to the tabber as its first tab, "Graph 1", before
        ' the tabber itself is hosted.
        FORMWorkspace = New WorkspaceForm
        FORMInput = New InputForm
        FORMOutput = New OutputForm
        FormGraphTabber = New GraphTabberForm
        FORMGraph = New GraphForm
        FormGraphTabber.AddGraph(FORMGraph, "Graph 1")
        FORMVisual = New VisualForm
        FORMMDIControls = New MDIControlsForm
        ' The five primary windows go into panels 1 to 5 in the order of the tabs. The Scenario
        ' Manager form goes into panel 6, which keeps it out of the primary windows that
        ' SetActiveForm and ActiveContentChanged look for.
        With DockLayer
            HostForm(FORMWorkspace, .DockPanel1_Container)
            HostForm(FORMInput, .DockPanel2_Container)
            HostForm(FORMOutput, .DockPanel3_Container)
            HostForm(FormGraphTabber, .DockPanel4_Container)
            HostForm(FORMVisual, .DockPanel5_Container)
            HostForm(FORMMDIControls, .DockPanel6_Container)
        End With
    End Sub

    ''' <summary>
    ''' A form must have TopLevel set to False before it can be added to another control's Controls;
    ''' a top-level form raises an ArgumentException there. The form also stays hidden until Show is
    ''' called, even inside its container.
    ''' </summary>
    Private Sub HostForm(ByVal frm As Form, ByVal Container As Control)
        frm.TopLevel = False
        frm.FormBorderStyle = FormBorderStyle.None
        frm.Dock = DockStyle.Fill
        Container.Controls.Add(frm)
        frm.Show()
    End Sub

    ''' <summary>
    ''' Brings the tab that hosts frm to the front.
    ''' </summary>
    Friend Sub SetActiveForm(ByVal frm As Form)
        ' Each enum value is mapped to its form by PrimaryForm, and only a match activates the
        ' tab's document and records the window. For example, SetForRenumber passes FORMWorkspace,
        ' which matches WORKSPACE_WINDOW. A form that is not a primary window, such as
        ' FORMMDIControls, matches nothing, so nothing changes.
        For Each window As PrimaryWindowEnum In [Enum].GetValues(GetType(PrimaryWindowEnum))
            If PrimaryForm(window) Is frm Then
                DockLayer.TabbedView1.Controller.Activate(DockLayer.GetDocument(window))
                ActiveContentChanged(frm)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every value other than the four named cases, including VISUAL_REPORT_WINDOW, falls to Case
    ''' Else and so maps to FORMVisual.
    ''' </summary>
    Private Function PrimaryForm(ByVal window As PrimaryWindowEnum) As Form
        Select Case window
            Case PrimaryWindowEnum.WORKSPACE_WINDOW
                Return FORMWorkspace
            Case PrimaryWindowEnum.MODEL_DATA_WINDOW
                Return FORMInput
            Case PrimaryWindowEnum.OUTPUT_WINDOW
                Return FORMOutput
            Case PrimaryWindowEnum.GRAPH_RESULTS_WINDOW
                Return FormGraphTabber
            Case Else
                Return FORMVisual
        End Select
    End Function

    ''' <summary>
    ''' Records which primary window is now active.
    ''' </summary>
    Friend Sub ActiveContentChanged(ByVal ChildForm As Form)
        ' When ChildForm is not one of the primary forms, PrimaryWindowActive keeps its old value.
        ' When more than one value matches, the last one in enum order is the one kept.
        For Each window As PrimaryWindowEnum In [Enum].GetValues(GetType(PrimaryWindowEnum))
            If PrimaryForm(window) Is ChildForm Then PrimaryWindowActive = window
        Next
    End Sub

    ''' <summary>
    ''' Shows Message in the status bar.
    ''' </summary>
    Friend Sub displayStatus(ByVal Message As String)
        ' Refresh makes the strip repaint at once, so the message appears even while the UI thread
        ' stays busy with work that follows.
        StatusText.Text = Message
        StatusBar.Refresh()
    End Sub

    Friend Sub MNU_ViewExtended(ByVal Extended As Boolean)
        ViewExtended = Extended
    End Sub

    Friend Sub MNU_HelpQuickStartGuide(ByVal UnitSystem As unitsystemEnum)
        ' The SI guide is chosen only for unitsystemSI; every other unit system opens
        ' QuickStart.pdf.
        LaunchApp(BuildFilePath(If(UnitSystem = unitsystemEnum.unitsystemSI, "QuickStartSI.pdf", "QuickStart.pdf"), 1, 0), 1, False, Nothing)
    End Sub

    Friend Sub MNU_HelpOverview()
        LaunchApp(HelpFilePath, 1, False, Nothing)
    End Sub

    Private Sub tb_Analysis_RunModel_Click(sender As Object, e As EventArgs) Handles tb_Analysis_RunModel.Click
        SolveMod.StartSolver()
    End Sub

    ''' <summary>
    ''' This click only starts renumbering. Renumbering ends through SetForRenumber(False) or by
    ''' closing the tool window.
    ''' </summary>
    Private Sub tb_Edit_Renumber_Click(sender As Object, e As EventArgs) Handles tb_Edit_Renumber.Click
        SetForRenumber(True)
    End Sub

    ''' <summary>
    ''' Fittings and losses of the pipe selected in the workspace.
    ''' </summary>
    Private Sub tb_Edit_PipeFittings_Click(sender As Object, e As EventArgs) Handles tb_Edit_PipeFittings.Click
        Dim pipe As Integer = 0
        ' FirstOrDefault takes the first positive entry and gives 0 when there is none. For
        ' example, {0, 5, 3} gives 5, while an empty array or {0} gives 0, which leads to the
        ' message below.
        If SelectPipeArray IsNot Nothing Then pipe = SelectPipeArray.FirstOrDefault(Function(i) i > 0)
        If pipe = 0 Then
            MsgBox("Select a pipe in the Workspace first.", MsgBoxStyle.Information, AFTAppName)
        Else
            EditPipeFittingsAndLosses(pipe)
        End If
    End Sub

    Private Sub tb_View_Zoom_Click(sender As Object, e As EventArgs) Handles tb_View_Zoom.Click
        ' Flag 5 opens the dialog for the Visual Report, and flag 1 opens it for the Workspace.
        ' When any other window is active, the Workspace is used.
        ShowZoomDialog(If(PrimaryWindowActive = PrimaryWindowEnum.VISUAL_REPORT_WINDOW, 5, 1))
    End Sub

    Private Sub tb_Tools_BayerLiquors_Click(sender As Object, e As EventArgs) Handles tb_Tools_BayerLiquors.Click
        BayerLiquorCommands.ShowBayerLiquorCommand()
    End Sub

    Private Sub tb_Analysis_SizingSetup_Click(sender As Object, e As EventArgs) Handles tb_Analysis_SizingSetup.Click
        SizingSetup.ShowSizingSetup()
    End Sub

    Private Sub tb_Analysis_SuggestCompressors_Click(sender As Object, e As EventArgs) Handles tb_Analysis_SuggestCompressors.Click
        CompressorSuggest.ShowSuggestCompressors()
    End Sub

    Private Sub tb_Help_Overview_Click(sender As Object, e As EventArgs) Handles tb_Help_Overview.Click
        MNU_HelpOverview()
    End Sub

    Private Sub tb_Help_ChangeDemoOption_Click(sender As Object, e As EventArgs) Handles tb_Help_ChangeDemoOption.Click
        VERSION.SetupDemo()
    End Sub

    Private Sub tb_Help_About_Click(sender As Object, e As EventArgs) Handles tb_Help_About.Click
        MsgBox(VERSION.GetAppVersionString(6) & " (Demo)" & vbCrLf & VERSION.GetCopyrightInfo(True), MsgBoxStyle.Information, AFTAppName)
    End Sub

    ''' <summary>
    ''' Closing the main window ends the program: the primary windows hosted in it are forms too, and
    ''' would otherwise keep the application running.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' The base call comes first, so FormClosed subscribers run before the application context
        ' ends the message loop. The context can be Nothing, so it is checked before use.
        MyBase.OnFormClosed(e)
        If My.Application.ApplicationContext IsNot Nothing Then My.Application.ApplicationContext.ExitThread()
    End Sub

    Private Sub tb_File_Open_Click(sender As Object, e As EventArgs) Handles tb_File_Open.Click
        MNU_FileOpen()
    End Sub

    Private Sub tb_File_Save_Click(sender As Object, e As EventArgs) Handles tb_File_Save.Click
        MNU_FileSave()
    End Sub

    Private Sub tb_File_SaveAs_Click(sender As Object, e As EventArgs) Handles tb_File_SaveAs.Click
        MNU_FileSaveAs()
    End Sub

    Private Sub tb_File_ImportGIS_Click(sender As Object, e As EventArgs) Handles tb_File_ImportGIS.Click
        FORMWorkspace.ShowGISImport()
    End Sub

    Private Sub tb_File_Exit_Click(sender As Object, e As EventArgs) Handles tb_File_Exit.Click
        ' Close runs OnFormClosed above, so Exit ends the program the same way as closing the
        ' window.
        Close()
    End Sub

End Class
