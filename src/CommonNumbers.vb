''' <summary>
''' Number helpers shared by the whole program.
''' </summary>
Module CommonNumbers

    Public Function Sqrt(ByVal x As Double) As Double
        Return Math.Sqrt(x)
    End Function

End Module
