' Fills and manages the additional-loss grids and combo boxes on this form. LoadDataIntoLists
' fills seven loss grids and two type combos from the loss managers, and ticks the favourites
' boxes. AddLoss_Grids_BeforeEdit decides for each grid cell whether it may be edited, and shows
' or hides the K labels and picture for the selected item. LoadACAngles and LoadACAreaRatio fill
' the area-change combos, and LiteratureText builds a citation string. Option Compare Text makes
' string comparisons, such as the "i" row prefix check, case-insensitive.
Option Compare Text
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class AddLossPipeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' AllowEdit is passed ByRef so the caller receives the decision. The two labels stay visible
    ''' only on the DisplayTheImage path, and every other path ends at Cleanup, which hides them and
    ''' the picture.
    ''' </summary>
    Private Sub AddLoss_Grids_BeforeEdit(ByRef LocalGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByRef LocalLabel_ItemLoss As System.Windows.Forms.Label, ByRef LocalLabel_LossK As System.Windows.Forms.Label, ByRef LocalImage As System.Windows.Forms.PictureBox, ByRef AllowEdit As Boolean)

        ' In EXE_Mode a runtime error moves on to the next statement instead of stopping the edit
        ' check.
        If EXE_Mode Then On Error Resume Next

        'Are we in the Flanges tab?
        Dim CurrentLossTabIndex As Integer = CInt(TAB_Losses.SelectedTab.Tag)

        Dim ItemNumber As Integer
        ' Rows whose RowData does not start with "i" (or "I", under text comparison) are not loss
        ' items, so editing is refused and the detail display is hidden.
        If Strings.Left(LocalGrid.RowData(LocalGrid.Row), 1) <> "i" Then
            'We are not on a valid loss item row
            AllowEdit = False
            GoTo Cleanup
        End If

        Dim ItemNumberString As String = RightX(LocalGrid.RowData(LocalGrid.Row), 1)
        Dim OK As Boolean
        ItemNumber = CInteger(ItemNumberString, OK)
        ' A parsed item number of zero is treated the same as a non-item row. The OK flag from
        ' CInteger is not consulted here.
        If ItemNumber = 0 Then
            'We are not on a valid loss item row
            AllowEdit = False
            GoTo Cleanup
        End If

        ' Column 1 is editable and shows details outside the Flanges tab. Column 3 is editable but
        ' never shows details. All other columns are read-only but still show details outside the
        ' Flanges tab.
        If LocalGrid.Col = 1 Then
            'Allow editing of the K or reference number column
            'Allow editing of the K or reference number column
            AllowEdit = True
            'Make sure we are not in the Flanges tab
            If CurrentLossTabIndex = TAB_Losses.TabPages.IndexOf(TAB_Flanges) Then
                GoTo Cleanup
                'GoTo Cleanup will NOT display the image.
            Else
                GoTo DisplayTheImage
                'Jump down to code that will display the image etc.
            End If
        ElseIf LocalGrid.Col = 3 Then
            'Allow editing of item description
            'Allow editing of item description
            AllowEdit = True
            'Setting Editable, if Column=3, cell should be marked editable
            GoTo Cleanup
        Else
            'cannot edit any other column of data
            'cannot edit any other column of data
            AllowEdit = False
            'Make sure we are not in the Flanges tab
            If CurrentLossTabIndex <> TAB_Losses.TabPages.IndexOf(TAB_Flanges) Then GoTo DisplayTheImage
            GoTo Cleanup
        End If

DisplayTheImage:
        Dim tmpLossItem As CodeBase.CAddLoss = COMPDATA.AddLossMgr.AddLossItem(ItemNumber)
        ' Fixed-K models show CalcLossForItem(-1, PipeDiameter, 0) formatted with "###0.00", so a
        ' result of 0.5 shows as "0.50". Darby 3K depends on flow, so it shows "Calculated" and is
        ' the only case that reveals the 3K fields.
        Select Case tmpLossItem.LossModelType
            Case lossModelEnum.lossModelKConstant
                LocalLabel_ItemLoss.Text = "K:"
                LocalLabel_LossK.Text = VB6.Format(tmpLossItem.CalcLossForItem(-1, PipeDiameter, 0#), "###0.00")
                ShowHide3KLossFields(False, CurrentLossTabIndex, ItemNumber)
            Case CodeBase.lossModelEnum.lossModelCraneSmthBend, CodeBase.lossModelEnum.lossModelKdivfT
                LocalLabel_ItemLoss.Text = "K(fT):"
                LocalLabel_LossK.Text = VB6.Format(tmpLossItem.CalcLossForItem(-1, PipeDiameter, 0#), "###0.00")
                ShowHide3KLossFields(False, CurrentLossTabIndex, ItemNumber)
            Case CodeBase.lossModelEnum.lossModelKvsD
                LocalLabel_ItemLoss.Text = "K(D):"
                LocalLabel_LossK.Text = VB6.Format(tmpLossItem.CalcLossForItem(-1, PipeDiameter, 0#), "###0.00")
                ShowHide3KLossFields(False, CurrentLossTabIndex, ItemNumber)
            Case CodeBase.lossModelEnum.lossModelKvsDdivfT
                LocalLabel_ItemLoss.Text = "K(D,fT):"
                LocalLabel_LossK.Text = VB6.Format(tmpLossItem.CalcLossForItem(-1, PipeDiameter, 0#), "###0.00")
                ShowHide3KLossFields(False, CurrentLossTabIndex, ItemNumber)
            Case CodeBase.lossModelEnum.lossModelDarby3K
                LocalLabel_ItemLoss.Text = "K(flowrate)"
                LocalLabel_LossK.Text = "Calculated"
                ShowHide3KLossFields(True, CurrentLossTabIndex, ItemNumber)
            Case Else
                LocalLabel_ItemLoss.Text = "K(flowrate)"
                LocalLabel_LossK.Text = "N/A"
                ShowHide3KLossFields(False, CurrentLossTabIndex, ItemNumber)
        End Select
        ' The local reference is dropped here, and the item is looked up again by ItemNumber for
        ' the source check below.
        tmpLossItem = Nothing
        'If this item is to be shown to the user, go on with other stuff
        LocalLabel_ItemLoss.Visible = True
        LocalLabel_LossK.Visible = True
        'Will display pictures here if reference type is Crane, Miller, or Idelchik
        Select Case COMPDATA.AddLossMgr.AddLossItem(ItemNumber).Source
            ' Crane, Idelchik and Miller items get a picture chosen by item ID and tab, and the
            ' image's visibility is left to ChangeImage. Other sources hide the image.
            Case CodeBase.CAddLoss.addlossSourceEnum.addlossSourceCrane, CodeBase.CAddLoss.addlossSourceEnum.addlossSourceIdelchik,
            CodeBase.CAddLoss.addlossSourceEnum.addlossSourceMiller
                'Show the picture
                ChangeImage(COMPDATA.AddLossMgr.AddLossItem(ItemNumber).ID, CurrentLossTabIndex)
            Case Else
                LocalImage.Visible = False
        End Select
        ' Leaving here keeps the display path from falling into Cleanup, which would hide what was
        ' just shown.
        Exit Sub

Cleanup:
        LocalLabel_ItemLoss.Visible = False
        LocalLabel_LossK.Visible = False
        LocalImage.Visible = False

    End Sub

    ''' <summary>
    ''' The page number is trimmed into a citation. For user data the same argument is used as the
    ''' reference text. Any source outside the four cases leaves the result as Nothing.
    ''' </summary>
    Private Function LiteratureText(ByVal SourceType As CAddLoss.addlossSourceEnum, ByVal PageNumber As String) As String

        Select Case SourceType
            Case CAddLoss.addlossSourceEnum.addlossSourceCrane
                LiteratureText = "Crane Technical Paper No. 410, Page " & Trim(PageNumber) & _
                    ", Crane Co., Joliet, IL, USA, 1991"
            Case CAddLoss.addlossSourceEnum.addlossSourceIdelchik
                LiteratureText = "I.E. Idelchik, Handbook of Hydraulic Resistance, 3rd Ed., Page " & Trim(PageNumber) & _
                    ", CRC Press, Boca Raton, FL, USA, 1994"
            Case CAddLoss.addlossSourceEnum.addlossSourceMiller
                LiteratureText = "D.S. Miller, Internal Flow Systems, 2nd Ed., Page " & Trim(PageNumber) & _
                    ", Gulf Publishing, Houston, TX, USA, 1990"
            Case CAddLoss.addlossSourceEnum.addlossSourceUser
                LiteratureText = "User loss data, Reference " & Trim(PageNumber)
        End Select

    End Function

    Private Sub LoadACAngles()

        'Setup the angle data for area change losses
        CMB_AreaChangeAngle.BindStart()
        Dim ACAngle As Integer
        ' Adds 35 angles, from 5 to 175, and the first one (5) becomes the selection.
        For ACAngle = 5 To 175 Step 5
            CMB_AreaChangeAngle.AFTListAdd(CommonStrings.ToSTR(ACAngle), -1)
        Next
        CMB_AreaChangeAngle.BindEnd()
        CMB_AreaChangeAngle.SelectedIndex = 0

    End Sub

    Private Sub LoadACAreaRatio()

        Dim TmpSingle As Single
        Dim ACTypeNumber As Integer

        ' The selected area-change type picks the ratio range. Per the existing comments, 1 and 2
        ' are expansions and 3 and 4 are contractions.
        ACTypeNumber = GetOption(FRA_AreaChangeTypes, -1)

        CMB_AreaChangeAreaRatio.BindStart()
        Select Case ACTypeNumber
            Case 1, 2
                'Expand
                For TmpSingle = 0.05 To 0.96 Step 0.05
                    CMB_AreaChangeAreaRatio.AFTListAdd(VB6.Format(TmpSingle, "0.00"), -1)
                Next
                CMB_AreaChangeAreaRatio.BindEnd()
                CMB_AreaChangeAreaRatio.SelectedIndex = CMB_AreaChangeAreaRatio.AFTList.Count - 1
            Case 3, 4
                'Contract
                For TmpSingle = 1.05 To 2.01 Step 0.05
                    CMB_AreaChangeAreaRatio.AFTListAdd(VB6.Format(TmpSingle, "0.00"), -1)
                Next
                For TmpSingle = 2.1 To 4.01 Step 0.1
                    CMB_AreaChangeAreaRatio.AFTListAdd(VB6.Format(TmpSingle, "0.00"), -1)
                Next
                For TmpSingle = 4.25 To 10.01 Step 0.25
                    CMB_AreaChangeAreaRatio.AFTListAdd(VB6.Format(TmpSingle, "0.00"), -1)
                Next
                CMB_AreaChangeAreaRatio.BindEnd()
                CMB_AreaChangeAreaRatio.SelectedIndex = 0
        End Select

    End Sub

    Private Sub LoadDataIntoLists()

        If EXE_Mode Then On Error Resume Next

        ' Manager indexes 1 to 7 map to bends, valves, check valves, orifices, entrances/exits,
        ' others and flanges, in that order.
        COMPDATA.AddLossMgr(1).FillLossGrid(GRD_AddLoss_Bends)
        COMPDATA.AddLossMgr(2).FillLossGrid(GRD_AddLoss_Valves)
        COMPDATA.AddLossMgr(3).FillLossGrid(GRD_AddLoss_CheckValves)
        COMPDATA.AddLossMgr(4).FillLossGrid(GRD_AddLoss_Orifices)
        COMPDATA.AddLossMgr(5).FillLossGrid(GRD_AddLoss_EntranceExits)
        COMPDATA.AddLossMgr(6).FillLossGrid(GRD_AddLoss_Others)
        COMPDATA.AddLossMgr(7).FillLossGrid(GRD_AddLoss_Flanges)

        'Fill the list to display valve types to user
        COMPDATA.AddLossMgr(2).FillLossTypeCombo(CMB_ValveTypes, True)
        COMPDATA.AddLossMgr(6).FillLossTypeCombo(CMB_OtherTypes, True)
        ' Each favourites box is only ever set to checked here and is never cleared, so a box
        ' already checked stays checked even when its manager has no favourite selected.
        If COMPDATA.AddLossMgr(1).IsAFavoriteSelected Then CHK_ShowFavorites_Bend.Checked = True
        If COMPDATA.AddLossMgr(2).IsAFavoriteSelected Then CHK_ShowFavorites_Valve.Checked = True
        If COMPDATA.AddLossMgr(3).IsAFavoriteSelected Then CHK_ShowFavorites_CheckValve.Checked = True
        If COMPDATA.AddLossMgr(4).IsAFavoriteSelected Then CHK_ShowFavorites_Orifice.Checked = True
        If COMPDATA.AddLossMgr(5).IsAFavoriteSelected Then CHK_ShowFavorites_Entrance.Checked = True
        If COMPDATA.AddLossMgr(6).IsAFavoriteSelected Then CHK_ShowFavorites_Other.Checked = True
        If COMPDATA.AddLossMgr(7).IsAFavoriteSelected Then CHK_ShowFavorites_Flange.Checked = True

    End Sub

End Class
