Partial Public Class MDI_Form

    ''' <summary>The main window's file dialogs (the design-requirement Load... and Save... commands use them).</summary>
    Friend CMDialogOpen As New OpenFileDialog
    Friend CMDialogSave As New SaveFileDialog

End Class
