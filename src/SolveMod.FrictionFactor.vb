Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module SolveMod

    ''' <summary>
    ''' Once the friction-factor iteration count in f_factor passes this limit, the loop stops,
    ''' SolverError is set and the log is written.
    ''' </summary>

    ''' <summary>
    ''' Tab pages are added only when at least one junction has transient messages. Otherwise both
    ''' Tags are set to "0" and the method returns with the lists empty.
    ''' </summary>
    Private Sub DispGenEventMessages()

        FORMOutput.LST_EventMessagesByJct.Items.Clear()
        FORMOutput.LST_EventMessagesByTime.Items.Clear()

        'First, is there any info to display?
        Dim Index As Integer
        Dim JctIndex, MsgIndex, ItemIndex As Integer
        Dim ColonPos As Integer
        Dim Msg2 As String
        Dim TTxt As String
        Dim TimeFactor As Single
        Dim ActualTime2 As Single
        Dim Exist As Boolean

        Dim TimeDef As String

        Exist = False
        For JctIndex = 1 To MaxJctIndex
            If JctObj(JctIndex).NumTransientMessages > 0 Then
                Exist = True
                Exit For
            End If
        Next JctIndex

        If Exist = False Then
            FORMOutput.LST_EventMessagesByJct.Tag = "0"
            FORMOutput.LST_EventMessagesByTime.Tag = "0"
            Exit Sub
        End If

        FORMOutput.LST_EventMessagesByJct.Tag = "1"
        FORMOutput.LST_EventMessagesByTime.Tag = "1"

        With FORMOutput.TAB_GeneralOutput

            Dim Page1 As New C1.Win.C1Command.C1DockingTabPage

            With Page1
                .Name = "Event_Messages_By_Jct"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Event Messages By Jct")
                .Tag = ToSTR(-16)
                .Controls.Add(FORMOutput.LST_EventMessagesByJct)
                .BackColor = System.Drawing.SystemColors.Control
            End With

            FORMOutput.LST_EventMessagesByJct.Dock = System.Windows.Forms.DockStyle.Fill
            .TabPages.Add(Page1)

            Dim Page2 As New C1.Win.C1Command.C1DockingTabPage

            With Page2
                .Name = "Event_Messages_By_Time"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Event Messages By Time")
                .Tag = ToSTR(-17)
                .Controls.Add(FORMOutput.LST_EventMessagesByTime)
                .BackColor = System.Drawing.SystemColors.Control
            End With

            FORMOutput.LST_EventMessagesByTime.Dock = System.Windows.Forms.DockStyle.Fill
            .TabPages.Add(Page2)

        End With

        '----------------------------------------
        'Event messages sorted by junction number
        '----------------------------------------

        'Get Time Factors if required
        TimeFactor = 1.0#
        ' The factor is used only in the Case Else branches. For TimeFormatIndex 0 the time is
        ' converted from seconds to the unit named in TimeFormat.
        If COMPDATA.OutputData.TimeFormatIndex = 0 Then TimeFactor = Convert_From_seconds(COMPDATA.OutputData.TimeFormat)

        Msg2 = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Events Sorted By Jct Number")
        ' When TimeFormatIndex is 0 the unit follows each time instead of appearing in the
        ' heading.
        If COMPDATA.OutputData.TimeFormatIndex <> 0 Then Msg2 = Msg2 & CommonStrings.AddParen(GetNumberFormatTextFromIndex(COMPDATA.OutputData.TimeFormatIndex))

        With FORMOutput.LST_EventMessagesByJct
            .Items.Add("*** " & Msg2 & " ***")
            .Items.Add(" ")

            For JctIndex = 1 To MaxJctIndex
                ' Junctions are listed in row order through JctIndexFromRow, not in JctObj index
                ' order.
                Index = JctIndexFromRow(JctIndex)
                For MsgIndex = 1 To JctObj(Index).NumTransientMessages
                    ' The list count is an Integer. Once 2147483646 items exist, a single notice
                    ' is added, after which the count is 2147483647 and neither branch adds
                    ' anything more.
                    If .Items.Count <= 2147483645 Then
                        Msg2 = JctObj(Index).TransientMessages(MsgIndex)
                        Select Case COMPDATA.OutputData.TimeFormatIndex

                            Case 1 'show only in seconds with decimal
                                TTxt = COMMON.TimeDisplay(JctObj(Index).TransientMessageTime(MsgIndex), , , , COMPDATA.TransientControl.StopTimeSeconds)
                                ' Keeps the message text up to and including its first colon and
                                ' replaces the rest with the formatted time. With no colon, InStr
                                ' returns 0 and the whole text is replaced by the time.
                                ColonPos = VB.InStr(Msg2, ":")
                                Msg2 = VB.Left(Msg2, ColonPos) & " " & TTxt

                            Case 2 ' display in hh:mm:ss.xxx[xxx] format
                                TTxt = COMMON.TimeDisplay(JctObj(Index).TransientMessageTime(MsgIndex), True, , , COMPDATA.TransientControl.StopTimeSeconds)
                                ColonPos = VB.InStr(Msg2, ":")
                                Msg2 = VB.Left(Msg2, ColonPos) & " " & TTxt

                            Case 3 ' display in dd-hh:mm:ss.xxx[xxx] format
                                TTxt = COMMON.TimeDisplay(JctObj(Index).TransientMessageTime(MsgIndex), True, True, , COMPDATA.TransientControl.StopTimeSeconds)
                                ColonPos = VB.InStr(Msg2, ":")
                                Msg2 = VB.Left(Msg2, ColonPos) & " " & TTxt

                            Case Else
                                ' With a factor of exactly 1, the stored message is shown
                                ' unchanged.
                                If TimeFactor <> 1.0 Then
                                    ActualTime2 = TimeFactor * JctObj(Index).TransientMessageTime(MsgIndex)
                                    TTxt = VB6.Format(ActualTime2, COMPDATA.TransientControl.TimeFormat)
                                    TTxt = RemoveDecimalZeroes(TTxt)
                                    ColonPos = VB.InStr(Msg2, ":")
                                    Msg2 = VB.Left(Msg2, ColonPos) & " " & TTxt & " " & COMPDATA.OutputData.TimeFormat
                                End If

                        End Select

                        ItemIndex = .Items.Add(Msg2)

                    ElseIf .Items.Count = 2147483646 Then
                        .Items.Add("*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "More messages exist but cannot be displayed due to size limitations") & " ***")
                    End If
                Next MsgIndex
            Next JctIndex
        End With

        '-------------------------------------
        'Event messages sorted by actual time
        '-------------------------------------
        TimeDef = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Events Sorted By Time") & " "
        If COMPDATA.OutputData.TimeFormatIndex = 0 Then
            TimeDef = TimeDef &
            CommonStrings.AddParen(COMPDATA.OutputData.TimeFormat)
        Else
            TimeDef = TimeDef & CommonStrings.AddParen(GetNumberFormatTextFromIndex(COMPDATA.OutputData.TimeFormatIndex))
        End If

        With FORMOutput.LST_EventMessagesByTime
            ' The tab stop lines up the time column and the message, which are joined by Chr(9)
            ' below.
            Index = SetTabStopsInListBox(FORMOutput.LST_EventMessagesByTime, {30})
            .Items.Add("*** " & TimeDef & " ***")
            .Items.Add(" ")

            ' JctIndex here counts messages of all junctions together, indexing the parallel
            ' arrays EventMessagesByTime and EventMessagesActualTime from 1.
            For JctIndex = 1 To NumEventMessagesAllJcts
                If .Items.Count <= 2147483645 Then
                    Msg2 = EventMessagesByTime(JctIndex)
                    Select Case COMPDATA.OutputData.TimeFormatIndex
                        Case 1 'show only in seconds with decimal
                            TTxt = COMMON.TimeDisplay(EventMessagesActualTime(JctIndex), , , , COMPDATA.TransientControl.StopTimeSeconds)
                            ColonPos = VB.InStr(Msg2, ":")
                            Msg2 = VB.Left(Msg2, ColonPos) & " " & TTxt

                        Case 2 ' display in hh:mm:ss.xxx[xxx] format
                            TTxt = COMMON.TimeDisplay(EventMessagesActualTime(JctIndex), True, , , COMPDATA.TransientControl.StopTimeSeconds)
                            ColonPos = VB.InStr(Msg2, ":")
                            Msg2 = VB.Left(Msg2, ColonPos) & " " & TTxt

                        Case 3 ' display in dd-hh:mm:ss.xxx[xxx] format
                            TTxt = COMMON.TimeDisplay(EventMessagesActualTime(JctIndex), True, True, , COMPDATA.TransientControl.StopTimeSeconds)
                            ColonPos = VB.InStr(Msg2, ":")
                            Msg2 = VB.Left(Msg2, ColonPos) & " " & TTxt

                        Case Else
                            ' With a factor of 1 only the time column gets the number, and the
                            ' message text stays as stored.
                            If TimeFactor = 1.0 Then
                                TTxt = ToSTR(EventMessagesActualTime(JctIndex))
                            Else
                                ActualTime2 = TimeFactor * EventMessagesActualTime(JctIndex)
                                TTxt = VB6.Format(ActualTime2, COMPDATA.TransientControl.TimeFormat)
                                TTxt = RemoveDecimalZeroes(TTxt)
                                ColonPos = VB.InStr(Msg2, ":")
                                Msg2 = VB.Left(Msg2, ColonPos) & " " & TTxt & " " & COMPDATA.OutputData.TimeFormat
                            End If

                    End Select

                    ItemIndex = .Items.Add(TTxt & Chr(9) & Msg2)

                ElseIf .Items.Count = 2147483646 Then
                    .Items.Add("*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "More messages exist but cannot be displayed due to size limitations") & " ***")
                End If
            Next JctIndex
        End With

    End Sub
    Public Function f_factor(ByRef ipipe As Integer, ByVal mdot As Double, Optional ByRef Re As Double = -1, Optional ByRef ForceNewtonian As Boolean = False, Optional ByVal ReClearFluid As Single = -1, Optional ByVal StoreSavedPipeValue As Boolean = True) As Single
        'This function assigns the friction factor (non metric)
        'NOTE: this subroutine is only used in SINGLE PHASE models
        'there is no test back compatibility for SLURRY mode

        '-------------------------------------------------------
        'Parameter Usage
        'ipipe              Integer         Calculations are for this pipe number
        'Mdot               Double          Mass flow (lb/sec) - used for pressure drop calculations
        'Re                 Double          Reynolds number
        'ForceNewtonian     Boolean         Can be used to force Newtonian calculations
        '-------------------------------------------------------

        Dim FrictionFormula1 As Single
        Dim x4 As Single
        Dim Iterations As Integer
        Dim PipeID As Single
        Dim deltaF As Single
        Dim Temp As Single
        Dim XScale As Single
        Dim XLAM As Single
        Dim XTraNoIter As Single
        Dim Herschel As Single
        Dim FrictionMode As Integer = 0
        Dim Convergence1 As Single
        Dim Factorcoefficient As Integer
        Dim X2 As Single

        '----------------------------------------
        If DemoType = 2 Then
            'fake it here instead of dealing with solver in the present form
            f_factor = 0.02 * CDbl((5 - ipipe Mod 5)) + 0.02

            Exit Function

        End If

        X2 = 0.0000000001

        ' Zero Re returns 64 / 1e-10 = 6.4e11 instead of dividing by zero. This check comes before
        ' the roughness type, so input and smooth types also get this value.
        If Re = 0 Then
            f_factor = 64 / X2
            Exit Function
        End If

        If Re < 0 Then

        End If

        Select Case FrictionMode
            Case 0
                ' Types 4, 7, 8 and 9 return here. Every other type falls through to the
                ' Reynolds-number calculation below.
                Select Case PipeObj(ipipe).RoughnessTypeSelect(GlobalMod.diaChangeEnum.diaSolver)

                    ' The result is DesignFactor times the roughness input, independent of mdot
                    ' and Re.
                    Case 4   'inputed value,no calculations required
                        f_factor = (PipeObj(ipipe).DesignFactor(GlobalMod.diaChangeEnum.diaSolver) * PipeObj(ipipe).RoughnessSelect(GlobalMod.diaChangeEnum.diaSolver))
                        Exit Function

                    Case 7 'hydraulically smooth
                        f_factor = 0.0#
                        Exit Function
                        '---------------------------------------------------------------------
                    Case 8  'Miller equations for all pipes ie smooth to partially rough to completely rough
                        With PipeObj(ipipe)
                            ' IDFeet * 12 is the diameter in inches. Example: 1 ft gives 12 in,
                            ' 12^(1/3) ≈ 2.289, so 0.032 / 2.289 ≈ 0.0140 before DesignFactor.
                            PipeID = (.IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced)) * 12
                            f_factor = (.DesignFactor(GlobalMod.diaChangeEnum.diaSolver) * 0.032 / (PipeID ^ 0.33333333333333331))
                        End With
                        Exit Function

                    Case 9 ' calculates HCF for general applications only
                        Dim GasVolumeRate, Sgp As Single
                        With PipeObj(ipipe)
                            ' This depends on the pipe's stored output flow and OutputRg(1), not
                            ' on mdot or Re.
                            GasVolumeRate = .OutputFlowPipe * Convert_from_lbm_s("scfh")
                            Sgp = 0.0685486123 / .OutputRg(1)
                            f_factor = (.DesignFactor(GlobalMod.diaChangeEnum.diaSolver) * 0.1225 * ((.IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) / GasVolumeRate / Sgp) ^ 0.1461))
                        End With
                        Exit Function

                End Select

            Case 6
                If PipeObj(ipipe).RoughnessTypeSelect(GlobalMod.diaChangeEnum.diaSolver) = 7 Then
                    f_factor = 0.0#
                Else
                    f_factor = PipeObj(ipipe).DesignFactor(GlobalMod.diaChangeEnum.diaSolver) * Solver3.fNSLScaleUp(ipipe, mdot)
                End If
                Exit Function
        End Select

        'now calculate rough data true friction
        '------------------------------------------
        XScale = Math.Abs(Re)
        Factorcoefficient = 0
        'enter the loop at the lower limit of the range
        'XLAM is the lower limit of Rex IN DIMENSIONLESS notation
        XLAM = COMPDATA.SystemData.ReTransLam
        XTraNoIter = COMPDATA.SystemData.ReTransTurb
        If XScale < XLAM Then
            ' Example: Re 1000 gives 64 / 1000 = 0.064 times DesignFactor.
            f_factor = 64 / XScale * PipeObj(ipipe).DesignFactor(GlobalMod.diaChangeEnum.diaSolver)
        Else
            ' Between ReTransLam and ReTransTurb the actual Re is kept in x4, and the turbulent
            ' formula is evaluated at ReTransTurb instead. The result is blended back toward the
            ' laminar value further down.
            If XScale < XTraNoIter Then
                x4 = XScale
                Factorcoefficient = -1
                XScale = XTraNoIter
            End If
            '--------------------------------------------------------------
            '------------ TRANSITION BRANCH ------------------------------------------------
            With PipeObj(ipipe)
                Select Case .RoughnessTypeSelect(GlobalMod.diaChangeEnum.diaSolver)
                    Case 2 ' 'smooth pipe friction (all other criteria for smooth flag already handeled)
                        If UseAlternateSmoothFriction Then
                            ' This test uses the size of Re, while the formulas use XScale, which
                            ' inside the transition range has been raised to ReTransTurb. This
                            ' path returns before the interpolation and before any value is saved,
                            ' and reads DesignFactor with diaInput. Example: Re 10000 gives 0.3164
                            ' / 10 = 0.03164, and Re 100000 gives 0.184 / 10 = 0.0184.
                            If Math.Abs(Re) > 20000 Then
                                f_factor = .DesignFactor(GlobalMod.diaChangeEnum.diaInput) * 0.184 / (XScale ^ 0.2)
                            Else
                                f_factor = .DesignFactor(GlobalMod.diaChangeEnum.diaInput) * 0.3164 / (XScale ^ 0.25)
                            End If
                            Exit Function
                        End If

                End Select

                '---------------------------------- Pre solver point
                If .PreviousFfactor > 0.0! And StoreSavedPipeValue Then
                    FrictionFormula1 = .PreviousFfactor
                Else
                    ' Dividing the natural log by 2.302585 (ln 10) gives log10. Example: eps/D
                    ' 0.001 and Re 100000 (5.74 / 31623 ≈ 0.00018) give log10(0.00118) ≈ -2.93, so
                    ' the starting guess is 0.25 / 8.57 ≈ 0.0292.
                    FrictionFormula1 = 0.25 / ((Math.Log(.eps(GlobalMod.diaChangeEnum.diaSolver) / .IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) + 5.74 / (XScale ^ 0.9)) / 2.302585) ^ 2)
                End If
                Iterations = 0

                Dim ConvergeCircuitBreaker As Long = 20
                Convergence1 = 0.001
                deltaF = 1.0
                'check for convergence of deltaf to the value convergence1
                While Math.Abs(deltaF) >= Convergence1
                    ' Each pass runs while Iterations is 0 to AutoDetectCount, so at most 21
                    ' passes run. The loop leaves with Iterations at 21 only when all of them ran,
                    ' even if the last pass met the tolerance.
                    If Iterations > AutoDetectCount Then Exit While

                    Temp = FrictionFormula1

                    ' Fixed-point step on 1/sqrt(f) = 1.14 - 2 log10(eps/D + 9.35/(Re sqrt f)).
                    ' deltaF is the relative change, and the loop stops once it is below 0.001.
                    Herschel = .eps(GlobalMod.diaChangeEnum.diaSolver) / .IDFeet(GlobalMod.diaChangeEnum.diaSolverReduced) + 9.35 / (XScale * Math.Sqrt(FrictionFormula1))
                    'semi- iterative formula
                    'jain formula one iteration
                    FrictionFormula1 = 1 / (1.14 - 2 * Math.Log(Herschel) / 2.302585) ^ 2
                    f_factor = FrictionFormula1
                    deltaF = (FrictionFormula1 - Temp) / FrictionFormula1
                    Iterations = Iterations + 1
                    '-------------------------------------------------------------------------
                End While
                ' With ConvergeCircuitBreaker at 20, this sets SolverError exactly when all 21
                ' passes ran. SolverError is only set here, never cleared.
                If Iterations > ConvergeCircuitBreaker Then
                    SolverError = SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
                End If
            End With
            '-------------------------------------------------------------------------
            'is there a result to interpolate from?
            '-------------------------------------------------------------------------
            If Factorcoefficient <> 0 Then FrictionFormula1 = Interpolate_Y(x4, XLAM, XTraNoIter, 64.0! / XLAM, FrictionFormula1)
            '-------------------------------------------------------------------------
            'if curved pipe credit curved pipe factor predictions
            If PipeObj(ipipe).Geometry = 3 And XScale > XLAM Then FrictionFormula1 = (FrictionFormula1 * ((XScale * (PipeObj(ipipe).Coil_D_Ratio ^ 2)) ^ 0.05))
            '-------------------------------------------------------------------------
            If StoreSavedPipeValue Then PipeObj(ipipe).PreviousFfactor = FrictionFormula1
            f_factor =
            FrictionFormula1 * PipeObj(ipipe).DesignFactor(GlobalMod.diaChangeEnum.diaSolver)

            ' Writes the log under the same condition that sets SolverError: all passes ran.
            If Iterations > AutoDetectCount Then CommonFiles.WriteLog()
        End If

    End Function
    ''' <summary>
    ''' Returns True only when at least one variable-flow leg has RLeg at or below zero. In that
    ''' case it also shows the list to the user.
    ''' </summary>
    Private Function FrictionlessVariableFlowLegsExist() As Boolean

        'This code checks for shuts closed flows because of zero friction variable flow legs
        'It does this by looking at the topology of the system a bit like what is done in the unsolvable graph code
        'The feature is designed only to point out zero friction variable flow legs if all of the elements must have friction
        'The actual primary error case (no R heads at all) has to be handled in the solver itself not here in the friction routine

        'Whole legs can be zero friction variable flow if they have a weighted dk1 and all of the pipe elements are smooth,
        'or or they are entirely made of spools with no dk tags.

        Dim i, LastPipeNum, FirstPipeNum As Integer
        Dim undefinedmsg(1) As String
        Dim Lleg As Integer
        Dim BadMsgCnt As Integer
        Dim BlankMsg As Boolean
        Dim AllMsg As String
        Dim DidIt As Boolean

        Const NumMsgLines As Integer = 10

        BadMsgCnt = 0
        DidIt = False
        BlankMsg = True
        For Lleg = 1 To NumSolverLegObjs


            With SolverLegObj(Lleg)
                If .LegType = CLegObject.legtypeEnum.legtypeVariable And .RLeg <= 0# Then
                    BadMsgCnt = BadMsgCnt + 1
                    ' Index 0 holds the heading, built once on the first flagged leg. Entries 1 to
                    ' BadMsgCnt hold one line per leg.
                    ReDim Preserve undefinedmsg(BadMsgCnt)

                    FirstPipeNum = PipeObj(.PipeIndex(1)).Number
                    LastPipeNum = PipeObj(.LastPipeIndex()).Number

                    If BlankMsg Then
                        BlankMsg = False
                        undefinedmsg(0) = "The following pipe " &
                                                   "sequences have zero friction. The flow rate cannot " &
                                             "be calculated."
                        undefinedmsg(0) = undefinedmsg(0) & " At least one element in this sequence of pipes and junctions must have friction or some pressure loss data."

                        If SlurryMode() = GlobalMod.slurrymodeEnum.slurrymodeSettling Then
                            undefinedmsg(0) = undefinedmsg(0) & vbCrLf & vbCrLf
                            undefinedmsg(0) = undefinedmsg(0) & "This message can also display with settling slurry calculations " &
                                    "when the initial guess for velocity and/or flow rate is too low."

                            undefinedmsg(0) = undefinedmsg(0) & " Try adding (or increasing) an initial guess for velocity and/or flow rate on the Pipe Properties window Optional tab"
                            undefinedmsg(0) = undefinedmsg(0) & " for the pipe sequences listed below."

                        End If

                        undefinedmsg(0) = undefinedmsg(0) & vbCrLf                                          'instruction string
                    End If

                    ' A leg whose first and last pipes have the same number is reported as a
                    ' single pipe.
                    If FirstPipeNum <> LastPipeNum Then
                        ' Str puts a leading space before non-negative numbers, so each pipe
                        ' number follows a double space.
                        undefinedmsg(BadMsgCnt) = "Starting pipe " & Str(FirstPipeNum) & " - ending pipe " & Str(LastPipeNum) & "."
                    Else
                        undefinedmsg(BadMsgCnt) = "Pipe " & Str(FirstPipeNum) & "."
                    End If

                End If                          'type

            End With
        Next Lleg

        'If the undefined smooth dp1 pipes or unknown guys get too numerous use the first ten of them
        AllMsg = ""
        If BadMsgCnt > 0 Then
            DidIt = True
            ' Starting at 0 always includes the heading, followed by at most NumMsgLines leg
            ' lines. Example: 15 flagged legs show the heading and legs 1 to 10.
            For i = 0 To CInt(Minimum(BadMsgCnt, NumMsgLines))
                If Len(AllMsg) = 0 Then
                    AllMsg = AllMsg & undefinedmsg(i)
                Else
                    AllMsg = AllMsg & vbCrLf & undefinedmsg(i)
                End If
            Next i
            ShowMessage(AllMsg, MsgBoxStyle.Exclamation, -1)
        End If


        Return DidIt

    End Function
End Module
