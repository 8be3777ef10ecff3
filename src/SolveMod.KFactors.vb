' Computes loss coefficients (K factors) for junctions, the flow variables that curve-fit lookups
' read, the known flow that fixes a solver leg, and the loss at three-pipe tees and wyes.
' FinalKFactor picks a K by junction type, via KJct or FindKFactor; FindKFactor turns a flow
' variable from FindFlowVariable into a K. Most routines locate the junction's end of a pipe with
' FindPipeEndpoint. All routines read the shared JctObj, PipeObj, SolverLegObj and COMPDATA state.
' FindKnownFlowInLeg also writes to that state: it marks a leg variable when neither end junction
' fixes its flow.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Module SolveMod
    'COMPRESSIBLE VARIABLES
    '******************************************************************************
    '----
    'Leg Variables and functions
    '---
    ' End of Leg Variables-------------------------------------------------------
    Private Function FinalKFactor(ByRef JctIndex As Integer) As Single
        'returns loss factor to apply to velocity head.  Used only if kEndLoss = 0.
        Dim DeltaP As Double
        Dim k1, k2, KCheck As Single
        Dim usePipeIndex, DSPipeIndex, SumPipeIndex As Integer
        Dim endpoint As Integer
        Dim j As Integer

        ' Returns the K applied to velocity head when reporting a junction. The pipe search below
        ' keeps the last positive-signed pipe as usePipeIndex and the last negative-signed one as
        ' DSPipeIndex, looking only at the first two pipe slots. k1 becomes -1 when the pipe count
        ' and the signs found do not match one of the three patterns; that -1 later sends the
        ' common types to the special output flag.
        usePipeIndex = 0
        DSPipeIndex = 0
        With JctObj(JctIndex)
            'find two pipes attached to the junction in case they are needed to find k
            If .get_PipeIndexSigned(1) > 0 Then
                usePipeIndex = .get_PipeIndex(1)
            ElseIf .get_PipeIndexSigned(1) < 0 Then
                DSPipeIndex = .get_PipeIndex(1)
            End If
            If .get_PipeIndexSigned(2) > 0 Then
                usePipeIndex = .get_PipeIndex(2)
            ElseIf .get_PipeIndexSigned(2) < 0 Then
                DSPipeIndex = .get_PipeIndex(2)
            End If
        End With
        If (usePipeIndex > 0 And DSPipeIndex = 0) And JctObj(JctIndex).NumberOfPipes = 1 Then
            k1 = KJct(JctIndex, usePipeIndex, PipeObj(usePipeIndex).OutputFlowPipe, 0, -1, k1)
            ' Scales K to the solver area by the squared ratio of solver area to reduced area; for
            ' example, solver area 2 and reduced area 1 multiply k1 by 4.
            k1 = k1 * Pow(PipeObj(usePipeIndex).Area(diaChangeEnum.diaSolver) / PipeObj(usePipeIndex).Area(diaChangeEnum.diaSolverReduced), 2)
        ElseIf (usePipeIndex = 0 And DSPipeIndex > 0) And JctObj(JctIndex).NumberOfPipes = 1 Then
            k1 = KJct(JctIndex, DSPipeIndex, PipeObj(DSPipeIndex).OutputFlowPipe, 0, -1, k1)
            k1 = k1 * Pow(PipeObj(DSPipeIndex).Area(diaChangeEnum.diaSolver) / PipeObj(DSPipeIndex).Area(diaChangeEnum.diaSolverReduced), 2)
        ElseIf (usePipeIndex > 0 And DSPipeIndex > 0) And JctObj(JctIndex).NumberOfPipes = 2 Then
            ' KCheck receives the return values here; what gets summed and scaled is k1 and k2 as
            ' passed in the final argument.
            KCheck = KJct(JctIndex, usePipeIndex, PipeObj(usePipeIndex).OutputFlowPipe, 0, -1, k1)
            KCheck = KJct(JctIndex, DSPipeIndex, PipeObj(DSPipeIndex).OutputFlowPipe, 0, -1, k2)
            k1 = k1 + k2
            k1 = k1 * Pow(PipeObj(usePipeIndex).Area(diaChangeEnum.diaSolver) / PipeObj(usePipeIndex).Area(diaChangeEnum.diaSolverReduced), 2)
        Else
            'for this condition to be false the leg at the junction is variable.
            k1 = -1
        End If

        Select Case JctObj(JctIndex).JctType

            Case 1, 2, 4, 11, 16, 24
                If AllZeroK(JctIndex) Then
                    k1 = 0
                    FinalKFactor = k1
                ElseIf k1 = -1 Or (JctObj(JctIndex).NumberOfPipes >= 2 And Abs(JctObj(JctIndex).FlowJct) > 0.00000001) Then
                    FinalKFactor = GetSpecialOutputFlags(2, False)
                Else
                    If JctObj(JctIndex).JctType = 16 And JctObj(JctIndex).NumberOfPipes = 1 Then
                        ' Option Strict Off lets the integer index act as a condition, so any
                        ' nonzero usePipeIndex selects it and zero falls back to the downstream
                        ' pipe.
                        If usePipeIndex Then
                            j = usePipeIndex
                        Else
                            j = DSPipeIndex
                        End If
                        If Abs(PipeObj(j).OutputFlowPipe) > 0 Then
                            endpoint = FindPipeEndpoint(j, JctIndex)
                            ' K is derived from the stagnation pressure difference between the
                            ' pipe end and the junction, multiplied by density and squared solver
                            ' area and divided by squared mass flow. The density call passes
                            ' endpoint 2 whatever endpoint was found. Zero flow skips this to
                            ' avoid dividing by zero.
                            k1 = 9266.124261289926 * (PipeObj(j).OutputPressureStag(endpoint) - JctObj(JctIndex).OutputPressureStag) * DensityStaticInPipe(j, 2, -1.0E+20) * Pow(PipeObj(j).Area(diaChangeEnum.diaSolver), 2) / Pow(PipeObj(j).OutputFlowPipe, 2)
                        Else
                            k1 = 0
                        End If

                        FinalKFactor = Abs(k1)
                    Else
                        If JctObj(JctIndex).NumberOfPipes = 2 Then
                            ' For two-pipe junctions the K values seen from each attached pipe are
                            ' added; a single pipe uses whichever index was found, and k1 keeps
                            ' its earlier value if neither is set.
                            k1 = KJct(JctIndex, usePipeIndex, PipeObj(usePipeIndex).OutputFlowPipe, 0, -1, 0) + KJct(JctIndex, DSPipeIndex, PipeObj(DSPipeIndex).OutputFlowPipe, 0, -1, 0)
                        Else
                            If usePipeIndex > 0 Then
                                k1 = KJct(JctIndex, usePipeIndex, PipeObj(usePipeIndex).OutputFlowPipe, 0, -1, 0)
                            ElseIf DSPipeIndex > 0 Then
                                k1 = KJct(JctIndex, DSPipeIndex, PipeObj(DSPipeIndex).OutputFlowPipe, 0, -1, 0)
                            End If
                        End If
                        FinalKFactor = k1
                    End If
                End If

            Case 9
                ' Control valve K comes entirely from GetCtrlVlvKValue.
                k1 = GetCtrlVlvKValue(JctIndex)
                FinalKFactor = k1

            Case 21
                'relief valve has k varying with flow conditions.
                DeltaP = GetReliefValveDP(JctIndex, 0, False)
                Select Case ReliefValveType(JctIndex)

                    Case 2 'alternate one-way flow junction downstream to upstream...... DS to US flow permitted only
                        ' Relief valve type 2 takes K from the upstream pipe only, while type 1
                        ' sums both pipes; the DeltaP computed above plays no part in the result.
                        k1 = KJct(JctIndex, usePipeIndex, PipeObj(usePipeIndex).OutputFlowPipe, 0, -1, 0)

                    Case 1 'alternate only two of the three junctions available (2-way flow)
                        k1 = KJct(JctIndex, usePipeIndex, PipeObj(usePipeIndex).OutputFlowPipe, 0, -1, 0) + KJct(JctIndex, DSPipeIndex, PipeObj(DSPipeIndex).OutputFlowPipe, 0, -1, 0)

                    Case 3 'spring action
                        If ReliefValveJctIsOpen(JctIndex) Then
                            With JctObj(JctIndex)
                                ' When open, the summing pipe is slot 2 if it is signed positive,
                                ' otherwise slot 1. Loss types above 3 leave k1 at the value set
                                ' by the pipe-pattern step.
                                If .get_PipeIndexSigned(2) > 0 Then
                                    SumPipeIndex = .get_PipeIndex(2)
                                Else
                                    SumPipeIndex = .get_PipeIndex(1)
                                End If
                                If .JReliefValve.LossType <= 3 Then
                                    k1 = FindKFactor(JctIndex, .JReliefValve.LossType, .JReliefValve.FlowType, .JReliefValve.MDotSpray, SumPipeIndex, .PipeAreaForLossSqFt)
                                End If

                            End With
                        Else
                            k1 = GetSpecialOutputFlags(3, False)
                        End If
                End Select
                FinalKFactor = k1

            Case 7
                ' Tee/wye reports zero only when all K are zero and its loss type is 2; every
                ' other case reports the special output flag.
                If AllZeroK(JctIndex) And JctObj(JctIndex).JTeeWye.LossType = 2 Then
                    FinalKFactor = 0
                Else
                    FinalKFactor = GetSpecialOutputFlags(2, False)
                End If

            Case 27
                FinalKFactor = GetSpecialOutputFlags(2, False)

            Case Else

                ' Any other junction type returns the pipe-pattern result, which may be -1.
                FinalKFactor = k1

        End Select
    End Function

    ''' <summary>
    ''' Returns the independent variable a K or pressure-drop curve is read against, chosen by
    ''' FlowType. Type 0 gives mass flow over density, 1 gives mass flow, 2 gives mass flow over
    ''' density times area, and 3 gives a Reynolds number from the pipe-end static state. A Rho1 of
    ''' zero or less means density is looked up at the junction's end of the pipe. Example for type
    ''' 2: mdot 10, Rho1 2, area 0.5 gives 10/(2*0.5) = 10. An unlisted FlowType returns 0.
    ''' </summary>
    Public Function FindFlowVariable(ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByVal FlowType As Integer, ByVal mdot As Double, ByRef PipeAreaForK As Single, Optional ByRef Rho1 As Single = -1) As Single

        Dim endpoint As Integer

        ' mdot is ByVal, so taking its magnitude does not alter the caller's value; zero flow
        ' returns 0 before any endpoint or density lookup.
        mdot = Abs(mdot)
        If mdot = 0 Then
            FindFlowVariable = 0
            Exit Function
        End If
        endpoint = FindPipeEndpoint(PipeIndex, JctIndex)
        Select Case FlowType
            Case 0
                If Rho1 <= 0 Then
                    FindFlowVariable = Abs(mdot) / DensityStaticInPipe(PipeIndex, endpoint, mdot)
                Else
                    FindFlowVariable = Abs(mdot) / Rho1
                End If

            Case 1
                FindFlowVariable = Abs(mdot)

            Case 2
                If Rho1 <= 0 Then
                    FindFlowVariable = Abs(mdot) / (DensityStaticInPipe(PipeIndex, endpoint, mdot) * PipeAreaForK)
                Else
                    FindFlowVariable = Abs(mdot) / (Rho1 * PipeAreaForK)
                End If

            Case 3
                With PipeObj(PipeIndex)
                    FindFlowVariable = Re_Arrow(PipeIndex, mdot, .OutputTemperatureStatic(endpoint), .OutputPressureStatic(endpoint), False, False, 0, 0, 0, 0)
                End With
        End Select
    End Function

    Public Function FindJct3KFactor(ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByRef mdot As Double) As Double

    End Function

    ''' <summary>
    ''' Converts an equivalent length into a K as friction factor times equivalent length over
    ''' reduced inside diameter, for junction types 8 and 6 only. The metric option converts the
    ''' stored length to feet first. Example: f = 0.02, length 10 ft, diameter 0.5 ft gives K = 0.4.
    ''' Other junction types or loss methods return 0.
    ''' </summary>
    Public Function FindJctEquivLengthFactor(ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByRef mdot As Double) As Double

        'set L = 0 , Kf = equiv_length/D
        'and solve for K based on Kf using the new friction factor
        If JctObj(JctIndex).JctType = 8 Then
            Select Case COMPDATA.SystemData.AltLossFactorMethod
                Case alternateLossMethodEnum.alternateLossMethodEquivLength_English
                    FindJctEquivLengthFactor = f_factor(PipeIndex, mdot, -1, False, -1, True) * JctObj(JctIndex).JValve.LossValue2(diaChangeEnum.diaInput) / PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced)
                Case alternateLossMethodEnum.alternateLossMethodEquivLength_Metric
                    FindJctEquivLengthFactor = f_factor(PipeIndex, mdot, -1, False, -1, True) * (Convert_To_Feet("meters") * JctObj(JctIndex).JValve.LossValue2(diaChangeEnum.diaInput)) / PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced)
            End Select
        ElseIf JctObj(JctIndex).JctType = 6 Then
            Select Case COMPDATA.SystemData.AltLossFactorMethod
                Case alternateLossMethodEnum.alternateLossMethodEquivLength_English
                    FindJctEquivLengthFactor = f_factor(PipeIndex, mdot, -1, False, -1, True) * JctObj(JctIndex).JElbow.LossValue2(diaChangeEnum.diaInput) / PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced)
                Case alternateLossMethodEnum.alternateLossMethodEquivLength_Metric
                    FindJctEquivLengthFactor = f_factor(PipeIndex, mdot, -1, False, -1, True) * (Convert_To_Feet("meters") * JctObj(JctIndex).JElbow.LossValue2(diaChangeEnum.diaInput)) / PipeObj(PipeIndex).IDFeet(diaChangeEnum.diaSolverReduced)
            End Select
        End If
    End Function
    ''' <summary>
    ''' Returns K for a junction from its loss model. Types 0, 1 and 7 use a constant, type 2 uses a
    ''' K curve, and types 3, 5 and 8 use a pressure-drop curve. A pressure drop becomes K through K
    ''' = 2*dP*rho*A^2/mdot^2, which is dP over the dynamic pressure mdot^2/(2*rho*A^2), with pCon
    ''' converting units. Any other LossType returns 0, because k1 is never assigned.
    ''' </summary>
    Public Function FindKFactor(ByRef JctIndex As Integer, ByVal LossType As Integer, ByVal FlowType As Integer, ByVal mdot As Double, ByRef PipeIndex As Integer, Optional ByVal PipeAreaForLoss As Single = -1) As Double
        Dim k1 As Single
        Dim InterpolateMultiplier As Single
        Dim VarForRaw As Single
        Dim DataSetIndex As Integer
        Dim endpoint As Integer
        Dim YUnits As String

        'radius ratio appears to be defined as (Ro - R)/R.  Will need to change similarly in
        'flow channels.
        'facPipeFriction influences this calculation locally, while facPipeFriction is applied in calculating
        'the solution matrix.
        'in FullDiam = false mode, only the reduced area input is used.
        If PipeAreaForLoss < 0 Then PipeAreaForLoss = PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced)
        ' facPipeFriction is fixed at 1 here, so it has no effect on the result as written.
        Dim facPipeFriction As Single = 1 'facPipeFriction  try with other values- changes results by roughly the cube of factor
        Select Case LossType 'does not include 3rd Junction K Factor
            Case 0
                k1 = facPipeFriction * JctConstant(JctIndex, 0)

            Case 7
                k1 = facPipeFriction * JctConstant(JctIndex, 0)

            Case 1
                'Solve for K based on Kf = equiv_length/D with new friction factor
                k1 = facPipeFriction * JctConstant(JctIndex, 0)


            Case 2
                VarForRaw = FindFlowVariable(JctIndex, PipeIndex, FlowType, mdot, PipeAreaForLoss, -1)
                ' Divides by the squared base area ratio to refer K to the pipe area; for example,
                ' a ratio of 0.5 multiplies K by 4.
                k1 = facPipeFriction * VarKSum(JctIndex, VarForRaw) / Pow(JctObj(JctIndex).BaseAreaRatio, 2)

            Case 3, 5, 8
                ' The XY-interpolation branch reads a named raw data set. A data set index of zero
                ' or less yields K = 0, and the loss multiplier is applied only in this branch.
                If JctObj(JctIndex).SpecificJunctionType.CurveFitType = curvefittypeEnums.curvefittypeXYInterpolation Then
                    VarForRaw = FindFlowVariable(JctIndex, PipeIndex, FlowType, mdot, PipeAreaForLoss, -1)
                    DataSetIndex = COMPDATA.RawDataManager.GetDataSetIndex(JctObj(JctIndex).RawDataFileName)
                    If DataSetIndex > 0 Then
                        InterpolateMultiplier = COMPDATA.RawDataManager(DataSetIndex).GetInterpolatedValueSolverUnits(VarForRaw, 1, True, 0, False, False, False)
                        YUnits = COMPDATA.RawDataManager(DataSetIndex).YUnits(1)
                        endpoint = FindPipeEndpoint(PipeIndex, JctIndex)
                        ' Option Strict Off lets the Double act as a condition: any nonzero flow
                        ' uses the formula, and exact zero uses the implied-velocity form to avoid
                        ' dividing by zero.
                        If (mdot) Then
                            k1 = 2 * InterpolateMultiplier / pCon * DensityStaticInPipe(PipeIndex, endpoint, mdot) * Pow(PipeAreaForLoss, 2) / Pow(mdot, 2)
                        Else
                            'an implied flow velocity is needed to define pressure loss coefficient.  Use 1 ft/sec for this
                            'note:   G = conversion factor between pressure head and pressure loss in consistent units
                            'G = lbm-in / lbf-ft-sec^2
                            k1 = 2 * G * DensityStaticInPipe(PipeIndex, endpoint, mdot) * Pow(PipeAreaForLoss, 2)
                        End If
                        k1 = k1 * JctObj(JctIndex).SpecificJunctionType.LossMultiplierValue
                    Else
                        k1 = 0
                    End If
                Else


                    VarForRaw = FindFlowVariable(JctIndex, PipeIndex, FlowType, mdot, PipeAreaForLoss, -1)
                    ' The non-interpolated branch sums the junction's pressure-drop curve at the
                    ' flow variable.
                    InterpolateMultiplier = facPipeFriction * VarDPSum(JctIndex, VarForRaw)
                    endpoint = FindPipeEndpoint(PipeIndex, JctIndex)
                    If (mdot) Then
                        k1 = 2 * InterpolateMultiplier / pCon * DensityStaticInPipe(PipeIndex, endpoint, mdot) * Pow(PipeAreaForLoss, 2) / Pow(mdot, 2)
                    Else
                        'an implied flow velocity is needed to define pressure loss coefficient.  Use 1 ft/sec for this
                        'note:   G = conversion factor between pressure head and pressure loss in consistent units
                        'G = lbm-in / lbf-ft-sec^2
                        k1 = 2 * G * DensityStaticInPipe(PipeIndex, endpoint, mdot) * Pow(PipeAreaForLoss, 2)
                    End If
                End If
                ' Every pressure-drop-based K, from either branch, is finally referred to the pipe
                ' area through the squared base area ratio.
                k1 = k1 / Pow(JctObj(JctIndex).BaseAreaRatio, 2)
        End Select
        FindKFactor = k1
    End Function

    ''' <summary>
    ''' Looks at both end junctions of a solver leg for one that fixes the leg's flow, returning
    ''' that flow signed for the leg's direction. An end-1 junction gives +FlowJct and an end-2
    ''' junction gives -FlowJct. When both ends qualify, the end-2 value overwrites the end-1 value.
    ''' If neither does, the result stays 0 and the leg is set variable.
    ''' </summary>
    Public Function FindKnownFlowInLeg(ByRef Leg As Integer) As Single
        Dim EndPt As Integer
        Dim JctIndex As Integer
        Dim FoundKnownFlow As Boolean
        FindKnownFlowInLeg = 0

        FoundKnownFlow = False
        'search Leg end points for junction with known flow
        For EndPt = 1 To 2
            JctIndex = SolverLegObj(Leg).JctIndexAtEndPoint(EndPt)
            Select Case JctObj(JctIndex).JctType
                Case 10
                    ' A closed junction of type 10 pins the leg flow at zero.
                    If JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusClosed Then
                        FindKnownFlowInLeg = 0
                        FoundKnownFlow = True
                    End If
                Case 3 'Boundary Flow junction
                    If EndPt = 1 Then
                        FindKnownFlowInLeg = JctObj(JctIndex).FlowJct
                    Else
                        FindKnownFlowInLeg = -JctObj(JctIndex).FlowJct
                    End If
                    FoundKnownFlow = True
                Case 11
                    FindKnownFlowInLeg = 0
                    FoundKnownFlow = True
                Case 17
                    ' A closed pump with an integral check valve pins flow at zero, and Exit
                    ' Select skips the flow-setting logic below.
                    If JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusClosed And JctObj(JctIndex).JPump.IntegralCheckValve Then
                        FindKnownFlowInLeg = 0
                        FoundKnownFlow = True
                        Exit Select
                    End If
                    With JctObj(JctIndex).JPump
                        ' Fixed-flow pumps and pumps in control state 4 impose FlowJct. The sign
                        ' flips when the pump's first pipe starts the leg at end 1, unless the
                        ' pump is submerged. At end 2 the sign is kept only when that pipe is the
                        ' leg's last pipe.
                        If .PumpType = 2 Or (.ControlType = 2 And PumpCtrlState(JctIndex) = 4) Then
                            If EndPt = 1 Then
                                If JctObj(JctIndex).get_PipeIndex(1) = SolverLegObj(Leg).get_PipeIndex(1) And Not .SubmergedPump Then
                                    FindKnownFlowInLeg = -JctObj(JctIndex).FlowJct
                                Else
                                    FindKnownFlowInLeg = JctObj(JctIndex).FlowJct
                                End If
                            ElseIf JctObj(JctIndex).get_PipeIndex(1) = SolverLegObj(Leg).get_LastPipeIndex(False) Then
                                FindKnownFlowInLeg = JctObj(JctIndex).FlowJct
                            Else
                                FindKnownFlowInLeg = -JctObj(JctIndex).FlowJct
                            End If
                            FoundKnownFlow = True
                        ElseIf .PumpType = 1 Or (.ControlType = 1 And PumpCtrlState(JctIndex) = 4) Then
                            Dim CMdot As Single
                            ' A mass flow of zero from the known volumetric flow falls back to a
                            ' fixed fraction of the design or control volumetric flow. The sign is
                            ' then set by which end of the leg holds the pump's first pipe.
                            CMdot = CalcCompressorMassFlowForKnownVolFlow(JctIndex)
                            If CMdot = 0 Then
                                If .PumpType = 1 Then
                                    FindKnownFlowInLeg = 0.07 * .get_CompressorDesignFlowVol(diaChangeEnum.diaSolver) 'this pump is choked
                                Else
                                    FindKnownFlowInLeg = 0.07 * .CompressorControlFlowVol 'this pump is choked
                                End If
                            Else
                                FindKnownFlowInLeg = CMdot
                            End If
                            If EndPt = 1 Then
                                If JctObj(JctIndex).get_PipeIndex(1) = SolverLegObj(Leg).get_PipeIndex(1) Then
                                    FindKnownFlowInLeg = -FindKnownFlowInLeg
                                End If
                            ElseIf Not JctObj(JctIndex).get_PipeIndex(1) = SolverLegObj(Leg).get_LastPipeIndex(False) Then
                                FindKnownFlowInLeg = -FindKnownFlowInLeg
                            End If
                            FoundKnownFlow = True
                        End If
                    End With
                Case 9

                    ' Only flow-control valves fix flow. Control type 0 converts a known
                    ' volumetric flow to mass flow with the same zero fallback and sign rule as
                    ' the compressor above; other control types use FlowJct directly.
                    If JctIsFCV(JctIndex) Then
                        If JctObj(JctIndex).JControlValve.ControlType = 0 Then
                            Dim CVMdot As Single
                            CVMdot = CalcControlValveMassFlowForKnownVolFlow(JctIndex)
                            If CVMdot = 0 Then
                                FindKnownFlowInLeg = 0.07 * JctObj(JctIndex).JControlValve(diaChangeEnum.diaSolver) 'this valve is choked
                            Else
                                FindKnownFlowInLeg = CVMdot
                            End If
                            If EndPt = 1 Then
                                If JctObj(JctIndex).get_PipeIndex(1) = SolverLegObj(Leg).get_PipeIndex(1) Then
                                    FindKnownFlowInLeg = -FindKnownFlowInLeg
                                End If
                            ElseIf Not JctObj(JctIndex).get_PipeIndex(1) = SolverLegObj(Leg).get_LastPipeIndex(False) Then
                                FindKnownFlowInLeg = -FindKnownFlowInLeg
                            End If
                            FoundKnownFlow = True
                        Else
                            If EndPt = 1 Then
                                If JctObj(JctIndex).get_PipeIndex(1) = SolverLegObj(Leg).get_PipeIndex(1) Then
                                    FindKnownFlowInLeg = -JctObj(JctIndex).FlowJct
                                Else
                                    FindKnownFlowInLeg = JctObj(JctIndex).FlowJct
                                End If
                            ElseIf JctObj(JctIndex).get_PipeIndex(1) = SolverLegObj(Leg).get_LastPipeIndex(False) Then
                                FindKnownFlowInLeg = JctObj(JctIndex).FlowJct
                            Else
                                FindKnownFlowInLeg = -JctObj(JctIndex).FlowJct
                            End If
                            FoundKnownFlow = True

                        End If

                    End If
                Case 16 ' Sprays (sprinkle, pool and sump)
                    ' A spray fixes zero flow only when it is closed and has no equation number
                    ' assigned.
                    If (Not SprayJctIsOpen(JctIndex)) And JctObj(JctIndex).JctEqnNumber = 0 Then
                        FindKnownFlowInLeg = 0
                        FoundKnownFlow = True
                    End If
                Case 21
                    Select Case JctObj(JctIndex).JReliefValve.ValveType
                        Case 1, 2
                            If JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusClosed Then
                                FindKnownFlowInLeg = 0
                                FoundKnownFlow = True
                            End If
                    End Select
                Case Else
                    ' Any other type fixes zero flow only when IsDeadEndType reports a dead end.
                    If IsDeadEndType(JctIndex) Then
                        FindKnownFlowInLeg = 0
                        FoundKnownFlow = True
                    End If
            End Select
        Next EndPt
        If Not FoundKnownFlow Then
            SolverLegObj(Leg).LegType = CLegObject.legtypeEnum.legtypeVariable
        End If
    End Function
    ''' <summary>
    ''' Reports whether a junction splits flow: a branch with three or more pipes or with boundary
    ''' flow, or a tank with three or more pipes that is not at reference pressure. All other
    ''' junctions return False.
    ''' </summary>
    Private Function IsBranchType(ByRef JctIndex As Integer) As Boolean
        'To satisfy Surge criteria for 5 that "No Branching to variable leg occurs"
        IsBranchType = False
        With JctObj(JctIndex)
            Select Case .JctType
                Case 1 'Branch Junctions
                    If .NumberOfPipes >= 3 Then
                        IsBranchType = True 'u/s and d/s leg will be variable
                    ElseIf .JBranch.IsThereBoundaryFlow Then
                        IsBranchType = True
                    End If
                Case 2 'Tank Junctions
                    If .NumberOfPipes >= 3 And Not .JTank.IsReferencePressure Then
                        'if the case below is encountered, the leg will be considered as a
                        'variable leg
                        IsBranchType = True
                    End If
            End Select
        End With
    End Function

    ''' <summary>
    ''' Returns 1 if the junction is the pipe's upstream end, 2 if it is the downstream end, and 0
    ''' if the pipe does not touch it; upstream is tested first, so it wins when both ends match.
    ''' </summary>
    Public Function FindPipeEndpoint(ByRef PipeIndex As Integer, ByRef JctIndex As Integer) As Integer
        With PipeObj(PipeIndex)
            If .UpstreamJctIndex = JctIndex Then
                FindPipeEndpoint = 1
            ElseIf .DownstreamJctIndex = JctIndex Then
                FindPipeEndpoint = 2
            Else
                FindPipeEndpoint = 0
            End If
        End With
    End Function

    ''' <summary>
    ''' Returns the loss for a three-pipe tee or wye as seen from PipeIndex. Each pipe's flow
    ''' magnitude and its direction relative to the junction are gathered, the flow pattern is
    ''' classified into MassFlowType 1 to 6, and the TYType routine computes the loss. Flows come
    ''' from solver legs for a steady call, from current pipe output when TransientFlow is set, or
    ''' from stored output at TimeStep when TimeStep is zero or more.
    ''' </summary>
    Public Function FindTeeLoss(ByRef JctIndex As Integer, ByRef PipeIndex As Integer, Optional ByRef TimeStep As Integer = -1, Optional ByRef TransientFlow As Boolean = False) As Single
        'Finds loss for combining flow in a 3 pipe junction.
        'TYTYPE only affects flow from a Tee; all wye entries in solutions are the same.
        'For straight configurations, Atee must be  >= .4 Awye for they to be considered
        'the same; for converging flows at the toe, the smallest area is the limiting value.
        Dim facGFactor, JctLoss As Single
        Dim endpoint, mdotSign(3) As Integer
        Dim i As Integer
        Dim slope As Single
        Dim mdot(3) As Double
        Dim MassFlowType As Integer
        Dim mdotOutPipe As Single
        Dim sum As Single
        Dim LegIndex As Integer
        Dim JctPipeIndex As Integer
        Dim PipeFlows() As Double
        Dim TeeWyeAngle As Single

        TeeWyeAngle = JctObj(JctIndex).JTeeWye.Angle

        facGFactor = 0

        'evaluate cases where fixed flow Tee on a flow outPipe and all pipe
        'flows going away from the Tee.....  sum = 0
        '
        If TimeStep < 0 Then
            mdotOutPipe = Abs(PipeObj(PipeIndex).OutputFlowPipe)
            If TransientFlow Then
                ' PipeFlows is indexed by global pipe index, so it is sized to MaxPipeIndex and
                ' only the three junction pipes are filled.
                ReDim PipeFlows(MaxPipeIndex)
                For i = 1 To 3
                    JctPipeIndex = JctObj(JctIndex).get_PipeIndex(i)
                    PipeFlows(JctPipeIndex) = PipeObj(JctPipeIndex).OutputFlowPipe
                Next i
            End If
        Else 'transient results stored in output form already...... assume pipe with
            'drops as outppipe  :::-----<-|-----::::
            ReDim PipeFlows(MaxPipeIndex)
            GetPipeOutputVars(PipeFlows, 4, "", 0, False, False, TimeStep, True, 3)
            mdotOutPipe = Abs(PipeFlows(PipeIndex))
        End If
        slope = 0


        For i = 1 To 3
            JctPipeIndex = JctObj(JctIndex).get_PipeIndexSigned(i)
            If TimeStep < 0 And Not TransientFlow Then
                LegIndex = PipeObj(Abs(JctPipeIndex)).PipeInWhichLeg
                ' In the steady path, the signed junction index is combined with the leg's value
                ' for that pipe, and the leg flow sign gives mdotSign. The magnitude used is the
                ' whole leg flow.
                JctPipeIndex = JctPipeIndex * SolverLegObj(LegIndex)(JctPipeIndex)
                slope += Abs(SolverLegObj(LegIndex).FlowLeg)
                Select Case Abs(JctPipeIndex)
                    Case JctObj(JctIndex).get_PipeIndex(1)
                        mdotSign(1) = System.Math.Sign(JctPipeIndex) * System.Math.Sign(SolverLegObj(LegIndex).FlowLeg)
                        mdot(1) = System.Math.Abs(SolverLegObj(LegIndex).FlowLeg)
                    Case JctObj(JctIndex).get_PipeIndex(2)
                        mdotSign(2) = System.Math.Sign(JctPipeIndex) * System.Math.Sign(SolverLegObj(LegIndex).FlowLeg)
                        mdot(2) = System.Math.Abs(SolverLegObj(LegIndex).FlowLeg)
                    Case JctObj(JctIndex).get_PipeIndex(3)
                        mdotSign(3) = System.Math.Sign(JctPipeIndex) * System.Math.Sign(SolverLegObj(LegIndex).FlowLeg)
                        mdot(3) = System.Math.Abs(SolverLegObj(LegIndex).FlowLeg)
                End Select
            Else
                JctPipeIndex = System.Math.Abs(JctPipeIndex)
                slope = slope + System.Math.Abs(PipeFlows(System.Math.Abs(JctPipeIndex)))
                endpoint = FindPipeEndpoint(System.Math.Abs(JctPipeIndex), JctIndex)
                Select Case JctPipeIndex
                    Case JctObj(JctIndex).get_PipeIndex(1)
                        ' A pipe that starts at the junction (endpoint 1) carries positive flow
                        ' away from it, so its sign is negated. mdotSign is therefore positive for
                        ' flow toward the junction and negative for flow away.
                        If endpoint = 1 Then
                            mdotSign(1) = -System.Math.Sign(PipeFlows(JctPipeIndex))
                        Else
                            mdotSign(1) = System.Math.Sign(PipeFlows(JctPipeIndex))
                        End If
                        mdot(1) = System.Math.Abs(PipeFlows(JctPipeIndex))
                    Case JctObj(JctIndex).get_PipeIndex(2)
                        If endpoint = 1 Then
                            mdotSign(2) = -System.Math.Sign(PipeFlows(JctPipeIndex))
                        Else
                            mdotSign(2) = System.Math.Sign(PipeFlows(JctPipeIndex))
                        End If
                        mdot(2) = System.Math.Abs(PipeFlows(JctPipeIndex))
                    Case JctObj(JctIndex).get_PipeIndex(3)
                        If endpoint = 1 Then
                            mdotSign(3) = -System.Math.Sign(PipeFlows(JctPipeIndex))
                        Else
                            mdotSign(3) = System.Math.Sign(PipeFlows(JctPipeIndex))
                        End If
                        mdot(3) = System.Math.Abs(PipeFlows(JctPipeIndex))
                End Select
            End If
        Next i
        ' sum is facGFactor times the total flow magnitude and acts as a threshold below which
        ' flows count as zero; with facGFactor at 0, sum is 0 and no flow is zeroed.
        sum = facGFactor * slope

        For i = 1 To 3
            If Abs(mdot(i)) < sum Then mdot(i) = 0
        Next i
        'set mass flow type number for junction configuration

        'note: outflow pipes have 'stagnation pressures
        'at the junction

        If mdotSign(1) > 0 And mdotSign(2) <= 0 And mdotSign(3) <= 0 Then
            MassFlowType = 1 'm_Dot_Pipe_1
        ElseIf mdotSign(1) >= 0 And mdotSign(2) < 0 And mdotSign(3) > 0 Then
            MassFlowType = 2 'm_Dot_Pipe_2
        ElseIf mdotSign(1) <= 0 And mdotSign(2) > 0 And mdotSign(3) <= 0 Then
            MassFlowType = 3 'm_Dot_Pipe_3
        ElseIf mdotSign(1) < 0 And mdotSign(2) >= 0 And mdotSign(3) > 0 Then
            MassFlowType = 4 'm_Dot_Pipe_1_2
        ElseIf mdotSign(1) < 0 And mdotSign(2) < 0 And mdotSign(3) > 0 Then
            MassFlowType = 5 'm_Dot_Pipe_2_3
        ElseIf mdotSign(1) > 0 And mdotSign(2) > 0 And mdotSign(3) < 0 Then
            MassFlowType = 6 'm_Dot_Pipe_1_3
        End If

        ' A TYType outside 0 to 3 leaves JctLoss at 0.
        Select Case JctObj(JctIndex).JTeeWye.TYType
            Case 0 'straight configuration
                JctLoss = TeeStraightLoss(mdot, MassFlowType, JctIndex, PipeIndex, TeeWyeAngle)
            Case 1
                JctLoss = TeeStraightLossRounded(mdot, MassFlowType, JctIndex, PipeIndex, TeeWyeAngle)
            Case 2
                JctLoss = TeeAreaChangeLoss(mdot, MassFlowType, JctIndex, PipeIndex, TeeWyeAngle)
            Case 3
                JctLoss = WyeLoss(mdot, MassFlowType, JctIndex, PipeIndex, TeeWyeAngle)
        End Select
        ' A negative loss is discarded when any pipe has no flow direction.
        If JctLoss < 0 And (mdotSign(1) = 0 Or mdotSign(2) = 0 Or mdotSign(3) = 0) Then
            'if Tee has closed ratings
            JctLoss = 0
        ElseIf mdotOutPipe < sum Then
            'wyes and tees in all cases treated as closed junctions if the flow is zero.
            'due to specified path
            JctLoss = 0
        End If

        FindTeeLoss = JctLoss
    End Function
    ''' <summary>
    ''' Shortens a closed-by tag to its first entry followed by "+". The search for "J",
    ''' case-insensitive, starts at the second character, so a leading J is skipped, and "P" is
    ''' tried only when no such J exists. For example, "J12J5" gives "J12+" and "P3J5P4" gives
    ''' "P3+". An empty tag returns "", and a tag with no later J or P is returned whole.
    ''' </summary>
    Private Function FirstClsBy(ByRef ClosedByTag As String) As String
        Dim index As Integer

        If Len(ClosedByTag) = 0 Then
            FirstClsBy = ""
        Else
            index = InStr(2, ClosedByTag, "J", CompareMethod.Text)
            If index = 0 Then
                index = InStr(2, ClosedByTag, "P", CompareMethod.Text)
            End If
            If index = 0 Then
                FirstClsBy = ClosedByTag
            Else
                FirstClsBy = Left(ClosedByTag, index - 1) & "+"
            End If
        End If
    End Function
End Module
