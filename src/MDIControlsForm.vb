''' <summary>
''' The form in the Scenario Manager panel that holds the scenario tree.
''' </summary>
Public Class MDIControlsForm
    Inherits Form

    Friend ScenarioMgrControl1 As New ScenarioMgrControl With {.Dock = DockStyle.Fill}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        Controls.Add(ScenarioMgrControl1)
    End Sub

End Class
