''' <summary>
''' The renumbering itself: a click on a pipe or junction in the Workspace gives it the next
''' number (RenumberObject), and groups, graph sets and the model's references follow.
''' </summary>
Partial Public Class WrkspaceRenumberUC

    ''' <summary>A number no object has (numbers run 1 to 99999), held while two objects swap numbers.</summary>
    Private Const SwapTag As Integer = 100000

    ''' <summary>
    ''' Renumbers the clicked object as the options say: junctions only, pipes only, or a pipe
    ''' together with its upstream (or downstream) junction, which gets the pipe's new number.
    ''' Returns False when the option does not renumber objects of that type. The next number then
    ''' moves on by the increment from the number given.
    ''' </summary>
    Friend Function RenumberObject(ByVal ObjType As Integer, ByVal Index As Integer) As Boolean
        Dim NextNum As Integer = CInt(Math.Max(1, CLong(TXT_NextNumber.Text, False)))
        Dim Given As Integer
        Dim Jct As Integer
        If OPT_ObjectRenumber_JctOnly.Checked Then
            If ObjType <> COMPDATA.objtypesEnum.objtypeJct Then Return False
            Given = SetNumber(COMPDATA.objtypesEnum.objtypeJct, Index, NextNum)
        Else
            If ObjType <> COMPDATA.objtypesEnum.objtypePipe Then Return False
            Given = SetNumber(COMPDATA.objtypesEnum.objtypePipe, Index, NextNum)
            If OPT_ObjectRenumber_PipesUpJct.Checked Then Jct = EndJunction(Index, True)
            If OPT_ObjectRenumber_PipesDownJct.Checked Then Jct = EndJunction(Index, False)
            If Jct > 0 Then SetNumber(COMPDATA.objtypesEnum.objtypeJct, Jct, Given)
        End If
        TXT_NextNumber.Text = ToSTR(Given + CLong(TXT_RenumberIncrement.Text, False))
        ModelSavedFlag = False
        If FORMWorkspace IsNot Nothing Then FORMWorkspace.Invalidate()
        Return True
    End Function

    ''' <summary>The junction at the upstream (Up) or downstream end of pipe p, 0 if none.</summary>
    Private Function EndJunction(ByVal p As Integer, ByVal Up As Boolean) As Integer
        For j As Integer = 1 To MaxJctIndex
            For n As Integer = 1 To JctObj(j).NumberOfPipes
                If JctObj(j).PipeIndex(n) = p And (JctObj(j).PipeIndexSigned(n) < 0) = Up Then Return j
            Next
        Next
        Return If(Up, PipeObj(p).UpstreamJctIndex, PipeObj(p).DownstreamJctIndex)
    End Function

    Private Function GetNumber(ByVal ObjType As Integer, ByVal Index As Integer) As Integer
        If ObjType = COMPDATA.objtypesEnum.objtypePipe Then Return PipeObj(Index).Number
        Return JctObj(Index).Number
    End Function

    ''' <summary>The index of the other pipe or junction numbered Num (0 if none).</summary>
    Private Function FindOther(ByVal ObjType As Integer, ByVal Index As Integer, ByVal Num As Integer) As Integer
        Dim Last As Integer = If(ObjType = COMPDATA.objtypesEnum.objtypePipe, MaxPipeIndex, MaxJctIndex)
        For i As Integer = 1 To Last
            If i <> Index And GetNumber(ObjType, i) = Num Then Return i
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Gives the object number Num and returns the number it got. When another object of its type
    ''' has Num, "Use Next Available Number" gives the clicked object the first number from Num up
    ''' that no other object has; otherwise the other object takes the clicked object's old number.
    ''' </summary>
    Private Function SetNumber(ByVal ObjType As Integer, ByVal Index As Integer, ByVal Num As Integer) As Integer
        Dim OldNum As Integer = GetNumber(ObjType, Index)
        Dim Other As Integer = FindOther(ObjType, Index, Num)
        If Other > 0 And OPT_RenumberConflict_NextAvailable.Checked Then
            Do While FindOther(ObjType, Index, Num) > 0
                Num += 1
            Loop
            Other = 0
        End If
        If Num = OldNum Then Return Num
        If Other > 0 Then
            ChangeNumber(ObjType, Other, Num, SwapTag)
            ChangeNumber(ObjType, Index, OldNum, Num)
            ChangeNumber(ObjType, Other, SwapTag, OldNum)
        Else
            ChangeNumber(ObjType, Index, OldNum, Num)
        End If
        Return Num
    End Function

    ''' <summary>
    ''' Renumbers one object from OldNum to NewNum, with the groups, the graph sets and the
    ''' junctions' references to pipe and junction numbers.
    ''' </summary>
    Private Sub ChangeNumber(ByVal ObjType As Integer, ByVal Index As Integer, ByVal OldNum As Integer, ByVal NewNum As Integer)
        Dim j As Integer
        If ObjType = COMPDATA.objtypesEnum.objtypePipe Then
            PipeObj(Index).Number = NewNum
            For j = 1 To MaxJctIndex
                JctObj(j).RenumberPipeElevation(OldNum, NewNum)
                If JctObj(j).JReliefValve.RemotePipeNumber = OldNum Then JctObj(j).JReliefValve.RemotePipeNumber = NewNum
            Next
            GraphItemsUpdatePipeTags(OldNum, NewNum)
        Else
            JctObj(Index).Number = NewNum
            For j = 1 To MaxJctIndex
                If JctObj(j).JHeatExch.LinkThermalToHexNumber = OldNum Then JctObj(j).JHeatExch.LinkThermalToHexNumber = NewNum
            Next
            GraphItemsUpdateJctTags(OldNum, NewNum)
        End If
        WkspGroups.ChangeObjTag(ObjType, OldNum, NewNum)
    End Sub

End Class
