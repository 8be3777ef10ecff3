Partial Friend Class AddLossPipeForm

    ''' <summary>
    ''' Adds the area change set up on the Area Changes tab (type, shape, angle, area ratio and its
    ''' K) to the pipe's list with quantity 1, written as SetPreviousData writes a saved one.
    ''' </summary>
    Private Sub AddAreaChange()
        Dim ChangeType As Integer = GetOption(FRA_AreaChangeTypes, -1)
        If ChangeType < 1 Or ChangeType > 4 Or CMB_AreaChangeAreaRatio.SelectedIndex < 0 Then Exit Sub
        Dim Shape As String = If(OPT_Shape_Abrupt.Checked, "Abrupt", "Angle=" & CMB_AreaChangeAngle.Text & " deg.")
        Dim Names() As String = {"", "Contraction to Smaller Area", "Expansion to Pipe Area", "Contraction to Pipe Area", "Expansion to Larger Area"}
        LST_PipeLosses.AFTListAdd(Names(ChangeType) & ", " & Shape & ", AR=" & ToSTR(CSingle(CMB_AreaChangeAreaRatio.Text)) &
                                  vbTab & LBL_LossK_AreaChanges.Text & vbTab & "1", ChangeType)
        LST_PipeLosses.SelectedIndex = LST_PipeLosses.Items.Count - 1
        CalcTotalKInList(LST_PipeLosses, LBL_TotalK_AreaChanges, mvarTotalCatK(0), mvarCatCount(0))
    End Sub

    ''' <summary>The quantity of a list entry: the number after its last tab.</summary>
    Private Function GetQuantity(ByVal List1 As AFTListBox, ByVal Index As Integer) As Integer
        If Index < 0 Or Index >= List1.Items.Count Then Return 0
        Dim Text As String = List1.GetItemText(List1.Items(Index))
        Return CInteger(Text.Substring(Text.LastIndexOf(vbTab) + 1), False)
    End Function

    ''' <summary>The angle of an area change entry ("Angle=30 deg."); 180 for an abrupt one.</summary>
    Private Function GetAngleInStr(ByVal Text As String) As Single
        Dim p As Integer = InStr(Text, "Angle=")
        If p = 0 Then Return 180
        Return CSingle(Split(Mid(Text, p + 6), " ")(0), False, False)
    End Function

    ''' <summary>The area ratio of an area change entry ("AR=0.5").</summary>
    Private Function GetARInStr(ByVal Text As String) As Single
        Dim p As Integer = InStr(Text, "AR=")
        If p = 0 Then Return 0
        Return CSingle(Split(Mid(Text, p + 3), vbTab)(0), False, False)
    End Function

    ''' <summary>
    ''' Shows the tab of the summary entry selected: a loss item's category, a category heading's
    ''' category, or the area changes.
    ''' </summary>
    Private Sub SwitchAddLossTab(ByVal List1 As AFTListBox)
        If List1.SelectedIndex < 0 Then Exit Sub
        Dim Value As Integer = List1.AFTListSelectedValue
        If Value <= ACStartTag Then
            TAB_Losses.SelectedTab = TAB_AreaChanges
        ElseIf Value > 0 AndAlso COMPDATA.AddLossMgr.AddLossItem(Value) IsNot Nothing Then
            TAB_Losses.SelectedIndex = COMPDATA.AddLossMgr.AddLossItem(Value).Category
        ElseIf Value < -1 Then
            TAB_Losses.SelectedIndex = -Value
        End If
    End Sub

End Class
