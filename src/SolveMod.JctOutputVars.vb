' Fills a caller-supplied array with one junction output quantity, chosen by the numeric code
' OutType, for one junction or a whole range of them. The opening block chooses whether the values
' come from the live solution or from a results file, and at which time step. For each slot,
' GetJctIndexOrValueFromOutFile then either returns a positive live junction index JI, in which
' case the quantity is computed from JctObj, PipeObj and solver helpers, or supplies OutFileValue
' read from the file. Values that pass the GetSpecialOutputFlags(0, True) threshold are converted
' into Units when ConvertUnits is set. Entries with no meaningful value get the
' GetSpecialOutputFlags(3, False) marker.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod

    ''' <summary>
    ''' Writes into TempArray(FirstIndex..LastIndex), so the caller must dimension it to cover the
    ''' range picked by Index. Index &gt; 0 selects one slot, -1 selects every item of MSJctOutput
    ''' and any other value selects 1..MaxJctIndex. TimeStep -1 means "not given". UseOutputFile and
    ''' PrimaryWindow only matter when no explicit step is passed. Units is the target unit string
    ''' handed to the converters.
    ''' </summary>
    Public Sub GetJctOutputVars(ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, Optional ByRef UseOutputFile As Boolean = False, Optional ByRef PrimaryWindow As Integer = 3)
        Dim JH As Double
        Dim DIametrTemp As Single
        Dim DP As Single
        Dim j As Integer
        Dim PressStag As Double
        Dim PressAmb As Single
        Dim PINT As Integer
        Dim PipeEnd As Integer
        Dim ConvFact As Single
        Dim flowIntType As Integer
        Dim Temp As Double
        Dim DeltaTemp As Double
        Dim CpTemp As Single
        Dim GammaTemp As Double
        ' Working copy of the file/live choice. The code below may override it, so the caller's
        ' ByRef UseOutputFile is never changed by this routine.
        Dim UseOutputFileStore As Boolean = UseOutputFile
        Dim pn As Integer
        Dim SonicV As Double
        Dim CurrentRe As Double
        Dim JI As Integer
        Dim FricFact As Single
        Dim MachTemp As Double
        ' Holds the density derived for OutType 48 before it is scaled.
        Dim RG1 As Double
        Dim OutFileValue As Double
        ' FirstIndex and LastIndex bound every loop below, so every case writes the same set of
        ' slots.
        Dim FirstIndex As Integer
        Dim LastIndex As Integer

        ' Steady and transient-waterhammer runs keep a single result set. A single-junction
        ' request (Index other than -1) is therefore always served from the live solution. A
        ' request for the whole output list (-1) reads step 0 of the file only when the caller
        ' asked for the file.
        If (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady) Or (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH) Then
            If Index = -1 Then
                If UseOutputFile Then
                    TimeStep = 0
                Else
                    TimeStep = -1
                End If
            Else
                ' Any explicit Index forces live values here: the file flag is cleared and the
                ' step is reset to "none".
                UseOutputFileStore = False
                TimeStep = -1
            End If
        Else
            ' In other analysis types with no step given, the step currently shown in a window is
            ' used. PrimaryWindow 5 takes it from FORMVisual, and any other value takes it from
            ' FORMOutput.
            If TimeStep = -1 And UseOutputFileStore = True Then
                If PrimaryWindow = 5 Then
                    TimeStep = FORMVisual.CurrentStep
                Else
                    TimeStep = FORMOutput.CurrentStep
                End If
            End If
            ' Once a non-negative step is known, the file is always used, even if the caller
            ' passed UseOutputFile = False with an explicit TimeStep.
            If TimeStep >= 0 Then UseOutputFileStore = True
        End If

        ' For example, Index = 7 fills only TempArray(7), leaving the other slots untouched. Index
        ' = 0 covers 1..MaxJctIndex.
        If Index > 0 Then
            FirstIndex = Index
            LastIndex = Index
        ElseIf Index = -1 Then
            FirstIndex = 1
            LastIndex = MSJctOutput.NumItems
        Else
            FirstIndex = 1
            LastIndex = MaxJctIndex
        End If

        ' With conversion off, the factor is 1, so the cases that always multiply by ConvFact pass
        ' values through unchanged. With conversion on, each case sets its own factor before its
        ' loop.
        If ConvertUnits = False Then ConvFact = 1.0#

        ' Each Case handles one output code. VB does not fall through, so a Case line with no
        ' statements, or a code not listed, gives the behaviour of that arm alone.
        Select Case OutType
            ' Codes 1 to 4 are the four junction pressures, read through InOutJctPress with the
            ' same code as its second argument. Codes 1 and 3 use the inlet elevation
            ' JctElevation(1) for ambient pressure, and codes 2 and 4 use the outlet elevation
            ' JctElevation(2).
            Case 1
                For j = FirstIndex To LastIndex
                    ' A positive JI means the junction is read from memory. Otherwise OutFileValue
                    ' already holds the stored number for this slot and step.
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        PressStag = InOutJctPress(JI, 1)
                    Else
                        PressStag = OutFileValue
                    End If
                    ' Values at or below the special-output threshold are markers rather than
                    ' pressures, so they skip conversion and are stored raw, as are all values
                    ' when ConvertUnits is off.
                    If PressStag > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        ' A gauge unit needs the local ambient pressure as an offset. Live runs
                        ' compute it from the junction's inlet elevation. File runs read the
                        ' stored ambient value, output code 64, for the same slot and step.
                        ' Absolute units use an offset of 0.
                        If Not IsPressAbsolute(Units) Then
                            If JI > 0 Then
                                PressAmb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JI).JctElevation(1), 0)
                            Else
                                ' Output code 64 is the same quantity Case 64 computes live, so
                                ' file and live results use matching ambients.
                                Call GetJctIndexOrValueFromOutFile(Index, j, 64, TimeStep, UseOutputFileStore, JI, PressAmb)
                            End If
                        Else
                            PressAmb = 0
                        End If
                        ' The pressure is narrowed to Single for ConvertPressure. The "" source
                        ' unit is passed with the ambient just found.
                        TempArray(j) = ConvertPressure(CSng(PressStag), "", Units, PressAmb)
                    Else
                        TempArray(j) = PressStag
                    End If
                Next j

            ' Same pattern as code 1, but the ambient is taken at the outlet elevation, or from
            ' stored output code 65.
            Case 2

                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        PressStag = InOutJctPress(JI, 2)
                    Else
                        PressStag = OutFileValue
                    End If
                    If PressStag > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        If Not IsPressAbsolute(Units) Then
                            If JI > 0 Then
                                ' Outlet elevation for the ambient, matching the outlet-side
                                ' pressure read with code 2.
                                PressAmb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JI).JctElevation(2), 0)
                            Else
                                ' Output code 65 is the stored outlet ambient pressure, the same
                                ' quantity Case 65 produces live.
                                Call GetJctIndexOrValueFromOutFile(Index, j, 65, TimeStep, UseOutputFileStore, JI, PressAmb)
                            End If
                        Else
                            PressAmb = 0
                        End If
                        TempArray(j) = ConvertPressure(CSng(PressStag), "", Units, PressAmb)
                    Else
                        TempArray(j) = PressStag
                    End If
                Next j

            ' Uses inlet ambient, live from JctElevation(1) or from stored code 64, like code 1.
            Case 3

                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        PressStag = InOutJctPress(JI, 3)
                    Else
                        PressStag = OutFileValue
                    End If
                    If PressStag > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        If Not IsPressAbsolute(Units) Then
                            If JI > 0 Then
                                PressAmb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JI).JctElevation(1), 0)
                            Else
                                Call GetJctIndexOrValueFromOutFile(Index, j, 64, TimeStep, UseOutputFileStore, JI, PressAmb)
                            End If
                        Else
                            PressAmb = 0
                        End If
                        TempArray(j) = ConvertPressure(CSng(PressStag), "", Units, PressAmb)
                    Else
                        TempArray(j) = PressStag
                    End If
                Next j

            ' Uses outlet ambient, live from JctElevation(2) or from stored code 65, like code 2.
            Case 4

                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        PressStag = InOutJctPress(JI, 4)
                    Else
                        PressStag = OutFileValue
                    End If
                    If PressStag > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        If Not IsPressAbsolute(Units) Then
                            If JI > 0 Then
                                PressAmb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JI).JctElevation(2), 0)
                            Else
                                Call GetJctIndexOrValueFromOutFile(Index, j, 65, TimeStep, UseOutputFileStore, JI, PressAmb)
                            End If
                        Else
                            PressAmb = 0
                        End If
                        TempArray(j) = ConvertPressure(CSng(PressStag), "", Units, PressAmb)
                    Else
                        TempArray(j) = PressStag
                    End If
                Next j

            ' Static pressure drop. DPStatic_Jct is a Single, and file values are narrowed with
            ' CSng to match.
            Case 5

                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        DP = DPStatic_Jct(JI)
                    Else
                        DP = CSng(OutFileValue)
                    End If
                    ' Three bands. Above threshold 0 the value is real and converted. Between the
                    ' (2, True) and (0, True) flags it is replaced by the not-applicable marker.
                    ' At or below the (2, True) flag it is kept exactly as found.
                    If DP > GetSpecialOutputFlags(0, True) Then
                        If ConvertUnits Then
                            ' Differences are converted with -1 instead of an ambient pressure,
                            ' because no gauge offset applies to a drop.
                            TempArray(j) = ConvertPressure(DP, "", Units, -1)
                        Else
                            TempArray(j) = DP
                        End If
                    ElseIf DP > GetSpecialOutputFlags(2, True) Then
                        TempArray(j) = GetSpecialOutputFlags(3, False)
                    Else
                        TempArray(j) = DP
                    End If
                Next j

            ' Total pressure drop from DP_Jct, converted only when above the threshold. Unlike
            ' code 5, it has no middle band.
            Case 6

                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        DP = DP_Jct(JI)
                    Else
                        DP = CSng(OutFileValue)
                    End If
                    If DP > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        TempArray(j) = ConvertPressure(DP, "", Units, -1)
                    Else
                        TempArray(j) = DP
                    End If
                Next j
            Case 7
            Case 8
            Case 9
            Case 10
            Case 11
            Case 12
                ' Code 12 is the stagnation inlet temperature: the InOutJctTemp calls pass True
                ' for codes 12 and 13 and False for codes 14 and 15.
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        Temp = InOutJctTemp(JI, "Inlet", True)
                    Else
                        Temp = OutFileValue
                    End If
                    ' Temperatures are narrowed to Single for ConvertTemperature. Marker values
                    ' below the threshold are left unconverted.
                    If Temp > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        TempArray(j) = ConvertTemperature(CSng(Temp), "", Units)
                    Else
                        TempArray(j) = Temp
                    End If
                Next j

            ' Outlet counterpart of code 12, with the same True flag to InOutJctTemp.
            Case 13
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        Temp = InOutJctTemp(JI, "Outlet", True)
                    Else
                        Temp = OutFileValue
                    End If
                    If Temp > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        TempArray(j) = ConvertTemperature(CSng(Temp), "", Units)
                    Else
                        TempArray(j) = Temp
                    End If
                Next j

            ' Inlet temperature with False as the third argument of InOutJctTemp, the pairing also
            ' used for the static-temperature-based quantities in codes 16 and 35.
            Case 14
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        Temp = InOutJctTemp(JI, "Inlet", False)
                    Else
                        Temp = OutFileValue
                    End If
                    If Temp > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        TempArray(j) = ConvertTemperature(CSng(Temp), "", Units)
                    Else
                        TempArray(j) = Temp
                    End If
                Next j

            ' Outlet counterpart of code 14.
            Case 15
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        Temp = InOutJctTemp(JI, "Outlet", False)
                    Else
                        Temp = OutFileValue
                    End If
                    If Temp > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        TempArray(j) = ConvertTemperature(CSng(Temp), "", Units)
                    Else
                        TempArray(j) = Temp
                    End If
                Next j

            ' Temperature change across the junction. Live values are built from the inlet and
            ' outlet temperatures of code 14/15, each converted to Units before subtracting.
            Case 16
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        Temp = InOutJctTemp(JI, "Inlet", False)
                        ' If the inlet is a marker, it is stored as the result. If the outlet is a
                        ' marker, that marker replaces the partial result, so one missing end
                        ' yields a marker.
                        If Temp > GetSpecialOutputFlags(0, True) Then
                            If ConvertUnits Then Temp = ConvertTemperature(CSng(Temp), "", Units)
                            TempArray(j) = Temp
                            Temp = InOutJctTemp(JI, "Outlet", False)
                            If Temp > GetSpecialOutputFlags(0, True) Then
                                If ConvertUnits Then Temp = ConvertTemperature(CSng(Temp), "", Units)
                                TempArray(j) = Temp - TempArray(j)
                            Else
                                TempArray(j) = Temp
                            End If
                        Else
                            TempArray(j) = Temp
                        End If
                        ' Flips the sign of a real difference so the result reads inlet minus
                        ' outlet. For example, inlet 500 and outlet 520 give 20 on the line above,
                        ' which becomes -20 here.
                        If TempArray(j) > GetSpecialOutputFlags(0, True) Then TempArray(j) = -TempArray(j)
                    Else
                        ' Stored values are already differences, so they use the delta-temperature
                        ' factor rather than ConvertTemperature. When ConvertUnits is off, the
                        ' factor stays 1.
                        If ConvertUnits Then ConvFact = Convert_From_DeltaRankine(Units)
                        TempArray(j) = ConvFact * OutFileValue
                    End If
                Next

            Case 17
                'NOTE that the data here may actually be in different units (the OutVar 35)
                If ConvertUnits Then ConvFact = Convert_From_Btu_p_lbm(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        ' Codes 17 and 18 call InOutJctEnthalpy with True, and codes 19 and 20
                        ' with False, for inlet and outlet respectively.
                        JH = InOutJctEnthalpy(JI, "Inlet", True)
                    Else
                        JH = OutFileValue
                    End If
                    ' Only values above the threshold are scaled. Markers pass through unchanged.
                    If JH > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        TempArray(j) = ConvFact * JH
                    Else
                        TempArray(j) = JH
                    End If
                Next j

            Case 18
                'NOTE that the data here may actually be in different units (the OutVar 35)
                If ConvertUnits Then ConvFact = Convert_From_Btu_p_lbm(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        JH = InOutJctEnthalpy(JI, "Outlet", True)
                    Else
                        JH = OutFileValue
                    End If
                    If JH > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        TempArray(j) = ConvFact * JH
                    Else
                        TempArray(j) = JH
                    End If
                Next j

            Case 19
                'NOTE that the data here may actually be in different units (the OutVar 35)
                If ConvertUnits Then ConvFact = Convert_From_Btu_p_lbm(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        JH = InOutJctEnthalpy(JI, "Inlet", False)
                    Else
                        JH = OutFileValue
                    End If
                    If JH > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        TempArray(j) = ConvFact * JH
                    Else
                        TempArray(j) = JH
                    End If
                Next j

            Case 20
                'NOTE that the data here may actually be in different units (the OutVar 35)
                If ConvertUnits Then ConvFact = Convert_From_Btu_p_lbm(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        JH = InOutJctEnthalpy(JI, "Outlet", False)
                    Else
                        JH = OutFileValue
                    End If
                    If JH > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        TempArray(j) = ConvFact * JH
                    Else
                        TempArray(j) = JH
                    End If
                Next j

            ' Enthalpy change through the junction, taken from DH_Jct and scaled like the other
            ' enthalpies.
            Case 21
                'NOTE that the data here may actually be in different units (the OutVar 35)
                If ConvertUnits Then ConvFact = Convert_From_Btu_p_lbm(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        JH = DH_Jct(JI)
                    Else
                        JH = OutFileValue
                    End If
                    If JH > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        TempArray(j) = ConvFact * JH
                    Else
                        TempArray(j) = JH
                    End If
                Next j

            ' Net flow imbalance. Code 28 uses the volumetric converter with flowIntType 0, and
            ' code 27 the mass converter with flowIntType 1. The flowIntType is passed straight to
            ' FlowImbalance.
            Case 27, 28
                'NOTE that the data here may actually be in different units (the OutVar 35)
                Select Case OutType
                    Case 28
                        If ConvertUnits Then ConvFact = Convert_From_CFS(Units)
                        flowIntType = 0
                    Case 27
                        If ConvertUnits Then ConvFact = Convert_from_lbm_s(Units)
                        flowIntType = 1
                End Select

                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        ' The result is the negated imbalance times ConvFact. Without a
                        ' concentration balance, no fluid setup is needed before evaluating it.
                        If SolutionData.ConcentrationBalance = False Then
                            TempArray(j) = -ConvFact * FlowImbalance(JI, flowIntType, False)
                        Else
                            ' With a concentration balance on database sources 2 or 3, the mixture
                            ' concentrations are loaded into Chempak before FlowImbalance runs.
                            ' They are loaded for the first pipe when the junction has one pipe or
                            ' is not a pressure-type boundary, and for the junction itself
                            ' otherwise.
                            pn = JctObj(JI).PipeIndex(1)
                            If (SystemData.DatabaseSource = 2 Or SystemData.DatabaseSource = 3) And SolutionData.ConcentrationBalance Then
                                If JctObj(JI).NumberOfPipes = 1 Then
                                    Chempak.AFTSetConcentrations(NumberOfPureFluids, pn, COMPDATA.objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                                Else
                                    If IsJctAPressTypeBoundary(JI) Then
                                        Chempak.AFTSetConcentrations(NumberOfPureFluids, JI, COMPDATA.objtypesEnum.objtypeJct, SolutionData.ConcentrationBalance)
                                    Else
                                        Chempak.AFTSetConcentrations(NumberOfPureFluids, pn, COMPDATA.objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                                    End If
                                End If
                                If ConvertUnits Then ConvFact = Convert_from_lbm_s(Units)
                            End If
                            TempArray(j) = -ConvFact * FlowImbalance(JI, flowIntType, False)
                        End If
                    Else
                        ' File values are multiplied without a threshold check, so a stored marker
                        ' is also scaled when ConvertUnits is on.
                        TempArray(j) = ConvFact * OutFileValue
                    End If
                Next

            ' Code 30 reports volumetric flow and code 29 mass flow, using the same converter and
            ' flowIntType pairing as codes 27 and 28.
            Case 29, 30
                'Mass flow thru
                'NOTE that the data here may actually be in different units (the OutVar 35)
                If OutType = 30 Then
                    If ConvertUnits Then ConvFact = Convert_From_CFS(Units)
                    flowIntType = 0
                Else
                    If ConvertUnits Then ConvFact = Convert_from_lbm_s(Units)
                    flowIntType = 1
                End If

                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        With JctObj(JI)
                            ' A closed junction (any non-empty JctClosedBy) reports zero flow.
                            ' Junctions with more than two pipes fall to the marker at the outer
                            ' Else, since a single through-flow is not defined for them.
                            If Len(JctObj(JI).JctClosedBy) > 0 Then
                                TempArray(j) = 0.0#
                            ElseIf .NumberOfPipes <= 2 Then
                                ' These JctType and pipe-count combinations, and the types that
                                ' carry an equation number or a nonzero FlowJct, report the
                                ' not-applicable marker instead of a through-flow.
                                If (.JctType = 2 Or .JctType = 4) And (.NumberOfPipes = 2) Then
                                    TempArray(j) = GetSpecialOutputFlags(3, False)
                                ElseIf (.JctType = 16 And .JctEqnNumber > 0) Then
                                    TempArray(j) = GetSpecialOutputFlags(3, False)
                                ElseIf (.JctType = 21 And .JctEqnNumber > 0) Then
                                    TempArray(j) = GetSpecialOutputFlags(3, False)
                                ElseIf (.JctType = 1 And .NumberOfPipes = 2) And (JctObj(JI).FlowJct <> 0.0#) Then
                                    TempArray(j) = GetSpecialOutputFlags(3, False)
                                ElseIf (.JctType = 26) And (JctObj(JI).FlowJct <> 0.0#) Then
                                    TempArray(j) = GetSpecialOutputFlags(3, False)
                                Else
                                    ' Before any fluid-property call, concentrations are loaded
                                    ' the same way as for codes 27 and 28, so that
                                    ' DensityStaticInPipe sees the right mixture.
                                    If (SystemData.DatabaseSource = 2 Or SystemData.DatabaseSource = 3) And SolutionData.ConcentrationBalance Then
                                        If JctObj(JI).NumberOfPipes = 1 Then
                                            pn = JctObj(JI).PipeIndex(1)
                                            Chempak.AFTSetConcentrations(NumberOfPureFluids, pn, COMPDATA.objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                                        Else
                                            If IsJctAPressTypeBoundary(JI) Then
                                                Chempak.AFTSetConcentrations(NumberOfPureFluids, JI, COMPDATA.objtypesEnum.objtypeJct, SolutionData.ConcentrationBalance)
                                            Else
                                                pn = JctObj(JI).PipeIndex(1)
                                                Chempak.AFTSetConcentrations(NumberOfPureFluids, pn, COMPDATA.objtypesEnum.objtypePipe, SolutionData.ConcentrationBalance)
                                            End If
                                        End If
                                        If ConvertUnits Then ConvFact = Convert_from_lbm_s(Units)
                                    End If
                                    ' Through-flow is taken from the junction's first connected
                                    ' pipe.
                                    pn = JctObj(JI).PipeIndex(1)
                                    If flowIntType = 0 Then
                                        ' Volumetric flow is mass flow divided by static density
                                        ' at end 2 of that pipe. For example, ConvFact 1, flow 10
                                        ' and density 62.4 give about 0.16.
                                        TempArray(j) = ConvFact * PipeObj(pn).OutputFlowPipe / DensityStaticInPipe(pn, 2, -1.0E+20)
                                    Else
                                        TempArray(j) = ConvFact * PipeObj(pn).OutputFlowPipe
                                    End If
                                End If
                            Else
                                TempArray(j) = GetSpecialOutputFlags(3, False)
                            End If
                        End With
                    Else
                        ' File values are scaled only when real and when conversion is on;
                        ' otherwise the stored number is copied.
                        If OutFileValue > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                            TempArray(j) = ConvFact * OutFileValue
                        Else
                            TempArray(j) = OutFileValue
                        End If
                    End If

                Next j

            ' The heat rate is computed from the junction's temperature rise and the first pipe's
            ' flow. It is only available when heat transfer is modelled; otherwise every live slot
            ' gets the marker.
            Case 35
                'Heat transfer rate
                If ConvertUnits Then ConvFact = Convert_From_Btu_p_s(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        If Not IsHeatTransferModeled() Then
                            TempArray(j) = GetSpecialOutputFlags(3, False)
                        Else
                            ' Both end temperatures must be real. If either is a marker, the
                            ' smaller of the two, i.e. the marker, is stored instead of a rate.
                            If (InOutJctTemp(JI, "Inlet", False) > GetSpecialOutputFlags(0, True)) And (InOutJctTemp(JI, "Outlet", False) > GetSpecialOutputFlags(0, True)) Then
                                pn = JctObj(JI).PipeIndex(1)
                                Temp = InOutJctTemp(JI, "Outlet", False)
                                DeltaTemp = Temp - InOutJctTemp(JI, "Inlet", False)
                                ' Cp is evaluated at the pipe end that touches this junction,
                                ' using that end's static temperature and pressure.
                                PipeEnd = FindPipeEndpoint(pn, JI)
                                CpTemp = CP_Arrow(pn, TemperatureStaticInPipe(pn, PipeEnd), PressureStaticInPipe(pn, PipeEnd))
                                ' Rate = ConvFact × (Tout − Tin) × Cp × flow. For example, a rise
                                ' of 10, Cp 0.5 and flow 2 give 10 before unit scaling.
                                TempArray(j) = ConvFact * DeltaTemp * CpTemp * PipeObj(pn).OutputFlowPipe
                            Else
                                TempArray(j) = CommonNumbers.Minimum(InOutJctTemp(JI, "Inlet", False), InOutJctTemp(JI, "Outlet", False))
                            End If
                        End If
                    Else
                        ' File values are scaled whenever real. This is harmless with conversion
                        ' off because ConvFact is then 1.
                        If OutFileValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(j) = ConvFact * OutFileValue
                        Else
                            TempArray(j) = OutFileValue
                        End If
                    End If
                Next j

            Case 34 'Sonic Area
                'NOTE that the data here may actually be in different units (the OutVar 35)
                If ConvertUnits Then ConvFact = Convert_From_Feet_Squared(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        ' FindSonicAreaForOutput is given -1.0E+30 as its second argument. Its
                        ' Single result is scaled by the area factor only when real and when
                        ' converting.
                        DIametrTemp = FindSonicAreaForOutput(JI, -1.0E+30F)
                    Else
                        DIametrTemp = CSng(OutFileValue)
                    End If
                    If DIametrTemp > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                        TempArray(j) = ConvFact * DIametrTemp
                    Else
                        TempArray(j) = DIametrTemp
                    End If
                Next j

            ' Inlet elevation, always multiplied by the length factor, whether the value is live
            ' or from the file.
            Case 36
                'NOTE that the data here may actually be in different units (the OutVar 35)
                If ConvertUnits Then ConvFact = Convert_From_Feet(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        TempArray(j) = ConvFact * JctObj(JI).JctElevation(1)
                    Else
                        TempArray(j) = ConvFact * OutFileValue
                    End If
                Next j

            ' Final K-factors come straight from FinalKFactor. A negative value on a JctType 9
            ' junction is replaced by the marker.
            Case 38 'Final Junction K-Factors
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        TempArray(j) = FinalKFactor(JI)
                        If TempArray(j) < 0.0# And JctObj(JI).JctType = 9 Then TempArray(j) = GetSpecialOutputFlags(3, False)
                    Else
                        TempArray(j) = OutFileValue
                    End If
                Next j

            ' The cost factor depends on the optimization category. Engineering costs use the
            ' optimization module's factor for the first cost type. Monetary costs use the dollar
            ' converter. Any other category keeps the factor of 1 set just above.
            Case 43 'Cost

                If ConvertUnits Then ConvFact = 1.0
                If Optimization.CostSettings.CostDataType = Optimization.optobjCategoryEnum.optobjCatEngineering Then
                    If ConvertUnits Then ConvFact = Optimization.GetEngUnitConversionFactor(Optimization.CostSettings.CostType(1), Units)
                ElseIf Optimization.CostSettings.CostDataType = Optimization.optobjCategoryEnum.optobjCatMonetary Then
                    ' When Units is not a unit of the AutoDetectCount family, the preferred unit
                    ' is used for the factor instead. The junction cost column's display unit is
                    ' rewritten to match, so the label agrees with the numbers. j is borrowed here
                    ' as the display-order index before the loop reassigns it.
                    If IsUnitsInFamily(AutoDetectCount, Units) = False Then
                        If ConvertUnits Then ConvFact = Convert_From_USDollars(COMPDATA.ParameterData.PreferredUnits(AutoDetectCount))
                        j = GetOutputParameterOrder(COMPDATA.objtypesEnum.objtypeJct, 43)
                        COMPDATA.OutputData.DisplayOrderJct(j).OutputDisplayUnits = COMPDATA.ParameterData.PreferredUnits(AutoDetectCount)
                    Else
                        If ConvertUnits Then ConvFact = Convert_From_USDollars(Units)
                    End If
                End If
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        ' Only junctions included in optimization (level 1 or more) have a cost.
                        ' The rest get the marker.
                        If JctObj(JI).JctOptimizationLevel >= 1 Then
                            TempArray(j) = ConvFact * JctObj(JI).CostTypeAmount(0)
                        Else
                            TempArray(j) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If (OutFileValue > GetSpecialOutputFlags(0, True)) Then
                            TempArray(j) = ConvFact * OutFileValue
                        Else
                            TempArray(j) = OutFileValue
                        End If
                    End If
                Next j


            ' Codes 45 to 50 derive states in a restriction from its Mach number. Each combines
            ' RestrictionMachNumber with the stagnation state at end 2 of the first connected
            ' pipe. GammaTemp is handed to RestrictionMachNumber and later passed on to a_calc.
            Case 45 'Restriction Binary Output Variable 2

                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        pn = JctObj(JI).PipeIndex(1)
                        MachTemp = RestrictionMachNumber(JI, GammaTemp)
                        If MachTemp > GetSpecialOutputFlags(0, True) Then
                            ' Static pressure from the pipe's stagnation pressure, gamma, gas
                            ' constant and temperatures at end 2, evaluated at the restriction
                            ' Mach number.
                            PressStag = PStatic(pn, PipeObj(pn).OutputPressureStag(2), MachTemp, PipeObj(pn).OutputGamma(2), PipeObj(pn).OutputRg(2), PipeObj(pn).OutputTemperatureStag(2), PipeObj(pn).OutputTemperatureStatic(2), -1)
                        Else
                            PressStag = GetSpecialOutputFlags(3, False)
                        End If
                        ' Either a marker Mach or a marker result ends with the not-applicable
                        ' value. Real pressures are converted with -1 as the ambient argument.
                        If PressStag > GetSpecialOutputFlags(0, True) Then
                            If ConvertUnits Then
                                TempArray(j) = ConvertPressure(CSng(PressStag), "", Units, -1)
                            Else
                                TempArray(j) = PressStag
                            End If
                        Else
                            TempArray(j) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If OutFileValue > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                            TempArray(j) = ConvertPressure(CSng(OutFileValue), "", Units, -1)
                        Else
                            TempArray(j) = OutFileValue
                        End If
                    End If
                Next
            ' Static temperature at the restriction, from the pipe's end-2 stagnation temperature
            ' and static pressure at the restriction Mach number.
            Case 46 'Restriction Binary Output Variable 3

                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        pn = JctObj(JI).PipeIndex(1)
                        MachTemp = RestrictionMachNumber(JI, GammaTemp)
                        If MachTemp > GetSpecialOutputFlags(0, True) Then
                            With PipeObj(pn)
                                Temp = TStatic(pn, .OutputTemperatureStag(2), .OutputPressureStatic(2), MachTemp, .OutputGamma(2), .OutputRg(2), -1)
                            End With
                        Else
                            Temp = GetSpecialOutputFlags(3, False)
                        End If
                        If Temp > GetSpecialOutputFlags(0, True) Then
                            If ConvertUnits Then
                                TempArray(j) = ConvertTemperature(CSng(Temp), "", Units)
                            Else
                                TempArray(j) = Temp
                            End If
                        Else
                            TempArray(j) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If OutFileValue > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                            TempArray(j) = ConvertTemperature(CSng(OutFileValue), "", Units)
                        Else
                            TempArray(j) = OutFileValue
                        End If
                    End If
                Next

            Case 47 'Restriction Binary Output Variable 4

                'NOTE that the data here may actually be in different units (the OutVar 35)
                If ConvertUnits Then ConvFact = Convert_From_Btu_p_lbm(Units)
                ' Static enthalpy at the restriction: end-2 stagnation enthalpy minus the
                ' velocity-squared term. The velocity is Mach times the speed of sound at the
                ' static temperature.
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        pn = JctObj(JI).PipeIndex(1)
                        MachTemp = RestrictionMachNumber(JI, GammaTemp)
                        If MachTemp > GetSpecialOutputFlags(0, True) Then
                            With PipeObj(pn)
                                Temp = TStatic(pn, .OutputTemperatureStag(2), .OutputPressureStatic(2), MachTemp, .OutputGamma(2), .OutputRg(2), -1)
                                SonicV = MachTemp * a_calc(Temp, GammaTemp, .OutputGamma(2), .OutputRg(2))
                                ' The velocity-squared term uses a fixed factor to bring it into
                                ' the same units as the stored enthalpy before subtracting.
                                JH = .OutputEnthalpyStag(2) - 1.997056415669279E-05 * SonicV ^ 2
                            End With
                            TempArray(j) = ConvFact * JH
                        Else
                            TempArray(j) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If OutFileValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(j) = ConvFact * OutFileValue
                        Else
                            TempArray(j) = OutFileValue
                        End If
                    End If
                Next

            ' Density at the restriction is mass flow divided by velocity and by the solver CdA. A
            ' zero CdA gives the marker. A zero Mach number skips the division and reports the
            ' pipe's end-2 static density instead.
            Case 48 'Restriction Binary Output Variable 5
                If ConvertUnits Then ConvFact = Convert_From_lbm_ft3(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        pn = JctObj(JI).PipeIndex(1)
                        MachTemp = RestrictionMachNumber(JI, GammaTemp)
                        If MachTemp > GetSpecialOutputFlags(0, True) Then
                            If JctObj(JI).CdASolver(True) = 0.0# Then
                                TempArray(j) = GetSpecialOutputFlags(3, False)
                            ElseIf MachTemp = 0.0# Then
                                TempArray(j) = ConvFact * DensityStaticInPipe(pn, 2, -1.0E+20)
                            Else
                                With PipeObj(pn)
                                    Temp = TStatic(pn, .OutputTemperatureStag(2), .OutputPressureStatic(2), MachTemp, .OutputGamma(2), .OutputRg(2), -1)
                                    SonicV = MachTemp * a_calc(Temp, GammaTemp, .OutputGamma(2), .OutputRg(2))
                                    ' For example, flow 2, velocity 100 and CdA 0.01 give a
                                    ' density of 2 before unit scaling.
                                    RG1 = .OutputFlowPipe / SonicV / JctObj(JI).CdASolver(True)
                                End With
                                TempArray(j) = ConvFact * RG1
                            End If
                        Else
                            TempArray(j) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If OutFileValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(j) = ConvFact * OutFileValue
                        Else
                            TempArray(j) = OutFileValue
                        End If
                    End If
                Next

            ' Velocity at the restriction, i.e. Mach times local sound speed, scaled by the
            ' velocity factor.
            Case 49 'Restriction Binary Output Variable 6
                If ConvertUnits Then ConvFact = Convert_From_FPS(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        pn = JctObj(JI).PipeIndex(1)
                        MachTemp = RestrictionMachNumber(JI, GammaTemp)
                        If MachTemp > GetSpecialOutputFlags(0, True) Then
                            With PipeObj(pn)
                                Temp = TStatic(pn, .OutputTemperatureStag(2), .OutputPressureStatic(2), MachTemp, .OutputGamma(2), .OutputRg(2), -1)
                                SonicV = MachTemp * a_calc(Temp, GammaTemp, .OutputGamma(2), .OutputRg(2))
                            End With
                            TempArray(j) = ConvFact * SonicV
                        Else
                            TempArray(j) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If OutFileValue > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                            TempArray(j) = ConvFact * OutFileValue
                        Else
                            TempArray(j) = OutFileValue
                        End If
                    End If
                Next

            ' The Mach number itself is dimensionless, so neither live nor file values are
            ' converted.
            Case 50 'Restriction Binary Output Variable 7

                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        pn = JctObj(JI).PipeIndex(1)
                        MachTemp = RestrictionMachNumber(JI, GammaTemp)
                        If MachTemp > GetSpecialOutputFlags(0, True) Then
                            TempArray(j) = MachTemp
                        Else
                            TempArray(j) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        TempArray(j) = OutFileValue
                    End If
                Next

            ' Outlet elevation, the JctElevation(2) counterpart of code 36, scaled the same way.
            Case 51 'Jct Elevation at Outlet (Restriction Binary Output Variable 8)
                If ConvertUnits Then ConvFact = Convert_From_Feet(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        With JctObj(JI)
                            TempArray(j) = ConvFact * .JctElevation(2)
                        End With
                    Else
                        TempArray(j) = ConvFact * OutFileValue
                    End If
                Next

            ' Same live source as code 6 (DP_Jct). File values get their own threshold test before
            ' conversion.
            Case 52 'Friction Loss (DP)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        DP = DP_Jct(JI)
                        If DP > GetSpecialOutputFlags(0, True) Then
                            If ConvertUnits Then
                                TempArray(j) = ConvertPressure(DP, "", Units, -1)
                            Else
                                TempArray(j) = DP
                            End If
                        Else
                            TempArray(j) = DP
                        End If
                    Else
                        If OutFileValue > GetSpecialOutputFlags(0, True) And ConvertUnits Then
                            TempArray(j) = ConvertPressure(CSng(OutFileValue), "", Units, -1)
                        Else
                            TempArray(j) = OutFileValue
                        End If
                    End If
                Next j

            Case 53 'Restriction Binary Output Variable 10

            ' Design factor is unitless and copied as is.
            Case 54 'Jct Design Factor
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        TempArray(j) = JctObj(JI).DesignFactor
                    Else
                        TempArray(j) = OutFileValue
                    End If
                Next

            ' The accumulated and through quantities, codes 55 to 58, only exist over time. Steady
            ' runs get the marker, and step 0 reports zero because nothing has accumulated yet.
            Case 55 'Mass Accumulated
                If ConvertUnits Then ConvFact = Convert_From_lbm(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(j) = GetSpecialOutputFlags(3, False)
                    ElseIf TimeStep = 0 Then
                        TempArray(j) = 0.0#
                    Else
                        If JI > 0 Then
                            ' A live marker value writes nothing, so that slot keeps whatever the
                            ' caller had placed in TempArray.
                            If JctObj(JI).OutputMassFlowAcc > GetSpecialOutputFlags(0, True) Then
                                TempArray(j) = JctObj(JI).OutputMassFlowAcc
                                TempArray(j) = ConvFact * TempArray(j)
                            End If
                        Else
                            If OutFileValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(j) = ConvFact * OutFileValue
                            Else
                                TempArray(j) = OutFileValue
                            End If
                        End If
                    End If
                Next

            ' Accumulated volume follows the same rules as code 55, with the cubic-length factor.
            Case 56 'Volume Accumulated
                If ConvertUnits Then ConvFact = Convert_From_Feet_Cubed(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(j) = GetSpecialOutputFlags(3, False)
                    ElseIf TimeStep = 0 Then
                        TempArray(j) = 0.0#
                    Else
                        If JI > 0 Then
                            If JctObj(JI).OutputVolFlowAcc > GetSpecialOutputFlags(0, True) Then
                                TempArray(j) = JctObj(JI).OutputVolFlowAcc
                                TempArray(j) = ConvFact * TempArray(j)
                            End If
                        Else
                            If OutFileValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(j) = ConvFact * OutFileValue
                            Else
                                TempArray(j) = OutFileValue
                            End If
                        End If
                    End If
                Next

            ' Accumulated mass passed through the junction, using the mass factor and the step
            ' rules of code 55.
            Case 57 'Mass Flow Thru
                If ConvertUnits Then ConvFact = Convert_From_lbm(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(j) = GetSpecialOutputFlags(3, False)
                    ElseIf TimeStep = 0 Then
                        TempArray(j) = 0.0#
                    Else
                        If JI > 0 Then
                            If JctObj(JI).OutputMassFlowThruAcc > GetSpecialOutputFlags(0, True) Then
                                TempArray(j) = JctObj(JI).OutputMassFlowThruAcc
                                TempArray(j) = ConvFact * TempArray(j)
                            End If
                        Else
                            If OutFileValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(j) = ConvFact * OutFileValue
                            Else
                                TempArray(j) = OutFileValue
                            End If
                        End If
                    End If
                Next

            ' Accumulated volume passed through, using the volume factor and the step rules of
            ' code 55.
            Case 58 'Volume Flow Thru
                If ConvertUnits Then ConvFact = Convert_From_Feet_Cubed(Units)
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(j) = GetSpecialOutputFlags(3, False)
                    ElseIf TimeStep = 0 Then
                        TempArray(j) = 0.0#
                    Else
                        If JI > 0 Then
                            If JctObj(JI).OutputVolFlowThruAcc > GetSpecialOutputFlags(0, True) Then
                                TempArray(j) = JctObj(JI).OutputVolFlowThruAcc
                                TempArray(j) = ConvFact * TempArray(j)
                            End If
                        Else
                            If OutFileValue > GetSpecialOutputFlags(0, True) Then
                                TempArray(j) = ConvFact * OutFileValue
                            Else
                                TempArray(j) = OutFileValue
                            End If
                        End If
                    End If
                Next

            ' Codes 59 to 62 are status and state values copied without conversion.
            Case 59 'Model Status
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        TempArray(j) = JctObj(JI).ModelStatus
                    Else
                        TempArray(j) = OutFileValue
                    End If
                Next

            Case 60 'Solution status
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        TempArray(j) = JctObj(JI).SolutionStatus
                    Else
                        TempArray(j) = OutFileValue
                    End If
                Next

            Case 61 'Special condition solver
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        TempArray(j) = JctObj(JI).SpecialConditionSolver
                    Else
                        TempArray(j) = OutFileValue
                    End If
                Next

            Case 62 'Junction state
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        TempArray(j) = JctObj(JI).GetJctState()
                    Else
                        TempArray(j) = OutFileValue
                    End If
                Next

            ' Only JctType 9 junctions carry a control valve, so every other type reports 0 rather
            ' than a marker.
            Case 63 'Control valve type
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        Select Case JctObj(JI).JctType
                            Case 9
                                TempArray(j) = JctObj(JI).JControlValve.ValveType
                            Case Else
                                TempArray(j) = 0.0#
                        End Select
                    Else
                        TempArray(j) = OutFileValue
                    End If
                Next j

            ' Ambient pressure at the inlet elevation. The same quantity is read back from the
            ' file by codes 1 and 3 for their gauge offset. It is converted without any threshold
            ' test.
            Case 64 'Pressure Ambient Inlet
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        PressStag = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JI).JctElevation(1), 0)
                    Else
                        PressStag = OutFileValue
                    End If
                    If ConvertUnits Then
                        TempArray(j) = ConvertPressure(CSng(PressStag), "", Units, -1)
                    Else
                        TempArray(j) = PressStag
                    End If
                Next j

            ' Ambient pressure at the outlet elevation, the stored counterpart used by codes 2 and
            ' 4.
            Case 65 'Ambient Pressure outlet
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)
                    If JI > 0 Then
                        PressStag = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JI).JctElevation(2), 0)
                    Else
                        PressStag = OutFileValue
                    End If
                    If ConvertUnits Then
                        TempArray(j) = ConvertPressure(CSng(PressStag), "", Units, -1)
                    Else
                        TempArray(j) = PressStag
                    End If
                Next j

            ' Equivalent K-factor. The Reynolds number and friction factor of the first connected
            ' pipe are computed first, because the type-specific branches below divide by that
            ' friction factor.
            Case 66 'Junction K-Factor
                For j = FirstIndex To LastIndex
                    Call GetJctIndexOrValueFromOutFile(Index, j, OutType, TimeStep, UseOutputFileStore, JI, OutFileValue)

                    ' PINT stays 0 when the slot comes from the file, so no pipe calculation runs
                    ' for file values.
                    PINT = 0
                    If JI > 0 Then PINT = JctObj(JI).PipeIndex(1)
                    If PINT > 0 Then
                        With PipeObj(PINT)
                            CurrentRe = Re_Arrow(PINT, .OutputFlowPipe, TemperatureStaticInPipe(PINT, 0), PressureStaticInPipe(PINT, 0), False, False, 0, 0, 0, 0)
                            FricFact = f_factor(PINT, .OutputFlowPipe, CurrentRe, False, -1, True)
                        End With
                    End If

                    If JI > 0 Then
                        ' JctType 9 gets the marker. Valves (type 8) with an equivalent-length
                        ' source, and elbows (type 6) of ElbowType 5, report their user loss value
                        ' LossValueUser2 directly.
                        If JctObj(JI).JctType = 9 Then
                            TempArray(j) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(JI).JctType = 8 Then
                            If JctObj(JI).JValve.ValveSource = valveSourceEnum.valveSourceEquivLength Then
                                TempArray(j) = JctObj(JI).JValve.LossValueUser2
                            Else
                                With PipeObj(PINT)
                                    If (FricFact <> 0.0#) And (.OutputFlowPipe <> 0.0#) Then
                                        ' K = JctConstant × reduced solver diameter / friction
                                        ' factor. For example, a constant of 0.02, a diameter of
                                        ' 0.5 ft and f = 0.01 give K = 1.0. Zero friction or zero
                                        ' flow gives the marker instead.
                                        TempArray(j) = JctConstant(JI, 0) * PipeObj(PINT).IDFeet(diaChangeEnum.diaSolverReduced) / FricFact
                                    Else
                                        TempArray(j) = GetSpecialOutputFlags(3, False)
                                    End If
                                End With
                            End If
                        ElseIf JctObj(JI).JctType = 6 Then
                            If JctObj(JI).JElbow.ElbowType = 5 Then
                                TempArray(j) = JctObj(JI).JElbow.LossValueUser2
                            Else
                                With PipeObj(PINT)
                                    If (FricFact <> 0.0#) And (.OutputFlowPipe <> 0.0#) Then
                                        TempArray(j) = JctConstant(JI, 0) * PipeObj(PINT).IDFeet(diaChangeEnum.diaSolverReduced) / FricFact
                                    Else
                                        TempArray(j) = GetSpecialOutputFlags(3, False)
                                    End If
                                End With
                            End If
                        Else
                            With PipeObj(PINT)
                                If (FricFact <> 0.0#) And (.OutputFlowPipe <> 0.0#) Then
                                    TempArray(j) = JctConstant(JI, 0) * PipeObj(PINT).IDFeet(diaChangeEnum.diaSolverReduced) / FricFact
                                Else
                                    TempArray(j) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        End If
                    Else
                        TempArray(j) = OutFileValue
                    End If


                Next j
            ' Any output code not handled above fills the whole range with the not-applicable
            ' marker, so callers always get a defined value.
            Case Else
                For j = FirstIndex To LastIndex
                    TempArray(j) = GetSpecialOutputFlags(3, False)
                Next
        End Select
    End Sub

End Module
