''' <summary>
''' The quantities of the Valve Summary table (the index into COMPDATA.ValveSumOutputParams that
''' GetValveSumOutputVars is asked for), and the junction output quantity outDataPV.
''' </summary>
Public Enum OutputDataTypeEnum
    outDataMdot = 1
    outDataDP = 2
    outDataDPWH = 3
    outDataPinStag = 4
    outDataPoutStag = 5
    outDataDiaFin = 6
    outDataKactual = 7
    outDataKactualWH = 8
    outDataKvact = 9
    outDataAreaFrac = 10
    outDataKvactWH = 11
    outDataDavg = 12
    outDataDEq = 13
    outDataDia = 14
    outDataVolStpCum = 15
    outDataMassStpCum = 16
    outDataFP = 17
    outDataFR = 18
    outDataRe = 19
    ''' <summary>Junction output parameter 64, the ambient pressure at the inlet.</summary>
    outDataPV = 64
End Enum
