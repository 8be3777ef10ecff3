' Fills an array with one heat exchanger summary quantity per row, converted to the requested
' units. Each value comes either from the solved junction and pipe objects in memory or from a
' transient output file. GetHexSumOutputVars first decides the time step and whether the file is
' read, using the analysis type, Index and the optional arguments. It then picks the row range and
' a unit factor for the chosen OutType. For each row it calls GetHexSumJctIndexOrValueFromOutFile,
' which returns either a positive junction index, so the caller computes from JctObj and PipeObj,
' or zero with the value already in TransValue.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Imports C1.Win.C1FlexGrid
Imports System.IO

Partial Module SolveMod


	''' <summary>
	''' Writes TempArray(k) for every k in the selected row range, so the caller must size TempArray
	''' to at least EndRow. RowHexIndex maps rows to junction indexes, except when Index is -1,
	''' where MSHexSumOutput supplies the mapping. OutType selects the quantity. ConvertUnits False
	''' leaves values in the units the conversion calls start from: lbm/s, psid, deg. R, Btu/s, ft/s
	''' or lbm.
	''' </summary>
	Public Sub GetHexSumOutputVars(ByRef NumDataObjs As Integer, ByRef RowHexIndex() As Integer, ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, Optional ByRef UseOutputFile As Boolean = False)
		Dim k, StartRow, EndRow As Integer
        Dim DeltaP As Double
		Dim PipeI As Integer
        Dim EndI As Integer
        Dim ConvFactor As Double
        Dim TransValue As Double
		Dim TransValueJct As Double
		Dim TempEnd As Double
		Dim JctIndex As Integer
        ' GetJctOutputVars fills this array by junction index, so it is sized to MaxJctIndex and
        ' only the entry at JctIndex is read back.
        Dim JctArray(MaxJctIndex) As Double
		Dim GetDataFromTransientFile As Boolean
		' Starts from the caller's choice; the analysis type tests below may override it.
		GetDataFromTransientFile = UseOutputFile

        ' In steady and water hammer analyses the file is read only when Index is -1 and
        ' UseOutputFile is True, and then at step 0. Every other combination reads live solver
        ' data with TimeStep -1.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            If Index = -1 Then
                If UseOutputFile = True Then
                    TimeStep = 0
                Else
                    TimeStep = -1
                End If
            Else
                GetDataFromTransientFile = False ' need single values from output files for each scenario obj
                TimeStep = -1
            End If
        Else
            ' In other analyses, a file read with no step given uses the step shown on the output
            ' form. Any step of zero or more forces the file read, so passing TimeStep alone is
            ' enough to select file data.
            If TimeStep = -1 And GetDataFromTransientFile = True Then
                TimeStep = FORMOutput.CurrentStep
            End If
            If TimeStep >= 0 Then
                GetDataFromTransientFile = True
            End If
        End If

        ' A positive Index selects only that row, -1 covers every item in MSHexSumOutput, and 0 or
        ' any other negative value covers rows 1 to NumDataObjs. Rows start at 1, so TempArray(0)
        ' is never written.
        If Index > 0 Then
            StartRow = Index
			EndRow = Index
		ElseIf Index = -1 Then
			StartRow = 1
            EndRow = MSHexSumOutput.NumItems
        Else
            StartRow = 1
			EndRow = NumDataObjs
		End If

		' With conversion off the factor is 1. With it on, each case sets its own factor, and the
		' temperature cases call ConvertTemperature instead of using the factor.
		If ConvertUnits = False Then
			ConvFactor = 1.0#
        End If
        ' OutType 1, 4 and 11 have empty branches, so TempArray keeps whatever the caller passed
        ' for those types.
        Select Case OutType
            Case 1 'Name
            Case 2 ' Hot fluid flow rate
                If ConvertUnits = True Then
					ConvFactor = CodeBase.UNITS.Convert_from_lbm_s(Units)
				End If
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
						' A junction with SpecialConditionSolver 1 or a non-empty JctClosedBy
						' reports zero flow.
						If JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0 Then
							TempArray(k) = 0.0#
						Else
							' Flow is read from the junction's first connected pipe.
							PipeI = JctObj(JctIndex).PipeIndex(1)
                            ' The factor is fetched again after AFTSetConcentrations, so the
                            ' conversion is evaluated with the concentrations set for this pipe.
                            If (COMPDATA.SystemData.DatabaseSource = 2 Or COMPDATA.SystemData.DatabaseSource = 3) And COMPDATA.SolutionData.ConcentrationBalance = True Then
                                AFTSetConcentrations(NumberOfPureFluids, PipeI, COMPDATA.objtypesEnum.objtypePipe, COMPDATA.SolutionData.ConcentrationBalance)
								If ConvertUnits = True Then
									ConvFactor = CodeBase.UNITS.Convert_from_lbm_s(Units)
								End If
                            End If
                            TempArray(k) = CDbl(ConvFactor * PipeObj(PipeI).OutputFlowPipe)
                        End If
					Else
						' JctIndex came back as 0, so TransValue already holds the file reading
						' for this row and time step.
						TempArray(k) = CDbl(ConvFactor * TransValue)
                    End If
				Next k
            Case 19 ' hot side pressure drop
                If ConvertUnits = True Then
                    ConvFactor = CodeBase.UNITS.Convert_From_psid(Units)
                End If
                For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
						If JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0 Then
							TempArray(k) = 0.0#
						Else
							' Only live values above the threshold from GetSpecialOutputFlags(0,
							' True) are converted; anything else is replaced by
							' GetSpecialOutputFlags(3, False).
							DeltaP = DP_Jct(JctIndex)
							If DeltaP > GetSpecialOutputFlags(0, True) Then
								If ConvertUnits = True Then
									' ConvertPressure takes a Single, so DeltaP is narrowed to
									' Single precision before conversion.
									TempArray(k) = CodeBase.UNITS.ConvertPressure(CSng(DeltaP), "", Units, -1.0!)
								Else
									TempArray(k) = DeltaP
								End If
							Else
								TempArray(k) = GetSpecialOutputFlags(3, False)
							End If
						End If
					Else
						' File values at or below the threshold are returned unchanged, so they
						' are never scaled.
						If TransValue > GetSpecialOutputFlags(0, True) Then
							TempArray(k) = ConvFactor * TransValue
						Else
							TempArray(k) = TransValue
						End If
					End If
				Next k
			Case 3	' Hot Side Pressure Difference (P1-P2)
				If ConvertUnits = True Then
					ConvFactor = CodeBase.UNITS.Convert_From_psid(Units)
				End If
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
						If JctObj(JctIndex).SpecialConditionSolver = 1 Or Len(JctObj(JctIndex).JctClosedBy) > 0 Then
							TempArray(k) = 0.0#
						Else
							With JctObj(JctIndex)
								' The difference is taken upstream minus downstream. With forward
								' flow it is the static pressure at end 2 of pipe 1 minus end 1 of
								' pipe 2, for example 50 - 45 = 5. With zero or reverse flow the
								' two ends swap.
								If PipeObj(.PipeIndex(1)).OutputFlowPipe > 0.0# Then 'Flowing forward
									DeltaP = PipeObj(.PipeIndex(1)).OutputPressureStatic(2) - PipeObj(.PipeIndex(2)).OutputPressureStatic(1)
								Else 'Reverse
									DeltaP = PipeObj(.PipeIndex(2)).OutputPressureStatic(1) - PipeObj(.PipeIndex(1)).OutputPressureStatic(2)
								End If
							End With
							If DeltaP > GetSpecialOutputFlags(0, True) Then
								If ConvertUnits = True Then
									TempArray(k) = CodeBase.UNITS.ConvertPressure(CSng(DeltaP), "", Units, -1.0!)
								Else
									TempArray(k) = DeltaP
								End If
							Else
								TempArray(k) = GetSpecialOutputFlags(3, False)
							End If
						End If
					Else
						If TransValue > GetSpecialOutputFlags(0, True) Then
							TempArray(k) = ConvFactor * TransValue
						Else
							TempArray(k) = TransValue
						End If
					End If
				Next k
			Case 4 ' COLD SIDE PRESSURE DROP
			Case 5 ' Delta temperatures
				If ConvertUnits = True Then
					ConvFactor = CodeBase.UNITS.Convert_From_DeltaRankine(Units)
				End If
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
						' When heat transfer is not modeled, the row gets the value from
						' GetSpecialOutputFlags(3, False).
						If OUTPUT.IsHeatTransferModeled = True Then
							' ConvertUnits is passed through, so GetJctOutputVars with variable 16
							' does its own unit conversion, and the result is negated. ConvFactor
							' is applied only to file values in this case.
							GetJctOutputVars(JctArray, 16, Units, JctIndex, ConvertUnits, -1, False, 3)
							TempArray(k) = -JctArray(JctIndex)
						Else
							TempArray(k) = GetSpecialOutputFlags(3, False)
						End If
					Else
						If TransValue > GetSpecialOutputFlags(0, True) Then
							TempArray(k) = ConvFactor * TransValue
						Else
							TempArray(k) = TransValue
						End If
					End If
				Next k
			Case 20 ' Delta temperatures Dwn. Stream
				If ConvertUnits = True Then
					ConvFactor = CodeBase.UNITS.Convert_From_DeltaRankine(Units)
				End If
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
						If OUTPUT.IsHeatTransferModeled = True Then
                            ' The result is variable 12 minus variable 13 from GetJctOutputVars,
                            ' for example 560 - 540 = 20. Both readings must exceed the threshold,
                            ' otherwise the flag value is stored.
                            GetJctOutputVars(JctArray, 12, Units, JctIndex, ConvertUnits, -1, False, 3)
                            TempEnd = JctArray(JctIndex)
							If TempEnd > GetSpecialOutputFlags(0, True) Then
                                GetJctOutputVars(JctArray, 13, Units, JctIndex, ConvertUnits, -1, False, 3)
                                If JctArray(JctIndex) > GetSpecialOutputFlags(0, True) Then
                                    TempEnd = JctArray(JctIndex) - TempEnd
                                    TempEnd = CDbl(-TempEnd)
                                Else
                                    TempEnd = GetSpecialOutputFlags(3, False)
                                End If
							Else
								TempEnd = GetSpecialOutputFlags(3, False)
							End If
                            TempArray(k) = TempEnd
                        Else
							TempArray(k) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
						If TransValue > GetSpecialOutputFlags(0, True) Then
							TempArray(k) = ConvFactor * TransValue
						Else
							TempArray(k) = TransValue
						End If
					End If
				Next k
			Case 21 ' Hot Side Outlet Total Temp
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
                        ' Outlet temperature follows the flow direction. With zero or forward flow
                        ' in pipe 1 it is the stagnation temperature at end 1 of pipe 2; with
                        ' reverse flow it is taken at end 2 of pipe 1. The inlet cases below swap
                        ' the two ends.
                        PipeI = JctObj(JctIndex).PipeIndex(1)
                        If PipeObj(PipeI).OutputFlowPipe >= 0.0# Then
                            TempEnd = PipeObj(JctObj(JctIndex).PipeIndex(2)).OutputTemperatureStag(1)
                        Else
                            TempEnd = PipeObj(PipeI).OutputTemperatureStag(2)
                        End If
                    Else
						TempEnd = TransValue
					End If
                    ' Both live and file temperatures pass through here. They are taken as deg. R
                    ' and narrowed to Single for ConvertTemperature.
                    If ConvertUnits = True Then
                        TempArray(k) = CodeBase.UNITS.ConvertTemperature(CSng(TempEnd), "deg. R", Units)
                    Else
                        TempArray(k) = TempEnd
                    End If
                Next k
            ' Uses the same end selection as the outlet total temperature case, but reads static
            ' temperature.
            Case 6 ' HOT SIDE OUTLET STATIC TEMP
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
                        PipeI = JctObj(JctIndex).PipeIndex(1)
                        If PipeObj(PipeI).OutputFlowPipe >= 0.0# Then
                            TempEnd = PipeObj(JctObj(JctIndex).PipeIndex(2)).OutputTemperatureStatic(1)
                        Else
                            TempEnd = PipeObj(PipeI).OutputTemperatureStatic(2)
                        End If
					Else
						TempEnd = TransValue
					End If
                    If ConvertUnits = True Then
                        TempArray(k) = CodeBase.UNITS.ConvertTemperature(CSng(TempEnd), "deg. R", Units)
                    Else
                        TempArray(k) = TempEnd
                    End If
                Next k
            ' Uses the reverse of the outlet end choice: with zero or forward flow it reads end 2
            ' of pipe 1, with reverse flow end 1 of pipe 2.
            Case 22 ' HOT SIDE INLET TOTAL TEMP
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
                        PipeI = JctObj(JctIndex).PipeIndex(1)
                        If PipeObj(PipeI).OutputFlowPipe >= 0.0# Then
                            TempEnd = PipeObj(PipeI).OutputTemperatureStag(2)
                        Else
                            TempEnd = PipeObj(JctObj(JctIndex).PipeIndex(2)).OutputTemperatureStag(1)
                        End If
					Else
						TempEnd = TransValue
					End If
                    If ConvertUnits = True Then
                        TempArray(k) = CodeBase.UNITS.ConvertTemperature(CSng(TempEnd), "deg. R", Units)
                    Else
                        TempArray(k) = TempEnd
                    End If
                Next k
            ' Uses the same end selection as the inlet total temperature case, but reads static
            ' temperature.
            Case 14 ' HOT SIDE INLET STATIC TEMP
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
                        PipeI = JctObj(JctIndex).PipeIndex(1)
                        If PipeObj(PipeI).OutputFlowPipe >= 0.0# Then
                            TempEnd = PipeObj(PipeI).OutputTemperatureStatic(2)
                        Else
                            TempEnd = PipeObj(JctObj(JctIndex).PipeIndex(2)).OutputTemperatureStatic(1)
                        End If
                    Else
						TempEnd = TransValue
					End If
                    If ConvertUnits = True Then
                        TempArray(k) = CodeBase.UNITS.ConvertTemperature(CSng(TempEnd), "deg. R", Units)
                    Else
                        TempArray(k) = TempEnd
                    End If
                Next k
            Case 7 ' FLUID HEAT FLOW RATE
                If ConvertUnits = True Then
                    ConvFactor = CodeBase.UNITS.Convert_From_Btu_p_s(Units)
                End If
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
						PipeI = JctObj(JctIndex).PipeIndex(1)
                        ' Heat rate is the mass flow in pipe 1 times the stagnation enthalpy
                        ' change from end 2 of pipe 1 to end 1 of pipe 2. For example, 2 × (110 -
                        ' 100) = 20 before conversion. Zero flow, no heat transfer, or a
                        ' SpecialCondition other than 0 gives the flag value.
                        If OUTPUT.IsHeatTransferModeled = True And PipeObj(PipeI).OutputFlowPipe <> 0.0# And JctObj(JctIndex).SpecialCondition = 0 Then
                            TransValueJct = PipeObj(PipeI).OutputFlowPipe * (PipeObj(JctObj(JctIndex).PipeIndex(2)).OutputEnthalpyStag(1) - PipeObj(PipeI).OutputEnthalpyStag(2))
                            TempArray(k) = CDbl(ConvFactor * TransValueJct)
                        Else
                            TempArray(k) = GetSpecialOutputFlags(3, False)
                        End If
					Else
						If TransValue > GetSpecialOutputFlags(0, True) Then
							TempArray(k) = ConvFactor * TransValue
						Else
							TempArray(k) = TransValue
						End If
                    End If
                Next k
            Case 9 ' HOT SIDE VELOCITY
                If ConvertUnits = True Then
                    ConvFactor = CodeBase.UNITS.Convert_From_FPS(Units)
                End If
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
						PipeI = JctObj(JctIndex).PipeIndex(1)
						' Velocity is reported only for LossType 4. It is the velocity at the end
						' of pipe 1 that meets this junction, found by FindPipeEndpoint and scaled
						' by the velocity factor.
						If JctObj(JctIndex).JHeatExch.LossType = 4 Then
                            With JctObj(JctIndex).JHeatExch
                                If .PctBlockedTubes > 0.0! Then
                                    TransValueJct = CSng(Abs(PipeObj(PipeI).OutputFlowPipe) / ((.TotalNumTubes / .NumPasses * (100.0! - .PctBlockedTubes)) / AutoDetectMultiplier))
                                Else
                                    TransValueJct = CSng(Abs(PipeObj(PipeI).OutputFlowPipe) / (.TotalNumTubes / .NumPasses))
                                End If
                            End With
                            EndI = FindPipeEndpoint(PipeI, JctIndex)
                            TempArray(k) = CDbl(ConvFactor * VelocityInPipe(PipeI, EndI))
                        Else
							TempArray(k) = GetSpecialOutputFlags(3, False)
						End If
					Else
						If TransValue > GetSpecialOutputFlags(0, True) Then
							TempArray(k) = ConvFactor * TransValue
						Else
							TempArray(k) = TransValue
						End If
					End If
				Next k
			Case 10 ' cold side inlet temp
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
                        ' HexType 1 to 6 and 9 get a computed value, and 0, 7, 8, 10, 11 and 12
                        ' get the flag. Any other type is logged through WriteLog before getting
                        ' the flag.
                        Select Case JctObj(JctIndex).JHeatExch.HexType
                            Case 0, 7, 8, 10, 11, 12
                                TempArray(k) = GetSpecialOutputFlags(3, False)
                            Case 1, 2, 3, 4, 5, 6, 9
                                PipeI = JctObj(JctIndex).PipeIndex(1)
                                With JctObj(JctIndex).JHeatExch
                                    ' With no flow, or HexCSecond of zero, the division is skipped
                                    ' and SecondInletTempSolver is returned. Otherwise the result
                                    ' is shifted by -HeatRateSolver / HexCSecond, for example 500
                                    ' - 100 / 10 = 490.
                                    If PipeObj(PipeI).OutputFlowPipe = 0.0# Or .HexCSecond = 0.0! Then
                                        TempEnd = .SecondInletTempSolver
                                    Else
                                        TempEnd = (-.HeatRateSolver / .HexCSecond) + .SecondInletTempSolver
                                    End If
                                End With
                                If ConvertUnits = True Then
                                    TempArray(k) = CodeBase.UNITS.ConvertTemperature(CSng(TempEnd), "deg. R", Units)
                                Else
                                    TempArray(k) = TempEnd
                                End If
                            Case Else
                                WriteLog()
                                TempArray(k) = GetSpecialOutputFlags(3, False)
                        End Select
                    Else
						' File temperatures above the threshold are converted from deg. R; those
						' at or below it are passed through.
						If TransValue > GetSpecialOutputFlags(0, True) Then
							TempEnd = TransValue
							TempArray(k) = CodeBase.UNITS.ConvertTemperature(CSng(TempEnd), "deg. R", Units)
						Else
							TempArray(k) = TransValue
						End If
					End If
                Next k
            Case 11 'Hot side inlet temp
            Case 12 ' accumulated mass transferred
                If ConvertUnits = True Then
                    ConvFactor = CodeBase.UNITS.Convert_From_lbm(Units)
                End If
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					' A steady analysis gives the flag and step 0 gives zero. Otherwise the
					' running total comes from the junction's JHeatExch or from the file, and is
					' scaled only when above the threshold.
					If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
						TempArray(k) = GetSpecialOutputFlags(3, False)
                    ElseIf TimeStep = 0 Then ' get value from output file during steady state run (only time file is created during steady state run)
						TempArray(k) = 0.0#
					ElseIf JctIndex > 0 Then
						TempArray(k) = JctObj(JctIndex).JHeatExch.OutputMassFlowAcc
						If TempArray(k) > GetSpecialOutputFlags(0, True) Then
							TempArray(k) = ConvFactor * TempArray(k)
						End If
                    Else
                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(k) = ConvFactor * TransValue
                        Else
                            TempArray(k) = TransValue
                        End If
                    End If
                Next k
            Case 13 ' accumulated energy transferred
                If ConvertUnits = True Then
                    ConvFactor = CodeBase.UNITS.Convert_From_Btu_p_s(Units)
                End If
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					' Follows the same steady, step 0, live and file order as the accumulated mass
					' case, reading OutputEnergyAcc instead.
					If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
						TempArray(k) = GetSpecialOutputFlags(3, False)
                    ElseIf TimeStep = 0 Then ' get value from output file during steady state run (only time file is created during steady state run)
						TempArray(k) = 0.0#
					ElseIf JctIndex > 0 Then
						TempArray(k) = JctObj(JctIndex).JHeatExch.OutputEnergyAcc
						If TempArray(k) > GetSpecialOutputFlags(0, True) Then
							TempArray(k) = ConvFactor * TempArray(k)
						End If
                    Else
                        If TransValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(k) = ConvFactor * TransValue
                        Else
                            TempArray(k) = TransValue
                        End If
                    End If
                Next k
            Case 15 'cold side outlet temp
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
                        Select Case JctObj(JctIndex).JHeatExch.HexType
                            Case 0, 7, 8, 10, 11, 12
                                TempArray(k) = GetSpecialOutputFlags(3, False)
                            Case 1, 2, 3, 4, 5, 6, 9
                                ' Reports SecondInletTempSolver directly, with the same HexType
                                ' grouping as the cold side inlet case.
                                TempEnd = JctObj(JctIndex).JHeatExch.SecondInletTempSolver
                                If ConvertUnits = True Then
                                    TempArray(k) = CodeBase.UNITS.ConvertTemperature(CSng(TempEnd), "deg. R", Units)
                                Else
                                    TempArray(k) = TempEnd
                                End If
                            Case Else
                                WriteLog()
                                TempArray(k) = GetSpecialOutputFlags(3, False)
                        End Select
                    Else
						If TransValue > GetSpecialOutputFlags(0, True) Then
							TempEnd = TransValue
							TempArray(k) = CodeBase.UNITS.ConvertTemperature(CSng(TempEnd), "deg. R", Units)
						Else
							TempArray(k) = TransValue
						End If
                    End If
                Next k
            Case 17 ' LMTD, FC*LMTD, or Log of MITTD/MOTTD
				For k = StartRow To EndRow
					GetHexSumJctIndexOrValueFromOutFile(Index, k, RowHexIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
					If JctIndex > 0 Then
                        Select Case JctObj(JctIndex).JHeatExch.HexType
                            Case 0, 7, 8, 10, 11, 12
                                TempArray(k) = GetSpecialOutputFlags(3, False)
                            Case 1, 2, 3, 4, 5, 6, 9
                                ' GetLMTDHex gives a temperature difference, so it is scaled by
                                ' the delta-Rankine factor like the other differences rather than
                                ' converted as a temperature.
                                TempEnd = GetLMTDHex(JctIndex)
                                If ConvertUnits = True Then
                                    TempArray(k) = TempEnd * CodeBase.UNITS.Convert_From_DeltaRankine(Units)
                                Else
                                    TempArray(k) = TempEnd
                                End If
                            Case Else
                                WriteLog()
                                TempArray(k) = GetSpecialOutputFlags(3, False)
                        End Select
                    Else
						If TransValue > GetSpecialOutputFlags(0, True) Then
							TempEnd = TransValue
							TempArray(k) = TempEnd * CodeBase.UNITS.Convert_From_DeltaRankine(Units)
						Else
							TempArray(k) = TransValue
						End If
                    End If
                Next k
            Case Else
                ' Any other output type fills every selected row with the flag value.
                For k = StartRow To EndRow
                    TempArray(k) = GetSpecialOutputFlags(3, False)
                Next k
        End Select

	End Sub


    ''' <summary>
    ''' Resolves one output row to either a live junction index or a value read from a transient
    ''' file. On return, a positive JctIndex tells the caller to compute from solver objects.
    ''' JctIndex 0 means TransValue holds the result, either a file reading or the flag value.
    ''' JctIndex -1 marks a row from another scenario for a text-only parameter, with TransValue 0.
    ''' </summary>
    Private Sub GetHexSumJctIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, ByRef RowHexIndex() As Integer, ByRef OutType As Integer, ByRef TimeStep As Integer, ByRef GetDataFromTransientFile As Boolean, ByRef JctIndex As Integer, ByRef TransValue As Double)

		Dim TransFileObjTypeIndex, TransFileMSindex As Integer

		If Index = -1 Then 'this is a single scenario (i.e., from one output file) with MS Hex Summary Output (always has a single step), or (from the Select Steps tab and) Pick Alternates tab
			' The MSHexSumOutput entry supplies the junction and its object index in the file.
			' Through MSOutputTransFileIndex it also gives the file that holds the row's scenario.
			JctIndex = MSHexSumOutput(OutputRow)
			TransFileObjTypeIndex = MSHexSumOutput.ObjTypeIndex(OutputRow)
			TransFileMSindex = MSOutputTransFileIndex(MSHexSumOutput.MSOutScenIndex(OutputRow))
		Else
			JctIndex = RowHexIndex(OutputRow)
		End If

		If JctIndex > 0 Then
			If GetDataFromTransientFile = True Then
				' The current scenario's transient file is used if it is open, else the
				' single-scenario TransOutFile if that is open. The object's position in the file
				' is looked up by the junction's Number.
				If Index >= 0 Then 'don't come in here if from MSOutputPickAlts (Index = -1), since it already gets both trans file index and trans object index
					TransFileMSindex = GetCurrentScenarioTransOutFileIndex()
					If TransFileMSindex > 0 Then
						If MSOutputTransFile(TransFileMSindex).FileIsOpen = True Then
							TransFileObjTypeIndex = GetTransFileIndexFromTag(TransFileMSindex, TransObjTypeEnum.TransObjTypeHex, JctObj(JctIndex).Number)
						Else
							TransFileMSindex = 0 'scenario's transient file isn't open (possibly because it used an open file) so look for single scenario trans file
						End If
					End If
					' TransFileMSindex ends as 0 for TransOutFile, above 0 for a scenario file, or
					' -1 when neither file is open.
					If TransFileMSindex = 0 Then
						If TransOutFile.FileIsOpen = True Then
							TransFileObjTypeIndex = GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypeHex, JctObj(JctIndex).Number)
						Else
							TransFileMSindex = -1
						End If
					End If
				End If

				' In the Index -1 case the mapped file index is used as it is: a mapping of 0
				' reads TransOutFile and a negative one gives the flag.
				If TransFileMSindex = 0 Then
					TransValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypeHex, TransFileObjTypeIndex, OutType, 0.0!, TimeStep, "None", True, 0)
				ElseIf TransFileMSindex > 0 Then
					TransValue = MSOutputTransFile(TransFileMSindex).GetSingleValue(TransObjTypeEnum.TransObjTypeHex, TransFileObjTypeIndex, OutType, 0.0!, TimeStep, "None", True, 0)
				Else
					TransValue = GetSpecialOutputFlags(3, False)
				End If
				' JctIndex is cleared so the caller uses TransValue instead of the live objects.
				JctIndex = 0
			Else
				TransValue = 0.0# ' pick up next line
				If Index = -1 Then
					' JctIndex becomes the index of this row's object in the current scenario.
					JctIndex = MSHexSumOutput.CurrentScenarioObjIndex(OutputRow)
					If COMPDATA.HexSumOutputParams(OutType).TextOnlyOutput = True Then 'Only the data for the current scenario is picked up
						If MSHexSumOutput.ScenIndex(OutputRow) <> COMPDATA.ScenarioMgr.CurrentNumber Then
							JctIndex = -1 'Flag it as a text field
						End If
					End If
                End If
            End If
        Else
			' Rows with no junction get the flag value and JctIndex 0, so the caller takes its
			' TransValue path.
			TransValue = GetSpecialOutputFlags(3, False)
			JctIndex = 0
		End If

    End Sub

End Module
