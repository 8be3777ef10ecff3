Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid.Classic

''' <summary>
''' Pipe fittings and losses: the window opened for a pipe the way its command opens it, driven as
''' a user drives it, and the K the pipe then gives the solver.
''' </summary>
Public Class AddLossPipeTests

    ' A 4 in. schedule 40 pipe: fT of clean commercial steel 0.25 / log10(0.00015 / (3.7 D))^2.
    Private Const D As Double = 4.026 / 12
    Private Shared ReadOnly fT As Double = 0.25 / Math.Log10(0.00015 / (3.7 * D)) ^ 2

    ''' <summary>Pipe 1 of a new model under demo option 1, with the losses of LossString.</summary>
    Private Shared Function NewPipe(ByVal LossString As String) As CPipe
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                ReDim Preserve PipeObj(1)
                PipeObj(1) = New CPipe With {.Number = 1, .Name = "Main", .PipeLossString = LossString}
                PipeObj(1).IDFeet(diaChangeEnum.diaInput) = D
            End Sub))
        Return PipeObj(1)
    End Function

    ''' <summary>
    ''' Opens the window for pipe 1 through EditPipeFittingsAndLosses; Drive works in it while it is
    ''' shown (Drive closes it). Errors in Drive are handed back.
    ''' </summary>
    Private Shared Sub EditPipe(ByVal Drive As Action(Of AddLossPipeForm))
        Assert.Equal("", TestProgram.Run(
            Sub()
                Dim Failure As Exception = Nothing
                Dim Timer As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler Timer.Tick,
                    Sub()
                        Dim Form As AddLossPipeForm = Application.OpenForms.OfType(Of AddLossPipeForm).FirstOrDefault(Function(f) f.Visible)
                        If Form Is Nothing Then Exit Sub
                        Timer.Stop()
                        Try
                            Drive(Form)
                        Catch ex As Exception
                            Failure = ex
                            Form.Close()
                        End Try
                    End Sub
                Timer.Start()
                EditPipeFittingsAndLosses(1)
                Timer.Stop()
                If Failure IsNot Nothing Then Throw New Exception("In the fittings and losses window", Failure)
            End Sub, False))
    End Sub

    ''' <summary>Types Text into the quantity cell of the grid row of loss item ID, as a user does.</summary>
    Private Shared Sub TypeQuantity(ByVal Grid As C1FlexGridClassic, ByVal ID As Integer, ByVal Text As String)
        Dim Row As Integer = Enumerable.Range(1, Grid.Rows - 1).First(Function(r) CStr(Grid.RowData(r)) = "i" & ID)
        Grid.Row = Row
        Grid.Col = 1
        Grid.StartEdit(Text)
        Grid.FinishEdit(True)
    End Sub

    <Fact>
    Public Sub LossesChosenForAPipeGoIntoItsKAndComeBackWhenReopened()
        Dim Pipe As CPipe = NewPipe("")
        Dim Summary As New List(Of String)
        EditPipe(
            Sub(Form)
                Form.TAB_Losses.SelectedTab = Form.TAB_Bends
                TypeQuantity(Form.GRD_AddLoss_Bends, 100001, "2")
                Form.TAB_Losses.SelectedTab = Form.TAB_Valves
                TypeQuantity(Form.GRD_AddLoss_Valves, 204001, "1")
                Form.TAB_Losses.SelectedTab = Form.TAB_AreaChanges
                Form.OPT_AreaChangeType_Exp_to_LargerArea.Checked = True
                Form.CMB_AreaChangeAreaRatio.SelectedIndex = Form.CMB_AreaChangeAreaRatio.FindStringExact("2.00")
                Form.BTN_AddLoss.PerformClick()
                Form.TAB_Losses.SelectedTab = Form.TAB_Summary
                Form.TXT_AdditionalLoss.Text = "0.5"
                Form.BTN_OK.PerformClick()
            End Sub)
        Assert.Equal("100001:2 204001:1 4:1:180:2 800:1:0.5:-1", Pipe.PipeLossString)
        ' Two 90 deg. elbows 30 fT each, a gate valve 8 fT, an abrupt expansion to twice the area
        ' (1 - 1/2)^2 = 0.25 on the pipe's velocity, and 0.5.
        Dim K As Double = 68 * fT + 0.25 + 0.5
        Assert.Equal(K, Pipe.AddLossK(), 3)

        EditPipe(
            Sub(Form)
                Assert.Equal(Format(K, "Fixed"), Form.LBL_TotalLossFactor.Text)
                For i As Integer = 0 To Form.LST_Summary.Items.Count - 1
                    Summary.Add(Form.LST_Summary.GetItemText(Form.LST_Summary.Items(i)))
                Next
                Form.BTN_OK.PerformClick()
            End Sub)
        Assert.Equal("100001:2 204001:1 4:1:180:2 800:1:0.5:-1", Pipe.PipeLossString)
        Assert.Contains("BENDS", Summary)
        Assert.Contains("VALVES", Summary)
    End Sub

    <Fact>
    Public Sub EveryCategoryIsSummarisedAndKept()
        Dim Losses As String = "100001:1 205001:1 300001:1 400004:1 500002:1 602001:1 700001:4"
        Dim Pipe As CPipe = NewPipe(Losses)
        Dim Summary As New List(Of String)
        EditPipe(
            Sub(Form)
                For i As Integer = 0 To Form.LST_Summary.Items.Count - 1
                    Summary.Add(Form.LST_Summary.GetItemText(Form.LST_Summary.Items(i)))
                Next
                Form.BTN_OK.PerformClick()
            End Sub)
        Assert.Equal({"BENDS", "VALVES", "CHECK VALVES", "ORIFICES", "ENTRANCES/EXITS", "OTHER", "FLANGES"},
                     Summary.Where(Function(s) s <> "" And Not s.StartsWith(" ")).ToArray)
        Assert.Equal(Losses, Pipe.PipeLossString)
        ' Flanges add no K.
        Assert.Equal((30 + 340 + 100) * fT + 29.69 + 0.5 + 1.65, Pipe.AddLossK(), 3)
    End Sub

    <Fact>
    Public Sub ItemDeletedFromTheSummaryLeavesThePipe()
        Dim Pipe As CPipe = NewPipe("100001:2 204001:1")
        EditPipe(
            Sub(Form)
                Form.LST_Summary.SelectedIndex = 1
                Form.BTN_DeleteSummary.PerformClick()
                Assert.Equal(Format(8 * fT, "Fixed"), Form.LBL_TotalLossFactor.Text)
                Form.BTN_OK.PerformClick()
            End Sub)
        Assert.Equal("204001:1", Pipe.PipeLossString)
    End Sub

    <Fact>
    Public Sub AdditionalKIsTakenOnceAsTheWindowReadsAndWritesIt()
        Dim Pipe As CPipe = NewPipe("800:2:0.9:0")
        Assert.Equal(0.9, Pipe.AddLossK(), 4)
        EditPipe(Sub(Form) Form.BTN_OK.PerformClick())
        Assert.Equal("800:1:0.9:-1", Pipe.PipeLossString)
        Assert.Equal(0.9, Pipe.AddLossK(), 4)
    End Sub

    <Fact>
    Public Sub UnknownLossItemAddsNothingAndIsDropped()
        Dim Pipe As CPipe = NewPipe("999999:3 800:1:0.5:-1")
        EditPipe(Sub(Form) Form.BTN_OK.PerformClick())
        Assert.Equal("800:1:0.5:-1", Pipe.PipeLossString)
    End Sub

    <Fact>
    Public Sub AreaRatioChosenIsKeptWhenTheAreaChangeTypeIsSwitched()
        Dim Pipe As CPipe = NewPipe("")
        EditPipe(
            Sub(Form)
                Form.TAB_Losses.SelectedTab = Form.TAB_AreaChanges
                Form.OPT_AreaChangeType_Cont_to_SmallArea.Checked = True
                Form.CMB_AreaChangeAreaRatio.SelectedIndex = Form.CMB_AreaChangeAreaRatio.FindStringExact("0.50")
                Form.OPT_AreaChangeType_Exp_to_PipeArea.Checked = True
                Assert.Equal("0.50", Form.CMB_AreaChangeAreaRatio.Text)
                Form.BTN_AddLoss.PerformClick()
                Form.BTN_OK.PerformClick()
            End Sub)
        Assert.Equal("2:1:180:0.5", Pipe.PipeLossString)
        ' An abrupt expansion from half the area, on the pipe's velocity: (1 / 0.5 - 1)^2 = 1.
        Assert.Equal(1.0, Pipe.AddLossK(), 3)
    End Sub

End Class
