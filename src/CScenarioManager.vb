''' <summary>
''' The model's scenarios. A new model has the one base scenario; the multi-scenario output
''' settings say which scenarios' results are shown side by side (none beyond the current one
''' unless chosen).
''' </summary>
Public Class CScenarioManager

    Public Enum outscenDispCurrentEnum
        outscenDispCurrentNone = 0
        outscenDispCurrentFirst = 1
        outscenDispCurrentBoth = 2
    End Enum

    Public Enum outscenNameEnum
        outscenNameShort = 0
        outscenNameFull = 1
    End Enum

    ''' <summary>One scenario: its name, its path in the scenario tree and its output file.</summary>
    Public Class CScenario
        Public Name As String = "Base Scenario"
        Public FullPath As String = "Base Scenario"
        Public IncludeInBatchFile As Boolean
        Public ScenarioOutputFileName As String = ""
        Public TransientOutputFileNameFullPath As String = ""

        ''' <summary>Archived results are not kept in this program: RecIndex -1 tells the caller no line was found.</summary>
        Public Sub GetArchiveLineForTag(ByVal ObjType As Integer, ByVal Section As Integer, ByVal Tag As Integer, ByRef RecString As String, ByRef RecIndex As Integer)
            RecString = ""
            RecIndex = -1
        End Sub

        Public Sub UpdateCurrentScenarioSettings(ByVal UpdateAll As Boolean)
        End Sub

        Public Sub UnarchiveGSCVariableData(ByVal Source As Integer)
        End Sub

        Public Sub UnarchiveGSCGoalData(ByVal Source As Integer)
        End Sub
    End Class

    Public Scenario As New List(Of CScenario) From {Nothing, New CScenario}
    Public CurrentNumber As Integer = 1
    Public CurrentPathName As String = "Base Scenario"
    Public MSOutputNameFormat As Integer = outscenNameEnum.outscenNameShort
    Public MSOutputDispCurrent As Integer = outscenDispCurrentEnum.outscenDispCurrentFirst
    Public NumMSOutputScenarios As Integer
    Public MSOutputScenarioIndex() As Integer = {0}
    Public MSOutputScenarioColor() As Color = {Color.White}
    Public MSOutputScenarioError() As Integer = {0, 0}

    Public ReadOnly Property NumScenarios() As Integer
        Get
            Return Scenario.Count - 1
        End Get
    End Property

    Public ReadOnly Property ActiveScenario() As CScenario
        Get
            Return Scenario(CurrentNumber)
        End Get
    End Property

    ''' <summary>The scenario whose path is PathName (0 when none).</summary>
    Public Function GetScenarioIndex(ByVal PathName As String) As Integer
        For i As Integer = 1 To NumScenarios
            If String.Equals(Scenario(i).FullPath, PathName, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return 0
    End Function

    ''' <summary>The position of a scenario in the multi-scenario output list (0 when not listed).</summary>
    Public Function GetMSOutputScenarioOrderNumber(ByVal ScenarioNumber As Integer) As Integer
        For j As Integer = 1 To NumMSOutputScenarios
            If MSOutputScenarioIndex(j) = ScenarioNumber Then Return j
        Next
        Return 0
    End Function

    Public Sub ClearBatchFlag()
        For i As Integer = 1 To NumScenarios
            Scenario(i).IncludeInBatchFile = False
        Next
    End Sub

    ''' <summary>Makes the scenario at PathName current.</summary>
    Public Sub LoadNewScenario(ByVal PathName As String, ByVal SaveCurrent As Boolean)
        Dim i As Integer = GetScenarioIndex(PathName)
        If i > 0 Then CurrentNumber = i
        CurrentPathName = ActiveScenario.FullPath
    End Sub

    ''' <summary>Results of other scenarios are not archived in this program.</summary>
    Public ReadOnly Property DoesCurrentHaveDataAvailable() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub ArchiveOutput(ByVal Quiet As Boolean)
    End Sub

    Public Sub UnarchiveOutput(ByVal Source As Integer, Optional ByVal SpecialOnly As Boolean = False)
    End Sub

End Class
