''' <summary>
''' The Solution Progress window. StartSolver shows it modal as FORMIterate; once shown it runs
''' the solver, which writes its convergence criteria, changes, iteration counts, time and
''' messages here. Pause halts the solver until pressed again, Cancel stops it. When the run is
''' done the View buttons load the results and close the window (DialogResult OK); Close, or
''' a cancelled run, closes it with DialogResult Cancel.
''' </summary>
Public Class IterateForm
    Inherits Form

    Friend LBL_Flow As New Label With {.AutoSize = True}
    Friend LBL_Pressure As New Label With {.AutoSize = True}
    Friend LBL_TemperatureEnthalpy As New Label With {.AutoSize = True}
    Friend LBL_Concentration As New Label With {.AutoSize = True}
    Friend LBL_Solution As New Label With {.AutoSize = True}
    Friend LBL_MaxIter As New Label With {.AutoSize = True}
    Friend LBL_Relaxation As New Label With {.AutoSize = True}

    Friend TXT_Q_Out_Rel As New TextBox
    Friend TXT_Q_Out_Abs As New TextBox
    Friend TXT_Q_Iter As New TextBox
    Friend TXT_P_Out_Rel As New TextBox
    Friend TXT_P_Out_Abs As New TextBox
    Friend TXT_P_Iter As New TextBox
    Friend TXT_TH_Out_Rel As New TextBox
    Friend TXT_TH_Out_Abs As New TextBox
    Friend TXT_TH_Iter As New TextBox
    Friend TXT_Concentration_Out_Rel As New TextBox
    Friend TXT_Concentration_Out_Abs As New TextBox
    Friend TXT_Concentration_Iter As New TextBox
    Friend TXT_Time As New TextBox

    Friend LBL_Optimization As New Label With {.AutoSize = True, .Text = "Calls To Solver:"}
    Friend TXT_Opt_Iter As New TextBox
    Friend TXT_Cost As New TextBox
    Friend TXT_BestCost As New TextBox
    Friend LBL_OptMethodHeader As New Label With {.AutoSize = True, .Text = "Method:", .Visible = False}
    Friend LBL_OptMethod As New Label With {.AutoSize = True, .Visible = False}
    Friend LBL_OptObjHeader As New Label With {.AutoSize = True, .Text = "Objective:", .Visible = False}
    Friend LBL_OptObj As New Label With {.AutoSize = True, .Visible = False}

    Friend PRG_Transient As New ProgressBar With {.Minimum = 0, .Maximum = 100}
    Friend LBL_PercentComplete As New Label With {.AutoSize = True, .Text = "0%"}

    Friend LST_Message As New ListBox With {.HorizontalScrollbar = True, .IntegralHeight = False}

    Friend WithEvents BTN_Pause As New Button With {.Text = "&Pause"}
    Friend WithEvents BTN_Cancel As New Button With {.Text = "&Cancel"}
    Friend WithEvents BTN_ViewOutput As New Button With {.Text = "View &Output", .Enabled = False}
    Friend WithEvents BTN_ViewVisualResults As New Button With {.Text = "View &Visual Report", .Enabled = False}
    Friend WithEvents BTN_ViewGraphs As New Button With {.Text = "View &Graphs", .Enabled = False}
    ''' <summary>Closes the window on its own some seconds after the run (StartTimer).</summary>
    Friend WithEvents TIM_Auto As New Timer

    ''' <summary>Set by Cancel; the solver stops at its next check.</summary>
    Friend Cancelled As Boolean
    ''' <summary>Set by Pause; the solver waits until it is cleared.</summary>
    Friend Paused As Boolean
    ''' <summary>Whether TIM_Auto is to close the window.</summary>
    Friend UseTimer As Boolean
    ''' <summary>Whether the window was minimized during the run.</summary>
    Friend Minimized As Boolean
    ''' <summary>The primary window to bring to the front after this window closes.</summary>
    Friend Shadows ActiveForm As Form

    Private Running As Boolean
    Private Started As Boolean

    Public Sub New()
        Text = "Solution Progress"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = True
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(640, 560)

        AddLabel("Convergence Criteria", 10, 8)
        Place(LBL_Flow, 20, 28)
        Place(LBL_Pressure, 20, 58)
        Place(LBL_TemperatureEnthalpy, 20, 88)
        Place(LBL_Concentration, 20, 118)
        AddLabel("Solution Method:", 10, 150)
        Place(LBL_Solution, 120, 150)
        AddLabel("Maximum Iterations:", 10, 170)
        Place(LBL_MaxIter, 130, 170)
        AddLabel("Relaxation:", 250, 170)
        Place(LBL_Relaxation, 320, 170)

        AddLabel("Max. Relative Change", 150, 196)
        AddLabel("Max. Absolute Change", 290, 196)
        AddLabel("Iterations", 430, 196)
        AddRow("Flow Rate", 214, TXT_Q_Out_Rel, TXT_Q_Out_Abs, TXT_Q_Iter)
        AddRow("Pressure", 240, TXT_P_Out_Rel, TXT_P_Out_Abs, TXT_P_Iter)
        AddRow("Temperature/Enthalpy", 266, TXT_TH_Out_Rel, TXT_TH_Out_Abs, TXT_TH_Iter)
        AddRow("Concentration", 292, TXT_Concentration_Out_Rel, TXT_Concentration_Out_Abs, TXT_Concentration_Iter)
        AddLabel("Elapsed Time:", 10, 324)
        PlaceBox(TXT_Time, 150, 320, "")

        Place(LBL_Optimization, 10, 352)
        PlaceBox(TXT_Opt_Iter, 150, 348, "")
        AddLabel("Cost:", 290, 352)
        PlaceBox(TXT_Cost, 330, 348, "")
        AddLabel("Best:", 450, 352)
        PlaceBox(TXT_BestCost, 490, 348, "")
        Place(LBL_OptMethodHeader, 10, 376)
        Place(LBL_OptMethod, 80, 376)
        Place(LBL_OptObjHeader, 10, 394)
        Place(LBL_OptObj, 80, 394)

        PRG_Transient.SetBounds(10, 414, 560, 16)
        Controls.Add(PRG_Transient)
        Place(LBL_PercentComplete, 580, 414)

        LST_Message.SetBounds(10, 436, 620, 80)
        Controls.Add(LST_Message)

        Dim x As Integer = 10
        For Each btn As Button In New Button() {BTN_Pause, BTN_Cancel, BTN_ViewOutput, BTN_ViewVisualResults, BTN_ViewGraphs}
            btn.SetBounds(x, 524, 116, 26)
            Controls.Add(btn)
            x += 124
        Next
    End Sub

    Private Sub AddLabel(ByVal Caption As String, ByVal x As Integer, ByVal y As Integer)
        Place(New Label With {.AutoSize = True, .Text = Caption}, x, y)
    End Sub

    Private Sub Place(ByVal ctl As Control, ByVal x As Integer, ByVal y As Integer)
        ctl.Location = New Point(x, y)
        Controls.Add(ctl)
    End Sub

    Private Sub PlaceBox(ByVal box As TextBox, ByVal x As Integer, ByVal y As Integer, ByVal Initial As String)
        box.ReadOnly = True
        box.Text = Initial
        box.SetBounds(x, y, 110, 20)
        Controls.Add(box)
    End Sub

    Private Sub AddRow(ByVal Caption As String, ByVal y As Integer, ByVal RelBox As TextBox, ByVal AbsBox As TextBox, ByVal IterBox As TextBox)
        AddLabel(Caption, 10, y + 4)
        PlaceBox(RelBox, 150, y, "0")
        PlaceBox(AbsBox, 290, y, "0")
        PlaceBox(IterBox, 430, y, "0")
    End Sub

    ''' <summary>
    ''' Runs the solver once the window is up. A window the solver closed, or a cancelled run,
    ''' ends with DialogResult Cancel.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        If Started Then Exit Sub
        Started = True
        Running = True
        ControlBox = False
        Cursor = Cursors.AppStarting
        Try
            SolveMod.RunSolver(runsolverEnum.runsolverNewRun)
        Finally
            Running = False
            Cursor = Cursors.Default
        End Try
        If IsDisposed OrElse DialogResult <> DialogResult.None Then Exit Sub
        ControlBox = True
        BTN_Pause.Enabled = False
        If Cancelled Then
            DialogResult = DialogResult.Cancel
        Else
            BTN_Cancel.Text = "&Close"
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If WindowState = FormWindowState.Minimized Then Minimized = True
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        TIM_Auto.Stop()
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>Closes the window on its own after Seconds (UseTimer must be set).</summary>
    Friend Sub StartTimer(ByVal Seconds As Integer)
        TIM_Auto.Interval = Math.Max(1, Seconds) * 1000
        TIM_Auto.Start()
    End Sub

    ''' <summary>
    ''' The timed close: shows the results where they can be viewed (in batch runs ViewResults
    ''' stores them), else closes.
    ''' </summary>
    Private Sub TIM_Auto_Tick(sender As Object, e As EventArgs) Handles TIM_Auto.Tick
        TIM_Auto.Stop()
        If Not UseTimer Or Running Or Not Visible Then Exit Sub
        If Not Cancelled And (BTN_ViewOutput.Enabled Or BatchMode) Then
            ShowResults(FORMOutput)
        Else
            DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub BTN_Pause_Click(sender As Object, e As EventArgs) Handles BTN_Pause.Click
        Paused = Not Paused
        BTN_Pause.Text = If(Paused, "&Resume", "&Pause")
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        If Running Then
            Cancelled = True
            Paused = False
            BTN_Cancel.Enabled = False
            BTN_Pause.Enabled = False
        Else
            DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub BTN_ViewOutput_Click(sender As Object, e As EventArgs) Handles BTN_ViewOutput.Click
        ShowResults(FORMOutput)
    End Sub

    Private Sub BTN_ViewVisualResults_Click(sender As Object, e As EventArgs) Handles BTN_ViewVisualResults.Click
        ShowResults(FORMVisual)
    End Sub

    Private Sub BTN_ViewGraphs_Click(sender As Object, e As EventArgs) Handles BTN_ViewGraphs.Click
        ShowResults(FormGraphTabber)
    End Sub

    ''' <summary>
    ''' Loads the results of the run into the output windows and closes, to bring Window to the
    ''' front.
    ''' </summary>
    Private Sub ShowResults(ByVal Window As Form)
        UseTimer = False
        Cursor = Cursors.WaitCursor
        SolveMod.ViewResults(False, True)
        Cursor = Cursors.Default
        ActiveForm = Window
        DialogResult = DialogResult.OK
    End Sub

End Class
