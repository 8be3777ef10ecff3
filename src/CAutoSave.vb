''' <summary>
''' Automatic saving of the model (AutoSaveObj); off until the user turns it on.
''' </summary>
Public Class CAutoSave
End Class
