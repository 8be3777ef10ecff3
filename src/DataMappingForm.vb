''' <summary>
''' How a pipe's friction value is given; the numbers are CPipe.RoughnessType's.
''' </summary>
Friend Enum frictionModels
    ''' <summary>
    ''' LoadData offers each member in the method box, and OK casts the chosen one back for the
    ''' wrapper, so the box lists exactly these members.
    ''' </summary>
    AbsoluteRoughness = 0
    RelativeRoughness = 1
    HydraulicallySmooth = 2
    ''' <summary>
    ''' There is no member for 3, so the box can never offer that number.
    ''' </summary>
    FrictionFactor = 4
End Enum

''' <summary>
''' Maps the columns of a GIS file's attribute table to the data of its pipes (label, length,
''' inner diameter, friction) or junctions (label, elevation, and for branches the assigned flow),
''' each with its units. GISMainForm opens it from a row's mapping button.
''' </summary>
Public Class DataMappingForm
    Inherits Form

    ''' <summary>
    ''' Item 0 of every column box, so a box's index is one more than its field's index, and
    ''' ColumnIndex subtracts 1 to give -1 for none.
    ''' </summary>
    Private Const NoColumn As String = "(none)"

    ''' <summary>
    ''' AddRow builds these: a pipe file gets Label, Length, Diameter and Friction, while a junction
    ''' file gets Label and Elevation, plus Flow only for a branch. The boxes a file does not get
    ''' stay Nothing.
    ''' </summary>
    Friend CMB_Label, CMB_Length, CMB_Diameter, CMB_Friction, CMB_Elevation, CMB_Flow As ComboBox
    ''' <summary>
    ''' The units boxes come back through AddRow's ByRef argument, and LoadData builds the friction
    ''' method box itself.
    ''' </summary>
    Friend CMB_LengthUnits, CMB_DiameterUnits, CMB_FrictionUnits, CMB_ElevationUnits, CMB_FlowUnits, CMB_FrictionMethod As ComboBox
    Friend CHK_ApplyToOthers As New CheckBox With {.Text = "Use the label and elevation columns for the files mapped next", .AutoSize = True}
    ''' <summary>
    ''' OK has no DialogResult of its own, so its handler stores the mapping and then closes the
    ''' dialog; Cancel closes without touching the wrapper.
    ''' </summary>
    Friend WithEvents BTN_OK As New Button With {.Text = "OK"}
    Friend BTN_Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Private MainForm As GISMainForm
    Private Wrapper As EGISWrapper
    Private Rows As Panel
    Private NumRows As Integer

    Public Sub New()
        Text = "Select Data Mapping"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(560, 250)
        ' Added before the bottom-docked check box and button strip, so that it fills only the
        ' space they leave.
        Rows = New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True}
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.AddRange(New Control() {BTN_Cancel, BTN_OK})
        Controls.Add(Rows)
        Controls.Add(CHK_ApplyToOthers)
        CHK_ApplyToOthers.Dock = DockStyle.Bottom
        Controls.Add(buttons)
        AcceptButton = BTN_OK
        CancelButton = BTN_Cancel
    End Sub

    ''' <summary>
    ''' Shows the file's columns for each of its values, preset with the file's earlier mapping,
    ''' or on its first mapping with the label and elevation columns other files were told to
    ''' share (ApplyToOthers).
    ''' </summary>
    Friend Sub LoadData(ByVal Parent As GISMainForm, ByVal Wrapper As EGISWrapper, ByVal ApplyToOthers As Boolean, ByVal LabelColumnText As String, ByVal ElevationColumnText As String, ByVal ElevationUnits As String)
        ' BTN_OK_Click uses these, so LoadData must run before the dialog is shown.
        MainForm = Parent
        Me.Wrapper = Wrapper
        Dim Fields As New List(Of String)
        ' Column names come from the first shape, and a file with no shapes leaves every column
        ' box with only "(none)".
        If Wrapper.GetShapes.Count > 0 Then Fields = Wrapper.GetShapes(0).GetFieldNames
        Dim IsPipe As Boolean = Wrapper.ShapeFileObjectType = objtypesEnum.objtypePipe
        ' Shared columns apply only to a file mapped for the first time; after that, its own
        ' stored mapping wins.
        Dim ShareColumns As Boolean = ApplyToOthers And Wrapper.IsFirstLoad
        Text = "Select Data Mapping - " & IO.Path.GetFileName(Wrapper.FilePath)
        ' A shared label name that is not among this file's columns gives IndexOf -1, which AddRow
        ' shows as "(none)".
        CMB_Label = AddRow("Label", Fields, If(ShareColumns, Fields.IndexOf(LabelColumnText), Wrapper.GetSelectedLabelIndex), -1, "", Nothing)
        If IsPipe Then
            CMB_Length = AddRow("Length", Fields, Wrapper.GetLengthDataIndex, UNITS.CUnitFamilies.Length, Wrapper.GetLengthUnits, CMB_LengthUnits)
            CMB_Diameter = AddRow("Inner Diameter", Fields, Wrapper.GetInnerDiameterIndex, UNITS.CUnitFamilies.Diameter, Wrapper.GetInnerDiameterUnits, CMB_DiameterUnits)
            CMB_Friction = AddRow("Friction", Fields, Wrapper.GetFrictionDataIndex, UNITS.CUnitFamilies.Length, Wrapper.GetFrictionUnits, CMB_FrictionUnits)
            CMB_FrictionMethod = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 150}
            For Each m As frictionModels In [Enum].GetValues(GetType(frictionModels))
                CMB_FrictionMethod.Items.Add(m)
            Next
            ' A negative stored selection means none was saved, so absolute roughness is preset.
            CMB_FrictionMethod.SelectedItem = If(Wrapper.GetFrictionMethodSelection >= 0, CType(Wrapper.GetFrictionMethodSelection, frictionModels), frictionModels.AbsoluteRoughness)
            ' NumRows has already been counted up for the friction row, so 30 * NumRows - 22 is
            ' that row's Top: for the third row, 3 gives 68, which is 8 + 30 * 2.
            CMB_FrictionMethod.Location = New Point(380, 30 * NumRows - 22)
            Rows.Controls.Add(CMB_FrictionMethod)
        Else
            ' The shared elevation column is used only when one was named; otherwise the file's
            ' own column is preset.
            If ShareColumns And ElevationColumnText <> "" Then
                CMB_Elevation = AddRow("Elevation", Fields, Fields.IndexOf(ElevationColumnText), UNITS.CUnitFamilies.Length, ElevationUnits, CMB_ElevationUnits)
            Else
                CMB_Elevation = AddRow("Elevation", Fields, Wrapper.GetElevationDataIndex, UNITS.CUnitFamilies.Length, Wrapper.GetElevationUnits, CMB_ElevationUnits)
            End If
            If Wrapper.JunctionObjectType = JunctionTypeEnum.BRANCH Then
                CMB_Flow = AddRow("Assigned Flow", Fields, Wrapper.GetAssignedFlowRateIndex, UNITS.CUnitFamilies.MassFlow, Wrapper.GetAssignedFlowRateUnits, CMB_FlowUnits)
            End If
        End If
        CHK_ApplyToOthers.Checked = ApplyToOthers
        CommonControls.SetFonts(Me)
    End Sub

    ''' <summary>
    ''' A row: the value's name, its column (none, or Fields(Selected)) and, for a unit family
    ''' (not -1), its units.
    ''' </summary>
    Private Function AddRow(ByVal Caption As String, ByVal Fields As List(Of String), ByVal Selected As Integer, ByVal Family As Integer, ByVal PresetUnits As String, ByRef UnitsBox As ComboBox) As ComboBox
        Dim Top As Integer = 8 + 30 * NumRows
        NumRows += 1
        Rows.Controls.Add(New Label With {.Text = Caption, .AutoSize = True, .Location = New Point(10, Top + 4)})
        Dim Column As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 150, .Location = New Point(110, Top)}
        Column.Items.Add(NoColumn)
        For Each f As String In Fields
            Column.Items.Add(Trim(f))
        Next
        ' Any index outside the field list, -1 included, selects "(none)"; otherwise the field
        ' sits one place further down, so Selected 2 gives item 3.
        Column.SelectedIndex = If(Selected >= 0 And Selected < Fields.Count, Selected + 1, 0)
        Rows.Controls.Add(Column)
        If Family >= 0 Then
            UnitsBox = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 100, .Location = New Point(270, Top)}
            For Each u As UNITS.CUnit In UNITS.UnitFamily(Family).Units
                UnitsBox.Items.Add(u.Name)
            Next
            ' A preset unit that is not in the family gives IndexOf -1, so the first unit is
            ' chosen instead.
            UnitsBox.SelectedIndex = Math.Max(0, UnitsBox.Items.IndexOf(PresetUnits))
            Rows.Controls.Add(UnitsBox)
        End If
        Return Column
    End Function

    ''' <summary>The column chosen in the box (-1 for none).</summary>
    Private Shared Function ColumnIndex(ByVal Box As ComboBox) As Integer
        Return Box.SelectedIndex - 1
    End Function

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Wrapper.SetLabelIndex(ColumnIndex(CMB_Label))
        If Wrapper.ShapeFileObjectType = objtypesEnum.objtypePipe Then
            Wrapper.SetLengthChoices(ColumnIndex(CMB_Length), CMB_LengthUnits.Text)
            Wrapper.SetInnerDiameter(ColumnIndex(CMB_Diameter), CMB_DiameterUnits.Text)
            Wrapper.SetFrictionChoices(ColumnIndex(CMB_Friction), CType(CMB_FrictionMethod.SelectedItem, frictionModels), CMB_FrictionUnits.Text)
        Else
            Wrapper.SetElevationDictionary(ColumnIndex(CMB_Elevation), CMB_ElevationUnits.Text)
            ' The flow box exists only for branch junctions.
            If CMB_Flow IsNot Nothing Then Wrapper.SetAssignedFlowRateDictionary(ColumnIndex(CMB_Flow), CMB_FlowUnits.Text)
        End If
        If CHK_ApplyToOthers.Checked Then
            ' Nothing is sent when the label box is on "(none)", so other files get no shared
            ' label column.
            MainForm.ApplyDataMappingToOthers("Label", If(ColumnIndex(CMB_Label) >= 0, CMB_Label.Text, Nothing), "")
            If CMB_Elevation IsNot Nothing Then MainForm.ApplyDataMappingToOthers("Elevation", If(ColumnIndex(CMB_Elevation) >= 0, CMB_Elevation.Text, Nothing), CMB_ElevationUnits.Text)
        Else
            ' Unchecking the box stops sharing for the files mapped next.
            MainForm.StopApplyingDataMappingToOthers()
        End If
        ' Once saved, the file no longer counts as a first load, so reopening it shows its own
        ' mapping rather than the shared columns.
        If Wrapper.IsFirstLoad Then Wrapper.SetFirstLoadFlag()
        DialogResult = DialogResult.OK
    End Sub

End Class
