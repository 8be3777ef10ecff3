''' <summary>
''' One graph of the Graph Results window: its chart, the panel for stacked graphs and the label
''' that names the graph being formatted.
''' </summary>
Public Class GraphForm
    Inherits Form

    Public Enum GraphAreaEnum
        Title = 0
        XAxis = 1
        YAxis = 2
    End Enum

    Friend AnimationMode As AnimationModeEnum = AnimationModeEnum.AnimationModeStop
    Friend WithEvents Tim_GraphGuide As New Timer With {.Interval = 500}
    Friend docGraphTiler As GraphTilerGraphUC
    Friend lblFormat As New Label With {.AutoSize = True, .Dock = DockStyle.Top, .Visible = False}
    Friend pnlMultiGraph As New Panel With {.Dock = DockStyle.Fill}
    Friend GRA_Data As New DevExpress.XtraCharts.ChartControl With {.Dock = DockStyle.Fill}
    ''' <summary>The titles of the graph areas, with units in parentheses.</summary>
    Friend GraphTitles(2) As String

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        pnlMultiGraph.Controls.Add(GRA_Data)
        Controls.Add(pnlMultiGraph)
        Controls.Add(lblFormat)
    End Sub

    ''' <summary>
    ''' The title of an area without its units, e.g. "Pressure Stagnation (psia)" gives
    ''' "Pressure Stagnation".
    ''' </summary>
    Friend Function GraphTitleStripUnits(ByVal Area As GraphAreaEnum) As String
        Dim title As String = If(GraphTitles(Area), "")
        Dim p As Integer = title.LastIndexOf("("c)
        If p > 0 Then title = title.Substring(0, p)
        Return title.Trim
    End Function

    Private Sub Tim_GraphGuide_Tick(sender As Object, e As EventArgs) Handles Tim_GraphGuide.Tick
        Tim_GraphGuide.Stop()
        If FormGraphGuide IsNot Nothing Then FormGraphGuide.Visible = Me.Visible
    End Sub

End Class
