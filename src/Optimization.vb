''' <summary>
''' Automated sizing: the design-requirement managers for pipes, compressors, control valves and
''' junctions.
''' </summary>
Public Module Optimization
    Public PipeConstraints As CConstraintManager
    Public PumpConstraints As CConstraintManager
    Public CVConstraints As CConstraintManager
    Public JctConstraints As CConstraintManager
End Module
