Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class AddLossPipeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When not empty, SetInitialInfo applies this string after the lists are loaded.
    ''' </summary>
    Public Property LossDataString As String

    '************************************************************************
    ' Create a string to store this data in interface variable
    Public Function BuildLossDataString() As String
        ' In EXE_Mode a failing statement is skipped and execution carries on, so an error leaves
        ' the returned string incomplete instead of stopping the build.
        If EXE_Mode Then On Error Resume Next
        Dim CountIndex As Integer
        Dim ItemIndex As Integer
        Dim CatIndex As Integer
        Dim itemCount As Integer
        Dim claid As Integer
        Dim result As String = ""
        ' Categories are written in the numeric order of addlossCatEnum, from addlossCatElbow to
        ' addlossCatFlange, not in the order of the Case blocks below. A category is skipped whole
        ' when its mvarCatCount entry is not above zero, whatever quantities its grid holds.
        For itemCount = CAddLoss.addlossCatEnum.addlossCatElbow To CAddLoss.addlossCatEnum.addlossCatFlange
            If mvarCatCount(itemCount) > 0 Then
                ' The seven cases repeat one row scan over different grids, so any change to the
                ' ID:quantity token must be made in each of them.
                Select Case itemCount
                    Case CAddLoss.addlossCatEnum.addlossCatChkValve

                        With GRD_AddLoss_CheckValves
                            ' Row 0 is never scanned. A row is written only when its quantity is
                            ' above zero and its RowData begins with "i". Under Option Compare
                            ' Text that test also accepts "I". The text after that marker is used
                            ' as the index into AddLossItem.
                            For ItemIndex = 1 To .Rows - 1
                                ' Test for a quanitity
                                If CInteger(.TextMatrix(ItemIndex, 1), False) > 0 Then
                                    ' Is this item in use ?
                                    If Strings.Left(.RowData(ItemIndex), 1) = "i" Then
                                        ' Get the pointer to the AddLossItem
                                        CatIndex = CInteger(RightX(.RowData(ItemIndex), 1), False)
                                        ' The token holds the item's ID rather than its grid row
                                        ' or CatIndex.
                                        claid = COMPDATA.AddLossMgr.AddLossItem(CatIndex).ID

                                        ' Set the quantity
                                        CountIndex = CInteger(.TextMatrix(ItemIndex, 1), False)

                                        ' Tokens are joined by single spaces, with none leading or
                                        ' trailing. With nothing selected the function returns "".
                                        ' For example, two items of ID 12 and one of ID 40 give
                                        ' "12:2 40:1".
                                        If Len(result) > 0 Then
                                            result = result & " "
                                        End If
                                        result = result & ToSTR(claid) & ":" & ToSTR(CountIndex)
                                    End If
                                End If
                            Next ItemIndex
                        End With
                    Case CAddLoss.addlossCatEnum.addlossCatElbow

                        With GRD_AddLoss_Bends
                            For ItemIndex = 1 To .Rows - 1
                                ' Test for a quanitity
                                If CInteger(.TextMatrix(ItemIndex, 1), False) > 0 Then
                                    ' Is this item in use ?
                                    If Strings.Left(.RowData(ItemIndex), 1) = "i" Then
                                        ' Get the pointer to the AddLossItem
                                        CatIndex = CInteger(RightX(.RowData(ItemIndex), 1), False)
                                        claid = COMPDATA.AddLossMgr.AddLossItem(CatIndex).ID

                                        ' Set the quantity
                                        CountIndex = CInteger(.TextMatrix(ItemIndex, 1), False)

                                        If Len(result) > 0 Then
                                            result = result & " "
                                        End If
                                        result = result & ToSTR(claid) & ":" & ToSTR(CountIndex)
                                    End If
                                End If
                            Next ItemIndex
                        End With
                    Case CAddLoss.addlossCatEnum.addlossCatEntExit

                        With GRD_AddLoss_EntranceExits
                            For ItemIndex = 1 To .Rows - 1
                                ' Test for a quanitity
                                If CInteger(.TextMatrix(ItemIndex, 1), False) > 0 Then
                                    ' Is this item in use ?
                                    If Strings.Left(.RowData(ItemIndex), 1) = "i" Then
                                        ' Get the pointer to the AddLossItem
                                        CatIndex = CInteger(RightX(.RowData(ItemIndex), 1), False)
                                        claid = COMPDATA.AddLossMgr.AddLossItem(CatIndex).ID

                                        ' Set the quantity
                                        CountIndex = CInteger(.TextMatrix(ItemIndex, 1), False)

                                        If Len(result) > 0 Then
                                            result = result & " "
                                        End If
                                        result = result & ToSTR(claid) & ":" & ToSTR(CountIndex)
                                    End If
                                End If
                            Next ItemIndex
                        End With
                    Case CAddLoss.addlossCatEnum.addlossCatFlange

                        With GRD_AddLoss_Flanges
                            For ItemIndex = 1 To .Rows - 1
                                ' Test for a quanitity
                                If CInteger(.TextMatrix(ItemIndex, 1), False) > 0 Then
                                    ' Is this item in use ?
                                    If Strings.Left(.RowData(ItemIndex), 1) = "i" Then
                                        ' Get the pointer to the AddLossItem
                                        CatIndex = CInteger(RightX(.RowData(ItemIndex), 1), False)
                                        claid = COMPDATA.AddLossMgr.AddLossItem(CatIndex).ID

                                        ' Set the quantity
                                        CountIndex = CInteger(.TextMatrix(ItemIndex, 1), False)

                                        If Len(result) > 0 Then
                                            result = result & " "
                                        End If
                                        result = result & ToSTR(claid) & ":" & ToSTR(CountIndex)
                                    End If
                                End If
                            Next ItemIndex
                        End With
                    Case CAddLoss.addlossCatEnum.addlossCatOrifice

                        With GRD_AddLoss_Orifices
                            For ItemIndex = 1 To .Rows - 1
                                ' Test for a quanitity
                                If CInteger(.TextMatrix(ItemIndex, 1), False) > 0 Then
                                    ' Is this item in use ?
                                    If Strings.Left(.RowData(ItemIndex), 1) = "i" Then
                                        ' Get the pointer to the AddLossItem
                                        CatIndex = CInteger(RightX(.RowData(ItemIndex), 1), False)
                                        claid = COMPDATA.AddLossMgr.AddLossItem(CatIndex).ID

                                        ' Set the quantity
                                        CountIndex = CInteger(.TextMatrix(ItemIndex, 1), False)

                                        If Len(result) > 0 Then
                                            result = result & " "
                                        End If
                                        result = result & ToSTR(claid) & ":" & ToSTR(CountIndex)
                                    End If
                                End If
                            Next ItemIndex
                        End With
                    Case CAddLoss.addlossCatEnum.addlossCatOther

                        With GRD_AddLoss_Others
                            For ItemIndex = 1 To .Rows - 1
                                ' Test for a quanitity
                                If CInteger(.TextMatrix(ItemIndex, 1), False) > 0 Then
                                    ' Is this item in use ?
                                    If Strings.Left(.RowData(ItemIndex), 1) = "i" Then
                                        ' Get the pointer to the AddLossItem
                                        CatIndex = CInteger(RightX(.RowData(ItemIndex), 1), False)
                                        claid = COMPDATA.AddLossMgr.AddLossItem(CatIndex).ID

                                        ' Set the quantity
                                        CountIndex = CInteger(.TextMatrix(ItemIndex, 1), False)

                                        If Len(result) > 0 Then
                                            result = result & " "
                                        End If
                                        result = result & ToSTR(claid) & ":" & ToSTR(CountIndex)
                                    End If
                                End If
                            Next ItemIndex
                        End With
                    Case CAddLoss.addlossCatEnum.addlossCatValve

                        With GRD_AddLoss_Valves
                            For ItemIndex = 1 To .Rows - 1
                                ' Test for a quanitity
                                If CInteger(.TextMatrix(ItemIndex, 1), False) > 0 Then
                                    ' Is this item in use ?
                                    If Strings.Left(.RowData(ItemIndex), 1) = "i" Then
                                        ' Get the pointer to the AddLossItem
                                        CatIndex = CInteger(RightX(.RowData(ItemIndex), 1), False)
                                        claid = COMPDATA.AddLossMgr.AddLossItem(CatIndex).ID

                                        ' Set the quantity
                                        CountIndex = CInteger(.TextMatrix(ItemIndex, 1), False)

                                        If Len(result) > 0 Then
                                            result = result & " "
                                        End If
                                        result = result & ToSTR(claid) & ":" & ToSTR(CountIndex)
                                    End If
                                End If
                            Next ItemIndex
                        End With
                End Select
            End If
        Next itemCount

        If LST_PipeLosses.AFTList.Count > 0 Then
            With LST_PipeLosses
                For ItemIndex = 0 To .AFTList.Count - 1
                    If Len(result) > 0 Then
                        result = result & " "
                    End If
                    ' Pipe-loss tokens have four fields, Value:quantity:angle:AR, with angle and
                    ' AR taken from the entry's Name. They always come after every grid token.
                    result = result & ToSTR(LST_PipeLosses.AFTList(ItemIndex).Value)
                    result = result & ":" & ToSTR(GetQuantity(LST_PipeLosses, ItemIndex))
                    'save the angle
                    result = result & ":" & CDecimalWrite(ToSTR(GetAngleInStr(LST_PipeLosses.AFTList(ItemIndex).Name)))

                    result = result & ":" & CDecimalWrite(ToSTR(GetARInStr(LST_PipeLosses.AFTList(ItemIndex).Name)))
                Next ItemIndex
            End With
        End If

        'The 800 identifier is arbitrary, but needs to be outside of the range of the addloss database IDs
        'The SpecialCodeEntered() routine in 'Pipe_Utilities.bas' also checks for the 800 identifier
        If CSingle(TXT_AdditionalLoss.Text, False, False) > 0 Then
            If Len(result) > 0 Then
                result = result & " "
            End If
            ' The extra loss is written as 800:1:value:-1, with the quantity fixed at 1. A value
            ' that is not above zero writes no token at all.
            result = result & ToSTR(800)
            result = result & ":" & "1"
            result = result & ":" & CDecimalWrite(ToSTR(CSingle(TXT_AdditionalLoss.Text, False, False)))
            result = result & ":" & "-1"
        End If

        Return result
    End Function


    '************************************************************************
    ' This will load data into the summary
    Private Sub LoadSummaryData()
        Dim SumK As Single
        ' Delete stays off after every reload until an entry is selected again.
        BTN_DeleteSummary.Enabled = False


        ' Load data into the summary boxes
        LoadDataIntoSummary()

        ' Add the sum of the K values here
        SumK = SumAllCategoryK()
        ' The "Fixed" format always shows two decimals, so 1.5 shows as "1.50" and 0.257 as
        ' "0.26".
        LBL_TotalLossFactor.Text = VB6.Format(SumK, "Fixed")

    End Sub


    Private Sub LST_Summary_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LST_Summary.EnabledChanged

    End Sub

    Private Sub LST_Summary_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LST_Summary.SelectedIndexChanged
        If LST_Summary.SelectedIndex >= 0 Then
            ' Only entries whose Name starts with a space can be deleted, and every other entry
            ' turns the button off. With no selection the button keeps whatever state it had.
            If Strings.Left(LST_Summary.AFTList(LST_Summary.SelectedIndex).Name, 1) <> " " Then
                BTN_DeleteSummary.Enabled = False
            Else
                If Len(LST_Summary.AFTList(LST_Summary.SelectedIndex).Name) = 0 Then
                    BTN_DeleteSummary.Enabled = False
                Else
                    BTN_DeleteSummary.Enabled = True
                End If
            End If
        End If

    End Sub
    Private Sub LST_Summary_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LST_Summary.DoubleClick
        SwitchAddLossTab(LST_Summary)
    End Sub

    '*******************************************
    ' Set all the initial variables for now
    Public Sub SetInitialInfo()
        If EXE_Mode Then On Error Resume Next

        ' The lists are cleared and reloaded before SetPreviousData runs, so the saved selections
        ' land on fresh rows. The summary is built last so it reflects them. An empty
        ' LossDataString leaves the lists as just loaded.
        Call ClearPreviousLists()
        LoadDataIntoLists()
        If Len(LossDataString) > 0 Then
            SetPreviousData()
        End If
        ' Clearing the selection can raise SelectedIndexChanged, which sets the Delete button
        ' itself, so the button is switched off again after it.
        DirectCast(LST_Summary, System.Windows.Forms.ListBox).SelectedIndex = -1
        BTN_DeleteSummary.Enabled = False

        ' Load data into the summary boxes
        Call LoadSummaryData()
    End Sub

    '************************************************************
    ' Set up the extent of the List boxes as well as the
    ' Draw style for the Summary list box
    Private Sub SetListTabs()
        Dim TabIndex As Integer
        Dim ctab(1) As Integer

        ' Make the boxes wide
        ' Item Desc and K

        ctab(0) = 260
        ctab(1) = 305


        ' Both lists keep a 45-unit gap between their two tab stops, and the summary stops sit 60
        ' units further right.
        TabIndex = SetTabStopsInAFTListBox(LST_PipeLosses, ctab)

        ' Get rid of K for the summary box
        ctab(0) = 320
        ctab(1) = 365

        TabIndex = SetTabStopsInAFTListBox(LST_Summary, ctab)
    End Sub


End Class
