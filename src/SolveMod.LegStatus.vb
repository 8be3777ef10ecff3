Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Math

Partial Module SolveMod

   ''' <summary>
   ''' Walks the leg pipe by pipe from its first junction, giving every pipe the tag and its status
   ''' and pushing them onto each junction reached. It stops at a junction that must stay
   ''' calculated; StoppedInLeg is set True only when that junction lies past the leg's first
   ''' junction.
   ''' </summary>
   Private Sub CloseLegByUser(ByRef LegIndex As Integer, ByRef ClosedByTag As String, ByRef StoppedInLeg As Integer)
      'closes internal pipes using user specified pipe closed by
      'does specific junctions
      'If Stopped = false then stopped by open section or multiple entering flow
      Dim OtherPipeIndex As Integer
      Dim TempNumOpenLegs As Integer
      Dim NextJct As Integer
      Dim FinalTag As String
      Dim FlowStatus As Integer
      Dim PIndex As Integer
      Dim NumFlowPipes As Integer
      Dim J As Integer
      Dim N As Integer
      Dim IsEnd As Boolean
      Dim NumIn As Integer
      Dim JStat As Integer
      Dim BuildTag As String

      'first closes the pipe connected to first jct
      NumFlowPipes = 0
      ' StoppedInLeg is an Integer here, so False stores 0 and True stores -1.
      StoppedInLeg = False
      FinalTag = ClosedByTag

      'sets status of pipe 1 to closed
      PIndex = SolverLegObj(LegIndex).PipeIndex(1)
      PipeObj(PIndex).PipeClosedBy = FinalTag
      ' One status, derived from the tag, is applied to every pipe and junction this walk marks.
      FlowStatus = GetStatusFromClosedBy(FinalTag)
      For J = 1 To SolverLegObj(LegIndex).NumPipes
         PIndex = SolverLegObj(LegIndex).PipeIndex(J)
         ' A pipe with model status 1 keeps that status, but its closed-by tag is still
         ' overwritten below.
         If PipeObj(PIndex).ModelStatus <> 1 Then
            PipeObj(PIndex).ModelStatus = FlowStatus
         End If
         PipeObj(PIndex).PipeClosedBy = FinalTag


         ' Runs twice for the first pipe (first junction, then its far end) and once for each
         ' later pipe, since NumFlowPipes stays 2 after the first pass.
         Do
            If NumFlowPipes = 0 Then
               NumFlowPipes = 1
               NextJct = SolverLegObj(LegIndex).FirstJctIndex
            ElseIf PipeObj(PIndex).UpstreamJctIndex = NextJct Then
               NumFlowPipes = 2
               NextJct = PipeObj(PIndex).DownstreamJctIndex
            Else
               NumFlowPipes = 2
               NextJct = PipeObj(PIndex).UpstreamJctIndex
            End If
            BuildTag = ""
            ' Index 0 has no junction object to mark, so it always stops the walk.
            If NextJct = 0 Then
               'Next jct is chamber or end of pipe cannot continue
               JStat = False
            Else
               JStat = True
               If JctObj(NextJct).JctType = 1 Then  'End junction
                  'allows flow through bidirectional if all other pipes are open
                  TempNumOpenLegs = 0
                  For N = 1 To JctObj(NextJct).NumberOfPipes
                     IsEnd = False
                     OtherPipeIndex = GetNthPipeIndex(NextJct, N, IsEnd)
                     If OtherPipeIndex > 0 Then
                        ' Counts open pipes (model status 0) at the junction that belong to other
                        ' legs; pipes of this leg never count.
                        If PipeObj(OtherPipeIndex).ModelStatus = 0 And PipeObj(OtherPipeIndex).PipeInWhichLeg <> LegIndex Then TempNumOpenLegs = TempNumOpenLegs + 1
                     End If
                  Next N

                  ' With more than two pipes and two or more other open pipes, the junction still
                  ' carries flow and must stay calculated.
                  If JctObj(NextJct).NumberOfPipes > 2 And TempNumOpenLegs > 1 Then
                     'Check For more than one open leg at end
                     JStat = False
                  ElseIf JctObj(NextJct).JBranch.IsThereBoundaryFlow And TempNumOpenLegs > 0 Then
                     ' An end junction with boundary flow stays calculated if any other open pipe
                     ' remains.
                     JStat = False
                  ElseIf JctObj(NextJct).NumberOfPipes > 2 Then
                     'gets the next junction final tag
                     BuildClosedByTags(NextJct, LegIndex, BuildTag, NumIn)
                  End If
               ElseIf IsBranchType(NextJct) Then 'Branch type
                  TempNumOpenLegs = 0
                  For N = 1 To JctObj(NextJct).NumberOfPipes
                     IsEnd = False
                     OtherPipeIndex = GetNthPipeIndex(NextJct, N, IsEnd)
                     If OtherPipeIndex > 0 Then
                        If PipeObj(OtherPipeIndex).ModelStatus = 0 And PipeObj(OtherPipeIndex).PipeInWhichLeg <> LegIndex Then TempNumOpenLegs = TempNumOpenLegs + 1
                     End If
                  Next N

                  If JctObj(NextJct).NumberOfPipes > 2 And TempNumOpenLegs > 1 Then
                     'Check For more than one open leg at branch
                     JStat = False
                  ElseIf JctObj(NextJct).NumberOfPipes > 2 Then
                     'gets the next junction final tag
                     BuildClosedByTags(NextJct, LegIndex, BuildTag, NumIn)
                  End If

               ElseIf JctObj(NextJct).JctType = 4 Then 'pump suction
                  ' Pump suction junctions stop the walk whenever they have more than one pipe,
                  ' whatever the other pipes' status.
                  If JctObj(NextJct).NumberOfPipes > 1 Then
                     JStat = False
                  End If
               ElseIf JctObj(NextJct).JctType = enumJunctionType.JunctionTypeChamber Then
                  If JctObj(NextJct).NumberOfPipes > 1 Then
                     JStat = False
                  End If
               ElseIf JctObj(NextJct).JctType = 24 Then  'Reference pressure end
                  ' A type 24 junction stops the walk only when it is a reference pressure and has
                  ' more than one pipe.
                  If JctObj(NextJct).IsReferencePressure() And JctObj(NextJct).NumberOfPipes > 1 Then
                     JStat = False
                  End If
               ElseIf JctObj(NextJct).JctType = 7 Or JctObj(NextJct).JctType = 27 Then 'Small flow pump
                  TempNumOpenLegs = 0
                  For N = 1 To JctObj(NextJct).NumberOfPipes
                     IsEnd = False
                     OtherPipeIndex = GetNthPipeIndex(NextJct, N, IsEnd)
                     If OtherPipeIndex > 0 Then
                        If PipeObj(OtherPipeIndex).ModelStatus = 0 And PipeObj(OtherPipeIndex).PipeInWhichLeg <> LegIndex Then TempNumOpenLegs = TempNumOpenLegs + 1
                     End If
                  Next N
                  ' Pipe count is not checked here: one other open pipe is allowed, two or more
                  ' stop the walk.
                  If TempNumOpenLegs > 1 Then
                     JStat = False
                  Else
                     'gets the next junction final tag
                     BuildClosedByTags(NextJct, LegIndex, BuildTag, NumIn)
                  End If
               ElseIf JctObj(NextJct).JctType = 9 Then 'Control valve
                  If JctObj(NextJct).ModelStatus = 5 Then 'closed by trip or user
                     JStat = False
                     ' A closed valve stops the walk but still receives this leg's tag.
                     JctObj(NextJct).JctClosedBy = FinalTag
                  ElseIf JctObj(NextJct).JControlValve.ValveType <> 3 Then
                     ' Valves of type 3 never stop the walk here unless closed; other types stop
                     ' it unless they always control or are inadequate.
                     If Not JctObj(NextJct).JControlValve.AlwaysControl And JctObj(NextJct).GetJctState() <> jctstatusEnum.jctstatusInadequate Then
                        'inadequate
                        JStat = False
                     End If
                  End If
               ElseIf JctObj(NextJct).JctType = 10 Then 'pressure regulator
                  If JctObj(NextJct).ModelStatus = 5 Then 'closed by trip or user
                     JStat = False
                     JctObj(NextJct).JctClosedBy = FinalTag
                  End If
               ElseIf JctObj(NextJct).JctType = 16 Then 'mixing point
                  TempNumOpenLegs = 0
                  For N = 1 To JctObj(NextJct).NumberOfPipes
                     IsEnd = False
                     OtherPipeIndex = GetNthPipeIndex(NextJct, N, IsEnd)
                     If OtherPipeIndex > 0 Then
                        If PipeObj(OtherPipeIndex).ModelStatus = 0 And PipeObj(OtherPipeIndex).PipeInWhichLeg <> LegIndex Then TempNumOpenLegs = TempNumOpenLegs + 1
                     End If
                  Next N

                  ' Here a junction with two pipes can stop the walk, unlike branches, which need
                  ' more than two.
                  If JctObj(NextJct).NumberOfPipes > 1 And TempNumOpenLegs > 1 Then
                     'Check for more than one open leg at mixing point
                     JStat = False
                  ElseIf JctObj(NextJct).ModelStatus = 0 And TempNumOpenLegs > 0 And JctObj(NextJct).SpecialConditionSolver = 0 Then
                     'Mixing point open with some questionable connectivity - Fix closing legs off at open mixing points.
                     JStat = False
                  ElseIf JctObj(NextJct).NumberOfPipes > 1 Then
                     'gets the next junction final tag
                     BuildClosedByTags(NextJct, LegIndex, BuildTag, NumIn)
                  End If
               End If
            End If

            'puts the final tag in the building tag at junctions
            If JStat Then
               ' Junctions with model status 1, 5, 2 or 7 keep it; all others take the leg's
               ' status. The closed-by tag is set in every case.
               Select Case JctObj(NextJct).ModelStatus
                  Case 1 'open junction attached to external pipes
                  Case 5 'closed by trip or user
                  Case 2, 7 'partially open junction attached to external pipes
                  Case Else
                     JctObj(NextJct).ModelStatus = FlowStatus
               End Select

               ' A tag built from the junction's other legs takes precedence over this leg's tag,
               ' for the junction only.
               If Len(BuildTag) > 0 Then
                  JctObj(NextJct).JctClosedBy = BuildTag
               Else
                  JctObj(NextJct).JctClosedBy = FinalTag
               End If
            Else
               'the next junction in this leg is the calculated junction
               If NumFlowPipes = 2 Then
                  ' A stop at the leg's first junction does not end the walk; only a stop past it
                  ' returns early.
                  StoppedInLeg = True
                  Exit Sub
               End If
            End If
         Loop Until NumFlowPipes = 2
      Next J

   End Sub


   ''' <summary>
   ''' IncludeClosed is passed straight to SetupSolverLegObjects, which fills SolverLegObj and
   ''' NumSolverLegObjs.
   ''' </summary>
   Private Sub DetermineLegsNew(ByRef IncludeClosed As Boolean, Optional ByRef ShowFormIterateMessages As Boolean = False)

      'organizes the legs and sets up the other use variables
      Dim SizeVar As Integer

      If ShowFormIterateMessages Then
         Dim TempStr As String
         TempStr = "Determining connectivity..."
         AddMessageToIterateForm(TempStr)
         ' Scrolls to the newest message; DoEvents lets the form repaint before the setup runs.
         FORMIterate.LST_Message.TopIndex = FORMIterate.LST_Message.Items.Count - 1
         System.Windows.Forms.Application.DoEvents()
      End If

      'sets up the junction and leg objects for the global index leg pipe and junction
      SetupSolverLegObjects(IncludeClosed)

      'dimensions the variables
      SizeVar = NumSolverLegObjs
      If SizeVar < 1 Then
         SizeVar = 1
      End If

   End Sub

   ''' <summary>
   ''' Gives each leg a type from its end junctions, then walks it to set solution status on its
   ''' pipes and junctions. Later checks overwrite earlier ones, so the last match wins.
   ''' </summary>
   Public Sub DetermineLegStatus(Optional ByRef ShowFormIterateMessages As Boolean = False)
      'variables

      Dim LegIndex As Integer
      Dim PipeIndex, NextJctIndex, PreviousJctIndex As Integer
      Dim JctIndex, LegID, N, OPI, FlowStatus, JctStatus As Integer
      Dim IsUpstream As Boolean

      If ShowFormIterateMessages Then
         If IsFormLoaded("FormIterate") = True Then
            If FORMIterate.Visible Then
               Dim TempStr As String
               TempStr = "Determining status..."
               AddMessageToIterateForm(TempStr)
            End If
         End If
      End If

      For LegIndex = 1 To NumSolverLegObjs
         'sets the beginning leg and its junctions
         SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeVariable
         ' 0 leaves marked pipes and junctions open; 8 is used when the leg starts at a closed
         ' pipe.
         FlowStatus = 0

         If JctObj(SolverLegObj(LegIndex).FirstJctIndex).JctType = enumJunctionType.JunctionTypeControlValve Then
            JctIndex = SolverLegObj(LegIndex).FirstJctIndex
            If JctIsPSV(JctIndex) Then 'PSV
               SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeDependentDirect
            ElseIf JctIsFCV(JctIndex) Then ' upstream FLOW control
               SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeSetInternal
            End If
         End If
         ' Checked after the first junction, so a PRV or flow control valve here overrides the
         ' type from the first end.
         If JctObj(SolverLegObj(LegIndex).LastJctIndex).JctType = enumJunctionType.JunctionTypeControlValve Then
            JctIndex = SolverLegObj(LegIndex).LastJctIndex

            JctIndex = SolverLegObj(LegIndex).LastJctIndex
            'If pressure regulator control the junction is known
            If JctIsPRV(JctIndex) Then
               SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeDependentDirect
            ElseIf JctIsFCV(JctIndex) Then ' downstream FLOW control
               SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeSetInternal
            End If
         End If

         If JctObj(SolverLegObj(LegIndex).FirstJctIndex).JctType = enumJunctionType.JunctionTypePressureControlledPump Then 'Control suction pressure pump
            JctIndex = SolverLegObj(LegIndex).FirstJctIndex

            If JctIsControlSuctionPressurePump(JctIndex) Then
               SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeDependentDirect
            End If

         End If

         If JctObj(SolverLegObj(LegIndex).LastJctIndex).JctType = enumJunctionType.JunctionTypePressureControlledPump Then
            JctIndex = SolverLegObj(LegIndex).LastJctIndex

            If JctIsControlDischargePressurePump(JctIndex) Then
               SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeDependentDirect
            End If

         End If

         ' Type 28 at the first junction overrides any control type set above, but the closed
         ' checks below still override it.
         If JctObj(SolverLegObj(LegIndex).FirstJctIndex).JctType = 28 Then
            SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeDependent
         End If


         With SolverLegObj(LegIndex)
            JctIndex = .FirstJctIndex
            PipeIndex = .PipeIndex(1)
            ' If the first stored pipe does not touch the first junction, LastPipeIndex(False)
            ' becomes the starting pipe.
            If PipeObj(PipeIndex).UpstreamJctIndex <> JctIndex And PipeObj(PipeIndex).DownstreamJctIndex <> JctIndex Then
               PipeIndex = .LastPipeIndex(False)
            End If
         End With

         'Legs starting at a closed pipe are set as closed
         If PipeIndex > 0 Then
            ' Any nonempty closed-by tag makes the whole leg closed with status 8, overriding the
            ' types set above.
            If Len(PipeObj(PipeIndex).PipeClosedBy) > 0 Then
               'pipe closed
               SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed
               FlowStatus = 8
            End If
         End If

         ' The walk ends once NextJctIndex stays -1, that is at the last junction or when no pipe
         ' is left to follow.
         Do

            'Determines the active junction
            If JctObj(JctIndex).JctType = enumJunctionType.JunctionTypeReliefValve And Not SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed _
                        And ReliefValveType(JctIndex) <= 2 And JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusClosed Then
               ' Only closed relief valves of type 1 or 2 close the leg; type 1 also needs
               ' SpecialConditionSolver 0.
               Select Case ReliefValveType(JctIndex)
                  Case 2 'PSV
                     If JctObj(JctIndex).ModelStatus = 0 Then
                        SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed
                     End If
                  Case 1 'PRV – Downstream
                     If JctObj(JctIndex).ModelStatus = 0 And JctObj(JctIndex).SpecialConditionSolver = 0 Then
                        SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed
                     End If
               End Select
            ElseIf IsDeadEndType(JctIndex) And Not (SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed) Then
               SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed
            ElseIf JctObj(JctIndex).JctType = 3 And Not JctObj(JctIndex).IsReferencePressure() And
                Not SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed Then
               ' These set types never replace a closed type already given to the leg.
               SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeSetExternal
            ElseIf JctIsFlowPump(JctIndex) And Not SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeClosed Then
               SolverLegObj(LegIndex).LegType = CLegObject.legtypeEnum.legtypeSetInternal
            End If


            'Determines the junction status
            If JctObj(JctIndex).NumLegsAtJct < JctObj(JctIndex).NumberOfPipes Then
               'Not all of the pipes at the junction have been assigned to legs so it is still
               ' a solution junction or it is closed.
            ElseIf JctObj(JctIndex).NumLegsAtJct > 1 Then
               'More than one leg attached to junction
               JctStatus = True
               ' True is stored as -1, so the test after this loop reads JctStatus as still True.
               For N = 1 To JctObj(JctIndex).NumLegsAtJct
                  OPI = JctObj(JctIndex).LegsAtJct(N)
                  If LegIndex <> OPI And SolverLegObj(OPI).LegType <> CLegObject.legtypeEnum.legtypeClosed Then
                     'There is another open leg at this junction, so junction will be calculated
                     'the old way.  It will also be set to an unsolved status.
                     JctStatus = False
                     Exit For
                  End If
               Next N
               ' Still True: the junction takes the leg's status; otherwise it is left unsolved as
               ' 0.
               If JctStatus = -1 Then
                  JctObj(JctIndex).SolutionStatus = FlowStatus
               Else
                  JctObj(JctIndex).SolutionStatus = 0
               End If
            ElseIf IsKnownPressure(JctIndex) Then
               ' A known-pressure junction with a single leg always stays a solution junction.
               JctObj(JctIndex).SolutionStatus = 0
            Else
               JctObj(JctIndex).SolutionStatus = FlowStatus
            End If

            NextJctIndex = -1
            If Not JctIndex = SolverLegObj(LegIndex).LastJctIndex And PipeIndex > 0 Then
               ' False is 0 here, which keeps the loop running.
               NextJctIndex = False
               PipeObj(PipeIndex).SolutionStatus = FlowStatus

               'finds the next junction
               JctIndex = PipeObj(PipeIndex).GetOtherJctIndex(JctIndex)

               'does all status' checks at the next junction
               With JctObj(JctIndex)
                  ' Only pipes 1 and 2 are looked at, so the walk continues on whichever of those
                  ' is not the pipe just used.
                  If .NumLegsAtJct = 0 Then 'all pipes have closed legs or are closed
                     .SolutionStatus = FlowStatus
                     If .PipeIndex(1) = PipeIndex Then
                        PipeIndex = .PipeIndex(2)
                     Else
                        PipeIndex = .PipeIndex(1)
                     End If
                  ElseIf .NumOpenLegsAtJct = 0 And SolverLegObj(LegIndex).LegType < 8 Then
                     'the junction is attached to no open legs
                     'The next section of code takes care of one-way flow
                     .SolutionStatus = FlowStatus
                     ' Despite the name, this holds a pipe index: the first other pipe of this leg
                     ' at the junction, or 0 so the walk stops.
                     PreviousJctIndex = 0
                     For N = 1 To .NumberOfPipes
                        IsUpstream = False
                        LegID = GetNthPipeIndex(JctIndex, N, IsUpstream)
                        If LegID > 0 And LegID <> PipeIndex Then
                           'mark the last open pipe index so the loop for n goes there
                           If PipeObj(LegID).PipeInWhichLeg = LegIndex Then
                              'Set the pipe as the previous leg.
                              PreviousJctIndex = LegID
                              Exit For
                           End If
                        End If
                     Next N
                     PipeIndex = PreviousJctIndex
                  Else
                     'leg ends at this junction
                     If .NumLegsAtJct = .NumberOfPipes Then
                        .SolutionStatus = FlowStatus
                     End If
                     ' The junction is shared with other open legs, so the walk ends here; its
                     ' status is set only when every pipe belongs to a leg.
                     PipeIndex = 0
                  End If
               End With
            End If
         Loop While NextJctIndex = False

      Next LegIndex

   End Sub


   Private Function DP_PumpSuctionControl(ByRef jct As Integer, ByRef Leg As Integer) As Single

      Exit Function

   End Function

   ''' <summary>
   ''' Steady analysis only. Totals are in Btu/s and scaled to preferred unit 25;
   ''' TotalInFlowEnergy(1) is inflow, (-1) is outflow.
   ''' </summary>
   Public Sub DispGenEnergy()
      Dim DataUnit As String
      Dim JI As Integer
      Dim TotalEnergyGain, TotalEnergyLoss As Single

      If FORMMDI.AnalysisType <> analysisTypeEnum.analysisTypeSteady Then Exit Sub

      JI = 1
      DataUnit = COMPDATA.ParameterData.PreferredUnits(25)
      TotalEnergyGain = Convert_From_Btu_p_s(DataUnit) * TotalInFlowEnergy(JI) 'flow in general
      FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Energy Inflow") & "= " & FormattedNumber(TotalEnergyGain, TotalEnergyGain, TotalEnergyGain, COMPDATA.OutputData.Digits) & " " & Trim(DataUnit))
      TotalEnergyLoss = Convert_From_Btu_p_s(DataUnit) * TotalInFlowEnergy(-1) 'flow out general
      FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Energy Outflow") & "= " & FormattedNumber(TotalEnergyLoss, TotalEnergyLoss, TotalEnergyLoss, COMPDATA.OutputData.Digits) & " " & Trim(DataUnit))

   End Sub


   Public Sub DispGenEnergyBal()
      Dim JI As Integer
      Dim DataUnit As String
      Dim EnergyOut As Single
      Dim ZeroEnergyCheck As Integer
      Dim PipeIndex As Integer
      Dim tempTRef As Double
      Dim tempTRefinF As Double
      Dim EnergyTolerance As Single

      If FORMMDI.AnalysisType <> analysisTypeEnum.analysisTypeSteady Then Exit Sub


      ' When both solution types are 1, the larger of the two absolute tolerances applies.
      If COMPDATA.SolutionData.TemperatureEnthalpyType = 1 And COMPDATA.SolutionData.FlowType = 1 Then
         EnergyTolerance = CommonNumbers.Maximum(AbsTemperatureEnthalpyTolerance, AbsFlowTolerance)
      Else
         EnergyTolerance = AbsTemperatureEnthalpyTolerance
      End If

      DataUnit = COMPDATA.ParameterData.PreferredUnits(25)
      'First calculate flow data into and out of all junctions
      For JI = 1 To MaxJctIndex

         ' Known-pressure, flow control, type 15, pressure-controlled pump and type 3 junctions
         ' are not checked.
         If Not IsKnownPressure(JI) And Not JctIsFCV(JI) _
            And JctObj(JI).JctType <> 15 _
            And JctObj(JI).JctType <> enumJunctionType.JunctionTypePressureControlledPump _
            And JctObj(JI).JctType <> 3 Then


            tempTRef = CalcTRef(JI)
            ZeroEnergyCheck = 0

            'Use flow energy
            If JctObj(JI).FlowJct = 0 Then
               ' With no boundary flow, the net energy into the junction should be zero.
               EnergyOut = Abs(FlowEnergyIntoJct(JI)) 'includes basic and general capacity jcts
            ElseIf JctFluidSource(JI) Then
               ' Flag 1 uses Temperature_InFlowPipe directly as enthalpy; otherwise it is a
               ' temperature converted to enthalpy at the junction's stagnation output pressure,
               ' using the first pipe.
               If JctObj(JI).JBranch.BoundaryTempEnthFlag = 1 Then
                  EnergyOut = Abs(FlowEnergyIntoJct(JI) - JctObj(JI).FlowJct * Temperature_InFlowPipe(JI))
               Else
                  PipeIndex = JctObj(JI).PipeIndex(1)
                  tempTRefinF = CDouble(CStr(Temperature_InFlowPipe(JI)), False, False)
                  EnergyOut = Abs(FlowEnergyIntoJct(JI) - JctObj(JI).FlowJct * H_From_T(tempTRefinF, JctObj(JI).OutputPressureStag, PipeIndex))
               End If
            Else
               ' Boundary flow is taken to leave at the junction's stagnation output enthalpy.
               EnergyOut = Abs(FlowEnergyIntoJct(JI) - JctObj(JI).FlowJct * JctObj(JI).OutputEnthalpyStag)
            End If

            If COMPDATA.SolutionData.TemperatureEnthalpyType = 0 Then
               ' With type 0 the residual may reach ten times the largest inflow; otherwise, e.g.
               ' tolerance 0.001 and largest inflow 500 Btu/s warn above 5 Btu/s.
               If EnergyOut > 10 * MaxFlowEnergyIntoJct(JI) Then
                  ZeroEnergyCheck = -1
               End If
            Else
               If EnergyOut > 10 * EnergyTolerance * MaxFlowEnergyIntoJct(JI) Then
                  ZeroEnergyCheck = -1
               End If
            End If


            If ZeroEnergyCheck = -1 Then
               FORMOutput.WarningLevel = 3
               FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Energy may not be balanced at Junction xxxx", ToSTR(JctObj(JI).Number)) & " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "total") & "= " & ToSTR(Convert_From_Btu_p_s(DataUnit) * EnergyOut) & " " & Trim(DataUnit) & ")")
            End If
         End If
      Next JI
      'Compare the pipe enthalpy/temperatures at junctions with two pipes
      For JI = 1 To MaxJctIndex
         ' Only two-pipe junctions are compared; end junctions (type 1) only when they have no
         ' boundary flow, and types 15 and 26 and pressure-controlled pumps never.
         If JctObj(JI).NumberOfPipes = 2 Then
            If Not JctObj(JI).JctType = enumJunctionType.JunctionTypePressureControlledPump And Not JctObj(JI).JctType = 15 _
               And (JctObj(JI).JctType <> 1 Or JctObj(JI).FlowJct = 0) And Not JctObj(JI).JctType = 26 Then
               If Not CheckSameEnthalpyInOutPipes(JI, False) Then
                  FORMOutput.WarningLevel = 3
                  FORMOutput.LST_GeneralWarnings.Items.Add("***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "WARNING") & "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "The inlet and outlet pipes at Junction xxxx do not have the same stagnation enthalpy.", ToSTR(JctObj(JI).Number)))
               End If
            End If
         End If
      Next JI

   End Sub

End Module
