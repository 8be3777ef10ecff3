Option Compare Binary
Option Explicit On

Imports System.Math
Partial Module SOLVMOD2


    Public Sub GetReferencePipesForPSM(ByRef SpecialLossType As Integer, ByRef PipeIndex As Integer, ByRef JctIndex As Integer, ByRef MainPipeIndex As Integer, Optional ByRef BranchPipeIndex As Integer = 0)

        Dim JctPipeCtr As Integer
        Dim JctPipeIndex As Integer
        Dim MaxArea As Single
        ' Cleared on every call so callers never see a stale branch. MainPipeIndex stays 0 when no
        ' pipe qualifies.
        BranchPipeIndex = 0

        ' Types other than 0, 1 and 2 leave MainPipeIndex as it was passed in.
        Select Case SpecialLossType

            Case 2

                'Dual pipe input
                'Set headers as necessary
                MainPipeIndex = 0
                MaxArea = 0
                For JctPipeCtr = 1 To JctObj(JctIndex).NumberOfPipes
                    If JctObj(JctIndex).PipeIndex(JctPipeCtr) <> PipeIndex Then 'Not same pipe
                        JctPipeIndex = JctObj(JctIndex).PipeIndex(JctPipeCtr)
                        ' Strict greater-than means ties keep the pipe found first. MaxArea starts
                        ' at 0, so a pipe with zero reduced area never becomes main.
                        If PipeObj(JctPipeIndex).DownstreamJctIndex = JctIndex And PipeObj(JctPipeIndex).OutputFlowPipe > 0 And PipeObj(JctPipeIndex).Area(diaChangeEnum.diaSolverReduced) > MaxArea Then
                            'Next Section checks to see what Branch index is
                            If BranchPipeIndex = 0 And MainPipeIndex > 0 Then BranchPipeIndex = MainPipeIndex
                            MainPipeIndex = JctPipeIndex
                            MaxArea = PipeObj(MainPipeIndex).Area(diaChangeEnum.diaSolverReduced)
                        Else 'pipe flow is towards jct
                            'Store pipe index of upstream pipe
                            BranchPipeIndex = JctPipeIndex

                        End If
                    End If
                Next JctPipeCtr
                If JctObj(JctIndex).NumberOfPipes > 3 Then
                    'internal code uses this value for more than 3 pipes, but it is not entered as part of the GUI
                    BranchPipeIndex = -1
                End If


            Case 0 'Single pipe output

                MainPipeIndex = 0
                'Set headers as necessary
                For JctPipeCtr = 1 To JctObj(JctIndex).NumberOfPipes
                    If JctObj(JctIndex).PipeIndex(JctPipeCtr) <> PipeIndex Then
                        MainPipeIndex = JctObj(JctIndex).PipeIndex(JctPipeCtr)
                        If PipeObj(MainPipeIndex).JctIndexAtPipeEnd(2) = JctIndex And PipeObj(MainPipeIndex).OutputFlowPipe > 0 Then
                            Exit For 'main pipe found
                        Else
                            ' Reset so a rejected candidate is not returned if the loop ends
                            ' without a match.
                            MainPipeIndex = 0
                        End If
                    End If
                Next
            Case 1

                MainPipeIndex = 0
                'Set headers as necessary
                For JctPipeCtr = 1 To JctObj(JctIndex).NumberOfPipes
                    If JctObj(JctIndex).PipeIndex(JctPipeCtr) <> PipeIndex Then
                        MainPipeIndex = JctObj(JctIndex).PipeIndex(JctPipeCtr)
                        If PipeObj(MainPipeIndex).JctIndexAtPipeEnd(2) = JctIndex And PipeObj(MainPipeIndex).OutputFlowPipe > 0 Then
                            Exit For 'main pipe found
                        Else
                            MainPipeIndex = 0
                        End If
                    End If
                Next
        End Select


    End Sub


    ''' <summary>
    ''' Density at a spray junction from the averaged junction-end state of the unchoked pipes, with
    ''' gamma and Rg taken at the junction.
    ''' </summary>
    Public Function GetRhoAtSprayJct(ByRef JctIndex As Integer) As Double
        Dim excludedLeg As Integer
        Dim MachPipeEndPoint As Integer
        Dim i As Integer
        Dim MachAtOpenPipe As Double
        Dim MachAtJct As Double
        Dim StagnationPressureAtJct As Double
        Dim SumOfStagnationspressures As Double
        Dim SumOfMachs As Double
        Dim numOpenPipesActuallyOpen As Integer
        Dim gam As Double
        Dim TSTAT As Double
        Dim PSTAT As Double
        Dim rg As Double
        Dim StagnationTemperatureAtJct As Double
        Dim SumOfStagnationTemperatures As Double
        With JctObj(JctIndex)

            numOpenPipesActuallyOpen = 0
            SumOfMachs = 0
            SumOfStagnationspressures = 0
            SumOfStagnationTemperatures = 0
            For excludedLeg = 1 To .NumberOfPipes
                If PipeObj(.PipeIndex(excludedLeg)).ChokeStatus = ChokeParams.UNCHOKED Then
                    'then the pipe is open                  
                    MachPipeEndPoint = FindPipeEndpoint(.PipeIndex(excludedLeg), JctIndex)
                    numOpenPipesActuallyOpen += 1
                    MachAtOpenPipe = PipeObj(.PipeIndex(excludedLeg)).OutputMachNumber(MachPipeEndPoint)
                    ' A zero Mach is replaced by 0.01 so every unchoked pipe adds to SumOfMachs;
                    ' the Else below is then reached only when no pipe at the junction is
                    ' unchoked.
                    If MachAtOpenPipe = 0 Then MachAtOpenPipe = .01
                    SumOfMachs += MachAtOpenPipe
                    SumOfStagnationspressures += PipeObj(.PipeIndex(excludedLeg)).OutputPressureStag(MachPipeEndPoint)
                    SumOfStagnationTemperatures += PipeObj(.PipeIndex(excludedLeg)).OutputTemperatureStag(MachPipeEndPoint)

                End If
            Next
            If SumOfMachs > 0 And numOpenPipesActuallyOpen > 0 Then
                ' Plain averages over the unchoked pipes. For example, unchoked pipes at Mach 0.2
                ' and 0 give (0.2 + 0.01) / 2 = 0.105.
                MachAtJct = SumOfMachs / numOpenPipesActuallyOpen  'mixed concentrations of open pipes          
                StagnationPressureAtJct = SumOfStagnationspressures / numOpenPipesActuallyOpen  'mixed concentrations of open pipes   
                StagnationTemperatureAtJct = SumOfStagnationTemperatures / numOpenPipesActuallyOpen 'mixed concentration of open pipes
            Else 'no spray possible in these cases, so assume all open pipes are closed.
                MachAtJct = 0
                ' With no unchoked pipe, the first pipe's junction-end stagnation state is used at
                ' zero Mach, so static and stagnation values coincide.
                MachPipeEndPoint = FindPipeEndpoint(.PipeIndex(1), JctIndex)
                StagnationPressureAtJct = PipeObj(.PipeIndex(1)).OutputPressureStag(MachPipeEndPoint)
                StagnationTemperatureAtJct = PipeObj(.PipeIndex(1)).OutputTemperatureStag(MachPipeEndPoint)

            End If
            gam = GetGammaAtSprayJct(JctIndex) 'no concentration yet 'mixed concentration of open pipes
            rg = .OutputRg 'mixed concentration of open pipes
            Call GetPandTStatic(.PipeIndex(1), StagnationPressureAtJct, StagnationTemperatureAtJct, MachAtJct, gam, rg, PSTAT, TSTAT)

            If PSTAT > 0 And TSTAT > 0 Then
                If .NumberOfPipes = 1 Then
                    'In single pipe case all pipes are the same, so the first pipe is referenced.
                    'Also, Rho at the jct should not be changed, even if mixing is occurring there due to spray addition???
                    'Possible mass balance rho issue there vs similar issue when a mass addition comes in from a source
                    'in a leg (rho changes AFTER a source results in a fluid mixture even though the concentration was
                    'used to calcualte the actual mass added in that pipe -- should be mass added AFTER the GetRho
                    GetRhoAtSprayJct = rho(.PipeIndex(1), PSTAT, TSTAT, rg)
                Else
                    If PSTAT > 0 And TSTAT > 0 Then
                        ' The junction is passed as a negated index, the same convention H_From_T
                        ' decodes, so the mixture at the junction is used rather than one pipe.
                        GetRhoAtSprayJct = rho(-JctIndex, PSTAT, TSTAT, rg)
                    End If

                End If

                If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Function
            Else
                GetRhoAtSprayJct = 0.1 'forces exit from the spray routine to use the old way
            End If

        End With


    End Function

    Private Function GetRhoAverageAtJct(ByRef JctIndex As Integer) As Double
        Dim excludedLeg As Integer
        Dim PipeEndPoint As Integer
        Dim i As Integer
        Dim DensityAtPipeEnd As Double
        Dim DensityAtJct As Double
        Dim SumOfDensities As Double
        Dim numberUsed As Integer

        With JctObj(JctIndex)
            SumOfDensities = 0
            numberUsed = 0
            For excludedLeg = 1 To .NumberOfPipes
                If PipeObj(.PipeIndex(excludedLeg)).ChokeStatus = ChokeParams.UNCHOKED Then
                    'then the pipe is open                  
                    PipeEndPoint = FindPipeEndpoint(.PipeIndex(excludedLeg), JctIndex)
                    numberUsed += 1
                    DensityAtPipeEnd = DensityStaticInPipe(.PipeIndex(excludedLeg), PipeEndPoint)
                    SumOfDensities += DensityAtPipeEnd

                End If
            Next

            ' Returns 0 when no pipe is unchoked. For example, densities 2.0 and 3.0 at two
            ' unchoked ends give 2.5.
            If SumOfDensities > 0 And numberUsed > 0 Then
                DensityAtJct = SumOfDensities / numberUsed
            Else
                DensityAtJct = 0
            End If
        End With
        Return DensityAtJct

    End Function
    ''' <summary>
    ''' Steam returns the saturated-vapor temperature at static pressure. Chempak returns the
    ''' highest saturation temperature over the selected fluids, each at its own partial pressure.
    ''' PureFluidNumber 0 selects all fluids.
    ''' </summary>
    Public Function GetSaturationTemperature(ByRef PipeIndex As Integer, ByRef PureFluidNumber As Integer, ByRef EndPoint As Integer, ByRef Partial_Pressure As Double) As Single
        'Returns the highest temperature at which there is a saturated liquid for a mixture or pure fluid

        Dim fluidCtr As Integer
        Dim startFluid As Integer
        Dim StopFluid As Integer
        Dim Pressure As Double
        Dim Temperature As Double
        Dim maxTemp As Single
        Dim saturatedTemperature As Single
        Dim ErrorIndex As Integer

        ' Closed legs return special flag 3, and steam lookups that give a nonpositive temperature
        ' return flag 4.
        If SolverLegObj(PipeObj(PipeIndex).PipeInWhichLeg).LegType = CLegObject.legtypeEnum.legtypeClosed Then
            Return COMMON.GetSpecialOutputFlags(3, False)
        ElseIf SystemData.DatabaseSource = 4 Then
            Pressure = PipeObj(PipeIndex).OutputPressureStatic(EndPoint)
            Pressure = PressureLimit(Pressure)
            GetSaturationTemperature = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcSaturatedVapor, stmcalcPropEnum.stmcalcTemperature, Pressure, Temperature)
            If GetSaturationTemperature <= 0 Then Return COMMON.GetSpecialOutputFlags(4, False)
        ElseIf SystemData.DatabaseSource <> 2 Then
            'This is not implemented for other droplet methods
            Return COMMON.GetSpecialOutputFlags(3, False)
        Else 'chempak database
            Dim p As CPipe
            ' Concentrations are saved first because SetPurePipeConcentration overwrites them
            ' inside the loop. The restore below must stay after the loop.
            PipeObj(PipeIndex).SaveRestoreConcentrations(saverestoreEnum.dataSave)

            maxTemp = 0

            For fluidCtr = 1 To NumberOfPureFluids
                'Copy the mass fraction of each pure fluid in the pipe
                MassFractionHolder(fluidCtr) = PipeObj(PipeIndex).OutputConc(fluidCtr)
            Next
            ' Mass fractions are converted to mole fractions, which the partial-pressure split
            ' below needs.
            Call SwitchMixtureFraction(1, MassFractionHolder, MoleFractionHolder)
            If PureFluidNumber = 0 Then
                'if all pure fluids
                startFluid = 1
                StopFluid = NumberOfPureFluids
            Else
                'just the one
                startFluid = PureFluidNumber
                StopFluid = PureFluidNumber
            End If

            For fluidCtr = startFluid To StopFluid
                p = PipeObj(PipeIndex)
                ' Fluids absent from the pipe are skipped. If none is present, maxTemp stays 0 and
                ' 0 is returned.
                If MassFractionHolder(fluidCtr) > 0 Then
                    Call SetPurePipeConcentration(PipeIndex, fluidCtr)
                    Pressure = PStatic(PipeIndex, p.OutputPressureStag(EndPoint), p.OutputMachNumber(EndPoint), p.OutputGamma(EndPoint), _
                                             p.OutputRg(EndPoint), p.OutputTemperatureStag(EndPoint), p.OutputTemperatureStatic(EndPoint))
                    ' For example, static pressure 100 with mole fraction 0.25 gives a partial
                    ' pressure of 25. Partial_Pressure is returned holding the last fluid
                    ' processed.
                    Partial_Pressure = Pressure * MoleFractionHolder(fluidCtr) 'fractionate pressure based on mole% and not mass% to convert to pure pressure
                    If NumberOfPureFluids > 1 Then Call AFTSetConcentrations(NumberOfPureFluids, PipeIndex, objtypesEnum.objtypePipe, True)

                    maxTemp = CommonNumbers.Maximum(maxTemp, AFTGetChempakPropertyPT(1, Partial_Pressure, 0, True, ErrorIndex))
                End If
                p = Nothing
            Next
            saturatedTemperature = maxTemp
            GetSaturationTemperature = saturatedTemperature
            PipeObj(PipeIndex).SaveRestoreConcentrations(saverestoreEnum.dataRestore)
            ' After the restore, the property package is loaded again with the restored mixture so
            ' later calls do not see the last pure fluid.
            If NumberOfPureFluids > 1 Then
                Call AFTSetConcentrations(NumberOfPureFluids, PipeIndex, objtypesEnum.objtypePipe, True)
            End If

        End If

    End Function

    Private Function GetZAtSprayJct(ByRef JctIndex As Integer) As Double
        Dim excludedLeg As Integer
        Dim PipeEndPoint As Integer
        Dim i As Integer
        Dim ZAtPipeEnd As Double
        Dim ZAtJct As Double
        Dim SumOfZs As Double
        Dim numberUsed As Integer

        With JctObj(JctIndex)
            ' A negative value means no feeding pipe has been found yet, since any Z taken from a
            ' pipe is positive here.
            ZAtJct = -1
            'First get Z from an inlet leg to a spray nozzle
            For excludedLeg = 1 To .NumberOfPipes

                If PipeObj(.PipeIndex(excludedLeg)).OutputFlowPipe > 0 Then
                    'if inflow to Jct

                    If Sign(.PipeIndexSigned(excludedLeg)) <> Sign(PipeObj(.PipeIndex(excludedLeg)).OutputFlowPipe) Then

                        PipeEndPoint = FindPipeEndpoint(.PipeIndex(excludedLeg), JctIndex)

                        ZAtPipeEnd = PipeObj(.PipeIndex(excludedLeg)).OutputZ(PipeEndPoint)
                        'we now know pipe index is of upstream leg
                        If ZAtPipeEnd = 0 Then ZAtPipeEnd = 1
                        ZAtJct = ZAtPipeEnd
                        Exit For
                    End If
                End If
            Next

            'We never found the inlet leg, so average the Zs together based on all legs

            If ZAtJct < 0 Then
                numberUsed = 0
                SumOfZs = 0
                For excludedLeg = 1 To .NumberOfPipes

                    PipeEndPoint = FindPipeEndpoint(.PipeIndex(excludedLeg), JctIndex)

                    SumOfZs += PipeObj(.PipeIndex(excludedLeg)).OutputZ(PipeEndPoint)
                    numberUsed += 1
                Next
                ' These guards avoid dividing by zero and avoid returning 0. For example, Z values
                ' 0.98 and 0.96 average to 0.97.
                If numberUsed = 0 Then numberUsed = 1
                If SumOfZs = 0 Then SumOfZs = 1
                ZAtJct = SumOfZs / numberUsed
            End If

            Return ZAtJct
        End With

    End Function
    ''' <summary>
    ''' Returns the enthalpy from temperature and pressure, based on the index of a pure fluid or mixture component, if using the pure fluid ref thermo database. 
    ''' Then it will check for external database options.
    ''' </summary>
    ''' <param name="T1">Temperature value</param>
    ''' <param name="P1">Pressure</param>
    ''' <param name="Index">Component index</param>
    ''' <returns>Mid section enthalpy</returns>
    ''' <remarks></remarks>
    Public Function H_From_T(ByVal T1 As Double, ByVal P1 As Double, ByRef Index As Integer) As Double
        Dim ErrorIndex As Integer 'error flags
        Dim i As Integer = 1
        Dim specValue As Double
        Dim PipeIndex As Integer
        Dim JctIndex As Integer
        ' A positive index is a pipe and a negative one is a negated junction index. Zero selects
        ' neither.
        If Index > 0 Then PipeIndex = Index
        If Index < 0 Then JctIndex = -Index

        ' Pressure and temperature are clamped before any database lookup.
        P1 = PressureLimit(P1)
        T1 = TemperatureLimit(T1)
        Select Case SystemData.DatabaseSource
            Case 1
                ' The reference-model path has no junction form, so a junction falls back to pipe
                ' 1.
                If Index < 0 Then PipeIndex = 1
                Select Case SystemData.EnthalpyModel
                    Case EnthalpyModelEnum.EnthalpyModelReference
                        specValue = CalcRefEnthalpy(T1, PipeIndex)
                    Case EnthalpyModelEnum.EnthalpyModelGeneralized
                        specValue = CalcGeneralizedEnthalpy(T1, P1, PipeIndex)
                    Case EnthalpyModelEnum.EnthalpyModelTable
                        specValue = CalcTableLookupEnthalpy(T1, P1, PipeIndex)
                End Select
            Case 2

                'Chempak
                If Index > 0 Then
                    AFTSetConcentrations(NumberOfPureFluids, PipeIndex, objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)  'Use mid-section
                Else
                    AFTSetConcentrations(NumberOfPureFluids, JctIndex, objtypesEnum.objtypeJct, SolutionData.ConcentrationBalance)  'Use mid-section
                End If
                specValue = AFTGetChempakPropertyPT(3, P1, T1, False, ErrorIndex)
            Case 4
                'Steam
                specValue = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcEnthalpy, P1, T1)
        End Select
        ' Database sources other than 1, 2 and 4 return 0.
        Return specValue

    End Function

    Private Function hc_internal_Wholepipe(ByRef Pipe As Integer)
        Dim tsum As Single = 0
        Dim NxtPos As Long
        With PipeObj(Pipe)
            'Heat coefficeint
            For NxtPos = 1 To .NumCompSections
                ' Length-weighted average. Each section's coefficient is weighted by its span from
                ' the previous X, so position 0 must hold the starting X. For example, two 10 ft
                ' sections at 2 and 4 over 20 ft give (20 + 40) / 20 = 3.
                tsum = tsum + (InternalPipeResults(Pipe, NxtPos).HT_coeff * (InternalPipeResults(Pipe, NxtPos).X - InternalPipeResults(Pipe, NxtPos - 1).X))
            Next
            hc_internal_Wholepipe = tsum / .LengthTotalFeet
        End With
    End Function


    ''' <summary>
    ''' Determines the face values of a junction based on both the junction and pipe state.
    ''' </summary>
    ''' <param name="JctIndex">Index of the junction to find the inlet and outlet face enthalpy</param>
    ''' <param name="Direction">Determines the direction that enthalpy is solved for</param>
    ''' <param name="StaticProps">Determines the property method to use.  For the dynamilc method, set to false.  For the static method, set pas true.</param>
    ''' <returns>Float holding the solved junction face enthalpy</returns>
    ''' <remarks></remarks>
    Public Function InOutJctEnthalpy(ByRef JctIndex As Integer, ByRef Direction As String, Optional ByRef StaticProps As Boolean = False) As Single

        With JctObj(JctIndex)
            Dim H2 As Single
            Dim inletEnthalpy As Single
            Dim outletEnthalpy As Single
            Dim Pipe1 As Integer, Pipe2 As Integer
            Dim JZ1 As Integer
            Dim JZ2 As Integer
            Dim M2 As Double
            Dim GAMMA As Double
            Dim Rg As Double
            Dim P2 As Double
            Dim T2 As Double
            Dim Z2 As Double
            Dim a2 As Double

            Select Case .JctType
                Case 2, 4, 11
                    'all incoming/outgoing flows have same enthalpy
                    inletEnthalpy = .OutputEnthalpyStag
                    outletEnthalpy = inletEnthalpy
                Case 1, 3, 7
                    If StaticProps = False Then
                        inletEnthalpy = .OutputEnthalpyStag
                        outletEnthalpy = inletEnthalpy
                    Else
                        ' For these types only the static option subtracts the dynamic part, which
                        ' is the same for both faces.
                        inletEnthalpy = .OutputEnthalpyStag - JctDynEnthalpy(JctIndex, Direction)
                        outletEnthalpy = inletEnthalpy
                    End If
                Case Else
                    'all other junctions
                    '    Assumes the only inlet and an outlet are Pipe1 and Pipe2, resp.

                    Pipe1 = .PipeIndex(1)
                    JZ1 = FindPipeEndpoint(Pipe1, JctIndex)
                    ' A junction with one pipe uses that pipe's end for both faces, so Across
                    ' gives 0 in the dynamic case.
                    If .NumberOfPipes > 1 Then
                        Pipe2 = .PipeIndex(2)
                        JZ2 = FindPipeEndpoint(Pipe2, JctIndex)
                    Else
                        Pipe2 = Pipe1
                        JZ2 = JZ1
                    End If
                    If StaticProps = False Then
                        inletEnthalpy = PipeObj(Pipe1).OutputEnthalpyStag(JZ1)
                        outletEnthalpy = PipeObj(Pipe2).OutputEnthalpyStag(JZ2)
                    Else
                        With PipeObj(Pipe1)
                            inletEnthalpy = .OutputEnthalpyStag(JZ1)

                            Call GetPandTStatic(Pipe1, .OutputPressureStag(JZ1), .OutputTemperatureStag(JZ1), .OutputMachNumber(JZ1), .OutputGamma(JZ1), .OutputRg(JZ1), P2, T2)

                            Z2 = .OutputZ(JZ1)
                            Rg = .OutputRg(JZ1)
                            GAMMA = .OutputGamma(JZ1)
                            M2 = .OutputMachNumber(JZ1)
                        End With

                        a2 = a_sonic(Pipe1, T2, P2, Z2, GAMMA, Rg)
                        ' On a steam calculation error the function returns 0.
                        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Function
                        ' Removes the kinetic term built from local sonic speed and Mach number to
                        ' turn stagnation enthalpy into static. For example, a2 = 1000 and M2 =
                        ' 0.5 give 0.5 * 1000000 * 0.25 / 25036.85, about 4.99.
                        inletEnthalpy = inletEnthalpy - (0.5 * Pow(a2, 2) * Pow(M2, 2)) / 25036.849038259825
                        With PipeObj(Pipe2)
                            outletEnthalpy = .OutputEnthalpyStag(JZ2)

                            Call GetPandTStatic(Pipe2, .OutputPressureStag(JZ2), .OutputTemperatureStag(JZ2), .OutputMachNumber(JZ2), .OutputGamma(JZ2), .OutputRg(JZ2), P2, T2)

                            Z2 = .OutputZ(JZ2)
                            Rg = .OutputRg(JZ2)
                            GAMMA = .OutputGamma(JZ2)
                            M2 = .OutputMachNumber(JZ2)
                        End With

                        a2 = a_sonic(Pipe2, T2, P2, Z2, GAMMA, Rg)
                        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Function

                        outletEnthalpy = outletEnthalpy - (0.5 * Pow(a2, 2) * Pow(M2, 2)) / 25036.849038259825
                    End If

            End Select

            Dim failure As Integer

            ' The comparison is case-sensitive under Option Compare Binary. Any other Direction
            ' returns 0.
            If Direction = "Inlet" Then
                ' Status 8 blocks every direction, 10 blocks the inlet and 9 blocks the outlet. A
                ' blocked face returns special flag 4.
                If .SolutionStatus = 8 Or .SolutionStatus = 10 Then
                    failure = 4
                    Return COMMON.GetSpecialOutputFlags(failure, False)
                End If
                InOutJctEnthalpy = inletEnthalpy
            ElseIf Direction = "Outlet" Then
                If .SolutionStatus = 8 Or .SolutionStatus = 9 Then
                    failure = 4
                    Return COMMON.GetSpecialOutputFlags(failure, False)
                End If
                InOutJctEnthalpy = outletEnthalpy
            ElseIf Direction = "Across" Then
                If .SolutionStatus = 8 Or .SolutionStatus = 10 Or .SolutionStatus = 9 Then
                    failure = 4
                    Return COMMON.GetSpecialOutputFlags(failure, False)
                End If
                InOutJctEnthalpy = outletEnthalpy - inletEnthalpy
            End If


        End With
    End Function


    Private Function Is_Exit_Type(ByRef JctIndex As Integer) As Boolean
        'This function returns a value when the jct lossExitType type is set to an exit value which means
        'the lossExitType value at that point will be completely ignored and treated as infinite so the pressure
        'just outside the jct will match the wallValue set by the user for that jct type
        If ErrorTrap Then On Error GoTo myerrorhandler
        ' Set before the error handler can be reached, so a trapped error returns False unless a
        ' branch already set True.
        Is_Exit_Type = False
        With JctObj(JctIndex)
            Select Case .JctType
                Case 8
                    If .JValve.ExitType = True Then Is_Exit_Type = True
                Case 21
                    Select Case .JReliefValve.ValveType
                        Case 2
                            'always an exit type junction
                            Is_Exit_Type = True
                        ' This type counts as an exit only while the valve is open with exactly
                        ' one open leg.
                        Case 3
                            'Determine if The valve is open and only one leg connecting to the valve
                            If .GetJctState = jctstatusEnum.jctstatusOpen And JctObj(JctIndex).NumOpenLegsAtJct = 1 Then
                                Is_Exit_Type = True
                            End If
                    End Select
                Case 12
                    If .JOrifice.ExitType = True Then Is_Exit_Type = True

            End Select
        End With

' The normal path also falls through this label, and nothing runs after it.
myerrorhandler:
    End Function


    Public Function IsFlowChokedAtJct(ByVal jct As Integer, ByVal Pipe As Integer, ByVal Flow1 As Double, ByVal To1 As Double, ByVal Po1 As Double, ByVal Area1 As Single, ByVal GAMMA As Double, ByVal Z1 As Double, ByVal Rg As Double, ByVal M1 As Double) As Boolean
        'Area1 is only reduced area. Loss-coefficient-only valves and orifices use Cd and Xt
        Dim k As Single
        Dim Cd As Single
        Dim PC As Single
        Dim M As Double
        Dim N6 As Single


        Dim X As Single
        Dim a As Integer
        Dim b As Integer

        Dim k2 As Double
        Dim MW As Single
        Dim Po2 As Double
        Dim P As Double
        Dim T As Double
        Dim ChokedFlow As Double
        Dim IsValue As Boolean
        Dim Po3 As Double
        Dim P4 As Double
        Dim Rhoc As Double

        IsFlowChokedAtJct = False
        With JctObj(jct)
            If .JctType = 8 Then
                If .JValve.LossType = 0 Then
                    IsValue = True
                    k = .JValve.LossValue(diaChangeEnum.diaSolver) * .JValve.LossMultiplierValue
                    X = .JValve.XT(diaChangeEnum.diaSolver)

                    Cd = .JValve.FP
                    ' A piping geometry factor other than 1 switches to the Xtp value that goes
                    ' with it.
                    If Cd <> 1 Then X = .JValve.XtpSolver
                ElseIf .JValve.LossType = 7 Then 'Checks for Kv loss type
                    IsValue = True
                    Dim kv As Single
                    kv = .JValve.LossValue(diaChangeEnum.diaSolver) * .JValve.LossMultiplierValue
                    ' A Kv loss is converted to Cv so the choked-flow formula below stays the
                    ' same.
                    k = Kv_To_Cv(kv)
                    X = .JValve.XT(diaChangeEnum.diaSolver)
                    Cd = .JValve.FP
                    If Cd <> 1 Then X = .JValve.XtpSolver
                Else
                    IsValue = False
                End If

            ElseIf .JctType = 10 Then
                If .JCheckValve.LossType = 0 Then
                    IsValue = True
                    k = .JCheckValve.LossValue(diaChangeEnum.diaSolver) * .JCheckValve.LossMultiplierValue
                    X = .JCheckValve.XtSolver
                    Cd = .JCheckValve.FP

                ElseIf .JCheckValve.LossType = 7 Then 'Checks for Kv loss type
                    IsValue = True
                    Dim kv As Single
                    kv = .JCheckValve.LossValue(diaChangeEnum.diaSolver) * .JCheckValve.LossMultiplierValue
                    k = Kv_To_Cv(kv)
                    X = .JCheckValve.XtSolver
                    Cd = .JCheckValve.FP
                Else
                    IsValue = False
                End If

            ElseIf .JctType = 21 Then
                If .JReliefValve.LossType = 0 Then

                    IsValue = True
                    k = .JReliefValve.LossValue(diaChangeEnum.diaSolver) * .JReliefValve.LossMultiplierValue
                    X = .JReliefValve.XtSolver
                    Cd = .JReliefValve.FP

                ElseIf .JReliefValve.LossType = 7 Then 'Checks for Kv loss type
                    IsValue = True
                    Dim kv As Single
                    kv = .JReliefValve.LossValue(diaChangeEnum.diaSolver) * .JReliefValve.LossMultiplierValue
                    k = Kv_To_Cv(kv)
                    X = .JReliefValve.XtSolver
                    Cd = .JReliefValve.FP
                Else
                    IsValue = False
                End If

            ElseIf .JctType = 9 Then
                If .ModelStatus = 2 Or .ModelStatus = 6 Then
                    If .JControlValve.LossType = 0 Then
                        IsValue = True
                        ' Only model states 2 and 6 are checked, and they use the fully open Cv
                        ' and Xt rather than the current opening.
                        k = .JControlValve.FullyOpenCV
                        X = .JControlValve.FullOpenXt

                        Cd = .JControlValve.FP
                        If Cd <> 1 Then X = .JControlValve.XtpSolver
                    ElseIf .JControlValve.LossType = 7 Then 'Checks for Kv loss type
                        IsValue = True
                        k = .JControlValve.FullyOpenCV
                        X = .JControlValve.FullOpenXt
                        Cd = .JControlValve.FP
                        If Cd <> 1 Then X = .JControlValve.XtpSolver
                    End If
                Else
                    IsValue = False
                End If
            End If
        End With

        ' X is still 0 here when the junction type set no coefficients, or when a matching valve
        ' has a nonpositive Xt.
        If X <= 0 Then
            'Usually for orifice and pipe reduction.  Find pressure ratio in pipe

            a = JctObj(jct).PipeIndex(1)
            b = 2

            If a > 0 Then
                'Use pipe static pressure
                With PipeObj(a)
                    P = PStatic(a, .OutputPressureStag(b), .OutputMachNumber(b), .OutputGamma(b), .OutputRg(b), .OutputTemperatureStag(b), .OutputTemperatureStatic(b))
                    Po2 = PStatic(a, .OutputPressureStag(b), 1, .OutputGamma(b), .OutputRg(b), .OutputTemperatureStag(b), .OutputTemperatureStatic(b))
                    PC = .OutputGamma(b) / 1.4
                End With
            Else
                'Use jct Pressures
                a = JctObj(jct).PipeIndex(2)
                b = 1
                With JctObj(jct)
                    P = .OutputPressureStag
                    Po2 = PStatic(a, .OutputPressureStag, 1, PipeObj(a).OutputGamma(b), PipeObj(a).OutputRg(b), PipeObj(a).OutputTemperatureStag(b), PipeObj(a).OutputTemperatureStatic(b))
                    PC = PipeObj(a).OutputGamma(b) / 1.4
                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Function
                End With
            End If

            ' Pressure-drop ratio from the static pressure and the static pressure at Mach 1,
            ' divided by gamma over 1.4. For example, P = 100, Po2 = 52.8 and gamma 1.4 give X =
            ' 0.472.
            X = ((P - Po2) / P) / PC

        End If

        ' Without valve coefficients or a positive reduced area, no choked flow is computed and
        ' the result stays False.
        If IsValue = True Or Area1 > 0.00000001 Then
            If IsValue = True Then
                'Calculate flow at choking point
                N6 = 63.3
                PC = GAMMA / 1.4

                Call GetPandTStatic(Pipe, Po1, To1, M1, GAMMA, Rg, P, T)
                Rhoc = rho(Pipe, P, T, Rg, Z1)
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Function
                ' Choked flow from the valve coefficient, Cd, the pressure ratio X and the static
                ' density at the inlet state.
                ChokedFlow = k * 0.667 * N6 * Cd * (PC * X * P * Rhoc) ^ 0.5 / 3600 'from Crain's Pages 3-5,6
            Else
                'use Reduced Area
                If Area1 > 0.00000001 Then
                    ' Area-based choked flow at Mach 1 from stagnation pressure and temperature.
                    ChokedFlow = Area1 * Po1 / Sqrt(Abs(To1)) * MachFunction(1, GAMMA, Z1, Rg)
                End If

            End If


            ' Flow above 99.9% of the choked value counts as choked. With ChokedFlow 10, a flow of
            ' 9.995 is choked. If ChokedFlow stays 0, any nonzero flow counts as choked.
            If Abs(Flow1) > 0.999 * ChokedFlow Then
                'then flow is considered choked
                IsFlowChokedAtJct = True
            End If
        End If

    End Function

    Public Function IsFlowIntoJct(ByVal jct As Integer, ByVal Pipe As Integer) As Boolean
        'Returns True when the flow in the pipe is into the junction

        Dim JZ As Integer
        ' Pipe 0 stands for the junction's first pipe.
        If Pipe = 0 Then
            Pipe = JctObj(jct).PipeIndex(1)
        End If

        'Find out if Flow is into jct
        JZ = FindPipeEndpoint(Pipe, jct)
        ' Flow enters the junction when it is positive at pipe end 2 or negative at pipe end 1.
        ' Zero flow returns False.
        If PipeObj(Pipe).OutputFlowPipe > 0 And JZ = 2 Then
            Return True
        ElseIf PipeObj(Pipe).OutputFlowPipe < 0 And JZ = 1 Then
            'Backflow possible
            Return True
        Else
            Return False
        End If

    End Function

    Public Function IsFrictionLessLeg(ByRef Leg As Integer) As Boolean
        Dim PipeCtr As Integer
        Dim Pipe As Integer
        Dim JctIndex As Integer
        Dim Y As Integer
        Dim lossCoeff As Double
        Dim FL1 As Double
        Dim X1 As Long
        Dim a As Single
        Dim cv As Double

        Dim GAMMA As Double
        Dim M1 As Double
        Dim P As Double
        Dim RG1 As Double
        Dim T As Double
        Dim Z1 As Double

        ' A leg with no pipes returns True. Otherwise every pipe needs roughness type 7 and a zero
        ' loss coefficient at both end junctions, and the check stops at the first pipe that
        ' fails.
        IsFrictionLessLeg = True
        For PipeCtr = 1 To SolverLegObj(Leg).NumPipes
            Pipe = SolverLegObj(Leg).PipeIndex(PipeCtr)
            If PipeObj(Pipe).RoughnessType <> 7 Then
                IsFrictionLessLeg = False
                Exit Function
            End If
            JctIndex = PipeObj(Pipe).JctIndexAtPipeEnd(1)
            FL1 = SolverLegObj(Leg).FlowLeg
            lossCoeff = KJct(JctIndex, Pipe, FL1)
            If lossCoeff <> 0 Then
                IsFrictionLessLeg = False
                Exit Function
            End If

            JctIndex = PipeObj(Pipe).JctIndexAtPipeEnd(2)
            lossCoeff = KJct(JctIndex, Pipe, SolverLegObj(Leg).FlowLeg)  'use leg flow since For Each Pipe the flow is the same
            If lossCoeff <> 0 Then
                IsFrictionLessLeg = False
                Exit Function
            End If

        Next

    End Function
    Private Function IsKnownPressureAtEndOfLeg(ByRef Leg As Integer, ByRef EndPoint As Integer) As Boolean
        Dim jct As Integer = SolverLegObj(Leg).JctIndexAtEndPoint(EndPoint)
        ' Or does not short-circuit, so GetToppingArrIndex is called even when the first test is
        ' True.
        Return JctCanSetLegPressure(Leg, jct) Or GetToppingArrIndex(jct, 2)
    End Function
End Module
