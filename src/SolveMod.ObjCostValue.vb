' Returns one pipe or junction cost, read from the indexed transient output file when
' TransFileIndex is positive and from the in-memory objects otherwise, and returns zero for costs
' not above a special-output threshold.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod

    ''' <summary>
    ''' PipeCostType matters only for pipes: at its default it picks the pipe cost report, and any
    ''' other value picks the added-loss cost report.
    ''' </summary>
    Function GetObjCostValue(ByRef TransFileIndex As Integer, ByRef ObjType As objtypesEnum, ByRef ObjIndex As Integer, _
         ByRef CostType As optobjCostTypeEnum, _
        Optional ByRef PipeCostType As objtypesEnum = objtypesEnum.objtypePipe) As Single

        ' Stays 0 for object types other than pipe or junction.
        Dim cost As Single

        'NOTES: If the values are from the transient file then we need to get the data 
        'from that object, otherwise it is from global storage of most recent data at that time.
        If TransFileIndex > 0 Then
            Select Case ObjType
                Case objtypesEnum.objtypePipe
                    If PipeCostType = objtypesEnum.objtypePipe Then
                        cost = MSOutputTransFile(TransFileIndex).GetSingleValue(TransObjTypeEnum.TransObjTypePipeCostReport, _
                                  ObjIndex, CommonNumbers.CInteger(CostType, False), 0, -1, "None", True, 0)
                    Else
                        cost = MSOutputTransFile(TransFileIndex).GetSingleValue(TransObjTypeEnum.TransObjTypeAddLossCostReport, _
                                ObjIndex, CommonNumbers.CInteger(CostType, False), 0, -1, "None", True, 0)

                    End If

                Case objtypesEnum.objtypeJct
                    cost = MSOutputTransFile(TransFileIndex).GetSingleValue(TransObjTypeEnum.TransObjTypeJctCostReport, _
                           ObjIndex, CommonNumbers.CInteger(CostType, False), 0, -1, "None", True, 0)
            End Select
        Else
            Select Case ObjType
                Case objtypesEnum.objtypePipe
                    cost = PipeObj(ObjIndex).GetCostForType(CostType, PipeCostType)
                Case objtypesEnum.objtypeJct
                    cost = JctObj(ObjIndex).GetCostForType(CostType)
            End Select
        End If

        ' A cost equal to or below GetSpecialOutputFlags(0, True) is returned as 0.
        If cost > GetSpecialOutputFlags(0, True) Then
            GetObjCostValue = cost
        Else
            GetObjCostValue = 0
        End If

    End Function
End Module
