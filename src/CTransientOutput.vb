''' <summary>
''' The transient output file of a run (TransOutFile). Transient runs are off in this program, so
''' no file is ever written or opened: FileIsOpen stays False and readers get no values, which
''' the callers treat as "no saved results".
''' </summary>
Public Class CTransientOutput

    Public FileIsOpen As Boolean
    Public ScenarioIndexForFile As Integer

    Public Sub CreateAndOpenFile()
    End Sub

    Public Sub OpenFile(ByVal NewFile As Boolean, ByVal ScenarioIndex As Integer, ByVal ReadOnlyAccess As Boolean)
        ScenarioIndexForFile = ScenarioIndex
    End Sub

    Public Sub CloseFile(ByVal KeepOpenForReading As Boolean)
        FileIsOpen = False
    End Sub

    Public Sub CloseAndDeleteFile()
        FileIsOpen = False
    End Sub

    Public Sub WriteCurrentOutput()
    End Sub

    Public Sub WriteCostReportData()
    End Sub

    Public Sub UpdateTankOutput(ByVal TimeStepIndex As Integer)
    End Sub

    ''' <summary>Compares a compared scenario's file with the current transient settings; with no file there is none to compare.</summary>
    Public Function CheckMultiScenFile(ByVal TotalTimeSteps As Integer, ByVal Frequency As Integer, ByVal StartTimeSeconds As Double, ByVal TimeStepSeconds As Double) As COMPDATA.MultiScenErrorEnum
        If Not FileIsOpen Then Return COMPDATA.MultiScenErrorEnum.multiscenerrorNoOutputFile
        Return COMPDATA.MultiScenErrorEnum.multiscenerrorNone
    End Function

    ''' <summary>The object's index in the file (0: not in the file).</summary>
    Public Function GetObjIndexFromTag(ByVal ObjType As Integer, ByVal Tag As Integer) As Integer
        Return 0
    End Function

    Public Function GetSingleValue(ByVal ObjType As Integer, ByVal ObjIndex As Integer, ByVal OutType As Integer, ByVal SubIndex As Single, ByVal TimeStep As Integer, ByVal Units As String, ByVal ConvertUnits As Boolean, ByVal Extra As Integer) As Double
        Return 0
    End Function

    Public Function GetMaxMinValue(ByVal ObjType As Integer, ByVal ObjIndex As Integer, ByVal OutType As Integer, ByVal MinMaxFlag As Integer, ByVal ConvertUnits As Boolean, ByVal SubIndex As Single,
                                   ByVal StartStep As Integer, ByVal EndStep As Integer, ByVal TimeOfMaxMin As Double, ByVal Units As String, ByVal AllSteps As Boolean) As Double
        Return 0
    End Function

End Class
