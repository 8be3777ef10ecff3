''' <summary>
''' The Tag numbers of the Output window's tabs that are not tables of a junction type (those
''' are 0 and up; see the pipe and junction tab code of SolveMod).
''' </summary>
Public Enum OutputFormID
    Pipe_OptimOutput = -4
End Enum
