''' <summary>
''' A solver leg: a chain of pipes joined by junctions that pass the whole flow on. It runs from
''' its first junction (JctIndex(0)) through pipe 1, junction 1, pipe 2, ... to its last junction
''' (JctIndex(NumJcts)); a pipe run against its own direction is kept with a negative index.
''' </summary>
Public Class CLegObject

    ''' <summary>
    ''' How the leg's flow is found. Below legtypeSummed (4) the flow is unknown or follows from
    ''' other legs; from 4 up it is known; from legtypeClosed (8) up the leg carries no flow.
    ''' </summary>
    Public Enum legtypeEnum
        legtypeVariable = 0
        legTypePipe = 0
        legtypeDependent = 1
        legtypeIndependent = 1
        legtypeDependentIndirect = 2
        legtypeDependentDirect = 3
        legtypeSummed = 4
        legtypeKnown = 4
        legtypeSet = 5
        legtypeSetExternal = 6
        legtypeSetInternal = 7
        legtypeClosed = 8
        legPlaceholder = 8
        legtypeTopping = 9
    End Enum

    ''' <summary>
    ''' The order in which leg flows are settled; a leg fed by others takes the lowest group of
    ''' its feeders, so leggroupUnknown is the largest. Summed and dependent legs are settled with
    ''' the variable ones (ReCalcFlowGroups from leggroupDependent to leggroupInflow).
    ''' </summary>
    Public Enum leggroupEnum
        leggroupClosed = 0
        leggroupSummed = 1
        leggroupSetExternal = 2
        leggroupDependent = 1
        leggroupVariable = 3
        leggroupInflow = 3
        leggroupOutflow = 4
        leggroupUnknown = 5
    End Enum

    Public Enum LegDoneStatusEnum
        legdonestatusNotDone = 0
        legdonestatusDone = -1
    End Enum

    ''' <summary>ChokeStatus values: 2 and up is choked.</summary>
    Public Enum ChokeStatusEnum
        NotChoked = 0
        CalculatedChoked = 2
    End Enum

    Public LegType As legtypeEnum
    Public FlowGroup As leggroupEnum
    ''' <summary>Flow in lbm/sec, positive from the first junction to the last.</summary>
    Public FlowLeg As Double
    Public FlowLegUserUnits As Double
    Public RLeg As Double
    Public RLegChoke As Double
    Public ChokeStatus As Integer
    Public CriticalPressureStatus As Integer
    Public LegDoneStatus As Integer
    Public IsAPumpInLeg As Boolean
    Public PumpDPArray As Double
    Public CompressorDPArray As Double
    Public JetPumpDPArray As Double
    Public LegDP_Hydro As Double
    Public AddedTYPressureInLeg As Double

    Private mvarPipeIndexSigned(0) As Integer
    Private mvarPipeNumber(0) As Integer
    Private mvarJctIndex(0) As Integer
    Private mvarJctNumber(0) As Integer
    Private mvarNumPipes As Integer
    Private mvarNumJcts As Integer

    Public ReadOnly Property NumPipes() As Integer
        Get
            Return mvarNumPipes
        End Get
    End Property

    ''' <summary>The number of junctions after the leg's pipes (the first junction not counted).</summary>
    Public ReadOnly Property NumJcts() As Integer
        Get
            Return mvarNumJcts
        End Get
    End Property

    ''' <summary>Adds a pipe at the leg's end; a negative index means the leg runs against the pipe.</summary>
    Public Sub AddPipe(ByVal PipeNumber As Integer, ByVal PipeIndexSigned As Integer)
        mvarNumPipes = mvarNumPipes + 1
        ReDim Preserve mvarPipeIndexSigned(mvarNumPipes)
        ReDim Preserve mvarPipeNumber(mvarNumPipes)
        mvarPipeIndexSigned(mvarNumPipes) = PipeIndexSigned
        mvarPipeNumber(mvarNumPipes) = PipeNumber
    End Sub

    ''' <summary>
    ''' Adds a junction: with PreviousPipeIndex 0 it is the leg's first junction, otherwise the one
    ''' reached through that pipe.
    ''' </summary>
    Public Sub AddJct(ByVal JctNumber As Integer, ByVal JctIndex As Integer, ByVal PreviousPipeIndex As Integer)
        If PreviousPipeIndex = 0 Then
            mvarJctIndex(0) = JctIndex
            mvarJctNumber(0) = JctNumber
        Else
            mvarNumJcts = mvarNumJcts + 1
            ReDim Preserve mvarJctIndex(mvarNumJcts)
            ReDim Preserve mvarJctNumber(mvarNumJcts)
            mvarJctIndex(mvarNumJcts) = JctIndex
            mvarJctNumber(mvarNumJcts) = JctNumber
        End If
    End Sub

    Public Sub ReinitializeLeg()
        ReDim mvarPipeIndexSigned(0)
        ReDim mvarPipeNumber(0)
        ReDim mvarJctIndex(0)
        ReDim mvarJctNumber(0)
        mvarNumPipes = 0
        mvarNumJcts = 0
        LegType = legtypeEnum.legtypeVariable
        FlowGroup = leggroupEnum.leggroupVariable
        FlowLeg = 0
        FlowLegUserUnits = 0
        RLeg = 0
        RLegChoke = 0
        ChokeStatus = 0
        CriticalPressureStatus = 0
        LegDoneStatus = 0
        IsAPumpInLeg = False
        PumpDPArray = 0
        CompressorDPArray = 0
        JetPumpDPArray = 0
        LegDP_Hydro = 0
        AddedTYPressureInLeg = 0
    End Sub

    ''' <summary>Turns the leg around: the last junction becomes the first and every pipe changes sign.</summary>
    Public Sub ReverseLeg()
        Dim i As Integer
        Dim Pipes(mvarNumPipes), Numbers(mvarNumPipes) As Integer
        For i = 1 To mvarNumPipes
            Pipes(i) = -mvarPipeIndexSigned(mvarNumPipes + 1 - i)
            Numbers(i) = mvarPipeNumber(mvarNumPipes + 1 - i)
        Next
        mvarPipeIndexSigned = Pipes
        mvarPipeNumber = Numbers
        Array.Reverse(mvarJctIndex)
        Array.Reverse(mvarJctNumber)
        FlowLeg = -FlowLeg
        FlowLegUserUnits = -FlowLegUserUnits
    End Sub

    Public Function PipeIndexSigned(ByVal Index As Integer) As Integer
        If Index < 1 Or Index > mvarNumPipes Then Return 0
        Return mvarPipeIndexSigned(Index)
    End Function

    ''' <summary>+1 when the leg runs along pipe PipeIndex (sign ignored), -1 against it, 0 when the pipe is not in the leg.</summary>
    Default Public ReadOnly Property PipeSignInLeg(ByVal PipeIndex As Integer) As Integer
        Get
            Return Math.Sign(PipeIndexSigned(LocationInLeg(PipeIndex)))
        End Get
    End Property

    Public Function PipeIndex(ByVal Index As Integer) As Integer
        Return Math.Abs(PipeIndexSigned(Index))
    End Function

    Public Function get_PipeIndex(ByVal Index As Integer) As Integer
        Return PipeIndex(Index)
    End Function

    Public Function LastPipeIndex(Optional ByVal Signed As Boolean = False) As Integer
        If Signed Then Return PipeIndexSigned(mvarNumPipes)
        Return PipeIndex(mvarNumPipes)
    End Function

    Public Function get_LastPipeIndex(Optional ByVal Signed As Boolean = False) As Integer
        Return LastPipeIndex(Signed)
    End Function

    ''' <summary>Junction 0 is the leg's first; junction k (1 to NumJcts) follows pipe k.</summary>
    Public Function JctIndex(ByVal Index As Integer) As Integer
        If Index < 0 Or Index > mvarNumJcts Then Return 0
        Return mvarJctIndex(Index)
    End Function

    Public ReadOnly Property FirstJctIndex() As Integer
        Get
            Return mvarJctIndex(0)
        End Get
    End Property

    Public ReadOnly Property LastJctIndex() As Integer
        Get
            If mvarNumJcts = 0 Then Return 0
            Return mvarJctIndex(mvarNumJcts)
        End Get
    End Property

    ''' <summary>End point 1 is the first junction, 2 the last.</summary>
    Public Function JctIndexAtEndPoint(ByVal EndPoint As Integer) As Integer
        If EndPoint = 1 Then Return FirstJctIndex
        Return LastJctIndex
    End Function

    Public Function GetOtherJctIndex(ByVal JctIndex As Integer) As Integer
        If JctIndex = FirstJctIndex Then Return LastJctIndex
        Return FirstJctIndex
    End Function

    ''' <summary>The position (1 to NumPipes) of pipe PipeIndex in the leg, 0 if it is not there.</summary>
    Public Function LocationInLeg(ByVal PipeIndex As Integer) As Integer
        Dim i As Integer
        For i = 1 To mvarNumPipes
            If Math.Abs(mvarPipeIndexSigned(i)) = Math.Abs(PipeIndex) Then Return i
        Next
        Return 0
    End Function

    ''' <summary>The fraction of the leg's length from its start to the end of its Index-th pipe.</summary>
    Public Function PercentLengthAlongLeg(ByVal Index As Integer) As Double
        Dim i As Integer
        Dim Part, Total As Double
        For i = 1 To mvarNumPipes
            Total = Total + PipeObj(PipeIndex(i)).LengthTotalFeet
            If i <= Index Then Part = Total
        Next
        If Total <= 0 Then Return 0
        Return Part / Total
    End Function

    ''' <summary>Pressure the leg adds from its first junction to its last (pumps and compressors).</summary>
    Public ReadOnly Property dPAddLeg() As Double
        Get
            Return PumpDPArray + CompressorDPArray + JetPumpDPArray
        End Get
    End Property

    Public ReadOnly Property ChokedPipesInLegLeg() As Boolean
        Get
            Dim i As Integer
            For i = 1 To mvarNumPipes
                If PipeObj(PipeIndex(i)).ChokeStatus >= ChokeStatusEnum.CalculatedChoked Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' CriticalPressureStatus 1 when the leg is choked but the pressure at its exit junction is
    ''' at or above the static pressure at the exit of its exit pipe (the flow is no longer held
    ''' by the choke), else 0.
    ''' </summary>
    Public Sub SetCriticalPressureStatus()
        Dim ExitPipe, ExitEnd, ExitJct As Integer
        Dim Jct As Object
        CriticalPressureStatus = 0
        If ChokeStatus < ChokeStatusEnum.CalculatedChoked Or mvarNumPipes = 0 Then Exit Sub
        If FlowLeg >= 0 Then
            ExitPipe = PipeIndexSigned(mvarNumPipes)
            ExitJct = LastJctIndex
        Else
            ExitPipe = -PipeIndexSigned(1)
            ExitJct = FirstJctIndex
        End If
        ExitEnd = If(ExitPipe > 0, 2, 1)
        If ExitJct = 0 Then Exit Sub
        Jct = JctObj(ExitJct)
        If Jct.OutputPressureStag >= PipeObj(Math.Abs(ExitPipe)).OutputPressureStatic(ExitEnd) Then CriticalPressureStatus = 1
    End Sub

    Private Function ObjList() As String
        Dim i As Integer
        Dim Result As String = "J" & mvarJctNumber(0)
        For i = 1 To mvarNumPipes
            Result = Result & " P" & mvarPipeNumber(i) & If(mvarPipeIndexSigned(i) < 0, "(-)", "")
            If i <= mvarNumJcts Then Result = Result & " J" & mvarJctNumber(i)
        Next
        Return Result
    End Function

    ''' <summary>Writes the leg's pipes and junctions to the debug output, and with SendToGenDebugFile to the debug file.</summary>
    Public Sub dbgPrintObjList(ByVal SendToGenDebugFile As Boolean)
        Debug.WriteLine(ObjList())
        If SendToGenDebugFile Then CommonFiles.WriteDebugLineToFile(ObjList(), 0, "", 1, 0)
    End Sub

    Public Sub dbgPrintObjsInLeg()
        Debug.WriteLine(ObjList() & "  type " & CInt(LegType) & ", group " & CInt(FlowGroup) & ", flow " & FlowLeg)
    End Sub

End Class
