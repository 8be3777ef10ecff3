' Stand-in for the ASME steam-table library behind FLUID. The library is not available here: every
' call returns no values and a nonzero error number, which the callers report as a steam-table error.
Public Module ASME97

    ' Error number meaning "the steam-table library is not available" (not the range codes 3 and 4).
    Private Const NotAvailable As Integer = 99

    Public Sub CalcASME97Props(ByVal KnownType1 As Integer, ByVal Known1 As Double, ByVal Units1 As String,
                               ByVal KnownType2 As Integer, ByVal Known2 As Double, ByVal Units2 As String,
                               ByVal NumProps As Integer, ByRef PropTypes() As Integer, ByRef PropValues() As Double,
                               ByVal AllowPhase As Integer, ByRef ErrorNum As Integer)
        ErrorNum = NotAvailable
    End Sub

End Module
