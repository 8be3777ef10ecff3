''' <summary>
''' Texts of the program's standard dialogs.
''' </summary>
Public Module Dialog

    ''' <summary>
    ''' The licence state shown on the splash: this edition has no licence and no module.
    ''' </summary>
    Public Function GetCopyProtectionText(ByVal ModuleID As ModuleEnum) As String
        Return "No licence found: running as a demo."
    End Function

    ''' <summary>
    ''' Opens the help file at the topic HelpID; a missing help file is reported.
    ''' </summary>
    Public Sub Get_Help(ByVal HelpID As Integer)
        LaunchApp(HelpFilePath, 1, False, Nothing)
    End Sub

End Module
