''' <summary>
''' The batch run window: which outputs each batch run saves.
''' </summary>
Public Class BatchManagerForm
    Inherits Form

    Public WithEvents CHK_File As New CheckBox With {.Text = "Save output file", .AutoSize = True, .Location = New Point(12, 12)}
    Public WithEvents CHK_PDFFile As New CheckBox With {.Text = "Save PDF file", .AutoSize = True, .Location = New Point(12, 40)}

    Public Sub New()
        Text = "Batch Run"
        ClientSize = New Size(260, 80)
        Controls.Add(CHK_File)
        Controls.Add(CHK_PDFFile)
    End Sub
End Class
