''' <summary>
''' The pipe enums of GlobalMod: which diameter of a pipe is meant, and the pipe ends.
''' </summary>
Partial Public Module GlobalMod

    ''' <summary>
    ''' Which of a pipe's diameters is meant: as entered, as the solver uses it (after sizing),
    ''' and the solver's flow diameter (the hydraulic diameter of a non-round pipe).
    ''' </summary>
    Public Enum diaChangeEnum
        diaInput = 0
        diaSolver = 1
        diaSolverReduced = 2
    End Enum

    ''' <summary>
    ''' The ends of a pipe as the per-end output arrays of CPipe index them.
    ''' </summary>
    Public Enum PipeEndEnum
        UpstreamPipeEnd = 1
        DownstreamPipeEnd = 2
        fromNode = 1
        toNode = 2
        pipeendInput = 1
    End Enum

End Module
