''' <summary>
''' Relief valve data kinds (JReliefValve.VariableDataType).
''' </summary>
Public Class CRelief

    Public Enum variableDataTypeEnum
        Flow = 0
        Pressure = 1
    End Enum

End Class
