Partial Module SOLVMOD2

    ''' <summary>
    ''' Iterates the inlet Mach number of an isothermal pipe until its relative change is below 1e-6
    ''' or the local iteration limit is passed; T1, To_Local, P1, M1, Z1 and CP1 are returned ByRef.
    ''' </summary>
    Private Sub IsothermalPipeInlet(ByRef Pipe As Integer, ByRef T1 As Double, ByRef Po_Local As Double, ByRef To_Local As Double, ByRef mdot1 As Double, ByRef P1 As Double, ByRef M1 As Double, ByRef Z1 As Double, ByRef Rg As Double, ByRef CP1 As Single, ByRef GAMMA As Double)

        Dim CompFirst, CompLast, Error_Local As Double
        Dim Iterations As Long
        Dim ErrorAllowable As Double = 0.000001
        Dim AutoDetectEntry As Integer
        Dim StepFlag As Double

        'Set up stagnation temperature at the inlet of a pipe
        'This will be used to calculate upstream flow for a pipe feed
        'More complex models will have heat loss over the length of the pipe
        T1 = PipeObj(Pipe).AmbientTemperatureDegR
        ' The stagnation temperature starts equal to the ambient static temperature and TStag
        ' refines it on each pass.
        To_Local = T1

        AutoDetectEntry = -1

        Iterations = 0
        'Now calculate the compressible static pressure, gas constant, and Mach number
        Do
            Iterations += 1
            CompFirst = M1
            'Note the use of stagnation enthalpy here is ok for isothermal flows as the
            'velocity in the pipe is assumed to be zero and kinetic energy is ignored.
            P1 = PStatic(Pipe, Po_Local, M1, GAMMA, Rg, To_Local, T1, -1)
            To_Local = TStag(Pipe, T1, P1, M1, GAMMA, Rg, To_Local)
            Z1 = Z(Pipe, P1, T1, Z1)
            ' On a property error the sub leaves before CP1 is set, so CP1 keeps whatever the
            ' caller passed in.
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                Exit Sub
            End If

            ' The previous Mach feeds PStatic, so the M1 passed in is the starting guess and the
            ' converged value goes back to the caller through ByRef.
            M1 = M_Trans(F_Trans(Po_Local, To_Local, mdot1, PipeObj(Pipe).Area(GlobalMod.diaChangeEnum.diaSolverReduced)), Z1, GAMMA, Rg)
            ' A zero Mach would make the relative error divide by zero, so the loop stops at once
            ' and CP1 is still computed from the last P1.
            If M1 = 0 Then Exit Do
            Error_Local = Math.Abs((M1 - CompFirst) / M1)
            'Allow auto detection from here if error is small enough
            If Error_Local < ErrorAllowable * 100 And AutoDetectLocal = -1 Then
                DetectLocalIteration(-Pipe, "Mach Number", 315, Error_Local, ErrorAllowable, AutoDetectEntry, StepFlag)
                If SolverError <= -5 Then
                    Exit Sub
                End If
                If AutoDetectEntry = AutoDetectEntryEnum.AUTO_ENTRY_SAVED Then
                    Exit Do
                End If
            End If

        Loop Until Error_Local < ErrorAllowable Or Iterations > COMPDATA.SolutionData.Max_Local_Iterations

        ' CP is taken once, after the loop, from the final T1 and P1.
        CP1 = CP_Arrow(Pipe, T1, P1)
        ' Iterations only exceeds the limit when the loop ran out without meeting the tolerance,
        ' so only unconverged cases are reported.
        If Iterations > COMPDATA.SolutionData.Max_Local_Iterations Then
            SetLocalIterationStrings(-Pipe, "Mach Number", 215, Error_Local, ErrorAllowable)
        End If

    End Sub

    ''' <summary>
    ''' Any junction type not listed below returns True, because the result is set before the
    ''' Select.
    ''' </summary>
    Public Function IsSourceJctStagnation(ByRef jct As Integer) As Boolean
        IsSourceJctStagnation = True
        Select Case JctObj(jct).JctType
            Case JunctionType.BRANCH
                IsSourceJctStagnation = True
            Case JunctionType.MASS_FLOWSOLVED
                IsSourceJctStagnation = False
            Case JunctionType.PRESSURE_SOLVED
                ' A zero stagnation flag makes a pressure-solved junction count as a stagnation
                ' source.
                If JctObj(jct).JPresKnown.Stagnation = 0 Then
                    IsSourceJctStagnation = True
                Else
                    IsSourceJctStagnation = False
                End If
            Case JunctionType.BOUNDARY_NODE
                IsSourceJctStagnation = True
        End Select
    End Function

    Private Function JctDynEnthalpy(ByRef JctIndex As Integer, ByRef Direction As String) As Single
        Dim SolvePipeEP As Integer
        Dim JctGamma, MachSonic, Rho, JctP, JctT, JctZ, JctRg As Double
        Dim JctMach, MwTemp, VolumeFlow As Single
        Dim Veloc As Single
        Dim SegIndex As Integer
        Dim PipeIndex As Integer
        Dim WMz As Double 'The Mach * Sonic Velocity multiplied z * R
        Dim LoopCount As Integer
        Dim Jct As CJctCommon

        Jct = JctObj(JctIndex)
        If Jct.JctType = JunctionType.BOUNDARY_NODE Then
            JctDynEnthalpy = 0.0
            Exit Function
        ElseIf Jct.JctType = JunctionType.PRESSURE_SOLVED Then
            'Check for choked flow in the specified pipe
            PipeIndex = Jct.PipeIndex(1)
            If PipeObj(PipeIndex).ChokeStatus = ChokeParams.CHOKED_REGULAR And IsFlowIntoJct(JctIndex, PipeIndex) Then
                JctDynEnthalpy = 0.0
                Exit Function
            End If
        ElseIf Jct.NumberOfPipes > 2 Then
            JctDynEnthalpy = AverageJunctionDynamicEnthalpy(JctIndex)
            Exit Function
        End If

        JctGamma = 0.0
        JctMach = 0.0
        VolumeFlow = 0.0
        'This routine is valid for a junction with only one pipe attached
        'where flow is forced to the static pressure boundary condition of the junction
        If Jct.NumberOfPipes = 1 Then
            'Get the properties at the pipe's endpoint
            PipeIndex = Jct.PipeIndex(1)
            SolvePipeEP = FindPipeEndpoint(PipeIndex, JctIndex)

            With PipeObj(PipeIndex)

                JctMach = .OutputMachNumber(SolvePipeEP)
                JctGamma = .OutputGamma(SolvePipeEP)
                VolumeFlow = Math.Abs(.OutputFlowPipe)
                JctZ = .OutputZ(SolvePipeEP)

            End With

        Else
            For LoopCount = 1 To Jct.NumberOfPipes
                PipeIndex = Jct.PipeIndexSigned(LoopCount)

                ' Direction must be exactly "Inlet" or "Outlet"; any other string, or no pipe with
                ' the matching sign, leaves VolumeFlow at zero and the result at zero.
                If Direction = "Inlet" And PipeIndex > 0 Then
                    SolvePipeEP = FindPipeEndpoint(PipeIndex, JctIndex)
                    With PipeObj(PipeIndex)
                        JctMach = .OutputMachNumber(SolvePipeEP)
                        JctGamma = .OutputGamma(SolvePipeEP)
                        VolumeFlow = Math.Abs(.OutputFlowPipe)
                        JctZ = .OutputZ(SolvePipeEP)
                    End With
                    Exit For
                ElseIf Direction = "Outlet" And PipeIndex < 0 Then
                    PipeIndex = Math.Abs(PipeIndex)
                    SolvePipeEP = FindPipeEndpoint(PipeIndex, JctIndex)
                    With PipeObj(PipeIndex)
                        JctMach = .OutputMachNumber(SolvePipeEP)
                        JctGamma = .OutputGamma(SolvePipeEP)
                        VolumeFlow = Math.Abs(.OutputFlowPipe)
                        JctZ = .OutputZ(SolvePipeEP)
                    End With
                    Exit For
                End If
            Next LoopCount
        End If

        If VolumeFlow <> 0 Then
            'Calculate velocity using the pipe's gas constant and static temperature
            GetPandTStatic(PipeIndex, Jct.OutputPressureStag, Jct.OutputTemperatureStag, JctMach, JctGamma, JctRg, JctP, JctT, -1)
            JctRg = Jct.OutputRg
            ' The sonic speed always uses the first attached pipe's index, even when the loop
            ' above chose another pipe.
            MachSonic = a_sonic(Jct.PipeIndex(1), JctT, JctP, JctZ, JctGamma, JctRg)
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                ' Leaving here on a property error returns the Single default of zero.
                Exit Function
            End If
            ' Zero Mach or zero sonic speed gives zero. Example: Mach 0.5 at a sonic speed of 1000
            ' gives 500, and 0.5 x 500^2 / 25036.849 is about 4.99.
            JctDynEnthalpy = (0.5 * (JctMach * MachSonic) ^ 2 / 25036.849038259825)

        Else
            JctDynEnthalpy = 0.0
        End If
    End Function

    ''' <summary>
    ''' Dynamic pressure at a junction from the flow-weighted Mach of its pipes; zero for boundary
    ''' nodes, choked inflow at a pressure-solved junction, or no flow.
    ''' </summary>
    Public Function AverageJunctionDynamicPressure(ByRef JctIndex As Integer) As Single
        Dim JctP As Double
        Dim SegIndex As Integer
        Dim PipeIndex As Integer
        Dim PipeGamma, PipeMach As Double
        Dim VolumeFlow As Single
        Dim count As Integer
        Dim Jct As CJctCommon
        Dim Velocity, WMz, JctAvgGamma, JctMach As Single

        count = 0
        JctAvgGamma = 0.0
        Velocity = 0.0
        VolumeFlow = 0.0

        Jct = JctObj(JctIndex)

        'Coded to properly determine dynamic pressure for a negative consident balance
        'If a consident balance routine is developed, then this code may not be properly configured
        'to determine the dynamic pressure
        If Jct.JctType = JunctionType.BOUNDARY_NODE Then
            AverageJunctionDynamicPressure = 0.0
            Exit Function
        ElseIf Jct.JctType = JunctionType.PRESSURE_SOLVED Then
            'Check for choked flow in the specified pipe
            PipeIndex = Jct.PipeIndex(1)
            If PipeObj(PipeIndex).ChokeStatus = ChokeParams.CHOKED_REGULAR And IsFlowIntoJct(JctIndex, PipeIndex) Then
                AverageJunctionDynamicPressure = 0.0
                Exit Function
            End If
        End If

        'This routine is valid for a junction with only one pipe attached
        'where flow is forced to the static pressure boundary condition of the junction
        If Jct.NumberOfPipes = 1 Then
            'Get the properties at the pipe's endpoint
            If Jct.PipeIndex(1) <> 0 Then
                PipeIndex = Jct.PipeIndex(1)
            ElseIf Jct.PipeIndex(2) <> 0 Then
                PipeIndex = Jct.PipeIndex(2)
            End If
            SegIndex = FindPipeEndpoint(PipeIndex, JctIndex)

            With PipeObj(PipeIndex)

                Velocity = Math.Abs(.OutputMachNumber(SegIndex) * .OutputFlowPipe)
                JctAvgGamma = .OutputGamma(SegIndex)
                VolumeFlow = Math.Abs(.OutputFlowPipe)

            End With
        ElseIf Jct.NumberOfPipes = 2 Then
            ' Only the order with the first pipe entering and the second leaving is taken here;
            ' the reverse order is left to the fallback below.
            If Jct.PipeIndexSigned(1) > 0 And Jct.PipeIndexSigned(2) < 0 Then
                'Get the properties at the pipe's endpoint
                If Jct.PipeIndexSigned(1) > 0 Then
                    PipeIndex = Jct.PipeIndex(1)
                ElseIf Jct.PipeIndexSigned(2) > 0 Then
                    PipeIndex = Jct.PipeIndex(2)
                End If
                SegIndex = FindPipeEndpoint(PipeIndex, JctIndex)

                With PipeObj(PipeIndex)

                    Velocity = Math.Abs(.OutputMachNumber(SegIndex) * .OutputFlowPipe)
                    JctAvgGamma = .OutputGamma(SegIndex)
                    VolumeFlow = Math.Abs(.OutputFlowPipe)

                End With
            End If
        End If

        ' VolumeFlow is still zero when the two-pipe order check failed or the single pipe has no
        ' flow, so those cases fall back to summing over every attached pipe.
        If Jct.NumberOfPipes > 2 Or VolumeFlow = 0 Then
            'Coding for junctions with more than two pipes attached or undefined condition
            For count = 1 To Jct.NumberOfPipes
                PipeIndex = Jct.PipeIndex(count)
                SegIndex = FindPipeEndpoint(PipeIndex, JctIndex)
                With PipeObj(PipeIndex)
                    Velocity += Math.Abs(.OutputMachNumber(SegIndex) * .OutputFlowPipe)
                    JctAvgGamma += .OutputGamma(SegIndex)
                    VolumeFlow += Math.Abs(.OutputFlowPipe)
                End With
            Next count
            JctAvgGamma /= Jct.NumberOfPipes
        End If

        If VolumeFlow <> 0 Then
            ' JctMach is the flow-weighted Mach, the sum of |Mach x flow| over the sum of |flow|.
            ' For flows 10 and 30 at Mach 0.2 and 0.4 this gives (2 + 12) / 40 = 0.35.
            JctMach = Velocity / VolumeFlow

            ' Dynamic pressure is the junction stagnation pressure minus the static pressure
            ' PStatic returns at the averaged Mach and gamma.
            AverageJunctionDynamicPressure = Jct.OutputPressureStag - PStatic(-1, Jct.OutputPressureStag, JctMach, JctAvgGamma, JctP, JctP, JctP, -1)
        Else
            AverageJunctionDynamicPressure = 0.0
        End If

    End Function

    ''' <summary>
    ''' Same selection and weighting as the dynamic pressure, giving stagnation minus static
    ''' temperature at the junction.
    ''' </summary>
    Private Function AverageJunctionDynamicTemperature(ByRef JctIndex As Integer) As Single
        Dim SegIndex As Integer
        Dim PipeIndex As Integer
        Dim PipeGamma, PipeMach As Double
        Dim VolumeFlow As Single
        Dim count As Integer
        Dim Jct As CJctCommon
        Dim Velocity, JctMach, WMz, JctAvgGamma As Single
        Dim JctRg As Double

        count = 0
        JctAvgGamma = 0.0
        Velocity = 0.0
        VolumeFlow = 0.0

        Jct = JctObj(JctIndex)

        'Coded to properly determine dynamic pressure for a negative consident balance
        'If a consident balance routine is developed, then this code may not be properly configured
        'to determine the dynamic pressure
        If Jct.JctType = JunctionType.BOUNDARY_NODE Then
            AverageJunctionDynamicTemperature = 0.0
            Exit Function
        ElseIf Jct.JctType = JunctionType.PRESSURE_SOLVED Then
            'Check for choked flow in the specified pipe
            PipeIndex = Jct.PipeIndex(1)
            If PipeObj(PipeIndex).ChokeStatus = ChokeParams.CHOKED_REGULAR And IsFlowIntoJct(JctIndex, PipeIndex) Then
                AverageJunctionDynamicTemperature = 0.0
                Exit Function
            End If
        End If

        'This routine is valid for a junction with only one pipe attached
        'where flow is forced to the static pressure boundary condition of the junction
        If Jct.NumberOfPipes = 1 Then
            'Get the properties at the pipe's endpoint
            If Jct.PipeIndex(1) <> 0 Then
                PipeIndex = Jct.PipeIndex(1)
            ElseIf Jct.PipeIndex(2) <> 0 Then
                PipeIndex = Jct.PipeIndex(2)
            End If
            SegIndex = FindPipeEndpoint(PipeIndex, JctIndex)

            With PipeObj(PipeIndex)

                Velocity = Math.Abs(.OutputMachNumber(SegIndex) * .OutputFlowPipe)
                JctAvgGamma = .OutputGamma(SegIndex)
                JctRg = .OutputRg(SegIndex)
                VolumeFlow = Math.Abs(.OutputFlowPipe)

            End With
        ElseIf Jct.NumberOfPipes = 2 Then
            If Jct.PipeIndexSigned(1) > 0 And Jct.PipeIndexSigned(2) < 0 Then
                'Get the properties at the pipe's endpoint
                If Jct.PipeIndexSigned(1) > 0 Then
                    PipeIndex = Jct.PipeIndex(1)
                ElseIf Jct.PipeIndexSigned(2) > 0 Then
                    PipeIndex = Jct.PipeIndex(2)
                End If
                SegIndex = FindPipeEndpoint(PipeIndex, JctIndex)

                With PipeObj(PipeIndex)

                    Velocity = Math.Abs(.OutputMachNumber(SegIndex) * .OutputFlowPipe)
                    JctAvgGamma = .OutputGamma(SegIndex)
                    JctRg = PipeObj(PipeIndex).OutputRg(SegIndex)
                    VolumeFlow = Math.Abs(.OutputFlowPipe)

                End With
            End If
        End If

        If Jct.NumberOfPipes > 2 Or VolumeFlow = 0 Then
            'Coding for junctions with more than two pipes attached or undefined condition
            For count = 1 To Jct.NumberOfPipes
                PipeIndex = Jct.PipeIndex(count)
                SegIndex = FindPipeEndpoint(PipeIndex, JctIndex)
                With PipeObj(PipeIndex)
                    Velocity += Math.Abs(.OutputMachNumber(SegIndex) * .OutputFlowPipe)
                    JctAvgGamma += .OutputGamma(SegIndex)
                    ' Rg is overwritten on each pass, so the last pipe's value is used rather than
                    ' an average, and PipeIndex also ends on the last pipe for TStatic.
                    JctRg = .OutputRg(SegIndex)
                    VolumeFlow += Math.Abs(.OutputFlowPipe)
                End With
            Next count
            JctAvgGamma /= Jct.NumberOfPipes
        End If

        If VolumeFlow <> 0 Then
            JctMach = Velocity / VolumeFlow

            'Temperatures have to be coded differently for a junction with an initial negative consident balance. 
            'Since assuming that the temperature is static, it can be calculated with the junction's static pressure
            'rather than its stagnation pressure
            AverageJunctionDynamicTemperature = Jct.OutputTemperatureStag - TStatic(PipeIndex, Jct.OutputTemperatureStag, Jct.OutputPressureStag, JctMach, JctAvgGamma, JctRg, -1)
        Else
            AverageJunctionDynamicTemperature = 0.0
        End If
    End Function

    ''' <summary>
    ''' Same selection and weighting as the dynamic pressure, with gamma and Z averaged over the
    ''' pipe count in the fallback case.
    ''' </summary>
    Private Function AverageJunctionDynamicEnthalpy(ByRef JctIndex As Integer) As Single
        Dim JctP, JctT, JctZ, JctRg As Double
        Dim SegIndex As Integer
        Dim PipeIndex As Integer
        Dim PipeGamma, PipeMach, PipeZ As Double
        Dim VolumeFlow As Single
        Dim count As Integer
        Dim WMz, JctGamma, MachSonic As Double
        Dim Jct As CJctCommon
        Dim Velocity, VelocityType, JctMach As Single

        count = 0
        JctGamma = 0.0
        PipeZ = 0.0
        Velocity = 0.0
        VolumeFlow = 0.0

        Jct = JctObj(JctIndex)

        'Coded to properly determine dynamic pressure for a negative consident balance
        'If a consident balance routine is developed, then this code may not be properly configured
        'to determine the dynamic pressure
        If Jct.JctType = JunctionType.BOUNDARY_NODE Then
            AverageJunctionDynamicEnthalpy = 0.0
            Exit Function
        ElseIf Jct.JctType = JunctionType.PRESSURE_SOLVED Then
            'Check for choked flow in the specified pipe
            PipeIndex = Jct.PipeIndex(1)
            If PipeObj(PipeIndex).ChokeStatus = ChokeParams.CHOKED_REGULAR And IsFlowIntoJct(JctIndex, PipeIndex) Then
                AverageJunctionDynamicEnthalpy = 0.0
                Exit Function
            End If
        End If

        'This routine is valid for a junction with only one pipe attached
        'where flow is forced to the static pressure boundary condition of the junction
        If Jct.NumberOfPipes = 1 Then
            'Get the properties at the pipe's endpoint
            If Jct.PipeIndex(1) <> 0 Then
                PipeIndex = Jct.PipeIndex(1)
            ElseIf Jct.PipeIndex(2) <> 0 Then
                PipeIndex = Jct.PipeIndex(2)
            End If
            SegIndex = FindPipeEndpoint(PipeIndex, JctIndex)

            With PipeObj(PipeIndex)

                Velocity = Math.Abs(.OutputMachNumber(SegIndex) * .OutputFlowPipe)
                JctGamma = .OutputGamma(SegIndex)
                PipeZ = .OutputZ(SegIndex)
                VolumeFlow = Math.Abs(.OutputFlowPipe)

            End With
        ElseIf Jct.NumberOfPipes = 2 Then
            If Jct.PipeIndexSigned(1) > 0 And Jct.PipeIndexSigned(2) < 0 Then
                'Get the properties at the pipe's endpoint
                If Jct.PipeIndexSigned(1) > 0 Then
                    PipeIndex = Jct.PipeIndex(1)
                ElseIf Jct.PipeIndexSigned(2) > 0 Then
                    PipeIndex = Jct.PipeIndex(2)
                End If
                SegIndex = FindPipeEndpoint(PipeIndex, JctIndex)

                With PipeObj(PipeIndex)

                    Velocity = Math.Abs(.OutputMachNumber(SegIndex) * .OutputFlowPipe)
                    JctGamma = .OutputGamma(SegIndex)
                    PipeZ = .OutputZ(SegIndex)
                    VolumeFlow = Math.Abs(.OutputFlowPipe)

                End With
            End If
        End If

        If Jct.NumberOfPipes > 2 Or VolumeFlow = 0 Then
            'Coding for junctions with more than two pipes attached or undefined condition
            For count = 1 To Jct.NumberOfPipes
                PipeIndex = Jct.PipeIndex(count)
                SegIndex = FindPipeEndpoint(PipeIndex, JctIndex)
                With PipeObj(PipeIndex)
                    Velocity += Math.Abs(.OutputMachNumber(SegIndex) * .OutputFlowPipe)
                    JctGamma += .OutputGamma(SegIndex)
                    PipeZ += .OutputZ(SegIndex)
                    VolumeFlow += Math.Abs(.OutputFlowPipe)
                End With
            Next count
            JctGamma /= Jct.NumberOfPipes
            PipeZ /= Jct.NumberOfPipes
        End If

        If VolumeFlow <> 0 Then
            JctMach = Velocity / VolumeFlow

            'Static temperature and pressure are used here due to the junction result possibly a negative concident balance
            GetPandTStatic(PipeIndex, Jct.OutputPressureStag, Jct.OutputTemperatureStag, JctMach, JctGamma, JctRg, JctP, JctT, -1)
            JctRg = Jct.OutputRg
            MachSonic = a_sonic(Jct.PipeIndex(1), JctT, JctP, PipeZ, JctGamma, JctRg)
            If SolverError = SolverErrorEnum.STMCALC_ERROR Then
                Exit Function
            End If

            AverageJunctionDynamicEnthalpy = (0.5 * (JctMach * MachSonic) ^ 2 / 25036.849038259825)
        Else
            AverageJunctionDynamicEnthalpy = 0.0
        End If
    End Function


    ''' <summary>
    ''' Single- or two-pipe dynamic temperature; more than two pipes go to the averaging routine
    ''' unless the junction is pressure-solved.
    ''' </summary>
    Public Function JctDynTemperature(ByRef JctIndex As Integer, ByRef Direction As String) As Single
        Dim SolvePipeEP As Integer
        Dim JctMach As Single
        Dim MwT, Rho, JctP, JctT, JctRg As Double
        Dim JctGamma, VolumeFlow As Single
        Dim Veloc As Single
        Dim SegIndex As Integer
        Dim PipeIndex As Integer
        Dim WMz As Double 'The Mach * Sonic Velocity multiplied z * R
        Dim LoopCount As Integer
        Dim Jct As CJctCommon

        Jct = JctObj(JctIndex)
        If Jct.JctType = JunctionType.BOUNDARY_NODE Then
            JctDynTemperature = 0.0
            Exit Function
        ElseIf Jct.JctType = JunctionType.PRESSURE_SOLVED Then
            'Check for choked flow in the specified pipe
            PipeIndex = Jct.PipeIndex(1)
            If PipeObj(PipeIndex).ChokeStatus = ChokeParams.CHOKED_REGULAR And IsFlowIntoJct(JctIndex, PipeIndex) Then
                JctDynTemperature = 0.0
                Exit Function
            End If
            'Not valid for a three pipe junction
        ElseIf Jct.NumberOfPipes > 2 Then
            JctDynTemperature = AverageJunctionDynamicTemperature(JctIndex)
            Exit Function
        End If

        JctGamma = 0.0
        JctMach = 0.0
        VolumeFlow = 0.0
        'Invalid for more than two pipes
        'Code specifically for a backflow condition
        'in which the flow has reversed direction
        'this has been tested with the single pipe case with the static pressure as a boundary condition
        If Jct.NumberOfPipes = 1 Then
            'Get the properties at the pipe's endpoint
            PipeIndex = Jct.PipeIndex(1)
            SolvePipeEP = FindPipeEndpoint(PipeIndex, JctIndex)
            With PipeObj(PipeIndex)
                JctMach = .OutputMachNumber(SolvePipeEP)
                JctGamma = .OutputGamma(SolvePipeEP)
                JctRg = .OutputRg(SolvePipeEP)
                VolumeFlow = Math.Abs(.OutputFlowPipe)
            End With
        Else
            For LoopCount = 1 To Jct.NumberOfPipes
                PipeIndex = Jct.PipeIndexSigned(LoopCount)

                'The outlet is not the backflow direction
                If Direction = "Inlet" And PipeIndex > 0 Then
                    SolvePipeEP = FindPipeEndpoint(PipeIndex, JctIndex)
                    With PipeObj(PipeIndex)
                        JctMach = .OutputMachNumber(SolvePipeEP)
                        JctGamma = .OutputGamma(SolvePipeEP)
                        JctRg = PipeObj(PipeIndex).OutputRg(SolvePipeEP)
                        VolumeFlow = Math.Abs(.OutputFlowPipe)
                    End With
                    Exit For
                ElseIf Direction = "Outlet" And PipeIndex < 0 Then
                    PipeIndex = Math.Abs(PipeIndex)
                    SolvePipeEP = FindPipeEndpoint(PipeIndex, JctIndex)
                    With PipeObj(PipeIndex)
                        JctMach = .OutputMachNumber(SolvePipeEP)
                        JctGamma = .OutputGamma(SolvePipeEP)
                        JctRg = PipeObj(PipeIndex).OutputRg(SolvePipeEP)
                        VolumeFlow = Math.Abs(.OutputFlowPipe)
                    End With
                    Exit For
                End If
            Next LoopCount
        End If

        If VolumeFlow <> 0 Then
            ' Stagnation minus the static temperature TStatic gives at the chosen pipe end's Mach,
            ' gamma and Rg.
            JctDynTemperature = Jct.OutputTemperatureStag - TStatic(PipeIndex, Jct.OutputTemperatureStag, Jct.OutputPressureStag, JctMach, JctGamma, JctRg, -1)
        Else
            JctDynTemperature = 0.0
        End If
    End Function


    Public Sub CheckAllCPFluidsExist()
        Dim JctIndex, jctType, FluidIndex As Integer
        Dim CPFluidName, Message_Local As String
        Dim FoundFluid, MissingFluid As Boolean
        Dim InfoForm As InfoForm

        'Chempak fluids are when the system setting for the database source is Chempak
        If COMPDATA.SystemData.DatabaseSource <> 2 Then
            Exit Sub
        End If

        Message_Local = ""
        MissingFluid = False
        For JctIndex = 1 To MaxJctIndex
            jctType = JctObj(JctIndex).JctType
            If jctType = 2 Or jctType = 3 Or jctType = 4 Then
                ' The trailing parenthetical text is stripped and both names are upper-cased, so
                ' the match ignores case and any bracketed suffix.
                CPFluidName = RemoveEndParentheticalString(JctObj(JctIndex).SpecificJunctionType.Fluidname)
                FoundFluid = False
                For FluidIndex = 1 To COMPDATA.SystemData.NumberOfProjectFluids
                    If ToUpperAFT(COMPDATA.SystemData.ProjectFluid(FluidIndex).FluidName) = ToUpperAFT(CPFluidName) Then
                        FoundFluid = True
                        Exit For
                    End If
                Next
                If Not FoundFluid Then
                    ' The header is written once, before the first missing junction; each later
                    ' one only adds a line break before its entry.
                    If MissingFluid Then
                        Message_Local += vbCrLf
                    Else
                        Message_Local = "The following junctions do not have a defined fluid." & vbCrLf & _
                        "Please check System Properties for the fluids listed." & vbCrLf & vbCrLf
                    End If
                    MissingFluid = True
                    ' Any missing fluid sets GENERAL_ERROR, but the loop carries on so every such
                    ' junction is listed.
                    SolverError = SolverErrorEnum.GENERAL_ERROR
                    Message_Local += "   J" & JctObj(JctIndex).Number & " - fluid: " & CPFluidName
                End If
            End If
        Next

        ' The form is only shown when at least one junction is missing its fluid.
        If MissingFluid Then
            InfoForm = New InfoForm
            With InfoForm
                .Text = "Chempak Fluid Problems"
                .LBL_Header.Text = "Junction and Undefined Fluid Names"
                AddStringArrayToListBox(.LST_Info, Message_Local, True)
                .ShowData(0, 0, True)
            End With
        End If

    End Sub


    ''' <summary>
    ''' Routine to calculate the pressure change due to hydrostatic changes
    ''' </summary>
    ''' <param name="PipeIndex"></param>
    ''' <returns>Units are inch of water per ft</returns>
    ''' <remarks></remarks>
    Public Function CalcPipeDP_Hydro(ByRef PipeIndex As Integer) As Object
        Dim Pipe As CPipe
        Dim PipeSource As JctSpecificType
        Dim RotationalAccelAtPipe, pipeElevation, StartElevation As Single
        Dim sv As Double

        ' If the source is neither GRAVITY nor ROTATION the acceleration stays zero and the result
        ' is zero.
        If COMPDATA.SystemData.AccelerationSource = Gravity_Type.GRAVITY Then
            RotationalAccelAtPipe = COMPDATA.SystemData.Gravity
        End If

        If COMPDATA.SystemData.AccelerationSource = Gravity_Type.ROTATION Then
            Pipe = PipeObj(PipeIndex)
            ' The upstream junction is chosen from the flow sign; zero flow counts as running from
            ' end 1.
            If Pipe.OutputFlowPipe >= 0 Then
                StartElevation = JctObj(Pipe.JctIndexAtPipeEnd(1)).JctElevation(1)
            Else
                StartElevation = JctObj(Pipe.JctIndexAtPipeEnd(2)).JctElevation(1)
            End If
            ' Elevation at mid-length. Example: start 10 ft, length 100 ft, sine 0.5 gives 10 + 50
            ' x 0.5 = 35 ft.
            pipeElevation = StartElevation + Pipe.LengthTotalFeet / 2.0! * Pipe.SinePipe
            RotationalAccelAtPipe = RotationalAcceleration(pipeElevation)
        End If

        With PipeObj(PipeIndex)
            ' Horizontal pipes or zero acceleration return 0 without calling DensityFromPT.
            If .SinePipe = 0 Or RotationalAccelAtPipe = 0 Then
                CalcPipeDP_Hydro = 0
            Else
                'Code the IH20/ft equation here
                CalcPipeDP_Hydro = -DensityFromPT(PipeIndex, 0) * 0.0069444438888889 * .SinePipe * .LengthTotalFeet * RotationalAccelAtPipe
            End If
        End With

    End Function

    'Give the rotational acceleration at a certain physical location
    'X is measured in feet and the acceleration is psi/ft
    Private Function RotationalAcceleration(ByVal X As Double) As Double
        'RPM * 2*PI/60 = frequency (radians)
        RotationalAcceleration = X / 32.17404 * (6.2831854 * Math.Abs(COMPDATA.SystemData.Gravity) / 60.0) ^ 2.0
    End Function

    ''' <summary>
    ''' Routine to calculate the heat addition (MBTUH positive) or heat removal (MBTUH negative) of a pipe
    ''' This is performed by summing the change in enthalpy from the upstream side to the downstream side.
    ''' In the case of pumped pipes, this traverses through the pipeline calculating the KE change across all
    ''' of the segments and accounting for the total
    ''' </summary>
    ''' <param name="PipeIndex"></param>
    ''' <returns>Units of MBTU/H</returns>
    ''' <remarks></remarks>
    Public Function CalcPipeHeatRate(ByRef PipeIndex As Integer) As Single
        Dim Pipe As CPipe
        Dim PipeSource As JctSpecificType
        Dim SegmentElevation As Double
        Dim RotationalAccelAtPipe, StartElevation, DeltaS As Single
        Dim DeltaH, Temp As Single
        Dim Segment As Integer
        Dim JctIndex As Integer

        Pipe = PipeObj(PipeIndex)

        'Check for the adiabatic case
        'Or for short pipes that don't have any straight length
        If Pipe.HeatTransferModel = 0 Then
            CalcPipeHeatRate = 0.0
            Exit Function
        ElseIf PipeObj(PipeIndex).SinePipe = 0 Or COMPDATA.SystemData.Gravity = 0 Then
            CalcPipeHeatRate = Pipe.OutputFlowPipe * (Pipe.OutputEnthalpyStag(2) - Pipe.OutputEnthalpyStag(1))
            Exit Function
        End If


        With Pipe
            'Get the elevation of the upstream node for use with the multisegment calculations
            JctIndex = .JctIndexAtPipeEnd(1)
            Temp = JctObj(JctIndex).JctElevation(1)
            StartElevation = Temp
            'Calculate the enthalpy difference with the kinetic energy change at each segment
            'KE change is converted to ft-lbf per.lbm
            If COMPDATA.SystemData.AccelerationSource = Gravity_Type.GRAVITY Then
                RotationalAccelAtPipe = COMPDATA.SystemData.Gravity
            End If
            CalcPipeHeatRate = 0.0
            ' Segment + 1 is read on the last pass, so InternalPipeResults must hold one more
            ' point than ActualPipeResultsSegments reports.
            For Segment = 0 To SolveMod.ActualPipeResultsSegments(PipeIndex) - 1
                'Get the acceleration due to rotation by using the average of the elevations for two adjacent
                'segments in the pipe
                If COMPDATA.SystemData.AccelerationSource = Gravity_Type.ROTATION Then
                    SegmentElevation = StartElevation + CommonNumbers.Avg_S(InternalPipeResults(PipeIndex, Segment).X, _
                                          InternalPipeResults(PipeIndex, Segment + 1).X) * Pipe.SinePipe
                    ' In rotation mode the acceleration is recomputed for each segment from its
                    ' own elevation, so it varies along the pipe.
                    RotationalAccelAtPipe = -RotationalAcceleration(SegmentElevation)
                End If
                DeltaH = InternalPipeResults(PipeIndex, Segment + 1).Ho - InternalPipeResults(PipeIndex, Segment).Ho
                DeltaS = (InternalPipeResults(PipeIndex, Segment + 1).X - InternalPipeResults(PipeIndex, Segment).X) * Pipe.SinePipe
                ' Each segment adds flow times the enthalpy rise plus acceleration times height
                ' rise scaled by 32.17404 / 25036.849038259825, so the elevation term is taken
                ' into the heat rate segment by segment.
                CalcPipeHeatRate += (Pipe.OutputFlowPipe * (DeltaH + RotationalAccelAtPipe * DeltaS * 32.17404 / 25036.849038259825))
            Next
        End With

    End Function

    ''' <summary>
    ''' Gas constant as 1.9858532979618 divided by the molecular weight from Chempak, starting at
    ''' 14.7 and 1000 and adjusting the state while property_unit is nonzero.
    ''' </summary>
    Private Function ChempakGetJctGasConstant(ByRef JctIndex As Integer) As Double
        Dim property_unit As Integer
        Dim MwT As Single
        Dim To_Local, Po_Local, T1, P1 As Double
        Dim JctSource As JctSpecificType
        Dim status As Integer
        Dim CompletedFlag As Integer
        Dim Loops As Integer

        'Set the initial stagnation conditions at the input design reference and ambient temperatures
        Po_Local = 14.7
        To_Local = 1000.0
        'Perform concentration balance to set the fluid concentrations
        Chempak.AFTSetConcentrations(SolveMod.NumberOfPureFluids, JctIndex, COMPDATA.objtypesEnum.objtypeJct, COMPDATA.SolutionData.ConcentrationBalance)

        MwT = Chempak.AFTGetChempakPropertyPT(9, Po_Local, To_Local, 0, property_unit, 0, True, 1)

        If MwT > 0.0 Then
            ChempakGetJctGasConstant = 1.9858532979618 / MwT
        End If

        Loops = 0
        ' The retry loop only runs for a positive property_unit; zero or negative codes keep the
        ' first result.
        If property_unit > 0 Then
            Loops += 1

            ' Each pass adjusts the state according to the returned property_unit and asks again,
            ' stopping after about 25 passes so a code that never clears cannot loop forever.
            Do While property_unit <> 0 And Not Loops > 25
                Select Case property_unit
                    Case 3
                        Po_Local += 14.7
                    Case 4
                        Po_Local = 0.9 * Po_Local
                    Case 1
                        Po_Local += 100
                    Case 2
                        To_Local = 0.9 * To_Local
                End Select

                MwT = Chempak.AFTGetChempakPropertyPT(9, Po_Local, To_Local, 0, property_unit, 0, True, 1)
                Loops += 1

            Loop
        End If

        ' If no positive MwT is ever returned, the function returns the Double default of zero.
        If MwT > 0.0 Then
            ChempakGetJctGasConstant = 1.9858532979618 / MwT
        End If

    End Function

    Public Sub CheckIfMixtureIsUniform()
        Dim PureFluidFound As Boolean
        Dim PureFluidName, JctFluidName As String
        Dim JctIndex, fluidsourceIndex As Integer
        Dim ConcentrationBalanceOK As Boolean
        Dim LegIndexIter As Integer

        'Check all nodes for a consident balance
        'Not applicable for single leg systems
        If Not COMPDATA.SolutionData.ConcentrationBalance Or NumSolverLegObjs = 1 Then
            COMPDATA.SolutionData.ConcentrationBalance = False
            With FORMIterate
                .TXT_Concentration_Out_Abs.BackColor = .BackColor
                .TXT_Concentration_Out_Rel.BackColor = .BackColor
                .TXT_Concentration_Iter.BackColor = .BackColor
            End With
            Exit Sub
        End If

        ConcentrationBalanceOK = True
        PureFluidName = ""

        For JctIndex = 1 To MaxJctIndex
            If JctFluidSource(JctIndex) Then
                PureFluidFound = True
                Select Case JctObj(JctIndex).JctType
                    Case 2, 4
                        PureFluidFound = False
                        ' For types 2 and 4 the junction counts as a pure source only if some leg
                        ' is non-flow or carries flow opposite to its sign at the junction.
                        For fluidsourceIndex = 1 To JctObj(JctIndex).NumLegsAtJct
                            LegIndexIter = JctObj(JctIndex).LegsAtJct(fluidsourceIndex)
                            If SolverLegObj(LegIndexIter).LegType <= 2 Then
                                'Non-flow leg
                                PureFluidFound = True
                            ElseIf Math.Sign(SolverLegObj(LegIndexIter).FlowLeg) <> Math.Sign(JctObj(JctIndex).LegsAtJctSigned(fluidsourceIndex)) Then
                                'the leg is opposite direction of the junction, thus it is a pure fluid source
                                PureFluidFound = True
                            End If
                        Next
                End Select

                If PureFluidFound Then
                    With JctObj(JctIndex)
                        Select Case .JctType
                            Case JunctionType.BOUNDARY_NODE
                                JctFluidName = .JTank.fluidname
                            Case JunctionType.PRESSURE_SOLVED
                                JctFluidName = .JPresKnown.FluidName
                            Case JunctionType.MASS_FLOWSOLVED
                                JctFluidName = .JFlowKnown.FluidName
                            Case JunctionType.BRANCH
                                JctFluidName = .JBranch.FluidName
                        End Select
                        ' The first pure source's name becomes the reference; any later name that
                        ' differs, compared case-sensitively, means the mix is not uniform.
                        If Len(PureFluidName) = 0 Then
                            PureFluidName = JctFluidName
                        Else
                            If PureFluidName <> JctFluidName Then
                                ConcentrationBalanceOK = False
                                ' Leaving early skips the trace-junction check for the remaining
                                ' junctions, which cannot change a result that is already False.
                                Exit For
                            End If
                        End If
                    End With
                End If
            End If
            'Are there any trace junctions
            If JctObj(JctIndex).JctType = JunctionType.BRANCH_FRACTION_KNOWN And JctObj(JctIndex).SpecialCondition = 0 Then _
                    ConcentrationBalanceOK = False
        Next

        With My.Forms.IterateForm
            Dim JctNodeColor As Color = .BackColor
            Dim IterNodeColor As Color = JUNCTION.GetHighlightColor
            ' A uniform mix turns the balance off and blanks all three boxes; otherwise the
            ' balance is turned on and boxes are highlighted by concentration type.
            If ConcentrationBalanceOK Then
                'Set concentration balance for this case
                COMPDATA.SolutionData.ConcentrationBalance = False
                .TXT_Concentration_Out_Abs.BackColor = JctNodeColor
                .TXT_Concentration_Out_Abs.Text = ""
                .TXT_Concentration_Out_Rel.BackColor = JctNodeColor
                .TXT_Concentration_Out_Rel.Text = ""
                .TXT_Concentration_Iter.BackColor = JctNodeColor
                .TXT_Concentration_Iter.Text = ""
            Else
                COMPDATA.SolutionData.ConcentrationBalance = True
                .TXT_Concentration_Iter.BackColor = IterNodeColor
                .TXT_Concentration_Iter.Text = ""
                'Just display the selected one for a concentration balance
                'try to display both if it can be done on the form
                Select Case COMPDATA.SolutionData.ConcentrationType
                    Case ConcentrationTypeEnum.ONLY_ABSOLUTE
                        .TXT_Concentration_Out_Abs.BackColor = JctNodeColor
                        .TXT_Concentration_Out_Abs.Text = ""
                        .TXT_Concentration_Out_Rel.BackColor = IterNodeColor
                    Case ConcentrationTypeEnum.ONLY_RELATIVE
                        .TXT_Concentration_Out_Abs.BackColor = IterNodeColor
                        .TXT_Concentration_Out_Rel.BackColor = JctNodeColor
                        .TXT_Concentration_Out_Rel.Text = ""
                    Case Else
                        .TXT_Concentration_Out_Abs.BackColor = IterNodeColor
                        .TXT_Concentration_Out_Rel.BackColor = IterNodeColor
                End Select
            End If
        End With
    End Sub

    Public Function a_calc(ByRef T1 As Double, ByRef Z1 As Double, ByRef GAMMA As Double, ByVal Rg As Double) As Double

        ' The absolute value keeps Math.Sqrt from returning NaN on a negative product; a negative
        ' input gives a real speed with its sign lost.
        a_calc = Math.Sqrt(Math.Abs(GAMMA * Z1 * Rg * T1 * 25036.849038259825))

    End Function

End Module
