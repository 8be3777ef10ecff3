''' <summary>
''' Helpers for the program's forms and controls.
''' </summary>
Public Module CommonControls

    ''' <summary>
    ''' Gives the form and its controls the program's font where they keep the default one.
    ''' </summary>
    Public Sub SetFonts(ByVal Frm As Control)
        For Each ctl As Control In Frm.Controls
            If ctl.Font.Equals(Control.DefaultFont) Then ctl.Font = New Font("Tahoma", 8.25!)
            SetFonts(ctl)
        Next
    End Sub

    ' Grids. The output grids are ComponentOne classic grids; they are reached through their
    ' row/column interface (Rows, Cols, FixedRows, Row, Col, ColAlignment, FixedAlignment,
    ' CellBackColor, CellForeColor, IsSubtotal, IsCollapsed), so Grid is taken as Object.

    ''' <summary>
    ''' Aligns the cells of column Col, and with FixedRows above 0 also its fixed (header) cells.
    ''' The alignments are C1 TextAlignEnum values; without FixedAlignment the header takes Alignment.
    ''' </summary>
    Public Sub SetGridColAlignment(ByVal Grid As Object, ByVal Alignment As Object, ByVal Col As Integer, ByVal FixedRows As Integer, Optional ByVal FixedAlignment As Object = Nothing)
        Grid.ColAlignment(Col) = CInt(Alignment)
        If FixedRows > 0 Then Grid.FixedAlignment(Col) = CInt(If(FixedAlignment, Alignment))
    End Sub

    ''' <summary>Back color of the cells from (Row1, Col1) to (Row2, Col2); one cell without Row2, Col2.</summary>
    Public Sub SetGridCellColor(ByVal Grid As Object, ByVal BackColor As Color, ByVal Row1 As Integer, ByVal Col1 As Integer,
                                Optional ByVal Row2 As Integer = -1, Optional ByVal Col2 As Integer = -1)
        If Row2 < 0 Then Row2 = Row1
        If Col2 < 0 Then Col2 = Col1
        Dim oldRow As Integer = Grid.Row
        Dim oldCol As Integer = Grid.Col
        For r As Integer = Math.Min(Row1, Row2) To Math.Max(Row1, Row2)
            For c As Integer = Math.Min(Col1, Col2) To Math.Max(Col1, Col2)
                Grid.Row = r
                Grid.Col = c
                Grid.CellBackColor = BackColor
            Next
        Next
        Grid.Row = oldRow
        Grid.Col = oldCol
    End Sub

    ''' <summary>Text of the cell (Row, Col) in white when Invert (readable on a dark back color), else black.</summary>
    Public Sub SetGridCellColorInvert(ByVal Grid As Object, ByVal Invert As Boolean, ByVal Row As Integer, ByVal Col As Integer)
        Dim oldRow As Integer = Grid.Row
        Dim oldCol As Integer = Grid.Col
        Grid.Row = Row
        Grid.Col = Col
        Grid.CellForeColor = If(Invert, Color.White, Color.Black)
        Grid.Row = oldRow
        Grid.Col = oldCol
    End Sub

    ''' <summary>Collapses every outline node (subtotal row) of the grid.</summary>
    Public Sub CollapseEntireGrid(ByVal Grid As Object)
        For r As Integer = CInt(Grid.FixedRows) To CInt(Grid.Rows) - 1
            If Grid.IsSubtotal(r) Then Grid.IsCollapsed(r) = True
        Next
    End Sub

    ' Lists and tabs.

    ''' <summary>
    ''' Adds text to a list box, one item per array element or per line of a text; with ClearFirst
    ''' the list is emptied before.
    ''' </summary>
    Public Sub AddStringArrayToListBox(ByVal List As Object, ByVal Lines As Object, ByVal ClearFirst As Boolean)
        If ClearFirst Then List.Items.Clear()
        If Lines Is Nothing Then Exit Sub
        If TypeOf Lines Is String Then
            For Each line As String In CStr(Lines).Split({vbCrLf, vbLf}, StringSplitOptions.None)
                List.Items.Add(line)
            Next
        Else
            For Each line As Object In DirectCast(Lines, IEnumerable)
                If line IsNot Nothing Then List.Items.Add(CStr(line))
            Next
        End If
    End Sub

    ''' <summary>Adds an empty line to a list box unless it is empty or already ends with one.</summary>
    Public Sub AddBlankLineIfNeeded(ByVal List As Object)
        Dim count As Integer = List.Items.Count
        If count = 0 Then Exit Sub
        If CStr(List.Items(count - 1)).Trim <> "" Then List.Items.Add(" ")
    End Sub

    ''' <summary>Sets the tab stops of a list box (in its own units) and returns how many there are.</summary>
    Public Function SetTabStopsInListBox(ByVal List As ListBox, ByVal TabStops() As Integer) As Integer
        List.UseCustomTabOffsets = True
        List.CustomTabOffsets.Clear()
        For Each stop_ As Integer In TabStops
            List.CustomTabOffsets.Add(stop_)
        Next
        Return TabStops.Length
    End Function

    ''' <summary>Removes the page of that name from a tab control, if it has one.</summary>
    Public Sub RemoveTabFromTabStrip(ByVal Tabs As Object, ByVal PageName As String)
        For i As Integer = CInt(Tabs.TabPages.Count) - 1 To 0 Step -1
            Dim page As Control = CType(Tabs.TabPages(i), Control)
            If String.Equals(page.Name, PageName, StringComparison.OrdinalIgnoreCase) Then
                Tabs.TabPages.Remove(page)
            End If
        Next
    End Sub

    ' Forms.

    Public Function IsCheckBoxChecked(ByVal Box As CheckBox) As Boolean
        Return Box.CheckState = CheckState.Checked
    End Function

    ''' <summary>True when a form of that name (or of that class, FormX for class XForm) is open.</summary>
    Public Function IsFormLoaded(ByVal FormName As String) As Boolean
        For Each f As Form In Application.OpenForms
            Dim typeName As String = f.GetType.Name
            If String.Equals(f.Name, FormName, StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(typeName, FormName, StringComparison.OrdinalIgnoreCase) OrElse
               (typeName.EndsWith("Form") AndAlso String.Equals("Form" & typeName.Substring(0, typeName.Length - 4), FormName, StringComparison.OrdinalIgnoreCase)) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>Gives a form the program's look (style 0: the program's font).</summary>
    Public Sub SetFormStyles(ByVal Frm As Control, ByVal Style As Integer)
        SetFonts(Frm)
    End Sub

    Public Sub SetMouseClock(ByVal Frm As Control)
        Frm.Cursor = Cursors.WaitCursor
    End Sub

    Public Sub SetMouseDefault(ByVal Frm As Control)
        Frm.Cursor = Cursors.Default
    End Sub

    ''' <summary>Centres a form on the screen.</summary>
    Public Sub CenterForm(ByVal Frm As Form)
        Dim area As Rectangle = Screen.FromControl(Frm).WorkingArea
        Frm.Location = New Point(area.Left + (area.Width - Frm.Width) \ 2, area.Top + (area.Height - Frm.Height) \ 2)
    End Sub

    ''' <summary>
    ''' The number of the checked option button in a container: its Tag when that is a number,
    ''' else its position (from 0, in tab order); Default when none is checked.
    ''' </summary>
    Public Function GetOption(ByVal Container As Control, ByVal DefaultValue As Integer) As Integer
        Dim options As List(Of RadioButton) = Container.Controls.OfType(Of RadioButton).OrderBy(Function(o) o.TabIndex).ToList
        For i As Integer = 0 To options.Count - 1
            If options(i).Checked Then Return If(IsNumeric(options(i).Tag), CInt(options(i).Tag), i)
        Next
        Return DefaultValue
    End Function

    ''' <summary>
    ''' Enables or disables the controls inside Container (and the container itself when
    ''' IncludeContainer), going into nested containers when Recursive.
    ''' </summary>
    Public Sub EnableControlsInContainer(ByVal Frm As Control, ByVal Container As Control, ByVal Enable As Boolean,
                                         ByVal IncludeContainer As Boolean, ByVal Recursive As Boolean)
        If IncludeContainer Then Container.Enabled = Enable
        For Each ctl As Control In Container.Controls
            ctl.Enabled = Enable
            If Recursive AndAlso ctl.HasChildren Then EnableControlsInContainer(Frm, ctl, Enable, False, True)
        Next
    End Sub

    ''' <summary>Makes a text box editable or read-only; a read-only box gets the form's back color.</summary>
    Public Sub EnableTextBox(ByVal Box As TextBox, ByVal Enable As Boolean, ByVal ChangeColor As Boolean, ByVal Flag As Boolean)
        Box.ReadOnly = Not Enable
        Box.TabStop = Enable
        If ChangeColor Then Box.BackColor = If(Enable, SystemColors.Window, SystemColors.Control)
    End Sub

    ''' <summary>
    ''' Index of the combo box item with that text (case ignored unless MatchCase); -1 if none.
    ''' With Partial an item that starts with the text counts.
    ''' </summary>
    Public Function Find_ComboBox_ListIndex(ByVal Combo As ComboBox, ByVal Text As String, Optional ByVal MatchCase As Boolean = False,
                                            Optional ByVal PartialMatch As Boolean = False) As Integer
        Dim how As StringComparison = If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
        For i As Integer = 0 To Combo.Items.Count - 1
            Dim item As String = Combo.GetItemText(Combo.Items(i))
            If String.Equals(item, Text, how) OrElse (PartialMatch AndAlso item.StartsWith(If(Text, ""), how)) Then Return i
        Next
        Return -1
    End Function

    Public Function SetTabStopsInAFTListBox(ByVal List As ListBox, ByVal TabStops() As Integer) As Integer
        Return SetTabStopsInListBox(List, TabStops)
    End Function

    ''' <summary>Widens every column of a grid to its contents plus ExtraSpace pixels.</summary>
    Public Sub SizeGridGeneric(ByVal Grid As Object, ByVal ExtraSpace As Integer, ByVal FirstCol As Integer, ByVal EqualWidths As Boolean, ByVal Flag As Boolean)
        Grid.AutoSize(FirstCol, CInt(Grid.Cols) - 1, EqualWidths, ExtraSpace)
    End Sub

    ''' <summary>Copies all cells of a grid to the clipboard, tab between columns, one line per row.</summary>
    Public Sub CopyGridToClipboard(ByVal Grid As Object)
        Dim text As New System.Text.StringBuilder
        For r As Integer = 0 To CInt(Grid.Rows) - 1
            For c As Integer = 0 To CInt(Grid.Cols) - 1
                If c > 0 Then text.Append(vbTab)
                text.Append(CStr(Grid.TextMatrix(r, c)))
            Next
            text.AppendLine()
        Next
        Clipboard.SetText(text.ToString)
    End Sub

    ''' <summary>Sets the form's height so that its client area ends Margin pixels below the control.</summary>
    Public Sub SetFormHeight(ByVal Frm As Form, ByVal LastControl As Control, ByVal Margin As Integer)
        Frm.ClientSize = New Size(Frm.ClientSize.Width, LastControl.Bottom + Margin)
    End Sub

End Module
