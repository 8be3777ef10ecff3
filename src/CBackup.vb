''' <summary>
''' The backup copy of objects being edited (ObjectBackup).
''' </summary>
Public Class CBackup
End Class
