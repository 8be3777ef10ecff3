Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Partial Module SolveMod
	
    '*** THIS IS SOLVE.BAS *****
    'ON G-MAIN ***
    '   GENERAL CONTENTS:  VARIABLES AND SUBS FOR MAIN SOLVER ROUTINES
    '       ALSO SCHEDULER
    '       JULY 1995 changed Sq() function to Math.Pow(x,2) and Pow() to ^
    'CHANGED MAR 1996 FOR WTSMALLESTFIRST VARIABLE
    
    ''' <summary>
    ''' Converts each junction's entered loss data into JctConstant (solver units) and the related
    ''' spray, raw data and variable loss setup. LocalJctIndex &gt; 0 limits the pass to that one
    ''' junction; zero or negative processes 1 to MaxJctIndex. SetAll False skips curve fit, raw
    ''' data, pipe specific and flow known setup, and recomputes only the direct K and Cv forms.
    ''' </summary>
    Public Sub SetJctLossData(Optional ByVal LocalJctIndex As Integer = 0, Optional ByRef SetAll As Boolean = True, Optional ByRef UpdateSTP As Boolean = False)

        '*** ROUTINE NO LONGER BEING USED EXCEPT FOR HEADER INPUT ***
        'THIS ROUTINE SETS THE JUNCTION SPECIFIC INPUT VALUES INTO A COMMON BLOCK
        'IN THE SOLVER COMPATIBLE UNITS  

        Dim K As Integer
        Dim JPipeIndex As Integer
        Dim VarKEntered(4) As Single
        Dim PipeDiameterRatio As Single
        Dim RDIndex As Integer
        Dim OpenPctInfo As CRawDataSet
        Dim jobj As CJctCommon


        'NOTE: MODULE VARIABLES ARE USED FOR ALL SOLVER INPUT !!!!
        '*** BUT THE PIPE AREA FOR LOSSES (JPipeAreaForLoss) IS SET HERE AND MUST BE KEPT UPDATED ********
        'JPipeAreaForLoss IS SET HERE (PIPE AREA FOR JCT LOSS IS SET TO SMALLEST)******

        'JULY 93 changed SetPipeSpecificJctKValues from HandbookFlag to True
        'BAD CV HANDLING FOR M/V WITH KV = 1 ****
        'Changed 3/95 valve CvKvfromTable and how cvkvXt, cvkvXd is calculated
        'vb related changes 1-12-97
        Dim jctloop1 As Integer
        Dim jctloop2 As Integer
        Dim l As Integer
        Dim AvaLoss As Single
        Dim FullOpen1_Kv As Single
        Dim AvaXt As Single
        Dim pf As Single
        Dim CDA As Single
        Dim RhoL As Double

        'NOTE: MODULE VARIABLES ARE USED FOR ALL SOLVER INPUT !!!!

        'SET THE LOCAL JUNCTION TO LOOP THROUGH (2 JUNCTIONS WHEN A HEADER IS FOUND) +++++++++++++++++++

        If LocalJctIndex > 0 Then
            'SETUP VARIABLES TO LOOP THROUGH CONDENSING HEADER JUNCTIONS +++++++++++++++++++++++++++++++++++++++++++++
            jctloop1 = LocalJctIndex
            jctloop2 = LocalJctIndex
        Else
            'LOOP THROUGH ALL JUNCTIONS
            jctloop1 = 1
            jctloop2 = GlobalMod.MaxJctIndex
        End If

        'LOOP THROUGH 1 OR 2 JUNCTIONS (SYSTEM, HEADER1, HEADER 2) +++++++++++++++++++++++++++++++++++++++++
        For l = jctloop1 To jctloop2
        	
            'only update stp data (short term performance curve data) when external variable UpdateSTP is true
            'This variable is passed to GetStmKNu from SolvePressures (momentum routine)
            If UpdateSTP Then Chempak.AFTSetConcentrations(NumberOfPureFluids, l, COMPDATA.objtypesEnum.objtypeJct, True)

            jobj = GlobalMod.JctObj(l)

            ' Set PipeAreaForLoss for the basic required loss junction types +++++++++++++++++++++++++++
            If SetAll Then
                ' With SetAll the loss area is refreshed for every junction. Otherwise it is
                ' refreshed only when an area has already been set and the base area type is at or
                ' below downstream. Every JctConstant below that divides by BaseAreaRatio depends
                ' on this running first.
                jobj.UpdatePipeAreaForLoss(GlobalMod.diaChangeEnum.diaSolverReduced)
            ElseIf jobj.PipeAreaForLossSqFt > 0.0! Then
                If jobj.SpecificJunctionType.BaseAreaType <= GlobalMod.BaseAreaTypeEnum.baseareaDownstream Then
                    jobj.UpdatePipeAreaForLoss(GlobalMod.diaChangeEnum.diaSolverReduced)
                End If
            End If

            'Loss properites for each junction type are set here through JctConstant +++++++++++++++++++++++++++
            Select Case jobj.JctType

                Case 5
                    'SET NODAL ENERGY VALUE USING LOCAL NODAL VALUES 
                    'SET THE ENERGY DISSIPATION CONSTANT BASED ON A SPECIFIED NODAL PRESSURE ++++++++++++++++++++++
                    JctConstant(l, 0) = jobj.JAreaChange(diaChangeEnum.diaSolver) / System.Math.Pow(jobj.BaseAreaRatio(), 2)

                Case 1 'pipe
                    ' Pipe, part loss, reducer/enlarger and spray junctions get their K values
                    ' from SetPipeSpecificJctKValues, and only on a full pass.
                    If SetAll Then SetPipeSpecificJctKValues(l)

                Case 10 'check valve
                    With jobj.JCheckValve
                        Select Case .LossType
                            Case 0 'cv, kv
                                'PROGRAM WILL HANDLE BAD 1/KV FOR M/Valve
                                If GlobalMod.JctObj(l).PipeIndexSigned(1) > 0 Then
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(1)
                                Else
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(2)
                                End If
                                JctConstant(l, 0) = K_From_Cv_Or_Kv_Arrow(l, GlobalMod.PipeObj(JPipeIndex).OutputFlowPipe, -1.0!, -1.0!)
                            Case 7 '1/kv
                                If GlobalMod.JctObj(l).PipeIndexSigned(1) > 0 Then
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(1)
                                Else
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(2)
                                End If
                                JctConstant(l, 0) = K_From_Cv_Or_Kv_Arrow(l, GlobalMod.PipeObj(JPipeIndex).OutputFlowPipe, -1.0!, -1.0!)
                            Case 1 'K value
                                ' K is referred to the base area by dividing by the square of
                                ' BaseAreaRatio. For example, K = 2, ratio 0.5 and multiplier 1
                                ' give 2 / 0.25 = 8. A ratio of zero would divide by zero, so
                                ' BaseAreaRatio must be positive for every junction reaching this
                                ' form.
                                JctConstant(l, 0) = CDbl(.LossValue(diaChangeEnum.diaInput)) / System.Math.Pow(GlobalMod.JctObj(l).BaseAreaRatio(), 2.0) * .LossMultiplierValue
                            Case 2, 3 'Darcy, Fanning equation
                                If SetAll And .CurveFitType <> 2 Then 'IDL files processed elsewhere
                                    ' Exactly five curve fit constants, indexes 0 to 4, each
                                    ' scaled by the loss multiplier, are handed to
                                    ' SetupJctVarLoss.
                                    For K = 0 To 4
                                        VarKEntered(K) = .CurveFitConstant(K) * .LossMultiplierValue
                                    Next K
                                    SetupJctVarLoss(l, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, VarKEntered)
                                Else
                                    'UPDATE RAW DATA SOLVER UNITS ARRAYS IF RAW DATA VARIABLE LOSS COEFFICIENT ++++++
                                    If SetAll And .CurveFitType = 2 Then
                                        ' A raw data set is looked up by the junction's file name.
                                        ' Only an index above zero is converted to solver units,
                                        ' so an unmatched name leaves the arrays as they were.
                                        RDIndex = COMPDATA.RawDataManager.GetDataSetIndex(GlobalMod.JctObj(l).RawDataFileName)
                                        If RDIndex > 0 Then COMPDATA.RawDataManager(RDIndex).SetupArraysInSolverUnits(-1.0!, -1.0!, -1.0!)
                                    End If
                                End If
                        End Select
                    End With


                Case 9 'control valve
                    With jobj.JControlValve
                        If .ValveType <> 3 Then '(handbook valves)
                            If GlobalMod.JctObj(l).PipeIndexSigned(1) > 0 Then
                                JPipeIndex = GlobalMod.JctObj(l).PipeIndex(1)
                            Else
                                JPipeIndex = GlobalMod.JctObj(l).PipeIndex(2)
                            End If
                            Select Case .LossType
                                Case 0 'CV, KV values
                                    If .CvKvFromTable = 0 Then
                                        AvaLoss = .FullOpenLoss
                                        AvaXt = .FullOpenXt
                                    Else
                                        'FOR CV KV CURVE FIT AVALOSS IS 100% OPEN VALUE AVAXT IS X/D AT 100% OPEN
                                        OpenPctInfo = .OpenPctInfo
                                        ' With a table, the full open loss is interpolated at 100
                                        ' percent open from column 1, and the Xt value from column
                                        ' 3 of the same data set.
                                        AvaLoss = OpenPctInfo.GetInterpolatedValue(100.0!, 1, True, False)
                                        OpenPctInfo = .OpenPctInfo
                                        AvaXt = OpenPctInfo.GetInterpolatedValue(100.0!, 3, True, False)
                                        ' A missing or non positive Xt from the table becomes 1. A
                                        ' zero value passed to K_From_Cv_Or_Kv_Arrow is therefore
                                        ' never taken from the table.
                                        If AvaXt <= 0.0! Then AvaXt = 1.0! 'SET DEFAULT TO GLOBE VALUE
                                    End If
                                    ' The control valve passes its own full open loss and Xt. The
                                    ' check valve, relief valve and valve paths pass -1 for both.
                                    JctConstant(l, 0) = K_From_Cv_Or_Kv_Arrow(l, GlobalMod.PipeObj(JPipeIndex).OutputFlowPipe, AvaLoss, AvaXt)
                                Case 7 '1/kv                             'AvaLoss = 1/kv
                                    If .CvKvFromTable = 0 Then
                                        FullOpen1_Kv = .FullOpenLoss
                                        AvaXt = .FullOpenXt
                                    Else
                                        'FOR CV KV CURVE FIT AVALOSS IS 100% OPEN VALUE AVAXT IS X/D AT 100% OPEN
                                        OpenPctInfo = .OpenPctInfo
                                        FullOpen1_Kv = OpenPctInfo.GetInterpolatedValue(100.0!, 1, True, False)
                                        OpenPctInfo = .OpenPctInfo
                                        AvaXt = OpenPctInfo.GetInterpolatedValue(100.0!, 3, True, False)
                                        If AvaXt <= 0.0! Then AvaXt = 1.0! 'SET DEFAULT TO GLOBE VALUE
                                    End If
                                    JctConstant(l, 0) = K_From_Cv_Or_Kv_Arrow(l, GlobalMod.PipeObj(JPipeIndex).OutputFlowPipe, FullOpen1_Kv, AvaXt)
                                Case 1 'K value
                                    ' A control valve K value is taken as FullOpenLoss directly,
                                    ' without the BaseAreaRatio scaling or multiplier used by the
                                    ' other junction types.
                                    JctConstant(l, 0) = .FullOpenLoss
                                Case Else 'VOID OR USERDEFS(3)
                                    ' Any other loss type leaves a zero constant for this control
                                    ' valve.
                                    JctConstant(l, 0) = 0.0!
                            End Select 'CV, KV, ETC OR VAR LOSS COEFS ***********************
                        ' Type 3 control valves get a converted control value only when SetAll is
                        ' true. When units exist but ControlType is 0, JctConstant(l, 0) keeps
                        ' whatever value it already held.
                        ElseIf .ValveType = 3 And SetAll Then
                            If CommonStrings.UnitsExist(.ControlUnits) = True Then
                                If .ControlType = 0 Then 'PRESSURE
                                Else
                                    ' The empty target unit string requests conversion of the
                                    ' control value into solver units.
                                    JctConstant(l, 0) = ConvertPressure(.ControlValue, .ControlUnits, "", -1.0!)
                                End If
                            Else
                                ' With no control units, the control constant is zero.
                                JctConstant(l, 0) = 0.0!
                            End If
                        End If
                    End With

                ' These junction types, along with 18, 23, 17, 7, 27, 25, 19 and 28, leave
                ' JctConstant unchanged in this routine.
                Case 11
                    'PREFAN LOSS ELEMENT = 11*****

                Case 6 'elbow
                    'WAS A BUG HERE ON BASE AREA RATIO
                    If jobj.JElbow.ElbowType < 3 Then 'K VALUES ARE GIVEN FOR ELBOW TYPES 0 thru 2
                        JctConstant(l, 0) = CDbl(jobj.JElbow.LossValue(diaChangeEnum.diaSolver)) / System.Math.Pow(jobj.BaseAreaRatio(), 2.0)
                    Else
                        JctConstant(l, 0) = CDbl(jobj.JElbow.LossValue(diaChangeEnum.diaInput)) / System.Math.Pow(jobj.BaseAreaRatio(), 2.0) * jobj.JElbow.LossMultiplierValue
                    End If

                Case 3 'flow known
                    ' Flow known junctions are only updated on a full pass, so a partial pass
                    ' keeps the previous constant.
                    If SetAll Then JctConstant(l, 0) = CDbl(jobj.JFlowKnown.LossValue) / System.Math.Pow(jobj.BaseAreaRatio(), 2.0)

                Case 22 'user head loss  !!!SPECIFIC PUMP INPUT IS SET ELSEWHERE !!!
                    'PUMP CURVE INPUT IS SET IN ROUTINE SetPumpLossData which is called from GetNewK

                Case 20 'general component
                    With jobj.JGenComp
                        Select Case .LossType
                            Case 1 'K value
                                JctConstant(l, 0) = CDbl(.Loss(diaChangeEnum.diaInput)) / System.Math.Pow(GlobalMod.JctObj(l).BaseAreaRatio(), 2.0) * .LossMultiplierValue
                            Case 2, 3 'Darcy, Fanning equation
                                If SetAll And .CurveFitType <> 2 Then 'IDL variable loss files processed elsewhere
                                    For K = 0 To 4
                                        VarKEntered(K) = .CurveFitConstant(K) * .LossMultiplierValue
                                    Next K
                                    SetupJctVarLoss(l, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, VarKEntered)
                                Else
                                    'UPDATE RAW DATA SOLVER UNITS ARRAYS IF RAW DATA VARIABLE LOSS COEFFICIENT ++++++
                                    If SetAll And .CurveFitType = 2 Then
                                        RDIndex = COMPDATA.RawDataManager.GetDataSetIndex(GlobalMod.JctObj(l).RawDataFileName)
                                        If RDIndex > 0 Then COMPDATA.RawDataManager(RDIndex).SetupArraysInSolverUnits(-1.0!, -1.0!, -1.0!)
                                    End If
                                End If
                        End Select
                    End With


                Case 15 'heat exchanger
                    With jobj.JHeatExch
                        Select Case .LossType
                            Case 1 'K value
                                JctConstant(l, 0) = CDbl(.Loss(diaChangeEnum.diaInput)) / System.Math.Pow(GlobalMod.JctObj(l).BaseAreaRatio(), 2.0) * .LossMultiplierValue
                            Case 2, 3 'Darcy, Fanning equation
                                If SetAll And .CurveFitType <> 2 Then 'IDL file processed elsewhere
                                    For K = 0 To 4
                                        VarKEntered(K) = .CurveFitConstant(K) * .LossMultiplierValue
                                    Next K
                                    SetupJctVarLoss(l, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, VarKEntered)
                                Else
                                    'UPDATE RAW DATA SOLVER UNITS ARRAYS IF RAW DATA VARIABLE LOSS COEFFICIENT ++++++
                                    If SetAll And .CurveFitType = 2 Then
                                        RDIndex = COMPDATA.RawDataManager.GetDataSetIndex(GlobalMod.JctObj(l).RawDataFileName)
                                        If RDIndex > 0 Then COMPDATA.RawDataManager(RDIndex).SetupArraysInSolverUnits(-1.0!, -1.0!, -1.0!)
                                    End If
                                End If
                        End Select
                    End With


                Case 18 'HEADER

                Case 23 'STEAM GENERATOR 2

                Case 12 'orifice
                    With jobj.JOrifice
                        ' Orifice types 0 and 1 use the solver side loss value. Type 2 uses flow
                        ' area input. Higher types set nothing here.
                        If .OrificeType <= 1 Then 'BETA OR DIAMETER (HANDLED IDENTICALLY EXCEPT FOR CURVE FIT WHICH MUST BE BY DIAMETER RATIO)
                            JctConstant(l, 0) = CDbl(.LossValue(diaChangeEnum.diaSolver)) / System.Math.Pow(GlobalMod.JctObj(l).BaseAreaRatio(), 2.0) * .LossMultiplierValue
                        ElseIf .OrificeType = 2 Then 'AREA RATIO OR FLOW AREA ************************
                            'GET FLOW AREA INFO 1/19/99
                            If CommonStrings.UnitsExist(.FlowAreaUnits) = True Then
                                ' The flow area is compared against the reduced area of
                                ' PipeIndex(1) only, regardless of which side is signed positive.
                                PipeDiameterRatio = .FlowAreaSolver / GlobalMod.PipeObj(GlobalMod.JctObj(l).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced)
                            Else
                                PipeDiameterRatio = 1.0!
                            End If
                            Select Case .LossType
                                Case 0 'CD values
                                    'LOSSVALUE IS CD!!!
                                    'junctionk = jobj.LossValue * knownarea /pipe.pipearea * pipe.area
                                    JctConstant(l, 0) = CDbl(.LossValue(GlobalMod.diaChangeEnum.diaInput)) * PipeDiameterRatio * GlobalMod.PipeObj(GlobalMod.JctObj(l).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced) * .LossMultiplierValue
                                Case 1 'K value
                                    JctConstant(l, 0) = CDbl(.LossValue(diaChangeEnum.diaInput)) / System.Math.Pow(GlobalMod.JctObj(l).BaseAreaRatio(), 2.0) * .LossMultiplierValue
                                Case 2, 3 'Darcy, Fanning equation (PROCESSED SEPARATELY FOR RAW DATA -> IF SetAll AND CURVEFITTYPE=2)
                                    If SetAll And .CurveFitType <> 2 Then 'NO IDL VARIABLE LOSS OPTION ON AREA RATIO ORIFICE
                                        For K = 0 To 4
                                            VarKEntered(K) = .CurveFitConstant(K) * .LossMultiplierValue
                                        Next K
                                        SetupJctVarLoss(l, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, VarKEntered)
                                    Else
                                        'UPDATE RAW DATA SOLVER UNITS ARRAYS IF RAW DATA VARIABLE LOSS COEFFICIENT ++++++
                                        If SetAll And .CurveFitType = 2 Then
                                            RDIndex = COMPDATA.RawDataManager.GetDataSetIndex(GlobalMod.JctObj(l).RawDataFileName)
                                            If RDIndex > 0 Then COMPDATA.RawDataManager(RDIndex).SetupArraysInSolverUnits(-1.0!, -1.0!, -1.0!)
                                        End If
                                    End If
                            End Select
                        End If
                    End With


                Case 4
                    'PART LOSS ELEMENT = 4*****
                    If SetAll Then SetPipeSpecificJctKValues(l)

                Case 17 'STEAM SEPARATOR

                Case 21 'relief valve

                    'NOTE: pressure/flow characteristic is handled as a regular junction loss
                    'VARIABLE LOSS RELIEF VALVE "USES" SPECIAL LOSS OPTION WHICH MUST BE MANUALLY CLEARED
                    With jobj.JReliefValve
                        ' For Cv and 1/Kv loss types only JPipeIndex is chosen here; JctConstant
                        ' is not assigned in these two branches.
                        Select Case .LossType
                            Case 0 'cv, kv
                                If GlobalMod.JctObj(l).PipeIndexSigned(1) > 0 Then
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(1)
                                Else
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(2)
                                End If
                            Case 7 '1/kv
                                If GlobalMod.JctObj(l).PipeIndexSigned(1) > 0 Then
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(1)
                                Else
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(2)
                                End If
                            Case 1 'K value
                                JctConstant(l, 0) = CDbl(.LossValue(diaChangeEnum.diaInput)) / System.Math.Pow(GlobalMod.JctObj(l).BaseAreaRatio(), 2.0) * .LossMultiplierValue
                            ' Loss types 5 and 8 share the curve fit setup with Darcy and Fanning,
                            ' and then get the pressure rescaling below.
                            Case 2, 3, 5, 8 'Darcy, Fanning equation or pressure-flow function
                                If SetAll And .CurveFitType <> 2 Then 'UNLESS IDL variable loss table
                                    For K = 0 To 4
                                        VarKEntered(K) = .CurveFitConstant(K) * .LossMultiplierValue
                                    Next K
                                    SetupJctVarLoss(l, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, VarKEntered)
                                    'SET VarKEntered(K) TO PRESSURE FOR PRESSURE-FLOW FUNCTION
                                    'Changed 11-18-96 from PFX to JctConstant (PressureFlowCoef array was not multiplied by JctEqnNumber)
                                    If .LossType = 5 Or .LossType = 8 Then
                                        ' Only PressureType 1 is rescaled here. The loop then
                                        ' overwrites all five JctConstant entries that
                                        ' SetupJctVarLoss just wrote, with pf times the entered
                                        ' constants. For example, if pf is 2, each coefficient
                                        ' doubles. Other pressure types keep what SetupJctVarLoss
                                        ' wrote.
                                        Select Case .PressureType
                                            Case 1 'psi
                                                'PFx curve fit is in psi
                                                'JCTCONSTANT IN SOLVER UNITS MUST HAVE PRESSURE IN PSID (PSID TIMES PFx = ENERGY)
                                                pf = ConvertPressure(1.0!, .PressureUnits, "psid", -1.0!)
                                                For K = 0 To 4
                                                    'SOLVER UNITS = USER UNITS * CONVERSION FACTOR 
                                                    JctConstant(l, K) = pf * VarKEntered(K)
                                                Next K
                                        End Select
                                    End If
                                    ' For relief valve type 3, the spray factor is first scaled by
                                    ' DesignFactor when a junction equation is attached, then
                                    ' forced to 1 if it is zero. The spray flow is then taken from
                                    ' the summed junction flow.
                                    If .ValveType = 3 Then 'required spray adjustment based on remaining open portion of valve  
                                        If GlobalMod.JctObj(l).JctEqnNumber > 0 Then .RSpray = GlobalMod.JctObj(l).DesignFactor * .RSpray
                                        If .RSpray = 0.0! Then .RSpray = 1.0!
                                        'DEFAULT TO 1 TO AVOID DIVIDE BY ZERO
                                        .MDotSpray = SumFlowAtJct(l)
                                    End If
                                Else
                                    'UPDATE RAW DATA SOLVER UNITS ARRAYS IF RAW DATA VARIABLE LOSS COEFFICIENT ++++++
                                    If SetAll And .CurveFitType = 2 Then
                                        RDIndex = COMPDATA.RawDataManager.GetDataSetIndex(GlobalMod.JctObj(l).RawDataFileName)
                                        If RDIndex > 0 Then COMPDATA.RawDataManager(RDIndex).SetupArraysInSolverUnits(-1.0!, -1.0!, -1.0!)
                                    End If
                                End If
                        End Select
                    End With

                Case 2 'reducer/enlarger
                    'REDUCER/ENLARGERLOSS ELEMENT = 2*****
                    If SetAll Then SetPipeSpecificJctKValues(l)

                Case 14 'screen
                    With jobj.JScreen
                        Select Case .LossType
                            Case 1 'K value
                                ' Screen types below 4 use the solver side loss value. Type 4 and
                                ' above use the input value. Both apply the multiplier.
                                If .ScreenType < 4 Then
                                    JctConstant(l, 0) = CDbl(.LossValue(diaChangeEnum.diaSolver)) / System.Math.Pow(GlobalMod.JctObj(l).BaseAreaRatio(), 2.0) * .LossMultiplierValue
                                Else
                                    'D-VERSION NO LONGER HAS REDUCER/ENLARGER TERMS  (NOW WAS ADDED AS 3/2/98 REVISION)
                                    JctConstant(l, 0) = CDbl(.LossValue(diaChangeEnum.diaInput)) / System.Math.Pow(GlobalMod.JctObj(l).BaseAreaRatio(), 2.0) * .LossMultiplierValue
                                End If
                            Case 2, 3 'Darcy, Fanning equation
                                If SetAll And .CurveFitType <> 2 Then 'IDL files are processed elsewhere
                                    For K = 0 To 4
                                        VarKEntered(K) = .CurveFitConstant(K) * .LossMultiplierValue
                                    Next K
                                    SetupJctVarLoss(l, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, VarKEntered)
                                Else
                                    'UPDATE RAW DATA SOLVER UNITS ARRAYS IF RAW DATA VARIABLE LOSS COEFFICIENT ++++++
                                    If SetAll And .CurveFitType = 2 Then
                                        RDIndex = COMPDATA.RawDataManager.GetDataSetIndex(GlobalMod.JctObj(l).RawDataFileName)
                                        If RDIndex > 0 Then COMPDATA.RawDataManager(RDIndex).SetupArraysInSolverUnits(-1.0!, -1.0!, -1.0!)
                                    End If
                                End If
                        End Select
                    End With

                Case 16 'spray
                    With jobj.JSpray
                        If SetAll Then
                            SetPipeSpecificJctKValues(l)
                            ' The CdA path runs only for loss type 1, or for loss type 0 when flow
                            ' area units exist. All other spray inputs fall to the curve fit or
                            ' default branch.
                            If ((.LossType = 0 And CommonStrings.UnitsExist(.FlowAreaUnits) = True) Or .LossType = 1) Then
                                'FOR USER INPUT VS SPRINKLERCDA HEAD CALC (EITHER IS OK)
                                If .LossType = 0 Then CDA = .SprayCdA
                                ' Only loss type 0 also stores the CdA directly as the junction
                                ' constant.
                                If .LossType = 0 Then JctConstant(l, 0) = .SprayCdA
                                If .LossType = 1 Then CDA = .SprinklerCdA
                                'NOTE: FLOWAREA SPRAY INPUT IS ENTERED AS SPRAYCDA ***
                                'LOSSTYPE = 0=LOSS,1=FULL OPEN FLOWAREA, 2=SPRINKLER  3 = OPEN % AREA
                                If Len(GlobalMod.JctObj(l).JctClosedBy) > 0 Then
                                    'JctClosedBy is jct equation name for dynamic valve spray control
                                    .RSpray = -1.0!
                                ElseIf CDA > 0.0! And GlobalMod.JctObj(l).SpecialConditionSolver = 0 Then
                                    'SETUP BASIC DENSITY-FLOWAREA R-VALUE
                                    RhoL = GetRhoAtSprayJct(l)

                                    ' Zero density or an existing solver error falls back to
                                    ' RSpray 1 below.
                                    If RhoL > 0.0! And SolverError = SolverErrorEnum.NO_ERRORS Then
                                        'LOCAL DENSITY ADJUSTMENT DEVELOPED FOR SPRINKLERS   WHERE K=1/(2*RHOL*A**2)
                                        'K = 1 IN (FT-S-LBM-PSI-GAL/MIN)
                                        'K = .144 IN (KG-S-MM-BAR-LIT/MIN)
                                        'K = .144 * RHOL * AREA**2
                                        'TO ACCOUNT FOR SPRINKLER FLOWAREA RATIO VERSUS OPEN AREA WITH SPRAY ORIFICE
                                        '2.54**2/30.48**2 = 1/144
                                        .RSpray = 1.0! / (2.0! * CDA ^ 2 * RhoL * 32.17404 / 0.0069444438888889)
                                    Else
                                        .RSpray = 1.0!
                                        'DEFAULT TO 1 TO AVOID DIVIDE BY ZERO
                                        If SolverError = SolverErrorEnum.STMCALC_ERROR Then SolverError = SolverErrorEnum.NO_ERRORS 'STMCALC CLEARS ERROR IF USER DEFINED
                                    End If

                                    'SPECIAL VALUE ADJUSTMENT IF ASSOCIATED WITH JUNCTION EQN
                                    If GlobalMod.JctObj(l).JctEqnNumber > 0 Then .RSpray = GlobalMod.JctObj(l).DesignFactor * .RSpray
                                Else
                                    .RSpray = -1.0!
                                End If
                            Else
                                ' Pressure flow spray curves (loss type 3 with flow units) are set
                                ' up without the loss multiplier, unlike the other junction types.
                                If CommonStrings.UnitsExist(.FlowUnits) = True And .LossType = 3 Then
                                    If SetAll And .CurveFitType <> 2 Then
                                        'SPRAY CdA DOES NOT WORK ON PRESSURE FLOW CHARACTERISTIC
                                        For K = 0 To 4
                                            VarKEntered(K) = .CurveFitConstant(K)
                                        Next K
                                        SetupJctVarLoss(l, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, VarKEntered)
                                    Else
                                        'UPDATE RAW DATA SOLVER UNITS ARRAYS IF RAW DATA VARIABLE LOSS COEFFICIENT ++++++
                                        If SetAll And .CurveFitType = 2 Then
                                            RDIndex = COMPDATA.RawDataManager.GetDataSetIndex(GlobalMod.JctObj(l).RawDataFileName)
                                            If RDIndex > 0 Then COMPDATA.RawDataManager(RDIndex).SetupArraysInSolverUnits(-1.0!, -1.0!, -1.0!)
                                        End If
                                    End If
                                    'SPECIAL VALUE ADJUSTMENT IF ASSOCIATED WITH JUNCTION EQN
                                    If GlobalMod.JctObj(l).JctEqnNumber > 0 Then .RSpray = GlobalMod.JctObj(l).DesignFactor * .RSpray
                                    ' A zero spray factor becomes 1 before the solver uses it.
                                    If .RSpray = 0.0! Then .RSpray = 1.0!
                                Else
                                    'void or user defined losses
                                    .RSpray = 1.0!
                                End If
                            End If
                        End If
                    End With

                Case 7 'FITTING

                Case 27 'SOLID SURFACE TYPE !! USER DEFINED LOSSES !!!

                Case 25 'SPECIAL EXPANSION

                Case 8 'valve
                    'GET K-VALUES AND LOSS ELEMENT NUMBER********
                    'K for valve (KVAVALVE = CVAVALVE/(12.866*FlowArea*SQRT(r.JctConstant))*****
                    'DENSITYRATIO CORRECTED BEGINNING IN G VERSION
                    With jobj.JValve
                        Select Case .LossType
                            Case 0 'cv, kv
                                'RUPA IS CONTROLLED BY VARIOUS DEFAULT OPTIONS
                                If GlobalMod.JctObj(l).PipeIndexSigned(1) > 0 Then
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(1)
                                Else
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(2)
                                End If
                                JctConstant(l, 0) = K_From_Cv_Or_Kv_Arrow(l, GlobalMod.PipeObj(JPipeIndex).OutputFlowPipe, -1.0!, -1.0!)
                                ' This must follow the K_From_Cv_Or_Kv_Arrow call, because it
                                ' replaces that result with zero whenever a special loss type is
                                ' set. Moving it above the call would let the computed K overwrite
                                ' the zero.
                                If .SpecialLossType <> 0 Then JctConstant(l, 0) = 0.0!  '02/01/2005
                                'SPECIAL LOSSES HANDLED IN GETNEWK ROUTINE !!!
                            Case 7 '1/kv
                                If GlobalMod.JctObj(l).PipeIndexSigned(1) > 0 Then
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(1)
                                Else
                                    JPipeIndex = GlobalMod.JctObj(l).PipeIndex(2)
                                End If
                                JctConstant(l, 0) = K_From_Cv_Or_Kv_Arrow(l, GlobalMod.PipeObj(JPipeIndex).OutputFlowPipe, -1.0!, -1.0!)
                                If .SpecialLossType <> 0 Then JctConstant(l, 0) = 0.0!  '02/01/2005
                                'SPECIAL LOSSES HANDLED IN GETNEWK ROUTINE !!!
                            Case 1 'K value
                                ' Handbook valves take the solver side K value. Other sources take
                                ' the input value. Both are scaled by the base area and the
                                ' multiplier.
                                If .ValveSource = valveSourceEnum.valveSourceHandbook Then
                                    JctConstant(l, 0) = CDbl(.LossValue(diaChangeEnum.diaSolver)) / System.Math.Pow(GlobalMod.JctObj(l).BaseAreaRatio(), 2.0) * .LossMultiplierValue
                                Else
                                    JctConstant(l, 0) = CDbl(.LossValue(diaChangeEnum.diaInput)) / System.Math.Pow(GlobalMod.JctObj(l).BaseAreaRatio(), 2.0) * .LossMultiplierValue
                                End If
                            Case 2, 3 'Darcy, Fanning equation
                                If SetAll And .CurveFitType <> 2 Then 'IDL variable loss table processed elsewhere
                                    For K = 0 To 4
                                        VarKEntered(K) = .CurveFitConstant(K) * .LossMultiplierValue
                                    Next K
                                    SetupJctVarLoss(l, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, VarKEntered)
                                Else
                                    'UPDATE RAW DATA SOLVER UNITS ARRAYS IF RAW DATA VARIABLE LOSS COEFFICIENT ++++++
                                    If SetAll And .CurveFitType = 2 Then
                                        RDIndex = COMPDATA.RawDataManager.GetDataSetIndex(GlobalMod.JctObj(l).RawDataFileName)
                                        If RDIndex > 0 Then COMPDATA.RawDataManager(RDIndex).SetupArraysInSolverUnits(-1.0!, -1.0!, -1.0!)
                                    End If
                                End If

                        End Select
                    End With

                Case 13 'venturi
                    With jobj.JVenturi
                        If CommonStrings.UnitsExist(.FlowAreaUnits) = True Then
                            ' The venturi flow area is scaled by the Convert_To_Feet_Squared
                            ' factor for its units before being divided by the reduced pipe area.
                            PipeDiameterRatio = UNITS.Convert_To_Feet_Squared(.FlowAreaUnits) * .FlowArea / GlobalMod.PipeObj(GlobalMod.JctObj(l).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced)
                        Else
                            PipeDiameterRatio = 1.0!
                        End If
                        Select Case .LossType
                            Case 0 'CD value
                                'junctionk = jobj.LossValue * knownarea /pipe.pipearea * pipe.area
                                JctConstant(l, 0) = CDbl(.LossValue(GlobalMod.diaChangeEnum.diaInput)) * PipeDiameterRatio * GlobalMod.PipeObj(GlobalMod.JctObj(l).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced) * .LossMultiplierValue
                            Case 1 'K value
                                JctConstant(l, 0) = CDbl(.LossValue(diaChangeEnum.diaInput)) / System.Math.Pow(GlobalMod.JctObj(l).BaseAreaRatio(), 2.0) * .LossMultiplierValue
                            Case 2, 3 'Darcy, Fanning equation
                                If SetAll And .CurveFitType <> 2 Then
                                    'IDL variable loss table processed elsewhere
                                    For K = 0 To 4
                                        VarKEntered(K) = .CurveFitConstant(K) * .LossMultiplierValue
                                    Next K
                                    SetupJctVarLoss(l, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, VarKEntered)
                                Else
                                    'UPDATE RAW DATA SOLVER UNITS ARRAYS IF RAW DATA VARIABLE LOSS COEFFICIENT ++++++
                                    If SetAll And .CurveFitType = 2 Then
                                        RDIndex = COMPDATA.RawDataManager.GetDataSetIndex(GlobalMod.JctObj(l).RawDataFileName)
                                        If RDIndex > 0 Then COMPDATA.RawDataManager(RDIndex).SetupArraysInSolverUnits(-1.0!, -1.0!, -1.0!)
                                    End If
                                End If
                        End Select
                    End With

                Case 19 'VERTICAL PIPE

                Case 28 'VERTICAL PIPE 2


            End Select

        Next l 'MULTIPLE PASS THROUGH JUNCTIONS DONE IF A PUMP OR HEADERS
    End Sub
    
    '#-------------------------------------------------------------------------------------------------------------------------#
End Module
