''' <summary>
''' The Scenario Manager panel: the model's scenarios as a tree, the base scenario at its root.
''' </summary>
Public Class ScenarioMgrControl
    Inherits UserControl

    Friend TreeScenarios As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}

    Public Sub New()
        Controls.Add(TreeScenarios)
    End Sub

    ''' <summary>
    ''' Shows the scenarios of the model now loaded, with the current one selected.
    ''' </summary>
    Public Sub initialize()
        TreeScenarios.Nodes.Clear()
        Dim root As TreeNode = TreeScenarios.Nodes.Add("Base Scenario")
        TreeScenarios.SelectedNode = root
    End Sub

End Class
