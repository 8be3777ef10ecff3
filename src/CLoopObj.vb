''' <summary>
''' A closed loop of solver legs, with the end point (1 or 2) at which each leg starts when the
''' loop is walked in its direction.
''' </summary>
Public Class CLoopObj

    ''' <summary>How the pressures of an isolated loop are fixed; NotIsolated for a loop with more boundaries.</summary>
    Public Enum looptypeEnum
        looptypeNotIsolated = 0
        looptypeNoPressure = 1
        looptypeSetPressure = 2
        looptypeCalcPressure = 3
    End Enum

    Public LoopType As looptypeEnum
    ''' <summary>The (last found) junction of the loop that has a pressure boundary.</summary>
    Public PressureJctIndex As Integer
    Private mvarLegs As New List(Of Integer)
    Private mvarStartingEndpoints As New List(Of Integer)

    Public ReadOnly Property NumLegs() As Integer
        Get
            Return mvarLegs.Count
        End Get
    End Property

    ''' <summary>The solver leg at position Index (1 to NumLegs).</summary>
    Default Public ReadOnly Property LegIndex(ByVal Index As Integer) As Integer
        Get
            Return mvarLegs(Index - 1)
        End Get
    End Property

    Public ReadOnly Property StartingEndpoint(ByVal Index As Integer) As Integer
        Get
            Return mvarStartingEndpoints(Index - 1)
        End Get
    End Property

    Public Sub AddLeg(ByVal LegIndex As Integer, ByVal StartingEndpoint As Integer)
        mvarLegs.Add(LegIndex)
        mvarStartingEndpoints.Add(StartingEndpoint)
    End Sub

    ''' <summary>The position of leg LegIndex in the loop, 0 when the loop does not hold it.</summary>
    Public Function LegPositionInLoop(ByVal LegIndex As Integer) As Integer
        Return mvarLegs.IndexOf(LegIndex) + 1
    End Function

    ''' <summary>True when Legs(1 to NumberOfLegs) are the same legs as this loop's, in any order.</summary>
    Public Function CheckLoop(ByVal NumberOfLegs As Integer, ByVal Legs() As Integer) As Boolean
        Dim i As Integer
        If NumberOfLegs <> mvarLegs.Count Then Return False
        For i = 1 To NumberOfLegs
            If Not mvarLegs.Contains(Legs(i)) Then Return False
        Next
        Return True
    End Function

    Public Sub dbgPrintLoopInfo(Optional ByVal IncludeFullLegInfo As Boolean = False)
        Dim i As Integer
        Debug.WriteLine("Loop type " & CInt(LoopType) & ", pressure junction " & PressureJctIndex)
        For i = 1 To NumLegs
            Debug.WriteLine("  Leg " & LegIndex(i) & If(IncludeFullLegInfo, " from end " & StartingEndpoint(i), ""))
        Next
    End Sub

End Class
