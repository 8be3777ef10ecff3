Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The workspace tools (job 9) in the main window of the started program, on a model of three
''' junctions in a row (J1, J2, J3 at x 100, 300, 500, y 100) joined by pipes P1 (J1 to J2) and P2
''' (J2 to J3). Clicks go through the workspace's own mouse handlers.
''' </summary>
Public Class WorkspaceToolsTests

    ''' <summary>
    ''' Each test gets a new start and the three-junction model at zoom 1 in both drawing windows,
    ''' so drawing pixels equal model coordinates until a test zooms.
    ''' </summary>
    Private Shared Sub RunSta(ByVal Body As Action)
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                BuildModel()
                FORMWorkspace.Zoom = 1
                FORMVisual.Zoom = 1
                Body()
            End Sub, False))
    End Sub

    Private Shared Sub BuildModel()
        WORKMOD.InitializeProjectObjects()
        ReDim Preserve PipeObj(2)
        ReDim Preserve JctObj(3)
        For j As Integer = 1 To 3
            ' Junction j gets number j at x 100, 300 and 500; index and number agree until a test
            ' renumbers.
            JctObj(j) = New CJctCommon With {.Number = j, .JctType = 1, .XLocation = 100 + 200 * (j - 1), .YLocation = 100}
        Next
        For p As Integer = 1 To 2
            PipeObj(p) = New CPipe With {.Number = p}
            ' Each count is raised before its slot is written, so J2 ends up holding 1 from P1 and
            ' -2 from P2.
            JctObj(p).NumberOfPipes += 1
            ' The negative entry goes on the junction where the pipe starts: the popup test below
            ' lists J1 as P1's upstream junction.
            JctObj(p).PipeIndexSigned(JctObj(p).NumberOfPipes) = -p
            JctObj(p + 1).NumberOfPipes += 1
            JctObj(p + 1).PipeIndexSigned(JctObj(p + 1).NumberOfPipes) = p
        Next
        MaxPipeIndex = 2
        MaxJctIndex = 3
        ' Groups and graph sets live in module state, so they are reset here rather than carried
        ' over from an earlier test.
        WkspGroups = New CGroupManager
        CurrentGraphSets.Clear()
    End Sub

    ''' <summary>
    ''' OnMouseDown and OnMouseUp are protected, so both are invoked by reflection on the workspace,
    ''' in that order, as a real click raises them; x and y are drawing pixels.
    ''' </summary>
    Private Shared Sub Click(ByVal x As Integer, ByVal y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        Dim e As New MouseEventArgs(Button, 1, x, y, 0)
        For Each Handler As String In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(FORMWorkspace, {e})
        Next
    End Sub

    ''' <summary>Answers the next modal ZoomForm with Text, pressing OK.</summary>
    Private Shared Sub AnswerZoom(ByVal Text As String)
        ' Started before the modal ZoomForm opens, since ShowZoomDialog doesn't return until it
        ' closes; the timer still ticks in the dialog's message loop.
        Dim Answer As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler Answer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    Dim z As ZoomForm = TryCast(f, ZoomForm)
                    If z IsNot Nothing AndAlso z.Visible Then
                        ' Stopped before answering so a later tick can't answer another ZoomForm
                        ' with the same text.
                        Answer.Stop()
                        z.CMB_Zoom.Text = Text
                        z.BTN_OK.PerformClick()
                        Exit For
                    End If
                Next
            End Sub
        Answer.Start()
    End Sub

    <Fact>
    Public Sub ZoomFromTheDialogScalesTheDrawingAndClicksSelectThere()
        RunSta(
            Sub()
                AnswerZoom("50")
                FORMMDI.ShowZoomDialog(1)
                Assert.Equal(0.5!, FORMWorkspace.Zoom)
                Assert.Equal(New PointF(150, 50), FORMWorkspace.ToScreen(FORMWorkspace.JctPosition(2)))
                ' J2 is drawn at (150, 50) now; its place at 100 % (300, 100) is empty.
                Click(300, 100)
                Assert.Equal(0, NumberSelectedJunctions + NumberSelectedPipes)
                Click(150, 50)
                Assert.Equal(1, NumberSelectedJunctions)
                Assert.Equal(2, SelectJctArray(1))
                ' The flag splits J2's pipes: True gives P1, which ends at J2, and False gives P2,
                ' which starts there; slot 0 is unused and stays 0.
                Assert.Equal({0, 1}, Graph.GetSelectedJctPipeTags(True))
                Assert.Equal({0, 2}, Graph.GetSelectedJctPipeTags(False))
                ' A click on P2's line (between J2 and J3) selects the pipe in J2's place.
                Click(200, 50)
                Assert.Equal(0, NumberSelectedJunctions)
                Assert.Equal(2, SelectPipeArray(1))
                ' The diagram's selection holds the model's own CPipe object.
                Assert.Same(PipeObj(2), FORMWorkspace.DiagramWS.Selection.Single)
            End Sub)
    End Sub

    <Fact>
    Public Sub ZoomIsHeldToFiveToTwoHundredPercentAndGoesToTheWindowAsked()
        RunSta(
            Sub()
                ' Window 5 is FORMVisual: 250 percent is held at 200, and the workspace keeps zoom
                ' 1.
                AnswerZoom("250")
                FORMMDI.ShowZoomDialog(5)
                Assert.Equal(2.0!, FORMVisual.Zoom)
                Assert.Equal(1.0!, FORMWorkspace.Zoom)
                ' 3 percent is raised to the 5 percent floor, 0.05, this time in window 1, the
                ' workspace.
                AnswerZoom("3")
                FORMMDI.ShowZoomDialog(1)
                Assert.Equal(0.05!, FORMWorkspace.Zoom)
                Assert.Equal(2.0!, FORMVisual.Zoom)
            End Sub)
    End Sub

    <Fact>
    Public Sub RenumberingByClicksChangesNumbersGroupsAndGraphSets()
        RunSta(
            Sub()
                ' Group G holds P1 and J2; Profile lists pipe numbers and JctGraph junction
                ' numbers, so each list must follow its own kind of object.
                WkspGroups.AddGroup("G")
                WkspGroups.Group(1).AddPipe(1)
                WkspGroups.Group(1).AddJct(2)
                Dim Profile As New CGraphSet With {.GraphType = GraphDataForm.formusageEnum.formusageGraphProfile}
                Profile.List1.AddRange({"1", "2"})
                Dim JctGraph As New CGraphSet With {.GraphType = GraphDataForm.formusageEnum.formusageGraphSolutions, .ComponentsFilter = 1}
                JctGraph.List1.Add("2")
                CurrentGraphSets.AddRange({Profile, JctGraph})

                FORMMDI.SetForRenumber(True)
                Dim Tool As WrkspaceRenumberUC = FORMWorkspace.RenumberTool
                ' Start at 10, step 5: the P1 click gives P1 and its upstream J1 both 10 and moves
                ' the next number to 15, and the later J2 click takes 15 and leaves 20.
                Tool.TXT_NextNumber.Text = "10"
                Tool.TXT_RenumberIncrement.Text = "5"
                Tool.OPT_ObjectRenumber_PipesUpJct.Checked = True
                Click(200, 100)   ' P1, with its upstream junction J1
                Click(300, 100)   ' a junction: not renumbered while pipes are
                Tool.OPT_ObjectRenumber_JctOnly.Checked = True
                Click(300, 100)   ' J2

                Assert.Equal({0, 10, 2}, PipeObj.Select(Function(p) p.Number).ToArray)
                Assert.Equal({0, 10, 15, 3}, JctObj.Select(Function(j) j.Number).ToArray)
                Assert.Equal("20", Tool.TXT_NextNumber.Text)
                ' The group still holds one pipe, and its tags now read the new numbers of P1 and
                ' J2.
                Assert.Equal(1, WkspGroups.Group(1).NumPipes)
                Assert.Equal(10, WkspGroups.Group(1).PipeTag(1))
                Assert.Equal(15, WkspGroups.Group(1).JctTag(1))
                Assert.Equal({"10", "2"}, Profile.List1.ToArray)
                Assert.Equal({"15"}, JctGraph.List1.ToArray)
                ' Renumbering marks the model as changed.
                Assert.False(ModelSavedFlag)

                Tool.BTN_CloseRenumber.PerformClick()
                Assert.Null(FORMWorkspace.RenumberTool)
                Assert.False(Tool.Visible)
                Click(100, 100)   ' a plain click selects again
                Assert.Equal(1, NumberSelectedJunctions)
                Assert.Equal(10, JctObj(1).Number)
            End Sub)
    End Sub

    <Fact>
    Public Sub ANumberInUseIsSwappedOrSkippedAsTheConflictOptionSays()
        RunSta(
            Sub()
                WkspGroups.AddGroup("G")
                ' The group holds J3, number 3, which the first click takes for J1.
                WkspGroups.Group(1).AddJct(3)
                FORMMDI.SetForRenumber(True)
                Dim Tool As WrkspaceRenumberUC = FORMWorkspace.RenumberTool
                ' Automatic: J3 takes J1's old number 1, and the group keeps J3.
                Tool.TXT_NextNumber.Text = "3"
                Click(100, 100)
                Assert.Equal({0, 3, 2, 1}, JctObj.Select(Function(j) j.Number).ToArray)
                Assert.Equal(1, WkspGroups.Group(1).NumJcts)
                ' The group's tag follows J3 to its new number instead of staying 3.
                Assert.Equal(1, WkspGroups.Group(1).JctTag(1))
                ' Next available: 2 and 3 are in use, so J3 gets 4, and the group follows.
                Tool.OPT_RenumberConflict_NextAvailable.Checked = True
                Tool.TXT_NextNumber.Text = "2"
                Click(500, 100)
                Assert.Equal({0, 3, 2, 4}, JctObj.Select(Function(j) j.Number).ToArray)
                Assert.Equal(4, WkspGroups.Group(1).JctTag(1))
                ' The next number is one past the number actually given, 4, not the 2 typed.
                Assert.Equal("5", Tool.TXT_NextNumber.Text)
                FORMMDI.SetForRenumber(False)
            End Sub)
    End Sub

    <Fact>
    Public Sub RightClickShowsTheObjectsPopupAndAClickClosesIt()
        RunSta(
            Sub()
                JctObj(2).Name = "Tee"
                ' A right click on J2 at (300, 100); its name Tee shows in the popup title.
                Click(300, 100, MouseButtons.Right)
                Dim Popup As PopupDisplayForm = Application.OpenForms.OfType(Of PopupDisplayForm).Single
                Assert.Equal("Junction 2 (Tee)", Popup.lblTitle.Text)
                Assert.Contains("Type: Branch", Popup.lblDesc.Text)
                Assert.Contains("Pipes: P1, P2", Popup.lblDesc.Text)
                ' OnClick is protected, so the description label is clicked by reflection; that
                ' click closes the popup.
                GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Popup.lblDesc, {EventArgs.Empty})
                Assert.Empty(Application.OpenForms.OfType(Of PopupDisplayForm))
                ' A pipe's popup; the next click in the workspace closes it.
                Click(200, 100, MouseButtons.Right)
                Popup = Application.OpenForms.OfType(Of PopupDisplayForm).Single
                Assert.Equal("Pipe 1", Popup.lblTitle.Text)
                Assert.Contains("Upstream Junction: J1", Popup.lblDesc.Text)
                ' (50, 300) holds no object; the click still closes the open popup.
                Click(50, 300)
                Assert.Empty(Application.OpenForms.OfType(Of PopupDisplayForm))
            End Sub)
    End Sub

End Class
