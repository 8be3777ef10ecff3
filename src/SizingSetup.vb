''' <summary>
''' The automated sizing set-up (Analysis menu) and the common-size group tree it shows.
''' </summary>
Friend Module SizingSetup

    ''' <summary>Opens the sizing set-up window over the main window.</summary>
    Friend Sub ShowSizingSetup()
        Using Setup As New SizingConfigPanelForm
            Setup.ShowDialog(FORMMDI)
        End Using
    End Sub

    ''' <summary>
    ''' Shows the common-size groups in Tree, pipes in the order of P_Ind(1 to its end) (indexes
    ''' sorted by the pipe numbers in P_Opt): each basis pipe (LinkData -1) with the pipes linked to
    ''' it beneath, and every other pipe (unlinked, or linked to a pipe that is no basis) on its own.
    ''' PipeIcon and LinkIcon are the image indexes of the top and the linked nodes.
    ''' </summary>
    Friend Sub FillCommonSizeGroups(ByVal Tree As TreeView, ByRef P_Opt() As Integer, ByRef P_Ind() As Integer, ByVal ExpandAll As Boolean, ByRef PipeIcon As Integer, ByRef LinkIcon As Integer, ByRef CopyIcon As Integer)
        Dim Node As TreeNode
        Dim p As Integer, Basis As Integer

        Tree.BeginUpdate()
        Tree.Nodes.Clear()
        For k As Integer = 1 To UBound(P_Ind)
            p = P_Ind(k)
            Basis = PipeObj(p).LinkData
            If Basis > 0 AndAlso Basis <= MaxPipeIndex AndAlso PipeObj(Basis).LinkData = -1 Then Continue For
            Node = Tree.Nodes.Add(CStr(p), PipeObj(p).NumberAndName(), PipeIcon, PipeIcon)
            If Basis <> -1 Then Continue For
            For j As Integer = 1 To UBound(P_Ind)
                If PipeObj(P_Ind(j)).LinkData = p Then Node.Nodes.Add(CStr(P_Ind(j)), PipeObj(P_Ind(j)).NumberAndName(), LinkIcon, LinkIcon)
            Next
        Next
        If ExpandAll Then Tree.ExpandAll()
        Tree.EndUpdate()
    End Sub

End Module
