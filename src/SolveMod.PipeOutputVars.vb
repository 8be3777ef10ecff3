Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Module SolveMod

    ''' <summary>
    ''' Fills TempArray with one pipe result, chosen by OutType, for slots StartIndex to EndIndex.
    ''' Index &gt; 0 fills only that slot, Index = -1 fills 1 to MSPipeOutput.NumItems, and any
    ''' other value fills 1 to MaxPipeIndex. The caller must size TempArray to at least EndIndex.
    ''' TimeStep is ByVal, so the adjustments below never reach the caller.
    ''' </summary>
    Public Sub GetPipeOutputVars(ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef GetTrueInput As Boolean = False, Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, Optional ByRef UseOutputFile As Boolean = False, Optional ByRef PrimaryWindow As Integer = 3)
        ' ConversionFactor is a single scale factor shared by every slot of a call. Most cases set
        ' it once from Units before their loop, so live and stored values are scaled alike. The
        ' two temperature-difference cases set it inside the loop, and only on the stored-value
        ' branch. Cases that go through ConvertPressure or ConvertTemperature per value do not
        ' read it at all.
        Dim ConversionFactor As Single
        ' tMin and tMax are scratch Doubles that many cases reuse for unrelated pairs. They hold
        ' the two pressures in the drop and slope cases, the begin and end viscosities or sonic
        ' speeds, and FROM and TO stagnation or wall temperatures. They also serve as the fourth
        ' argument to GetSaturationTemperature. Their names say nothing reliable about which of
        ' the pair is smaller.
        Dim tMin, tMax As Double
        ' TempSingle is a Single, so any Double routed through it is rounded to about seven
        ' significant digits before it is converted or stored. That includes stored ActualP
        ' values, MaxMinPipePress results and saturation temperatures. The combined friction-and-K
        ' case also uses it to carry the first stored value across a second lookup.
        Dim TempSingle As Single
        ' NS holds the computed quantity in the drop, slope, loss and gradient cases, after any
        ' sign flip and before ConversionFactor is applied.
        Dim NS As Double
        ' p1 holds the ambient pressure handed to ConvertPressure as the gauge offset, or the
        ' ambient pressure itself in the two ambient-pressure cases. Because it is a Single,
        ' values read into it from the file are narrowed in the same way as TempSingle.
        Dim p1 As Single
        Dim i As Integer
        ' StartIndex and EndIndex are fixed once from Index below and bound every slot loop in
        ' every case. TempArray is written only inside this range, and each slot at most once per
        ' pass, except where a case writes it and then negates it.
        Dim StartIndex As Integer
        Dim EndIndex As Integer
        ' ID is set by each GetPipeIndexOrValueFromOutFile call. A positive ID sends the slot to
        ' the live branch, which reads PipeObj(ID). Any other value sends it to the stored branch,
        ' which uses ActualP. Several cases call the lookup a second time for the same slot, which
        ' replaces ID. The next iteration always starts with a fresh lookup.
        Dim ID As Integer
        ' ActualP receives the stored value for slot i when the lookup returns no positive ID. It
        ' is a Double, but many cases copy it into a Single before converting.
        Dim ActualP As Double
        ' OraOut is the file-reading flag actually passed to the lookups. The caller's
        ' UseOutputFile only seeds it. The analysis-type rules below can switch it off for
        ' single-pipe requests or on for any non-negative TimeStep.
        Dim OraOut As Boolean
        ' TempDouble holds the wall or fluid temperature chosen in the pipe-temperature group, and
        ' the converted TO temperature in the two difference cases. In the coefficient and
        ' mid-liquid cases it holds the GetLogMeanTemperature result.
        Dim TempDouble As Double
        ' TempValue holds heat rate, heat flux, heat added, the film coefficient, and the ambient
        ' temperature passed to GetLogMeanTemperature. It is overwritten freely between uses, even
        ' within one case.
        Dim TempValue As Double
        ' fFactor is a Single holding the f_factor result in the length-sensitivity case. It is
        ' tested against zero before it is used as a divisor there.
        Dim fFactor As Single
        ' ParamOrder is only set in the monetary branch of the cost case. There it locates the
        ' pipe display-order entry whose units are rewritten.
        Dim ParamOrder As Integer

        ' OraOut is a working copy, so UseOutputFile is never changed here even though it is
        ' ByRef.
        OraOut = UseOutputFile
        ' Steady and waterhammer-transient runs hold one result set. The output file, at step 0,
        ' is used only when all pipes are requested (Index = -1) with UseOutputFile set. A
        ' single-pipe request always reads the live solution, whatever UseOutputFile says.
        If (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH) Then
            ' Example: a steady run called with Index = -1 and UseOutputFile True leaves with
            ' TimeStep 0 and OraOut True. The same call with UseOutputFile False leaves with
            ' TimeStep -1 and OraOut False. In these two analysis types, any TimeStep the caller
            ' passed is replaced in every branch.
            If (Index = -1) Then
                If (UseOutputFile = True) Then
                    TimeStep = 0
                Else
                    TimeStep = -1
                End If
            Else
                ' Clearing the working flag means the ordinary lookups for a single pipe are given
                ' False. The only exception is the gauge fallback in cases 14 and 15, which forces
                ' True on its own re-read.
                OraOut = False
                TimeStep = -1
            End If
        Else
            ' For the other analysis types, a file request without an explicit step takes the step
            ' currently shown in the window chosen by PrimaryWindow. The value 5 selects
            ' FORMVisual and anything else selects FORMOutput.
            If (TimeStep = -1 And OraOut = True) Then
                ' Example: TimeStep -1, UseOutputFile True and PrimaryWindow 5 take
                ' FORMVisual.CurrentStep, say 12. The check below then keeps OraOut True. With
                ' PrimaryWindow left at its default of 3, FORMOutput.CurrentStep is used instead.
                If (PrimaryWindow = 5) Then
                    TimeStep = FORMVisual.CurrentStep
                Else
                    TimeStep = FORMOutput.CurrentStep
                End If
            End If
            ' Any non-negative step switches on file reading even when UseOutputFile is False, so
            ' passing an explicit TimeStep is enough to read saved results.
            If (TimeStep >= 0) Then
                OraOut = True
            End If
        End If

        ' Example: Index = 7 fills only TempArray(7). Index = -1 with NumItems = 12 fills slots 1
        ' to 12. Index = 0 or -2 fills 1 to MaxPipeIndex. If the chosen end is below 1, every loop
        ' runs zero times and TempArray is returned untouched. Index itself is also passed to
        ' every lookup together with the slot i.
        If (Index > 0) Then
            StartIndex = Index
            EndIndex = Index
        ElseIf (Index = -1) Then
            StartIndex = 1
            EndIndex = MSPipeOutput.NumItems
        Else
            StartIndex = 1
            EndIndex = MaxPipeIndex
        End If

        ' With ConvertUnits False every factor stays 1 and values come back in internal units.
        ' With True, each case sets its own factor before it is used. ConversionFactor is a
        ' Single, so every factor carries only about seven significant digits.
        If (ConvertUnits = False) Then
            ' The explicit 1 matters for the factor-based cases, which multiply by
            ' ConversionFactor whether or not ConvertUnits is set. The ConvertPressure and
            ' ConvertTemperature cases ignore this factor and branch on ConvertUnits themselves.
            ConversionFactor = 1
        End If
        ' Each Case picks its own factor routine, live formula and stored-value handling. OutType
        ' is also forwarded to most lookups as the stored quantity to read. Named constants and
        ' the literal values 14, 15, 35, 36 and 37 are matched in order, so if two Case labels
        ' equal the same number, only the first one is ever reached.
        Select Case OutType
            Case PipeFlow
                ' The factor is computed from Units once, before any slot is read. A conversion
                ' routine that depends on pipe data could therefore not be used here without
                ' moving it into the loop.
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_CFS(Units)
                End If
                For i = StartIndex To EndIndex
                    ' When ID comes back positive, the value is computed from PipeObj(ID).
                    ' Otherwise ActualP already holds the stored value for slot i and only needs
                    ' scaling. Every case below follows this split.
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            ' Volumetric flow is area times velocity at the begin point, for
                            ' example 0.5 ft² × 4 ft/s = 2 ft³/s, before scaling from cfs.
                            TempArray(i) = ConversionFactor * PipeObj(ID).Area(diaChangeEnum.diaSolverReduced) * VelocityInPipe(ID, BEG_PIPE)
                        End With
                    Else
                        ' The stored flow is scaled by the same cfs factor as a computed one, so
                        ' both branches return values in the same target unit for a mixed range of
                        ' slots.
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' PipeFlowReverse repeats the volumetric flow formula but takes the velocity at
            ' END_PIPE. The area term is the same solver-reduced area, so for a 0.5 ft² pipe with
            ' 3 ft/s at its end the result is 1.5 ft³/s before scaling.
            Case PipeFlowReverse
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_CFS(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            TempArray(i) = ConversionFactor * PipeObj(ID).Area(diaChangeEnum.diaSolverReduced) * VelocityInPipe(ID, END_PIPE)
                        End With
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' PipeFlowMax uses the mid-point velocity with the same area. The only difference
            ' between the three volumetric cases is the location constant passed to
            ' VelocityInPipe.
            Case PipeFlowMax
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_CFS(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            TempArray(i) = ConversionFactor * PipeObj(ID).Area(diaChangeEnum.diaSolverReduced) * VelocityInPipe(ID, MID_PIPE)
                        End With
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeFlowMass
                If (ConvertUnits = True) Then
                    ' The factor set here is only the starting value. Any concentration reset
                    ' inside the loop replaces it, and the replacement carries on to every later
                    ' slot, including stored ones, until the next reset.
                    ConversionFactor = Convert_from_lbm_s(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' Concentration-balance runs with database source 2 or 3 reset this pipe's
                        ' concentrations before its flow is read. The factor is then computed
                        ' again, so it is evaluated after the reset rather than with the fluid
                        ' that was active before the loop.
                        If (SystemData.DatabaseSource = 2 Or SystemData.DatabaseSource = 3) And SolutionData.ConcentrationBalance = True Then
                            'in case in the future we allow concentrations with internal fluid lib here, reset fluid after time steps are cleared.
                            'Multiple concetration objects may have overwritten the last fluid objects  
                            AFTSetConcentrations(NumberOfPureFluids, ID, objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                            If (ConvertUnits = True) Then
                                ConversionFactor = Convert_from_lbm_s(Units)
                            End If
                        End If
                        ' OutputFlowPipe is read after the possible reset, so a reset for this
                        ' pipe is already in effect when the value is scaled.
                        TempArray(i) = ConversionFactor * PipeObj(ID).OutputFlowPipe
                    Else
                        ' Stored mass flow uses whichever factor is current when the slot is
                        ' reached, which may be one set during an earlier pipe's reset.
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' The velocity cases use no area term. The result is VelocityInPipe at the chosen
            ' point times the ft/s factor, so 4 ft/s with a factor F gives 4F.
            Case PipeVelocity
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_FPS(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * VelocityInPipe(ID, BEG_PIPE)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' Only the location constant differs from the begin-point velocity case. The same ft/s
            ' factor is used.
            Case PipeVelocityEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_FPS(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * VelocityInPipe(ID, END_PIPE)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' The mid velocity comes directly from VelocityInPipe at MID_PIPE. It is not formed as
            ' a mean of the begin and end values.
            Case PipeVelocityMid
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_FPS(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * VelocityInPipe(ID, MID_PIPE)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' No ConversionFactor is used here, because the gauge offset depends on each pipe's
            ' own ambient pressure. Conversion therefore happens per slot through ConvertPressure.
            Case PipeMinPressure
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The selector passed to MaxMinPipePress chooses which stored pressure is
                        ' read. Keep it matched to the OutType of this case.
                        TempSingle = MaxMinPipePress(ID, 1, False, False)
                    Else
                        TempSingle = ActualP
                    End If
                    ' With ConvertUnits False, the live or stored pressure is returned as read,
                    ' with no ambient adjustment, and the Units string is not consulted.
                    If (ConvertUnits = True) Then
                        ' Gauge units need the local ambient pressure at the begin point. Absolute
                        ' units use an offset of 0.
                        If (Not IsPressAbsolute(Units)) Then
                            ' This test uses the ID from the first lookup of this slot, so the
                            ' live offset applies only to slots that took the live branch above.
                            If (ID > 0) Then
                                p1 = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, ID, BEG_PIPE, 0, 0)
                            Else
                                ' From the file, the ambient pressure used for the gauge offset is
                                ' read as its own stored quantity. This call overwrites both ID
                                ' and p1 for slot i.
                                Call GetPipeIndexOrValueFromOutFile(Index, i, PipeAmbientPressureDropBegin, TimeStep, OraOut, ID, p1)
                            End If
                        Else
                            p1 = 0
                        End If
                        ' The source unit argument is left empty, and the per-pipe p1 carries the
                        ' gauge offset. For absolute target units p1 is 0, so the offset has no
                        ' part in the result.
                        TempArray(i) = ConvertPressure(TempSingle, "", Units, p1)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' Same flow as the begin-point minimum case, with MaxMinPipePress selector 2 and the
            ' ambient pressure taken from the pipe's end point, or from the stored end ambient
            ' value.
            Case PipeMinPressureMid
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' Selector 2 is specific to this case. Changing it changes which stored
                        ' pressure is reported, with no other check.
                        TempSingle = MaxMinPipePress(ID, 2, False, False)
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        If (Not IsPressAbsolute(Units)) Then
                            If (ID > 0) Then
                                ' Mid-pressure variants take their gauge offset from the end
                                ' point, not the midpoint.
                                p1 = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, ID, END_PIPE, 0, 0)
                            Else
                                Call GetPipeIndexOrValueFromOutFile(Index, i, PipeAmbientPressureDropEnd, TimeStep, OraOut, ID, p1)
                            End If
                        Else
                            p1 = 0
                        End If
                        TempArray(i) = ConvertPressure(TempSingle, "", Units, p1)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' The end-point minimum uses selector 7 and does not test IsPressAbsolute. It passes
            ' -1 for every target unit, gauge or absolute.
            Case PipeMinPressureEnd
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempSingle = MaxMinPipePress(ID, 7, False, False)
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        ' End variants pass -1 instead of a looked-up ambient pressure, so no
                        ' per-pipe ambient is fetched.
                        TempArray(i) = ConvertPressure(TempSingle, "", Units, -1)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' PipeMaxPressure mirrors the begin-point minimum case with selector 3, including the
            ' begin-point ambient offset for gauge units.
            Case PipeMaxPressure
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempSingle = MaxMinPipePress(ID, 3, False, False)
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        If (Not IsPressAbsolute(Units)) Then
                            If (ID > 0) Then
                                p1 = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, ID, BEG_PIPE, 0, 0)
                            Else
                                Call GetPipeIndexOrValueFromOutFile(Index, i, PipeAmbientPressureDropBegin, TimeStep, OraOut, ID, p1)
                            End If
                        Else
                            p1 = 0
                        End If
                        TempArray(i) = ConvertPressure(TempSingle, "", Units, p1)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' The mid-point maximum uses selector 4 and the end-point ambient offset, like the
            ' mid-point minimum case.
            Case PipeMaxPressureMid
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempSingle = MaxMinPipePress(ID, 4, False, False)
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        If (Not IsPressAbsolute(Units)) Then
                            If (ID > 0) Then
                                p1 = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, ID, END_PIPE, 0, 0)
                            Else
                                Call GetPipeIndexOrValueFromOutFile(Index, i, PipeAmbientPressureDropEnd, TimeStep, OraOut, ID, p1)
                            End If
                        Else
                            p1 = 0
                        End If
                        TempArray(i) = ConvertPressure(TempSingle, "", Units, p1)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' The end-point maximum uses selector 8 and, like the end-point minimum, passes -1
            ' regardless of whether Units is absolute.
            Case PipeMaxPressureEnd
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempSingle = MaxMinPipePress(ID, 8, False, False)
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        TempArray(i) = ConvertPressure(TempSingle, "", Units, -1)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' Live values use the gauge form of MaxMinPipePress only when Units is a known
            ' non-absolute unit. Unknown and absolute units get the plain value. Keep selector 5
            ' in step with PipeBegPressureGage below, which the file path reads back.
            Case 14
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The three branches differ only in the last argument to MaxMinPipePress,
                        ' which is True only for a recognized, non-absolute unit. UnitsExist is
                        ' tested first, so an unrecognized string never reaches IsPressAbsolute in
                        ' this live branch.
                        If (Not CommonStrings.UnitsExist(Units)) Then
                            TempSingle = MaxMinPipePress(ID, 5, False, False)
                        ElseIf (IsPressAbsolute(Units)) Then
                            TempSingle = MaxMinPipePress(ID, 5, False, False)
                        Else
                            TempSingle = MaxMinPipePress(ID, 5, False, True)
                        End If
                    Else
                        ' The stored value is taken as read. If the target turns out to be a gauge
                        ' unit, it is discarded below in favour of the stored gauge quantity.
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        ' The threshold test is strict, so a value exactly equal to the flag
                        ' threshold is treated as a marker and copied unconverted.
                        If (IsPressAbsolute(Units)) Then
                            ' In absolute units, values at or below the special-flag threshold are
                            ' marker codes. They are copied unconverted so they stay recognizable.
                            If (TempSingle > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                                TempArray(i) = ConvertPressure(TempSingle, "", Units, -1)
                            Else
                                TempArray(i) = TempSingle
                            End If
                        ElseIf (ID > 0) Then
                            ' Gauge values are converted from psig with a zero ambient offset,
                            ' because the gauge reference is already in the value.
                            TempArray(i) = ConvertPressure(TempSingle, "psig", Units, 0)
                        Else
                            ' In gauge units, the file path re-reads the stored gauge quantity
                            ' with file reading forced to True, regardless of OraOut. This
                            ' overwrites both ID and ActualP for slot i.
                            Call GetPipeIndexOrValueFromOutFile(Index, i, PipeBegPressureGage, TimeStep, True, ID, ActualP)
                            TempArray(i) = ConvertPressure(ActualP, "psig", Units, 0)
                        End If
                    Else
                        ' With ConvertUnits False, live values keep the form chosen above, which
                        ' may be gauge or plain depending on Units, and stored values are returned
                        ' as read.
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' Same rules as the case above, paired with selector 6 and PipeMaxPressureBeg for the
            ' file fallback.
            Case 15
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The same three-way choice as case 14, here with selector 6.
                        If (Not CommonStrings.UnitsExist(Units)) Then
                            TempSingle = MaxMinPipePress(ID, 6, False, False)
                        ElseIf (IsPressAbsolute(Units)) Then
                            TempSingle = MaxMinPipePress(ID, 6, False, False)
                        Else
                            TempSingle = MaxMinPipePress(ID, 6, False, True)
                        End If
                    Else
                        ' As in case 14, the stored value is only used directly for absolute
                        ' targets or when ConvertUnits is False.
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        If (IsPressAbsolute(Units)) Then
                            If (TempSingle > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                                TempArray(i) = ConvertPressure(TempSingle, "", Units, -1)
                            Else
                                TempArray(i) = TempSingle
                            End If
                        ElseIf (ID > 0) Then
                            TempArray(i) = ConvertPressure(TempSingle, "psig", Units, 0)
                        Else
                            ' Forced file read of the stored gauge value, again overwriting ID and
                            ' ActualP.
                            Call GetPipeIndexOrValueFromOutFile(Index, i, PipeMaxPressureBeg, TimeStep, True, ID, ActualP)
                            TempArray(i) = ConvertPressure(ActualP, "psig", Units, 0)
                        End If
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' This case never unit-converts. It returns the gauge value in internal units, and
            ' case 14 reads it back and converts it itself.
            Case PipeBegPressureGage
                ' Selector 5 with True as the last argument is the same call case 14 makes for
                ' gauge units. That keeps the live gauge value and the stored gauge value on the
                ' same basis.
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' Whatever Units holds, this value is never converted, so callers receive
                        ' internal units.
                        TempSingle = MaxMinPipePress(ID, 5, False, True)
                    Else
                        TempSingle = ActualP
                    End If
                    TempArray(i) = TempSingle
                Next i
            ' Also never converted. Case 15 relies on reading this raw value.
            Case PipeMaxPressureBeg
                ' Selector 6 with True pairs with case 15's gauge branch in the same way that
                ' PipeBegPressureGage pairs with case 14.
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempSingle = MaxMinPipePress(ID, 6, False, True)
                    Else
                        TempSingle = ActualP
                    End If
                    TempArray(i) = TempSingle
                Next i
            ' The psid factor is computed once from a unit value of 1.0. It is then shared by live
            ' and stored slots.
            Case PipeMaxPressureDrop
                If (ConvertUnits = True) Then
                    ' Converting 1.0 gives a scale factor that is applied to every pipe. This
                    ' relies on the psid conversion being a pure ratio with no offset. The -1
                    ' ambient argument keeps any gauge offset out of the factor.
                    ConversionFactor = ConvertPressure(1.0!, "psid", Units, -1)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The live drop comes from GetPipeInternalOutputVar with the literal code
                        ' 10 rather than a named constant. Unlike the specific-flow cases below,
                        ' it is not negated.
                        NS = GetPipeInternalOutputVar(ID, 10)
                        TempArray(i) = ConversionFactor * NS
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeMaxSpecificFlow
                If (ConvertUnits = True) Then
                    ' With an empty source unit, the factor is whatever ConvertPressure returns
                    ' for 1.0 from internal units. It is applied unchanged to every pipe.
                    ConversionFactor = ConvertPressure(1.0!, "", Units, -1)
                End If
                ' Example: an internal value of -2.5 is negated to 2.5, and with a factor F the
                ' slot receives 2.5F. Stored values are scaled without any negation.
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The internal value is negated before scaling. Keep this sign flip in
                        ' step with GetPipeInternalOutputVar.
                        NS = -GetPipeInternalOutputVar(ID, PipeMaxSpecificFlow)
                        TempArray(i) = ConversionFactor * NS
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' Same pattern as the maximum case: the factor comes from an empty source unit, the
            ' value is the negated internal PipeMinSpecificFlow, and stored values are scaled
            ' only.
            Case PipeMinSpecificFlow
                If (ConvertUnits = True) Then
                    ConversionFactor = ConvertPressure(1.0!, "", Units, -1)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        NS = -GetPipeInternalOutputVar(ID, PipeMinSpecificFlow)
                        TempArray(i) = ConversionFactor * NS
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' This case converts with the psid factor. Its live value is read under
            ' AutoDetectCount rather than under OutType, then negated.
            Case PipeAutoDetectSpecificFlow
                If (ConvertUnits = True) Then
                    ConversionFactor = ConvertPressure(1.0!, "psid", Units, -1)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        NS = -GetPipeInternalOutputVar(ID, AutoDetectCount)
                        TempArray(i) = ConversionFactor * NS
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' PipeSpecificFlow uses the psid factor and the negated internal value read under the
            ' same constant.
            Case PipeSpecificFlow
                If (ConvertUnits = True) Then
                    ConversionFactor = ConvertPressure(1.0!, "psid", Units, -1)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        NS = -GetPipeInternalOutputVar(ID, PipeSpecificFlow)
                        TempArray(i) = ConversionFactor * NS
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' Friction shares the empty-source factor of the specific-flow maximum and minimum
            ' cases and negates the internal PipeFriction value.
            Case PipeFriction
                If (ConvertUnits = True) Then
                    ConversionFactor = ConvertPressure(1.0!, "", Units, -1)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        NS = -GetPipeInternalOutputVar(ID, PipeFriction)
                        TempArray(i) = ConversionFactor * NS
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipePressureDrop
                If (ConvertUnits = True) Then
                    ConversionFactor = ConvertPressure(1.0!, "psid", Units, -1)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' Selectors 3 and 4 are the same ones the begin-point maximum and
                        ' mid-point maximum cases report. The drop here is therefore the
                        ' difference of those two values in internal units, before the psid
                        ' factor.
                        tMin = MaxMinPipePress(ID, 3, False, False)
                        tMax = MaxMinPipePress(ID, 4, False, False)
                        ' The drop is formed only when both pressures lie above the special-flag
                        ' threshold. Otherwise the TEXT marker is used in place of a number.
                        ' Example: 50 − 45 = 5 psid.
                        If (tMin > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True) And tMax > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            NS = tMin - tMax
                        Else
                            NS = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                        End If
                        TempArray(i) = ConversionFactor * NS
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' Slope takes the same two pressures as the drop case but uses the psi-per-foot factor
            ' and divides by the total length.
            Case PipeSlope
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_psiaPerFt(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        tMin = MaxMinPipePress(ID, 3, False, False)
                        tMax = MaxMinPipePress(ID, 4, False, False)
                        If (tMin > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True) And tMax > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            ' Slope is pressure drop per foot, for example (50 − 45) / 100 ft =
                            ' 0.05 psi/ft. A LengthTotalFeet of 0 makes this floating-point
                            ' division give infinity or NaN rather than raise an error.
                            NS = (tMin - tMax) / PipeObj(ID).LengthTotalFeet
                        Else
                            NS = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                        End If
                        TempArray(i) = ConversionFactor * NS
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' The psi-per-foot factor is computed once. The length division happens per pipe, so
            ' pipes of different lengths are scaled correctly.
            Case PipeHydraulicGradeCont
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_psiaPerFt(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        NS = -GetPipeInternalOutputVar(ID, PipeHydraulicGradeCont)
                        ' The gradient is the negated internal value divided by length, for
                        ' example 4 psi over 200 ft = 0.02 psi/ft.
                        TempArray(i) = ConversionFactor * NS / PipeObj(ID).LengthTotalFeet
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' The live value reads the internal quantity stored under PipeSpecificFlow, negated,
            ' divided by length and scaled per foot. For a 300 ft pipe it equals that internal
            ' quantity divided by 300 before the factor.
            Case PipeHydraulicGradeMax
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_psiaPerFt(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        NS = -GetPipeInternalOutputVar(ID, PipeSpecificFlow)
                        TempArray(i) = ConversionFactor * NS / PipeObj(ID).LengthTotalFeet
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' No ConversionFactor is used. Each temperature is converted absolutely through
            ' ConvertTemperature with an empty source unit, and only when ConvertUnits is True.
            Case PipeTempBeg
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' Pipes whose temperature is fixed by solution status report the TEXT
                        ' marker. At the begin point this applies to Velocity_Density or
                        ' Diverging_Density status. The end and mid cases below apply the same
                        ' rule to their own statuses.
                        If (PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Velocity_Density Or PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Diverging_Density) Then
                            TempSingle = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                        Else
                            ' The begin-point static temperature comes from
                            ' TemperatureStaticInPipe. The stagnation cases below read
                            ' OutputTemperatureStag instead.
                            TempSingle = TemperatureStaticInPipe(ID, BEG_PIPE)
                        End If
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        TempArray(i) = ConvertTemperature(TempSingle, "", Units)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' The end-point static temperature follows the begin case except for the status pair
            ' that blocks it.
            Case PipeTempEnd
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' At the end point, Velocity_Density or Converging_Density status gives
                        ' the TEXT marker.
                        If (PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Velocity_Density Or PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Converging_Density) Then
                            TempSingle = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                        Else
                            TempSingle = TemperatureStaticInPipe(ID, END_PIPE)
                        End If
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        TempArray(i) = ConvertTemperature(TempSingle, "", Units)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' The mid-point static temperature is read directly at MID_PIPE rather than averaged
            ' from the two ends.
            Case PipeTempMid
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' At the midpoint, any of the three known-temperature statuses gives the
                        ' TEXT marker.
                        If (PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Velocity_Density Or PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Diverging_Density Or PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Converging_Density) Then
                            TempSingle = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                        Else
                            TempSingle = TemperatureStaticInPipe(ID, MID_PIPE)
                        End If
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        TempArray(i) = ConvertTemperature(TempSingle, "", Units)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' Case 35 reports stagnation temperature at FROM_POINT, case 36 at TO_POINT, and case
            ' 37 their mean. Each uses the same status rules as the static begin, end and mid
            ' cases.
            Case 35
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Velocity_Density Or PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Diverging_Density) Then
                            TempSingle = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                        Else
                            TempSingle = PipeObj(ID).OutputTemperatureStag(FROM_POINT)
                        End If
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        TempArray(i) = ConvertTemperature(TempSingle, "", Units)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' TO_POINT stagnation temperature, blocked by the Velocity_Density and
            ' Converging_Density statuses, as in the static end-point case.
            Case 36
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Velocity_Density Or PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Converging_Density) Then
                            TempSingle = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                        Else
                            TempSingle = PipeObj(ID).OutputTemperatureStag(TO_POINT)
                        End If
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        TempArray(i) = ConvertTemperature(TempSingle, "", Units)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            Case 37
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Velocity_Density Or PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Diverging_Density Or PipeObj(ID).SolutionStatus = PSS_Known_Temperature_Converging_Density) Then
                            TempSingle = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                        Else
                            ' Mean of the two stagnation temperatures, for example 0.5 × (540 +
                            ' 560) = 550 before conversion.
                            TempSingle = 0.5 * (PipeObj(ID).OutputTemperatureStag(FROM_POINT) + PipeObj(ID).OutputTemperatureStag(TO_POINT))
                        End If
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        TempArray(i) = ConvertTemperature(TempSingle, "", Units)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' With ConvertUnits False, the live branch returns FROM minus TO in internal units.
            ' The stored branch then multiplies by the factor of 1 set before the Select.
            Case PipeTempMin
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            If (ConvertUnits = True) Then
                                ' Each end is converted before subtracting, so any offset in the
                                ' target scale cancels. For example, 600 R and 560 R become 140.33
                                ' °F and 100.33 °F, a difference of 40 °F.
                                TempDouble = ConvertTemperature(.OutputTemperatureStag(TO_POINT), "", Units)
                                TempArray(i) = ConvertTemperature(.OutputTemperatureStag(FROM_POINT), "", Units) - TempDouble
                            Else
                                TempArray(i) = .OutputTemperatureStag(FROM_POINT) - .OutputTemperatureStag(TO_POINT)
                            End If
                        End With
                    Else
                        ' The delta factor is fetched again on every stored slot, which gives the
                        ' same value each time because Units does not change within a call.
                        If (ConvertUnits = True) Then
                            ' Stored values are already differences, so they take a pure
                            ' delta-Rankine scale factor rather than an absolute temperature
                            ' conversion.
                            ConversionFactor = Convert_From_DeltaRankine(Units)
                        End If
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' Static temperature difference, built the same way from OutputTemperatureStatic.
            ' Example: 620 R and 600 R give 20 in any degree scale whose step equals one rankine.
            Case PipeTempMinStatic
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            If (ConvertUnits = True) Then
                                ' Same rule as the stagnation difference: convert each static
                                ' temperature first, then subtract.
                                TempDouble = ConvertTemperature(.OutputTemperatureStatic(TO_POINT), "", Units)
                                TempArray(i) = ConvertTemperature(.OutputTemperatureStatic(FROM_POINT), "", Units) - TempDouble
                            Else
                                TempArray(i) = .OutputTemperatureStatic(FROM_POINT) - .OutputTemperatureStatic(TO_POINT)
                            End If
                        End With
                    Else
                        If (ConvertUnits = True) Then
                            ConversionFactor = Convert_From_DeltaRankine(Units)
                        End If
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' The live value is whatever EnthalpyInPipe returns at the begin point, scaled by the
            ' Btu/lbm factor. No difference between two points is taken here.
            Case PipeHeatLoss
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_lbm(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * EnthalpyInPipe(ID, BEG_PIPE)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' Same as the begin-point case, with EnthalpyInPipe evaluated at MID_PIPE.
            Case PipeHeatLossMid
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_lbm(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * EnthalpyInPipe(ID, MID_PIPE)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' Same as the begin-point case, with EnthalpyInPipe evaluated at END_PIPE.
            Case PipeHeatLossEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_lbm(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * EnthalpyInPipe(ID, END_PIPE)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' These stagnation variants read the stored OutputEnthalpyStag values at FROM_POINT or
            ' TO_POINT rather than calling EnthalpyInPipe.
            Case PipeHLossBeg
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_lbm(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * PipeObj(ID).OutputEnthalpyStag(FROM_POINT)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeHLossEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_lbm(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * PipeObj(ID).OutputEnthalpyStag(TO_POINT)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeHLossCont
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_lbm(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' Mean of the two stagnation enthalpies, for example 0.5 × (500 + 520) =
                        ' 510 before scaling.
                        TempArray(i) = ConversionFactor * 0.5 * (PipeObj(ID).OutputEnthalpyStag(FROM_POINT) + PipeObj(ID).OutputEnthalpyStag(TO_POINT))
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' Example: FROM 520 and TO 500 Btu/lbm give (500 − 520)F = −20F, which the next step
            ' turns into 20F. Stored values are scaled with no sign change.
            Case PipeHLossDiff
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_lbm(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The sign flip makes the reported value FROM minus TO.
                        TempArray(i) = ConversionFactor * (PipeObj(ID).OutputEnthalpyStag(TO_POINT) - PipeObj(ID).OutputEnthalpyStag(FROM_POINT))
                        TempArray(i) = -TempArray(i)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' All three static density cases pass the same fixed third argument to
            ' DensityStaticInPipe and scale by the lbm/ft³ factor.
            Case PipeDensity
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_lbm_ft3(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * DensityStaticInPipe(ID, BEG_PIPE, -1.0E+20)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeDensityEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_lbm_ft3(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * DensityStaticInPipe(ID, END_PIPE, -1.0E+20)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeDensityMid
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_lbm_ft3(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * DensityStaticInPipe(ID, MID_PIPE, -1.0E+20)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' Stagnation densities come from DensityStagnationInPipe, which takes only the pipe
            ' and location.
            Case PipeDensityBegTot
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_lbm_ft3(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * DensityStagnationInPipe(ID, BEG_PIPE)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeDensityEndTot
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_lbm_ft3(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * DensityStagnationInPipe(ID, END_PIPE)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeDensityMidTot
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_lbm_ft3(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * DensityStagnationInPipe(ID, MID_PIPE)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' The value is the result of mu for this pipe at the begin point's static temperature
            ' and pressure, scaled by the lbm/(ft·s) factor.
            Case PipeViscosity
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_lbm_p_sec_ft(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * mu(ID, TemperatureStaticInPipe(ID, BEG_PIPE), PressureStaticInPipe(ID, BEG_PIPE))
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' Same as the begin-point case, with temperature and pressure both taken at END_PIPE.
            Case PipeViscosityEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_lbm_p_sec_ft(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * mu(ID, TemperatureStaticInPipe(ID, END_PIPE), PressureStaticInPipe(ID, END_PIPE))
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeViscosityCont
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_lbm_p_sec_ft(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        tMin = mu(ID, TemperatureStaticInPipe(ID, BEG_PIPE), PressureStaticInPipe(ID, BEG_PIPE))
                        tMax = mu(ID, TemperatureStaticInPipe(ID, END_PIPE), PressureStaticInPipe(ID, END_PIPE))
                        ' Mean of the begin and end viscosities, each evaluated at its own static
                        ' temperature and pressure.
                        TempArray(i) = ConversionFactor * 0.5 * (tMin + tMax)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If

                Next i
            ' The Btu/(hr·ft·R) factor is computed before the loop even when heat transfer is not
            ' modeled. In that case live slots receive ZEROCODE and never use the factor.
            Case PipeThermalCondBeg
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_hr_ft_R(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' Without heat transfer, this property is reported as the ZEROCODE marker.
                        If (IsHeatTransferModeled()) Then
                            ' The value is what kt returns at the begin point's static temperature
                            ' and pressure, scaled.
                            TempArray(i) = ConversionFactor * kt(ID, TemperatureStaticInPipe(ID, BEG_PIPE), PressureStaticInPipe(ID, BEG_PIPE))
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        ' Stored values at or below the special-flag threshold are marker codes.
                        ' They are copied unscaled so the marker survives.
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            ' Same as the begin-point conductivity with END_PIPE state. The ZEROCODE and marker
            ' rules are identical.
            Case PipeThermalCondEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_hr_ft_R(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (IsHeatTransferModeled()) Then
                            TempArray(i) = ConversionFactor * kt(ID, TemperatureStaticInPipe(ID, END_PIPE), PressureStaticInPipe(ID, END_PIPE))
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            ' Mid-point conductivity is evaluated at MID_PIPE state, not averaged from the two
            ' ends.
            Case PipeThermalCondMid
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_hr_ft_R(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (IsHeatTransferModeled()) Then
                            TempArray(i) = ConversionFactor * kt(ID, TemperatureStaticInPipe(ID, MID_PIPE), PressureStaticInPipe(ID, MID_PIPE))
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            ' The specific heat cases follow the conductivity pattern exactly, with CP_Arrow in
            ' place of kt and the Btu/(lbm·R) factor.
            Case PipeCPBeg
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_lbm_R(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (IsHeatTransferModeled()) Then
                            TempArray(i) = ConversionFactor * CP_Arrow(ID, TemperatureStaticInPipe(ID, BEG_PIPE), PressureStaticInPipe(ID, BEG_PIPE))
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            Case PipeCPEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_lbm_R(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (IsHeatTransferModeled()) Then
                            TempArray(i) = ConversionFactor * CP_Arrow(ID, TemperatureStaticInPipe(ID, END_PIPE), PressureStaticInPipe(ID, END_PIPE))
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            Case PipeCPMid
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_lbm_R(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (IsHeatTransferModeled()) Then
                            TempArray(i) = ConversionFactor * CP_Arrow(ID, TemperatureStaticInPipe(ID, MID_PIPE), PressureStaticInPipe(ID, MID_PIPE))
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            ' CalcPipeHeatRate supplies the live value directly. The flux case below divides the
            ' same call's result by the heat-transfer area.
            Case PipeHeatRate
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_s(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (IsHeatTransferModeled()) Then
                            ' Without heat transfer, the heat rate is reported as ZEROCODE. Stored
                            ' markers below are passed through unscaled.
                            TempValue = CalcPipeHeatRate(ID)
                            ' The factor multiplies the raw CalcPipeHeatRate result with no
                            ' threshold test. Only stored values are screened for markers.
                            TempArray(i) = ConversionFactor * TempValue
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            ' The Btu/(s·ft²) factor is applied after the division, so the area term stays in
            ' feet.
            Case PipeHeatFlux
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_s_ft2(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (IsHeatTransferModeled()) Then
                            With PipeObj(ID)
                                ' Flux is heat rate over heat-transfer area, for example 10 Btu/s
                                ' / (100 ft × 1 ft × 1.0) = 0.1 Btu/s-ft². A zero length,
                                ' perimeter or HTAreaRatio gives infinity or NaN.
                                TempValue = CalcPipeHeatRate(ID) / (.LengthTotalFeet * .Perimeter(diaChangeEnum.diaSolverReduced) * .HTAreaRatio)
                            End With
                            TempArray(i) = ConversionFactor * TempValue
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            ' Heat transfer models 0 and 1 report fluid stagnation temperatures for both the plain
            ' and CODE types. Models 2 and 5 read the PipeWallHT array for plain types and the
            ' outer surface for CODE types. Models 3 and 4 report ZEROCODE. Any other model leaves
            ' TempArray(i) as it was.
            Case PipeTemperaturePipeBegin, PipeTemperaturePipeEnd, PipeTemperaturePipeMid, PipeTemperaturePipeBeginCODE, PipeTemperaturePipeEndCODE, PipeTemperaturePipeMidCODE
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            Select Case .HeatTransferModel
                                Case 0, 1
                                    ' Models 0 and 1 treat each CODE type exactly like its plain
                                    ' type. Example for the mid types: FROM 600 and TO 620 give
                                    ' 0.5 × (600 + 620) = 610 before conversion.
                                    If (OutType = PipeTemperaturePipeBegin Or OutType = PipeTemperaturePipeBeginCODE) Then
                                        Select Case PipeObj(ID).SolutionStatus
                                            Case PSS_Known_Temperature_Velocity_Density, PSS_Known_Temperature_Diverging_Density
                                                TempDouble = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                                            Case Else
                                                TempDouble = .OutputTemperatureStag(FROM_POINT)
                                        End Select
                                    ElseIf (OutType = PipeTemperaturePipeEnd Or OutType = PipeTemperaturePipeEndCODE) Then
                                        Select Case PipeObj(ID).SolutionStatus
                                            Case PSS_Known_Temperature_Velocity_Density, PSS_Known_Temperature_Converging_Density
                                                TempDouble = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                                            Case Else
                                                TempDouble = .OutputTemperatureStag(TO_POINT)
                                        End Select
                                    ElseIf (OutType = PipeTemperaturePipeMid Or OutType = PipeTemperaturePipeMidCODE) Then
                                        Select Case PipeObj(ID).SolutionStatus
                                            Case PSS_Known_Temperature_Velocity_Density, PSS_Known_Temperature_Converging_Density, PSS_Known_Temperature_Diverging_Density
                                                TempDouble = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                                            Case Else
                                                tMin = .OutputTemperatureStag(FROM_POINT)
                                                tMax = .OutputTemperatureStag(TO_POINT)
                                                TempDouble = 0.5 * (tMin + tMax)
                                        End Select
                                    End If
                                    ' Models 0 and 1 skip the negative-value test that models 2
                                    ' and 5 apply below. A TEXT marker chosen above is passed to
                                    ' ConvertTemperature when ConvertUnits is True.
                                    If (ConvertUnits = True) Then
                                        TempArray(i) = ConvertTemperature(TempDouble, "", Units)
                                    Else
                                        TempArray(i) = TempDouble
                                    End If

                                ' The plain types read row 1 of PipeWallHT at section 0 or at
                                ' NumSections. The CODE types call GetOuterSurfaceTemp at BEG_PIPE
                                ' or END_PIPE. The status rules match the fluid temperature cases.
                                Case 2, 5
                                    If (OutType = PipeTemperaturePipeBegin) Then
                                        Select Case PipeObj(ID).SolutionStatus
                                            Case PSS_Known_Temperature_Velocity_Density, PSS_Known_Temperature_Diverging_Density
                                                TempDouble = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                                            Case Else
                                                ' PipeWallHT sections run from index 0 at the begin
                                                ' point to NumSections at the end point.
                                                TempDouble = .PipeWallHT(1, 0)
                                        End Select
                                    ElseIf (OutType = PipeTemperaturePipeEnd) Then
                                        Select Case PipeObj(ID).SolutionStatus
                                            Case PSS_Known_Temperature_Velocity_Density, PSS_Known_Temperature_Converging_Density
                                                TempDouble = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                                            Case Else
                                                TempDouble = .PipeWallHT(1, .PipeWallHT.NumSections)
                                        End Select
                                    ElseIf (OutType = PipeTemperaturePipeMid) Then
                                        Select Case PipeObj(ID).SolutionStatus
                                            Case PSS_Known_Temperature_Velocity_Density, PSS_Known_Temperature_Converging_Density, PSS_Known_Temperature_Diverging_Density
                                                TempDouble = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                                            Case Else
                                                tMin = .PipeWallHT(1, 0)
                                                tMax = .PipeWallHT(1, .PipeWallHT.NumSections)
                                                ' Example: section values of 580 and 600 give 0.5 ×
                                                ' (580 + 600) = 590. The interior sections are not
                                                ' used.
                                                TempDouble = 0.5 * (tMin + tMax)
                                        End Select
                                    ElseIf (OutType = PipeTemperaturePipeBeginCODE) Then
                                        Select Case PipeObj(ID).SolutionStatus
                                            Case PSS_Known_Temperature_Velocity_Density, PSS_Known_Temperature_Diverging_Density
                                                TempDouble = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                                            Case Else
                                                TempDouble = GetOuterSurfaceTemp(ID, BEG_PIPE)
                                        End Select
                                    ElseIf (OutType = PipeTemperaturePipeEndCODE) Then
                                        Select Case PipeObj(ID).SolutionStatus
                                            Case PSS_Known_Temperature_Velocity_Density, PSS_Known_Temperature_Converging_Density
                                                TempDouble = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                                            Case Else
                                                TempDouble = GetOuterSurfaceTemp(ID, END_PIPE)
                                        End Select
                                    ElseIf (OutType = PipeTemperaturePipeMidCODE) Then
                                        Select Case PipeObj(ID).SolutionStatus
                                            Case PSS_Known_Temperature_Velocity_Density, PSS_Known_Temperature_Converging_Density, PSS_Known_Temperature_Diverging_Density
                                                TempDouble = GetSpecialOutputFlags(SPECIALFLAG_TEXT, False)
                                            Case Else
                                                ' The mid outer-surface temperature is the mean of
                                                ' the begin and end outer-surface values.
                                                TempDouble = GetOuterSurfaceTemp(ID, BEG_PIPE)
                                                TempDouble = TempDouble + GetOuterSurfaceTemp(ID, END_PIPE)
                                                TempDouble = 0.5 * TempDouble
                                        End Select
                                    End If
                                    ' A negative result is reported as ZEROCODE instead of being
                                    ' converted.
                                    If (TempDouble < 0) Then
                                        TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                                    ElseIf (ConvertUnits = True) Then
                                        TempArray(i) = ConvertTemperature(TempDouble, "", Units)
                                    Else
                                        TempArray(i) = TempDouble
                                    End If

                                ' Models 3 and 4 write ZEROCODE before SolutionStatus or
                                ' ConvertUnits are looked at.
                                Case 3, 4
                                    TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                            End Select
                        End With
                    Else
                        ' Stored temperatures above the threshold are converted to Units. Markers
                        ' pass through unchanged.
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConvertTemperature(ActualP, "", Units)
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            ' The begin sonic speed is scaled by the same ft/s factor used for velocities.
            Case PipeSpeedOfSoundBeg
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_FPS(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            ' The begin sonic speed uses the static state at the begin point with
                            ' the FROM-point gas properties.
                            TempArray(i) = ConversionFactor * a_sonic(ID, TemperatureStaticInPipe(ID, BEG_PIPE), PressureStaticInPipe(ID, BEG_PIPE), .OutputZ(FROM_POINT), .OutputGamma(FROM_POINT), .OutputRg(FROM_POINT))
                        End With
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' The end sonic speed pairs END_PIPE static state with TO_POINT gas properties.
            Case PipeSpeedOfSoundEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_FPS(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            TempArray(i) = ConversionFactor * a_sonic(ID, TemperatureStaticInPipe(ID, END_PIPE), PressureStaticInPipe(ID, END_PIPE), .OutputZ(TO_POINT), .OutputGamma(TO_POINT), .OutputRg(TO_POINT))
                        End With
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeSpeedOfSoundMid
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_FPS(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            ' The mid sonic speed is the mean of the begin and end values. Each
                            ' uses its own end's Z, gamma and Rg.
                            tMin = a_sonic(ID, TemperatureStaticInPipe(ID, BEG_PIPE), PressureStaticInPipe(ID, BEG_PIPE), .OutputZ(FROM_POINT), .OutputGamma(FROM_POINT), .OutputRg(FROM_POINT))
                            tMax = a_sonic(ID, TemperatureStaticInPipe(ID, END_PIPE), PressureStaticInPipe(ID, END_PIPE), .OutputZ(TO_POINT), .OutputGamma(TO_POINT), .OutputRg(TO_POINT))
                        End With
                        ' Example: 1100 and 1080 ft/s give 0.5 × (1100 + 1080) = 1090 before
                        ' scaling.
                        TempArray(i) = ConversionFactor * 0.5 * (tMin + tMax)
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeHeatAddBeg, PipeHeatAddEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_s(Units)
                End If
                ' The begin and end types share one loop. They differ only in whether
                ' OutputEnthalpyStag is read at FROM_POINT or TO_POINT.
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (IsHeatTransferModeled()) Then
                            With PipeObj(ID)
                                If (OutType = PipeHeatAddBeg) Then
                                    With PipeObj(ID)
                                        ' Heat added is mass flow times stagnation enthalpy, for
                                        ' example 2 lbm/s × 500 Btu/lbm = 1000 Btu/s.
                                        TempValue = .OutputFlowPipe * .OutputEnthalpyStag(FROM_POINT)
                                    End With
                                Else
                                    With PipeObj(ID)
                                        TempValue = .OutputFlowPipe * .OutputEnthalpyStag(TO_POINT)
                                    End With

                                End If

                                ' The product is scaled by the Btu/s factor. Mass flow and
                                ' enthalpy are both internal values, so their product is in Btu/s.
                                TempArray(i) = ConversionFactor * TempValue
                            End With
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            ' The Btu/(hr·ft²·R) factor is set before the loop and shared by live coefficients and
            ' stored values.
            Case PipeOverallHTCoeff
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_hr_ft2_R(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (IsHeatTransferModeled()) Then
                            With PipeObj(ID)
                                tMin = .OutputPipeTemperature(FROM_POINT)
                                tMax = .OutputPipeTemperature(TO_POINT)
                                TempValue = .AmbientTemperatureDegR
                                TempDouble = GetLogMeanTemperature(tMin, tMax, TempValue)

                                ' Only models 2 and 5 compute a film coefficient.
                                ' NusseltCorrelation 1 evaluates it at Avg_D of the stagnation
                                ' temperatures, and other correlations use the mid static
                                ' temperature. All other models report 0.
                                If (.HeatTransferModel = 2 Or .HeatTransferModel = 5) Then
                                    ' NusseltCorrelation is read once per pipe here. It chooses
                                    ' the temperature argument only, and the mid static pressure
                                    ' is passed in both branches.
                                    Select Case NusseltCorrelation
                                        Case 1
                                            TempValue = hc_internal(ID, .OutputFlowPipe, CommonNumbers.Avg_D(.OutputTemperatureStag(FROM_POINT), .OutputTemperatureStag(TO_POINT)), PressureStaticInPipe(ID, MID_PIPE))
                                        Case Else
                                            TempValue = hc_internal(ID, .OutputFlowPipe, TemperatureStaticInPipe(ID, MID_PIPE), PressureStaticInPipe(ID, MID_PIPE))
                                    End Select
                                Else
                                    ' A zero here passes the non-negative test below, so models
                                    ' other than 2 and 5 report 0 × factor = 0 rather than
                                    ' ZEROCODE.
                                    TempValue = 0
                                End If

                            End With
                            ' A negative coefficient is reported as ZEROCODE.
                            If (TempValue >= 0) Then
                                TempArray(i) = ConversionFactor * TempValue
                            Else
                                TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                            End If
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            Case PipeUWetted
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Btu_p_hr_ft2_R(Units)
                End If

                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (IsHeatTransferModeled()) Then
                            With PipeObj(ID)
                                ' Only heat transfer model 2 yields a whole-pipe U value here.
                                ' Model 5 and all others report ZEROCODE.
                                If (.HeatTransferModel = 2) Then
                                    ' U_Overall_WholePipe is scaled by the same factor as the film
                                    ' coefficient case.
                                    TempArray(i) = ConversionFactor * U_Overall_WholePipe(ID)
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                                End If
                            End With
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            Case PipeMachNumberBegin
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The Mach number is dimensionless and is never scaled.
                        TempArray(i) = PipeObj(ID).OutputMachNumber(FROM_POINT)
                    Else
                        ' Stored Mach numbers are copied as read, with no factor and no marker
                        ' test.
                        TempArray(i) = ActualP
                    End If
                Next i
            Case PipeMachNumberEnd
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = PipeObj(ID).OutputMachNumber(TO_POINT)
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' Example: FROM 0.3 and TO 0.5 give 0.5 × (0.3 + 0.5) = 0.4.
            Case PipeMachNumberMid
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The mid Mach number is the mean of the FROM and TO values.
                        TempArray(i) = 0.5 * (PipeObj(ID).OutputMachNumber(FROM_POINT) + PipeObj(ID).OutputMachNumber(TO_POINT))
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' The Fanning value is the f_factor result alone, with no length-to-diameter term and
            ' no unit conversion. Flow is passed with its sign, unlike the Reynolds cases below.
            Case PipeFanningBeg
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' Zero flow reports 0 without evaluating f_factor.
                        If (PipeObj(ID).OutputFlowPipe <> 0) Then
                            With PipeObj(ID)
                                ' The Reynolds number passed in is computed at the mid-point
                                ' static temperature and pressure with signed flow. The remaining
                                ' arguments are fixed for every pipe.
                                TempArray(i) = f_factor(ID, .OutputFlowPipe, Re_Arrow(ID, .OutputFlowPipe, TemperatureStaticInPipe(ID, MID_PIPE), PressureStaticInPipe(ID, MID_PIPE), False, False, 0, 0, 0, 0), False, -1, True)
                            End With
                        Else
                            TempArray(i) = 0
                        End If
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            Case PipeReynoldsBegin
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            ' Absolute flow keeps the Reynolds number positive in pipes with
                            ' reversed flow.
                            TempArray(i) = Re_Arrow(ID, Math.Abs(.OutputFlowPipe), TemperatureStaticInPipe(ID, BEG_PIPE), PressureStaticInPipe(ID, BEG_PIPE), False, False, 0, 0, 0, 0)
                        End With
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' Same as the begin-point Reynolds number with END_PIPE state. The result is
            ' dimensionless and never scaled.
            Case PipeReynoldsEnd
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            TempArray(i) = Re_Arrow(ID, Math.Abs(.OutputFlowPipe), TemperatureStaticInPipe(ID, END_PIPE), PressureStaticInPipe(ID, END_PIPE), False, False, 0, 0, 0, 0)
                        End With
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' The mid Reynolds number uses MID_PIPE state directly rather than a mean of the ends.
            Case PipeReynoldsMid
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            TempArray(i) = Re_Arrow(ID, Math.Abs(.OutputFlowPipe), TemperatureStaticInPipe(ID, MID_PIPE), PressureStaticInPipe(ID, MID_PIPE), False, False, 0, 0, 0, 0)
                        End With
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' Compressibility is dimensionless. Live and stored values are both copied unscaled.
            Case PipeCompressibilityBegin
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = PipeObj(ID).OutputZ(FROM_POINT)
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            Case PipeCompressibilityEnd
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = PipeObj(ID).OutputZ(TO_POINT)
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' Example: FROM 0.92 and TO 0.96 give 0.94.
            Case PipeCompressibilityMid
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The mid compressibility is the mean of the FROM and TO values.
                        TempArray(i) = 0.5 * (PipeObj(ID).OutputZ(FROM_POINT) + PipeObj(ID).OutputZ(TO_POINT))
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' The ratio of specific heats is dimensionless and never scaled.
            Case PipeRatioOfSpecificHeatsBegin
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = PipeObj(ID).OutputGamma(FROM_POINT)
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            Case PipeRatioOfSpecificHeatsEnd
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = PipeObj(ID).OutputGamma(TO_POINT)
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' Example: FROM 1.40 and TO 1.30 give 0.5 × (1.40 + 1.30) = 1.35.
            Case PipeRatioOfSpecificHeatsMid
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The mid ratio of specific heats is the mean of the FROM and TO values.
                        TempArray(i) = 0.5 * (PipeObj(ID).OutputGamma(FROM_POINT) + PipeObj(ID).OutputGamma(TO_POINT))
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            Case PipeFrictionFactorBegin
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            If (.OutputFlowPipe <> 0) Then
                                ' Friction is expressed as a loss coefficient f·L/D, for example
                                ' 0.02 × 100 ft / 0.5 ft = 4. It uses the solver-reduced diameter.
                                TempArray(i) = f_factor(ID, .OutputFlowPipe, Re_Arrow(ID, .OutputFlowPipe, TemperatureStaticInPipe(ID, MID_PIPE), PressureStaticInPipe(ID, MID_PIPE), False, False, 0, 0, 0, 0), False, -1, True) * (.LengthTotalFeet / .IDFeet(diaChangeEnum.diaSolverReduced))
                            Else
                                TempArray(i) = 0
                            End If
                        End With
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' The K factor is dimensionless and is returned with no conversion in both branches.
            Case PipeKFactor
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (PipeObj(ID).OutputFlowPipe <> 0) Then
                            ' Zero flow reports 0 instead of evaluating the K factor.
                            TempArray(i) = GetPipeKFactor(ID, -1.2201901E+20!)
                        Else
                            TempArray(i) = 0
                        End If
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            Case PipeFrictionAndKFactorBeg
                For i = StartIndex To EndIndex
                    ' The stored friction coefficient is read under PipeFrictionFactorBegin rather
                    ' than OutType. The ID this call returns decides between the live branch and
                    ' the file branch.
                    Call GetPipeIndexOrValueFromOutFile(Index, i, PipeFrictionFactorBegin, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            If (.OutputFlowPipe <> 0) Then
                                ' The total loss coefficient is f·L/D plus the pipe K factor.
                                TempArray(i) = f_factor(ID, .OutputFlowPipe, Re_Arrow(ID, .OutputFlowPipe, TemperatureStaticInPipe(ID, MID_PIPE), PressureStaticInPipe(ID, MID_PIPE), False, False, 0, 0, 0, 0), False, -1, True) * (.LengthTotalFeet / .IDFeet(diaChangeEnum.diaSolverReduced)) + GetPipeKFactor(ID, -1.2201901E+20!)
                            Else
                                TempArray(i) = 0
                            End If
                        End With
                    Else
                        ' ActualP is saved before the second lookup overwrites it. The stored
                        ' friction and K values are then summed, for example 4 + 1.5 = 5.5.
                        TempSingle = ActualP
                        Call GetPipeIndexOrValueFromOutFile(Index, i, PipeKFactor, TimeStep, OraOut, ID, ActualP)
                        TempArray(i) = TempSingle + ActualP
                    End If
                Next i
            ' Length is scaled from feet by a factor computed once. Stored lengths take the same
            ' factor.
            Case PipeLength
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Feet(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * PipeObj(ID).LengthTotalFeet
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' GetTrueInput affects only the live branch. Stored diameters are scaled as read,
            ' whatever GetTrueInput says.
            Case PipeDiameterBeg
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Feet(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' GetTrueInput selects the diameter as entered instead of the
                        ' solver-reduced one.
                        If (GetTrueInput = True) Then
                            TempArray(i) = ConversionFactor * PipeObj(ID).IDFeet(diaChangeEnum.diaInput)
                        Else
                            TempArray(i) = ConversionFactor * PipeObj(ID).IDFeet(diaChangeEnum.diaSolverReduced)
                        End If
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeAreaBeg
                ' If Units is not a recognized unit, the factor comes from preferred unit slot 1
                ' instead.
                If (CommonStrings.UnitsExist(Units) = True) Then
                    ' The PreferredUnits(1) fallback changes only the factor. The Units string
                    ' itself is left as passed, so a caller labelling the column from Units sees
                    ' its own string.
                    If (ConvertUnits = True) Then
                        ConversionFactor = Convert_From_Feet_Squared(Units)
                    End If
                Else
                    If (ConvertUnits = True) Then
                        ConversionFactor = Convert_From_Feet_Squared(ParameterData.PreferredUnits(1))
                    End If
                End If

                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' GetTrueInput selects the area as entered instead of the solver-reduced
                        ' one.
                        If (GetTrueInput = True) Then
                            TempArray(i) = ConversionFactor * PipeObj(ID).Area(diaChangeEnum.diaInput)
                        Else
                            TempArray(i) = ConversionFactor * PipeObj(ID).Area(diaChangeEnum.diaSolverReduced)
                        End If
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' A temperature case with no ConversionFactor: live values are converted per slot
            ' through ConvertTemperature when ConvertUnits is True.
            Case PipeBeginAmbientTemp
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' Only heat transfer models 2 and 5 carry an ambient temperature here.
                        ' Other models get ZEROCODE.
                        If (PipeObj(ID).HeatTransferModel = 2 Or PipeObj(ID).HeatTransferModel = 5) Then
                            If (ConvertUnits = True) Then
                                TempArray(i) = ConvertTemperature(PipeObj(ID).AmbientTemperatureDegR, "", Units)
                            Else
                                TempArray(i) = PipeObj(ID).AmbientTemperatureDegR
                            End If
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            ' Stored ambient temperatures above the threshold are converted here
                            ' without consulting ConvertUnits.
                            TempArray(i) = ConvertTemperature(ActualP, "", Units)
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            Case PipeCostSpecificFlow
                If (ConvertUnits = True) Then
                    ' Starts at 1. A cost data type that is neither engineering nor monetary keeps
                    ' this factor.
                    ConversionFactor = 1.0!
                End If
                ' CostCategory is declared inside this case and serves only as the object type
                ' passed to GetOutputParameterOrder.
                Dim CostCategory As COMPDATA.objtypesEnum
                ' Engineering costs use the optimizer's conversion for cost type 1. Monetary costs
                ' convert from US dollars.
                If (Optimization.CostSettings.CostDataType = optobjCategoryEnum.optobjCatEngineering) Then
                    If (ConvertUnits = True) Then
                        ' CostType(1) fixes which engineering cost type decides the conversion for
                        ' every pipe in the call.
                        ConversionFactor = Optimization.GetEngUnitConversionFactor(Optimization.CostSettings.CostType(1), Units)
                    End If
                ElseIf (Optimization.CostSettings.CostDataType = optobjCategoryEnum.optobjCatMonetary) Then
                    ' When Units is not in the AutoDetectCount family, values are converted to the
                    ' preferred unit in that slot instead. The pipe display-order entry is
                    ' rewritten to that unit so the column label matches the numbers. This changes
                    ' OutputData as a side effect of a read.
                    If (IsUnitsInFamily(AutoDetectCount, Units) = False) Then
                        If (ConvertUnits = True) Then
                            ConversionFactor = Convert_From_USDollars(ParameterData.PreferredUnits(AutoDetectCount))
                        End If
                        CostCategory = COMPDATA.objtypesEnum.objtypePipe
                        ParamOrder = OUTPUT.GetOutputParameterOrder(CostCategory, PipeCostSpecificFlow)
                        OutputData.DisplayOrderPipe(ParamOrder).OutputDisplayUnits = ParameterData.PreferredUnits(AutoDetectCount)
                    Else
                        If (ConvertUnits = True) Then
                            ConversionFactor = Convert_From_USDollars(Units)
                        End If
                    End If
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' Only pipes with OptimizeFlag of 1 or more carry a cost. All others get
                        ' ZEROCODE.
                        If (PipeObj(ID).OptimizeFlag >= 1) Then
                            ' Only CostTypeAmount(0) is reported, scaled by the factor chosen
                            ' above.
                            TempArray(i) = ConversionFactor * PipeObj(ID).CostTypeAmount(0)
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i

            Case PipeSaturationLiquidTemperatureBeg
                For i = StartIndex To EndIndex
                    ' GetSaturationTemperature is called with a fluid argument of 0 and the begin
                    ' location. tMin goes in as its fourth argument, and this case never reads
                    ' tMin afterwards.
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempSingle = GetSaturationTemperature(ID, 0, BEG_PIPE, tMin)
                    Else
                        TempSingle = ActualP
                    End If
                    ' Saturation results at or below the threshold are markers and are never
                    ' converted.
                    If (ConvertUnits = True And TempSingle > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                        TempArray(i) = ConvertTemperature(TempSingle, "", Units)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' Same as the begin-point saturation case with the end location.
            Case PipeSaturationLiquidTemperatureEnd
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempSingle = GetSaturationTemperature(ID, 0, END_PIPE, tMin)
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True And TempSingle > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                        TempArray(i) = ConvertTemperature(TempSingle, "", Units)
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            Case PipeSubCoolingBeg
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_DeltaRankine(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempSingle = GetSaturationTemperature(ID, 0, BEG_PIPE, tMin)
                        ' Subcooling is static temperature minus saturation temperature, for
                        ' example 540 − 500 = 40 R. That difference is then scaled by the delta
                        ' factor: 1 for °F, 5/9 for K. A marker from GetSaturationTemperature is
                        ' kept as is.
                        If (TempSingle > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempSingle = TemperatureStaticInPipe(ID, BEG_PIPE) - TempSingle
                        End If
                    Else
                        TempSingle = ActualP
                    End If
                    ' Markers are compared before scaling so they are never multiplied by the
                    ' delta factor.
                    If (ConvertUnits = True And TempSingle > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                        TempArray(i) = ConversionFactor * TempSingle
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' Same rules as the begin-point subcooling, using the end location for both the
            ' saturation and the static temperature.
            Case PipeSubCoolingEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_DeltaRankine(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempSingle = GetSaturationTemperature(ID, 0, END_PIPE, tMin)
                        If (TempSingle > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            ' A negative difference, meaning static temperature below saturation,
                            ' still passes the marker test only if it lies above the threshold.
                            TempSingle = TemperatureStaticInPipe(ID, END_PIPE) - TempSingle
                        End If
                    Else
                        TempSingle = ActualP
                    End If
                    If (ConvertUnits = True And TempSingle > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                        TempArray(i) = ConversionFactor * TempSingle
                    Else
                        TempArray(i) = TempSingle
                    End If
                Next i
            ' Despite the case name, the live result is length over a velocity, which gives a
            ' time, and it is scaled by a seconds factor. The velocity passed is Avg_D of the mid
            ' and begin velocities, not of the two ends.
            Case PipeSoundSpeed
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_seconds(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            If (.OutputFlowPipe <> 0) Then
                                ' Length divided by a velocity in ft/s gives a time in seconds,
                                ' for example 100 ft / 5 ft/s = 20 s. Zero flow reports 0.
                                TempArray(i) = ConversionFactor * (.LengthTotalFeet / CommonNumbers.Avg_D(VelocityInPipe(ID, MID_PIPE), VelocityInPipe(ID, BEG_PIPE)))
                            Else
                                ' The flow test only guards against zero OutputFlowPipe. It does
                                ' not check the averaged velocity itself.
                                TempArray(i) = 0
                            End If
                        End With
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeSolverLengthSensitivity
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Feet(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            fFactor = f_factor(ID, .OutputFlowPipe, Re_Arrow(ID, .OutputFlowPipe, TemperatureStaticInPipe(ID, MID_PIPE), PressureStaticInPipe(ID, MID_PIPE), False, False, 0, 0, 0, 0), False, -1, True)
                            ' Effective length adds the losses as extra length. Equivalent-length
                            ' loss methods use PipeTotalEquivLengthFeet, and all other methods use
                            ' K·D/f, for example 100 + 2 × 0.5 / 0.02 = 150 ft. Zero f or zero
                            ' flow gives ZEROCODE.
                            If (fFactor <> 0 And .OutputFlowPipe <> 0) Then
                                ' The loss method is a system-wide setting, read here once per
                                ' pipe.
                                Select Case SystemData.AltLossFactorMethod
                                    Case alternateLossMethodEnum.alternateLossMethodEquivLength_English, alternateLossMethodEnum.alternateLossMethodEquivLength_Metric
                                        TempArray(i) = .LengthTotalFeet + .PipeTotalEquivLengthFeet
                                    Case Else
                                        ' Example: K = 2, D = 0.5 ft and f = 0.02 add 2 × 0.5 /
                                        ' 0.02 = 50 ft to the length.
                                        TempArray(i) = .LengthTotalFeet + (GetPipeKFactor(ID, -1.2201901E+20!) * .IDFeet(diaChangeEnum.diaSolverReduced)) / fFactor
                                End Select
                                ' Scaling comes after the branch so both loss methods return feet
                                ' converted by the same factor.
                                TempArray(i) = ConversionFactor * TempArray(i)
                            Else
                                TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                            End If
                        End With
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            ' The begin elevation is BeginElevFeet scaled from feet. Stored values take the same
            ' factor.
            Case PipeElevationBegin
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Feet(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor * PipeObj(ID).BeginElevFeet
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeElevationEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Feet(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        With PipeObj(ID)
                            ' The end elevation is the end of the last length segment.
                            TempArray(i) = ConversionFactor * .LengthSegmentEndElevFeet(.NumLengthSegments)
                        End With
                    Else
                        TempArray(i) = ConversionFactor * ActualP
                    End If
                Next i
            Case PipeDesignFactorSolverReduction
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' Design factors are plain multipliers and are never unit-converted.
                        TempArray(i) = PipeObj(ID).DesignFactor(diaChangeEnum.diaSolver)
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' The loss design factor is copied unscaled, like the solver-reduction factor.
            Case PipeDesignFactorPressureLoss
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = PipeObj(ID).DesignFactorLosses
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' The heat transfer design factor is likewise copied unscaled.
            Case PipeDesignFactorHeatTransfer
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = PipeObj(ID).DesignFactorHeatTransfer
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            Case PipeSpecificVolume
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_ft3_lbm(Units)
                End If
                For i = StartIndex To EndIndex
                    ' The file lookup asks for the matching density quantity, because specific
                    ' volume is its reciprocal.
                    Call GetPipeIndexOrValueFromOutFile(Index, i, PipeDensity, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' For example, 62.4 lbm/ft³ gives 1/62.4 = 0.01603 ft³/lbm before scaling.
                        TempArray(i) = ConversionFactor / DensityStaticInPipe(ID, BEG_PIPE, -1.0E+20)
                    ElseIf (ActualP > 0) Then
                        TempArray(i) = ConversionFactor / ActualP
                    Else
                        TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                    End If
                Next i
            ' The end case reads the stored PipeDensityEnd for the same reciprocal rule.
            Case PipeSpecificVolumeEnd
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_ft3_lbm(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, PipeDensityEnd, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor / DensityStaticInPipe(ID, END_PIPE, -1.0E+20)
                    ElseIf (ActualP > 0) Then
                        TempArray(i) = ConversionFactor / ActualP
                    Else
                        TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                    End If
                Next i
            ' The mid case reads the stored PipeDensityMid and applies the same positive-density
            ' test.
            Case PipeSpecificVolumeMid
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_ft3_lbm(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, PipeDensityMid, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = ConversionFactor / DensityStaticInPipe(ID, MID_PIPE, -1.0E+20)
                    ElseIf (ActualP > 0) Then
                        TempArray(i) = ConversionFactor / ActualP
                    Else
                        TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                    End If
                Next i
            Case PipeFlowAccPipe
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_Feet_Cubed(Units)
                End If
                For i = StartIndex To EndIndex
                    ' The lookup runs for every slot even in steady runs, where its results are
                    ' ignored. Example: a waterhammer run called with Index = -1 and UseOutputFile
                    ' True gets TimeStep 0 from the top of the method, so every slot reports 0.
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    ' Steady runs report ZEROCODE, and step 0 reports 0. TimeStep here is the
                    ' value adjusted at the top of the method.
                    If (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady) Then
                        TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                    ElseIf (TimeStep = 0) Then
                        TempArray(i) = 0
                    ElseIf (ID > 0) Then
                        With PipeObj(ID)
                            ' Accumulated volume is accumulated mass over density, for example 10
                            ' lbm / 62.4 lbm/ft³ = 0.16 ft³.
                            TempArray(i) = ConversionFactor * (.OutputFlowAccPipe / .rho)
                        End With
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            ' The mass form skips the density division and is scaled by the lbm factor.
            Case PipeMassAccPipe
                If (ConvertUnits = True) Then
                    ConversionFactor = Convert_From_lbm(Units)
                End If
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    ' Same rules as the volume case: ZEROCODE for steady runs and 0 at step 0.
                    If (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady) Then
                        TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                    ElseIf (TimeStep = 0) Then
                        TempArray(i) = 0
                    ElseIf (ID > 0) Then
                        With PipeObj(ID)
                            TempArray(i) = ConversionFactor * .OutputFlowAccPipe
                        End With
                    Else
                        If (ActualP > GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)) Then
                            TempArray(i) = ConversionFactor * ActualP
                        Else
                            TempArray(i) = ActualP
                        End If
                    End If
                Next i
            Case PipeModelStatus
                ' Status codes are copied as numbers, with no unit conversion.
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = PipeObj(ID).ModelStatus
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' Solution status codes are copied as numbers. They are the same values the
            ' temperature cases test to choose the TEXT marker.
            Case PipeSolutionStatus
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = PipeObj(ID).SolutionStatus
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' SpecialConditionSolver is copied as a number with no conversion.
            Case PipeSpecialCondition
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        TempArray(i) = PipeObj(ID).SpecialConditionSolver
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            Case PipeReynoldsHedstromBingham
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' VariableProperties 1 checks the pipe's own viscosity model, and 0 checks
                        ' the system model. Only model 4 yields a Hedstrom number. Any other
                        ' VariableProperties value leaves TempArray(i) unchanged.
                        Select Case SystemData.VariableProperties
                            Case 1
                                If (PipeObj(ID).ViscosityData.ViscosityModel = 4) Then
                                    TempArray(i) = HedstromNumber(ID)
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                                End If
                            Case 0
                                If (SystemData.ViscosityData.ViscosityModel = 4) Then
                                    TempArray(i) = HedstromNumber(ID)
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                                End If
                        End Select
                    Else
                        TempArray(i) = ActualP
                    End If
                Next i
            ' This stored quantity is what the begin-point gauge pressure cases re-read from the
            ' file for their offset. Changing how it is stored also changes those cases.
            Case PipeAmbientPressureDropBegin
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The live value comes from the ambient pressure at the pipe's begin
                        ' point.
                        p1 = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, ID, BEG_PIPE, 0, 0)
                    Else
                        p1 = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        ' Ambient pressure is converted with -1 as the ambient argument, like the
                        ' other absolute end-point pressures.
                        TempArray(i) = ConvertPressure(p1, "", Units, -1)
                    Else
                        TempArray(i) = p1
                    End If
                Next i
            ' The stored end ambient pressure is what the mid-point gauge pressure cases read for
            ' their offset.
            Case PipeAmbientPressureDropEnd
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        ' The live value comes from the ambient pressure at the pipe's end point.
                        p1 = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, ID, END_PIPE, 0, 0)
                    Else
                        p1 = ActualP
                    End If
                    If (ConvertUnits = True) Then
                        TempArray(i) = ConvertPressure(p1, "", Units, -1)
                    Else
                        TempArray(i) = p1
                    End If
                Next i

            ' Stored values for this case are copied as read, with no conversion or marker test.
            Case PipeTempMidLiquid
                For i = StartIndex To EndIndex
                    Call GetPipeIndexOrValueFromOutFile(Index, i, OutType, TimeStep, OraOut, ID, ActualP)
                    If (ID > 0) Then
                        If (IsHeatTransferModeled()) Then
                            With PipeObj(ID)
                                tMin = .OutputPipeTemperature(FROM_POINT)
                                tMax = .OutputPipeTemperature(TO_POINT)
                                TempValue = .AmbientTemperatureDegR
                                TempDouble = GetLogMeanTemperature(tMin, tMax, TempValue)
                                If (.HeatTransferModel = 2 Or .HeatTransferModel = 5) Then
                                    'NS is more readily avaiableble now. No need to calcialte it again
                                Else
                                    ' Models other than 2 and 5 report 0, not ZEROCODE, when heat
                                    ' transfer is modeled.
                                    TempArray(i) = 0
                                End If

                            End With
                        Else
                            TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                        End If
                    Else
                        TempArray(i) = ActualP
                    End If

                Next i
            ' An unknown OutType fills every slot with ZEROCODE rather than leaving earlier
            ' contents in place.
            Case Else
                For i = StartIndex To EndIndex
                    TempArray(i) = GetSpecialOutputFlags(SPECIALFLAG_ZEROCODE, False)
                Next i
        End Select

    End Sub

End Module
