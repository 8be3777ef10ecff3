''' <summary>
''' The goals and variables of goal seek and control. The feature is off in this program, so
''' the manager holds none and every setup check passes.
''' </summary>
Public Class CGSCManager
    Public ReadOnly Property NumGoals() As Integer
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property NumVariables() As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>Goals and variables are read late-bound by the goal seek output.</summary>
    Public Function GoalObj(ByVal Index As Integer) As Object
        Return Nothing
    End Function

    Public Function VariableObj(ByVal Index As Integer) As Object
        Return Nothing
    End Function

    Public Function NumAppliedGoals(ByVal CountLinked As Boolean) As Integer
        Return 0
    End Function

    Public Function NumAppliedVariables(ByVal CountLinked As Boolean) As Integer
        Return 0
    End Function

    Public Function NumAppliedUniqueVariables(ByVal CountLinked As Boolean) As Integer
        Return 0
    End Function

    Public Function SetupSolver(ByRef Messages As String) As Boolean
        Messages = ""
        Return True
    End Function

    Public Function CheckVariablesAndGoals(ByRef Messages As String) As Boolean
        Messages = ""
        Return True
    End Function

    Public Sub SetupBoundsSolver()
    End Sub

    Public Sub InitializeGoals()
    End Sub

    Public Sub UpdateFinalValues()
    End Sub

    Public Sub ClearAllUnusedTags()
    End Sub
End Class
