''' <summary>
''' The main window's file dialogs (model files and the other files the program opens and saves)
''' and its model file commands.
''' </summary>
Partial Public Class MDI_Form

    Friend CMDialogOpen As New OpenFileDialog
    Friend CMDialogSave As New SaveFileDialog

    ''' <summary>File, Open...</summary>
    Friend Sub MNU_FileOpen()
        READMOD.OpenProjectDialog()
    End Sub

    ''' <summary>File, Save</summary>
    Friend Sub MNU_FileSave()
        Dim Saved As Boolean
        WRITEMOD.SaveProjectDialog(Saved)
    End Sub

    ''' <summary>File, Save As...</summary>
    Friend Sub MNU_FileSaveAs()
        Dim Cancelled As Boolean
        WRITEMOD.SaveProjectAsDialog(Cancelled)
    End Sub

End Class
