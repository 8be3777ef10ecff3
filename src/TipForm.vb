''' <summary>
''' The tip of the day shown at start-up.
''' </summary>
Public Class TipForm
    Inherits Form

    Private ReadOnly Tips() As String = {
        "Drag pipes and junctions onto the Workspace to build a model.",
        "Analysis > Run Model solves the model; its results are in the Output window.",
        "Double-click an object in the Workspace to enter its data."}
    Private ReadOnly LBL_Tip As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(12)}
    Private ReadOnly CHK_ShowAtStartup As New CheckBox With {.Text = "Show tips at startup", .Dock = DockStyle.Bottom, .Checked = True}
    Private ReadOnly BTN_Close As New Button With {.Text = "Close", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

    Public Sub New()
        Text = "Tip of the Day"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(360, 160)
        Controls.AddRange(New Control() {LBL_Tip, CHK_ShowAtStartup, BTN_Close})
    End Sub

    ''' <summary>
    ''' Shows a tip chosen by the day; unticking the box stops tips at the next start.
    ''' </summary>
    Public Sub ShowFromStartup()
        LBL_Tip.Text = Tips(Now.DayOfYear Mod Tips.Length)
        ShowDialog()
        COMPDATA.GeneralPref.ShowTipAtStartup = If(CHK_ShowAtStartup.Checked, 1, 0)
    End Sub

End Class
