''' <summary>
''' GIS import into the workspace: the opener of the GIS file dialog (GISMainForm) and the
''' placing of the pipes and junctions it hands over.
''' </summary>
Partial Public Class WorkspaceForm

    ''' <summary>The imported network's distance from the workspace's top and left edges.</summary>
    Private Const GISMargin As Single = 50

    ''' <summary>
    ''' File menu "Import GIS Shapefiles...": the window that chooses, scales, maps and imports the
    ''' files. It is not modal, as it hides itself while the import places the objects.
    ''' </summary>
    Friend Sub ShowGISImport()
        Dim ImportWindow As New GISMainForm
        ImportWindow.Show(FORMMDI)
    End Sub

    ''' <summary>
    ''' Adds the GIS files' network to the model: a pipe for each part of each record of the line
    ''' file, a junction of its file's kind for each point of the point files, and a branch where
    ''' pipe ends meet (or end) without one. A pipe joins the junctions at its first and last
    ''' points (flowing from first to last). Names, lengths, diameters, friction, elevations and
    ''' branch flows come from the mapped columns; lengths not mapped from the file's scaling.
    ''' Positions are the file's coordinates times the line file's workspace scale. Refused, with
    ''' nothing placed, without a line file or past the pipe or junction limit (demo).
    ''' </summary>
    Friend Sub GISPlaceComponents(ByVal Files As Dictionary(Of Integer, EGISWrapper))
        Dim PipeFile As EGISWrapper = Nothing
        For Each w As EGISWrapper In Files.Values
            If w.ShapeFileObjectType = objtypesEnum.objtypePipe Then PipeFile = w
        Next
        If PipeFile Is Nothing Then
            ShowGISRefusal("No pipe file was chosen. Junctions are placed with the pipes of a line (polyline) file.")
            Exit Sub
        End If

        ' The top left corner of all files' points goes to (GISMargin, GISMargin)
        Dim Scale As Double = PipeFile.WorkspaceScalingFactor
        Dim MinX As Double = PipeFile.SmallestX, MaxY As Double = PipeFile.BiggestY
        For Each w As EGISWrapper In Files.Values
            If w.GetTotalNumberOfPoints > 0 Then
                MinX = Math.Min(MinX, w.SmallestX)
                MaxY = Math.Max(MaxY, w.BiggestY)
            End If
        Next
        Dim ToWorkspace = Function(p As PointData) New PointF(CSng(GISMargin + (CDbl(p.GetX) - MinX) * Scale), CSng(GISMargin + (MaxY - CDbl(p.GetY)) * Scale))

        ' Junctions of the point files, found by their place in the workspace
        Dim NewJcts As New List(Of CJctCommon)
        Dim JctAt As New Dictionary(Of Point, CJctCommon)
        For Each w As EGISWrapper In Files.Values
            If w Is PipeFile Then Continue For
            For Each sd As ShapeData In w.GetShapes
                For Each Part As List(Of PointData) In sd.GetParts.Values
                    For Each p As PointData In Part
                        Dim Jct As CJctCommon = NewGISJct(w.JunctionObjectType, ToWorkspace(p), NewJcts, JctAt)
                        Jct.Name = GISFieldText(sd, w.GetSelectedLabelIndex)
                        If w.GetElevationDataIndex >= 0 Then Jct.JctElevation(0) = Val(GISFieldText(sd, w.GetElevationDataIndex)) * Convert_To_Feet(w.GetElevationUnits)
                        If Jct.JctType = JunctionTypeEnum.BRANCH And w.GetAssignedFlowRateIndex >= 0 Then
                            With Jct.JBranch
                                .BoundaryFlow = Val(GISFieldText(sd, w.GetAssignedFlowRateIndex))
                                .BoundaryFlowUnits = w.GetAssignedFlowRateUnits
                                .BoundaryFlowType = 1
                                .IsThereBoundaryFlow = .BoundaryFlow <> 0
                            End With
                        End If
                    Next
                Next
            Next
        Next

        ' Pipes of the line file, with the junctions at their ends
        Dim NewPipes As New List(Of CPipe)
        Dim PipeEnds As New List(Of CJctCommon())
        For Each sd As ShapeData In PipeFile.GetShapes
            For Each Part As List(Of PointData) In sd.GetParts.Values
                Dim Pipe As New CPipe
                Pipe.Name = GISFieldText(sd, PipeFile.GetSelectedLabelIndex)
                If PipeFile.GetLengthDataIndex >= 0 Then
                    Pipe.LengthTotalFeet = Val(GISFieldText(sd, PipeFile.GetLengthDataIndex)) * Convert_To_Feet(PipeFile.GetLengthUnits)
                Else
                    Pipe.LengthTotalFeet = PipeFile.GetScaledPipeLengths(NewPipes.Count) * Convert_To_Feet(PipeFile.SelectedUnits)
                End If
                If PipeFile.GetInnerDiameterIndex >= 0 Then
                    Pipe.IDFeet(diaChangeEnum.diaInput) = Val(GISFieldText(sd, PipeFile.GetInnerDiameterIndex)) * Convert_To_Feet(PipeFile.GetInnerDiameterUnits)
                End If
                Dim Method As Integer = PipeFile.GetFrictionMethodSelection
                If PipeFile.GetFrictionDataIndex >= 0 Or Method = frictionModels.HydraulicallySmooth Then
                    Dim Value As Double = Val(GISFieldText(sd, PipeFile.GetFrictionDataIndex))
                    Pipe.RoughnessType = Method
                    Pipe.RoughnessSelect(diaChangeEnum.diaInput) = Value
                    If Method = frictionModels.AbsoluteRoughness Then
                        Pipe.RoughnessUnitsSelect(diaChangeEnum.diaInput) = PipeFile.GetFrictionUnits
                        Pipe.eps(diaChangeEnum.diaInput) = Value * Convert_To_Feet(PipeFile.GetFrictionUnits)
                    End If
                End If
                NewPipes.Add(Pipe)
                PipeEnds.Add(New CJctCommon() {NewGISJct(JunctionTypeEnum.BRANCH, ToWorkspace(Part(0)), NewJcts, JctAt, True),
                                               NewGISJct(JunctionTypeEnum.BRANCH, ToWorkspace(Part(Part.Count - 1)), NewJcts, JctAt, True)})
            Next
        Next

        If MaxPipeIndex + NewPipes.Count > MaxAllowedPipes Then
            ShowGISRefusal("The pipe file has " & NewPipes.Count & " pipes. With the model's " & MaxPipeIndex & " pipes that is more than the " & MaxAllowedPipes & " pipes allowed.")
            Exit Sub
        End If
        If MaxJctIndex + NewJcts.Count > MaxAllowedJcts Then
            ShowGISRefusal("The files give " & NewJcts.Count & " junctions. With the model's " & MaxJctIndex & " junctions that is more than the " & MaxAllowedJcts & " junctions allowed.")
            Exit Sub
        End If

        ' Into the model, numbered after its highest numbers
        Dim FirstJct As Integer = MaxJctIndex + 1
        Dim NextNumber As Integer = 1
        For j As Integer = 1 To MaxJctIndex
            NextNumber = Math.Max(NextNumber, JctObj(j).Number + 1)
        Next
        ReDim Preserve JctObj(MaxJctIndex + NewJcts.Count)
        For Each Jct As CJctCommon In NewJcts
            MaxJctIndex += 1
            JctObj(MaxJctIndex) = Jct
            Jct.Number = NextNumber
            NextNumber += 1
            NumberOfComponentTypes(Jct.JctType) += 1
        Next
        NextNumber = 1
        For p As Integer = 1 To MaxPipeIndex
            NextNumber = Math.Max(NextNumber, PipeObj(p).Number + 1)
        Next
        ReDim Preserve PipeObj(MaxPipeIndex + NewPipes.Count)
        For i As Integer = 0 To NewPipes.Count - 1
            MaxPipeIndex += 1
            PipeObj(MaxPipeIndex) = NewPipes(i)
            With NewPipes(i)
                .PipeIndex = MaxPipeIndex
                .Number = NextNumber
                NextNumber += 1
                .UpstreamJctIndex = FirstJct + NewJcts.IndexOf(PipeEnds(i)(0))
                .DownstreamJctIndex = FirstJct + NewJcts.IndexOf(PipeEnds(i)(1))
                ' At a junction a pipe arriving is listed with its index, one leaving it negated
                JctObj(.UpstreamJctIndex).ConnectPipe(-MaxPipeIndex)
                JctObj(.DownstreamJctIndex).ConnectPipe(MaxPipeIndex)
                .SetEndElevationsToJcts()
            End With
        Next

        ModelSavedFlag = False
        GRAPHICS.GraphicsChange = True
        Invalidate()
    End Sub

    ''' <summary>
    ''' A new junction of type JctType at Location. With OnlyIfNone the junction already at that
    ''' place (to the pixel) is taken instead when there is one.
    ''' </summary>
    Private Function NewGISJct(ByVal JctType As Integer, ByVal Location As PointF, ByVal NewJcts As List(Of CJctCommon), ByVal JctAt As Dictionary(Of Point, CJctCommon), Optional ByVal OnlyIfNone As Boolean = False) As CJctCommon
        Dim Place As Point = Point.Round(Location)
        If OnlyIfNone AndAlso JctAt.ContainsKey(Place) Then Return JctAt(Place)
        Dim Jct As New CJctCommon
        If JctType = JunctionTypeEnum.PUMP Then Jct.InitializeJctType(JctType) Else Jct.JctType = JctType
        Jct.XLocation = Location.X
        Jct.YLocation = Location.Y
        NewJcts.Add(Jct)
        If Not JctAt.ContainsKey(Place) Then JctAt.Add(Place, Jct)
        Return Jct
    End Function

    ''' <summary>The text of a record's column Index ("" for none).</summary>
    Private Shared Function GISFieldText(ByVal Shape As ShapeData, ByVal Index As Integer) As String
        If Index < 0 OrElse Index >= Shape.GetFieldData.Count Then Return ""
        Return Trim(Shape.GetFieldData(Index))
    End Function

    ''' <summary>Tells why the import placed nothing.</summary>
    Private Sub ShowGISRefusal(ByVal Reason As String)
        Dim Info As New InfoForm
        Info.HideHelp()
        Info.Text = "GIS Import"
        Info.LBL_Header.Text = "Nothing was imported:"
        Info.ShowDataWithArray(0, 0, New String() {"", Reason}, 1, True, True)
        Info.ShowDialog(FORMMDI)
        Info.Dispose()
    End Sub

End Class
