' Computes derived per-item values for pipes and junctions that the ordinary output getters do not
' give directly, writing one number per item into a caller-supplied array indexed by pipe or
' junction number. Each routine takes a code that selects the quantity, a unit string, and an
' index that selects one item when positive and every item from 1 to the current maximum
' otherwise. Items that do not apply get the GetSpecialOutputFlags marker values. The rest are
' filled from solver results, from other output getters such as GetPipeOutputVars,
' GetJctOutputVars, GetValveSumOutputVars and GetPumpSumOutputVars, or from arithmetic on their
' results.
Option Compare Text

Imports System.Math


Partial Module SolveMod

#Region "GetHTVars"

    ''' <summary>
    ''' Fills TempArray with pipe wall heat-transfer temperatures chosen by OutType. Pipes using
    ''' heat transfer model 2 or 5 read the PipeWallHT table at a position taken from
    ''' HTResistanceOrder. Other pipes support only codes 2, 8, 21 and 22, which forward to
    ''' GetPipeOutputVars codes 32, 33, 35 and 36; any other code gives them the flag 3 marker.
    ''' </summary>
    Sub GetPipeHTOutputVars(ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer)

        Dim I As Integer, StartItem As Integer
        Dim EndItem As Integer, NumSecs As Integer


        ' A positive Index restricts the work to that one pipe. Zero or a negative value processes
        ' pipes 1 through MaxPipeIndex, so TempArray must be dimensioned to at least MaxPipeIndex.
        If Index > 0 Then
            StartItem = Index
            EndItem = Index
        Else
            StartItem = 1
            EndItem = MaxPipeIndex
        End If

        ' aType is set once here and changes only inside the heat-transfer branch. OutType is
        ' fixed for the whole call, so for codes not listed below aType stays -1 and every such
        ' pipe gets the flag 3 marker.
        Dim aType As Integer = -1
        Dim TypeType As Integer = -1
        ' Codes 2-7, 14-17 and 21 read section 0, while codes 8-13, 18-20 and 22 read the pipe's
        ' current wall section. Any other code leaves TypeType at -1, which the test below turns
        ' into the flag 3 marker.
        Select Case OutType
            Case 2, 3, 4, 5, 6, 7, 14, 15, 16, 17, 21
                TypeType = 0
            Case 8, 9, 10, 11, 12, 13, 18, 19, 20, 22
                TypeType = -2
        End Select

        ' aType represents index into heat transfer resistance vector.  -1 means don't bother
        ' typeType - represents section of pipe.  -2 to use current user-specified, otherwise overridden to section 0

        For I = StartItem To EndItem
            With PipeObj(I)
                If .HeatTransferModel = 2 Or .HeatTransferModel = 5 Then
                    Dim kk As Double
                    ' NumSecs is the PipeWallHT column to read. It is the pipe's NumSections for
                    ' current-section codes, otherwise TypeType itself, which is 0 for the
                    ' section-0 codes.
                    If TypeType = -2 Then ' trying to access current selection
                        NumSecs = .PipeWallHT.NumSections
                    Else
                        NumSecs = TypeType
                    End If
                    ' Paired codes read neighbouring positions. Codes 3, 15, 16 and 17 (and 9, 18,
                    ' 19, 20) use HTResistanceOrder(n) - 1, while 4, 5, 6 and 7 (and 10-13) use
                    ' HTResistanceOrder(n). For example, with HTResistanceOrder(3) = 4, code 15
                    ' reads position 3 and code 5 reads position 4. Codes 2, 8, 21 and 22 use
                    ' position 0.
                    Select Case OutType
                        Case 2, 8, 21, 22
                            aType = 0
                        Case 3, 9
                            aType = .HTResistanceOrder(2) - 1
                        Case 4, 10
                            aType = .HTResistanceOrder(2)
                        Case 15, 18
                            aType = .HTResistanceOrder(3) - 1
                            ' Codes 15-20 are dropped (aType = -1) when the next position up, the
                            ' one the matching plain code reads, holds a negative value in this
                            ' section.
                            If .PipeWallHT(aType + 1, NumSecs) < 0 Then aType = -1
                        Case 5, 11
                            aType = .HTResistanceOrder(3)
                        Case 16, 19
                            aType = .HTResistanceOrder(4) - 1
                            If .PipeWallHT(aType + 1, NumSecs) < 0 Then aType = -1
                        Case 6, 12
                            aType = .HTResistanceOrder(4)
                        Case 17, 20
                            aType = .HTResistanceOrder(5) - 1
                            If .PipeWallHT(aType + 1, NumSecs) < 0 Then aType = -1
                        Case 7, 13
                            aType = .HTResistanceOrder(5)
                        Case 14
                            aType = .HTResistanceOrder(6)
                    End Select
                    ' Order matters here. An unusable code or position is checked first, then
                    ' solution status 8 for any code, status 10 only for section-0 codes and
                    ' status 9 only for current-section codes. All three statuses give the flag 4
                    ' marker instead of a value.
                    If aType = -1 Or TypeType = -1 Then
                        TempArray(I) = GetSpecialOutputFlags(3, False)
                    ElseIf PipeObj(I).SolutionStatus = 8 Then
                        TempArray(I) = GetSpecialOutputFlags(4, False)
                    ElseIf PipeObj(I).SolutionStatus = 10 And TypeType = 0 Then
                        TempArray(I) = GetSpecialOutputFlags(4, False)
                    ElseIf PipeObj(I).SolutionStatus = 9 And TypeType = -2 Then
                        TempArray(I) = GetSpecialOutputFlags(4, False)

                    ' Negative table entries are treated as absent and fall through to the flag 3
                    ' marker.
                    ElseIf .PipeWallHT(aType, NumSecs) >= 0 Then
                        ' For codes 21 and 22 the table entry serves only as an availability
                        ' check; their value comes from GetPipeOutputVars codes 35 and 36. Other
                        ' codes convert the stored entry as a temperature from the internal unit
                        ' (empty string) to Units.
                        Select Case OutType
                            Case 21
                                GetPipeOutputVars(TempArray, 35, Units, I, False, True, -1, False, 3)
                            Case 22
                                GetPipeOutputVars(TempArray, 36, Units, I, False, True, -1, False, 3)
                            Case Else
                                kk = .PipeWallHT(aType, NumSecs)
                                TempArray(I) = ConvertTemperature(kk, "", Units)
                        End Select
                    Else
                        TempArray(I) = GetSpecialOutputFlags(3, False)
                    End If
                Else
                    ' Without wall model 2 or 5 only the position-0 codes and codes 21 and 22 have
                    ' a source.
                    Select Case OutType
                        Case 2
                            GetPipeOutputVars(TempArray, 32, Units, I, False, True, -1, False, 3)

                        Case 8
                            GetPipeOutputVars(TempArray, 33, Units, I, False, True, -1, False, 3)

                        Case 21
                            GetPipeOutputVars(TempArray, 35, Units, I, False, True, -1, False, 3)
                        Case 22
                            GetPipeOutputVars(TempArray, 36, Units, I, False, True, -1, False, 3)
                        Case Else
                            TempArray(I) = GetSpecialOutputFlags(3, False)
                    End Select
                End If
            End With
        Next

    End Sub
#End Region


#Region "GetOutputVars"
    ''' <summary>
    ''' Fills TempArray with per-pipe extremes taken over InternalPipeResults points 0 to
    ''' NumCompSections. Codes 1/2 give max/min velocity, 7/8 max/min volumetric flow, 38/39 max/min
    ''' ReNum, and 44/45 max/min of the M field. Code 11 gives the smaller of two pressures, each
    ''' reduced by vp when flag 4 is set. Unlisted codes leave every item at the flag 3 marker.
    ''' </summary>
    Sub GetPipeOutputVarsSpecial(ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer)

        Dim I As Integer, J As Integer
        Dim StartItem As Integer, min2 As Single, max1 As Single, max2 As Single
        Dim EndItem As Integer

        If Index > 0 Then
            StartItem = Index
            EndItem = Index
        Else
            StartItem = 1
            EndItem = MaxPipeIndex
        End If
        ' Pre-filling with the flag 3 marker means unsupported codes, and pipes skipped inside a
        ' case, report that marker rather than stale array contents.
        For I = StartItem To EndItem
            TempArray(I) = GetSpecialOutputFlags(3, False)
        Next

        ' These are sentinels for the running max/min, and each per-code loop resets them for
        ' every pipe so one pipe's extreme never carries into the next. The accumulators are
        ' Single, so results carry single precision even though TempArray is Double.
        max1 = -1.0E+30
        min2 = 1.0E+30

        Select Case OutType
            Case 11
                For I = StartItem To EndItem
                    ' Pipes whose fluid has no vapor data keep the flag 3 marker.
                    If Not VaporDataExists(PipeObj(I).FluidIndex) Then
                        TempArray(I) = GetSpecialOutputFlags(3, False)
                    Else
                        ' MaxMinPipePress gives one pressure for argument 1 and one for argument
                        ' 2. When flag 4 is nonzero, vp(1) and vp(2) are subtracted from them
                        ' respectively, and the smaller result is converted from internal units to
                        ' Units. Example: 50 and 42 with vp 10 and 5 give 40 and 37, so 37 is
                        ' converted.
                        max1 = MaxMinPipePress(I, 1, False, False)
                        If GetSpecialOutputFlags(4, True) <> 0 Then
                            max1 = max1 - PipeObj(I).vp(1)
                        Else
                            TempArray(I) = max1
                        End If

                        max2 = MaxMinPipePress(I, 2, False, False)
                        If GetSpecialOutputFlags(4, True) <> 0 Then
                            max2 = max2 - PipeObj(I).vp(2)
                        End If

                        TempArray(I) = ConvertPressure(Minimum(max1, max2), "", Units, -1)
                    End If
                Next
            Case 1
                For I = StartItem To EndItem
                    max1 = -1.0E+30

                    With PipeObj(I)
                        ' J runs from 0 to NumCompSections inclusive, so a pipe with N
                        ' computational sections contributes N + 1 points. For example, velocities
                        ' 3, 5 and 4 at points 0-2 give 5 before unit conversion.
                        For J = 0 To .NumCompSections
                            max1 = Maximum(max1, InternalPipeResults(I, J).V)
                        Next
                    End With
                    ' The extreme is scaled to Units by the Convert_From_FPS factor.
                    TempArray(I) = max1 * Convert_From_FPS(Units)
                Next
            Case 2
                For I = StartItem To EndItem
                    min2 = 1.0E+30

                    With PipeObj(I)
                        For J = 0 To .NumCompSections
                            min2 = Minimum(min2, InternalPipeResults(I, J).V)
                        Next
                    End With
                    TempArray(I) = min2 * Convert_From_FPS(Units)
                Next
            Case 7
                For I = StartItem To EndItem
                    max1 = -1.0E+30

                    With PipeObj(I)
                        For J = 0 To .NumCompSections
                            ' Flow at each point is velocity times the pipe's diaSolverReduced
                            ' area, which is the same for every point of the pipe. For a positive
                            ' area the extreme therefore sits at the same point as the velocity
                            ' extreme.
                            max1 = Maximum(max1, InternalPipeResults(I, J).V * .Area(diaChangeEnum.diaSolverReduced))
                        Next
                    End With
                    TempArray(I) = max1 * Convert_From_CFS(Units)
                Next
            Case 8
                For I = StartItem To EndItem
                    min2 = 1.0E+30

                    With PipeObj(I)
                        For J = 0 To .NumCompSections
                            min2 = Minimum(min2, InternalPipeResults(I, J).V * .Area(diaChangeEnum.diaSolverReduced))
                        Next
                    End With
                    TempArray(I) = min2 * Convert_From_CFS(Units)
                Next
            Case 38
                For I = StartItem To EndItem
                    max1 = -1.0E+30
                    With PipeObj(I)
                        For J = 0 To .NumCompSections
                            max1 = Maximum(max1, InternalPipeResults(I, J).ReNum)
                        Next
                    End With
                    ' ReNum and M extremes are written without unit conversion, so Units has no
                    ' effect for codes 38, 39, 44 and 45.
                    TempArray(I) = max1
                Next
            Case 39
                For I = StartItem To EndItem
                    min2 = 1.0E+30
                    With PipeObj(I)
                        For J = 0 To .NumCompSections
                            min2 = Minimum(min2, InternalPipeResults(I, J).ReNum)
                        Next
                    End With
                    TempArray(I) = min2
                Next
            Case 44
                For I = StartItem To EndItem
                    max1 = -1.0E+30
                    With PipeObj(I)
                        For J = 0 To .NumCompSections
                            max1 = Maximum(max1, InternalPipeResults(I, J).M)
                        Next
                    End With
                    TempArray(I) = max1
                Next
            Case 45
                For I = StartItem To EndItem
                    min2 = 1.0E+30
                    With PipeObj(I)
                        For J = 0 To .NumCompSections
                            min2 = Minimum(min2, InternalPipeResults(I, J).M)
                        Next
                    End With
                    TempArray(I) = min2
                Next

        End Select

    End Sub

#End Region

#Region "Special Junction Summary Variables"

    ''' <summary>
    ''' Fills TempArray with derived junction values: valve summary items (codes 103-105, 108, 109),
    ''' pump summary items (203-223) and restricted-area, type 8 and type 16 items (301-307). Each
    ''' code checks the junction first, and non-qualifying junctions keep the flag 3 marker, except
    ''' for codes 302 and 303, which write -1.0E+10 instead.
    ''' </summary>
    Sub GetJctOutputVarsSpecial(ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer)

        Dim I As Integer, StartItem As Integer, max2 As Single
        Dim EndItem As Integer
        ' TempArray1 and JL are one-slot lists (slot 0 unused). They let the summary getters,
        ' which take a count and a junction list, be called for one junction at a time.
        Dim TempArray1(1) As Double
        Dim JL(1) As Integer, dblAns As Single, dblHead1 As Single, HeadLoss As Single
        Dim PipeIdx As Integer, EndPipeId As Integer, min2 As Single, dblUnits As String

        If Index > 0 Then
            StartItem = Index
            EndItem = Index
        Else
            StartItem = 1
            EndItem = MaxJctIndex
        End If

        For I = StartItem To EndItem
            TempArray(I) = GetSpecialOutputFlags(3, False)
        Next

        Select Case OutType

            Case 103, 104
                For I = StartItem To EndItem
                    ' Both codes of the pair run the same path here and copy valve summary item 9
                    ' for type 9 junctions.
                    If JctObj(I).JctType = 9 Then
                        JL(1) = I
                        GetValveSumOutputVars(1, JL, TempArray1, 9, Units, 1, True, -1, False)
                        TempArray(I) = TempArray1(1)
                    End If
                Next

            Case 105
                For I = StartItem To EndItem
                    If JctObj(I).JctType = 9 Then
                        If VaporDataExists(JctObj(I).FluidIndex) Then
                            ' A local unit string fetches the area in feet2 for StaticPress and
                            ' keeps the caller's Units variable out of the call.
                            dblUnits = "feet2"
                            JL(1) = I
                            GetValveSumOutputVars(1, JL, TempArray1, 10, dblUnits, 1, True, -1, False)
                            TempArray(I) = TempArray1(1)

                            dblAns = TempArray(I)
                            ' Only a value above the flag 0 threshold is used as an area;
                            ' otherwise the item keeps what the summary getter returned.
                            If dblAns > GetSpecialOutputFlags(0, True) Then
                                ' The first connected pipe is used unless its OutputFlowPipe is
                                ' negative, in which case the second one is used. FindPipeEndpoint
                                ' then selects the vp entry for the end of that pipe at this
                                ' junction.
                                PipeIdx = JctObj(I).PipeIndex(1)
                                If PipeObj(PipeIdx).OutputFlowPipe < 0 Then PipeIdx = JctObj(I).PipeIndex(2)
                                EndPipeId = FindPipeEndpoint(PipeIdx, I)

                                ' Static pressure is derived from the junction's stagnation
                                ' pressure, the chosen pipe's flow, the area and that pipe's
                                ' density. The result, static minus vp, stays in the internal
                                ' pressure unit with no conversion to Units.
                                dblHead1 = StaticPress(JctObj(I).OutputPressureStag, PipeObj(PipeIdx).OutputFlowPipe, dblAns, PipeObj(PipeIdx).rho)

                                TempArray(I) = dblHead1 - PipeObj(PipeIdx).vp(EndPipeId)
                            End If
                        End If
                    End If
                Next

            Case 203, 204
                For I = StartItem To EndItem
                    ' Only type 17 junctions with PumpType 0 qualify. GetJctOutputVars code 11 is
                    ' negated and divided by CompressorDP to give a percentage: a value of -5
                    ' against CompressorDP 20 yields 5 / 20 * 100 = 25.
                    If JctObj(I).JctType = 17 AndAlso JctObj(I).JPump.PumpType = 0 Then
                        JL(1) = I
                        GetJctOutputVars(TempArray, 11, Units, I, True, -1, False, 3)
                        HeadLoss = -TempArray(I)
                        max2 = CompressorDP(I, 0, False, -1, False, False, -1)
                        TempArray(I) = HeadLoss / max2 * 100
                    End If
                Next

            Case 207
                For I = StartItem To EndItem
                    If JctObj(I).JctType = 17 Then
                        JL(1) = I
                        ' The result is NPSHA minus NPSHR in Units, so 30 and 12 give 18. If
                        ' either value is at or below the flag 0 threshold, the item keeps NPSHR
                        ' as returned.
                        GetPumpSumOutputVars(1, JL, TempArray1, pumpsumOutputEnum.pumpsumNPSHR, Units, 1, False, True, -1, False)
                        TempArray(I) = TempArray1(1)

                        If TempArray(I) > GetSpecialOutputFlags(0, True) Then
                            GetPumpSumOutputVars(1, JL, TempArray1, pumpsumOutputEnum.pumpsumNPSHA, Units, 1, False, True, -1, False)
                            If TempArray1(1) > GetSpecialOutputFlags(0, True) Then
                                TempArray(I) = TempArray1(1) - TempArray(I)
                            End If
                        End If
                    End If
                Next

            Case 208
                For I = StartItem To EndItem
                    If JctObj(I).JctType = 17 Then
                        JL(1) = I
                        ' Both NPSH values are fetched in feet so that HToP on the first connected
                        ' pipe can turn the head difference into pressure. That pressure is then
                        ' converted from internal units to Units.
                        dblUnits = "feet"
                        GetPumpSumOutputVars(1, JL, TempArray1, pumpsumOutputEnum.pumpsumNPSHR, dblUnits, 1, False, True, -1, False)
                        TempArray(I) = TempArray1(1)

                        If TempArray(I) > GetSpecialOutputFlags(0, True) Then
                            GetPumpSumOutputVars(1, JL, TempArray1, pumpsumOutputEnum.pumpsumNPSHA, dblUnits, 1, False, True, -1, False)

                            If TempArray1(1) > GetSpecialOutputFlags(0, True) Then
                                TempArray(I) = TempArray1(1) - TempArray(I)
                                PipeIdx = JctObj(I).PipeIndex(1)

                                ' When G is zero, 1 is passed to HToP in place of G.
                                If G <> 0 Then
                                    TempArray(I) = TempArray(I) * HToP(PipeIdx, G, True, False)
                                Else
                                    TempArray(I) = TempArray(I) * HToP(PipeIdx, 1.0!, True, False)
                                End If

                                min2 = TempArray(I)

                                TempArray(I) = ConvertPressure(min2, "", Units, -1)
                            End If
                        End If
                    End If
                Next

            Case 209
                For I = StartItem To EndItem
                    If JctObj(I).JctType = 17 Then
                        JL(1) = I
                        ' The result is the signed relative margin (NPSHA - NPSHR) / NPSHR: NPSHA
                        ' 15 with NPSHR 10 gives 0.5, and NPSHA 8 gives -0.2. Taking the absolute
                        ' value and then setting the sign makes the sign follow which value is
                        ' larger, whatever the sign of NPSHR.
                        GetPumpSumOutputVars(1, JL, TempArray1, pumpsumOutputEnum.pumpsumNPSHR, Units, 1, False, True, -1, False)
                        TempArray(I) = TempArray1(1)

                        If TempArray(I) > GetSpecialOutputFlags(0, True) Then
                            GetPumpSumOutputVars(1, JL, TempArray1, pumpsumOutputEnum.pumpsumNPSHA, Units, 1, False, True, -1, False)
                            ' A zero NPSHR leaves the item at 0 and skips the division. An NPSHA
                            ' at or below the flag 0 threshold is copied through as the result.
                            If TempArray(I) = 0 Then
                                Continue For
                            ElseIf TempArray1(1) <= GetSpecialOutputFlags(0, True) Then
                                TempArray(I) = TempArray1(1)
                            Else
                                If TempArray1(1) > TempArray(I) Then
                                    TempArray(I) = Math.Abs((TempArray1(1) - TempArray(I)) / TempArray(I))
                                Else
                                    TempArray(I) = -Math.Abs((TempArray1(1) - TempArray(I)) / TempArray(I))
                                End If
                            End If
                        End If
                    End If
                Next


            Case 212, 213
                For I = StartItem To EndItem
                    If JctObj(I).JctType = 17 Then
                        JL(1) = I

                        ' Codes 212/213, 218/219 and 222/223 copy overall power, percent of BEP
                        ' and speed from the pump summary for type 17 junctions, each pair sharing
                        ' one path.
                        GetPumpSumOutputVars(1, JL, TempArray1, pumpsumOutputEnum.pumpsumOverallPower, Units, 1, False, True, -1, False)
                        TempArray(I) = TempArray1(1)
                    End If
                Next

            Case 218, 219
                For I = StartItem To EndItem
                    If JctObj(I).JctType = 17 Then
                        JL(1) = I

                        GetPumpSumOutputVars(1, JL, TempArray1, pumpsumOutputEnum.pumpsumPctBEP, Units, 1, False, True, -1, False)
                        TempArray(I) = TempArray1(1)
                    End If
                Next

            Case 222, 223
                For I = StartItem To EndItem
                    If JctObj(I).JctType = 17 Then
                        JL(1) = I

                        GetPumpSumOutputVars(1, JL, TempArray1, pumpsumOutputEnum.pumpsumSpeed, Units, 1, False, True, -1, False)
                        TempArray(I) = TempArray1(1)
                    End If
                Next


            Case 301
                For I = StartItem To EndItem
                    ' No JctType test is made here: any junction with vapor data and
                    ' JctHasRestrictedArea = 2 qualifies. The restricted area is converted to feet
                    ' squared and then takes the same static-minus-vp path as code 105.
                    If VaporDataExists(JctObj(I).FluidIndex) And JctObj(I).SpecificJunctionType.JctHasRestrictedArea = 2 Then
                        With JctObj(I).SpecificJunctionType
                            min2 = .RestrictedArea * Convert_To_Feet_Squared(.RestrictedAreaUnits)
                        End With

                        PipeIdx = JctObj(I).PipeIndex(1)

                        If PipeObj(PipeIdx).OutputFlowPipe < 0 Then PipeIdx = JctObj(I).PipeIndex(2)
                        EndPipeId = FindPipeEndpoint(PipeIdx, I)

                        dblHead1 = StaticPress(JctObj(I).OutputPressureStag, PipeObj(PipeIdx).OutputFlowPipe, min2, PipeObj(PipeIdx).rho)

                        TempArray(I) = dblHead1 - PipeObj(PipeIdx).vp(EndPipeId)

                    End If
                Next
            Case 302

                For I = StartItem To EndItem
                    ' Type 8 junctions with SpecialConditionSolver 1 get GetJctOutputVars code 5
                    ' (code 303 uses 11) written straight into TempArray(I). All other junctions
                    ' get -1.0E+10, which overwrites the flag 3 marker.
                    If JctObj(I).JctType = 8 And JctObj(I).SpecialConditionSolver = 1 Then
                        ' JL, Units, Type# instead of index
                        GetJctOutputVars(TempArray, 5, Units, I, True, -1, False, 3)
                    Else
                        TempArray(I) = -1.0E+10
                    End If
                Next
            Case 303

                For I = StartItem To EndItem
                    If JctObj(I).JctType = 8 And JctObj(I).SpecialConditionSolver = 1 Then
                        ' JL, Units, Type# instead of index
                        GetJctOutputVars(TempArray, 11, Units, I, True, -1, False, 3)
                    Else
                        TempArray(I) = -1.0E+10
                    End If
                Next

            Case 304, 305
                For I = StartItem To EndItem
                    ' Type 16 junctions take GetJctOutputVars code 28 (306/307 use 27), and only
                    ' values above the flag 0 threshold are negated, so marker values pass through
                    ' unchanged. Other junctions are set to the flag 3 marker.
                    If JctObj(I).JctType = 16 Then
                        ' JL, Units, Type# instead of index
                        GetJctOutputVars(TempArray, 28, Units, I, True, -1, False, 3)
                        If TempArray(I) > GetSpecialOutputFlags(0, True) Then
                            TempArray(I) = -TempArray(I)
                        End If
                    ElseIf OutType = 304 Or OutType = 305 Then
                        TempArray(I) = GetSpecialOutputFlags(3, False)
                    End If
                Next
            Case 306, 307
                For I = StartItem To EndItem
                    If JctObj(I).JctType = 16 Then
                        ' JL, Units, Type# instead of index
                        GetJctOutputVars(TempArray, 27, Units, I, True, -1, False, 3)
                        If TempArray(I) > GetSpecialOutputFlags(0, True) Then
                            TempArray(I) = -TempArray(I)
                        End If
                    ElseIf OutType = 306 Or OutType = 307 Then
                        TempArray(I) = GetSpecialOutputFlags(3, False)
                    End If
                Next

            Case 108, 109
                For I = StartItem To EndItem
                    ' Codes 108 and 109 copy valve summary item 7 for type 9 junctions.
                    If JctObj(I).JctType = 9 Then
                        JL(1) = I
                        GetValveSumOutputVars(1, JL, TempArray1, 7, Units, 1, True, -1, False)
                        TempArray(I) = TempArray1(1)
                    End If
                Next
        End Select

    End Sub
#End Region

End Module
