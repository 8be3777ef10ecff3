''' <summary>
''' One of the program's files (PathObj): its folder and name.
''' </summary>
Public Class CPath
    Public Path As String
    Public FileName As String

    Public Sub New(ByVal folder As String, ByVal name As String)
        Path = folder
        FileName = name
    End Sub

    Public ReadOnly Property FileNameAndPath() As String
        Get
            Return IO.Path.Combine(Path, FileName)
        End Get
    End Property

    ''' <summary>The folder the file is in.</summary>
    Public ReadOnly Property CurrentPath() As String
        Get
            Return Path
        End Get
    End Property
End Class
