''' <summary>
''' The editor of user loss items (the Editor button of the pipe fittings and losses window). No
''' code of the editor is in the program, so the button that opens it is hidden.
''' </summary>
Friend Class AddLossEditForm
    Inherits Form
End Class
