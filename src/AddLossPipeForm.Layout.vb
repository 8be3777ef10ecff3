Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid.Classic

Partial Friend Class AddLossPipeForm

    ''' <summary>
    ''' Lays out the window: the pipe's data on top; the tabs Summary, the seven loss item categories
    ''' (page index = category number = page Tag) and Area Changes (Tag 0); abbreviations, favourite
    ''' and dialog buttons below. LoadFlag is up while it runs, so that setting the first check
    ''' states does not run the filters.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        LoadFlag = True
        components = New System.ComponentModel.Container
        ToolTip1 = New ToolTip(components)
        IML_AreaChange = New ImageList(components)
        FRM_TabFolder = New Microsoft.VisualBasic.Compatibility.VB6.PanelArray(components)
        BTN_AddLoss = New Button
        BTN_Cancel = New Button
        BTN_Clear = New Button
        BTN_DeleteLoss = New Button
        BTN_DeleteSummary = New Button
        BTN_Editor = New Button
        BTN_Help = New Button
        BTN_OK = New Button
        BTN_SetAsDefault = New Button
        BTN_UserDefault = New Button
        CHK_Bend_Crane = New CheckBox
        CHK_Bend_Darby3K = New CheckBox
        CHK_Bend_User = New CheckBox
        CHK_CheckValve_Crane = New CheckBox
        CHK_CheckValve_Darby3K = New CheckBox
        CHK_CheckValve_Idelchik = New CheckBox
        CHK_CheckValve_Miller = New CheckBox
        CHK_CheckValve_User = New CheckBox
        CHK_Entrance_Crane = New CheckBox
        CHK_Entrance_User = New CheckBox
        CHK_Flange_Other = New CheckBox
        CHK_Flange_User = New CheckBox
        CHK_Orifice_Crane = New CheckBox
        CHK_Orifice_Idelchik = New CheckBox
        CHK_Orifice_Miller = New CheckBox
        CHK_Orifice_User = New CheckBox
        CHK_Other_Idelchik = New CheckBox
        CHK_Other_Miller = New CheckBox
        CHK_Other_User = New CheckBox
        CHK_ShowFavorites_Bend = New CheckBox
        CHK_ShowFavorites_CheckValve = New CheckBox
        CHK_ShowFavorites_Entrance = New CheckBox
        CHK_ShowFavorites_Flange = New CheckBox
        CHK_ShowFavorites_Orifice = New CheckBox
        CHK_ShowFavorites_Other = New CheckBox
        CHK_ShowFavorites_Valve = New CheckBox
        CHK_Valve_Crane = New CheckBox
        CHK_Valve_Darby3K = New CheckBox
        CHK_Valve_Idelchik = New CheckBox
        CHK_Valve_Miller = New CheckBox
        CHK_Valve_User = New CheckBox
        CMB_AreaChangeAngle = New AFTComboBox
        CMB_AreaChangeAreaRatio = New AFTComboBox
        CMB_OtherTypes = New AFTComboBox
        CMB_ValveTypes = New AFTComboBox
        FRA_AreaChangeShape = New GroupBox
        FRA_AreaChangeTypes = New GroupBox
        FRA_Available = New GroupBox
        FRA_PipeInfo = New GroupBox
        FRM_Source_Bends = New GroupBox
        FRM_Source_CheckValves = New GroupBox
        FRM_Source_EntranceExits = New GroupBox
        FRM_Source_Flanges = New GroupBox
        FRM_Source_Orifices = New GroupBox
        FRM_Source_Others = New GroupBox
        FRM_Source_Valves = New GroupBox
        GRD_AddLoss_Bends = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        GRD_AddLoss_CheckValves = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        GRD_AddLoss_EntranceExits = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        GRD_AddLoss_Flanges = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        GRD_AddLoss_Orifices = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        GRD_AddLoss_Others = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        GRD_AddLoss_Valves = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        IMG_Butterfly = New PictureBox
        IMG_Component_AreaChanges = New PictureBox
        IMG_Component_Bends = New PictureBox
        IMG_Component_CheckValves = New PictureBox
        IMG_Component_EntranceExits = New PictureBox
        IMG_Component_Flanges = New PictureBox
        IMG_Component_Orifices = New PictureBox
        IMG_Component_Others = New PictureBox
        IMG_Component_Valves = New PictureBox
        LBL_Abbreviations_AR_Deg = New Label
        LBL_Abbreviations_AreaRatio_Deg = New Label
        LBL_Abbreviations_C_I_M = New Label
        LBL_Abbreviations_CraneMillerIdelchik = New Label
        LBL_Abbreviations_D_Po = New Label
        LBL_Abbreviations_Diam_PctOpen = New Label
        LBL_Abbreviations_Title = New Label
        LBL_AreaChangeAngleHeader = New Label
        LBL_AreaChangeSource = New Label
        LBL_AreaRatioHeader = New Label
        LBL_AvailableK = New Label
        LBL_BaseArea = New Label
        LBL_BaseAreaCaption = New Label
        LBL_ComponentTitle_AreaChanges = New Label
        LBL_ComponentTitle_Summary = New Label
        LBL_Diameter_Feet = New Label
        LBL_EditQuant = New Label
        LBL_ItemInfo_Bends = New Label
        LBL_ItemInfo_CheckValves = New Label
        LBL_ItemInfo_EntranceExits = New Label
        LBL_ItemInfo_Flanges = New Label
        LBL_ItemInfo_Orifices = New Label
        LBL_ItemInfo_Others = New Label
        LBL_ItemInfo_Valves = New Label
        LBL_ItemLossHeader_Bends = New Label
        LBL_ItemLossHeader_CheckValves = New Label
        LBL_ItemLossHeader_EntranceExits = New Label
        LBL_ItemLossHeader_Flanges = New Label
        LBL_ItemLossHeader_Orifices = New Label
        LBL_ItemLossHeader_Others = New Label
        LBL_ItemLossHeader_Valves = New Label
        LBL_ItemLoss_Bends = New Label
        LBL_ItemLoss_CheckValves = New Label
        LBL_ItemLoss_EntranceExits = New Label
        LBL_ItemLoss_Flanges = New Label
        LBL_ItemLoss_Orifices = New Label
        LBL_ItemLoss_Others = New Label
        LBL_ItemLoss_Valves = New Label
        LBL_K1_Bends = New Label
        LBL_K1_CheckValves = New Label
        LBL_K1_Valves = New Label
        LBL_KTitle_AreaChanges = New Label
        LBL_KTitle_Summary = New Label
        LBL_Kd_Bends = New Label
        LBL_Kd_CheckValves = New Label
        LBL_Kd_Valves = New Label
        LBL_Ki_Bends = New Label
        LBL_Ki_CheckValves = New Label
        LBL_Ki_Valves = New Label
        LBL_LossHeader = New Label
        LBL_LossK1_Bends = New Label
        LBL_LossK1_CheckValves = New Label
        LBL_LossK1_Valves = New Label
        LBL_LossK_AreaChanges = New Label
        LBL_LossK_Bends = New Label
        LBL_LossK_CheckValves = New Label
        LBL_LossK_EntranceExits = New Label
        LBL_LossK_Flanges = New Label
        LBL_LossK_Orifices = New Label
        LBL_LossK_Others = New Label
        LBL_LossK_Valves = New Label
        LBL_LossKd_Bends = New Label
        LBL_LossKd_CheckValves = New Label
        LBL_LossKd_Valves = New Label
        LBL_LossKi_Bends = New Label
        LBL_LossKi_CheckValves = New Label
        LBL_LossKi_Valves = New Label
        LBL_OtherTypeTitle = New Label
        LBL_PipeDiameter = New Label
        LBL_PipeDiameterHeader = New Label
        LBL_PipeName = New Label
        LBL_PipeNameHeader = New Label
        LBL_PipeNumber = New Label
        LBL_PipeNumberHeader = New Label
        LBL_PipeSpec = New Label
        LBL_PipeSpecHeader = New Label
        LBL_PlusDynamicLosses = New Label
        LBL_QuantityTitle_AreaChanges = New Label
        LBL_QuantityTitle_Summary = New Label
        LBL_TitleTotalK_AreaChanges = New Label
        LBL_TitleTotalK_Bends = New Label
        LBL_TitleTotalK_CheckValves = New Label
        LBL_TitleTotalK_EntranceExits = New Label
        LBL_TitleTotalK_Flanges = New Label
        LBL_TitleTotalK_Orifices = New Label
        LBL_TitleTotalK_Others = New Label
        LBL_TitleTotalK_Valves = New Label
        LBL_TotalHeader = New Label
        LBL_TotalK_AreaChanges = New Label
        LBL_TotalK_Bends = New Label
        LBL_TotalK_CheckValves = New Label
        LBL_TotalK_EntranceExits = New Label
        LBL_TotalK_Flanges = New Label
        LBL_TotalK_Orifices = New Label
        LBL_TotalK_Others = New Label
        LBL_TotalK_Valves = New Label
        LBL_TotalLossFactor = New Label
        LBL_ValveTypeTitle = New Label
        LST_PipeLosses = New AFTListBox
        LST_Summary = New AFTListBox
        OPT_AreaChangeType_Cont_to_PipeArea = New RadioButton
        OPT_AreaChangeType_Cont_to_SmallArea = New RadioButton
        OPT_AreaChangeType_Exp_to_LargerArea = New RadioButton
        OPT_AreaChangeType_Exp_to_PipeArea = New RadioButton
        OPT_GridCollapseAll_Bends = New RadioButton
        OPT_GridCollapseAll_CheckValves = New RadioButton
        OPT_GridCollapseAll_EntranceExits = New RadioButton
        OPT_GridCollapseAll_Flanges = New RadioButton
        OPT_GridCollapseAll_Orifices = New RadioButton
        OPT_GridCollapseAll_Others = New RadioButton
        OPT_GridCollapseAll_Valves = New RadioButton
        OPT_GridCollapseToUsed_Bends = New RadioButton
        OPT_GridCollapseToUsed_CheckValves = New RadioButton
        OPT_GridCollapseToUsed_EntranceExits = New RadioButton
        OPT_GridCollapseToUsed_Flanges = New RadioButton
        OPT_GridCollapseToUsed_Orifices = New RadioButton
        OPT_GridCollapseToUsed_Others = New RadioButton
        OPT_GridCollapseToUsed_Valves = New RadioButton
        OPT_GridShowAll_Bends = New RadioButton
        OPT_GridShowAll_CheckValves = New RadioButton
        OPT_GridShowAll_EntranceExits = New RadioButton
        OPT_GridShowAll_Flanges = New RadioButton
        OPT_GridShowAll_Orifices = New RadioButton
        OPT_GridShowAll_Others = New RadioButton
        OPT_GridShowAll_Valves = New RadioButton
        OPT_Shape_Abrupt = New RadioButton
        OPT_Shape_Conical = New RadioButton
        SHP_Outline = New Panel
        TAB_AreaChanges = New C1.Win.C1Command.C1DockingTabPage
        TAB_Bends = New C1.Win.C1Command.C1DockingTabPage
        TAB_CheckValves = New C1.Win.C1Command.C1DockingTabPage
        TAB_EntranceExits = New C1.Win.C1Command.C1DockingTabPage
        TAB_Flanges = New C1.Win.C1Command.C1DockingTabPage
        TAB_Losses = New C1.Win.C1Command.C1DockingTab
        TAB_Orifices = New C1.Win.C1Command.C1DockingTabPage
        TAB_Others = New C1.Win.C1Command.C1DockingTabPage
        TAB_Summary = New C1.Win.C1Command.C1DockingTabPage
        TAB_Valves = New C1.Win.C1Command.C1DockingTabPage
        TXT_AdditionalLoss = New TextBox
        TXT_EditQuant = New TextBox
        _FRM_TabFolder_0 = New Panel
        _FRM_TabFolder_1 = New Panel
        _FRM_TabFolder_2 = New Panel
        _FRM_TabFolder_3 = New Panel
        _FRM_TabFolder_4 = New Panel
        _FRM_TabFolder_5 = New Panel
        _FRM_TabFolder_6 = New Panel
        _FRM_TabFolder_7 = New Panel
        _FRM_TabFolder_8 = New Panel
        SuspendLayout()

        ' Pipe data
        Place(FRA_PipeInfo, Me, "Pipe", 8, 4, 784, 58)
        Place(LBL_PipeNumberHeader, FRA_PipeInfo, "Pipe:", 8, 18, 40, 16)
        Place(LBL_PipeNumber, FRA_PipeInfo, "", 50, 18, 60, 16)
        Place(LBL_PipeNameHeader, FRA_PipeInfo, "Name:", 120, 18, 45, 16)
        Place(LBL_PipeName, FRA_PipeInfo, "", 167, 18, 250, 16)
        Place(LBL_PipeSpecHeader, FRA_PipeInfo, "Size:", 425, 18, 40, 16)
        Place(LBL_PipeSpec, FRA_PipeInfo, "", 467, 18, 310, 16)
        Place(LBL_PipeDiameterHeader, FRA_PipeInfo, "Inside Diameter:", 8, 37, 100, 16)
        Place(LBL_PipeDiameter, FRA_PipeInfo, "", 110, 37, 100, 16)
        Place(LBL_Diameter_Feet, FRA_PipeInfo, "", 215, 37, 110, 16)
        Place(LBL_BaseAreaCaption, FRA_PipeInfo, "Flow Area:", 425, 37, 70, 16)
        Place(LBL_BaseArea, FRA_PipeInfo, "", 497, 37, 120, 16)

        Place(TAB_Losses, Me, "", 8, 68, 784, 440)
        Dim Pages() As C1DockingTabPage = {TAB_Summary, TAB_Bends, TAB_Valves, TAB_CheckValves, TAB_Orifices, TAB_EntranceExits, TAB_Others, TAB_Flanges, TAB_AreaChanges}
        Dim Folders() As Panel = {_FRM_TabFolder_0, _FRM_TabFolder_1, _FRM_TabFolder_2, _FRM_TabFolder_3, _FRM_TabFolder_4, _FRM_TabFolder_6, _FRM_TabFolder_7, _FRM_TabFolder_8, _FRM_TabFolder_5}
        Dim Captions() As String = {"Summary", "Bends", "Valves", "Check Valves", "Orifices", "Entrances/Exits", "Other", "Flanges", "Area Changes"}
        For i As Integer = 0 To Pages.Length - 1
            Pages(i).Text = Captions(i)
            Pages(i).Tag = If(i = 0, -1, If(i = 8, 0, i))
            TAB_Losses.TabPages.Add(Pages(i))
            Folders(i).Dock = DockStyle.Fill
            Pages(i).Controls.Add(Folders(i))
        Next
        FRM_TabFolder.SetIndex(_FRM_TabFolder_0, 0)
        FRM_TabFolder.SetIndex(_FRM_TabFolder_1, 1)
        FRM_TabFolder.SetIndex(_FRM_TabFolder_2, 2)
        FRM_TabFolder.SetIndex(_FRM_TabFolder_3, 3)
        FRM_TabFolder.SetIndex(_FRM_TabFolder_4, 4)
        FRM_TabFolder.SetIndex(_FRM_TabFolder_5, 5)
        FRM_TabFolder.SetIndex(_FRM_TabFolder_6, 6)
        FRM_TabFolder.SetIndex(_FRM_TabFolder_7, 7)
        FRM_TabFolder.SetIndex(_FRM_TabFolder_8, 8)

        ' Summary
        Place(LBL_ComponentTitle_Summary, _FRM_TabFolder_0, "Component", 8, 6, 200, 16)
        Place(LBL_KTitle_Summary, _FRM_TabFolder_0, "K", 490, 6, 60, 16)
        Place(LBL_QuantityTitle_Summary, _FRM_TabFolder_0, "Quantity", 558, 6, 70, 16)
        Place(LST_Summary, _FRM_TabFolder_0, "", 8, 24, 640, 330)
        Place(BTN_DeleteSummary, _FRM_TabFolder_0, "Delete", 660, 24, 108, 26)
        Place(BTN_Clear, _FRM_TabFolder_0, "Clear All", 660, 56, 108, 26)
        Place(LBL_LossHeader, _FRM_TabFolder_0, "Additional K:", 8, 366, 90, 16)
        Place(TXT_AdditionalLoss, _FRM_TabFolder_0, "", 100, 363, 80, 20)
        Place(LBL_TotalHeader, _FRM_TabFolder_0, "Total K:", 420, 366, 60, 16)
        Place(LBL_TotalLossFactor, _FRM_TabFolder_0, "0.0", 480, 366, 80, 16)
        Place(LBL_PlusDynamicLosses, _FRM_TabFolder_0, "+ flow-dependent losses", 560, 366, 200, 16)
        LBL_PlusDynamicLosses.Visible = False
        BTN_DeleteSummary.Enabled = False
        ToolTip1.SetToolTip(LST_Summary, "Double-click an entry to show its tab")

        ' The loss item categories
        LayOutLossPage(_FRM_TabFolder_1, CAddLoss.addlossCatEnum.addlossCatElbow, FRM_Source_Bends,
                       {CHK_Bend_User, CHK_Bend_Crane}, {"User", "Crane"}, CHK_Bend_Darby3K, CHK_ShowFavorites_Bend, Nothing, Nothing,
                       OPT_GridShowAll_Bends, OPT_GridCollapseToUsed_Bends, OPT_GridCollapseAll_Bends, GRD_AddLoss_Bends,
                       LBL_ItemLossHeader_Bends, LBL_ItemLoss_Bends, LBL_LossK_Bends, IMG_Component_Bends, LBL_ItemInfo_Bends,
                       LBL_TitleTotalK_Bends, LBL_TotalK_Bends, {LBL_K1_Bends, LBL_LossK1_Bends, LBL_Ki_Bends, LBL_LossKi_Bends, LBL_Kd_Bends, LBL_LossKd_Bends})
        LayOutLossPage(_FRM_TabFolder_2, CAddLoss.addlossCatEnum.addlossCatValve, FRM_Source_Valves,
                       {CHK_Valve_User, CHK_Valve_Crane, CHK_Valve_Idelchik, CHK_Valve_Miller}, {"User", "Crane", "Idelchik", "Miller"}, CHK_Valve_Darby3K,
                       CHK_ShowFavorites_Valve, LBL_ValveTypeTitle, CMB_ValveTypes,
                       OPT_GridShowAll_Valves, OPT_GridCollapseToUsed_Valves, OPT_GridCollapseAll_Valves, GRD_AddLoss_Valves,
                       LBL_ItemLossHeader_Valves, LBL_ItemLoss_Valves, LBL_LossK_Valves, IMG_Component_Valves, LBL_ItemInfo_Valves,
                       LBL_TitleTotalK_Valves, LBL_TotalK_Valves, {LBL_K1_Valves, LBL_LossK1_Valves, LBL_Ki_Valves, LBL_LossKi_Valves, LBL_Kd_Valves, LBL_LossKd_Valves})
        Place(IMG_Butterfly, _FRM_TabFolder_2, "", 654, 112, 116, 100)
        IMG_Butterfly.Visible = False
        LayOutLossPage(_FRM_TabFolder_3, CAddLoss.addlossCatEnum.addlossCatChkValve, FRM_Source_CheckValves,
                       {CHK_CheckValve_User, CHK_CheckValve_Crane, CHK_CheckValve_Idelchik, CHK_CheckValve_Miller}, {"User", "Crane", "Idelchik", "Miller"}, CHK_CheckValve_Darby3K,
                       CHK_ShowFavorites_CheckValve, Nothing, Nothing,
                       OPT_GridShowAll_CheckValves, OPT_GridCollapseToUsed_CheckValves, OPT_GridCollapseAll_CheckValves, GRD_AddLoss_CheckValves,
                       LBL_ItemLossHeader_CheckValves, LBL_ItemLoss_CheckValves, LBL_LossK_CheckValves, IMG_Component_CheckValves, LBL_ItemInfo_CheckValves,
                       LBL_TitleTotalK_CheckValves, LBL_TotalK_CheckValves, {LBL_K1_CheckValves, LBL_LossK1_CheckValves, LBL_Ki_CheckValves, LBL_LossKi_CheckValves, LBL_Kd_CheckValves, LBL_LossKd_CheckValves})
        LayOutLossPage(_FRM_TabFolder_4, CAddLoss.addlossCatEnum.addlossCatOrifice, FRM_Source_Orifices,
                       {CHK_Orifice_User, CHK_Orifice_Crane, CHK_Orifice_Idelchik, CHK_Orifice_Miller}, {"User", "Crane", "Idelchik", "Miller"}, Nothing,
                       CHK_ShowFavorites_Orifice, Nothing, Nothing,
                       OPT_GridShowAll_Orifices, OPT_GridCollapseToUsed_Orifices, OPT_GridCollapseAll_Orifices, GRD_AddLoss_Orifices,
                       LBL_ItemLossHeader_Orifices, LBL_ItemLoss_Orifices, LBL_LossK_Orifices, IMG_Component_Orifices, LBL_ItemInfo_Orifices,
                       LBL_TitleTotalK_Orifices, LBL_TotalK_Orifices, {})
        LayOutLossPage(_FRM_TabFolder_6, CAddLoss.addlossCatEnum.addlossCatEntExit, FRM_Source_EntranceExits,
                       {CHK_Entrance_User, CHK_Entrance_Crane}, {"User", "Crane"}, Nothing,
                       CHK_ShowFavorites_Entrance, Nothing, Nothing,
                       OPT_GridShowAll_EntranceExits, OPT_GridCollapseToUsed_EntranceExits, OPT_GridCollapseAll_EntranceExits, GRD_AddLoss_EntranceExits,
                       LBL_ItemLossHeader_EntranceExits, LBL_ItemLoss_EntranceExits, LBL_LossK_EntranceExits, IMG_Component_EntranceExits, LBL_ItemInfo_EntranceExits,
                       LBL_TitleTotalK_EntranceExits, LBL_TotalK_EntranceExits, {})
        LayOutLossPage(_FRM_TabFolder_7, CAddLoss.addlossCatEnum.addlossCatOther, FRM_Source_Others,
                       {CHK_Other_User, CHK_Other_Idelchik, CHK_Other_Miller}, {"User", "Idelchik", "Miller"}, Nothing,
                       CHK_ShowFavorites_Other, LBL_OtherTypeTitle, CMB_OtherTypes,
                       OPT_GridShowAll_Others, OPT_GridCollapseToUsed_Others, OPT_GridCollapseAll_Others, GRD_AddLoss_Others,
                       LBL_ItemLossHeader_Others, LBL_ItemLoss_Others, LBL_LossK_Others, IMG_Component_Others, LBL_ItemInfo_Others,
                       LBL_TitleTotalK_Others, LBL_TotalK_Others, {})
        LayOutLossPage(_FRM_TabFolder_8, CAddLoss.addlossCatEnum.addlossCatFlange, FRM_Source_Flanges,
                       {CHK_Flange_User, CHK_Flange_Other}, {"User", "Other"}, Nothing,
                       CHK_ShowFavorites_Flange, Nothing, Nothing,
                       OPT_GridShowAll_Flanges, OPT_GridCollapseToUsed_Flanges, OPT_GridCollapseAll_Flanges, GRD_AddLoss_Flanges,
                       LBL_ItemLossHeader_Flanges, LBL_ItemLoss_Flanges, LBL_LossK_Flanges, IMG_Component_Flanges, LBL_ItemInfo_Flanges,
                       LBL_TitleTotalK_Flanges, LBL_TotalK_Flanges, {})
        LBL_TitleTotalK_Flanges.Visible = False
        LBL_TotalK_Flanges.Visible = False

        ' Area changes: the option buttons' Tags are the change types 1 to 4 (GetOption).
        Place(FRA_AreaChangeTypes, _FRM_TabFolder_5, "Area Change Type", 6, 6, 240, 118)
        Place(OPT_AreaChangeType_Cont_to_SmallArea, FRA_AreaChangeTypes, "Contraction to smaller area", 10, 20, 220, 20)
        Place(OPT_AreaChangeType_Exp_to_PipeArea, FRA_AreaChangeTypes, "Expansion to pipe area", 10, 43, 220, 20)
        Place(OPT_AreaChangeType_Cont_to_PipeArea, FRA_AreaChangeTypes, "Contraction to pipe area", 10, 66, 220, 20)
        Place(OPT_AreaChangeType_Exp_to_LargerArea, FRA_AreaChangeTypes, "Expansion to larger area", 10, 89, 220, 20)
        OPT_AreaChangeType_Cont_to_SmallArea.Tag = "1"
        OPT_AreaChangeType_Exp_to_PipeArea.Tag = "2"
        OPT_AreaChangeType_Cont_to_PipeArea.Tag = "3"
        OPT_AreaChangeType_Exp_to_LargerArea.Tag = "4"
        OPT_AreaChangeType_Cont_to_SmallArea.Checked = True
        Place(FRA_AreaChangeShape, _FRM_TabFolder_5, "Shape", 6, 130, 240, 78)
        Place(OPT_Shape_Abrupt, FRA_AreaChangeShape, "Abrupt", 10, 20, 90, 20)
        Place(OPT_Shape_Conical, FRA_AreaChangeShape, "Conical", 10, 45, 90, 20)
        Place(LBL_AreaChangeAngleHeader, FRA_AreaChangeShape, "Angle (deg.):", 105, 22, 120, 16)
        Place(CMB_AreaChangeAngle, FRA_AreaChangeShape, "", 105, 42, 80, 21)
        OPT_Shape_Abrupt.Checked = True
        LBL_AreaChangeAngleHeader.Enabled = False
        CMB_AreaChangeAngle.Enabled = False
        CMB_AreaChangeAngle.DropDownStyle = ComboBoxStyle.DropDownList
        Place(LBL_AreaRatioHeader, _FRM_TabFolder_5, "Area ratio (AR):", 8, 219, 100, 16)
        Place(CMB_AreaChangeAreaRatio, _FRM_TabFolder_5, "", 110, 216, 80, 21)
        CMB_AreaChangeAreaRatio.DropDownStyle = ComboBoxStyle.DropDownList
        ToolTip1.SetToolTip(CMB_AreaChangeAreaRatio, "Area of the other side over the pipe's area")
        Place(FRA_Available, _FRM_TabFolder_5, "Loss of This Area Change", 6, 246, 240, 92)
        Place(LBL_AvailableK, FRA_Available, "K:", 10, 22, 25, 16)
        Place(LBL_LossK_AreaChanges, FRA_Available, "0.00", 38, 22, 80, 16)
        Place(LBL_AreaChangeSource, FRA_Available, "Source: Idelchik", 120, 22, 115, 16)
        Place(BTN_AddLoss, FRA_Available, "Add to Pipe", 10, 52, 110, 26)
        Place(IMG_Component_AreaChanges, _FRM_TabFolder_5, "", 260, 6, 200, 120)
        IMG_Component_AreaChanges.Image = My.Resources.AddLoss_AreaChange00
        ToolTip1.SetToolTip(IMG_Component_AreaChanges, "Double-click for the literature source")
        Place(LBL_ComponentTitle_AreaChanges, _FRM_TabFolder_5, "Area Changes in the Pipe", 260, 132, 200, 16)
        Place(LBL_KTitle_AreaChanges, _FRM_TabFolder_5, "K", 652, 132, 50, 16)
        Place(LBL_QuantityTitle_AreaChanges, _FRM_TabFolder_5, "Quantity", 719, 132, 50, 16)
        Place(LST_PipeLosses, _FRM_TabFolder_5, "", 260, 150, 508, 190)
        Place(LBL_EditQuant, _FRM_TabFolder_5, "Quantity:", 260, 351, 60, 16)
        Place(TXT_EditQuant, _FRM_TabFolder_5, "", 322, 348, 50, 20)
        Place(BTN_DeleteLoss, _FRM_TabFolder_5, "Delete", 385, 346, 90, 26)
        Place(LBL_TitleTotalK_AreaChanges, _FRM_TabFolder_5, "Total K:", 600, 351, 60, 16)
        Place(LBL_TotalK_AreaChanges, _FRM_TabFolder_5, "0.0", 662, 351, 100, 16)
        LBL_EditQuant.Enabled = False
        TXT_EditQuant.Enabled = False
        BTN_DeleteLoss.Enabled = False

        ' Abbreviations, favourites and the dialog buttons
        Place(SHP_Outline, Me, "", 8, 514, 420, 78)
        SHP_Outline.BorderStyle = BorderStyle.FixedSingle
        Place(LBL_Abbreviations_Title, SHP_Outline, "Abbreviations:", 4, 3, 150, 16)
        Place(LBL_Abbreviations_C_I_M, SHP_Outline, "C, I, M", 8, 21, 70, 16)
        Place(LBL_Abbreviations_CraneMillerIdelchik, SHP_Outline, "Crane, Idelchik, Miller (U user, O other)", 80, 21, 330, 16)
        Place(LBL_Abbreviations_AR_Deg, SHP_Outline, "AR, deg.", 8, 39, 70, 16)
        Place(LBL_Abbreviations_AreaRatio_Deg, SHP_Outline, "Area ratio, degrees", 80, 39, 330, 16)
        Place(LBL_Abbreviations_D_Po, SHP_Outline, "D, Po", 8, 57, 70, 16)
        Place(LBL_Abbreviations_Diam_PctOpen, SHP_Outline, "Diameter, percent open", 80, 57, 330, 16)
        Place(BTN_UserDefault, Me, "Load Favorites", 440, 516, 150, 26)
        Place(BTN_SetAsDefault, Me, "Save as Favorites", 440, 548, 150, 26)
        ToolTip1.SetToolTip(BTN_UserDefault, "Marks the favourites saved last and shows only them")
        ToolTip1.SetToolTip(BTN_SetAsDefault, "Saves the items marked as favourites")
        Place(BTN_OK, Me, "OK", 606, 516, 88, 26)
        Place(BTN_Cancel, Me, "Cancel", 702, 516, 88, 26)
        Place(BTN_Editor, Me, "Editor...", 606, 548, 88, 26)
        Place(BTN_Help, Me, "Help", 702, 548, 88, 26)
        BTN_Editor.Visible = False

        ' Handlers the code declares without Handles
        AddHandler CHK_ShowFavorites_Bend.CheckedChanged, AddressOf CHK_ShowFavorites_Bend_CheckedChanged
        AddHandler CHK_ShowFavorites_Valve.CheckedChanged, AddressOf CHK_ShowFavorites_Valve_CheckedChanged
        AddHandler CHK_ShowFavorites_CheckValve.CheckedChanged, AddressOf CHK_ShowFavorites_CheckValve_CheckedChanged
        AddHandler CHK_ShowFavorites_Orifice.CheckedChanged, AddressOf CHK_ShowFavorites_Orifice_CheckedChanged
        AddHandler CHK_ShowFavorites_Entrance.CheckedChanged, AddressOf CHK_ShowFavorites_Entrance_CheckedChanged
        AddHandler CHK_ShowFavorites_Other.CheckedChanged, AddressOf CHK_ShowFavorites_Other_CheckedChanged
        AddHandler CHK_ShowFavorites_Flange.CheckedChanged, AddressOf CHK_ShowFavorites_Flange_CheckedChanged
        AddHandler CHK_Bend_Darby3K.CheckStateChanged, AddressOf CHK_Bend_Darby3K_CheckStateChanged
        AddHandler CHK_Valve_Darby3K.CheckStateChanged, AddressOf CHK_Valve_Darby3K_CheckStateChanged
        AddHandler CHK_CheckValve_Darby3K.CheckStateChanged, AddressOf CHK_CheckValve_Darby3K_CheckStateChanged
        AddHandler BTN_SetAsDefault.Click, AddressOf BTN_SetAsDefault_Click
        AddHandler BTN_UserDefault.Click, AddressOf BTN_UserDefault_Click
        AddHandler IMG_Component_AreaChanges.DoubleClick, AddressOf IMG_Component_AreaChanges_DoubleClick
        For Each List As AFTListBox In {LST_Summary, LST_PipeLosses}
            List.DrawMode = DrawMode.OwnerDrawFixed
            List.ItemHeight = 16
            AddHandler List.DrawItem, AddressOf DrawTabbedListItem
        Next

        AcceptButton = BTN_OK
        CancelButton = BTN_Cancel
        ClientSize = New Size(800, 600)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        KeyPreview = True
        StartPosition = FormStartPosition.Manual
        Text = "Pipe Fittings & Losses"
        ResumeLayout(False)
        LoadFlag = False
    End Sub

    ''' <summary>
    ''' Draws an entry of the summary or area change list: its parts between tabs start at the
    ''' list's tab stops (dialog units, 1.5 pixels each), as Windows draws them.
    ''' </summary>
    Private Sub DrawTabbedListItem(ByVal sender As Object, ByVal e As DrawItemEventArgs)
        ' The background is painted before the index check, so a call with index -1 (which an
        ' empty list raises) still clears the row before returning.
        e.DrawBackground()
        If e.Index < 0 Then Exit Sub
        Dim List As ListBox = DirectCast(sender, ListBox)
        ' An entry such as "Abrupt, AR=0.5<tab>0.45<tab>1" splits into three parts: the text, the
        ' K and the quantity.
        Dim Parts() As String = List.GetItemText(List.Items(e.Index)).Split(CChar(vbTab))
        ' Only parts up to the tab stop count plus one are drawn: with two offsets a fourth part
        ' is dropped, and with no offsets only the first part shows.
        For i As Integer = 0 To Math.Min(Parts.Length, List.CustomTabOffsets.Count + 1) - 1
            ' The first part starts at the row's left edge, and part i starts at offset i-1 times
            ' 1.5, so an offset of 200 puts it 300 pixels in.
            Dim X As Integer = If(i = 0, 0, CInt(List.CustomTabOffsets(i - 1) * 1.5))
            ' NoPrefix keeps an ampersand in an entry from turning into an underline, and the text
            ' sits 1 pixel below the row's top.
            TextRenderer.DrawText(e.Graphics, Parts(i), e.Font, New Point(e.Bounds.X + X, e.Bounds.Y + 1), e.ForeColor, TextFormatFlags.NoPrefix)
        Next
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>Puts a control into Parent at (X, Y) with that size and text, next in Parent's tab order.</summary>
    Private Sub Place(ByVal Ctl As Control, ByVal Parent As Control, ByVal Text As String, ByVal X As Integer, ByVal Y As Integer, ByVal W As Integer, ByVal H As Integer)
        Ctl.SetBounds(X, Y, W, H)
        If Text <> "" Then Ctl.Text = Text
        ' The tab index is the number of controls already in Parent, so the order of the Place
        ' calls sets the tab order, and the first child gets 0.
        Ctl.TabIndex = Parent.Controls.Count
        Parent.Controls.Add(Ctl)
    End Sub

    ''' <summary>
    ''' Lays out a loss item category's page: the source filters (all checked; a 3-K source box, if
    ''' any, hidden as no 3-K items are shipped) with the favourites box, the type list if any, the
    ''' grid's show options, the grid (Tag: the category) and, right, the selected item's K, its
    ''' 3-K values and picture (shown while an item is edited) and the category's total K.
    ''' </summary>
    Private Sub LayOutLossPage(ByVal Folder As Panel, ByVal Category As CAddLoss.addlossCatEnum, ByVal SourceFrame As GroupBox,
                               ByVal Sources() As CheckBox, ByVal SourceTexts() As String, ByVal Darby3K As CheckBox, ByVal Favorites As CheckBox,
                               ByVal TypeTitle As Label, ByVal TypeCombo As AFTComboBox,
                               ByVal ShowAll As RadioButton, ByVal ShowUsed As RadioButton, ByVal CollapseAll As RadioButton, ByVal Grid As C1FlexGridClassic,
                               ByVal ItemLossHeader As Label, ByVal ItemLoss As Label, ByVal LossK As Label, ByVal Picture As PictureBox, ByVal ItemInfo As Label,
                               ByVal TitleTotalK As Label, ByVal TotalK As Label, ByVal ThreeK() As Label)
        Dim Y As Integer = 20
        ' The height leaves a 22-pixel row for each source plus one for the favourites box, so
        ' four sources give 20 + 22*5 + 6 = 136.
        Place(SourceFrame, Folder, "Sources", 6, 6, 170, 20 + 22 * (Sources.Length + 1) + 6)
        For i As Integer = 0 To Sources.Length - 1
            Place(Sources(i), SourceFrame, SourceTexts(i), 10, Y, 150, 20)
            Sources(i).Checked = True
            Y += 22
        Next
        ' The 3-K box takes the same row as the favourites box and is hidden here, so only the
        ' favourites box shows in that row.
        If Darby3K IsNot Nothing Then
            Place(Darby3K, SourceFrame, "Darby 3-K", 10, Y, 150, 20)
            Darby3K.Visible = False
        End If
        Place(Favorites, SourceFrame, "Show favorites only", 10, Y, 155, 20)
        ' With four sources the frame ends at 6 + 136 = 142, so the type list or show options
        ' start at 150.
        Y = SourceFrame.Bottom + 8
        If TypeCombo IsNot Nothing Then
            Place(TypeTitle, Folder, "Type:", 6, Y, 170, 16)
            Place(TypeCombo, Folder, "", 6, Y + 18, 170, 21)
            TypeCombo.DropDownStyle = ComboBoxStyle.DropDownList
            ' The type caption and list take 48 pixels, which pushes the show options down.
            Y += 48
        End If
        Place(ShowAll, Folder, "Show all", 8, Y, 165, 20)
        Place(ShowUsed, Folder, "Show used only", 8, Y + 22, 165, 20)
        Place(CollapseAll, Folder, "Collapse all", 8, Y + 44, 165, 20)
        Place(Grid, Folder, "", 184, 6, 462, 400)
        Grid.Tag = CInt(Category)
        Place(ItemLossHeader, Folder, "Selected item", 654, 6, 116, 16)
        Place(ItemLoss, Folder, "K:", 654, 26, 56, 16)
        Place(LossK, Folder, "", 712, 26, 60, 16)
        ItemLoss.Visible = False
        LossK.Visible = False
        For i As Integer = 0 To ThreeK.Length - 1
            ' Even indexes are the captions K1, Ki and Kd at x 654, and odd indexes are their
            ' blank values at x 690, one pair to a 20-pixel row. Index 3 lands at y 48 + 20 = 68,
            ' and an empty array places nothing.
            Place(ThreeK(i), Folder, If(i Mod 2 = 0, {"K1:", "Ki:", "Kd:"}(i \ 2), ""), If(i Mod 2 = 0, 654, 690), 48 + 20 * (i \ 2), If(i Mod 2 = 0, 34, 80), 16)
            ThreeK(i).Visible = False
        Next
        Place(Picture, Folder, "", 654, 112, 116, 100)
        ' Zoom fits the picture into the 116 by 100 box and keeps its aspect ratio.
        Picture.SizeMode = PictureBoxSizeMode.Zoom
        Picture.Visible = False
        Place(ItemInfo, Folder, "Double-click the picture for the literature source.", 654, 216, 116, 48)
        Place(TitleTotalK, Folder, "Total K:", 654, 384, 56, 16)
        Place(TotalK, Folder, "0.00", 712, 384, 60, 16)
    End Sub

End Class
