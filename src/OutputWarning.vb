''' <summary>
''' The levels of OutputForm.WarningLevel. The level only rises during one output (see
''' OutputForm.WarningLevel): 1 notes, 2 warnings, 3 critical warnings (the lists turn red),
''' 4 results that are not a valid solution.
''' </summary>
Public Module OutputWarning

    Public Const FORM_OUTPUT_WARNING_1ST_STEP As Integer = 1
    Public Const FORM_OUTPUT_WARNING_2ND_STEP As Integer = 2
    Public Const FORM_OUTPUT_WARNING_3RD_STEP As Integer = 3
    Public Const FORM_OUTPUT_WARNING_4TH_STEP As Integer = 4

    Public Enum eWarningLevel
        Yellow = FORM_OUTPUT_WARNING_2ND_STEP
        Red = FORM_OUTPUT_WARNING_3RD_STEP
    End Enum

End Module
