''' <summary>
''' The transient output file of a run (TransOutFile).
''' </summary>
Public Class CTransientOutput
End Class
