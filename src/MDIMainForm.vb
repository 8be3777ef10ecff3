''' <summary>
''' The main window's chart and print targets.
''' </summary>
Public Class MDIMainForm
    Public Enum MainChartEnum
        WindowSummaryPrint = 0
    End Enum
End Class
