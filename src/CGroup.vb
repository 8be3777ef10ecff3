''' <summary>
''' Keeps a named group of pipes and junctions and works out the hydraulic pipe path for its spray
''' heads. Pipe and junction tags are stored in 1-based arrays kept in ascending order without
''' duplicates. Parallel index arrays hold the matching object indices, which only SetObjectIndices
''' fills. Every edit sets Changed, which also marks the workspace group collection as changed.
''' BuildData and ParseData write and read the same comma-separated record. BuildNFPAFlowPipeList
''' walks upstream from each type-16 junction to one shared junction, then hands off to
''' AddSprayPipesToListRecursive to emit the pipes farthest branch first.
''' </summary>
Friend Class CGroup
    Public GroupName As String
    Enum grouptypeEnum
        grouptypeGeneral = 0
        grouptypeFluid = 1
        grouptypeCommonSize = 2
    End Enum

    Public GroupType As grouptypeEnum
    ''' <summary>
    ''' Pipe count; also the upper bound of the 1-based mvarPipeTags and mvarPipeIndices arrays,
    ''' whose element 0 is never used.
    ''' </summary>
    Private mvarNumPipes As Integer
    Private mvarPipeTags() As Integer
    Private mvarNumJcts As Integer
    Private mvarJctTags() As Integer
    Private mvarNumSubGroups As Integer
    Private mvarSubGroupNames() As String
    ''' <summary>
    ''' Number of cost-type slots; ResetCostTypeJctIndex sets it, and it bounds CostTypeJctIndex.
    ''' </summary>
    Private mvarNumCostTypeJctIndex As Integer
    Private mvarCostTypeJctIndex() As Integer
    Private mvarFluidType As Integer
    Public Apply As Boolean
    Private mvarChanged As Boolean
    ''' <summary>
    ''' Object indices matching the tags at the same position; they are only correct after
    ''' SetObjectIndices has run since the last add.
    ''' </summary>
    Private mvarJctIndices() As Integer
    Private mvarPipeIndices() As Integer
    Public FarthestOnLeft As Single
    Public FarthestOnRight As Single
    Public FarthestOnTop As Single
    Public FarthestOnBottom As Single


    Default Public ReadOnly Property PipeIndex(ByVal Index) As Integer
        Get
            ' Any position outside 1..NumPipes returns 0 and never touches the array.
            PipeIndex = 0
            If (Index > 0) And (Index <= mvarNumPipes) Then
                PipeIndex = mvarPipeIndices(Index)
            End If
        End Get
    End Property

    Public ReadOnly Property JctIndex(ByVal Index) As Integer
        Get
            JctIndex = 0
            If (Index > 0) And (Index <= mvarNumJcts) Then
                JctIndex = mvarJctIndices(Index)
            End If
        End Get
    End Property

    Public Property CostTypeJctIndex(ByVal CostType As Integer) As Integer
        Get
            CostTypeJctIndex = 0
            ' Only the upper bound is checked. Slots start at -1 after ResetCostTypeJctIndex.
            If CostType <= mvarNumCostTypeJctIndex Then
                CostTypeJctIndex = mvarCostTypeJctIndex(CostType)
            End If
        End Get
        Set(ByVal Value As Integer)
            If CostType <= mvarNumCostTypeJctIndex Then
                mvarCostTypeJctIndex(CostType) = Value
            End If
        End Set
    End Property

    Public ReadOnly Property NumCostTypeJctIndex() As Integer
        Get
            NumCostTypeJctIndex = mvarNumCostTypeJctIndex
        End Get
    End Property

    Public ReadOnly Property NumPipes() As Integer
        Get
            NumPipes = mvarNumPipes
        End Get
    End Property

    Public ReadOnly Property NumJcts() As Integer
        Get
            NumJcts = mvarNumJcts
        End Get
    End Property

    Public ReadOnly Property NumSubGroups() As Integer
        Get
            NumSubGroups = mvarNumSubGroups
        End Get
    End Property

    Public ReadOnly Property PipeTag(ByVal Index) As Integer
        Get
            PipeTag = 0
            If (Index > 0) And (Index <= mvarNumPipes) Then
                PipeTag = mvarPipeTags(Index)
            End If
        End Get
    End Property

    Public ReadOnly Property JctTag(ByVal Index) As Integer
        Get
            JctTag = 0
            If (Index > 0) And (Index <= mvarNumJcts) Then
                JctTag = mvarJctTags(Index)
            End If
        End Get
    End Property

    Public ReadOnly Property SubGroupName(ByVal Index) As String
        Get
            ' Out of range, the property is never assigned, so it returns Nothing.
            If (Index > 0) And (Index <= mvarNumSubGroups) Then
                SubGroupName = mvarSubGroupNames(Index)
            End If
        End Get
    End Property


    Public Property Changed() As Boolean
        Get
            Changed = mvarChanged
        End Get
        Set(ByVal Value As Boolean)
            mvarChanged = Value
            If mvarChanged Then
                WkspGroups.Changed = True
            End If
        End Set
    End Property

    Public Sub FindExtremeLocations_DEAD()
        Dim PipeArray(1) As Integer
        Dim NumPipes As Integer
        Dim JctArray(1) As Integer
        Dim NumJcts As Integer
        Dim SelectionType As ObjSelectEnum
        Dim ER As Single
        Dim EL As Single
        Dim NT As Single
        Dim NB As Single

        SetObjectIndices()
        SelectionType = ObjSelectEnum.ObjSelectGroup
        FillPipeArray(SelectionType, PipeArray, NumPipes, False, GroupName)
        SelectionType = ObjSelectEnum.ObjSelectGroup
        FillJctArray(SelectionType, JctArray, NumJcts, False, GroupName)

        NumPipes = 0
    End Sub

    ''' <summary>
    ''' A count of zero only sets the count to 0. It leaves the old array in place and does not set
    ''' Changed.
    ''' </summary>
    Public Sub ResetCostTypeJctIndex(ByRef NumCostTypes As Integer)
        Dim CostType As Integer
        If EXE_Mode Then On Error Resume Next
        mvarNumCostTypeJctIndex = NumCostTypes
        If NumCostTypes = 0 Then
            Exit Sub
        End If
        ' ReDim without Preserve throws away earlier values, and each slot 1..N starts at -1.
        ReDim mvarCostTypeJctIndex(NumCostTypes)
        For CostType = 1 To NumCostTypes
            mvarCostTypeJctIndex(CostType) = -1
        Next CostType
        Changed = True
    End Sub

    ''' <summary>
    ''' Keeps mvarPipeTags sorted in ascending order. A tag that is already present is ignored, so
    ''' the array holds no duplicates.
    ''' </summary>
    Public Sub AddPipe(ByRef NewTag As Integer)
        Dim I As Integer
        Dim J As Integer
        If EXE_Mode Then On Error Resume Next
        For J = 1 To mvarNumPipes
            If mvarPipeTags(J) = NewTag Then Exit Sub
        Next J
        mvarNumPipes = mvarNumPipes + 1
        ' The index array grows with the tag array but is not shifted. SetObjectIndices must run
        ' again before PipeIndex is read.
        ReDim Preserve mvarPipeTags(mvarNumPipes)
        ReDim Preserve mvarPipeIndices(mvarNumPipes)
        I = 1
        ' Insertion sort from the top: larger tags move up one slot until a smaller tag is found.
        ' Example: tags [3,7,9] plus tag 5 → 9 and 7 shift up, 3 < 5 stops the loop, 5 goes in
        ' slot 2 → [3,5,7,9].
        For J = mvarNumPipes - 1 To 1 Step -1
            If mvarPipeTags(J) < NewTag Then
                I = J + 1
                Exit For
            End If
            mvarPipeTags(J + 1) = mvarPipeTags(J)
        Next J
        mvarPipeTags(I) = NewTag
        Changed = True
    End Sub

    ''' <summary>
    ''' Subgroup names keep the order they were added in, not sorted. An exact duplicate name is
    ''' ignored.
    ''' </summary>
    Public Sub AddSubGroup(ByRef NewSubGroupName As String)
        Dim I As Integer
        If EXE_Mode Then On Error Resume Next
        For I = 1 To mvarNumSubGroups
            If mvarSubGroupNames(I) = NewSubGroupName Then Exit Sub
        Next I
        mvarNumSubGroups = mvarNumSubGroups + 1
        ReDim Preserve mvarSubGroupNames(mvarNumSubGroups)
        mvarSubGroupNames(mvarNumSubGroups) = NewSubGroupName
        Changed = True
    End Sub

    ''' <summary>
    ''' Same sorted, duplicate-free insertion as AddPipe, applied to the junction tag and index
    ''' arrays.
    ''' </summary>
    Public Sub AddJct(ByRef NewTag As Integer)
        Dim I As Integer
        Dim J As Integer
        If EXE_Mode Then On Error Resume Next
        For J = 1 To mvarNumJcts
            If mvarJctTags(J) = NewTag Then Exit Sub
        Next J
        mvarNumJcts = mvarNumJcts + 1
        ReDim Preserve mvarJctTags(mvarNumJcts)
        ReDim Preserve mvarJctIndices(mvarNumJcts)
        I = 1
        For J = mvarNumJcts - 1 To 1 Step -1
            If mvarJctTags(J) < NewTag Then
                I = J + 1
                Exit For
            End If
            mvarJctTags(J + 1) = mvarJctTags(J)
        Next J
        mvarJctTags(I) = NewTag
        Changed = True
    End Sub

    ''' <summary>
    ''' Renames every matching entry and leaves Changed untouched, so the caller must mark the
    ''' change if needed.
    ''' </summary>
    Public Sub RenameSubGroups(ByRef OldName As String, ByRef NewName As String)
        Dim I As Integer
        If EXE_Mode Then On Error Resume Next
        For I = 1 To mvarNumSubGroups
            If mvarSubGroupNames(I) = OldName Then
                mvarSubGroupNames(I) = NewName
            End If
        Next I
    End Sub

    ''' <summary>
    ''' Record layout: name, pipe count, pipe tags, junction count, junction tags, subgroup count,
    ''' subgroup names, fluid type, group type. Each count comes right before its items, which is
    ''' how ParseData knows how many to read.
    ''' </summary>
    Public Function BuildData() As String
        Dim S As String
        Dim L As Integer
        If EXE_Mode Then On Error Resume Next
        ' Names go through RemoveFluidComma so they cannot break the comma-separated fields.
        ' ParseData reverses this with AddFluidComma.
        S = RemoveFluidComma(GroupName)
        S = S & "," & CDecimalWrite(ToSTR(mvarNumPipes))
        For L = 1 To mvarNumPipes
            S = S & "," & CDecimalWrite(ToSTR(mvarPipeTags(L)))
        Next L
        S = S & "," & CDecimalWrite(ToSTR(mvarNumJcts))
        For L = 1 To mvarNumJcts
            S = S & "," & CDecimalWrite(ToSTR(mvarJctTags(L)))
        Next L
        S = S & "," & CDecimalWrite(ToSTR(mvarNumSubGroups))
        For L = 1 To mvarNumSubGroups
            S = S & "," & RemoveFluidComma(mvarSubGroupNames(L))
        Next L
        S = S & "," & CDecimalWrite(ToSTR(mvarFluidType))
        S = S & "," & CDecimalWrite(CStr(GroupType))
        BuildData = S
    End Function

    ''' <summary>
    ''' Reads fields in the same order BuildData writes them. Items are added through
    ''' AddPipe/AddJct/AddSubGroup onto the current contents, with nothing cleared first, so tags
    ''' are sorted again and duplicates dropped.
    ''' </summary>
    Public Sub ParseData(ByRef DataString As String)
        Dim ParsePos As Integer
        Dim ParseError As Integer
        Dim L As Integer
        Dim I As Integer
        Dim Tag As Integer
        Dim S As String
        Dim SepChar As Integer = 0

        If EXE_Mode Then On Error Resume Next
        ' ParsePos is shared by every Get call and moves forward past each field it consumes.
        ParsePos = 1
        Call GetStringData(DataString, ParsePos, SepChar, S, ParseError, True)
        GroupName = AddFluidComma(S)
        Call GetIntegerData(DataString, ParsePos, SepChar, I, ParseError)
        For L = 1 To I
            Call GetIntegerData(DataString, ParsePos, SepChar, Tag, ParseError)
            Call AddPipe(Tag)
        Next L
        Call GetIntegerData(DataString, ParsePos, SepChar, I, ParseError)
        For L = 1 To I
            Call GetIntegerData(DataString, ParsePos, SepChar, Tag, ParseError)
            Call AddJct(Tag)
        Next L
        Call GetIntegerData(DataString, ParsePos, SepChar, I, ParseError)
        For L = 1 To I
            Call GetStringData(DataString, ParsePos, SepChar, S, ParseError, True)
            S = AddFluidComma(S)
            Call AddSubGroup(S)
        Next L
        I = 0
        Call GetIntegerData(DataString, ParsePos, SepChar, I, ParseError)
        ' A value of zero or less, or a parse error, stores -1. This is the same "no fluid type"
        ' value the constructor sets.
        If (I <= 0) Or (ParseError <> 0) Then
            mvarFluidType = -1
        Else
            mvarFluidType = I
        End If
        Call GetIntegerData(DataString, ParsePos, SepChar, I, ParseError)
        ' A group type is only applied when it reads cleanly and is not negative. Otherwise the
        ' previous type, General by default, is kept.
        If (I >= 0) And (ParseError = 0) Then
            GroupType = I
        End If
    End Sub

    ''' <summary>
    ''' A negative argument is a position, not a tag: -2 removes the second entry. A positive
    ''' argument is found by tag. Either way, a position outside 1..NumPipes does nothing.
    ''' </summary>
    Public Sub RemovePipe(ByRef RemoveTag As Integer)
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        If EXE_Mode Then On Error Resume Next
        If RemoveTag < 0 Then
            K = System.Math.Abs(RemoveTag)
        Else
            K = 0
            For J = 1 To mvarNumPipes
                If mvarPipeTags(J) = RemoveTag Then
                    K = J
                    Exit For
                End If
            Next J
        End If
        If (K <= 0) Or (K > mvarNumPipes) Then
            Exit Sub
        End If

        ' Shifts the tag and index arrays down together so they stay paired, then shrinks both by
        ' one.
        For J = K + 1 To mvarNumPipes
            mvarPipeTags(J - 1) = mvarPipeTags(J)
            mvarPipeIndices(J - 1) = mvarPipeIndices(J)
        Next

        mvarNumPipes = mvarNumPipes - 1
        ReDim Preserve mvarPipeTags(mvarNumPipes)
        ReDim Preserve mvarPipeIndices(mvarNumPipes)
        Changed = True
    End Sub

    ''' <summary>
    ''' Removes only the first exact match. A name that is not present leaves the group unchanged.
    ''' </summary>
    Public Sub RemoveSubGroup(ByRef RemoveName As String)
        Dim I As Integer
        Dim J As Integer
        If EXE_Mode Then On Error Resume Next
        J = 0
        For I = 1 To mvarNumSubGroups
            If mvarSubGroupNames(I) = RemoveName Then
                J = I
                Exit For
            End If
        Next I
        If (J <= 0) Or (J > mvarNumSubGroups) Then
            Exit Sub
        End If

        For I = J + 1 To mvarNumSubGroups
            mvarSubGroupNames(I - 1) = mvarSubGroupNames(I)
        Next

        mvarNumSubGroups = mvarNumSubGroups - 1
        ReDim Preserve mvarSubGroupNames(mvarNumSubGroups)
        Changed = True
    End Sub

    ''' <summary>
    ''' Same rules as RemovePipe: a negative argument is a position, a positive one a tag, and
    ''' out-of-range does nothing.
    ''' </summary>
    Public Sub RemoveJct(ByRef RemoveTag As Integer)
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        If EXE_Mode Then On Error Resume Next
        If RemoveTag < 0 Then
            K = System.Math.Abs(RemoveTag)
        Else
            K = 0
            For J = 1 To mvarNumJcts
                If mvarJctTags(J) = RemoveTag Then
                    K = J
                    Exit For
                End If
            Next J
        End If
        If (K <= 0) Or (K > mvarNumJcts) Then
            Exit Sub
        End If

        For J = K + 1 To mvarNumJcts
            mvarJctTags(J - 1) = mvarJctTags(J)
            mvarJctIndices(J - 1) = mvarJctIndices(J)
        Next

        mvarNumJcts = mvarNumJcts - 1
        ReDim Preserve mvarJctTags(mvarNumJcts)
        ReDim Preserve mvarJctIndices(mvarNumJcts)
        Changed = True
    End Sub

    ''' <summary>
    ''' Looks up each stored tag's current object index. It must run after adds, and before
    ''' PipeIndex/JctIndex or BuildNFPAFlowPipeList depend on indices.
    ''' </summary>
    Public Sub SetObjectIndices()
        Dim I As Integer

        For I = 1 To NumJcts
            mvarJctIndices(I) = JctIndexFromTag(JctTag(I))
        Next I
        For I = 1 To NumPipes
            mvarPipeIndices(I) = PipeIndexFromTag(PipeTag(I))
        Next I
    End Sub

    Private Sub Class_Initialize_Renamed()
        GroupType = grouptypeEnum.grouptypeGeneral
        mvarNumCostTypeJctIndex = 0
        mvarChanged = False
        ' -1 means no fluid type, the same value ParseData stores for an absent or invalid one.
        mvarFluidType = -1
        Apply = False
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Matches by tag, not by object index, by scanning the sorted tags in a linear pass.
    ''' </summary>
    Public Function IsPipeInGroup(ByVal PipeTag As Integer) As Boolean
        Dim i As Integer

        For i = 1 To NumPipes
            If PipeTag = mvarPipeTags(i) Then
                Return True
            End If
        Next i

        Return False

    End Function

    ''' <summary>
    ''' Result pipe indices go in PipeArray(1..NumPipes). ErrFlag 1 means the group has no
    ''' qualifying junction. ErrFlag 2 means a path has no in-group pipe or branches into more than
    ''' one. ErrFlag 3 means the paths do not all end at the same junction.
    ''' </summary>
    Public Sub BuildNFPAFlowPipeList(ByRef NumPipes As Integer, ByRef PipeArray() As Integer, ByRef ErrFlag As Integer)
        Dim SprayPipeList As List(Of Integer)()
        Dim SprayListJctIndex() As Integer
        Dim SprayListDistance() As Single
        Dim SprayListDone() As Boolean
        Dim UpPipeIndex() As Integer
        Dim CommonJctIndex As Integer
        Dim NotFinished As Boolean
        Dim SprayData As Boolean
        Dim Pos As Integer
        Dim SprayPos As Integer
        Dim JctIndex As Integer
        Dim PipeIndex As Integer
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim JctPipesInGroup() As Integer
        Dim JctPipesInGroupIndex() As Integer
        Dim NumJctPipesInGroup As Integer
        Dim MaxDistance As Single
        Dim MaxDistanceSprayPos As Integer
        Dim PipeIsInList() As Boolean

        ' Both arrays are indexed directly by global pipe or junction index, so they are sized to
        ' the largest index.
        ReDim SprayPipeList(MaxPipeIndex)

        ReDim UpPipeIndex(MaxJctIndex)

        NumPipes = 0
        SprayPos = 0
        ReDim PipeArray(0)

        'find number of sprays and populate list
        CommonJctIndex = 0

        For Pos = 1 To mvarNumJcts
            JctIndex = JctIndexFromTag(mvarJctTags(Pos))
            If JctIndex > 0 Then
                ' Only group junctions of type 16 with SpecialCondition 0 become path starting
                ' points. Their list position J is their ID from here on.
                If (JctObj(JctIndex).JctType = 16) And (JctObj(JctIndex).SpecialCondition = 0) Then
                    SprayPos += 1
                    ReDim Preserve SprayListJctIndex(SprayPos), SprayListDistance(SprayPos), SprayListDone(SprayPos)
                    SprayListJctIndex(SprayPos) = JctIndex
                    SprayListDistance(SprayPos) = 0
                    SprayListDone(SprayPos) = False

                End If

            End If
        Next Pos

        If SprayPos = 0 Then
            ErrFlag = 1
            Exit Sub
        End If


        'loop starts from last sprayhead and the follows all paths of hydraulic flow completely the spray heads on the list 
        'perfoming backtracks
        For I = 1 To MaxPipeIndex
            ' Each pipe gets its own list of the spray IDs whose upstream path passes through it.
            ' The list count is used later to detect branches joining.
            SprayPipeList(I) = New List(Of Integer)
        Next I

        For J = 1 To SprayPos
            JctIndex = SprayListJctIndex(J)

            K = 0
            SprayData = False
            ' One pass per junction on this spray's path, moving upstream until no further group
            ' pipe leaves the current junction.
            Do Until SprayData
                NumJctPipesInGroup = 0
                For I = 1 To JctObj(JctIndex).NumberOfPipes
                    ' A junction pipe counts only when its signed index is positive and its tag
                    ' belongs to this group. The walk then continues to that pipe's upstream
                    ' junction.
                    If (JctObj(JctIndex).PipeIndexSigned(I) > 0) And (IsPipeInGroup(Math.Abs(JctObj(JctIndex).PipeNumber(I)))) Then
                        'With this JctObj the outPipe that belongs to a group to be evaluated.
                        'In the case that more than one outPipe meets the condition the request has changed.
                        NumJctPipesInGroup += 1
                        K = JctObj(JctIndex).PipeIndex(I)

                        ' Records spray J as flowing through pipe K. UpPipeIndex stores the one
                        ' pipe leaving this junction upstream, and a shared junction always gets
                        ' the same value.
                        SprayPipeList(K).Add(J)
                        UpPipeIndex(JctIndex) = K


                    End If
                Next I

                ' End of this path. K = 0 means the spray junction itself had no group pipe (error
                ' 2). Otherwise the end junction must match the one earlier sprays reached, and
                ' the first spray sets it.
                If NumJctPipesInGroup = 0 Then
                    SprayData = True
                    If K > 0 Then
                        JctIndex = PipeObj(K).UpstreamJctIndex
                        If (JctIndex <> CommonJctIndex) And (CommonJctIndex > 0) Then
                            ErrFlag = 3
                            Exit Sub
                        Else
                            CommonJctIndex = JctIndex
                        End If
                    Else
                        ErrFlag = 2
                        Exit Sub
                    End If
                ElseIf NumJctPipesInGroup > 1 Then
                    ErrFlag = 2
                    Exit Sub
                End If

                If Not SprayData Then
                    ' Distance is the sum of LengthTotalFeet of each pipe walked. Example: pipes
                    ' of 12 and 8 feet give 20.
                    SprayListDistance(J) = SprayListDistance(J) + PipeObj(K).LengthTotalFeet
                    JctIndex = PipeObj(K).UpstreamJctIndex
                End If


            Loop

        Next J


        'sort in decreasing order the list of sprays using the distance and select the first

        MaxDistance = 0
        ' Finds the spray with the largest distance. With equal distances the first one listed
        ' wins, because the test is strictly greater.
        For Pos = 1 To SprayPos
            If SprayListDistance(Pos) > MaxDistance Then
                MaxDistanceSprayPos = Pos
                MaxDistance = SprayListDistance(Pos)
            End If
        Next Pos

        ' The recursion starts from the farthest spray and stops at the common junction, so the
        ' pipes that junction connects are not added.
        AddSprayPipesToListRecursive(NumPipes, PipeArray, SprayPos, SprayListJctIndex, SprayListDistance, SprayListDone, SprayPipeList, UpPipeIndex, MaxDistanceSprayPos, CommonJctIndex)
    End Sub

    ''' <summary>
    ''' Adds this spray's pipes going upstream until EndingJunctionIndex. Where other unfinished
    ''' sprays join, it first recurses into them, stopping at the join, before adding the shared
    ''' pipe. Example: A (30 ft) and B (10 ft) meet at X above the common junction: A's pipes, then
    ''' B's pipes up to X, then the pipe above X.
    ''' </summary>
    Private Sub AddSprayPipesToListRecursive(ByRef NumPipes As Integer,
                                              ByRef PipeArray() As Integer,
                                              ByVal NumSpraysInList As Integer,
                                              ByVal SprayListJctIndex() As Integer,
                                              ByRef SprayListDistance() As Single,
                                              ByRef SprayListDone() As Boolean,
                                              ByRef SprayListIDFlowingTroughPipe As List(Of Integer)(),
                                              ByVal UpPipeIndex() As Integer,
                                                ByVal StartingSprayListID As Integer,
                                                ByVal EndingJunctionIndex As Integer)
        Dim Filled As Boolean
        Dim Pos As Integer
        Dim SprayPos As Integer
        Dim InsertPos As Integer
        Dim HF2List As List(Of Integer)

        Dim JctIndex As Integer
        Dim SubSprayListID As Integer
        Dim SprayQty As Integer
        Dim SprayListID() As Integer
        Dim HFDistance() As Single
        Dim m As Integer

        HF2List = New List(Of Integer)

        JctIndex = SprayListJctIndex(StartingSprayListID)
        ' Marking the spray done before walking keeps it from being started again when a later
        ' join lists it.
        SprayListDone(StartingSprayListID) = True

        ' A spray that sits on the end junction adds no pipes.
        If JctIndex = EndingJunctionIndex Then
            'Don't add pipes to array.
        Else
            NumPipes += 1
            ReDim Preserve PipeArray(NumPipes)
            PipeArray(NumPipes) = UpPipeIndex(JctIndex)
            ' HF2List holds the sprays flowing through the current pipe. It is compared with the
            ' next pipe upstream to see whether another branch joins.
            HF2List = SprayListIDFlowingTroughPipe(UpPipeIndex(JctIndex))

            Filled = False
            Do Until Filled

                JctIndex = PipeObj(UpPipeIndex(JctIndex)).UpstreamJctIndex

                If JctIndex = EndingJunctionIndex Then
                    Exit Do
                End If

                ' The same spray count means no branch joins here, so the next pipe just continues
                ' the current run.
                If HF2List.Count = SprayListIDFlowingTroughPipe(UpPipeIndex(JctIndex)).Count Then
                    NumPipes += 1
                    ReDim Preserve PipeArray(NumPipes)
                    PipeArray(NumPipes) = UpPipeIndex(JctIndex)
                Else
                    'new check with the common spray head..

                    SprayQty = 0
                    ' Gathers sprays in the upstream pipe that are neither in the current run nor
                    ' finished. These are the branches that join at this junction.
                    For Pos = 0 To SprayListIDFlowingTroughPipe(UpPipeIndex(JctIndex)).Count - 1
                        SubSprayListID = SprayListIDFlowingTroughPipe(UpPipeIndex(JctIndex))(Pos)

                        If HF2List.Contains(SubSprayListID) = False Then
                            If SprayListDone(SubSprayListID) = False Then

                                'New spray head.

                                SprayQty += 1
                                ReDim Preserve SprayListID(SprayQty), HFDistance(SprayQty)

                                ' Insertion sort by distance, largest first. Example: [25,12] plus
                                ' 18: 12 < 18 moves up, 25 ≥ 18 stops the loop, 18 goes in slot 2
                                ' → [25,18,12].
                                InsertPos = 1
                                For SprayPos = SprayQty - 1 To 1 Step -1
                                    If HFDistance(SprayPos) < SprayListDistance(SubSprayListID) Then
                                        SprayListID(SprayPos + 1) = SprayListID(SprayPos)
                                        HFDistance(SprayPos + 1) = HFDistance(SprayPos)
                                    Else
                                        InsertPos = SprayPos + 1
                                        Exit For
                                    End If
                                Next SprayPos
                                SprayListID(InsertPos) = SubSprayListID
                                HFDistance(InsertPos) = SprayListDistance(SubSprayListID)

                            End If
                        End If
                    Next Pos

                    For m = 1 To SprayQty
                        ' Checked again because an earlier recursive call in this loop may already
                        ' have finished this spray.
                        If SprayListDone(SprayListID(m)) = False Then
                            ' The current junction is the end point of the recursion, so each
                            ' branch adds only its own pipes up to the join.
                            AddSprayPipesToListRecursive(NumPipes, PipeArray, NumSpraysInList, SprayListJctIndex, SprayListDistance, SprayListDone, SprayListIDFlowingTroughPipe, UpPipeIndex, SprayListID(m), JctIndex)
                        End If

                    Next

                    ' The shared pipe above the join is added after all joining branches, so it
                    ' always comes after them in PipeArray.
                    NumPipes += 1
                    ReDim Preserve PipeArray(NumPipes)
                    PipeArray(NumPipes) = UpPipeIndex(JctIndex)

                End If

                ' A junction with no recorded upstream pipe ends the walk, even if the end
                ' junction has not been reached.
                If UpPipeIndex(JctIndex) = 0 Then
                    Exit Do
                Else
                    HF2List = SprayListIDFlowingTroughPipe(UpPipeIndex(JctIndex))

                End If
            Loop
        End If
    End Sub
End Class
