''' <summary>
''' The Output window: the results of a run in tables. General output and warnings at the top,
''' the pipe tables in the middle and the junction tables at the bottom, each a row of tabs that
''' the solver's display routines fill with the lists and grids below.
''' </summary>
Public Class OutputForm
    Inherits Form

    ''' <summary>The summary grids in GRDLST_Summary.</summary>
    Public Enum summarygridEnum
        summarygridPump = 1
        summarygridPumpTrans = 2
        summarygridValve = 3
        summarygridValveTrans = 4
        summarygridHex = 5
        summarygridHexTrans = 6
        summarygridTank = 7
        summarygridTankTrans = 8
        summarygridJctDelta = 9
        summarygridBalanceSum = 11
    End Enum

    ''' <summary>A grid of GRDLST_Summary.</summary>
    Public Class SummaryGrid
        Inherits AFTGrid
    End Class

    ''' <summary>The highest junction type number: GRDLST_JunctionOutput(1 to this) are the type tables.</summary>
    Private Const MaxJctTypeGrid As Integer = 29

    Friend TAB_GeneralOutput As New C1.Win.C1Command.C1DockingTab With {.Dock = DockStyle.Fill}
    Friend TAB_PipeOutput As New C1.Win.C1Command.C1DockingTab With {.Dock = DockStyle.Fill}
    Friend TAB_JunctionOutput As New C1.Win.C1Command.C1DockingTab With {.Dock = DockStyle.Fill}

    Friend LST_GeneralOutput As New ListBox With {.Dock = DockStyle.Fill, .HorizontalScrollbar = True, .IntegralHeight = False}
    Friend LST_GeneralWarnings As New ListBox With {.Dock = DockStyle.Fill, .HorizontalScrollbar = True, .IntegralHeight = False}
    Friend LST_SonicChoking As New ListBox With {.Dock = DockStyle.Fill, .HorizontalScrollbar = True, .IntegralHeight = False}
    Friend LST_EventMessagesByTime As New ListBox With {.Dock = DockStyle.Fill, .HorizontalScrollbar = True, .IntegralHeight = False}
    Friend LST_EventMessagesByJct As New ListBox With {.Dock = DockStyle.Fill, .HorizontalScrollbar = True, .IntegralHeight = False}

    Friend GRD_PipeOutput As New AFTGrid
    Friend GRD_PipeInternal As New AFTGrid
    Friend GRD_PipeHeatTransfer As New AFTGrid
    Friend GRD_PipeOptOutput As New AFTGrid
    Friend GRD_PipeConstraints As New AFTGrid
    Friend GRD_PipeDBSource As New AFTGrid
    Friend GRD_PipeComposition As New AFTGrid
    Friend GRD_TransientPipeOutput As New AFTGrid
    Friend GRD_PipeSlurry As New AFTGrid
    Friend GRD_PipeSlurryTransient As New AFTGrid
    Friend GRD_JunctionLoss As New AFTGrid
    Friend GRD_JunctionTransient As New AFTGrid
    Friend GRD_JctComposition As New AFTGrid
    Friend GRD_JunctionDBSource As New AFTGrid
    Friend GRD_CostReport As New AFTGrid
    Friend GRD_GSCVariables As New AFTGrid
    Friend GRD_GSCGoals As New AFTGrid

    ''' <summary>The junction tables: 0 all junctions, 1 to 29 one junction type each.</summary>
    Friend GRDLST_JunctionOutput(MaxJctTypeGrid) As AFTGrid
    ''' <summary>The constraint tables by junction type (0 junctions, 9 control valves, 17 compressors/fans).</summary>
    Friend GRDLST_JunctionConstraints(MaxJctTypeGrid) As AFTGrid
    ''' <summary>The summary tables by summarygridEnum; unused numbers hold Nothing.</summary>
    Friend GRDLST_Summary(summarygridEnum.summarygridBalanceSum) As SummaryGrid

    ''' <summary>The tags that name each table (the grid's Tag, and the Tag of its tab).</summary>
    Friend ReadOnly GridTagPipe As String = "Pipes"
    Friend ReadOnly GridTagPipeInternal As String = "Axial Points"
    Friend ReadOnly GridTagPipeHeatTransfer As String = "Pipe Heat Transfer"
    Friend ReadOnly GridTagPipeOptimization As String = "Pipe Sizing"
    Friend ReadOnly GridTagPipeComposition As String = "Pipe Composition"
    Friend ReadOnly GridTagJct As String = "All Junctions"
    Friend ReadOnly GridTagJctTransient As String = "Junction Transient"
    Friend ReadOnly GridTagJctComposition As String = "Junction Composition"
    Friend ReadOnly GridTagSummary() As String = {"", "Compressor/Fan Summary", "Compressor/Fan Transient Summary", _
        "Valve Summary", "Valve Transient Summary", "Heat Exchanger Summary", "Heat Exchanger Transient Summary", _
        "Tank Summary", "Tank Transient Summary", "Junction Deltas", "", "Solution Balance Summary"}

    ''' <summary>The output time step shown (transient runs).</summary>
    Friend CurrentStep As Integer
    Friend DesignAlertsExist As Boolean
    Friend GSCWarning As Boolean
    ''' <summary>Whether the note on inlet/outlet directions is wanted with the pipe tables.</summary>
    Friend LabelDirectionsShown As Boolean

    Private mWarningLevel As Integer

    Public Sub New()
        Name = "OutputForm"
        FormBorderStyle = FormBorderStyle.None
        BackColor = Color.White
        For i As Integer = 0 To MaxJctTypeGrid
            GRDLST_JunctionOutput(i) = New AFTGrid
            GRDLST_JunctionConstraints(i) = New AFTGrid
        Next
        For Each grid As summarygridEnum In [Enum].GetValues(GetType(summarygridEnum))
            GRDLST_Summary(grid) = New SummaryGrid
        Next

        Dim splitTop As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        Dim splitBottom As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        splitTop.Panel1.Controls.Add(TAB_GeneralOutput)
        splitTop.Panel2.Controls.Add(splitBottom)
        splitBottom.Panel1.Controls.Add(TAB_PipeOutput)
        splitBottom.Panel2.Controls.Add(TAB_JunctionOutput)
        Controls.Add(splitTop)
        ClearFormOutputCtrls(0)
    End Sub

    ''' <summary>
    ''' The highest warning level of the output shown. Setting a level lower than the present one
    ''' keeps the present one; ClearWarningLevel starts again from 0.
    ''' </summary>
    Friend Property WarningLevel As Integer
        Get
            Return mWarningLevel
        End Get
        Set(ByVal value As Integer)
            If value > mWarningLevel Then mWarningLevel = value
        End Set
    End Property

    Friend Sub ClearWarningLevel()
        mWarningLevel = 0
    End Sub

    ''' <summary>The Warnings tab of the general output (a loose page while there is none).</summary>
    Friend ReadOnly Property TAB_Warnings As C1.Win.C1Command.C1DockingTabPage
        Get
            Dim page As C1.Win.C1Command.C1DockingTabPage = TryCast(TAB_GeneralOutput.TabPages("Warnings"), C1.Win.C1Command.C1DockingTabPage)
            If page Is Nothing Then page = New C1.Win.C1Command.C1DockingTabPage
            Return page
        End Get
    End Property

    ''' <summary>
    ''' Empties a part of the window: 0 all, 1 the general output (its General and Warnings tabs
    ''' stay), 2 the pipe tables, 3 the junction tables.
    ''' </summary>
    Friend Sub ClearFormOutputCtrls(ByVal Part As Integer)
        If Part = 0 Or Part = 1 Then
            LST_GeneralOutput.Items.Clear()
            LST_GeneralWarnings.Items.Clear()
            TAB_GeneralOutput.TabPages.Clear()
            AddListPage(TAB_GeneralOutput, "General", LST_GeneralOutput)
            AddListPage(TAB_GeneralOutput, "Warnings", LST_GeneralWarnings)
            For Each grid As AFTGrid In New AFTGrid() {GRD_CostReport, GRD_GSCVariables, GRD_GSCGoals}
                grid.Clear()
            Next
            For Each grid As AFTGrid In GRDLST_Summary
                If grid IsNot Nothing Then grid.Clear()
            Next
        End If
        If Part = 0 Or Part = 2 Then
            TAB_PipeOutput.TabPages.Clear()
            For Each grid As AFTGrid In New AFTGrid() {GRD_PipeOutput, GRD_PipeInternal, GRD_PipeHeatTransfer, GRD_PipeOptOutput, GRD_PipeConstraints, _
                                                      GRD_PipeDBSource, GRD_PipeComposition, GRD_TransientPipeOutput, GRD_PipeSlurry, GRD_PipeSlurryTransient}
                grid.Clear()
            Next
        End If
        If Part = 0 Or Part = 3 Then
            TAB_JunctionOutput.TabPages.Clear()
            For Each grid As AFTGrid In New AFTGrid() {GRD_JunctionLoss, GRD_JunctionTransient, GRD_JctComposition, GRD_JunctionDBSource}
                grid.Clear()
            Next
            For i As Integer = 0 To MaxJctTypeGrid
                GRDLST_JunctionOutput(i).Clear()
                GRDLST_JunctionConstraints(i).Clear()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows the tables a run has filled: the display routines hide the rows of tabs while they
    ''' fill them (and the axial point grid, which takes its hidden page for its own state).
    ''' </summary>
    Friend Sub ArrangeOutput()
        TAB_GeneralOutput.Visible = True
        TAB_PipeOutput.Visible = True
        TAB_JunctionOutput.Visible = True
        GRD_PipeInternal.Visible = True
        Refresh()
    End Sub

    Private Sub AddListPage(ByVal Tabs As C1.Win.C1Command.C1DockingTab, ByVal PageName As String, ByVal List As ListBox)
        Dim page As New C1.Win.C1Command.C1DockingTabPage With {.Name = PageName, .Text = PageName, .Tag = PageName}
        page.Controls.Add(List)
        Tabs.TabPages.Add(page)
    End Sub

    ''' <summary>
    ''' The time of an output time step of a transient run, e.g. "12.5" or with ShowUnits
    ''' "12.5 sec". Step n is solver step n * Frequency.
    ''' </summary>
    Friend Function CurrentTimeText(ByVal TimeStep As Integer, ByVal ShowUnits As Boolean) As String
        Dim seconds As Double
        With COMPDATA.TransientControl
            seconds = .StartTimeSeconds + TimeStep * .Frequency * .TimeStepSeconds
        End With
        CurrentTimeText = Format(seconds, "0.0###")
        If ShowUnits Then CurrentTimeText &= " sec"
    End Function

    ''' <summary>
    ''' Places the transient output on TimeStep.
    ''' </summary>
    Friend Sub SetupSlider(ByVal TimeStep As Integer)
        If TimeStep >= 0 Then CurrentStep = TimeStep
    End Sub

    Friend Sub ShowLabelDirections(ByVal Show As Boolean)
        LabelDirectionsShown = Show
    End Sub

End Class
