''' <summary>
''' String services of the program (StringObj).
''' </summary>
Public Class clsString
End Class
