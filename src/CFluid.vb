''' <summary>
''' A fluid of the model.
''' </summary>
Public Class CFluid
End Class
