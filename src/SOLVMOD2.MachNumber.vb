' Solves compressible gas flow along pipes in terms of Mach number, friction resistance and
' stagnation state, and provides helper lookups for viscosity, flow-group mapping and junction
' outflow. LegCalcKnownMdot_Isothermal builds a total resistance from f_factor and the pipe K
' factor, then asks MachIsothermalFromfL_D for the exit Mach and derives the remaining outlet
' state from it. The two march routines advance one step of a pipe: they apply a heat transfer
' model to get the outlet stagnation enthalpy, call a property routine to close the state, and
' then refresh the friction term. All routines share the module-level SolverError as their failure
' channel, so callers must check it after each call. They also share the global PipeObj,
' SolverLegObj and JctObj arrays.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.VisualBasic.ControlChars
Imports Microsoft.VisualBasic.Compatibility

Partial Module SOLVMOD2

	
	''' <summary>
	''' Holds static temperature, gamma and Z constant along the pipe. With T constant, mass flow is
	''' proportional to P*M, so the outlet pressure follows as P1*M1/M2. Example: P1=100, M1=0.2,
	''' M2=0.25 gives P2=80. Inlet arguments are read, and the outlet arguments are written back
	''' through ByRef.
	''' </summary>
	Private Sub LegCalcKnownMdot_Isothermal(ByRef Pipe As Integer, ByRef Mdot_pipe As Double, ByRef M1 As Double, ByRef M2 As Double, ByRef gamma1 As Double, ByRef GAMMA2 As Double, ByRef CP1 As Single, ByRef Z1 As Double, ByRef Z2 As Double, ByRef Po_1 As Double, ByRef Po_2 As Double, ByRef To_1 As Double, ByRef To_2 As Double, ByRef T1 As Double, ByRef T2 As Double, ByRef Ho_1 As Double, ByRef Ho_2 As Double, ByRef P1 As Double, ByRef P2 As Double, Optional ByRef SaveInternalResults As Boolean = True)
		
		
		Dim IsChoked As Boolean
		Dim Pipe_obj As CPipe
		Dim Fanning As Single
        Dim Ev As Single
		Dim c_sonic As Double
		Dim H2 As Double
		
		' A zero or negative inlet Mach is treated as no flow. The outlet copies the inlet state,
		' and neither the friction calculation nor saving of internal results runs.
		If M1 <= 0 Then
			GAMMA2 = gamma1
			Z2 = Z1
			To_2 = To_1
			Ho_2 = Ho_1
			Po_2 = Po_1
			T2 = T1
			P2 = P1
			Exit Sub
		End If
		
		Pipe_obj = PipeObj(Pipe)
		
        ' The K factor is spread over the length as K*D/L, so that multiplying by L/D on the next
        ' line yields f*L/D + K. Example: f=0.005, K=2, L/D=1000 gives Fanning=0.007 and Ev=7. The
        ' Reynolds number uses inlet T1 and P1 only.
        Fanning = f_factor(Pipe, Mdot_pipe, Re_Arrow(Pipe, Mdot_pipe, T1, P1, False, False, 0, 0, 0, 0), False, -1, True) + GetPipeKFactor(Pipe, -1.2201901E+20F) * Pipe_obj.IDFeet(diaChangeEnum.diaSolverReduced) / Pipe_obj.LengthTotalFeet
		Ev = Fanning * Pipe_obj.LengthTotalFeet / Pipe_obj.IDFeet(diaChangeEnum.diaSolverReduced)
        ' UnknownEnd 2 solves for the exit end, with the isothermal Mach cap at 1.
        M2 = MachIsothermalFromfL_D(M1, 2, gamma1, Ev, IsChoked, -1, 1)

        Pipe_obj = Nothing
		
		' On choking, the exit Mach is reset to 1/sqrt(gamma), for example 0.845 for gamma=1.4.
		' Any solver error other than NO_ERRORS leaves the outlet arguments except M2 untouched.
		If IsChoked Then
			M2 = 1 / gamma1 ^ 0.5
		ElseIf SolverError = SolverErrorEnum.NO_ERRORS Then 
		Else
			Exit Sub
		End If
		
		GAMMA2 = gamma1
		Z2 = Z1
		
		T2 = T1
		P2 = P1 * M1 / M2
		
		' The parenthesised arguments pass temporary copies, so GetPandTStag can only write back
		' Po_2 and To_2.
		GetPandTStag((Pipe), (P2), (T2), (M2), (GAMMA2), (PipeObj(Pipe).OutputRg(1)), Po_2, To_2, -1)
		
		H2 = H_From_T(T2, P2, Pipe)
		
		' The sonic speed times M2 gives the outlet velocity for the kinetic term. A STMCALC_ERROR
		' stops the routine before Ho_2 is written.
		c_sonic = a_sonic(Pipe, T2, P2, Z1, gamma1, PipeObj(Pipe).OutputRg(1))
		If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub
		
		' Stagnation enthalpy is static enthalpy plus half the velocity squared, scaled by a fixed
		' divisor.
		Ho_2 = H2 + 0.5 * (c_sonic * M2) ^ 2 / 25036.849038259825
		
		' Records the inlet at position 0 with length 0, and the outlet at position 10 with the
		' full length, using the same friction value for both.
		If SaveInternalResults Then
			Call SaveInternalPipeResults(0, 0#, Pipe, Mdot_pipe, Po_1, To_1, Ho_1, M1, T1, P1, Z1, 0#, Fanning, 0, 0)
			Call SaveInternalPipeResults(10, PipeObj(Pipe).LengthTotalFeet, Pipe, Mdot_pipe, Po_2, To_2, Ho_2, M2, T2, P2, Z2, 0#, Fanning, 0, 0)
		End If
		
	End Sub
	''' <summary>
	''' Returns True only for a closed-type leg that contains a junction with SpecialCondition 1, or
	''' a type 21 junction whose relief valve has ValveType 1 and SpecialCondition 0. The scan stops
	''' at the first match. Every other leg, including any leg that is not closed, returns False.
	''' </summary>
	Public Function LegClosedByInternalJct(ByRef Leg As Integer) As Boolean
		Dim J As Integer
		Dim Jct As Integer
		
		LegClosedByInternalJct = False
		
		With SolverLegObj(Leg)
			If .LegType = CLegObject.legtypeEnum.legtypeClosed Then
				For J = 1 To .NumJcts
					
					Jct = .JctIndex(J)
					
					If JctObj(Jct).SpecialCondition = 1 Then
						LegClosedByInternalJct = True
						Exit Function
						
					ElseIf JctObj(Jct).JctType = 21 Then 
						If JctObj(Jct).JReliefValve.ValveType = 1 And JctObj(Jct).SpecialCondition = 0 Then
							LegClosedByInternalJct = True
							Exit Function
						End If
					End If
				Next J
			End If
		End With
	End Function
	
	
	
	''' <summary>
	''' Inverts MachFunction by successive substitution, M_new = F_M / (MachFunction(M)/M). For
	''' gamma above 1 the per-Mach factor falls as Mach rises, so F_M divided by its value at Mach 1
	''' is the largest possible estimate. If that estimate exceeds 1, the result is capped at 1
	''' without iterating.
	''' </summary>
	Public Function M_Trans(ByVal F_M As Single, ByRef Z1 As Double, ByRef gamma1 As Double, ByRef Rg As Double) As Single
		Dim J As Long
		Dim Mtrans1 As Single
		Dim old_Mt As Single
		
		' A non-positive or tiny F_M returns 0 at once, which keeps the relative test from
		' dividing by a zero estimate.
		If F_M <= 0.00000001 Then
			M_Trans = 0
			Exit Function
		End If
		
		Mtrans1 = F_M / MachFunction(1, gamma1, Z1, Rg)
		If Mtrans1 > 1 Then
			M_Trans = 1
			Exit Function
		Else
			J = 0
			Do 
				J = J + 1
				old_Mt = Mtrans1
				Mtrans1 = F_M * Mtrans1 / MachFunction(Mtrans1, gamma1, Z1, Rg)
				' Near sonic flow, two successive estimates above SONIC_MACH_NUMBER that differ by
				' less than 1e-4 are accepted without meeting the relative tolerance.
				If Mtrans1 > SONIC_MACH_NUMBER And old_Mt > SONIC_MACH_NUMBER And Abs(Mtrans1 - old_Mt) < 0.0001 Then
					Exit Do
				End If
			Loop Until Abs(Mtrans1 - old_Mt) / Mtrans1 < 0.000001 Or J > SolutionData.Max_Local_Iterations
			
			M_Trans = Mtrans1
			
			' When the iteration limit is hit, the last estimate is still returned, but
			' SolverError is flagged for the caller.
			If J > SolutionData.Max_Local_Iterations Then
				SolverError = SolverErrorEnum.MACH_NUMBER_ITERATION_ERROR
			End If
		End If
	End Function
	
	''' <summary>
	''' Uses Newton iteration on M squared with fL_D_Adiabatic and its derivative. The target
	''' resistance for the unknown end is the known end's value minus fL_D when the exit is unknown,
	''' or plus fL_D when the entrance is unknown. Example: a known inlet with fL_D_knownM=5 and a
	''' pipe fL_D=3 targets 2 at the exit, which gives a higher Mach. A pipe fL_D of 6 exceeds 5, so
	''' the routine returns 1 as choked.
	''' </summary>
	Private Function MachAdiabaticFromfL_D(ByVal MachKnown As Double, ByRef UnknownEnd As Integer, ByRef GAMMA As Double, ByRef fL_D As Single, ByRef IsChoked As Boolean, Optional ByRef MachUnknown As Double = -1) As Double
		
        '' Purpose   : Calculates the unknown Mach number, assuming
        ''            adiabatic flow.  This routine handles either
        ''            the supersonic or the subsonic branch of the
        ''            solution, and returns the Mach number of
        ''            the branch which is requested.
        ''            The inputs to this routine are as
        ''            follows:
        ''            MachKnown  = Known Mach number
        ''            UnknownEnd = 1 if the unknown Mach number is the
        ''                        entrance end, 2 if the exit end
        ''            fL_D       = Summation of Darcy-Weisbach resistance
        ''                          between the two flow ends
        ''            Gamma      = Specific heat ratio (Cp/Cv) of the gas
        ''            IsChoked   = TRUE if the Mach number reaches unity,
        ''                         FALSE otherwise
        ''            MachUnknown = If one is estimating the unknown Mach
        ''                          number, then the value is placed here.
        ''                          Note:  the REAL thing must be passed
        ''                          here; it cannot be a conditional value
        ''                          which will be cast into a Variant.
		
		Dim Approx_M_Squared As Double
		Dim del_fL_D As Single
		Dim mSolve As Double
		Dim fL_D_knownM As Single
		Dim fL_D_unknownM As Single
		Dim MAX_ITERATIONS As Long
		Dim X_RESIDUAL As Single
		Dim J As Long
		Dim fL_D_ADIA As Double
		Dim LastIterationValue As Double
		
		' For an unknown exit, the starting guess is the known Mach. For an unknown entrance, it
		' is the caller's estimate, or half the known Mach when the default -1 is passed.
		If UnknownEnd = 2 Then
			
			MachUnknown = MachKnown
			
		ElseIf UnknownEnd = 1 Then 
			If MachUnknown < 0 Then MachUnknown = MachKnown / 2
			
		End If
		
		fL_D_knownM = fL_D_Adiabatic(MachKnown, GAMMA)
		
        If UnknownEnd = 2 Then
			If fL_D > fL_D_knownM Then
				MachAdiabaticFromfL_D = 1
				IsChoked = True
				Exit Function
			Else
				IsChoked = False
				fL_D_unknownM = fL_D_knownM - fL_D
			End If
		Else
			' For an unknown entrance, IsChoked only reports whether the known exit Mach is at or
			' above 1. The iteration still runs.
			If MachKnown >= 1 Then
				IsChoked = True
			Else
				IsChoked = False
			End If
			
			fL_D_unknownM = fL_D + fL_D_knownM
		End If
		
		MAX_ITERATIONS = 500
		X_RESIDUAL = 0.00001
		J = 0
		del_fL_D = 1
		Approx_M_Squared = MachUnknown ^ 2
		Do Until del_fL_D < X_RESIDUAL Or J > MAX_ITERATIONS
			J = J + 1
			LastIterationValue = MachUnknown
			fL_D_ADIA = fL_D_Adiabatic(MachUnknown, GAMMA) - fL_D_unknownM
			mSolve = fL_D_Adiabatic_dMSQ(MachUnknown, GAMMA)
			
			Approx_M_Squared = Approx_M_Squared - fL_D_ADIA / mSolve
			' A Newton step that leaves the range (0,1) is rejected and the Mach is damped
			' instead. An unknown entrance halves its Mach, and an unknown exit moves halfway
			' toward 1 (for example 0.6 becomes 0.8).
			If Approx_M_Squared > 0 And Approx_M_Squared < 1 Then
				MachUnknown = Approx_M_Squared ^ 0.5
			Else
				If UnknownEnd = 1 Then
					MachUnknown = MachUnknown * 0.5
				Else
					MachUnknown = (MachUnknown + 1) / 2
				End If
				Approx_M_Squared = MachUnknown ^ 2
			End If
			
			' Convergence is judged on the change in Mach between passes (below 1e-5), not on the
			' resistance residual. At most 501 passes run.
			del_fL_D = Abs(LastIterationValue - MachUnknown)
		Loop 
		
		' On failure the function exits without assigning a result, so it returns 0 and sets
		' ADIABATIC_METHOD_ERROR.
		If J > MAX_ITERATIONS Then
			SolverError = SolverErrorEnum.ADIABATIC_METHOD_ERROR
			Exit Function
		Else
			MachAdiabaticFromfL_D = MachUnknown
		End If
		
	End Function
	
	
	''' <summary>
	''' Computes M*sqrt(gamma/(Z*Rg))*(1+(gamma-1)/2*M^2)^(-(gamma+1)/(2*(gamma-1))), times a fixed
	''' constant factor. The exponent divides by gamma-1, so gamma must differ from 1. Zero Mach
	''' returns 0.
	''' </summary>
	Public Function MachFunction(ByVal M1 As Double, ByRef gamma1 As Double, ByRef Z1 As Double, ByRef Rg As Double) As Double
		
		Dim Mach_fn As Double
		
		If M1 = 0 Then
			
			MachFunction = 0
			Exit Function
		End If
		' Mach above 1 is clamped to 1, so the function saturates at its sonic value. This is why
		' M_Trans caps its result at 1.
		If M1 > 1 Then M1 = 1
		
		Mach_fn = Sqrt(gamma1 / (Z1 * Rg)) * (1 + M1 ^ 2 * (gamma1 - 1) / 2) ^ -((gamma1 + 1) / (2 * (gamma1 - 1))) * Sqrt(0.0413458118607384) / 0.0069444438888889
		MachFunction = M1 * Mach_fn
		
	End Function
	
	''' <summary>
	''' Uses the same Newton scheme as MachAdiabaticFromfL_D, but with fL_D_Isothermal and its
	''' derivative. The exit-end choke test returns 1, which LegCalcKnownMdot_Isothermal then
	''' converts to 1/sqrt(gamma).
	''' </summary>
	Private Function MachIsothermalFromfL_D(ByVal MachKnown As Double, ByRef UnknownEnd As Integer, ByRef GAMMA As Double, ByRef fL_D As Single, ByRef IsChoked As Boolean, Optional ByRef MachUnknown As Double = -1, Optional ByRef MaxIsothermalMach As Double = 1) As Double

        '' Purpose   : Calculates the unknown Mach number, assuming
        ''            isothermal flow.  This routine handles either
        ''            the supersonic or the subsonic branch of the
        ''            solution, and returns the Mach number of
        ''            the branch which is requested.
        ''            The inputs to this routine are as
        ''            follows:
        ''            MachKnown  = Known Mach number
        ''            UnknownEnd = 1 if the unknown Mach number is the
        ''                        entrance end, 2 if the exit end
        ''            fL_D       = Summation of Darcy-Weisbach resistance
        ''                          between the two flow ends
        ''            Gamma      = Specific heat ratio (Cp/Cv) of the gas
        ''            IsChoked   = TRUE if the Mach number reaches unity,
        ''                         FALSE otherwise
        ''            MachUnknown = If one is estimating the unknown Mach
        ''                          number, then the value is placed here.
        ''            MaxIsothermalMach = Added to limit calculation of
        ''                          MachIsothermal to point of choking,
        ''                          because we now have supersonic calc
        ''                          for this case.  If not present,
        ''                          defaults to one.

		Dim Approx_M_Squared As Double
		Dim del_fL_D As Single
		Dim mSolve As Double
		Dim fL_D_knownM As Single
		Dim fL_D_unknownM As Single
		Dim MAX_ITERATIONS As Long
		Dim X_RESIDUAL As Single
		Dim J As Long
		Dim fL_D_ISO As Double
		Dim LastIterationValue As Double
		
		If UnknownEnd = 2 Then
			
			MachUnknown = MachKnown
			
		ElseIf UnknownEnd = 1 Then 
			If MachUnknown < 0 Then MachUnknown = MachKnown / 2
			
		End If
		
		fL_D_knownM = fL_D_Isothermal(MachKnown, GAMMA)
		
		If UnknownEnd = 2 Then
			If fL_D > fL_D_knownM Then
				MachIsothermalFromfL_D = 1
				IsChoked = True
				Exit Function
			Else
				IsChoked = False
				fL_D_unknownM = fL_D_knownM - fL_D
			End If
		Else
			' For an unknown entrance, choking is judged against MaxIsothermalMach rather than a
			' fixed 1.
			If MachKnown >= MaxIsothermalMach Then
				IsChoked = True
			Else
				IsChoked = False
			End If
			
			fL_D_unknownM = fL_D + fL_D_knownM
		End If
		
		MAX_ITERATIONS = 500
		X_RESIDUAL = 0.00001
		J = 0
		del_fL_D = 1
		Approx_M_Squared = MachUnknown ^ 2
		Do Until del_fL_D < X_RESIDUAL Or J > MAX_ITERATIONS
			J = J + 1
			LastIterationValue = MachUnknown
			fL_D_ISO = fL_D_Isothermal(MachUnknown, GAMMA) - fL_D_unknownM
			mSolve = fL_D_Isothermal_dMSQ(MachUnknown, GAMMA)
			
			Approx_M_Squared = Approx_M_Squared - fL_D_ISO / mSolve
			' A step is accepted only while the squared estimate lies between 0 and
			' MaxIsothermalMach. Otherwise the Mach is damped exactly as in the adiabatic routine.
			If Approx_M_Squared > 0 And Approx_M_Squared < MaxIsothermalMach Then
				MachUnknown = Approx_M_Squared ^ 0.5
			Else
				If UnknownEnd = 1 Then
					MachUnknown = MachUnknown * 0.5
				Else
					MachUnknown = (MachUnknown + 1) / 2
				End If
				Approx_M_Squared = MachUnknown ^ 2
			End If
			
			del_fL_D = Abs(LastIterationValue - MachUnknown)
		Loop 
		
		' On failure the function returns 0, and SolverError is set to ISOTHERMAL_METHOD_ERROR.
		If J > MAX_ITERATIONS Then
			SolverError = SolverErrorEnum.ISOTHERMAL_METHOD_ERROR
			Exit Function
		Else
			MachIsothermalFromfL_D = MachUnknown
		End If
		
	End Function
	
	
	
	''' <summary>
	''' First every solver leg is reset to the variable group. Legs still in the variable group are
	''' then classified by LegType: closed-or-higher types become closed, and dependent types become
	''' dependent. Known-flow types start SetFlowGroup from the junction at their upstream end.
	''' LegCounter is sized once and shared by every SetFlowGroup call.
	''' </summary>
	Public Sub MapFlowGroups()
		
		
		Dim Leg As Integer
		Dim LegObj As CLegObject
		Dim StartJct As Integer
		Dim JctIndex As Integer
		Dim LegCounter() As Integer
		Dim JunctionID As Integer
		
		Dim CurJct As Integer
		' In EXE mode with error trapping on, runtime errors are skipped and the loop carries on.
		If EXE_Mode And ErrorTrap Then
			On Error Resume Next
		End If
		
		For Leg = 1 To NumSolverLegObjs
			SolverLegObj(Leg).FlowGroup = CLegObject.leggroupEnum.leggroupVariable
		Next Leg
		ReDim LegCounter(NumSolverLegObjs)
		For Leg = 1 To NumSolverLegObjs
			LegObj = SolverLegObj(Leg)
			
			With LegObj
				
				If .FlowGroup = CLegObject.leggroupEnum.leggroupVariable Then
					If .LegType >= CLegObject.legtypeEnum.legtypeClosed Then
						.FlowGroup = CLegObject.leggroupEnum.leggroupClosed
					ElseIf .LegType >= CLegObject.legtypeEnum.legtypeKnown Then 
						' A zero or positive FlowLeg starts from the first junction. A negative
						' one starts from the last.
						If .FlowLeg >= 0 Then
							StartJct = .FirstJctIndex
						Else
							StartJct = .LastJctIndex
						End If
						
						Call SetFlowGroup(Leg, StartJct, JunctionID, LegCounter)
						
						
					ElseIf .LegType = CLegObject.legtypeEnum.legtypeDependentIndirect Or .LegType = CLegObject.legtypeEnum.legtypeDependentDirect Then 
						.FlowGroup = CLegObject.leggroupEnum.leggroupDependent
					End If
					
					
				End If
				
			End With
		Next Leg
		
		
		For JctIndex = 1 To MaxJctIndex
			
			If JctObj(JctIndex).JctType = 3 Then
				
				If JctObj(JctIndex).JFlowKnown.Position = 1 Then
					
					CurJct = JctObj(JctIndex).JctInWhichLeg
					
				End If
				
			End If
		Next JctIndex
		
	End Sub
	
	''' <summary>
	''' Returns the largest NumCompSections over all pipes, or 1 when SolutionMethod is 2. With no
	''' pipes, or with every count at zero, the result is 0.
	''' </summary>
	Public Function MaxNumPipeSegmentsFixed() As Long
		
		Dim Pipe As Integer
		Dim Length As Long
		Dim MaxNumSections As Long
		
		MaxNumPipeSegmentsFixed = 1
		
		If SolutionData.SolutionMethod = 2 Then
			
			
		Else
			For Pipe = 1 To MaxPipeIndex
				Length = PipeObj(Pipe).NumCompSections
				If Length > MaxNumSections Then MaxNumSections = Length
			Next Pipe
			MaxNumPipeSegmentsFixed = MaxNumSections
		End If
		
	End Function
	
	''' <summary>
	''' Chooses the viscosity source from DatabaseSource. Source 1 uses a polynomial fit (type -3)
	''' or interpolated raw data converted from the fluid's viscosity units (type 2). Source 2 uses
	''' Chempak and source 4 uses the steam routine. Any other source or fit type returns 0.
	''' </summary>
	Public Function mu(ByVal Pipe As Integer, ByVal T As Double, ByVal p As Double) As Single
		Dim ErrCode As Integer
		Dim FluidIndex As Integer
		Dim Viscosity As Single
		Dim ViscosityValue As Single
		Dim i As Integer
		Dim TempForProp As Single
		
		' A zero pressure is replaced by 15 before any lookup.
		If p = 0 Then p = 15
		
		T = TemperatureLimit(T)
		
		Select Case SystemData.DatabaseSource
			Case 1
				FluidIndex = 1
				T = TemperatureLimit(T)
				TempForProp = GetTemperatureForProperty(CSng(T), Temp_Prop(FluidIndex))
				
				Select Case SystemData.ProjectFluid(1).ViscosityCurveFitType
					Case -3
						ViscosityValue = 0
						' The polynomial is evaluated in powers of the property temperature. For
						' example, with Number=2 it is con(0)+con(1)*T+con(2)*T^2.
						For i = 0 To mu_Prop(FluidIndex).Number
							ViscosityValue = ViscosityValue + mu_Prop(FluidIndex).con(i) * TempForProp ^ i
						Next i
					Case 2
						With SystemData.ProjectFluid(1)
							ViscosityValue = .RawDataSet.GetInterpolatedValue(TempForProp, 2, True, False)
							ViscosityValue = ViscosityValue * Convert_To_lbm_p_sec_ft(.ViscosityUnits)
						End With
				End Select
				
				Viscosity = ViscosityValue
				
			Case 2
				p = PressureLimit(p)
				' Concentrations for this pipe must be set before the Chempak property call, which
				' reads them.
				Chempak.AFTSetConcentrations(NumberOfPureFluids, Pipe, objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
				Viscosity = Chempak.AFTGetChempakPropertyPT(6, p, T, 0, ErrCode, 0, True, 1)
				
			Case 4
				p = PressureLimit(p)
				Viscosity = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcViscosity, p, T)
		End Select
		
		mu = Viscosity
	End Function
	
	''' <summary>
	''' Counts non-closed legs at the junction whose flow sign differs from the sign of their
	''' connection there. A leg with zero FlowLeg therefore also counts. PipeIndex keeps the
	''' adjoining pipe, which is the leg's last pipe for a positive signed entry and its first pipe
	''' otherwise.
	''' </summary>
	Private Function NumPipesPhysicallyFlowOutOfJct(ByRef JctIndex As Integer, ByRef PipeIndex As Integer) As Integer
		Dim J As Integer
		Dim LegIndex As Integer
		
		NumPipesPhysicallyFlowOutOfJct = 0
		PipeIndex = 0
		
		With JctObj(JctIndex)
			For J = 1 To .NumLegsAtJct
				
				LegIndex = .LegsAtJct(J)
				
				If Sign(.LegsAtJctSigned(J)) <> Sign(SolverLegObj(LegIndex).FlowLeg) And (SolverLegObj(LegIndex).LegType < CLegObject.legtypeEnum.legtypeClosed) Then
					
					NumPipesPhysicallyFlowOutOfJct = NumPipesPhysicallyFlowOutOfJct + 1
					If .LegsAtJctSigned(J) > 0 Then
						PipeIndex = SolverLegObj(LegIndex).LastPipeIndex(False)
					Else
						PipeIndex = SolverLegObj(LegIndex).PipeIndex(1)
					End If
				End If
				
			Next J
		End With
		
		' PipeIndex is kept only when exactly one such leg exists, so callers get 0 for none or
		' several.
		If NumPipesPhysicallyFlowOutOfJct <> 1 Then PipeIndex = 0
		
	End Function
	''' <summary>
	''' Advances one step of length DX from station 1 to station 2. The heat transfer model sets
	''' Ho_2, an elevation term is subtracted, and a property routine with known stagnation pressure
	''' closes the outlet state. F1 is then refreshed. U1_Overall and H1_internal stay 0 except for
	''' models 2 and 5. An unlisted model skips the property call and only updates F1.
	''' </summary>
	Private Sub PerformLengthMarchFlowCalc(ByVal Pipe As Integer, ByVal Mdot_pipe As Double, ByRef M2 As Double, ByRef GAMMA As Double, ByRef CP1 As Single, ByRef Z2 As Double, ByRef Po_2 As Double, ByRef To_1 As Double, ByRef To_2 As Double, ByRef T1 As Double, ByRef T2 As Double, ByRef Ho_1 As Double, ByRef Ho_2 As Double, ByRef P1 As Double, ByRef P2 As Double, ByRef DX As Double, ByRef F1 As Single, ByRef U1_Overall As Single, ByRef H1_internal As Single, ByRef d_El As Double, ByRef LocalGravityInGs As Double)


        Dim [To] As Double
        Dim Tp As Double
        Dim Tw(6) As Double
        Dim Pressure As Double
        Dim Q As Double

        U1_Overall = 0
        H1_internal = 0
        Mdot_pipe = Abs(Mdot_pipe)

        With PipeObj(Pipe)

            Select Case .HeatTransferModel
                Case 1

                    'Enthalpy is calculated at the beginning of this step
                    T2 = T1

                    ' For model 1 the temperature is fixed, so the property routine supplies Ho_2.
                    ' T2 is restored to T1 afterwards, after the elevation term is applied.
                    Call CalcProp_Known_T_Po(Pipe, Mdot_pipe, Po_2, To_2, Ho_2, P2, T2, M2, Z2, GAMMA)
                    ' Error codes at or below CODE_BASE_ERROR end the step before F1 is updated.
                    If SolverError <= CODE_BASE_ERROR Then Exit Sub

                    'Add Gravitational Term
                    Ho_2 = Ho_2 - d_El * LocalGravityInGs * 0.00128506746

                    T2 = T1

                Case 0

                    'Add Gravitational Term
                    Ho_2 = Ho_1 - d_El * LocalGravityInGs * 0.00128506746

                    Call CalcProp_Known_Ho_Po(Pipe, Mdot_pipe, Po_2, To_2, Ho_2, P2, T2, M2, Z2, GAMMA)
                    If SolverError <= CODE_BASE_ERROR Then Exit Sub

                Case 3

                    'Add heat flux based on surface area
                    If DX >= 0 And DX <= .LengthTotalFeet Then
                        ' The flux is multiplied by the heated area DX*Perimeter*HTAreaRatio and
                        ' divided by the mass flow. Example: flux 100, DX 10, perimeter 1, ratio
                        ' 1, mass flow 2 adds 500. A negative DX adds nothing, and a DX longer
                        ' than the pipe uses the full length.
                        Ho_2 = Ho_1 + .PipeHeatFlux * DX * .Perimeter(diaChangeEnum.diaSolverReduced) * .HTAreaRatio / Mdot_pipe
                    ElseIf DX < 0 Then
                        Ho_2 = Ho_1
                    ElseIf DX > .LengthTotalFeet Then
                        'If DX > pipe length, Ho_2 = Ho_1 + the heat flux for the full length
                        Ho_2 = Ho_1 + .PipeHeatFlux * .LengthTotalFeet * .Perimeter(diaChangeEnum.diaSolverReduced) * .HTAreaRatio / Mdot_pipe
                    End If


                    'Add Gravitational Term
                    Ho_2 = Ho_2 - d_El * LocalGravityInGs * 0.00128506746

                    Call CalcProp_Known_Ho_Po(Pipe, Mdot_pipe, Po_2, To_2, Ho_2, P2, T2, M2, Z2, GAMMA)
                    If SolverError <= CODE_BASE_ERROR Then Exit Sub
                Case 4

                    ''Calculate total heat rate ON WETTED PERIMETER and assume uniform rate
                    If DX >= 0 And DX <= .LengthTotalFeet Then
                        ' The total rate is spread linearly by DX/L. Example: rate 1000, DX/L
                        ' 0.25, ratio 1, mass flow 2 adds 125.
                        Ho_2 = Ho_1 + .PipeHeatRate * (DX / .LengthTotalFeet) * .HTAreaRatio / Mdot_pipe
                    ElseIf DX < 0 Then
                        Ho_2 = Ho_1
                    ElseIf DX > .LengthTotalFeet Then
                        'If DX > pipe length, Ho_2 = Ho_1 + the heat rate for the full length
                        Ho_2 = Ho_1 + .PipeHeatRate * .HTAreaRatio / Mdot_pipe
                    End If

                    'Add Gravitational Term
                    Ho_2 = Ho_2 - d_El * LocalGravityInGs * 0.00128506746
                    Call CalcProp_Known_Ho_Po(Pipe, Mdot_pipe, Po_2, To_2, Ho_2, P2, T2, M2, Z2, GAMMA)
                    If SolverError <= CODE_BASE_ERROR Then Exit Sub
                Case 2, 5
                    ' Zero outlet guesses fall back to the inlet values, so the first pass
                    ' averages equal the inlet state.
                    If T2 = 0 Then T2 = T1
                    If P2 = 0 Then P2 = P1
                    If To_2 = 0 Then To_2 = To_1

                    Tp = Avg_D(T1, T2)
                    Pressure = Avg_D(P1, P2)
                    [To] = Avg_D(To_1, To_2)

                    CP1 = CP_Arrow(Pipe, Tp, Pressure)

                    If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub


                    Call CalcWallTemperatureProfile(Pipe, Mdot_pipe, [To], Pressure, PipeObj(Pipe).AmbientTemperatureDegR, Tw, U1_Overall, H1_internal)

                    ' The stagnation temperature decays exponentially toward ambient. Example:
                    ' To_1=600 and ambient 500 with an exponent of -0.1 give 500+100*0.905=590.5.
                    To_2 = .AmbientTemperatureDegR + (To_1 - .AmbientTemperatureDegR) * Exp(-U1_Overall * DX * .Perimeter(diaChangeEnum.diaSolverReduced) / (3600 * Mdot_pipe * CP1))
                    Q = Mdot_pipe * CP1 * (To_2 - To_1)

                    'Add Gravitational Term
                    Ho_2 = Ho_1 + Q / Mdot_pipe - d_El * LocalGravityInGs * 0.00128506746
                    Call CalcProp_Known_Ho_Po(Pipe, Mdot_pipe, Po_2, To_2, Ho_2, P2, T2, M2, Z2, GAMMA)
                    If SolverError <= CODE_BASE_ERROR Then Exit Sub
            End Select

            ' Uses the same friction-plus-spread-K form as the isothermal leg, but evaluates
            ' Reynolds at the average T and P of the two stations.
            F1 = f_factor(Pipe, Mdot_pipe, Re_Arrow(Pipe, Mdot_pipe, Avg_D(T1, T2), Avg_D(P1, P2), False, False, 0, 0, 0, 0), False, -1, True) + GetPipeKFactor(Pipe, -1.2201901E+20F) * .IDFeet(diaChangeEnum.diaSolverReduced) / .LengthTotalFeet

        End With

    End Sub

    ''' <summary>
    ''' Uses the same step structure and heat models as PerformLengthMarchFlowCalc. The difference
    ''' is that the outlet state is closed from a known Mach (CalcProp_Known_T_M or
    ''' CalcProp_Known_Ho_M) instead of from a known stagnation pressure.
    ''' </summary>
    Private Sub PerformMachMarchFlowCalc(ByVal Pipe As Integer, ByVal Mdot_pipe As Double, ByRef M2 As Double, ByRef GAMMA As Double, ByRef CP1 As Single, ByRef Z2 As Double, ByRef Po_2 As Double, ByRef To_1 As Double, ByRef To_2 As Double, ByRef T1 As Double, ByRef T2 As Double, ByRef Ho_1 As Double, ByRef Ho_2 As Double, ByRef P1 As Double, ByRef P2 As Double, ByRef DX As Double, ByRef F1 As Single, ByRef U1_Overall As Single, ByRef H1_internal As Single, ByRef d_El As Double, ByRef LocalGravityInGs As Double)

        Dim [To] As Double
        Dim Tp As Double
        Dim Tw(6) As Double
        Dim Pressure As Double
        Dim Q As Double
        Dim Rg1 As Double

        U1_Overall = 0
        H1_internal = 0

        ' *** Perform the calculations ***
        ' Make sure Mdot is positive.
        Mdot_pipe = Abs(Mdot_pipe)

        Rg1 = PipeObj(Pipe).OutputRg(1)

        Select Case PipeObj(Pipe).HeatTransferModel
            Case 1

                'Enthalpy is calculated at the beginning of this step
                T2 = T1

                Call CalcProp_Known_T_M(Pipe, Mdot_pipe, Po_2, To_2, Ho_2, P2, T2, M2, Z2, GAMMA)
                If SolverError <= CODE_BASE_ERROR Then Exit Sub

                'Add Gravitational Term
                Ho_2 = Ho_2 - d_El * LocalGravityInGs * 0.00128506746

            Case 0

                'Add Gravitational Term
                Ho_2 = Ho_1 - d_El * LocalGravityInGs * 0.00128506746

                Call CalcProp_Known_Ho_M(Pipe, Mdot_pipe, Po_2, To_2, Ho_2, P2, T2, M2, Z2, GAMMA)
                If SolverError <= CODE_BASE_ERROR Then Exit Sub

            Case 3

                With PipeObj(Pipe)
                    'Add heat flux based on surface area
                    If DX >= 0 And DX <= .LengthTotalFeet Then
                        Ho_2 = Ho_1 + .PipeHeatFlux * DX * .Perimeter(diaChangeEnum.diaSolverReduced) * .HTAreaRatio / Mdot_pipe
                    ElseIf DX < 0 Then
                        Ho_2 = Ho_1
                    ElseIf DX > .LengthTotalFeet Then
                        'If DX > pipe length, Ho_2 = Ho_1 + the heat flux for the full length
                        Ho_2 = Ho_1 + .PipeHeatFlux * .LengthTotalFeet * .Perimeter(diaChangeEnum.diaSolverReduced) * .HTAreaRatio / Mdot_pipe
                    End If

                    'Add Gravitational Term
                    Ho_2 = Ho_2 - d_El * LocalGravityInGs * 0.00128506746
                End With

                Call CalcProp_Known_Ho_M(Pipe, Mdot_pipe, Po_2, To_2, Ho_2, P2, T2, M2, Z2, GAMMA)
                If SolverError <= CODE_BASE_ERROR Then Exit Sub
            Case 4

                With PipeObj(Pipe)
                    ''Calculate total heat rate ON WETTED PERIMETER and assume uniform rate
                    If DX >= 0 And DX <= .LengthTotalFeet Then
                        Ho_2 = Ho_1 + .PipeHeatRate * (DX / .LengthTotalFeet) * .HTAreaRatio / Mdot_pipe
                    ElseIf DX < 0 Then
                        Ho_2 = Ho_1
                    ElseIf DX > .LengthTotalFeet Then
                        'If DX > pipe length, Ho_2 = Ho_1 + the heat rate for the full length
                        Ho_2 = Ho_1 + .PipeHeatRate * .HTAreaRatio / Mdot_pipe
                    End If

                    'Add Gravitational Term
                    Ho_2 = Ho_2 - d_El * LocalGravityInGs * 0.00128506746
                End With

                Call CalcProp_Known_Ho_M(Pipe, Mdot_pipe, Po_2, To_2, Ho_2, P2, T2, M2, Z2, GAMMA)
                If SolverError <= CODE_BASE_ERROR Then Exit Sub
            Case 2, 5
                If T2 = 0 Then T2 = T1
                If P2 = 0 Then P2 = P1
                If To_2 = 0 Then To_2 = To_1

                Tp = Avg_D(T1, T2)
                Pressure = Avg_D(P1, P2)
                [To] = Avg_D(To_1, To_2)

                CP1 = CP_Arrow(Pipe, Tp, Pressure)

                If SolverError = SolverErrorEnum.STMCALC_ERROR Then Exit Sub


                With PipeObj(Pipe)
                    Call CalcWallTemperatureProfile(Pipe, Mdot_pipe, [To], Pressure, .AmbientTemperatureDegR, Tw, U1_Overall, H1_internal)

                    ' Uses the same exponential approach to ambient as the length march, with DX
                    ' as the step length.
                    To_2 = .AmbientTemperatureDegR + (To_1 - .AmbientTemperatureDegR) * Exp(-U1_Overall * DX * .Perimeter(diaChangeEnum.diaSolverReduced) / (3600 * Mdot_pipe * CP1))
                    Q = Mdot_pipe * CP1 * (To_2 - To_1)
                End With

                'Add Gravitational Term
                Ho_2 = Ho_1 + Q / Mdot_pipe - d_El * LocalGravityInGs * 0.00128506746

                Call CalcProp_Known_Ho_M(Pipe, Mdot_pipe, Po_2, To_2, Ho_2, P2, T2, M2, Z2, GAMMA)
                If SolverError <= CODE_BASE_ERROR Then Exit Sub
        End Select

        With PipeObj(Pipe)
            ' F1 is refreshed from the averaged station conditions. It is skipped whenever an
            ' earlier error check exited the step.
            F1 = f_factor(Pipe, Mdot_pipe, Re_Arrow(Pipe, Mdot_pipe, Avg_D(T1, T2), Avg_D(P1, P2), False, False, 0, 0, 0, 0), False, -1, True) + GetPipeKFactor(Pipe, -1.2201901E+20F) * .IDFeet(diaChangeEnum.diaSolverReduced) / .LengthTotalFeet
        End With


    End Sub
End Module
