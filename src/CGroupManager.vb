' Keeps a 1-based list of named groups, each a CGroup holding junction tags, pipe tags and names
' of other groups as sub groups, and keeps group names unique and non-blank. Adding, renaming and
' deleting groups also update sub group names held by every group, and deleting a group renumbers
' goal references that point at groups by index. Lookups find where a junction or pipe tag sits in
' a group, optionally through sub groups, using a shared stack of visited groups to stop cycles.
' Groups are saved as a "[GROUPS]" section of a text file and read back by adding a placeholder
' group and letting CGroup.ParseData fill it.
Option Strict Off
Option Explicit On

Friend Class CGroupManager

    Private mvarNumGroups As Integer
    ''' <summary>
    ''' Slots 1 to mvarNumGroups hold groups and slot 0 is unused, so every loop and index check in
    ''' the class runs from 1.
    ''' </summary>
    Private mvarGroup() As CGroup
    Private mvarNumRecursiveSteps As Integer
    ''' <summary>
    ''' Stack of group indices visited by the current GetObjIndexInGroup sub group search, with its
    ''' depth in mvarNumRecursiveSteps; a group already on it is not searched again.
    ''' </summary>
    Private mvarRecursiveGroup() As Integer
    Private mvarChanged As Boolean

    Public Sub SetObjectIndices()
        Dim i As Integer

        For i = 1 To NumGroups
            Group(i).SetObjectIndices()
        Next
    End Sub

    Public Sub ChangeObjTag(ByRef ObjType As Integer, ByRef OldTag As Integer, ByRef NewTag As Integer)
        Dim JNum As Integer
        Dim i As Integer


        ' In EXE_Mode, On Error Resume Next lets a failing statement be skipped and the loop goes
        ' on with the next group.
        If EXE_Mode Then On Error Resume Next
        For i = 1 To mvarNumGroups

            '  'object numbers in the group are changed here as well
            Select Case ObjType
                Case COMPDATA.objtypesEnum.objtypeJct
                    ' Searches only the group's own junction list (sub groups not searched), so a
                    ' group that reaches the tag only through a sub group keeps the old tag.
                    JNum = GetObjIndexInGroup(i, COMPDATA.objtypesEnum.objtypeJct, OldTag, False, False)

                    If JNum > 0 Then
                        ' The tag is replaced by removing the old one and adding the new one.
                        mvarGroup(i).RemoveJct(OldTag)
                        mvarGroup(i).AddJct(NewTag)
                    End If

                Case COMPDATA.objtypesEnum.objtypePipe
                    JNum = GetObjIndexInGroup(i, COMPDATA.objtypesEnum.objtypePipe, OldTag, False, False)

                    If JNum > 0 Then
                        mvarGroup(i).RemovePipe(OldTag)
                        mvarGroup(i).AddPipe(NewTag)
                    End If
            End Select

        Next
    End Sub

    Public Function AddGroup(ByRef NewName As String, Optional ByVal NewGroupType As CGroup.grouptypeEnum = CGroup.grouptypeEnum.grouptypeGeneral) As Boolean

        Dim LocalObj As CGroup
        ' GetGroupNameIndex trims the name, so " Pumps " counts as a duplicate of "Pumps" and the
        ' add fails.
        If GetGroupNameIndex(NewName) > 0 Then
            AddGroup = False
        ElseIf Trim(NewName) = "" Then
            'don't allow blank names to be added
            AddGroup = False
        Else
            mvarNumGroups = mvarNumGroups + 1
            ' ReDim Preserve keeps the array one larger than the count, and the new group goes in
            ' the last slot.
            ReDim Preserve mvarGroup(mvarNumGroups)
            mvarGroup(mvarNumGroups) = New CGroup

            LocalObj = mvarGroup(mvarNumGroups)
            LocalObj.GroupName = Trim(NewName)
            LocalObj.GroupType = NewGroupType
            LocalObj = Nothing
            ' Every group's object indices are refreshed after each add, not only the new group's.
            SetObjectIndices()
            AddGroup = True
            Changed = True
        End If
    End Function

    Public Sub CopyMeFrom(ByRef OtherGroupMgr As CGroupManager)

        Dim i As Integer
        Dim GroupsAdded As Boolean

        If EXE_Mode Then On Error Resume Next
        'clear out what I have and then copy from other
        ClearAllGroups()

        With OtherGroupMgr
            For i = 1 To .NumGroups
                ' The other group's data is built before AddGroup runs, and ParseData then fills
                ' the new group with it; a name that is blank or already added makes AddGroup
                ' return False and that group is not copied.
                Dim buildstr As String = .Group(i).BuildData
                GroupsAdded = AddGroup(.Group(i).GroupName)

                If GroupsAdded Then
                    mvarGroup(mvarNumGroups).ParseData(buildstr)
                End If
            Next i
        End With
    End Sub

    Public Sub DeleteGroup(ByRef GroupName As String)
        Dim i As Integer
        Dim GIndex As Integer
        Dim TmpSgrpInd As Integer

        If EXE_Mode Then On Error Resume Next
        TmpSgrpInd = GetGroupNameIndex(GroupName)

        GIndex = TmpSgrpInd
        If GIndex = 0 Then Exit Sub

        ' The deleted name is removed from the sub group lists of every group, including the group
        ' about to be removed.
        For i = 1 To mvarNumGroups
            mvarGroup(i).RemoveSubGroup(GroupName)
        Next i

        'bypass intentionally deleted group
        For i = GIndex + 1 To mvarNumGroups
            mvarGroup(i - 1) = mvarGroup(i)
        Next i
        mvarGroup(mvarNumGroups) = Nothing

        mvarNumGroups = mvarNumGroups - 1
        ReDim Preserve mvarGroup(mvarNumGroups)
        'find any goals that have this group as a focus

        For i = 1 To GSCManager.NumGoals
            If GSCManager.GoalObj(i).ObjectType = -1 Or GSCManager.GoalObj(i).ObjectType = -2 Then
                If GSCManager.GoalObj(i).ObjectIndex1 = GIndex Then
                    GSCManager.GoalObj(i).ObjectIndex1 = 0
                ElseIf GSCManager.GoalObj(i).ObjectIndex1 > GIndex Then
                    'subtract one
                    GSCManager.GoalObj(i).ObjectIndex1 = GSCManager.GoalObj(i).ObjectIndex1 - 1
                End If
            End If
        Next
        Changed = True
    End Sub

    Public Sub FillGroupNameList(ByRef LocalList As AFTListBox, Optional ByRef WorkingGroup As Integer = 0, Optional ByVal ShowOnlyGroupType As CGroup.grouptypeEnum = -1)

        Dim WorkingGroupName As String
        Dim i As Integer
        Dim j As Integer

        ' The working group is left out of the list so a group cannot be offered as its own sub
        ' group.
        If WorkingGroup > 0 Then
            WorkingGroupName = mvarGroup(WorkingGroup).GroupName
        Else
            WorkingGroupName = ""
        End If

        With LocalList
            .BindStart()
            For i = 1 To mvarNumGroups
                If mvarGroup(i).GroupName <> WorkingGroupName Then
                    ' A negative ShowOnlyGroupType, the default -1, lists groups of every type.
                    If ShowOnlyGroupType < 0 Or ShowOnlyGroupType = mvarGroup(i).GroupType Then
                        .AFTListAdd(mvarGroup(i).GroupName, i)
                    End If
                End If
            Next
            .BindEnd()

            ' put highlights on selected ones
            .ClearSelected()
            If WorkingGroup > 0 Then
                For j = 1 To mvarGroup(WorkingGroup).NumSubGroups
                    .AFTListSetSelectedItem(mvarGroup(WorkingGroup).SubGroupName(j).ToString)
                Next j
            End If
        End With

    End Sub

    Public Sub FillGroupNameList(ByRef LocalList As AFTCheckedListBox, Optional ByRef WorkingGroup As Integer = 0)

        Dim WorkingGroupName As String
        Dim i As Integer
        Dim j As Integer

        If WorkingGroup > 0 Then
            WorkingGroupName = mvarGroup(WorkingGroup).GroupName
        Else
            WorkingGroupName = ""
        End If

        With LocalList
            .BindStart()
            ' Unlike the list box version, this one has no group type filter.
            For i = 1 To mvarNumGroups
                If mvarGroup(i).GroupName <> WorkingGroupName Then
                    .AFTListAdd(mvarGroup(i).GroupName, i)
                End If
            Next
            .BindEnd()

            ' put highlights on selected ones
            .ClearSelected()
            ' The working group's sub groups are shown as checked items.
            If WorkingGroup > 0 Then
                For j = 1 To mvarGroup(WorkingGroup).NumSubGroups
                    .AFTListSetCheckedItem(mvarGroup(WorkingGroup).SubGroupName(j).ToString)
                Next j
            End If
        End With
    End Sub

    Public Sub FillGroupNameCombo(ByRef LocalCombo As AFTComboBox, Optional ByRef WorkingGroup As Integer = 0)

        Dim SubGroupSelected As Boolean
        Dim WorkingGroupName As String
        Dim i As Integer
        Dim j As Integer

        If WorkingGroup > 0 Then
            WorkingGroupName = mvarGroup(WorkingGroup).GroupName
        Else
            WorkingGroupName = ""
        End If

        With LocalCombo
            .BindStart()
            For i = 1 To mvarNumGroups
                If mvarGroup(i).GroupName <> WorkingGroupName Then
                    .AFTListAdd(mvarGroup(i).GroupName, i)
                    ' For each listed group the working group's sub group names are scanned; on a
                    ' match binding is ended so the item's index can be looked up and selected.
                    If WorkingGroup > 0 Then
                        For j = 1 To mvarGroup(WorkingGroup).NumSubGroups
                            If mvarGroup(WorkingGroup).SubGroupName(j) = mvarGroup(i).GroupName Then
                                .BindEnd()
                                .SelectedIndex = .AFTListGetIndex(mvarGroup(i).GroupName)
                                SubGroupSelected = True

                            End If
                        Next j
                    End If
                End If
            Next
            .BindEnd()

            ' With no sub group of the working group found, nothing stays selected.
            If Not SubGroupSelected Then .SelectedIndex = -1
        End With

    End Sub

    ''' <summary>
    ''' Builds a "|"-separated list of group names for a combo. With AddNone and two groups A and B
    ''' that pass the filters, the result is "None|A|B"; with no groups passing and no AddNone it is
    ''' "".
    ''' </summary>
    Public Function GetGroupComboString(Optional ByRef OnlyShowObjType As COMPDATA.objtypesEnum = COMPDATA.objtypesEnum.objtypeBoth, Optional ByRef RequiredObjNum As Integer = 0, Optional ByRef OnlyShowJctType As Integer = 0, Optional ByRef AddNone As Boolean = False) As String
        Dim OK As Boolean
        Dim NeedSpacer As Boolean
        Dim i As Integer
        Dim groupnum As Integer
        Dim JNum As Integer
        ' One-character string holding the "|" separator.
        Dim LocalString As Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString = New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(1)

        If EXE_Mode Then On Error Resume Next

        LocalString.Value = "|"
        GetGroupComboString = ""
        NeedSpacer = False
        If AddNone Then
            GetGroupComboString = "None"
            NeedSpacer = True
        End If

        For i = 1 To mvarNumGroups
            OK = True

            'for now, groups can either have subgroups or Physical objects, not both
            With mvarGroup(i)
                ' Groups with sub groups never appear; a junction-only list skips groups holding
                ' pipes, and a pipe-only list skips groups holding junctions.
                If .NumSubGroups > 0 Then
                    OK = False
                ElseIf OnlyShowObjType = COMPDATA.objtypesEnum.objtypeJct And .NumPipes > 0 Then
                    OK = False
                ElseIf OnlyShowObjType = COMPDATA.objtypesEnum.objtypePipe And .NumJcts > 0 Then
                    OK = False
                End If

                If OK And (RequiredObjNum > 0 Or OnlyShowJctType > 0) Then
                    If OnlyShowObjType = COMPDATA.objtypesEnum.objtypeBoth Then
                        WriteLog()
                    End If

                    ' One junction in the group whose type differs from OnlyShowJctType excludes
                    ' the group; tags with no matching junction index are passed over.
                    If OnlyShowJctType > 0 Then
                        For JNum = 1 To .NumJcts
                            groupnum = JctIndexFromTag(.JctTag(JNum))
                            If groupnum > 0 Then
                                If JctObj(groupnum).JctType <> OnlyShowJctType Then
                                    OK = False
                                    Exit For
                                End If
                            End If
                        Next JNum
                    End If

                    If RequiredObjNum > 0 Then
                        ' The required object must be directly in the group; sub groups are not
                        ' searched here.
                        JNum = GetObjIndexInGroup(i, OnlyShowObjType, RequiredObjNum, False, True)
                        If JNum <= 0 Then
                            OK = False
                        End If
                    End If
                End If

                If OK Then
                    ' NeedSpacer puts "|" before every name except the first item.
                    If NeedSpacer Then
                        GetGroupComboString = GetGroupComboString & LocalString.Value
                    End If
                    GetGroupComboString = GetGroupComboString & .GroupName
                    NeedSpacer = True
                End If
            End With

        Next i

    End Function

    ''' <summary>
    ''' Returns the first group whose name equals the trimmed CheckName, or 0 when none does; the
    ''' stored names are compared as they are.
    ''' </summary>
    Public Function GetGroupNameIndex(ByRef CheckName As String) As Integer

        Dim i As Integer

        GetGroupNameIndex = 0
        For i = 1 To mvarNumGroups
            If mvarGroup(i).GroupName = Trim(CheckName) Then
                GetGroupNameIndex = i
                Exit For
            End If
        Next i

    End Function

    ''' <summary>
    ''' Returns the 1-based position of the tag in the group's pipe or junction list, -1 when it is
    ''' found only through a sub group, and 0 when it is not found or LocalGroupNumber is 0.
    ''' </summary>
    Public Function GetObjIndexInGroup(ByRef LocalGroupNumber As Integer,
                                       ByRef ObjType As COMPDATA.objtypesEnum,
                                       ByRef ObjTag As Integer,
                                       ByRef SearchSubGroups As Boolean,
                                       ByRef ResetRecursiveStack As Boolean) As Integer

        'note that the Occurs routines will also search within any sub groups
        'this version requires that a type of object and a tag for the object
        'is passed

        Dim i As Integer
        Dim ObjNum As Integer
        Dim GroupNum As Integer

        If EXE_Mode Then On Error Resume Next

        GetObjIndexInGroup = 0

        If LocalGroupNumber = 0 Then Exit Function

        ' Top-level callers pass True so a stack left over from an earlier search does not block
        ' groups.
        If ResetRecursiveStack Then mvarNumRecursiveSteps = 0

        If SearchSubGroups Then
            For i = 1 To mvarNumRecursiveSteps
                ' A group already on the stack returns 0 (False converts to 0). If group 1 has sub
                ' group 2 and group 2 has sub group 1, searching 1 pushes 1, then 2, and the call
                ' for 1 again stops.
                If mvarRecursiveGroup(i) = LocalGroupNumber Then
                    'already checked, bail rather than run into endless recursive loop
                    GetObjIndexInGroup = False
                    Exit Function
                End If
            Next i

            mvarNumRecursiveSteps = mvarNumRecursiveSteps + 1
            ReDim Preserve mvarRecursiveGroup(mvarNumRecursiveSteps)
            mvarRecursiveGroup(mvarNumRecursiveSteps) = LocalGroupNumber
        End If

        ObjNum = 0
        With mvarGroup(LocalGroupNumber)
            ' Only pipe and junction types are searched; any other type finds nothing at this
            ' level.
            If ObjType = COMPDATA.objtypesEnum.objtypePipe Then


                For i = 1 To .NumPipes
                    If .PipeTag(i) = ObjTag Then
                        ObjNum = i
                        Exit For
                    End If
                Next i


            ElseIf ObjType = COMPDATA.objtypesEnum.objtypeJct Then


                For i = 1 To .NumJcts
                    If .JctTag(i) = ObjTag Then
                        ObjNum = i
                        Exit For
                    End If
                Next i

            End If

            If ObjNum = 0 And SearchSubGroups Then
                For i = 1 To .NumSubGroups
                    ' A sub group name with no group gives index 0, and the recursive call then
                    ' returns 0.
                    GroupNum = GetGroupNameIndex(.SubGroupName(i))
                    GroupNum = GetObjIndexInGroup(GroupNum, ObjType, ObjTag, True, False)
                    If GroupNum <> 0 Then
                        ' The position inside a sub group is not passed up; -1 only marks that the
                        ' tag was found below this group.
                        ObjNum = -1
                        Exit For
                    End If
                Next i
            End If

        End With

        If SearchSubGroups Then
            ' The stack is popped only when this group is on top, leaving it as it was before the
            ' call.
            If mvarRecursiveGroup(mvarNumRecursiveSteps) = LocalGroupNumber Then
                mvarNumRecursiveSteps = mvarNumRecursiveSteps - 1
                ReDim Preserve mvarRecursiveGroup(mvarNumRecursiveSteps)
            End If
        End If

        GetObjIndexInGroup = ObjNum

    End Function

    Default Public ReadOnly Property Group(ByVal Index As Integer) As CGroup
        Get
            ' Out-of-range indices, 0 included, return Nothing instead of raising an error.
            If Index > 0 And Index <= mvarNumGroups Then
                Group = mvarGroup(Index)
            Else
                Group = Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property NumGroups() As Integer
        Get
            NumGroups = mvarNumGroups
        End Get
    End Property

    Public Property Changed() As Boolean
        Get
            Changed = mvarChanged
        End Get
        Set(ByVal Value As Boolean)
            mvarChanged = Value
        End Set
    End Property

    ''' <summary>
    ''' The new name is checked first, so renaming a group to its own name returns 1.
    ''' </summary>
    Public Function RenameGroup(ByRef OldName As String, ByRef NewName As String) As Integer
        'returns error code
        '   0 - no error
        '   1 - new name already exists
        '   2 - old name does not exist

        Dim i As Integer
        Dim GIndex As Integer
        Dim TmpSgrpInd As Integer

        If EXE_Mode Then On Error Resume Next

        TmpSgrpInd = GetGroupNameIndex(NewName)

        If TmpSgrpInd > 0 Then
            RenameGroup = 1
            Exit Function
        End If

        TmpSgrpInd = GetGroupNameIndex(OldName)
        GIndex = TmpSgrpInd
        If GIndex = 0 Then
            RenameGroup = 2
            Exit Function
        End If

        mvarGroup(GIndex).GroupName = Trim(NewName)

        For i = 1 To mvarNumGroups
            ' Sub group references are renamed in every group; OldName is passed untrimmed while
            ' the new name is trimmed.
            mvarGroup(i).RenameSubGroups(OldName, Trim(NewName))
        Next i

        RenameGroup = 0
        Changed = True
    End Function

    Public Sub SaveAllGroups(ByRef FileNum As Integer)
        Dim i As Integer
        Dim BuildString As String

        If EXE_Mode Then On Error Resume Next

        ' With no groups, no section is written at all, and ReadAllGroups then finds no count and
        ' loads nothing.
        If mvarNumGroups = 0 Then Exit Sub

        PrintLine(FileNum, " ")
        PrintLine(FileNum, "[GROUPS]")
        PrintLine(FileNum, "NumberOfGroups =" & ToSTR(mvarNumGroups))
        'save the data for each group
        For i = 1 To mvarNumGroups
            ' Each line has the form "Group <i> =<BuildData>", which ReadAllGroups looks up by the
            ' "Group <i>" key.
            BuildString = "Group " & ToSTR(i) & " =" & mvarGroup(i).BuildData()
            PrintLine(FileNum, BuildString)
        Next
    End Sub

    Public Sub ReadAllGroups(ByRef FileNum As Integer, ByRef ErrLocation As String)

        Dim GroupRead As Integer
        Dim GroupsLoaded As Boolean
        Dim buildstring, Zstr As String
        Dim GroupNum As Integer
        Dim TotNumGroups As Integer

        If EXE_Mode Then On Error Resume Next
        GroupRead = 0
        ErrLocation = ""

        TotNumGroups = 0

        ClearAllGroups()

        Zstr = "NumberOfGroups"
        ' GroupRead comes back above 0 only when the keyed line was found; otherwise TotNumGroups
        ' stays 0.
        GetInputLine(Zstr, GroupRead, buildstring, ErrLocation)

        If GroupRead > 0 Then TotNumGroups = CInteger(buildstring, False)

        For GroupNum = 1 To TotNumGroups
            Zstr = "Group " & ToSTR(GroupNum)
            GetInputLine(Zstr, GroupRead, buildstring, ErrLocation)

            If GroupRead > 0 Then
                ' The group is added under a placeholder name and ParseData fills it. Because
                ' AddGroup rejects a name already present, the placeholder must be replaced by
                ' ParseData before the next group is added, or that group is skipped.
                GroupsLoaded = AddGroup("!!&&NewGroup&&!!")
                If GroupsLoaded Then
                    mvarGroup(mvarNumGroups).ParseData(buildstring)
                End If
            End If

        Next
    End Sub

''' <summary>
''' A new manager starts with no groups.
''' </summary>
Private Sub Class_Initialize_Renamed()
    mvarNumGroups = 0
End Sub
Public Sub New()
    MyBase.New()
    Class_Initialize_Renamed()
End Sub

Private Sub Class_Terminate_Renamed()
    ClearAllGroups()
    Erase mvarGroup
End Sub

    Public Sub ClearAllGroups()
        Dim i As Integer

        If EXE_Mode Then On Error Resume Next
        ' Group references are released, but the array keeps its old size until the next ReDim in
        ' AddGroup or DeleteGroup.
        For i = mvarNumGroups To 1 Step -1
            mvarGroup(i) = Nothing
        Next i

        mvarNumGroups = 0
        ' Clearing counts as a change, so callers that load data clear the flag afterwards with
        ' ClearChangeFlag.
        Changed = True
    End Sub

    Public Sub ClearChangeFlag()
        Dim i As Integer

        Changed = False
        ' The change flag is also cleared on every group, so this manager and its groups all read
        ' as unchanged afterwards.
        For i = 1 To NumGroups
            mvarGroup(i).Changed = False
        Next i

    End Sub
End Class
