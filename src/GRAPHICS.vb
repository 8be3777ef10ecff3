''' <summary>
''' Drawing of the workspace and the Visual Report.
''' </summary>
Public Module GRAPHICS

    ''' <summary>The Visual Report's settings: for each image the number of pipe and junction parameters shown.</summary>
    Public Class CVisualOutput
        Public MaxVRImages As Integer
        Public NumPipeParams(10) As Integer
        Public NumJctParams(10) As Integer
        Public CurrentVRImage As Integer = 1
        Public AutoRefresh As Boolean = True
    End Class

    Public VisualOutput As New CVisualOutput

    ''' <summary>Set when the model's drawing must be redrawn.</summary>
    Public GraphicsChange As Boolean

    ''' <summary>Takes the results off the Visual Report: no parameters are shown until chosen again.</summary>
    Public Sub ClearVR()
        For i As Integer = 0 To UBound(VisualOutput.NumPipeParams)
            VisualOutput.NumPipeParams(i) = 0
            VisualOutput.NumJctParams(i) = 0
        Next
        VisualOutput.CurrentVRImage = 1
        If FORMVisual IsNot Nothing Then FORMVisual.Invalidate(True)
    End Sub

    ''' <summary>Redraws the Visual Report with the current results.</summary>
    Public Sub RefreshVRGraphics()
        If FORMVisual IsNot Nothing Then FORMVisual.Invalidate(True)
    End Sub

    ''' <summary>
    ''' Clears the results a run left: the Output window's lists and tables (ClearOutput), the
    ''' Visual Report (ClearVisual) and the model's "there is output" state.
    ''' </summary>
    Public Sub ClearOutputWindows(ByVal ResetSolver As Boolean, ByVal ClearOutput As Boolean, ByVal ClearGraph As Boolean, ByVal ClearVisual As Boolean, ByVal Quiet As Boolean)
        COMPDATA.OutputData.IsThereOutput = False
        If ClearOutput And FORMOutput IsNot Nothing Then FORMOutput.ClearFormOutputCtrls(0)
        If ClearVisual Then ClearVR()
        GraphicsChange = True
    End Sub

End Module
