''' <summary>
''' What a control valve controls (ControlType).
''' </summary>
Public Enum VALVECONTROL
    PressureControl = 0
    FlowControl = 1
End Enum
