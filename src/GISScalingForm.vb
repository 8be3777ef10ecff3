''' <summary>
''' The scaling dialog of one GIS file: how many grid points (the file's own coordinate units)
''' make how many length units. GISMainForm opens it from the grid's scaling cell button.
''' </summary>
Public Class GISScalingForm
    Inherits Form

    Friend GisFileScalingUserControl1 As New GisFileScalingUserControl With {.Dock = DockStyle.Fill}
    Friend WithEvents BTN_OK As New Button With {.Text = "OK"}
    Friend BTN_Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "GIS File Scaling"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(420, 200)
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.AddRange(New Control() {BTN_Cancel, BTN_OK})
        Controls.Add(GisFileScalingUserControl1)
        Controls.Add(buttons)
        AcceptButton = BTN_OK
        CancelButton = BTN_Cancel
        CommonControls.SetFonts(Me)
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        If GisFileScalingUserControl1.ApplyScaling() Then DialogResult = DialogResult.OK
    End Sub

End Class

''' <summary>
''' The file's name and extents with its scaling: grid points per units, and the length units.
''' </summary>
Friend Class GisFileScalingUserControl
    Inherits UserControl

    Friend LBL_File As New Label With {.Location = New Point(10, 10), .Size = New Size(400, 18), .AutoEllipsis = True}
    Friend LBL_Extents As New Label With {.Location = New Point(10, 30), .Size = New Size(400, 36)}
    Friend TXT_GridPoints As New TextBox With {.Location = New Point(10, 95), .Width = 90}
    Friend TXT_ScalePoints As New TextBox With {.Location = New Point(150, 95), .Width = 90}
    Friend CMB_Units As New ComboBox With {.Location = New Point(250, 95), .Width = 150, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private Wrapper As EGISWrapper

    Public Sub New()
        Controls.Add(LBL_File)
        Controls.Add(LBL_Extents)
        Controls.Add(New Label With {.Text = "Grid Points", .Location = New Point(10, 75), .AutoSize = True})
        Controls.Add(New Label With {.Text = "=", .Location = New Point(115, 98), .AutoSize = True})
        Controls.Add(New Label With {.Text = "Units", .Location = New Point(150, 75), .AutoSize = True})
        Controls.Add(TXT_GridPoints)
        Controls.Add(TXT_ScalePoints)
        Controls.Add(CMB_Units)
    End Sub

    ''' <summary>
    ''' Shows the file's name and extents, and its present scaling and units (the length units
    ''' offered).
    ''' </summary>
    Friend Sub PrepareDisplayData(ByVal Wrapper As EGISWrapper)
        Me.Wrapper = Wrapper
        LBL_File.Text = Wrapper.FilePath
        LBL_Extents.Text = "X from " & Wrapper.SmallestX & " to " & Wrapper.BiggestX & ", Y from " & Wrapper.SmallestY & " to " & Wrapper.BiggestY &
            " (" & Wrapper.GetTotalNumberOfPoints & " points)"
        TXT_GridPoints.Text = CStr(Wrapper.UserGridPoints)
        TXT_ScalePoints.Text = CStr(Wrapper.UserScalePoints)
        CMB_Units.Items.Clear()
        For Each u As UNITS.CUnit In UNITS.UnitFamily(UNITS.CUnitFamilies.Length).Units
            CMB_Units.Items.Add(u.Name)
        Next
        CMB_Units.SelectedIndex = Math.Max(0, CMB_Units.Items.IndexOf(Wrapper.SelectedUnits))
    End Sub

    ''' <summary>
    ''' Writes the scaling back: the units to the file, grid points, units and their name to the
    ''' open GIS file form, which scales the file with them. Both numbers must be above zero.
    ''' </summary>
    Friend Function ApplyScaling() As Boolean
        If Not IsNumeric(TXT_GridPoints.Text) OrElse Not IsNumeric(TXT_ScalePoints.Text) OrElse CDbl(TXT_GridPoints.Text) <= 0 OrElse CDbl(TXT_ScalePoints.Text) <= 0 Then
            MsgBox("Grid points and units must be numbers above zero.", MsgBoxStyle.Exclamation, AFTAppName)
            Return False
        End If
        Wrapper.SelectedUnits = CMB_Units.Text
        For Each f As GISMainForm In Application.OpenForms.OfType(Of GISMainForm)()
            f.UserGridPoints = CStr(CDbl(TXT_GridPoints.Text))
            f.UserScalePoints = CStr(CDbl(TXT_ScalePoints.Text))
            f.SelectedUnits = CMB_Units.Text
        Next
        Return True
    End Function

End Class
