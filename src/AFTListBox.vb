''' <summary>
''' The program's list box.
''' </summary>
Public Class AFTListBox
    Inherits ListBox

    ''' <summary>
    ''' Adds a line. ItemValue is the number a line may stand for (-1 for none); the lists that
    ''' use this so far keep none.
    ''' </summary>
    Public Sub AFTListAdd(ByVal Text As String, Optional ByVal ItemValue As Integer = -1)
        Items.Add(Text)
    End Sub

End Class
