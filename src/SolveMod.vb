' Holds the solver's shared state in one module: tolerances, relaxation factors, iteration
' counters, fluid property tables, scenario and output handles. It also provides a few routines
' that read that state. ArchiveGeneralInfo turns the run summary, special valve changes or
' optimization summary into comma-separated text for an archive record. CancelSolver is the
' polling point that stops the solver or holds it while paused, and it shifts StartTime so paused
' time is not counted. The debug routines dump or scan the NEQNS-square matrix, and
' ClearMSOutputParams closes and releases the Excel output handles. Option Compare Text makes
' string comparisons and Select Case on strings in this file case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.IO
Imports DevExpress.XtraEditors
Imports System.Reflection
Imports Microsoft.VisualBasic.Compatibility
Partial Module SolveMod

    ''' <summary>
    ''' Direction codes 1, 2 and 4 are separate bits, so each can be tested on its own even when
    ''' codes are combined.
    ''' </summary>
    Private Const LEFT_TO_RIGHT As Int32 = 1
    Private Const RIGHT_TO_LEFT As Int32 = 2
    Private Const NEITHER As Int32 = 4
    Friend LocalIterationMode As Int32
    Friend AutoDetectLocal As Int32
    Friend Const AutoDetectMultiplier As Double = 100
    Friend Const AutoDetectCount As Int32 = 20
    Friend Const ITER_STORE_CONTINUE As Int32 = 2
    Friend NumLocalIterationStored As Int32
    Friend LocalIterationMsg() As String
    ''' <summary>
    ''' These are filled in step with NumLocalIterationStored, one entry per stored local iteration
    ''' message.
    ''' </summary>
    Friend LocalIterationObj() As Int32
    Friend LocalIterationCode() As Int32
    Friend LocalIterationValue() As Single
    Friend LocalIterationTolerance() As Single
    Private LastDisplayTime As Single
    Private FlowAtEqnJct() As Single
    Private Pressure_Tol_Factor_Abs As Single
    Private Flow_Tol_Factor_Abs As Single
    Friend Enthalpy_Tol_Factor_Abs As Single
    Private AbsFlowTolerance As Single
    Private RelFlowTolerance As Single
    Private AbsPressureTolerance As Single
    Private RelPressureTolerance As Single
    Public AbsTemperatureEnthalpyTolerance As Single
    Public RelTemperatureEnthalpyTolerance As Single
    Friend AbsConcentrationTolerance As Single
    Friend RelConcentrationTolerance As Single
    Public P_Exit() As Single
    Private SpecialJctsInModel As Boolean
    Public Temperature_InFlowPipe() As Double
    Friend Concentration_BranchInFlow(,) As Double
    Friend OldConcentration() As Double
    Private C_System(,) As Double
    Public Mw_Prop() As Single
    Friend Rg_Prop() As Single
    Friend Tc_Prop() As Single
    Friend Pc_Prop() As Single
    Friend HRef_Prop() As Single
    Friend TRef_Prop() As Single
    Public Temp_Prop() As Int32
    Private RefTemp() As Single
    Private RefEnthalpy() As Single
    Public MaxPressureLimit As Double
    Public MinPressureLimit As Double
    Public JctFluidSource() As Boolean
    Public History() As HistoryInfo
    Public SolverError As SolverErrorEnum
    Public G As Single
    Public DT_In() As Single
    Public DT_Out() As Single
    Friend DP_In() As Single
    Friend DP_Out() As Single
    Friend DH_In() As Single
    Friend DH_Out() As Single
    Public HistoryNumber As Int32
    Public JctIndexFromRow() As Int32
    Public PipeIndexFromRow() As Int32
    Public PipeTagArray() As Int32
    Public JctTagArray() As Int32
    Private maxIter As Int32
    ''' <summary>
    ''' Equation count that sets the square size of the DF matrix walked by the debug routines; as
    ''' Int16 it cannot exceed 32767.
    ''' </summary>
    Private NEQNS As Int16
    Private diameter() As Double
    Public JctConstant(,) As Single
    ''' <summary>
    ''' Maps an equation row of the matrix back to its junction; dbgPrintMatrixDiagZeros reads it by
    ''' row index.
    ''' </summary>
    Private JctNumOfEqn() As Int32
    Public KLJ_UpJctFlowPositive() As Single
    Public KLJ_UpJctFlowNegative() As Single
    Public KLJ_DownJctFlowPositive() As Single
    Public KLJ_DownJctFlowNegative() As Single
    Private UserRelax As Int32
    Private FlowRelax As Single
    Private PressureRelax As Single
    Private StartDateAndTime As String
    Private VersionRunForArchive As String
    Public ProtectCheckTime As Single
    Private Exec_Time As Single
    ''' <summary>
    ''' These totals are written to the case 1 archive record in the order P, TH, Flow, C,
    ''' optimization calls, which is not the order they are declared in.
    ''' </summary>
    Private TotalOptimizationCalls As Int32
    Public TotalPIterations As Int32
    Public TotalTHIterations As Int32
    Public TotalCIterations As Int32
    Public TotalFlowIterations As Int32
    Friend MaxPipeResultsSegments As Long
    Friend ActualPipeResultsSegments() As Long
    Friend InternalPipeResults(,) As PipeResultsType
    Friend SegmentLength As Single
    Private NumSpecialValveChange As Int32
    Private SpecialValveChange() As String
    Private JctAlreadyChecked() As Int32
    Private NumToppingJcts As Int32
    Private ToppingJctIndex() As Int32
    Private SetToppingJctIndex() As Int32
    Private SetToppingPres() As Double
    ''' <summary>
    ''' Checked by CancelSolver before the iterate form, and it is also the only thing besides
    ''' unpausing that ends the pause wait loop.
    ''' </summary>
    Private SolverCancelFlag As Boolean
    Public ErrorTrap As Boolean
    Public CurrentOptimizationStatus As Int32
    Public Const JCON As Double = 25036.849038259825
    Public Const pCon As Double = 0.0002158399718807119
    Public Const RCON As Double = 5.40395279239963
    Friend ActualMethodSelected As Int32
    Public Const CP_PRESSURE_UNITS As String = "Pascals"
    Public Const CP_DENSITY_UNITS As String = "kg/m3"
    Public Const CP_ENTHALPY_UNITS As String = "kJ/kg"
    Public Const CP_ENTROPY_UNITS As String = "kJ/kg-K"
    Public Const CP_SPECHEAT_P_UNITS As String = "kJ/kg-K"
    Public Const CP_VISCOSITY_UNITS As String = "kg/sec-m"
    Public Const CP_CONDUCTIVITY_UNITS As String = "W/m-K"
    Public CP_HighTemp As Single
    Public CP_LowTemp As Single
    Public CP_HighPressure As Single
    Public CP_LowPressure As Single
    Public UpdateChempakEveryCall As Boolean
    Public CP_ErrorValue As Single
    Public NumberOfPureFluids As Int32
    Public PureFluidNameAlias() As String
    Public PureFluidNames() As String
    Public PureFluidIR() As Int16
    Public MassFractionHolder() As Single
    Public MoleFractionHolder() As Single
    Public Const MASS_TO_MOLE As Int32 = 1
    Public Const MOLE_TO_MASS As Int32 = 2
    Friend SpecialBalanceConcentration() As Boolean
    ''' <summary>
    ''' BOTH is 3, the bitwise Or of UPSTREAM (1) and DOWNSTREAM (2).
    ''' </summary>
    Public Const UPSTREAM As Int32 = 1
    Public Const DOWNSTREAM As Int32 = 2
    Public Const BOTH As Int32 = 3
    Public numErrorTraps As Int32
    Private LowestRelFlowChange As Single
    Private LowestAbsFlowChange As Single
    Private NumIterationsSinceFlowChangeLowered As Int32
    Public GAFailed As Boolean
    Public SolverFailed As Int32
    Public UserStopGA As Boolean
    Public NumSolverLegObjs As Int32
    Public SolverLegObj() As CLegObject
    Private NumLegsBeingChecked As Int32
    Private LegsBeingChecked() As Int32
    Private LegCheckedStartJctIndex() As Int32
    Private NumSolverLoopObjs As Int32
    Private SolverLoopObj() As CLoopObj
    Private BatchFlagPrintOutput As Boolean
    Private BatchFlagSaveOutputFile As Boolean
    Private BatchFlagExportOutput As Boolean
    Private BatchFlagSavePDFFile As Boolean
    Public BatchFlagConvertFiles As Boolean
    Public AllPipesIsothermal As Boolean
    Public FlowRateMinAllowed As Double
    Public NumEventMessagesAllJcts As Int32
    Public EventMessagesByTime() As String
    Public EventJctNumberByTime() As Int32
    Public EventMessagesActualTime() As Single
    Private EventsExist As Boolean
    Private TransientStartTimeSeconds As Single
    Private TransientStopTimeSeconds As Single
    Private AllowExtrapolation As Boolean
    Private DeltaTime As Single
    Private StartTimeStep As Int32
    Public TransientSolverError As SolverErrorEnum
    Public BatchErrorArrayString As String
    Public BatchErrorArray() As String
    Public NumBatchErrorArray As Int32
    Private NumTransientIterations As Int32
    Private NumFiniteTanks As Int32

    ''' <summary>
    ''' Created when the module is first used, so it exists before any solver routine runs.
    ''' </summary>
    Public MatLibTest As New MatLibArrow6.MatLibA6

    ''' <summary>
    ''' Clears the passed string object and refills it according to DataType: 1 writes the run
    ''' summary, 2 writes the special valve changes and 3 writes the optimization summary. Any other
    ''' value leaves the object empty.
    ''' </summary>
    Public Sub ArchiveGeneralInfo(ByRef DataType As Int32, ByRef LocalStringObj As clsString)

        ' Clearing first means a reused string object never carries fields from an earlier record.
        LocalStringObj.Clear()
        Select Case DataType
            Case 1
                LocalStringObj.Add(StartDateAndTime)
                LocalStringObj.Add("," & CDecimalWrite(ToSTR(Exec_Time)))
                LocalStringObj.Add("," & ToSTR(FORMOutput.WarningLevel))
                LocalStringObj.Add("," & ToSTR(TotalPIterations))
                LocalStringObj.Add("," & ToSTR(TotalTHIterations))
                LocalStringObj.Add("," & ToSTR(TotalFlowIterations))
                LocalStringObj.Add("," & ToSTR(TotalCIterations))
                LocalStringObj.Add("," & ToSTR(TotalOptimizationCalls))
                LocalStringObj.Add("," & CDecimalWrite(ToSTR(FlowRelaxLoweredVal)))
                LocalStringObj.Add("," & CDecimalWrite(ToSTR(FlowTolLoweredVal)))
                LocalStringObj.Add("," & RemoveFluidComma(VersionRunForArchive))
            Case 2
                Dim SVCtr As Int32
                ' Written as a count followed by length-prefixed entries. Two entries "A1" and
                ' "B22" give "2,2,A1,3,B22", so a reader can take each entry by its length even if
                ' the text contains commas.
                LocalStringObj.Add(ToSTR(NumSpecialValveChange))

                ' With a count of zero, only "0" is written.
                For SVCtr = 1 To NumSpecialValveChange
                    LocalStringObj.Add("," & Len(SpecialValveChange(SVCtr)))
                    LocalStringObj.Add("," & SpecialValveChange(SVCtr))
                Next SVCtr

            Case 3
                ' Without optimization, case 3 leaves the object empty after the Clear.
                If OptimizationData.OptimizeLevel > 0 Then
                    LocalStringObj.Add(ToSTR(GetNumDesignVariables))
                    LocalStringObj.Add("," & ToSTR(GetNumConstraints))
                    ' If the user's cost units are not found, output cost units are reset before
                    ' the objective is read, so the archived cost is taken under units that exist.
                    If Not UnitsExist(CostSettings.UserCostUnits) Then
                        SetOutputCostUnits(-1, 0)
                    End If

                    'This returns the cost expr which is an unscaled variable that is set equal to the objective funct
                    LocalStringObj.Add("," & CDecimalWrite(ToSTR(GetObjectiveValue(1, False))))
                    LocalStringObj.Add("," & CDecimalWrite(ToSTR(OptimizationData.ObjScaleFactor)))
                    LocalStringObj.Add("," & CBooleanWrite(InitialObjectiveFeasible))
                    LocalStringObj.Add("," & CDecimalWrite(ToSTR(InitialObjectiveValue)))
                End If
        End Select

    End Sub


    ''' <summary>
    ''' Returns 0 to let the solver continue. Returns -1 after setting SolverError to CANCEL_SOLVER.
    ''' The module flag is checked first, so it cancels even when no iterate form exists.
    ''' </summary>
    Public Function CancelSolver() As Int32
        Dim TimePreviousRun As Single

        'Checks to see if the solver should be canceled.
        'If so, then it sets the SolverError value to
        'Cancel_Solver and Returns -1

        CancelSolver = 0

        If SolverCancelFlag = True Then
            SolverError = SolverErrorEnum.CANCEL_SOLVER
            CancelSolver = -1
            Exit Function
        End If

        ' With no form there is nothing to be cancelled or paused from, so the function returns 0.
        If FORMIterate Is Nothing Then Exit Function

        If FORMIterate.Cancelled Then
            SolverError = SolverErrorEnum.CANCEL_SOLVER
            CancelSolver = -1
            Exit Function
        End If

        If FORMIterate.Paused Then
            ' Captures the run time elapsed before the pause so that the paused interval can be
            ' removed afterwards.
            TimePreviousRun = CurrentRunTime(StartTime)
            ' Busy-waits while pumping Windows messages, so the form stays responsive and can be
            ' unpaused or the flag set.
            Do Until (FORMIterate.Paused = False Or SolverCancelFlag = True)
                Application.DoEvents()
            Loop

            If SolverCancelFlag = True Then
                SolverError = SolverErrorEnum.CANCEL_SOLVER
                CancelSolver = -1
                Exit Function
            End If

            ' Shifts StartTime so that Timer minus StartTime equals the time measured before the
            ' pause. For example, 30 s elapsed and a resume at Timer 1000 give StartTime 970, and
            ' 1000 - 970 = 30.
            StartTime = Microsoft.VisualBasic.DateAndTime.Timer - TimePreviousRun
        End If

    End Function

    ''' <summary>
    ''' Puts DF and FVctr on the clipboard as tab-separated text, one line per equation: the row's
    ''' NEQNS matrix entries followed by that row's F value, using 1-based indices.
    ''' </summary>
    Public Sub dbgPrintDFandFVector(ByRef DF(,) As Double, ByRef FVctr() As Double)

        Dim J As Int32
        Dim K As Int32
        Dim Tstring As String
        Dim tstring2 As String

        My.Computer.Clipboard.Clear()
        tstring = ""
        For J = 1 To NEQNS
            tstring2 = ""
            For K = 1 To NEQNS
                tstring2 = tstring2 & VB6.Format(DF(J, K), "0.00000e+000") & "  "
                ' A tab goes before every entry except the first, so each line starts without a
                ' leading tab. With NEQNS = 2 a line reads "a<tab>b<tab>f", ending in CR LF.
                If K > 1 Then
                    tstring = tstring & vbTab
                End If
                tstring = tstring & ToSTR(DF(J, K))
            Next K
            tstring2 = tstring2 & " | " & VB6.Format(FVctr(J), "0.00000e+000")
            tstring = tstring & vbTab & ToSTR(FVctr(J)) & vbNewLine
        Next J
        My.Computer.Clipboard.SetText(tstring)

    End Sub

    Public Function GetNumLegsInSolver() As Int32
        GetNumLegsInSolver = NumSolverLegObjs
    End Function

    ''' <summary>
    ''' Returns at once in EXE_Mode. Otherwise it walks the diagonal of DF and, for each row whose
    ''' diagonal NearRealNumbers judges close to zero with tolerance 0.99999, loads that row's
    ''' junction from JctNumOfEqn into K.
    ''' </summary>
    Private Sub dbgPrintMatrixDiagZeros(ByRef DF(,) As Double)
        If EXE_Mode Then Exit Sub 'Only Run in the debugger
        Dim J As Int32
        Dim K As Int32
        For J = 1 To NEQNS
            If NearRealNumbers(DF(J, J), 0, 0.99999) = True Then
                K = JctNumOfEqn(J)
            End If
        Next J
    End Sub

#Region "Excel MS Output File"
    Public MSOutputExists As Boolean
    Private MSPipeOutput As CMSOutput
    Private MSJctOutput As CMSOutput
    Private MSPumpSumOutput As CMSOutput
    Private MSValveSumOutput As CMSOutput
    Private MSHexSumOutput As CMSOutput
    Private MSTankSumOutput As CMSOutput
    Public MSOptPipeOutput As CMSOutput
    Private MSSlurryOutput As CMSOutput

    Private MSOutputNumScenarios As Int32
    Private MSOutputScenarioIndex() As Integer '1-Base (Runs from 2-N)
    Private MSOutputScenarioColor() As System.Drawing.Color '1-Base
    Private MSOutputTransFileIndex() As Int32 '1-Base
    Private MSOutputTransFile() As CTransientOutput '1-Base

    ''' <summary>
    ''' Closes the output files before any handle is set to Nothing, while the objects can still be
    ''' reached through these fields. It then zeroes the scenario count and drops each handle.
    ''' </summary>
    Public Sub ClearMSOutputParams()
        CloseMSOutputFiles()

        MSOutputNumScenarios = 0

        MSPipeOutput = Nothing
        MSJctOutput = Nothing
        MSPumpSumOutput = Nothing
        MSValveSumOutput = Nothing
        MSHexSumOutput = Nothing
        MSOptPipeOutput = Nothing
        MSTankSumOutput = Nothing
        MSTankSumOutput = Nothing
        MSSlurryOutput = Nothing
    End Sub
#End Region

#Region "Cross-Flow Data Transfer Object Functions"

    'The Public data and specific functions to work on the DTO data are listed below

    Public OutputDataFromArchive As Boolean 'Only used by Archive reading code when GDA is being used

    Private NonConvergedFlowSolutionFound As Boolean
    Private NumTriesToFindNonConvergedFlowSolution As Int32
    ''' <summary>
    ''' Written with the flow tolerance value into the case 1 archive record as the last two numeric
    ''' fields, before the version text.
    ''' </summary>
    Private FlowRelaxLoweredVal As Single
    Private FlowTolLoweredVal As Single

#End Region

End Module
