' Holds the settings for one or two Y series of a stacked graph, and the shared state and helpers
' that graph forms use. GraphMultiParms packs its Y1 and Y2 settings into a "~" separated string
' with GetProperties, and its string constructor reads them back. The Graph module reads the
' current pipe and junction selection and returns their tags or common junction type. It also
' switches the active GraphForm, pausing or stopping the animation of the one being left, and
' relabels the stacked graphs in its panel. Its remaining routines rewrite pipe or junction
' numbers stored in the lists of every CGraphSet after a renumbering.
Imports System.Collections.Generic
Imports DevExpress.XtraCharts

Friend Class GraphMultiParms
    Friend Property Number As Integer
    ''' <summary>
    ''' -1 means no series is assigned; GetProperties writes the Y2 block only when Y2 is above -1.
    ''' </summary>
    Friend Property Y1 As Integer = -1
    Friend Property Y2 As Integer = -1
    Friend Property Y1Units As String = ""
    Friend Property Y2Units As String = ""
    Friend Property Y1Maximum As Boolean = False
    Friend Property Y1Minimum As Boolean = False
    Friend Property Y1SteadyState As Boolean = False
    Friend Property Y1DesignAlerts As Boolean = False
    Friend Property Y2Maximum As Boolean = False
    Friend Property Y2Minimum As Boolean = False
    Friend Property Y2SteadyState As Boolean = False
    Friend Property Y2DesignAlerts As Boolean = False
    Friend Property Y1Show As Boolean = True
    Friend Property Y2Show As Boolean = True
    ''' <summary>
    ''' Neither Number nor FormatIndex is written by GetProperties or read by the string
    ''' constructor.
    ''' </summary>
    Friend Property FormatIndex As Integer

    Sub New()

    End Sub

    ''' <summary>
    ''' Fields are read by position: 0 to 6 fill the Y1 settings and 7 to 13 fill the Y2 settings.
    ''' Each field has its own Try, so a missing or unconvertible field keeps its default and later
    ''' fields are still read. For example, "3~True~~False~False~False~False" sets Y1 to 3 and
    ''' leaves Y2 at -1.
    ''' </summary>
    Sub New(ByVal str As String)
        Dim s() As String
        s = str.Split(CChar("~"))
        Try
            If s.Length >= 1 Then
                Me.Y1 = CInt(s(0))
            End If
        Catch
        End Try
        Try
            If s.Length >= 2 Then
                Me.Y1Show = CBool(s(1))
            End If
        Catch
        End Try
        Try
            If s.Length >= 3 Then
                ' Units text has Chr(21) turned back into semicolons.
                Me.Y1Units = s(2).Replace(Chr(21), ";")
            End If
        Catch
        End Try
        Try
            If s.Length >= 4 Then
                Me.Y1Maximum = CBool(s(3))
            End If
        Catch
        End Try
        Try
            If s.Length >= 5 Then
                Me.Y1Minimum = CBool(s(4))
            End If
        Catch
        End Try
        Try
            If s.Length >= 6 Then
                Me.Y1SteadyState = CBool(s(5))
            End If
        Catch
        End Try
        Try
            If s.Length >= 7 Then
                Me.Y1DesignAlerts = CBool(s(6))
            End If
        Catch
        End Try


        Try
            If s.Length >= 8 Then
                Me.Y2 = CInt(s(7))
            End If
        Catch
        End Try
        Try
            If s.Length >= 9 Then
                Me.Y2Show = CBool(s(8))
            End If
        Catch
        End Try
        Try
            If s.Length >= 10 Then
                Me.Y2Units = s(9).Replace(Chr(21), ";")
            End If
        Catch
        End Try
        Try
            If s.Length >= 11 Then
                Me.Y2Maximum = CBool(s(10))
            End If
        Catch
        End Try
        Try
            If s.Length >= 12 Then
                Me.Y2Minimum = CBool(s(11))
            End If
        Catch
        End Try
        Try
            If s.Length >= 13 Then
                Me.Y2SteadyState = CBool(s(12))
            End If
        Catch
        End Try
        Try
            If s.Length >= 14 Then
                Me.Y2DesignAlerts = CBool(s(13))
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same field order the string constructor reads. Y1 = 3, Y2 = -1 and the default
    ''' flags give "3~True~~False~False~False~False". A Y2 of 0 or more adds a leading "~" and seven
    ''' more fields, making fourteen.
    ''' </summary>
    Function GetProperties()
        Dim str As String = ""
        str = str & CStr(Me.Y1) & "~"
        str = str & CStr(Me.Y1Show) & "~"
        str = str & Me.Y1Units & "~"
        str = str & CStr(Me.Y1Maximum) & "~"
        str = str & CStr(Me.Y1Minimum) & "~"
        str = str & CStr(Me.Y1SteadyState) & "~"
        str = str & CStr(Me.Y1DesignAlerts)
        If Me.Y2 > -1 Then
            str = str & "~" & CStr(Me.Y2) & "~"
            str = str & CStr(Me.Y2Show) & "~"
            str = str & Me.Y2Units & "~"
            str = str & CStr(Me.Y2Maximum) & "~"
            str = str & CStr(Me.Y2Minimum) & "~"
            str = str & CStr(Me.Y2SteadyState) & "~"
            str = str & CStr(Me.Y2DesignAlerts)
        End If
        Return str
    End Function
End Class

Friend Module Graph
    ''' <summary>
    ''' Graph groups keyed by string.
    ''' </summary>
    Friend CurrentGraphGroups As New SortedList(Of String, CGraphGroup)
    Friend FormGraphCancel As New GraphCancel()

    Friend GraphIcons As New ImageList
    Friend GraphIconsUnloaded As Integer
    Friend GraphIconsloaded As Integer
    Friend GraphIconsChanged As Integer
    Friend SelectedWSPipeInletTags() As Integer
    Friend SelectedWSPipeOutletTags() As Integer
    Friend SelectedWSJunctionTags() As Integer

    Private FormatIndex As Integer = 0
    ''' <summary>
    ''' Module-wide counter. The first call returns 1 and each later call returns one more.
    ''' </summary>
    Friend Function FormatIndexGetNext() As Integer
        FormatIndex += 1
        Return FormatIndex
    End Function

    Friend LastAnnotation As New CGraphSetFormat.Annotation("")
    Friend FormGraphGuide As GuideFormGraph

    ''' <summary>
    ''' Returns a type only if every nonzero entry in SelectJctArray has the same JctType and at
    ''' least one of them has a nonzero TransientOutput. Otherwise it returns -1, as it also does
    ''' when the array is Nothing. For example, two junctions of one type where only the second has
    ''' transient output return that type. A third junction of a different type makes the result -1.
    ''' </summary>
    Friend Function GetSelectedJunctionsType() As GlobalMod.JunctionTypeEnum
        Dim type As GlobalMod.JunctionTypeEnum = -1
        Dim outlet As Boolean

        If SelectJctArray Is Nothing Then
            Return -1
        End If

        For Each i As Integer In SelectJctArray
            ' Zero entries in the selection are skipped.
            If i = 0 Then
                Continue For
            End If
            ' The first junction seen sets the type that every later one must match.
            If type = -1 Then
                type = JctObj(i).JctType
                If JctObj(i).TransientOutput <> 0 Then
                    outlet = True
                End If
            ElseIf type = JctObj(i).JctType Then
                If outlet = False Then
                    outlet = JctObj(i).TransientOutput <> 0
                End If
            Else
                ' A mixed selection has no common type.
                Return -1
            End If
        Next
        If outlet Then
            Return type
        End If
        Return -1
    End Function

    ''' <summary>
    ''' The result has one slot per entry of SelectPipeArray, in the same order. A zero entry leaves
    ''' its slot at 0, but the counter still advances so later tags stay aligned with their
    ''' selection entries.
    ''' </summary>
    Friend Function GetSelectedPipeTags() As Integer()
        Dim iSelCount As Integer
        Dim SelTags(SelectPipeArray.Length - 1) As Integer

        For Each j As Integer In SelectPipeArray
            If j <> 0 Then
                SelTags(iSelCount) = PipeObj(j).Number
            End If
            iSelCount += 1
        Next

        Return SelTags
    End Function

    ''' <summary>
    ''' Collects the Number of each pipe attached to the selected junctions. With Outlet True it
    ''' takes pipes whose PipeIndexSigned is positive, and otherwise it takes negative ones. Tags
    ''' start at index 1 and index 0 stays 0. With nothing found, or SelectJctArray Nothing, the
    ''' result is a two-element array of zeros. Three matching pipes give a four-element array with
    ''' tags in slots 1 to 3.
    ''' </summary>
    Friend Function GetSelectedJctPipeTags(ByVal Outlet As Boolean) As Integer()
        Dim iPipeTagCount As Integer = 1
        Dim aPipeTags(1) As Integer

        If SelectJctArray Is Nothing Then
            Return aPipeTags
        End If

        For Each j As Integer In SelectJctArray
            If j = 0 Then Continue For
            For iIndex1 As Integer = 1 To JctObj(j).NumberOfPipes
                If Outlet Then
                    If JctObj(j).PipeIndexSigned(iIndex1) > 0 Then
                        ' Grows the array by one so that it fits the new tag at iPipeTagCount.
                        ReDim Preserve aPipeTags(iPipeTagCount)
                        aPipeTags(iPipeTagCount) = PipeObj(JctObj(j).PipeIndex(iIndex1)).Number
                        iPipeTagCount += 1
                    End If
                Else
                    If JctObj(j).PipeIndexSigned(iIndex1) < 0 Then
                        ReDim Preserve aPipeTags(iPipeTagCount)
                        aPipeTags(iPipeTagCount) = PipeObj(JctObj(j).PipeIndex(iIndex1)).Number
                        iPipeTagCount += 1
                    End If

                End If
            Next
        Next

        Return aPipeTags
    End Function

    ''' <summary>
    ''' Gathers the Number of each selected nonzero junction whose TransientOutput is nonzero. As in
    ''' GetSelectedJctPipeTags, filling starts at index 1 and index 0 is left at 0.
    ''' </summary>
    Friend Function GetSelectedJunctionTags() As Integer()
        Dim iPipeTagCount As Integer = 1
        Dim aPipeTags() As Integer

        If SelectJctArray Is Nothing Then
            Return aPipeTags
        End If

        For Each j As Integer In SelectJctArray
            If j = 0 Then Continue For
            If JctObj(j).TransientOutput <> 0 Then
                ReDim Preserve aPipeTags(iPipeTagCount)
                aPipeTags(iPipeTagCount) = JctObj(j).Number
                iPipeTagCount += 1
            End If
        Next
        Return aPipeTags
    End Function
    ''' <summary>
    ''' Makes gf the active graph form and updates its stacked-graph labels. The guide is
    ''' deactivated only when the form actually changes.
    ''' </summary>
    Friend Sub SetGraphForm(gf As GraphForm)
        If FormGraphGuide IsNot Nothing Then
            If FORMGraph IsNot gf Then
                FormGraphGuide.DeactivateGuide()
            End If
        End If

        ' The graph being left, and its tiler controller if there is one, goes to Pause if it was
        ' playing or paused, and to Stop otherwise.
        If FORMGraph IsNot Nothing Then
            If FORMGraph.docGraphTiler IsNot Nothing Then
                If FORMGraph.docGraphTiler.ControllerGraph IsNot Nothing Then
                    If FORMGraph.docGraphTiler.ControllerGraph.AnimationMode = AnimationModeEnum.AnimationModePlay _
                    Or FORMGraph.docGraphTiler.ControllerGraph.AnimationMode = AnimationModeEnum.AnimationModePause Then
                        FORMGraph.docGraphTiler.ControllerGraph.AnimationMode = AnimationModeEnum.AnimationModePause

                    Else
                        FORMGraph.docGraphTiler.ControllerGraph.AnimationMode = AnimationModeEnum.AnimationModeStop
                    End If
                End If
            End If


            If FORMGraph.AnimationMode = AnimationModeEnum.AnimationModePlay _
                Or FORMGraph.AnimationMode = AnimationModeEnum.AnimationModePause Then
                FORMGraph.AnimationMode = AnimationModeEnum.AnimationModePause
            Else
                FORMGraph.AnimationMode = AnimationModeEnum.AnimationModeStop
            End If
        End If

        FORMGraph = gf

        ' Without the formatting form, only FORMGraph is changed and no labels are updated.
        If FORMGraphFormatting Is Nothing Then Exit Sub

        FORMGraphFormatting.TimHighliteStop()
        FORMGraphChild = gf
        Dim i As Integer
        Dim j As Integer
        Dim ShowFormat As Boolean = True

        ' The format label is shown on gf only if the formatting form is visible and the panel
        ' holds more than one control.
        If Not FORMGraphFormatting.Visible Then
            ShowFormat = False
        End If

        FORMGraph.lblFormat.Visible = False
        ' The Tag holds the label text, then Chr(20), then the Y axis title from
        ' GraphTitleStripUnits. The main form is always graph 1, at the bottom.
        FORMGraph.Tag = "Stacked Graph 1 (Bottom) " & Chr(20) & FORMGraph.GraphTitleStripUnits(GraphForm.GraphAreaEnum.YAxis)
        FORMGraph.lblFormat.Text = "Stacked Graph 1 (Bottom) "
        i = 2
        j = 1
        ' j counts every control in the panel starting from 1, so it reaches Controls.Count + 1
        ' only at the last control. If that control is a GraphForm it is labeled Top. For example,
        ' with three GraphForm controls, i runs 2, 3, 4 and the third becomes "Stacked Graph 4
        ' (Top)". Numbering follows the panel's Controls order.
        If FORMGraph.pnlMultiGraph.Controls.Count > 1 Then
            For Each ctl As Control In FORMGraph.pnlMultiGraph.Controls
                If TypeOf ctl Is GraphForm Then
                    Dim gff As GraphForm = CType(ctl, GraphForm)
                    j += 1
                    gff.lblFormat.Visible = False
                    CType(ctl, GraphForm).GRA_Data.BorderOptions.Thickness = 3
                    gf.GRA_Data.BorderOptions.Visibility = DevExpress.Utils.DefaultBoolean.False
                    If j = FORMGraph.pnlMultiGraph.Controls.Count + 1 Then
                        gff.Tag = "Stacked Graph " & CStr(i) & " (Top) " & Chr(20) & gff.GraphTitleStripUnits(GraphForm.GraphAreaEnum.YAxis)
                        gff.lblFormat.Text = "Stacked Graph " & CStr(i) & " (Top) "
                    Else
                        gff.Tag = "Stacked Graph " & CStr(i) & " " & Chr(20) & gff.GraphTitleStripUnits(GraphForm.GraphAreaEnum.YAxis)
                        gff.lblFormat.Text = "Stacked Graph " & CStr(i)
                    End If
                    i += 1
                Else
                    j += 1
                End If
            Next
        Else
            ShowFormat = False
        End If
        ' This runs after the loop hid every label, so at most gf's label is left visible.
        gf.lblFormat.Visible = ShowFormat
        gf.lblFormat.Invalidate()
    End Sub


    ''' <summary>
    ''' Does the same labeling as SetGraphForm, but first finds the main graph from gf's position in
    ''' the control tree. gf counts as the main graph when its parent is a docking ControlContainer
    ''' or a GraphTilerGraphUC. Otherwise the GraphForm three parents up is used. This path neither
    ''' pauses animations nor deactivates the guide.
    ''' </summary>
    Friend Sub SetGraphFormChild(gf As GraphForm)
        Try
            FORMGraphFormatting.TimHighliteStop()
            FORMGraphChild = gf
            If TypeOf (gf.Parent) Is DevExpress.XtraBars.Docking.ControlContainer Or TypeOf (gf.Parent) Is GraphTilerGraphUC Then
                FORMGraph = gf
            Else
                FORMGraph = CType((gf.Parent.Parent.Parent), GraphForm)
            End If
            Dim i As Integer
            Dim j As Integer
            Dim ShowFormat As Boolean = True

            If Not FORMGraphFormatting.Visible Then
                ShowFormat = False
            End If

            FORMGraph.lblFormat.Visible = False
            FORMGraph.Tag = "Stacked Graph 1 (Bottom) " & Chr(20) & FORMGraph.GraphTitleStripUnits(GraphForm.GraphAreaEnum.YAxis)
            FORMGraph.lblFormat.Text = "Stacked Graph 1 (Bottom) "
            i = 2
            j = 1
            If FORMGraph.pnlMultiGraph.Controls.Count > 1 Then
                For Each ctl As Control In FORMGraph.pnlMultiGraph.Controls
                    If TypeOf ctl Is GraphForm Then
                        Dim gff As GraphForm = CType(ctl, GraphForm)
                        j += 1
                        gff.lblFormat.Visible = False
                        CType(ctl, GraphForm).GRA_Data.BorderOptions.Thickness = 3
                        gf.GRA_Data.BorderOptions.Visibility = DevExpress.Utils.DefaultBoolean.False
                        If j = FORMGraph.pnlMultiGraph.Controls.Count + 1 Then
                            gff.Tag = "Stacked Graph " & CStr(i) & " (Top) " & Chr(20) & gff.GraphTitleStripUnits(GraphForm.GraphAreaEnum.YAxis)
                            gff.lblFormat.Text = "Stacked Graph " & CStr(i) & " (Top) "
                        Else
                            gff.Tag = "Stacked Graph " & CStr(i) & " " & Chr(20) & gff.GraphTitleStripUnits(GraphForm.GraphAreaEnum.YAxis)
                            gff.lblFormat.Text = "Stacked Graph " & CStr(i)
                        End If
                        i += 1
                    Else
                        j += 1
                    End If
                Next
            Else
                ShowFormat = False
            End If
            gf.lblFormat.Visible = ShowFormat
            gf.lblFormat.Invalidate()

        Catch ex As Exception
            ' Any exception ends the routine silently. Assignments made before the failure, such
            ' as FORMGraphChild and FORMGraph, stay in place.
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' After a pipe is renumbered from oldTag to newtag, updates List1 of each graph set whose type
    ''' stores pipe numbers. Types with an empty Case are left unchanged. Solutions graphs are
    ''' updated only when ComponentsFilter is 0, and XTS data only when it is 1.
    ''' GraphItemsUpdateJctTags treats the opposite filter values as junction lists.
    ''' </summary>
    Public Sub GraphItemsUpdatePipeTags(ByVal oldTag As Integer, ByVal newtag As Integer)
        For Each item1 As CGraphSet In CurrentGraphSets
            Select Case item1.GraphType
                Case GraphDataForm.formusageEnum.formusageGraphGradeline
                    UpdateTagsinList(item1.List1, oldTag, newtag)
                Case GraphDataForm.formusageEnum.formusageGraphProfile
                    UpdateTagsinList(item1.List1, oldTag, newtag)
                Case GraphDataForm.formusageEnum.formusageGraphSlurrySystemCurve
                Case GraphDataForm.formusageEnum.formusageGraphSolutions
                    If item1.ComponentsFilter = 0 Then
                        UpdateTagsinList(item1.List1, oldTag, newtag)
                    End If
                Case GraphDataForm.formusageEnum.formusageGraphSystemCurve
                Case GraphDataForm.formusageEnum.formusagePumpSystemCurve
                Case GraphDataForm.formusageEnum.formusageTransientWHForceData
                Case GraphDataForm.formusageEnum.formusageTransientWHJctData
                Case GraphDataForm.formusageEnum.formusageTransientWHPipeData
                    ' Transient pipe-data entries carry the pipe number inside a fixed-width
                    ' field, so they need the positional rewrite.
                    UpdateTagsinListTPipe(item1.List1, oldTag, newtag)
                Case GraphDataForm.formusageEnum.formusageTransientXTSData
                    If item1.ComponentsFilter = 1 Then
                        UpdateTagsinList(item1.List1, oldTag, newtag)
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The junction counterpart of GraphItemsUpdatePipeTags. Solutions graphs are updated when
    ''' ComponentsFilter is above 0, and XTS data when it is not 1. System curve, pump system curve
    ''' and transient junction-data lists are updated every time.
    ''' </summary>
    Public Sub GraphItemsUpdateJctTags(ByVal oldTag As Integer, ByVal newtag As Integer)
        For Each item1 As CGraphSet In CurrentGraphSets
            Select Case item1.GraphType
                Case GraphDataForm.formusageEnum.formusageGraphGradeline
                Case GraphDataForm.formusageEnum.formusageGraphProfile
                Case GraphDataForm.formusageEnum.formusageGraphSlurrySystemCurve
                Case GraphDataForm.formusageEnum.formusageGraphSolutions
                    If item1.ComponentsFilter > 0 Then
                        UpdateTagsinList(item1.List1, oldTag, newtag)
                    End If
                Case GraphDataForm.formusageEnum.formusageGraphSystemCurve
                    UpdateTagsinList(item1.List1, oldTag, newtag)
                Case GraphDataForm.formusageEnum.formusagePumpSystemCurve
                    UpdateTagsinList(item1.List1, oldTag, newtag)
                Case GraphDataForm.formusageEnum.formusageTransientWHForceData
                Case GraphDataForm.formusageEnum.formusageTransientWHJctData
                    UpdateTagsinList(item1.List1, oldTag, newtag)
                Case GraphDataForm.formusageEnum.formusageTransientWHPipeData
                Case GraphDataForm.formusageEnum.formusageTransientXTSData
                    If item1.ComponentsFilter <> 1 Then
                        UpdateTagsinList(item1.List1, oldTag, newtag)
                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Replaces every entry that parses to oldval with newval as text. For example, with oldval 12
    ''' and newval 40, "12" becomes "40". Entries that fail CInt are skipped by the empty Catch, and
    ''' the list keeps its length and order.
    ''' </summary>
    Public Sub UpdateTagsinList(ByVal list As List(Of String), ByVal oldval As Integer, ByVal newval As Integer)
        For i As Integer = 0 To list.Count - 1
            Try
                If CInt(list(i)) = oldval Then
                    list(i) = CStr(newval)
                End If
            Catch ex As Exception
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Each entry is read as a 2-character prefix, a 6-character pipe number, then an optional
    ''' remainder. When the number equals oldval, it is rewritten zero-padded to six digits, keeping
    ''' the prefix and remainder. For example, "AB000012xyz" with oldval 12 and newval 7 becomes
    ''' "AB000007xyz". Entries shorter than 8 characters, or with a non-numeric field, throw inside
    ''' the Try and stay unchanged.
    ''' </summary>
    Public Sub UpdateTagsinListTPipe(ByVal list As List(Of String), ByVal oldval As Integer, ByVal newval As Integer)
        Dim ty As String = ""
        Dim pipe As String = ""
        Dim other As String = ""

        For i As Integer = 0 To list.Count - 1
            Try
                ty = CStr(list(i).Substring(0, 2))
                pipe = CStr(list(i).Substring(2, 6))
                other = ""
                If list(i).Length > 8 Then
                    other = CStr(list(i).Substring(8))
                End If
                If CInt(pipe) = oldval Then
                    pipe = newval.ToString.PadLeft(6, "0"c)
                    list(i) = ty & pipe & other
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub
End Module
