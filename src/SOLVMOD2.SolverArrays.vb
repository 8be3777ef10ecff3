' Prepares the solver's global working arrays and fluid property tables before a run, and holds
' helpers used during solution. SetupSolverOnlyArrays_Arrow is the setup entry point: it sizes
' per-pipe and per-junction arrays and prepares pipe heat transfer sections. It then fills
' per-fluid property tables from the chosen database, or from SetupDemoFluidProps in demo mode 2,
' and seeds every pipe and junction with an averaged gas constant. SetPipesChokeStatus marks
' choked pipes along a leg, and PStag and PStatic convert between static and stagnation pressure.
' All routines read and write module-level state such as PipeObj, JctObj and the *_Prop arrays, so
' setup must run before the others.
Partial Module SOLVMOD2

    ''' <summary>
    ''' Sets ChokeStatus on a leg's pipes, walking them in flow direction. StartPipeIndex and
    ''' EndPipeIndex are pipe numbers mapped to positions through LocationInLeg, and zero means the
    ''' leg's first or last position. Example: five pipes with negative FlowLeg, StartPipeIndex 0,
    ''' and EndPipeIndex at position 3. The first loop visits 5, 4 and 3, leaving 5 and 4 UNCHOKED
    ''' and marking 3 CHOKED_REGULAR. The second loop then unchokes 2 and 1. Positions before the
    ''' start position are not touched.
    ''' </summary>
    Public Sub SetPipesChokeStatus(ByRef Leg As Integer, _
                                    ByVal StartPipeIndex As Integer, _
                                    ByVal EndPipeIndex As Integer)

        Dim i As Integer
        Dim StopIndex As Integer
        Dim StartIndex As Integer
        Dim PipeIndex As Integer
        Dim Inc As Integer
        Dim StartJctIncluded As Integer
        Dim EndJctIncluded As Integer

        'Find out the order the pipes are connected in the branch being
        ' defined in terms of start/end pipes
        If SolverLegObj(Leg).FlowLeg > 0 Then
            ' Positive FlowLeg walks positions 1 to NumPipes. Otherwise the walk runs backwards,
            ' so "start" and "stop" always follow the flow.
            StopIndex = SolverLegObj(Leg).NumPipes
            StartIndex = 1
            Inc = 1
        Else
            StopIndex = 1
            Inc = -1
            StartIndex = SolverLegObj(Leg).NumPipes
        End If


        'Determine what the start pump and pipe are in terms of location in the branch (not jct index)
        If StartPipeIndex > 0 Then
            ' LocationInLeg turns a pipe number into its position within this leg, which is what
            ' the loops index by.
            StartJctIncluded = SolverLegObj(Leg).LocationInLeg(StartPipeIndex)
        Else
            StartJctIncluded = StartIndex
        End If

        If EndPipeIndex > 0 Then
            EndJctIncluded = SolverLegObj(Leg).LocationInLeg(EndPipeIndex)
        Else
            EndJctIncluded = StopIndex
        End If

        'Set choke status for pipes in branch partial branch
        For i = StartJctIncluded To EndJctIncluded Step Inc
            PipeIndex = SolverLegObj(Leg).PipeIndex(i)
            ' When start and end positions coincide, this branch wins, so that pipe's status
            ' depends only on StartPipeIndex.
            If i = StartJctIncluded Then
                If StartPipeIndex > 0 Then
                    PipeObj(PipeIndex).ChokeStatus = ChokeParams.CHOKED_REGULAR
                Else
                    PipeObj(PipeIndex).ChokeStatus = ChokeParams.UNCHOKED
                End If
            ElseIf i = EndJctIncluded Then
                If EndPipeIndex > 0 Then
                    PipeObj(PipeIndex).ChokeStatus = ChokeParams.CHOKED_REGULAR
                Else
                    PipeObj(PipeIndex).ChokeStatus = ChokeParams.UNCHOKED
                End If
            Else
                PipeObj(PipeIndex).ChokeStatus = ChokeParams.UNCHOKED
            End If
        Next i

        'Set choke status for rest of pipes in branch
        For i = EndJctIncluded + Inc To StopIndex Step Inc
            ' Every position downstream of the end pipe is cleared, so a choke left over from an
            ' earlier call cannot survive past the new end point.
            PipeIndex = SolverLegObj(Leg).PipeIndex(i)
            PipeObj(PipeIndex).ChokeStatus = ChokeParams.UNCHOKED
        Next i


    End Sub

    ''' <summary>
    ''' Makes a junction hold only fluid nFluid: all NumberOfPureFluids concentrations are zeroed,
    ''' then that one is set to 1. nFluid must lie in 1..NumberOfPureFluids.
    ''' </summary>
    Private Sub SetPureJctConcentration(ByRef JctIndex As Integer, ByRef nFluid As Integer)

        Dim Jct As CJctCommon
        Dim i As Integer

        Jct = JctObj(JctIndex)

        For i = 1 To NumberOfPureFluids
            Jct.OutputConc(i) = 0
        Next i

        Jct.OutputConc(nFluid) = 1

        Jct = Nothing

    End Sub

    ''' <summary>
    ''' Fills the property slots of fluid 1 only, for demo mode 2. It writes into the *_Prop arrays
    ''' with ReDim on their members, so those arrays must already be sized, which
    ''' SetupSolverOnlyArrays_Arrow does before calling it.
    ''' </summary>
    Public Sub SetupDemoFluidProps()

        'WARNING:This routine is only intended for setting up the demo model 2
        '         with constant z and tabular cp; cv will be cp-R where
        '         cp is tabular data
        Dim nFluid As Integer
        Dim Fluid As CFluid


        'Set best guess values
        nFluid = 1

        Fluid = COMPDATA.SystemData.ProjectFluid(nFluid)
        Fluid.FluidName = "Air at Z = 0.7 (fixed for Demo Option #2)"
        Fluid.Z = 0.7

        Fluid.PcUnits = "None"
        Fluid.TcUnits = "None"
        Fluid.AcentricFactor = 0
        Fluid.MolecularWeight = 28.97
        Mw_Prop(nFluid) = Fluid.MolecularWeight
        ' Rg is derived from the molecular weight set just above, so the two lines must stay in
        ' this order.
        Rg_Prop(nFluid) = 1.9858532979618 / Mw_Prop(nFluid)

        Fluid.MaxTemp = 1000
        Fluid.MinTemp = -200
        Fluid.TemperatureUnits = "deg. R"

        Fluid = Nothing

        COMPDATA.SystemData.CompressibilityFactorUser = 0.7

        COMPDATA.SystemData.StateModel = StateModelEnum.StateModelZConstant
        COMPDATA.SystemData.EnthalpyModel = EnthalpyModelEnum.EnthalpyModelReference

        Tc_Prop(nFluid) = 0
        Pc_Prop(nFluid) = 0
        TRef_Prop(nFluid) = 540 'Using default b/c none specified
        HRef_Prop(nFluid) = 197.83 'Using default b/c none specified
        Temp_Prop(nFluid) = 4


        'Use values from air at 537 R
        ReDim cp_Prop(nFluid).con(4)
        ' The specific heat uses constants 0 and 1 (Number = 1), while viscosity uses three
        ' (Number = 2). Number records the highest constant index in use.
        cp_Prop(nFluid).con(0) = 0.23878
        cp_Prop(nFluid).con(1) = 0.000015376
        cp_Prop(nFluid).con(2) = 0
        cp_Prop(nFluid).con(3) = 0
        cp_Prop(nFluid).con(4) = 0
        cp_Prop(nFluid).Number = 1
        ReDim mu_Prop(nFluid).con(4)
        mu_Prop(nFluid).con(0) = 0.00001069593
        mu_Prop(nFluid).con(1) = 0.00000002265983
        mu_Prop(nFluid).con(2) = -0.00000000001802516
        mu_Prop(nFluid).con(3) = 0
        mu_Prop(nFluid).con(4) = 0
        mu_Prop(nFluid).Number = 2
        ReDim kt_Prop(nFluid).con(4)
        kt_Prop(nFluid).con(0) = 0.013395
        kt_Prop(nFluid).con(1) = 0.00001954
        kt_Prop(nFluid).con(2) = 0
        kt_Prop(nFluid).con(3) = 0
        kt_Prop(nFluid).con(4) = 0
        kt_Prop(nFluid).Number = 1

    End Sub

    ''' <summary>
    ''' Main setup pass, run once before solving. Arrays are rebuilt with ReDim without Preserve, so
    ''' any earlier contents are discarded. On a missing-conductivity error it exits early with
    ''' SolverError set. In that case the gas constant, STP and results arrays below are left unset.
    ''' </summary>
    Public Sub SetupSolverOnlyArrays_Arrow(Optional ByRef ShowIterateFormMessages As Boolean = False)

        Dim ErrMsg As Object
        Dim Pipe As CPipe
        '
        'must be a pipe here, not a definite jct
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim nFluid As Integer
        Dim rhoS As Single
        Dim retval As Integer
        Dim cpNum As Integer
        Dim muNum As Integer
        Dim ktNum As Integer
        Dim fluid As CFluid
        Dim SurfRough As Single
        Dim den As Single
        Dim cp As Single
        Dim jct As Integer
        Dim Z_SUM As Single
        Dim Z_AVG As Single
        Dim PipeWt As CPipeWallHT
        Dim N As Long
        Dim TT As Double


        'Allocate KLJ arrays based on new pipe capacity
        If ErrorTrap Then
            ' The handler is armed only when ErrorTrap is set; otherwise runtime errors propagate
            ' to the caller.
            On Error GoTo ErrorHandler
        End If
        If ShowIterateFormMessages = True Then
            FORMIterate.LST_Message.Items.Add("Setting up input...")

            'Scroll to the bottom
            FORMIterate.LST_Message.TopIndex = FORMIterate.LST_Message.Items.Count - 1
            Application.DoEvents()
        End If

        ' Pipe arrays are sized by MaxPipeIndex and junction arrays by MaxJctIndex, so both counts
        ' must be final before this runs.
        ReDim KLJ_UpJctFlowPositive(MaxPipeIndex)
        ReDim KLJ_UpJctFlowNegative(MaxPipeIndex)
        ReDim KLJ_DownJctFlowPositive(MaxPipeIndex)
        ReDim KLJ_DownJctFlowNegative(MaxPipeIndex)
        ReDim DP_In(MaxPipeIndex)
        ReDim DP_Out(MaxPipeIndex)
        ReDim JctConstant(MaxJctIndex, 4)
        ReDim P_Exit(MaxJctIndex)
        ReDim JctFluidSource(MaxJctIndex)
        ReDim Temperature_InFlowPipe(MaxJctIndex)
        ' cj is a local array and does not outlive this call.
        Dim cj(MaxJctIndex) As Single
        ReDim SpecialBalanceConcentration(MaxJctIndex)

        G = 32.17404 * COMPDATA.SystemData.Gravity

        'Create thermal conductivity object
        ConductivityObj = Nothing

        ' A fresh conductivity object replaces any earlier one on each setup.
        ConductivityObj = New CMatInsThermalProps
        With ConductivityObj
            retval = .SetupObj()
        End With

        For k = 1 To MaxPipeIndex
            With PipeObj(k)
                .SetEndElevationsToJcts()
                ' Starting stagnation temperature for both pipe ends: the ambient value when
                ' HeatTransferModel is 1, otherwise a fixed 530.
                If .HeatTransferModel <> 1 Then
                    .OutputTemperatureStag(1) = 530
                Else
                    .OutputTemperatureStag(1) = PipeObj(k).AmbientTemperatureDegR
                End If
                .OutputTemperatureStag(2) = .OutputTemperatureStag(1)

                'Create heat transfer nodes for pipes
                Select Case COMPDATA.SolutionData.SolutionMethod
                    Case SolutionMethodEnum.GRG_Setup_SPEC_Q, SolutionMethodEnum.GRG_Setup_SPEC_Q_DP, SolutionMethodEnum.GRG_Setup_SPEC_Q_P, SolutionMethodEnum.GRG_Setup_SPEC_Q_TEMP
                        Select Case .HeatTransferModel
                            Case XferModelEnum.XferType_INS, XferModelEnum.XferType_INS_PRES_NOT_CONSTANT
                                ' GRG setup methods with an insulated model get NumCompSections
                                ' wall sections, with at least one.
                                If .NumCompSections >= 1 Then
                                    .PipeWallHT.CreateSections(.NumCompSections, False)
                                Else
                                    .PipeWallHT.CreateSections(1, False)
                                End If
                                ' Seeds wall nodes 0..6 for every section 0..NumSections.
                                ' Non-positive entries take the ambient temperature, and node 0 is
                                ' also clipped by TemperatureLimit.
                                For i = 0 To 6
                                    For N = 0 To .PipeWallHT.NumSections
                                        If .PipeWallHT(i, N) <= 0 Then .PipeWallHT(i, N) = .AmbientTemperatureDegR
                                        If i = 0 Then .PipeWallHT(i, N) = TemperatureLimit(.PipeWallHT(i, N))
                                    Next N
                                Next i
                            Case XferModelEnum.XferType_ISO, XferModelEnum.XferType_ISO_ADIABATIC
                                .PipeWallHT.CreateSections(1, False)
                        End Select

                    Case SolutionMethodEnum.Simplified, SolutionMethodEnum.Simplified_PressureShort
                        ' Simplified methods take their section count from the solution settings,
                        ' with 0 raised to 1. Other solution methods create no sections here.
                        .NumCompSections = COMPDATA.SolutionData.NumInternalSectionsForSimpliedMethods
                        If .NumCompSections = 0 Then
                            .NumCompSections = 1
                        End If
                        .PipeWallHT.CreateSections(.NumCompSections, False)
                End Select
            End With
        Next k


        ' A pure gas, liquid or slurry forces a single fluid and no concentration balance. A
        ' mixture keeps the existing NumberOfPureFluids and turns the balance on only for two or
        ' more fluids.
        Select Case COMPDATA.SystemData.ProjectFluid(1).FluidType
            Case FluidTypeEnum.FluidTypeGas, FluidTypeEnum.FluidTypeLiquid, FluidTypeEnum.FluidTypeSlurry
                NumberOfPureFluids = 1
                COMPDATA.SolutionData.ConcentrationBalance = False

            Case FluidTypeEnum.FluidTypeMixture

                ' Every pipe and junction gets concentration arrays sized to the fluid count, even
                ' when a single-fluid mixture skips the balance.
                If NumberOfPureFluids = 1 Then
                    COMPDATA.SolutionData.ConcentrationBalance = False
                Else
                    COMPDATA.SolutionData.ConcentrationBalance = True
                End If
                For i = 1 To MaxPipeIndex
                    PipeObj(i).InitializeConcentrations(NumberOfPureFluids)
                Next i
                For i = 1 To MaxJctIndex
                    JctObj(i).InitializeConcentrations(NumberOfPureFluids)
                Next i

        End Select

        ReDim OldConcentration(NumberOfPureFluids)

        ' This branch-inflow table is only allocated when NumberOfComponentTypes(1) is positive.
        If COMPDATA.NumberOfComponentTypes(1) > 0 Then
            ReDim Concentration_BranchInFlow(MaxJctIndex, NumberOfPureFluids)
        End If

        ReDim MoleFractionHolder(NumberOfPureFluids)
        ReDim MassFractionHolder(NumberOfPureFluids)

        'If not demo, set up fluid properties
        ReDim HRef_Prop(NumberOfPureFluids)
        ReDim TRef_Prop(NumberOfPureFluids)
        ReDim Mw_Prop(NumberOfPureFluids)
        ReDim Rg_Prop(NumberOfPureFluids)
        ReDim Temp_Prop(NumberOfPureFluids)
        ReDim Tc_Prop(NumberOfPureFluids)
        ReDim Pc_Prop(NumberOfPureFluids)

        ReDim cp_Prop(NumberOfPureFluids)
        ReDim mu_Prop(NumberOfPureFluids)
        ReDim kt_Prop(NumberOfPureFluids)

        ReDim h_Prop(NumberOfPureFluids)
        ReDim rho_Prop(NumberOfPureFluids)

        ' SetUpFluidSource runs after the property arrays are resized and before they are filled.
        Call SetUpFluidSource()

        ' Demo mode 2 replaces all database lookups with the fixed values in SetupDemoFluidProps.
        If DemoType = 2 Then
            SetupDemoFluidProps()
        Else
            For nFluid = 1 To NumberOfPureFluids
                Select Case COMPDATA.SystemData.DatabaseSource
                    Case DatabaseEnum.USE_COST180
                        Mw_Prop(nFluid) = 18.016
                        Rg_Prop(nFluid) = 1.9858532979618 / Mw_Prop(nFluid)
                        Temp_Prop(nFluid) = 4
                    Case DatabaseEnum.USE_AFT_STANDARD
                        ' The variable jct is never assigned in this routine, so it is passed as
                        ' 0.
                        Mw_Prop(nFluid) = Chempak.AFTGetPureProperty(9, nFluid, jct)
                        Rg_Prop(nFluid) = 1.9858532979618 / Mw_Prop(nFluid)
                        Temp_Prop(nFluid) = 4
                    Case DatabaseEnum.USE_USER_DEFINED

                        fluid = COMPDATA.SystemData.ProjectFluid(nFluid)
                        Mw_Prop(nFluid) = fluid.MolecularWeight
                        Rg_Prop(nFluid) = 1.9858532979618 / fluid.MolecularWeight
                        If UnitsExist(fluid.TcUnits) Then Tc_Prop(nFluid) = ConvertTemperature(fluid.TC, fluid.TcUnits, "deg. R")
                        If UnitsExist(fluid.PcUnits) Then Pc_Prop(nFluid) = ConvertPressure(fluid.PC, fluid.PcUnits, "psia", -1)
                        ' A RefTemp of -99999 or below, or missing units, leaves TRef at 0.
                        If UnitsExist(fluid.TemperatureUnits) And fluid.RefTemp > -99999 Then
                            TRef_Prop(nFluid) = ConvertTemperature(fluid.RefTemp, fluid.TemperatureUnits, "deg. R")
                        Else
                            TRef_Prop(nFluid) = 0
                        End If
                        If UnitsExist(fluid.RefEnthalpyUnits) Then
                            HRef_Prop(nFluid) = fluid.RefEnthalpy * Convert_To_Btu_p_lbm(fluid.RefEnthalpyUnits)
                        Else
                            HRef_Prop(nFluid) = 0
                        End If

                        ' Stores a code for the user's temperature units, for example "deg. F"
                        ' gives 2. An unlisted string leaves the slot at 0 from the ReDim.
                        Select Case fluid.TemperatureUnits
                            Case "deg. C"
                                Temp_Prop(nFluid) = 1
                            Case "deg. F"
                                Temp_Prop(nFluid) = 2
                            Case "deg. K"
                                Temp_Prop(nFluid) = 3
                            Case "deg. R"
                                Temp_Prop(nFluid) = 4
                        End Select
                        ReDim cp_Prop(nFluid).con(4)
                        ReDim mu_Prop(nFluid).con(4)
                        ReDim kt_Prop(nFluid).con(4)
                        ' Scans constants 0..4 after converting them to internal units. For
                        ' specific heat, Number becomes the last nonzero index. For viscosity and
                        ' conductivity, it becomes the last index whose converted value is
                        ' nonzero.
                        For j = 0 To 4
                            If CBool(fluid.SpecificHeatConstant(j)) And UnitsExist(fluid.SpecificHeatUnits) Then
                                cp_Prop(nFluid).con(j) = fluid.SpecificHeatConstant(j) * Convert_To_Btu_p_lbm_R(fluid.SpecificHeatUnits)
                                cp_Prop(nFluid).Number = j
                            End If

                            If CBool(fluid.ViscosityConstant(j)) And UnitsExist(fluid.ViscosityUnits) Then
                                mu_Prop(nFluid).con(j) = fluid.ViscosityConstant(j) * Convert_To_lbm_p_sec_ft(fluid.ViscosityUnits)
                                If mu_Prop(nFluid).con(j) <> 0 Then mu_Prop(nFluid).Number = j
                            End If

                            If CBool(fluid.ThermalConductivityConstant(j)) And UnitsExist(fluid.ThermalConductivityUnits) Then
                                kt_Prop(nFluid).con(j) = fluid.ThermalConductivityConstant(j) * Convert_To_Btu_p_hr_ft_R(fluid.ThermalConductivityUnits)
                                If kt_Prop(nFluid).con(j) <> 0 Then kt_Prop(nFluid).Number = j
                            End If
                        Next j
                        ' With no conductivity constants at all, any insulated pipe whose first
                        ' resistance is applied stops setup with FLUID_PROPERTY_ERROR.
                        If kt_Prop(nFluid).Number = 0 And kt_Prop(nFluid).con(0) = 0 Then
                            For k = 1 To MaxPipeIndex
                                If (PipeObj(k).HeatTransferModel = XferModelEnum.XferType_INS Or PipeObj(k).HeatTransferModel = XferModelEnum.XferType_INS_PRES_NOT_CONSTANT) AndAlso PipeObj(k).HTResistance(1).Applied <> 0 Then
                                    ErrMsg = "Internal pipe convection was selected for pipe " & Trim(Str(PipeObj(k).Number)) & ","
                                    ErrMsg = ErrMsg + " but no thermal conductivity has been entered for the fluid " + COMPDATA.SystemData.ProjectFluid(nFluid).FluidName + "."
                                    ErrMsg = ErrMsg + " Cannot run model."
                                    Beep()
                                    ShowMessage(ErrMsg, 64, -1)
                                    SolverError = SolverErrorEnum.FLUID_PROPERTY_ERROR
                                    Exit Sub
                                End If
                            Next k
                        End If


                        'Enthalpy and density tables
                        If UnitsExist(fluid.EnthalpyUnits) Then
                            ' Despite its name, cp here holds the enthalpy unit factor that scales
                            ' every table constant below.
                            cp = Convert_To_Btu_p_lbm(fluid.EnthalpyUnits)
                            ReDim h_Prop(nFluid).RefPressure(9)
                            ReDim h_Prop(nFluid).Number(9)
                            ReDim h_Prop(nFluid).con(9, 4)
                            ' Up to 10 pressure rows are read. The first non-positive pressure
                            ' ends the scan, and NData counts the rows kept.
                            For j = 0 To 9
                                If fluid.EnthalpyTablePressurePoint(j) > 0 Then
                                    h_Prop(nFluid).NData = h_Prop(nFluid).NData + 1
                                    h_Prop(nFluid).RefPressure(j) = ConvertPressure(fluid.EnthalpyTablePressurePoint(j), fluid.Pressure_EnthalpyUnits, "psia", -1)
                                    For k = 0 To 4
                                        h_Prop(nFluid).con(j, k) = fluid.EnthalpyConstant(j, k) * cp
                                        If h_Prop(nFluid).con(j, k) <> 0 Then h_Prop(nFluid).Number(j) = k
                                    Next k
                                Else
                                    Exit For
                                End If
                            Next j
                        End If

                        If UnitsExist(fluid.DensityTableUnits) Then
                            rhoS = Convert_To_lbm_ft3(fluid.DensityTableUnits)
                            ReDim rho_Prop(nFluid).RefPressure(9)
                            ReDim rho_Prop(nFluid).Number(9)
                            ReDim rho_Prop(nFluid).con(9, 4)
                            ' Unlike the enthalpy table, a non-positive density row is skipped
                            ' rather than ending the scan, so NData counts all positive rows.
                            For j = 0 To 9
                                If fluid.DensityPressurePoint(j) > 0 Then
                                    rho_Prop(nFluid).NData = rho_Prop(nFluid).NData + 1
                                    rho_Prop(nFluid).RefPressure(j) = ConvertPressure(fluid.DensityPressurePoint(j), fluid.Pressure_DensityUnits, "psia", -1)
                                    For k = 0 To 4
                                        rho_Prop(nFluid).con(j, k) = fluid.DensityTableConstant(j, k) * rhoS
                                        If rho_Prop(nFluid).con(j, k) <> 0 Then rho_Prop(nFluid).Number(j) = k
                                    Next k
                                End If
                            Next j
                        End If
                        fluid = Nothing
                End Select
            Next nFluid
        End If
        Dim GasConstantAverage As Single
        'Setup for estimation of gas constant in jct estimations
        For nFluid = 1 To NumberOfPureFluids
            ' Z_SUM is a local starting at 0, so this is a plain unweighted mean. For example, Rg
            ' values 0.0686 and 0.1103 give 0.08945.
            Z_SUM = Z_SUM + Rg_Prop(nFluid)
        Next nFluid
        GasConstantAverage = Z_SUM / NumberOfPureFluids

        For k = 1 To MaxPipeIndex
            With PipeObj(k)
                ' Both ends of each pipe and every junction start from the same averaged gas
                ' constant.
                .OutputRg(1) = GasConstantAverage
                .OutputRg(2) = GasConstantAverage
            End With
        Next k
        For j = 1 To MaxJctIndex
            JctObj(j).OutputRg = GasConstantAverage
        Next j


        'Update STP properties now that units are setup
        STP_PRESSURE = ConvertPressure(COMPDATA.SystemData.STPPressure, COMPDATA.SystemData.STPPressureUnits, "", -1)
        ' STP values are converted to the internal units (empty target units), then pushed to the
        ' components through UpdateSTPConditions.
        STP_TEMPERATURE = ConvertTemperature(COMPDATA.SystemData.STPTemperature, COMPDATA.SystemData.STPTemperatureUnits, "")
        UpdateSTPConditions(1, COMPDATA.objtypesEnum.objtypePipe)

        ' Pumps controlled by flow in standard or normal units refresh their density-dependent
        ' values here, after the STP conditions are set.
        For i = 1 To COMPDATA.NumberOfComponentTypes(ComponentClassEnum.CompNamePump)
            j = JctPump(i).JctIndex
            With JctObj(j).JPump
                If .ControlType = PumpControlTypeEnum.ControlTypeFlowrate Then
                    If IsStdNormFlow(.ControlUnits) Then
                        .UpdateDensityDependentValues()
                    End If
                End If
            End With
        Next i

        '12/04/07 Now set., v5.0 # of pipe results segments is based on max num sections across all hts for the
        '   high accuracy orthogonal collocation method; other methods use 200 segments
        MaxPipeResultsSegments = MaxNumPipeSegmentsFixed()
        ' Only the high accuracy collocation method uses the computed segment count; every other
        ' method uses 200.
        If COMPDATA.SolutionData.SolutionMethod <> (SolutionMethodEnum.OrthogonalCollocationHighAccuracy) Then MaxPipeResultsSegments = 200

        ReDim InternalPipeResults(MaxPipeIndex, MaxPipeResultsSegments)
        ReDim ActualPipeResultsSegments(MaxPipeIndex)

        Exit Sub

ErrorHandler:

        ' Error 9 (subscript out of range) with at most one trap level returns silently with
        ' SolverError 9. Any other error shows a message and keeps GENERAL_ERROR.
        SolverError = SolverErrorEnum.GENERAL_ERROR 'Set to general error
        If Err.Number = 9 And numErrorTraps <= 1 Then
            SolverError = Err.Number
            Exit Sub
        End If

        ErrMsg = "The following error occurred during model setup:" & vbCrLf & vbCrLf
        ErrMsg = ErrMsg & Space(6) & CMDialogErrorCheck(Err.Number)
        Beep()
        ShowMessage(ErrMsg, 64, -1)


    End Sub

    Private Sub SetPurePipeConcentration(ByRef PipeIndex As Integer, ByRef nFluid As Integer)

        Dim Pipe As CPipe
        Dim i As Integer

        Pipe = PipeObj(PipeIndex)

        For i = 1 To NumberOfPureFluids
            Pipe.OutputConc(i) = 0
        Next i

        Pipe.OutputConc(nFluid) = 1

        Pipe = Nothing

    End Sub


    ''' <summary>
    ''' Returns stagnation pressure from static pressure P_1 and Mach M1, clipped by PressureLimit.
    ''' Example of the default branch with gamma 1.4 and M 0.5: 1 + 0.2 × 0.25 = 1.05, and 1.05^3.5
    ''' ≈ 1.186, so 100 becomes about 118.6.
    ''' </summary>
    Public Function PStag( _
ByVal Pipe As Integer, _
ByRef P_1 As Double, _
ByVal M1 As Double, _
ByVal gamma1 As Double, _
ByVal Rg1 As Double, _
ByVal TStag1 As Double, _
ByVal TStatic1 As Double, _
Optional ByRef CpAtAvgT As Single = -1) As Double

        Dim TAvg As Double
        Dim Cp As Double
        Dim zDef As Double
        Dim pht As Double

        ' And binds tighter than Or, so the first test is Pipe = 0 together with the standard
        ' database. Any single true term selects the plain isentropic formula.
        If Pipe = 0 And COMPDATA.SystemData.DatabaseSource = DatabaseEnum.USE_AFT_STANDARD Or Pipe < 0 Or (TStag1 <= 0 And TStatic1 <= 0) Or Not COMPDATA.SolutionData.UseImprovedStagStaticMethod Or COMPDATA.SystemData.GammaAccuracy = GammaAccuracyEnum.METHOD_1 Then
            'No data defined at TStag1 or TStatic1 or a pure fluid or a jct or a pipe in the holding area,
            'or no AFT pure fluid data (required for improved method),
            'or improved method turned off,
            'or gamma (CP) accuracy set to L(linear)K(kistler) method 1:
            '   use default isentropic calculation (e = cp/cv = gamma)
            PStag = P_1 * (1 + (gamma1 - 1) / 2 * M1 ^ 2) ^ (gamma1 / (gamma1 - 1))

        Else
            'Caluclate Cp at temperature average
            If CpAtAvgT <= 0 Then
                ' The temperature is the mean of stagnation and static when both are positive,
                ' otherwise whichever is positive. For example, 540 and 520 give 530.
                If TStag1 > 0 And TStatic1 > 0 Then
                    'Use average static and stagnation temperature
                    TAvg = (TStag1 + TStatic1) / 2
                ElseIf TStag1 > 0 Then
                    'Use stagnation temperature
                    TAvg = TStag1
                ElseIf TStatic1 > 0 Then
                    'Use static temperature
                    TAvg = TStatic1
                End If
                ' The Cp obtained here replaces gamma1 - 1 in the improved formula with gamma1 ×
                ' (1 - 1/Cp). The lookup runs only when CpAtAvgT is not positive.
                GetProps_Cp_Gamma_Z_ASonic(Pipe, TAvg, P_1, CpAtAvgT, Cp, zDef, pht, False, 0, 0, 0, 0, False, True)
            End If
            'Calculate gamma using current CpAtAvgT
            'Calculate gamma at avg pressure/avg temperature using KISTLER Cv method
            PStag = P_1 * (1 + gamma1 / 2 * (1 - 1 / Cp) * M1 ^ 2) ^ (gamma1 / (gamma1 - 1))
        End If

        'Limit the pressure per the heirarchy
        PStag = PressureLimit(PStag)

    End Function

    ''' <summary>
    ''' Inverse of PStag: the same branch rules and property lookup, with a negated exponent. In the
    ''' default branch with gamma 1.4 and M 0.5, 118.6 returns to about 100.
    ''' </summary>
    Public Function PStatic( _
ByVal Pipe As Integer, _
ByRef Po_1 As Double, _
ByVal M1 As Double, _
ByVal gamma1 As Double, _
ByVal Rg1 As Double, _
ByVal TStag1 As Double, _
ByVal TStatic1 As Double, _
Optional ByRef CpAtAvgT As Single = -1) As Double


        'No data defined at TStag1 or TStatic1 or a pure fluid or a jct or a pipe in the holding area
        'or improved method turned off
        'or no SISO data (required for improved method),
        'or improved method turned off,
        'or gamma[1] set to method 1
        '   use default calculation (e = cp/cv = gamma)
        Dim TAvg As Double
        Dim Cp As Double
        Dim zDef As Double
        Dim pht As Double

        ' The same precedence as in PStag applies: the database test pairs only with Pipe = 0.
        If Pipe = 0 And COMPDATA.SystemData.DatabaseSource = DatabaseEnum.USE_AFT_STANDARD Or Pipe < 0 Or (TStag1 <= 0 And TStatic1 <= 0) Or Not COMPDATA.SolutionData.UseImprovedStagStaticMethod Or COMPDATA.SystemData.GammaAccuracy = GammaAccuracyEnum.METHOD_1 Then
            'No data defined at TStag1 or TStatic1 or a pure fluid or a jct or a pipe in the holding area
            'or improved method turned off
            'or no SISO data (required for improved method),
            'or improved method turned off,
            'or gamma[1] set to method 1
            '   use default calculation (e = cp/cv = gamma)
            PStatic = Po_1 * (1 + (gamma1 - 1) / 2 * M1 ^ 2) ^ (-gamma1 / (gamma1 - 1))
        Else
            'Caluclate Cp at temperature average
            If CpAtAvgT <= 0 Then
                If TStag1 > 0 And TStatic1 > 0 Then
                    'Use average static and stagnation temperature
                    TAvg = (TStag1 + TStatic1) / 2
                ElseIf TStag1 > 0 Then
                    'Use stagnation temperature
                    TAvg = TStag1
                ElseIf TStatic1 > 0 Then
                    'Use static temperature
                    TAvg = TStatic1
                End If
                ' Po_1 stands in for pressure in the property lookup, so Cp is taken at stagnation
                ' pressure rather than static.
                GetProps_Cp_Gamma_Z_ASonic(Pipe, TAvg, Po_1, CpAtAvgT, Cp, zDef, pht, False, 0, 0, 0, 0, False, True)
            End If
            'Calculate gamma using current CpAtAvgT
            'Calculate gamma at avg pressure/avg temperature using KISTLER Cv method
            PStatic = Po_1 * (1 + gamma1 / 2 * (1 - 1 / Cp) * M1 ^ 2) ^ (-gamma1 / (gamma1 - 1))
        End If

        'Limit the pressure per the heirarchy
        PStatic = PressureLimit(PStatic)

    End Function

End Module
