' Runs checks after a solve that add caution or critical-warning lines to the output form's
' general warnings list and raise its warning level, along with two helpers used during solving:
' one merges closed-by tags across the legs meeting at a junction and one computes a flow-weighted
' inlet temperature for a junction. Every check reads pipe, junction and solver-leg results
' already filled in by the solver. In steady runs a flow check fetches one result array for all
' elements; in transient runs it reduces each element's time history to one value with
' GetMaxMin2D. Option Compare Text makes string comparisons here case-insensitive.
Option Compare Text

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports C1.Win.C1FlexGrid

Partial Module SolveMod

	''' <summary>
	''' Starts ClosedByTag from the first pipe of leg LegIndex. Then, for every other leg reached
	''' through a pipe at junction JctIndex, it splits that leg's first-pipe tag into segments that
	''' each begin with J or P and appends any segment not already in ClosedByTag. For example,
	''' "J3P7J12" splits into "J3", "P7" and "J12". Changed is only ever set to True here, so the
	''' caller must clear it beforehand.
	''' </summary>
	Private Sub BuildClosedByTags(ByRef JctIndex As Integer, ByRef LegIndex As Integer, ByRef ClosedByTag As String, ByRef Changed As Integer)
		Dim i As Integer
		Dim j As Integer
		Dim Pos8 As Integer
		Dim Pos9 As Integer
		Dim TempTag As String
		Dim TempString As String
		Dim Arr() As Boolean
		Dim LegInd As Integer
		Dim PipeInd As Integer

		With SolverLegObj(LegIndex)
			PipeInd = .PipeIndex(1)
			ClosedByTag = PipeObj(PipeInd).PipeClosedBy
			' Flags are indexed by leg number, from 0 to NumSolverLegObjs, so a leg reached
			' through several pipes at this junction is merged only once.
			ReDim Arr(NumSolverLegObjs)
			With JctObj(JctIndex)
				For i = 1 To .NumberOfPipes
					PipeInd = JUNCTION.GetNthPipeIndex(JctIndex, i, False)
					' Only entries that resolve to a positive pipe index are followed.
					If PipeInd > 0 Then
						LegInd = PipeObj(PipeInd).PipeInWhichLeg
						If LegInd <> LegIndex And Not Arr(LegInd) Then
							'Has not yet printed out the closed by tag for
							'this leg - include this information in the ClosedByTag for this leg
							With SolverLegObj(LegInd)
								PipeInd = .PipeIndex(1)
								TempTag = PipeObj(PipeInd).PipeClosedBy
							End With
							Arr(LegInd) = True
							'First merge the junction closed by tag for the leg
							'containing the pressure specified pipe with those
							'for the remaining parallel legs attached to that
							'junction to the ClosedByTag string for the leg with
							'the pressure specified pipe.
							Do While Len(TempTag)
								' The search starts at position 2 so it skips the J or P that
								' opens the current segment, and j becomes the earlier of the next
								' J or P, or 0 if neither remains.
								Pos8 = InStr(2, TempTag, "J", CompareMethod.Text)
								Pos9 = InStr(2, TempTag, "P", CompareMethod.Text)
								If Pos8 = 0 Then
									j = Pos9
								ElseIf Pos9 = 0 Then 
									j = Pos8
								ElseIf Pos8 < Pos9 Then 
									j = Pos8
								Else
									j = Pos9
								End If
								' When no further marker exists, the rest of the tag is the last
								' segment, and emptying TempTag ends the loop.
								If j = 0 Then
									TempString = TempTag
									TempTag = ""
								Else
									TempString = Left(TempTag, j - 1)
									' Right keeps the text from position j on, so the next segment
									' still starts with its J or P letter.
									TempTag = Right(TempTag, Len(TempTag) - j + 1)
								End If

								' The test is a case-insensitive substring search over the whole
								' accumulated tag.
								If InStr(ClosedByTag, TempString, CompareMethod.Text) = 0 Then
									ClosedByTag = ClosedByTag & TempString
									Changed = True
								End If
							Loop 
						End If
					End If
				Next i
			End With
		End With
	End Sub

	''' <summary>
	''' Returns the flow-weighted average stagnation temperature of the legs flowing into the
	''' junction. A leg counts only when the sign of its signed entry matches the sign of its flow.
	''' A positive entry uses the leg's last pipe at its outlet end (index 2), and a negative entry
	''' uses its first pipe at its inlet end (index 1). For example, inflows of 2 at 500 and 3 at
	''' 600 give (1000 + 1800) / 5 = 560. The result is 0 when no flow enters, and a leg with zero
	''' flow adds nothing.
	''' </summary>
	Private Function CalcTRef(ByRef jct As Integer) As Single
		Dim flow As Single
		Dim inletflow As Single
		Dim temp As Single
		Dim pipeind As Integer
		Dim i As Integer
		Dim leg As Integer

		inletflow = 0
		flow = 0
		With JctObj(jct)
			For i = 1 To .NumLegsAtJct
				leg = .LegsAtJct(i)
				If Sign(.LegsAtJctSigned(i)) = Sign(SolverLegObj(leg).FlowLeg) Then
					If .LegsAtJctSigned(i) > 0 Then
						pipeind = SolverLegObj(leg).LastPipeIndex(False)
						inletflow = inletflow + Abs(PipeObj(pipeind).OutputFlowPipe)
						temp = PipeObj(pipeind).OutputTemperatureStag(2)
						flow = flow + Abs(PipeObj(pipeind).OutputFlowPipe) * temp
					Else
						pipeind = SolverLegObj(leg).PipeIndex(1)
						inletflow = inletflow + Abs(PipeObj(pipeind).OutputFlowPipe)
						temp = PipeObj(pipeind).OutputTemperatureStag(1)
						flow = flow + Abs(PipeObj(pipeind).OutputFlowPipe) * temp
					End If
				End If
			Next i
		End With
		If inletflow <> 0 Then
			CalcTRef = flow / inletflow
		Else
			CalcTRef = 0
		End If

	End Function

	''' <summary>
	''' Makes three passes over the results. The first covers pipes whose loss string has an entry
	''' with a kind above 0 other than 800. The second covers junctions outside the excluded types
	''' and uses title index 29. The third covers type 16 junctions and uses title index 27. A pipe
	''' or junction is cautioned when its flow value is negative.
	''' </summary>
	Private Sub ChkForwardFlow()
		Dim j As Integer
		Dim i As Integer
		Dim pd As Double
		Dim ldr As Integer
		Dim res2d(,) As Double
		Dim typ As COMPDATA.objtypesEnum
		Dim space As Double
		Dim names As String
		Dim s As String
		Dim outputx() As Double
		Dim jres As Double
		Dim state As Boolean
		Dim ElemNum As Integer
		Dim flowind As Integer
		Dim cat As CAddLoss.addlossCatEnum
		Dim losskind As Integer
		Dim lossval1 As Single
		Dim lossval2 As Single
		Dim excind As Integer
		Dim FirstPass As Boolean
		Dim LossString As String
		Dim Temp As Integer
		Dim PipeLossTitleDisplayed As Boolean
		Dim JctLossTitleDisplayed As Boolean
		Dim pipe As CPipe
		Dim npres As Integer
		Dim Reverse As Boolean
		Dim delta As Integer
		Dim tbool As Boolean

		FirstPass = True
		PipeLossTitleDisplayed = True
		For i = 1 To MaxPipeIndex
			ElemNum = PipeIndexFromRow(i)
			pipe = PipeObj(ElemNum)
			If Not EmptyString(pipe.PipeLossString) Then
				LossString = pipe.PipeLossString
				Temp = 1
				Do
					' ParseLossString advances Temp through LossString and fills in the entry's
					' fields, and a negative losskind marks the end of the string.
					AddLossMgr.ParseLossString(Temp, LossString, cat, losskind, flowind, lossval1, lossval2, excind)
					If losskind > 0 And losskind <> 800 Then
						If FirstPass Then
							If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
								' Steady flows for all pipes are fetched once, on the first
								' qualifying entry, and later pipes index into the same array.
								ReDim outputx(MaxPipeIndex)
								j = 4 ' title index
								s = "lbm/sec"
								npres = 0
								Reverse = False
								state = True
								delta = -1
								tbool = False
								ldr = 3
								GetPipeOutputVars(outputx, j, s, npres, Reverse, state, delta, tbool, ldr)
								pd = outputx(ElemNum)
							End If
							FirstPass = False
						End If
						If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
							pd = outputx(ElemNum)
						Else
							' In transient runs the pipe's time history is sized up to row ElemNum
							' with one column per time step, then reduced by GetMaxMin2D to a
							' single value jres and a time label in names.
							ReDim res2d(ElemNum, TransientControl.TotalTimeSteps)
							ldr = 4 ' indextitle
							s = "lbm/sec"
							tbool = False
							state = True
							npres = -1
							j = -1
							GetPipeOutputVarsTimeRange(res2d, ldr, s, ElemNum, tbool, state, npres, j)
							typ = COMPDATA.objtypesEnum.objtypePipe
							space = 0
							s = ""
							ldr = -1
							npres = -1
							Call GetMaxMin2D(res2d, typ, ElemNum, space, jres, s, names, ldr, npres)
							pd = jres
						End If
						' Negative values at or below the threshold from GetSpecialOutputFlags(0,
						' True) are not reported as reverse flow.
						If pd < 0 And pd > GetSpecialOutputFlags(0, True) Then
							If Not PipeLossTitleDisplayed Then
								AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
								PipeLossTitleDisplayed = True
							End If
							s = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Flow is negative through Pipe xxxx", PipeObj(ElemNum).NumberAndName(False, 1, False)) & ". "
							s = s & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Loss factors may be in error") & "."
							If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
								' Transient messages add, in parentheses, the time label from
								' GetMaxMin2D together with the time format.
								s = s & " " & AddParen(names & " " & OutputData.TimeFormat, False)
							End If
							FORMOutput.LST_GeneralWarnings.Items.Add(s)
							FORMOutput.WarningLevel = 2
							' After the first caution, the rest of this pipe's loss string is
							' skipped, so each pipe is cautioned at most once.
							Exit Do 'can exit this do loop
						End If
					End If
				Loop Until losskind < 0
			End If
		Next i

		FirstPass = True
		JctLossTitleDisplayed = True
		For i = 1 To MaxJctIndex
			ElemNum = JctIndexFromRow(i)
			' These junction types are left out of the junction loss check, and type 16 gets its
			' own pass below.
			Select Case JctObj(ElemNum).JctType
				Case 1, 2, 4, 7, 16, 17, 22, 23, 24, 25, 26, 27
					Continue For
			End Select
			' A type 9 junction is checked only when JctIsPDCV is true, and an open spray-type
			' relief valve (type 3) is skipped.
			If JctObj(ElemNum).JctType = 9 And Not JctIsPDCV(ElemNum) Then Continue For
			If ReliefValveType(ElemNum) = 3 And SOLVMOD2.SprayTypeJctIsOpen(ElemNum) Then Continue For
			If FirstPass Then
				If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
					ReDim outputx(MaxJctIndex)
					j = 29 ' title index
					s = ""
					npres = 0
					Reverse = False
					delta = -1
					state = False
					ldr = 3
					GetJctOutputVars(outputx, j, s, npres, Reverse, delta, state, ldr)
					pd = outputx(ElemNum)
				End If
				FirstPass = False
			End If
			If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
				pd = outputx(ElemNum)
			Else
				ReDim res2d(ElemNum, TransientControl.TotalTimeSteps)
				j = 29
				s = ""
				tbool = False
				ldr = -1
				npres = -1
				GetJctOutputVarsTimeRange(res2d, j, s, ElemNum, tbool, ldr, npres)
				typ = COMPDATA.objtypesEnum.objtypeJct
				space = 0
				s = ""
				ldr = -1
				j = -1
				Call GetMaxMin2D(res2d, typ, ElemNum, space, jres, s, names, ldr, j)
				pd = jres
			End If
			If pd < 0 And pd > GetSpecialOutputFlags(0, True) Then
				If Not JctLossTitleDisplayed Then
					AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
					JctLossTitleDisplayed = True
				End If
				s = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Flow is negative through Junction xxxx", JctObj(ElemNum).NumberAndName(False, 1, False)) & ". "
				s = s & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Loss factors may be in error") & "."
				If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
					s = s & " " & AddParen(names & " " & OutputData.TimeFormat, False)
				End If
				FORMOutput.LST_GeneralWarnings.Items.Add(s)
				FORMOutput.WarningLevel = 2
			End If
		Next i

		' This pass looks only at type 16 junctions, and unlike the pass above, any negative value
		' is reported, with no special-flag threshold.
		FirstPass = True
		For i = 1 To MaxJctIndex
			ElemNum = JctIndexFromRow(i)
			Select Case JctObj(ElemNum).JctType
				Case 16
					If FirstPass Then
						If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
							ReDim outputx(MaxJctIndex)
							j = 27 ' title index
							s = ""
							npres = 0
							Reverse = False
							delta = -1
							state = False
							ldr = 3
							GetJctOutputVars(outputx, j, s, npres, Reverse, delta, state, ldr)
							pd = outputx(ElemNum)
						End If
						FirstPass = False
					End If
					If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
						pd = outputx(ElemNum)
					Else
						ReDim res2d(ElemNum, TransientControl.TotalTimeSteps)
						j = 27
						s = ""
						tbool = False
						ldr = -1
						npres = -1
						GetJctOutputVarsTimeRange(res2d, j, s, ElemNum, tbool, ldr, npres)
						typ = COMPDATA.objtypesEnum.objtypeJct
						space = 0
						s = ""
						ldr = -1
						j = -1
						Call GetMaxMin2D(res2d, typ, ElemNum, space, jres, s, names, ldr, j)
						pd = jres
					End If
					If pd < 0 Then
						If Not JctLossTitleDisplayed Then
							AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
							JctLossTitleDisplayed = True
						End If
						s = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Flow is negative through Junction xxxx", JctObj(ElemNum).NumberAndName(False, 1, False)) & ". "
						s = s & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Loss factors may be in error") & "."
						If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
							s = s & " " & AddParen(names & " " & OutputData.TimeFormat, False)
						End If
						FORMOutput.LST_GeneralWarnings.Items.Add(s)
						FORMOutput.WarningLevel = 2
					End If
			End Select
		Next i
	End Sub

	Private Sub ChkNegDepthInFlow()
		Dim elementnumber(1) As Integer

	End Sub

	''' <summary>
	''' Cautions when a pipe's elevation change is more than 0.1% larger than its total length. For
	''' example, with a length of 100 ft, a change of 100.2 ft warns and 100.05 ft does not. The
	''' loop walks pipe indices directly rather than through PipeIndexFromRow.
	''' </summary>
	Private Sub ChkPipeLen()
		Dim i As Integer
		Dim CoordDiff As Single
		Dim FirstPass As Boolean

		FirstPass = True
		For i = 1 To MaxPipeIndex
			With PipeObj(i)
				CoordDiff = Abs(.PipeElevationFeet(1) - .PipeElevationFeet(2))
				If CoordDiff > 1.001 * .LengthTotalFeet Then
					If Not FirstPass Then
						AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
						FirstPass = True
					End If
					FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Pipe xxxx length is shorter than the elevation change (between Junction yyyy and zzzz).", .NumberAndName(False, 1, True), JctObj(.UpstreamJctIndex).NumberAndName(False, 1, False), JctObj(.DownstreamJctIndex).NumberAndName(False, 1, False)))
					FORMOutput.WarningLevel = 2
				End If
			End With
		Next i
	End Sub

	Private Sub ChkPipePress()

	End Sub

	''' <summary>
	''' Checks type 17 junctions whose pump ControlType is nonzero. The speed from GetPumpSpeed is
	''' treated as a fraction, so 0.8 and 1.2 match the 80% and 120% messages. A speed of exactly
	''' 0.8 or 1.2 does not warn.
	''' </summary>
	Private Sub ChkPumpResults()
		Dim i As Integer
		Dim j As Integer
		Dim pumpspd As Single

		For i = 1 To MaxJctIndex
			If JctObj(JctIndexFromRow(i)).JctType = 17 Then
				j = JctIndexFromRow(i)
				With JctObj(j).JPump
					If .ControlType = 0 Then Continue For
				End With
				pumpspd = GetPumpSpeed(j, False)
				If pumpspd < 0.8 Then
					FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Compressor/Fan Junction xxxx speed is below 80%", JctObj(j).NumberAndName(False, 1, True)))
					FORMOutput.WarningLevel = 2
				ElseIf pumpspd > 1.2 Then 
					FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CAUTION") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Compressor/Fan Junction xxxx speed is above 120%", JctObj(j).NumberAndName(False, 1, True)))
					FORMOutput.WarningLevel = 2
				End If
			End If
		Next i
	End Sub

	''' <summary>
	''' Critical warnings here set warning level 4, where the cautions elsewhere in this file set
	''' level 2.
	''' </summary>
	Private Sub ChkRelax()

		'added 11/29/99 - warn user if relaxation specified is too low
		If SolutionData.PressureType <> 0 Then
			' Equal values also warn, for example a relaxation of 0.0001 with a tolerance of
			' 0.0001.
			If PressureRelax <= RelPressureTolerance Then
				FORMOutput.WarningLevel = 4
				FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Setting relaxation lower than relative pressure tolerance gives unreliable results") & ".")
			End If
		End If
		' The flow check runs independently of the pressure check, so both critical warnings can
		' appear together.
		If SolutionData.FlowType <> 0 Then
			If FlowRelax <= RelFlowTolerance Then
				FORMOutput.WarningLevel = 4
				FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Setting relaxation lower than relative flow tolerance gives unreliable results") & ".")
			End If
		End If
	End Sub

End Module
