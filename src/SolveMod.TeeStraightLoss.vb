Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Partial Module SolveMod

#Region "Tee Loss Coefficient"
    ''' <summary>
    ''' Returns the loss coefficient of pipe PipeIndex at tee JctIndex for the given Pattern.
    ''' FlowPipeTee(1..3) holds the straight, branch and supply flows, in that order. It is ByRef
    ''' and may be rewritten here when a split falls below the minimum, so the caller sees the
    ''' changed flows. Angle is ByVal, so the flips and caps below stay local.
    ''' </summary>
    Private Function TeeStraightLoss(ByRef FlowPipeTee() As Double, ByRef Pattern As Integer, ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByVal Angle As Single) As Single
        ' ********************************************************************************
        ' Description:   If this function called, it is assumed that the pipe is the straight
        '               pipe
        '
        ' Called By:      TeeLoss
        '
        ' Calls:          TEEMod.TAU, TEEMod.APrime, TEEMod.A_Tee, TEEMod.MillerTeeBranchFlow,
        '               DensityStaticInPipe, FindPipeEndpoint, DynPressureInPipe_Arrow
        '
        ' Arguments        Intent     Type        Description
        ' ----------       --------   --------    --------------
        ' FlowPipeTee      inout      Double      flow in the three pipe connected to the tee
        ' Pattern          in         Integer     Tee pattern
        ' JctIndex         in         Integer     Tee junction index
        ' PipeIndex        in         Integer     pipe loss calculated in
        ' Angle            in         Single      branch pipe angle
        '
        ' Local Variable    Dimension       Description            Method
        ' --------------   -----------    -------------------   -----------------------------
        ' angrad             NA            Branch pipe angle in radian
        ' StraightLoss       NA            Loss coefficient for the straight pipe
        ' BranchLoss         NA            Loss coefficient for the branch pipe
        '
        ' ********************************************************************************

        ' Variable dictionary (alphabetically)
        Dim APrime As Single                        ' temporary loss factor for bull plug tee
        Dim Area As Single                          ' velocity in the reference pipe
        Dim ATemp As Single                         ' Temporary area ratio
        Dim BranchFlow As Single                    ' Branch flow factor
        Dim BranchLoss As Single                    ' Loss coefficient for the branch pipe
        Dim BranchTemp As Single                    ' Temporary branch coefficient
        Dim Branch_Flow As Single                   ' velocity in the pipe
        Dim DensTemp As Single                      ' temporary density ratio
        Dim EndPoint As Integer                     ' Endpoint index
        Dim RefEndPoint As Integer                  ' Endpoint index of the reference pipe
        Dim StraightLineLoss As Single              ' Loss coefficient for the straight line
        Dim StraightLoss As Single                  ' Loss coefficient for the straight pipe
        Dim StraightTemp As Single                  ' Temporary straight coefficient
        Dim angrad As Single                        ' Temporary angle in radian
        Dim branch_pipe As Integer                  ' Branch pipe index
        Dim ref_pipe As Integer                     ' Reference pipe index for the calculation
        Dim s_pipe As Integer                       ' Supply pipe index
        Dim straight_pipe As Integer                ' Straight pipe index
        Dim FTemp As Single                         ' Temp variable
        Dim FTemp2 As Single                        ' Temp variable

        ' paragraph 1
        ' -----------

        'Initialize the minimum flow split
        Dim fraction As Single
        ' Any value outside 0 to 0.1, negatives included, falls back to the default split.
        If UserMinFlowSplit >= 0 And UserMinFlowSplit <= 0.1 Then
            fraction = UserMinFlowSplit
        Else
            fraction = 0.001  'The default value is 0.001.
        End If

        ' paragraph 2
        ' -----------

        If JctObj(JctIndex).JTeeWye.LossType = 2 Then
            ' With loss type 2, every pipe of this tee gets zero loss and no flow is adjusted.
            StraightLoss = 0.0F
        Else
            ' case Tee pattern numbers

            With JctObj(JctIndex)
                ' The order of PipeIndex(1..3) must match FlowPipeTee(1..3), since every pattern
                ' pairs the two by position.
                straight_pipe = .PipeIndex(1)   'straight pipe index
                branch_pipe = .PipeIndex(2)     'branch line index
                s_pipe = .PipeIndex(3)          'supply line index
            End With

            ' Pattern is expected to be 1 to 6. There is no Case Else, so any other value returns
            ' 0.
            Select Case Pattern

                Case 1
                    ' pipe name (Pattern number): straight pipe ( 1 )

                    If PipeIndex = straight_pipe Then
                        ' The straight pipe is the reference for this pattern, so its own
                        ' coefficient is zero. The other pipes are expressed relative to its
                        ' velocity.
                        StraightLoss = 0.0F
                    Else
                        ' the straight pipe angle for the fluent network model
                        Angle = 180 - Angle
                        If Angle > 90 Then Angle = 90

                        ' The factor is pi/180. Example: 60 degrees gives about 1.0472 rad, whose
                        ' cosine is 0.5.
                        angrad = CSng(0.01745329277777778 * Angle)                                         ' define angle as radian
                        ref_pipe = straight_pipe
                        EndPoint = FindPipeEndpoint(ref_pipe, JctIndex)
                        ' Area holds the reference velocity here, flow divided by (area ×
                        ' density), and not a cross-section.
                        Area = CSng((FlowPipeTee(1)) / (PipeObj(ref_pipe).Area(diaChangeEnum.diaSolverReduced) * DensityStaticInPipe(ref_pipe, EndPoint, FlowPipeTee(1))))  ' pipe1 velocity
                        EndPoint = FindPipeEndpoint(straight_pipe, JctIndex)
                        DensTemp = DensityStaticInPipe(straight_pipe, EndPoint, FlowPipeTee(1)) ' density of the straight pipe
                        EndPoint = FindPipeEndpoint(s_pipe, JctIndex)
                        DensTemp = DensTemp / DensityStaticInPipe(s_pipe, EndPoint, FlowPipeTee(3))             ' density ratio

                        ' FTemp is the flow split: the supply-to-straight flow ratio scaled by the
                        ' density ratio. Example: FlowPipeTee(3)=2, FlowPipeTee(1)=10, DensTemp=1
                        ' gives 0.2.
                        FTemp = System.Math.Abs(FlowPipeTee(3) / FlowPipeTee(1) * DensTemp)
                        If FTemp < fraction Then
                            FTemp = fraction        ' minimum flow split
                            ' Rewrites the supply flow so it matches the clamped split, keeping
                            ' its sign. Sign(0) is 0, so a supply flow of exactly zero stays zero
                            ' even though FTemp is raised.
                            FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * FTemp * System.Math.Abs(FlowPipeTee(1) / DensTemp)
                        End If
                        ' The upper clamp does not rewrite any flow; only the lower clamp feeds
                        ' back into FlowPipeTee.
                        If FTemp > 1 Then FTemp = 1
                        ATemp = PipeObj(s_pipe).Area(diaChangeEnum.diaSolverReduced) / PipeObj(ref_pipe).Area(diaChangeEnum.diaSolverReduced) 'area ratio (pipe(x)/pipe(1))

                        ' Each non-reference pipe has its own correlation. If PipeIndex matches
                        ' neither, APrime and Branch_Flow stay 0 and the loss is 0.
                        If PipeIndex = s_pipe Then
                            EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                            Branch_Flow = CSng((FlowPipeTee(3)) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(3))))
                            ' Example: FTemp=0.5, ATemp=1, Angle=90 makes the bracket 1 + 0.25 - 0
                            ' = 1.25, which is then scaled by TEEMod.APrime.
                            APrime = CSng(TEEMod.APrime(FTemp, ATemp, Angle) * (1 + (FTemp / ATemp) ^ 2 - 2 * (FTemp / ATemp) * System.Math.Cos(angrad)))
                        ElseIf PipeIndex = branch_pipe Then
                            EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                            Branch_Flow = CSng((FlowPipeTee(2)) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(2))))
                            APrime = CSng(TEEMod.TAU(FTemp, ATemp) * FTemp ^ 2)
                        End If

                        ' The 1e-10 threshold keeps a near-zero pipe velocity from blowing up the
                        ' squared ratio.
                        If Abs(Branch_Flow) > 0.0000000001 Then
                            ' Rebases the coefficient from the reference velocity to this pipe's
                            ' velocity. Example: APrime=0.5, Area=4, Branch_Flow=2 gives 0.5 × 4 =
                            ' 2.0.
                            StraightLoss = CSng(APrime * (Area / Branch_Flow) ^ 2)
                        Else
                            StraightLoss = 0.0F
                        End If
                    End If      ' not reference line

                    ' paragraph 4
                    ' -----------
                Case 2
                    ' pipe name (Pattern number): branch pipe ( 2 )

                    If PipeIndex = branch_pipe Then
                        ' The branch pipe acts as the straight reference in this pattern, so its
                        ' own loss is zero.
                        StraightLoss = 0.0F
                    Else
                        ' replace branch pipe to the straight pipe for the calculation

                        ' paragraph 4a
                        ' ---------

                        ref_pipe = branch_pipe
                        EndPoint = FindPipeEndpoint(branch_pipe, JctIndex)
                        DensTemp = DensityStaticInPipe(branch_pipe, EndPoint, FlowPipeTee(2))                                           ' density of the new straight pipe
                        EndPoint = FindPipeEndpoint(s_pipe, JctIndex)
                        DensTemp = DensTemp / DensityStaticInPipe(s_pipe, EndPoint, FlowPipeTee(3))             ' density ratio
                        FTemp = System.Math.Abs(FlowPipeTee(3) / FlowPipeTee(2) * DensTemp)
                        If FTemp < fraction Then
                            FTemp = fraction
                            FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * FTemp * System.Math.Abs(FlowPipeTee(2) / DensTemp)
                        End If
                        If FTemp > 1 Then FTemp = 1  'Avoid FTemp is greater than 1.
                        ' The area ratio here is relative to the branch pipe, not to pipe 1.
                        ATemp = PipeObj(s_pipe).Area(diaChangeEnum.diaSolverReduced) / PipeObj(ref_pipe).Area(diaChangeEnum.diaSolverReduced)     'area ratio (pipe(x)/pipe(2))

                        ' paragraph 4b
                        ' ---------

                        If Angle > 90 Then Angle = 90

                        angrad = CSng(0.01745329277777778 * Angle)                                         ' define angle as radian
                        ' FTemp2 is the reference dynamic pressure. Dividing by the target pipe's
                        ' dynamic pressure below converts the coefficient to that pipe's basis.
                        FTemp2 = CSng(DynPressureInPipe_Arrow(JctIndex, ref_pipe, 0, True, True))   ' dynamic pressure in the new straight pipe


                        ' paragraph 4c
                        ' ---------

                        If PipeIndex = straight_pipe Then
                            ' straight 
                            If Angle < 75 Then
                                StraightTemp = CSng(1 - (1 - FTemp) ^ 2 - 2 * System.Math.Cos(angrad) * FTemp ^ 2 / ATemp)
                            Else
                                StraightTemp = CSng(1.55 * FTemp - FTemp ^ 2)
                            End If
                            ' A zero straight flow gives zero loss instead of dividing by that
                            ' pipe's dynamic pressure.
                            If FlowPipeTee(1) <> 0 Then
                                StraightLineLoss = CSng(StraightTemp * FTemp2 / DynPressureInPipe_Arrow(JctIndex, straight_pipe, 0, True, True))
                            Else
                                StraightLineLoss = 0.0F
                            End If
                            StraightLoss = StraightLineLoss

                        ElseIf PipeIndex = s_pipe Then
                            ' branch
                            BranchTemp = CSng(TEEMod.A_Tee(FTemp, ATemp) * (1 + (FTemp / ATemp) ^ 2 - 2 * (1 - FTemp) ^ 2 - 2 * System.Math.Cos(angrad) * FTemp ^ 2 / ATemp))
                            ' A zero supply flow gives zero loss instead of dividing by the supply
                            ' pipe's dynamic pressure.
                            If FlowPipeTee(3) <> 0 Then
                                BranchLoss = CSng(BranchTemp * FTemp2 / DynPressureInPipe_Arrow(JctIndex, s_pipe, 0, True, True))
                            Else
                                BranchLoss = 0.0F
                            End If
                            StraightLoss = BranchLoss

                        End If
                    End If

                    ' paragraph 5
                    ' -----------
                Case 3
                    ' pipe name (Pattern number): supply pipe ( 4 )

                    If PipeIndex = branch_pipe Then
                        ' The branch pipe is the reference here, so its own loss is zero.
                        StraightLoss = 0.0F
                    Else

                        'paragraph 5a'
                        If Angle > 90 Then Angle = 90
                        angrad = CSng(0.01745329277777778 * Angle)                                         ' define angle as radian

                        ref_pipe = branch_pipe      'define branch pipe as a new straight
                        EndPoint = FindPipeEndpoint(ref_pipe, JctIndex)
                        ' As in pattern 1, Area holds the reference (branch) velocity.
                        Area = CSng(FlowPipeTee(2) / (PipeObj(ref_pipe).Area(diaChangeEnum.diaSolverReduced) * DensityStaticInPipe(ref_pipe, EndPoint, FlowPipeTee(2))))  ' new straight pipe velocity

                        EndPoint = FindPipeEndpoint(branch_pipe, JctIndex)
                        DensTemp = DensityStaticInPipe(branch_pipe, EndPoint, FlowPipeTee(2))
                        EndPoint = FindPipeEndpoint(s_pipe, JctIndex)
                        DensTemp = DensTemp / DensityStaticInPipe(s_pipe, EndPoint, FlowPipeTee(3))       ' density ratio
                        FTemp = System.Math.Abs(FlowPipeTee(3) / FlowPipeTee(2) * DensTemp)
                        If FTemp < fraction Then
                            FTemp = fraction
                            FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * FTemp * System.Math.Abs(FlowPipeTee(2) / DensTemp)
                        End If
                        If FTemp > 1 Then FTemp = 1

                        ATemp = PipeObj(s_pipe).Area(diaChangeEnum.diaSolverReduced) / PipeObj(ref_pipe).Area(diaChangeEnum.diaSolverReduced)      'area ratio
                        If PipeIndex = s_pipe Then
                            EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                            Branch_Flow = CSng(FlowPipeTee(3) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(3)))) 'supply pipe velocity for the original tee
                            APrime = CSng(TEEMod.APrime(FTemp, ATemp, Angle) * (1 + (FTemp / ATemp) ^ 2 - 2 * (FTemp / ATemp) * System.Math.Cos(angrad)))
                        ElseIf PipeIndex = straight_pipe Then
                            EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                            Branch_Flow = CSng((FlowPipeTee(1)) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(1))))
                            APrime = CSng(TEEMod.TAU(FTemp, ATemp) * FTemp ^ 2)
                        End If

                        If Abs(Branch_Flow) > 0.0000000001 Then
                            StraightLoss = CSng(APrime * (Area / Branch_Flow) ^ 2) ' straight pipe loss coefficient
                        Else
                            StraightLoss = 0.0F
                        End If
                    End If

                    ' paragraph 6
                    ' -----------
                Case 4
                    ' pipe name (Pattern number): return pipe ( 6 )

                    If PipeIndex = straight_pipe Then
                        ' The straight pipe is the reference here, so its own loss is zero.
                        StraightLoss = 0.0F
                    Else
                        ref_pipe = straight_pipe
                        EndPoint = FindPipeEndpoint(straight_pipe, JctIndex)
                        DensTemp = DensityStaticInPipe(straight_pipe, EndPoint, FlowPipeTee(1))                                           ' density of the straight pipe
                        EndPoint = FindPipeEndpoint(s_pipe, JctIndex)
                        DensTemp = DensTemp / DensityStaticInPipe(s_pipe, EndPoint, FlowPipeTee(3))             ' density ratio
                        ' The split is worked out before the angle flip because it does not depend
                        ' on the angle.
                        FTemp = System.Math.Abs(FlowPipeTee(3) / FlowPipeTee(1) * DensTemp)
                        If FTemp < fraction Then
                            FTemp = fraction
                            FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * FTemp * System.Math.Abs(FlowPipeTee(1) / DensTemp)
                        End If
                        If FTemp > 1 Then FTemp = 1  'Avoid FTemp is greater than 1.
                        ATemp = PipeObj(s_pipe).Area(diaChangeEnum.diaSolverReduced) / PipeObj(ref_pipe).Area(diaChangeEnum.diaSolverReduced)     'area ratio (pipe(x)/pipe(1))

                        ' straight angle and branch angle is flipped
                        Angle = 180 - Angle

                        ' This flip happens after the split is set. Example: 30 becomes 150 and is
                        ' then capped at 90.
                        If Angle > 90 Then Angle = 90
                        angrad = CSng(0.01745329277777778 * Angle)    ' define angle as radian

                        ' branch line
                        BranchTemp = CSng(TEEMod.A_Tee(FTemp, ATemp) * (1 + (FTemp / ATemp) ^ 2 - 2 * (1 - FTemp) ^ 2 - 2 * System.Math.Cos(angrad) * FTemp ^ 2 / ATemp))
                        ' straight line
                        If Angle < 75 Then
                            ' Both coefficients are computed, but only the one for PipeIndex is
                            ' used below.
                            StraightTemp = CSng(1 - (1 - FTemp) ^ 2 - 2 * System.Math.Cos(angrad) * FTemp ^ 2 / ATemp)
                        Else
                            StraightTemp = CSng(1.55 * FTemp - FTemp ^ 2)
                        End If

                        FTemp2 = CSng(DynPressureInPipe_Arrow(JctIndex, ref_pipe, 0, True, True)) ' temporary variable for pressure
                        If PipeIndex = branch_pipe Then
                            If FlowPipeTee(2) <> 0 Then
                                ' The branch pipe takes the straight-line form here because the
                                ' straight and branch roles are swapped in this pattern.
                                StraightLineLoss = CSng(StraightTemp * FTemp2 / DynPressureInPipe_Arrow(JctIndex, branch_pipe, 0, True, True))
                            Else
                                StraightLineLoss = 0.0F
                            End If
                            StraightLoss = StraightLineLoss
                        ElseIf PipeIndex = s_pipe Then
                            If FlowPipeTee(3) <> 0 Then
                                BranchLoss = CSng(BranchTemp * FTemp2 / DynPressureInPipe_Arrow(JctIndex, s_pipe, 0, True, True))
                            Else
                                BranchLoss = 0.0F
                            End If
                            StraightLoss = BranchLoss

                        End If
                    End If

                    ' paragraph 7
                    ' -----------

                Case 5
                    ' pipe name (Pattern number): reverse pipe ( 7 )

                    If PipeIndex = s_pipe Then
                        ' The supply pipe is the reference for this pattern, so its own loss is
                        ' zero.
                        StraightLoss = 0.0F
                    Else
                        ' we just assume reverse pipe is a supply line
                        ' paragraph 7a
                        ' ---------

                        ref_pipe = s_pipe
                        RefEndPoint = FindPipeEndpoint(ref_pipe, JctIndex)
                        ' Area holds the supply (reference) velocity.
                        Area = CSng(FlowPipeTee(3) / (PipeObj(ref_pipe).Area(diaChangeEnum.diaSolverReduced) * DensityStaticInPipe(ref_pipe, RefEndPoint, FlowPipeTee(3))))

                        ' paragraph 7b
                        ' ------------
                        EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                        If PipeIndex = straight_pipe Then  ' we need to change the reference
                            ' returning line(straigt pipe ref.)

                            'paragrapgh 7b1
                            '--------- 
                            If FlowPipeTee(1) < fraction * FlowPipeTee(3) Then
                                ' Use a minimum flow split if flow in this leg is insignificant
                                FTemp = fraction
                                ' DensTemp is reference density over this pipe's density. The new
                                ' flow is therefore fraction × |supply flow| × (pipe density /
                                ' supply density).
                                DensTemp = DensityStaticInPipe(ref_pipe, RefEndPoint, FlowPipeTee(3)) / DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(1))
                                ' change the initial guess of the branching pipe flow
                                FlowPipeTee(1) = System.Math.Sign(FlowPipeTee(1)) * FTemp * System.Math.Abs(FlowPipeTee(3) / DensTemp)
                            ElseIf FlowPipeTee(3) < fraction * FlowPipeTee(1) Then
                                ' Use a minimum flow split if flow in this leg is insignificant
                                FTemp = fraction
                                DensTemp = DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(1)) / DensityStaticInPipe(ref_pipe, RefEndPoint, FlowPipeTee(3))
                                FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * FTemp * System.Math.Abs(FlowPipeTee(1) / DensTemp)
                            End If

                            DensTemp = DensityStaticInPipe(straight_pipe, EndPoint, FlowPipeTee(1))                                  ' density
                            Branch_Flow = CSng(FlowPipeTee(1) / (PipeObj(straight_pipe).Area(diaChangeEnum.diaSolverReduced) * DensTemp))  ' straight pipe velocity 

                        Else ' branch pipe as a reference line 
                            ' return(branch pipe ref.)

                            'paragrapgh 7b2
                            ' --------------------
                            If FlowPipeTee(2) < fraction * FlowPipeTee(3) Then
                                ' Use a minimum flow split if flow in this leg is insignificant
                                FTemp = fraction
                                DensTemp = DensityStaticInPipe(ref_pipe, RefEndPoint, FlowPipeTee(3)) / DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(2))
                                ' change the initial guess of the branching pipe flow
                                FlowPipeTee(2) = System.Math.Sign(FlowPipeTee(2)) * FTemp * System.Math.Abs(FlowPipeTee(3) / DensTemp)
                            ElseIf FlowPipeTee(3) < fraction * FlowPipeTee(2) Then
                                ' Use a minimum flow split if flow in this leg is insignificant
                                FTemp = fraction
                                DensTemp = DensityStaticInPipe(PipeIndex, EndPoint, FlowPipeTee(2)) / DensityStaticInPipe(ref_pipe, RefEndPoint, FlowPipeTee(3))
                                FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * FTemp * System.Math.Abs(FlowPipeTee(2) / DensTemp)
                            End If
                            DensTemp = DensityStaticInPipe(branch_pipe, EndPoint, FlowPipeTee(2))
                            Branch_Flow = CSng(FlowPipeTee(2) / (PipeObj(branch_pipe).Area(diaChangeEnum.diaSolverReduced) * DensTemp))
                        End If

                        ' paragraph 7d
                        ' ------------

                        If PipeIndex = straight_pipe Then
                            ' The ratio uses the flows as adjusted above, so the minimum split
                            ' limits it. Pattern 6 passes 3 as the first argument where this
                            ' pattern passes 1.
                            BranchFlow = TEEMod.MillerTeeBranchFlow(1, FlowPipeTee(1) / FlowPipeTee(3))
                        ElseIf PipeIndex = branch_pipe Then
                            BranchFlow = TEEMod.MillerTeeBranchFlow(1, FlowPipeTee(2) / FlowPipeTee(3))
                        Else
                            ' the branch flow is always positive.
                            BranchFlow = TEEMod.MillerTeeBranchFlow(1, 1)
                        End If

                        ' paragraph 7c
                        ' ---------
                        ' loss coefficient for the straight and branch pipes
                        If Branch_Flow <> 0 Then
                            ' Rebases the coefficient from supply velocity to this pipe's
                            ' velocity. Example: BranchFlow=0.4, Area=3, Branch_Flow=1.5 gives 0.4
                            ' × 4 = 1.6.
                            StraightLoss = CSng(BranchFlow * (Area / Branch_Flow) ^ 2)
                        Else
                            StraightLoss = 0.0F
                        End If
                    End If

                    ' paragraph 8
                    ' -----------
                Case 6
                    ' pipe name (Pattern number): reverse pipe ( 7 )
                    If PipeIndex = s_pipe Then
                        ' The supply pipe is the reference here too, so its own loss is zero.
                        StraightLoss = 0.0F
                    Else
                        ' we just assume reverse pipe is a supply line
                        'paragrapgh 8a
                        '------------

                        ref_pipe = s_pipe

                        ' paragraph 8b
                        ' ---------
                        RefEndPoint = FindPipeEndpoint(ref_pipe, JctIndex)
                        Area = CSng(FlowPipeTee(3) / (PipeObj(ref_pipe).Area(diaChangeEnum.diaSolverReduced) * DensityStaticInPipe(ref_pipe, RefEndPoint, FlowPipeTee(3))))

                        ' paragraph 8c
                        ' ------------
                        EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                        If PipeIndex = straight_pipe Then  ' we need to change the reference
                            ' returning line(straigt pipe ref.)

                            'paragrapgh 8c1
                            '--------- 
                            If FlowPipeTee(1) < fraction * FlowPipeTee(3) Then
                                FTemp = fraction
                                DensTemp = DensityStaticInPipe(ref_pipe, RefEndPoint, FlowPipeTee(3)) / DensityStaticInPipe(straight_pipe, EndPoint, FlowPipeTee(1))
                                ' change the initial guess of the branching pipe flow
                                FlowPipeTee(1) = System.Math.Sign(FlowPipeTee(1)) * FTemp * System.Math.Abs(FlowPipeTee(3) / DensTemp)
                            ElseIf FlowPipeTee(3) < fraction * FlowPipeTee(1) Then
                                FTemp = fraction
                                DensTemp = DensityStaticInPipe(straight_pipe, EndPoint, FlowPipeTee(1)) / DensityStaticInPipe(ref_pipe, RefEndPoint, FlowPipeTee(3))
                                FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * FTemp * System.Math.Abs(FlowPipeTee(1) / DensTemp)
                            End If
                            DensTemp = DensityStaticInPipe(straight_pipe, EndPoint, FlowPipeTee(1))                                  ' density
                            Branch_Flow = CSng(FlowPipeTee(1) / (PipeObj(straight_pipe).Area(diaChangeEnum.diaSolverReduced) * DensTemp))  ' straight pipe velocity 

                        Else ' branch pipe as a reference line 
                            ' return(branch pipe ref.)

                            'paragrapgh 8c2
                            '--------- 
                            If FlowPipeTee(2) < fraction * FlowPipeTee(3) Then
                                FTemp = fraction
                                DensTemp = DensityStaticInPipe(ref_pipe, RefEndPoint, FlowPipeTee(3)) / DensityStaticInPipe(branch_pipe, EndPoint, FlowPipeTee(2))
                                ' change the initial guess of the branching pipe flow
                                FlowPipeTee(2) = System.Math.Sign(FlowPipeTee(2)) * FTemp * System.Math.Abs(FlowPipeTee(3) / DensTemp)
                            ElseIf FlowPipeTee(3) < fraction * FlowPipeTee(2) Then
                                FTemp = fraction
                                DensTemp = DensityStaticInPipe(branch_pipe, EndPoint, FlowPipeTee(2)) / DensityStaticInPipe(ref_pipe, RefEndPoint, FlowPipeTee(3))
                                FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * FTemp * System.Math.Abs(FlowPipeTee(2) / DensTemp)
                            End If
                            DensTemp = DensityStaticInPipe(branch_pipe, EndPoint, FlowPipeTee(2))
                            Branch_Flow = CSng(FlowPipeTee(2) / (PipeObj(branch_pipe).Area(diaChangeEnum.diaSolverReduced) * DensTemp))
                        End If

                        ' paragraph 8d
                        ' ------------        
                        If PipeIndex = straight_pipe Then
                            ' Same structure as pattern 5, with 3 passed as the first argument to
                            ' MillerTeeBranchFlow.
                            BranchFlow = TEEMod.MillerTeeBranchFlow(3, FlowPipeTee(1) / FlowPipeTee(3))
                        ElseIf PipeIndex = branch_pipe Then
                            BranchFlow = TEEMod.MillerTeeBranchFlow(3, FlowPipeTee(2) / FlowPipeTee(3))
                        Else
                            BranchFlow = TEEMod.MillerTeeBranchFlow(3, 1.0)
                        End If

                        ' paragraph 8e
                        ' ---------

                        ' loss coefficient for the straight and branch pipes
                        If Branch_Flow <> 0 Then
                            ' The same rebasing as in pattern 5: the correlation value times the
                            ' square of the supply-to-pipe velocity ratio.
                            StraightLoss = CSng(BranchFlow * (Area / Branch_Flow) ^ 2)
                        Else
                            StraightLoss = 0.0F
                        End If
                    End If               'supply pipe

            End Select
        End If
        ' A zero is returned whenever no branch set StraightLoss, because the local starts at 0.
        TeeStraightLoss = StraightLoss            ' loss coefficient

    End Function
#End Region

End Module
