''' <summary>
''' The main window's file dialogs (model files and the other files the program opens and saves).
''' </summary>
Partial Public Class MDI_Form

    Friend CMDialogOpen As New OpenFileDialog
    Friend CMDialogSave As New SaveFileDialog

End Class
