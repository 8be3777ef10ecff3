''' <summary>
''' The Graph Results window: a tab for each graph, the current one being FORMGraph.
''' </summary>
Public Class GraphTabberForm
    Inherits Form

    Friend WithEvents TabGraphs As New TabControl With {.Dock = DockStyle.Fill}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        Controls.Add(TabGraphs)
    End Sub

    ''' <summary>
    ''' Adds a graph as a new tab.
    ''' </summary>
    Friend Sub AddGraph(ByVal gf As GraphForm, ByVal Caption As String)
        Dim page As New TabPage(Caption)
        gf.TopLevel = False
        gf.Dock = DockStyle.Fill
        page.Controls.Add(gf)
        TabGraphs.TabPages.Add(page)
        ' The page's window is made now, so the graph's window is made inside it: under Mono a hidden
        ' graph made later had no parent window and showed at the screen's corner.
        Dim PageHandle As IntPtr = page.Handle
        gf.Show()
    End Sub

    ''' <summary>
    ''' The graph's floating windows (formatting and guide) show only while this window is active.
    ''' </summary>
    Friend Sub ShowFloatingWindows(ByVal Show As Boolean)
        If FORMGraphFormatting IsNot Nothing Then FORMGraphFormatting.Visible = Show
        If FormGraphGuide IsNot Nothing Then FormGraphGuide.Visible = Show
    End Sub

    Private Sub TabGraphs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabGraphs.SelectedIndexChanged
        If TabGraphs.SelectedTab Is Nothing Then Exit Sub
        Graph.SetGraphForm(CType(TabGraphs.SelectedTab.Controls(0), GraphForm))
    End Sub

End Class
