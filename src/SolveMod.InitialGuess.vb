Option Compare Text
Option Strict Off
Option Explicit On



Imports VB = Microsoft.VisualBasic
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraEditors
Imports System.Math
Imports System.Data.SqlClient
Imports System.Drawing.Printing

Imports VBMath = Microsoft.VisualBasic.VBMath
Imports Microsoft.VisualBasic.FileIO


Partial Module SolveMod

#Region "Solve"

    ''' <summary>
    ''' Sets starting pressures, temperatures, concentrations, flows, Mach numbers and pump pressure
    ''' rises, then checks for choking. Failures are reported through SolverError.
    ''' </summary>
    Private Sub InitialGuess(Optional ByRef ShowFormIterateMessages As Boolean = False)
        '*******************************************************************
        '**
        '**  FUNCTION: InitialGuess
        '**
        '**  DESCRIPTION:
        '**    The purpose of this procedure is to provide initial guesses
        '**      for junction pressures and/or temperatures that are not
        '**      already specified.
        '**
        '*******************************************************************

        Dim i As Integer

        ' Initialize total iteration counts to zero so that they are not
        ' cumulative for the same calculation
        TotalTHIterations = 0
        TotalCIterations = 0
        TotalFlowIterations = 0
        TotalPIterations = 0
        TotalOptimizationCalls = 0

        'Reset the counter for the history
        HistoryNumber = 0

        ' Without ErrorTrap, runtime errors go to the caller instead of ErrorHandler.
        If ErrorTrap Then
            On Error GoTo ErrorHandler
        End If

        Dim ptotBasic As Double
        Dim PtotCp As Double
        Dim Count As Integer
        Dim cpCount As Integer
        Dim AvgTemp As Double
        Dim TempValue As Double
        Dim bFirstOptGuessFlag As Boolean
        Dim JctCount As Integer
        Dim Cp As Single
        Dim CMFunc As Double
        Dim PercentPipeLeg As Single
        Dim IsPureConcentration As Boolean
        Dim Idx As Integer
        Dim PipeIndex As Integer
        Dim JctIndex As Integer
        Dim LegIndex As Integer
        Dim AvgPressure As Single
        Dim vLegJctPress As Single
        Dim vPress As Integer
        Dim vFlow As Single
        Dim vFlowSngl As Single
        Dim vTemp As Single
        Dim FlowBranch As CJctBranch
        Dim JctCommon As CJctCommon
        Dim JctCommon2 As CJctCommon
        Dim JctPump As CJctPump
        Dim SprayJct As CJctSpray
        Dim JctIndexAtPipeExit As Integer
        Dim FlowBranchLeg As CLegObject
        Dim LegObj As CLegObject
        Dim strTemp As String
        Dim bUnMappedChoke As Boolean

        If ShowFormIterateMessages Then
            Dim strMessage As String = "Initializing model..."
            AddMessageToIterateForm(strMessage)
            FORMIterate.LST_Message.TopIndex = FORMIterate.LST_Message.Items.Count - 1

            System.Windows.Forms.Application.DoEvents()
        End If

        ' NEQNS must be set before the junction-count check below compares MaxJctIndex against it.
        SetNEQNS()

        FlowRateMinAllowed = 0.0#

        'Set initial static pressure/temp
        vLegJctPress = 0
        vTemp = 0

        JctCount = 0
        vPress = 0

        'set junction pressures
        For JctIndex = 1 To MaxJctIndex

            Select Case JctObj(JctIndex).JctType

                Case 2
                    JctCommon = JctObj(JctIndex)
                    ' Junctions of this type add the midpoint of static and stagnation pressure.
                    ' Case 28 adds nothing.
                    vLegJctPress = vLegJctPress + 1 / 2 * (JctCommon.OutputPressureStatic + JctCommon.OutputPressureStag)
                    JctCommon = Nothing
                    vPress = vPress + 1

                Case 28

                Case 4
                    vLegJctPress = vLegJctPress + JctObj(JctIndex).OutputPressureStag
                    vPress = vPress + 1

                Case 8
                    If Is_Exit_Type(JctIndex) Then
                        vLegJctPress = vLegJctPress + JctObj(JctIndex).OutputPressureStag
                        vPress = vPress + 1
                    End If

                Case 12
                    If Is_Exit_Type(JctIndex) Then
                        vLegJctPress = vLegJctPress + JctObj(JctIndex).OutputPressureStag
                        vPress = vPress + 1
                    End If

                Case 21
                    If Is_Exit_Type(JctIndex) Then
                        If ReliefValveType(JctIndex) = 2 _
                        Or ReliefValveType(JctIndex) = 3 Then
                            vLegJctPress = vLegJctPress + JctObj(JctIndex).OutputPressureStag
                            vPress = vPress + 1
                        End If

                    End If

                Case 9
                    'PRVs may reverse direction during iterations
                    If JctIsPRV(JctIndex) Then
                        vLegJctPress = vLegJctPress + (JctObj(JctIndex).OutputPressureStatic + JctObj(JctIndex).OutputPressureStag) / 2
                        vPress = vPress + 1
                    ElseIf JctIsPSV(JctIndex) Then
                        vLegJctPress = vLegJctPress + (JctObj(JctIndex).OutputPressureStatic + JctObj(JctIndex).OutputPressureStag) / 2
                        vPress = vPress + 1
                    ElseIf JctIsFCV(JctIndex) Then
                    End If

                Case 17
                    ' Pumps in control state 5 or higher contribute their control pressure.
                    If PumpCtrlState(JctIndex) >= 5 Then
                        JctPump = JctObj(JctIndex).JPump
                        vLegJctPress = vLegJctPress + JctPump.PumpControlPressure
                        vPress = vPress + 1
                        JctPump = Nothing
                    End If

                Case 16
                    SprayJct = JctObj(JctIndex).JSpray
                    PipeIndex = JctObj(JctIndex).PipeIndex(1)
                    vLegJctPress = vLegJctPress + UNITS.ConvertPressure(SprayJct.ExitPressure, SprayJct.ExitPressureUnits)
                    vPress = vPress + 1
                    SprayJct = Nothing

            End Select

            ' Junctions with model status 1, 3 or 4 start with zero junction flow.
            If JctObj(JctIndex).ModelStatus = 1 Then
                JctObj(JctIndex).FlowJct = 0
            ElseIf JctObj(JctIndex).ModelStatus = 3 Or _
                   JctObj(JctIndex).ModelStatus = 4 Then
                JctObj(JctIndex).FlowJct = 0
            End If

        Next JctIndex

        Count = 1

        'Computes average if possible
        If MaxJctIndex > NEQNS Then
            ' The average covers only junctions counted in vPress in the loop above, not every
            ' junction.
            AvgPressure = vLegJctPress / vPress
        Else
            ' With no more junctions than equations, ErrorHandler sets SolverError to
            ' GENERAL_ERROR and shows the initialization message.
            GoTo ErrorHandler
        End If

        For JctIndex = 1 To MaxJctIndex

            'unless we already know the pressure
            If IsKnownPressure(JctIndex) Or IsSetToppingJct(JctIndex) Or _
              (JctObj(JctIndex).JctType = 16 And JctObj(JctIndex).JctEqnNumber = 0) Or _
              (ReliefValveType(JctIndex) = 3 And JctObj(JctIndex).JctEqnNumber = 0) Then

            Else
                'Sets the pressure for each jct in the system
                If UnitsExist(JctObj(JctIndex).InitialPressureUnits) = False Then
                    ' Count flips sign only for junctions that reach this branch, so successive
                    ' unknown junctions get guesses alternately below and above the average and
                    ' never all start at the same pressure. With an average of 100: junction 1
                    ' gives 100*(1-0.001)=99.9, junction 2 gives 100*(1+0.002)=100.2, junction 3
                    ' gives 99.7.
                    Count = -1 * Count
                    ptotBasic = AvgPressure * (1 + (Count * 0.001 * JctIndex))

                    ' If the average is near zero, the guess becomes 0.1 times the index (junction
                    ' 5 gets 0.5), so guesses stay nonzero and differ from each other.
                    If System.Math.Abs(ptotBasic) < 0.01 Then
                        ptotBasic = JctIndex * 0.1
                    End If
                    ' Abs keeps the guess positive once 0.001*JctIndex passes 1. For example,
                    ' junction 1201 with Count -1 and an average of 100 gives 100*(1-1.201)=-20.1,
                    ' which is stored as 20.1.
                    JctObj(JctIndex).OutputPressureStag = System.Math.Abs(ptotBasic)
                Else 'user entered a pressure
                    ' Pressure guesses are held in psia.
                    JctObj(JctIndex).OutputPressureStag = UNITS.ConvertPressure(CType(JctObj(JctIndex).InitialPressure, Single), JctObj(JctIndex).InitialPressureUnits, "psia")
                End If
            End If

        Next JctIndex


        ' Handle heats
        If OUTPUT.IsHeatTransferModeled() Then

            ' Cases 2 and 4 add the midpoint of static and stagnation temperature. Case 1 adds its
            ' boundary temperature only for positive boundary flow with a flag other than 1. Case
            ' 3 counts only when JFlowKnown.Position is 0.
            For JctIndex = 1 To MaxJctIndex
                Select Case JctObj(JctIndex).JctType
                    Case 2, 4
                        vTemp = vTemp + 1 / 2 * (JctObj(JctIndex).OutputTemperatureStatic + JctObj(JctIndex).OutputTemperatureStag)
                        JctCount = JctCount + 1

                        '*******************  Assign an initial Guess on the temps for boundary conditions ********************
                    Case 1
                        If UnitsExist(JctObj(JctIndex).InitialTemperatureUnits) = False Then

                            FlowBranch = JctObj(JctIndex).JBranch
                            If FlowBranch.BoundaryFlow > 0 And FlowBranch.BoundaryTempEnthFlag <> 1 Then
                                JctObj(JctIndex).OutputTemperatureStag = UNITS.ConvertTemperature(FlowBranch.BoundaryTemperature, FlowBranch.BoundaryTemperatureUnits, "deg. R")
                                JctObj(JctIndex).OutputTemperatureStag = TemperatureLimit(JctObj(JctIndex).OutputTemperatureStag)
                                JctObj(JctIndex).OutputTemperatureStatic = JctObj(JctIndex).OutputTemperatureStag
                                vTemp = vTemp + JctObj(JctIndex).OutputTemperatureStag
                                JctCount = JctCount + 1
                            End If
                            FlowBranch = Nothing
                        Else
                            JctCommon = JctObj(JctIndex)
                            JctCommon.OutputTemperatureStag = UNITS.ConvertTemperature(CType(JctCommon.InitialTemperature, Single), JctCommon.InitialTemperatureUnits)
                            JctCommon.OutputTemperatureStag = TemperatureLimit(JctCommon.OutputTemperatureStag)
                            JctCommon.OutputTemperatureStatic = JctCommon.OutputTemperatureStag
                            vTemp = vTemp + JctCommon.OutputTemperatureStag
                            JctCount = JctCount + 1
                            JctCommon = Nothing
                        End If
                    Case 3
                        '******************** Exit Nodes *****************

                        JctCommon = JctObj(JctIndex)
                        If JctCommon.JFlowKnown.Position = 0 Then
                            vTemp = vTemp + 1 / 2 * (JctCommon.OutputTemperatureStatic + JctCommon.OutputTemperatureStag)
                            JctCount = JctCount + 1
                        End If
                        JctCommon = Nothing
                End Select
            Next JctIndex

            Count = 1
            ' If no junction contributed, temperatures are left as they are and no average is
            ' formed.
            If JctCount > 0 Then

                AvgTemp = vTemp / JctCount

                AvgTemp = TemperatureLimit(AvgTemp)

                For JctIndex = 1 To MaxJctIndex
                    JctCommon = JctObj(JctIndex)

                    'Sets temp to avgtemp on every junction unless:
                    '   we already know the temp at the junction
                    ' when the user enters a temp at a junction, it is
                    ' probably the same as the temp of the fluid upstream
                    ' and generally won't want to use avgtemp ? i.e. cause it
                    ' to be mixed with other flows.
                    '
                    If IsKnownTemperature(JctIndex) = True Then
                        'do nothing
                    Else
                        If UnitsExist(JctCommon.InitialTemperatureUnits) = False Then
                            JctCommon.OutputTemperatureStag = AvgTemp
                        Else
                            JctCommon.OutputTemperatureStag = UNITS.ConvertTemperature(CType(JctCommon.InitialTemperature, Single), JctCommon.InitialTemperatureUnits, "deg. R")
                            JctCommon.OutputTemperatureStag = TemperatureLimit(JctCommon.OutputTemperatureStag)
                        End If
                    End If

                    JctCommon = Nothing
                Next JctIndex
            End If
        End If


        'Initialize the pipe concentrations
        'By default the concentration of the pipes is set
        ' equal concentration of all the fluids
        'if there is just single fluid then the concentration should be
        'concentration of that fluid set to ONE
        For PipeIndex = 1 To MaxPipeIndex

            ' A single pure fluid gets concentration 1. A single project fluid copies its mixture
            ' fractions. Otherwise every pure fluid gets an equal share; 4 fluids give 0.25 each,
            ' and "/" divides in floating point.
            If NumberOfPureFluids = 1 Then

                PipeObj(PipeIndex).OutputConc(1) = 1

            ElseIf COMPDATA.SystemData.NumberOfProjectFluids = 1 Then
                'if only one fluid in the project is a mixture
                'then use the component fractions for that
                For i = 1 To COMPDATA.SystemData.ProjectFluid(1).CPNumFluidsInMixture
                    PipeObj(PipeIndex).OutputConc(i) = COMPDATA.SystemData.ProjectFluid(1).CPMixture(i).MixtureFraction
                Next
            Else
                'if more than one fluid in the project is a mixture the
                'then by default divide the concentration equally among them
                For i = 1 To NumberOfPureFluids
                    PipeObj(PipeIndex).OutputConc(i) = 1 / NumberOfPureFluids
                Next
            End If
        Next PipeIndex

        '***** Solver is now designed to used user entered flow in every pipe not just
        '***** the flow in the first pipe of every leg.
        For LegIndex = 1 To NumSolverLegObjs

            For Idx = 1 To SolverLegObj(LegIndex).NumPipes

                ' This runs once per pipe of the leg. It only fills values that are still zero, so
                ' repeats change nothing. The known-flow exit junction takes the other end's
                ' temperature and a pressure 0.1 below it, for example 49.9 from 50.
                If JctObj(SolverLegObj(LegIndex).FirstJctIndex).JctType = 3 Then
                    JctIndex = SolverLegObj(LegIndex).FirstJctIndex

                    If JctObj(JctIndex).JFlowKnown.Position = 1 Then
                        If JctObj(JctIndex).OutputTemperatureStag = 0 Then
                            TempValue = JctObj(SolverLegObj(LegIndex).LastJctIndex).OutputTemperatureStag
                            JctObj(JctIndex).OutputTemperatureStag = TemperatureLimit(TempValue)
                        End If
                        If JctObj(JctIndex).OutputPressureStag = 0 Then
                            JctObj(JctIndex).OutputPressureStag = JctObj(SolverLegObj(LegIndex).LastJctIndex).OutputPressureStag - 0.1
                        End If
                    End If
                ElseIf JctObj(SolverLegObj(LegIndex).LastJctIndex).JctType = 3 Then
                    JctIndex = SolverLegObj(LegIndex).LastJctIndex

                    If JctObj(JctIndex).JFlowKnown.Position = 1 Then
                        If JctObj(JctIndex).OutputTemperatureStag = 0 Then
                            TempValue = JctObj(SolverLegObj(LegIndex).FirstJctIndex).OutputTemperatureStag
                            JctObj(JctIndex).OutputTemperatureStag = TemperatureLimit(TempValue)
                        End If
                        If JctObj(JctIndex).OutputPressureStag = 0 Then
                            JctObj(JctIndex).OutputPressureStag = JctObj(SolverLegObj(LegIndex).FirstJctIndex).OutputPressureStag - 0.1
                        End If
                    End If
                End If

                FlowBranchLeg = SolverLegObj(LegIndex)

                'Take the avg temp at the exit and entrance of the leg
                AvgTemp = (JctObj(FlowBranchLeg.FirstJctIndex).OutputTemperatureStag + JctObj(FlowBranchLeg.LastJctIndex).OutputTemperatureStag) / 2
                AvgTemp = TemperatureLimit(AvgTemp)

                PipeIndex = FlowBranchLeg.PipeIndex(Idx)

                ' Initialize the outlet pressures of the pipes along the leg so that
                ' pressure control can be invoked before the first numerical solution
                ' is attempted.
                If Idx < FlowBranchLeg.NumPipes Then
                    'Get % Distance along leg
                    PercentPipeLeg = FlowBranchLeg.PercentLengthAlongLeg(Idx)

                    ' A positive signed index means the pipe runs along the leg, so its exit is
                    ' end 2. Otherwise the exit is end 1.
                    If FlowBranchLeg.PipeIndexSigned(Idx) > 0 Then
                        JctIndexAtPipeExit = PipeObj(PipeIndex).JctIndexAtPipeEnd(2)
                    Else
                        JctIndexAtPipeExit = PipeObj(PipeIndex).JctIndexAtPipeEnd(1)
                    End If

                    ' Only set the initial guess for outlet pressure on pipes
                    ' if the initial guess has not already been set.
                    If JctObj(JctIndexAtPipeExit).OutputPressureStag = 0 Then
                        ' Linear interpolation between the leg's end pressures, with
                        ' PercentPipeLeg applied as a fraction. 0.25 with a first-junction
                        ' pressure of 100 and a last of 60 gives 0.25*(60-100)+100=90.
                        JctObj(JctIndexAtPipeExit).OutputPressureStag = PercentPipeLeg * (JctObj(FlowBranchLeg.LastJctIndex).OutputPressureStag - JctObj(FlowBranchLeg.FirstJctIndex).OutputPressureStag) + JctObj(FlowBranchLeg.FirstJctIndex).OutputPressureStag
                    End If

                    If JctObj(JctIndexAtPipeExit).OutputTemperatureStag = 0 Then
                        TempValue = PercentPipeLeg * (JctObj(FlowBranchLeg.LastJctIndex).OutputTemperatureStag - JctObj(FlowBranchLeg.FirstJctIndex).OutputTemperatureStag) + JctObj(FlowBranchLeg.FirstJctIndex).OutputTemperatureStag
                        JctObj(JctIndexAtPipeExit).OutputTemperatureStag = TemperatureLimit(TempValue)
                    End If

                    JctCommon = JctObj(JctIndexAtPipeExit)
                    If JctCommon.OutputEnthalpyStag = 0 Then
                        JctCommon.OutputEnthalpyStag = H_From_T(JctCommon.OutputTemperatureStag, JctCommon.OutputPressureStag, PipeIndex)
                        ' On a property error the sub returns at once, leaving later setup undone.
                        ' The caller must check SolverError.
                        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
                    End If
                    JctCommon = Nothing
                End If
                FlowBranchLeg = Nothing

                With PipeObj(PipeIndex)

                    .OutputPressureStag(1) = JctObj(.JctIndexAtPipeEnd(1)).OutputPressureStag

                    .OutputPressureStag(2) = JctObj(.JctIndexAtPipeEnd(2)).OutputPressureStag

                    TempValue = JctObj(.JctIndexAtPipeEnd(1)).OutputTemperatureStag
                    .OutputTemperatureStag(1) = TemperatureLimit(TempValue)

                    ' If no branch at the end or there is a branch at end that
                    ' flow does not pass through, then make the temperature
                    ' leaving the pipe equal to entering
                    If JctAtLegEndPoint(.JctIndexAtPipeEnd(2), True) Then
                        TempValue = PipeObj(PipeIndex).OutputTemperatureStag(1)
                    Else
                        TempValue = JctObj(.JctIndexAtPipeEnd(2)).OutputTemperatureStag
                    End If
                    .OutputTemperatureStag(2) = TemperatureLimit(TempValue)

                    'Set the initial guess for Mach
                    .OutputMachNumber(1) = 0.1
                    .OutputMachNumber(2) = 0.1

                    'must calculate Tz, Gamma, and Rg before mach
                    .OutputEnthalpyStag(1) = H_From_T(.OutputTemperatureStag(1), .OutputPressureStag(1), PipeIndex)
                    .OutputEnthalpyStag(2) = H_From_T(.OutputTemperatureStag(2), .OutputPressureStag(2), PipeIndex)
                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub

                    .OutputZ(1) = Z(CShort(PipeIndex), .OutputPressureStag(1), .OutputTemperatureStag(1))
                    ' Z and gamma at end 2 are copied from end 1.
                    .OutputZ(2) = .OutputZ(1)

                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
                    ' A non-positive inlet pressure is replaced by 15 for the Cp lookup.
                    If .OutputPressureStag(1) > 0.0# Then
                        PtotCp = .OutputPressureStag(1)
                    Else
                        PtotCp = 15.0#
                    End If

                    Cp = CP_Arrow(PipeIndex, AvgTemp, PtotCp)

                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub


                    ' If Cp = [0] and we are using user databases than try to get cp at the higher pressures
                    If Cp = 0 And COMPDATA.SystemData.DatabaseSource = 2 Then
                        cpCount = 0
                        Do Until Cp > 0 Or _
                        cpCount > 25                ' Don't continue forever

                            cpCount = cpCount + 1
                            PtotCp = PtotCp + 15
                            Cp = CP_Arrow(PipeIndex, AvgTemp, PtotCp)
                        Loop
                    End If

                    .OutputGamma(1) = GammaInPipe(PipeIndex, .OutputTemperatureStag(1), .OutputPressureStag(1), Cp)

                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
                    .OutputGamma(2) = .OutputGamma(1)

                    'Calculate the flow in each pipe based on the initial guesses
                    'of temperature and pressure.
                    CMFunc = MachFunction(.OutputMachNumber(1), .OutputGamma(1), .OutputZ(1), .OutputRg(1))
                    ' Flow = direction sign * P * A * MachFunction / sqrt(|T|), with Mach 0.1 set
                    ' above. Pipes running against the leg direction get a negative flow. Abs
                    ' keeps the square root real.
                    .OutputFlowPipe = CommonNumbers.Sign(SolverLegObj(LegIndex).PipeIndexSigned(Idx), True) * .OutputPressureStag(1) * .Area(diaChangeEnum.diaSolverReduced) * CMFunc / CommonNumbers.Sqrt(System.Math.Abs(.OutputTemperatureStag(1)))
                End With

                JctCommon = JctObj(PipeObj(PipeIndex).JctIndexAtPipeEnd(1))
                If JctCommon.OutputEnthalpyStag = 0 Then
                    JctCommon.OutputEnthalpyStag = H_From_T(JctCommon.OutputTemperatureStag, JctCommon.OutputPressureStag, PipeIndex)
                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
                End If
                JctCommon = Nothing
                JctCommon2 = JctObj(PipeObj(PipeIndex).JctIndexAtPipeEnd(2))
                If JctCommon2.OutputEnthalpyStag = 0 Then
                    JctCommon2.OutputEnthalpyStag = H_From_T(JctCommon2.OutputTemperatureStag, JctCommon2.OutputPressureStag, PipeIndex)
                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
                End If
                JctCommon2 = Nothing
            Next Idx

        Next LegIndex

        For LegIndex = 1 To NumSolverLegObjs
            LegObj = SolverLegObj(LegIndex)
            ' Set legs take their known flow and closed legs take zero. Summed legs are left alone
            ' here and become variable after the concentration pass.
            If LegObj.LegType = CLegObject.legtypeEnum.legtypeSetInternal Or _
                LegObj.LegType = CLegObject.legtypeEnum.legtypeSetExternal Then
                LegObj.FlowLeg = FindKnownFlowInLeg(LegIndex)
                LegObj.FlowLegUserUnits = FindKnownUserUnitsFlowInLeg(LegIndex)
            ElseIf LegObj.LegType = CLegObject.legtypeEnum.legtypeSummed Then
            ElseIf LegObj.LegType = CLegObject.legtypeEnum.legtypeClosed Then
                LegObj.FlowLeg = 0.0#
                LegObj.FlowLegUserUnits = 0.0

            Else

                ' The leg takes the largest-magnitude user initial flow among its pipes, signed by
                ' pipe direction; the first one wins a tie. Signed flows 3 and -5 give -5. With no
                ' user flow, the first pipe's computed flow is used.
                vFlowSngl = 0
                For Idx = 1 To LegObj.NumPipes
                    PipeIndex = LegObj.PipeIndex(Idx)
                    'If we have an initial flow, use this as a guess.
                    If UnitsExist(PipeObj(PipeIndex).InitialFlowUnits) Then
                        vFlow = UNITS.Convert_To_lbm_s(PipeObj(PipeIndex).InitialFlowUnits) * PipeObj(PipeIndex).InitialFlow * CommonNumbers.Sign(LegObj.PipeIndexSigned(Idx), True)

                        If System.Math.Abs(vFlow) > System.Math.Abs(vFlowSngl) Then
                            vFlowSngl = vFlow
                        End If
                    End If

                Next Idx

                If Not vFlowSngl = 0 Then
                    LegObj.FlowLeg = vFlowSngl
                Else

                    LegObj.FlowLeg = PipeObj(LegObj.PipeIndex(1)).OutputFlowPipe
                End If


            End If

            LegObj = Nothing
        Next LegIndex

        ' This must follow the leg flow assignment above so that known and dependent flows replace
        ' the guesses.
        MapKnownFlows(False)      ' (includes sign)
        UpdateDependentFlows()          ' (includes sign)

        ' Handle initial pipe reverse flows and mach numbers
        For LegIndex = 1 To NumSolverLegObjs
            For Idx = 1 To SolverLegObj(LegIndex).NumPipes
                PipeIndex = SolverLegObj(LegIndex).PipeIndex(Idx)

                'Initial guesses for mach number
                '
                'It does not take a guess at solving for mach number. Rather
                'it uses the fact that mass flow increases with mach number until
                'mach larger than choking value.  Based on current flow it will
                'calculate mach number up to and including choking flow.  In
                'a subsonic pipe there are two approximate mach values.  This
                'function will always pick the smaller of the two solutions.

                With PipeObj(PipeIndex)
                    If Not PipeObj(PipeIndex).OutputFlowPipe = 0 Then

                        .OutputMachNumber(1) = M_Trans(F_Trans(.OutputPressureStag(1), .OutputTemperatureStag(1), Abs(.OutputFlowPipe), .Area(diaChangeEnum.diaSolverReduced)), .OutputZ(1), .OutputGamma(1), .OutputRg(1))
                        ' Exactly 1.0 or 0.0 is replaced by 0.1. The sonic speed below divides by
                        ' this Mach number, so a zero would divide by zero.
                        If .OutputMachNumber(1) = 1.0# Or .OutputMachNumber(1) = 0.0# Then
                            .OutputMachNumber(1) = 0.1
                        End If

                        .OutputMachNumber(2) = .OutputMachNumber(1)

                        ' Sonic speed is taken as velocity over Mach, with velocity = |flow| /
                        ' (area * density). Flow 10, area 0.5 and density 2 give velocity 10, and
                        ' at Mach 0.1 a sonic speed of 100.
                        .OutputASonic(1) = Abs(.OutputFlowPipe) / (.Area(diaChangeEnum.diaSolverReduced) * rho(PipeIndex, .OutputPressureStag(1), .OutputTemperatureStag(1), -1, -1)) / .OutputMachNumber(1)
                        If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
                        .OutputASonic(2) = .OutputASonic(1)

                    Else

                        .OutputMachNumber(1) = 0.0
                        .OutputMachNumber(2) = 0.0
                        .OutputASonic(1) = 0.0
                        .OutputASonic(2) = 0.0

                    End If
                End With

            Next Idx

        Next LegIndex

        ' Pump pressure rises are zeroed first because the loop below adds to PumpDPArray. Several
        ' compressors in one leg therefore sum.
        ZeroPumpDPInLegs(-1)

        '    Initialize compressor delta P's
        If COMPDATA.NumberOfComponentTypes(17) + COMPDATA.NumberOfComponentTypes(18) > 0 Then

            For JctIndex = 1 To MaxJctIndex
                If JctObj(JctIndex).JctType = 17 Then
                    If PumpCtrlState(JctIndex) <= 3 And Not JctIsFlowPump(JctIndex) Then

                        vFlowSngl = MaxPumpMDot(JctIndex)
                        LegIndex = JctObj(JctIndex).JctInWhichLeg


                        If LegIndex > 0 Then

                            LegObj = SolverLegObj(LegIndex)

                            ' Initialize DP to desired or max dp
                            If LegObj.FlowLeg > vFlowSngl And vFlowSngl > 0 _
                            And LegObj.LegType < 4 Then
                                LegObj.FlowLeg = vFlowSngl / 2
                            End If
                            LegObj.PumpDPArray = CompressorDP(JctIndex, LegObj.FlowLeg, False, -1, False, False, -1) + LegObj.PumpDPArray
                            LegObj = Nothing
                        End If
                    End If
                End If
            Next JctIndex
        End If

        For PipeIndex = 1 To MaxPipeIndex
            PipeObj(PipeIndex).PipeDP_Hydro = CalcPipeDP_Hydro(PipeIndex)
        Next PipeIndex

        ' The leg's hydrostatic pressure change is the signed sum of its pipes' values, reset
        ' first.
        For LegIndex = 1 To NumSolverLegObjs
            LegObj = SolverLegObj(LegIndex)
            LegObj.LegDP_Hydro = 0.0
            For Idx = 1 To LegObj.NumPipes
                PipeIndex = LegObj.PipeIndex(Idx)
                LegObj.LegDP_Hydro = LegObj.LegDP_Hydro + PipeObj(PipeIndex).PipeDP_Hydro * CommonNumbers.Sign(LegObj.PipeIndexSigned(Idx), True)

            Next Idx
            LegObj = Nothing
        Next LegIndex


        AllPipesIsothermal = False

        If COMPDATA.SolutionData.SolutionMethod = 7 Then
            AllPipesIsothermal = True
        Else
            ' Unless solution method 7 forces it, pipes are all isothermal only if every pipe uses
            ' heat transfer model 1.
            AllPipesIsothermal = True
            For PipeIndex = 1 To MaxPipeIndex
                LegIndex = PipeObj(PipeIndex).PipeInWhichLeg
                If PipeObj(PipeIndex).HeatTransferModel <> 1 Then
                    AllPipesIsothermal = False
                    Exit For
                End If
            Next
        End If

        '     Convert all temperatures and pressures to an enthalpy.
        For JctIndex = 1 To MaxJctIndex
            IsPureConcentration = False
            JctCommon = JctObj(JctIndex)
            ' A junction with any positive concentration gets its enthalpy from its own index
            ' passed negated. Otherwise the adjacent pipe is used: the only pipe, pipe 1 if its
            ' signed index is positive, else pipe 2.
            For Idx = 1 To NumberOfPureFluids

                If JctCommon.OutputConc(Idx) > 0 Then
                    JctCommon.OutputEnthalpyStag = H_From_T(JctCommon.OutputTemperatureStag, _
                                               JctCommon.OutputPressureStag, -JctIndex)
                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
                    IsPureConcentration = True
                    Exit For
                End If
            Next Idx

            If IsPureConcentration = False Then
                If JctCommon.NumberOfPipes = 1 Then
                    PipeIndex = JctCommon.PipeIndex(1)
                ElseIf JctCommon.PipeIndexSigned(1) > 0 Then
                    PipeIndex = JctCommon.PipeIndex(1)
                Else
                    PipeIndex = JctCommon.PipeIndex(2)
                End If

                JctCommon.OutputEnthalpyStag = H_From_T(JctCommon.OutputTemperatureStag, JctCommon.OutputPressureStag, PipeIndex)
                If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
            End If

            JctCommon = Nothing
        Next JctIndex

        '**** Average enthalpy method to update the concentration of jcts and pipes
        If NumberOfPureFluids > 1 Then

            'turn on the flow balance for concentration balance
            bFirstOptGuessFlag = COMPDATA.SolutionData.ConcentrationBalance

            COMPDATA.SolutionData.ConcentrationBalance = True


            'Call the Concentration calulation based on average enthalpy method
            Call CalcJctandPipeConcentrations(False, True)

            Call Chempak.AFTSetConcentrations(NumberOfPureFluids, 1, COMPDATA.objtypesEnum.objtypePipe, True)
            UpdateSTPConditions(1, COMPDATA.objtypesEnum.objtypePipe)

            'Make sure that the spec Flow Jcts dont have different properties than the way they have been defined.
            Call CalcJctandPipeConcentrations(True, False)

            'Revert back the Solve flow balance flag.
            COMPDATA.SolutionData.ConcentrationBalance = bFirstOptGuessFlag

            'Due to the interdependence of the concentration and flows the flows
            'are not changed till the concentration for the whole system is calculated.

            For LegIndex = 1 To NumSolverLegObjs
                LegObj = SolverLegObj(LegIndex)
                If LegObj.LegType = CLegObject.legtypeEnum.legtypeSetInternal Or _
                 LegObj.LegType = CLegObject.legtypeEnum.legtypeSetExternal Then
                    ' Known flows are read again because the concentrations changed after the
                    ' first pass.
                    LegObj.FlowLeg = FindKnownFlowInLeg(LegIndex)

                End If

                LegObj = Nothing
            Next LegIndex

            'Set all the flows by using the balance equation and the flows.
            UpdateDependentFlows()
            TransferLegFlowToPipe(0)

        Else
            For JctIndex = 1 To MaxJctIndex
                JctObj(JctIndex).OutputConc(1) = 1
            Next
        End If
        ' For all summed legs set the LegType to variable
        For LegIndex = 1 To NumSolverLegObjs
            LegObj = SolverLegObj(LegIndex)
            If LegObj.LegType = CLegObject.legtypeEnum.legtypeSummed Then
                LegObj.LegType = CLegObject.legtypeEnum.legtypeVariable
            End If
            LegObj = Nothing
        Next LegIndex

        MapKnownFlows(False)
        UpdateDependentFlows()
        CalcJctEnthalpies(True)

        ' Update special valve losses
        ' for PSV and RegSolve Valve (MOV)
        UpdateSpecialValveLosses()

        ' The choking check runs only if nothing above failed. Its messages go to the form
        ' whatever ShowFormIterateMessages is.
        If SolverError = SolverErrorEnum.NO_ERRORS Then

            '*********** Check for initial sonic flow

            FORMIterate.LST_Message.Items.Add("Checking if sonic choking exists based on initial guesses...")
            FORMIterate.LST_Message.TopIndex = FORMIterate.LST_Message.Items.Count - 1

            System.Windows.Forms.Application.DoEvents()

            UpdateSprayJcts()

            bUnMappedChoke = False

            For LegIndex = 1 To NumSolverLegObjs

                CheckChokedFlow(LegIndex, SolverLegObj(LegIndex).FlowLeg, bUnMappedChoke, _
                                0.8)

                'Update every iteration
                If CancelSolver() Then
                    Exit Sub
                End If

                UpdateFormIterateTime()
            Next LegIndex

            ' bUnMappedChoke starts False. Dependent choked flows are updated only if it is True
            ' once all legs are checked.
            If bUnMappedChoke Then

                UpdateDependentChokedFlows()
            End If

        End If

        If SolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

        Exit Sub
ErrorHandler:

        SolverError = SolverErrorEnum.GENERAL_ERROR

        ' Error 9 (subscript out of range) on the first trap is stored silently in SolverError.
        ' Any other error shows a message.
        If Err.Number = 9 And numErrorTraps <= 1 Then

            SolverError = Err.Number
            Exit Sub
        Else
            strTemp = "The following error occurred during initialization:" & vbCrLf & _
                       vbCrLf
            strTemp = strTemp & Space(6) & ErrorToString(Err.Number)
            ShowMessage(strTemp, MsgBoxStyle.Exclamation, -1)
            Exit Sub
        End If

    End Sub

#End Region

End Module
