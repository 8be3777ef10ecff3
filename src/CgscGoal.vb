''' <summary>
''' A goal of goal seek and control (off in this program).
''' </summary>
Public Class CgscGoal
    Public Apply As Boolean

    ''' <summary>
    ''' True when the goal was met; otherwise Warning tells why.
    ''' </summary>
    Public Function CheckGoalResult(ByRef Warning As String) As Boolean
        Warning = ""
        Return True
    End Function
End Class
