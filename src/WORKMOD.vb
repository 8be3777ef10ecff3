''' <summary>
''' The model in the workspace: its objects and a new project.
''' </summary>
Public Module WORKMOD

    Public Sub InitializeProjectObjects()
        ReDim PipeObj(0)
        PipeObj(0) = New CPipe
        ReDim JctObj(0)
        JctObj(0) = New CJctCommon
    End Sub

    ''' <summary>
    ''' An empty "Untitled" model.
    ''' </summary>
    Public Sub SetupNewProject()
        InitializeProjectObjects()
        ProjectName = "Untitled"
        ProjectDir = CurDir()
        ModelSavedFlag = True
        FORMMDI.Text = AFTAppName & " - " & ProjectName
    End Sub

End Module
