''' <summary>
''' The model in the workspace: its objects and a new project.
''' </summary>
Public Module WORKMOD

    Public Sub InitializeProjectObjects()
        ReDim PipeObj(0)
        PipeObj(0) = New CPipe
        ReDim JctObj(0)
        JctObj(0) = New CJctCommon
        MaxPipeIndex = 0
        MaxJctIndex = 0
        ReDim NumberOfComponentTypes(29)
        WkspGroups.ClearAllGroups()
    End Sub

    ''' <summary>
    ''' An empty "Untitled" model with the settings a new model gets; the old model's results are cleared.
    ''' </summary>
    Public Sub SetupNewProject()
        InitializeProjectObjects()
        COMPDATA.SetNewModelDefaults()
        ProjectName = "Untitled"
        ProjectDir = CurDir()
        ProjectPathName = ""
        ModelSavedFlag = True
        GRAPHICS.ClearOutputWindows(True, True, True, True, True)
        FORMMDI.Text = AFTAppName & " - " & ProjectName
    End Sub

    ''' <summary>Drops the model's pipes and junctions.</summary>
    Public Sub ClearModelObjects()
        InitializeProjectObjects()
        GRAPHICS.GraphicsChange = True
    End Sub

    ''' <summary>The index of the junction numbered Tag (0 when there is none).</summary>
    Public Function JctIndexFromTag(ByVal Tag As Integer) As Integer
        If JctObj Is Nothing Then Return 0
        For i As Integer = 1 To UBound(JctObj)
            If JctObj(i) IsNot Nothing AndAlso JctObj(i).Number = Tag Then Return i
        Next
        Return 0
    End Function

    ''' <summary>The index of the pipe numbered Tag, its sign aside (0 when there is none).</summary>
    Public Function PipeIndexFromTag(ByVal Tag As Integer) As Integer
        If PipeObj Is Nothing Then Return 0
        For i As Integer = 1 To UBound(PipeObj)
            If PipeObj(i) IsNot Nothing AndAlso PipeObj(i).Number = Math.Abs(Tag) Then Return i
        Next
        Return 0
    End Function

    ''' <summary>The text of a file dialog's or file operation's error number, for messages.</summary>
    Public Function CMDialogErrorCheck(ByVal ErrNumber As Integer) As String
        Return "Error " & ErrNumber & ": " & ErrorToString(ErrNumber)
    End Function

End Module
