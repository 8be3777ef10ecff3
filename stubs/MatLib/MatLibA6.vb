' Stand-in for the COM matrix library the solver creates as SolveMod.MatLibTest (MatLibArrow6.MatLibA6).
' The program only reads VerInfo, to check that library and program carry the same version.
Namespace MatLibArrow6

    Public Class MatLibA6

        ' 1 = major, 2 = minor, 3 = build of this assembly's version (the program's version too).
        Public Function VerInfo(ByVal Index As Integer) As Integer
            Dim V As Version = GetType(MatLibA6).Assembly.GetName().Version
            Select Case Index
                Case 1 : Return V.Major
                Case 2 : Return V.Minor
                Case 3 : Return V.Build
            End Select
            Return 0
        End Function

    End Class

End Namespace
