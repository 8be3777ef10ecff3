''' <summary>
''' The program's combo box.
''' </summary>
Public Class AFTComboBox
    Inherits ComboBox
End Class
