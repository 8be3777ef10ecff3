' The matrix library object of SolveMod that the start checks, until SolveMod.vb joins the build
' with the solver (its declaration there then takes over and this file goes).
Partial Module SolveMod
    Public MatLibTest As New MatLibArrow6.MatLibA6
End Module
