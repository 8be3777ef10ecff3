''' <summary>
''' The Output window's parameters: which are shown and in what order.
''' </summary>
Public Module OUTPUT

    ''' <summary>For each object type (0 pipes, 1 junctions) the parameter shown in each column.</summary>
    Public OutputParameterOrder(1) As List(Of Integer)

    ''' <summary>
    ''' Creates the empty parameter lists of a new model; they fill as parameters are chosen.
    ''' </summary>
    Public Sub SetUpOutputParamObjects()
        For ObjType As Integer = 0 To 1
            OutputParameterOrder(ObjType) = New List(Of Integer)
        Next
    End Sub

End Module
