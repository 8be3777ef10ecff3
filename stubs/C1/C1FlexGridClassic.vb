' Stand-in for the ComponentOne WinForms FlexGrid Classic (namespace C1.Win.C1FlexGrid.Classic): the
' grid of C1FlexGrid.vb seen through the row/column-number interface (Rows and Cols as counts, TextMatrix,
' Cell(...), RowData, ColWidth, ...).

Namespace C1.Win.C1FlexGrid.Classic

    Public Enum OutlineBarSettings
        flexOutlineBarSimple = 1
        Simple = 1
    End Enum

    Public Enum RedrawSettings
        flexRDNone = 0
        flexRDDirect = 1
    End Enum

    ''' <summary>Which property of a cell Cell(...) reads or writes.</summary>
    Public Enum CellPropertySettings
        flexcpText = 0
        flexcpChecked = 1
        flexcpData = 2
    End Enum

    Public Enum CellCheckedSettings
        flexNoCheckbox = 0
        flexChecked = 1
        flexUnchecked = 2
    End Enum

    ''' <summary>Cell text alignment; the values are those of System.Drawing.ContentAlignment.</summary>
    Public Enum AlignmentSettings
        flexAlignLeftCenter = ContentAlignment.MiddleLeft
        flexAlignLeftBottom = ContentAlignment.BottomLeft
        flexAlignCenterTop = ContentAlignment.TopCenter
        flexAlignCenterCenter = ContentAlignment.MiddleCenter
        flexAlignRightCenter = ContentAlignment.MiddleRight
    End Enum

    ''' <summary>flexEDKbdMouse: the cells can be edited with keyboard and mouse (not editable until set).</summary>
    Public Enum EditableSettings
        flexEDKbdMouse = 2
    End Enum

    Public Enum SelModeSettings
        flexSelectionByRow = 1
    End Enum

    Public Enum AllowUserResizeSettings
        flexResizeNone = 0
    End Enum

    Public Enum ExplorerBarSettings
        flexExNone = 0
    End Enum

    ''' <summary>
    ''' The properties of the classic grid that take row and column numbers. They live one class below
    ''' C1FlexGridClassic, so that C1FlexGridClassic can also offer them as get_X/set_X methods.
    ''' </summary>
    Public Class C1FlexGridClassicBase
        Inherits C1FlexGrid

        Private _columnInfo As String = ""
        Private _allowDragging As AllowDraggingEnum
        Private _allowUserResizing As AllowUserResizeSettings
        Private _explorerBar As ExplorerBarSettings

        '------------------------------------------------ counts and fixed rows / columns

        Public Shadows Property Rows As Integer
            Get
                Return _rows.Count
            End Get
            Set(ByVal value As Integer)
                SetCounts(value, _cols.Count)
            End Set
        End Property

        Public Shadows Property Cols As Integer
            Get
                Return _cols.Count
            End Get
            Set(ByVal value As Integer)
                SetCounts(_rows.Count, value)
            End Set
        End Property

        Public Property FixedCols As Integer
            Get
                Return _fixedCols
            End Get
            Set(ByVal value As Integer)
                _fixedCols = Math.Max(0, value)
                Changed(True)
            End Set
        End Property

        ''' <summary>
        ''' FixedRows is read-only in this stub, so the number of fixed rows can change only through
        ''' ColumnInfo. In the classic ComponentOne grid, FixedRows can also be set directly.
        ''' </summary>
        Public ReadOnly Property FixedRows As Integer
            Get
                Return _fixedRows
            End Get
        End Property

        Public ReadOnly Property ColumnCollection As ColumnCollection
            Get
                Return MyBase.Cols
            End Get
        End Property

        ''' <summary>
        ''' "Cols,FixedRows,FixedCols,...,Columns:" followed by one entry per column, separated by tabs:
        ''' index{Caption:"text";Width:pixels;ComboList:"a|b" or "...";}
        ''' </summary>
        Public Property ColumnInfo As String
            Get
                Return _columnInfo
            End Get
            Set(ByVal value As String)
                _columnInfo = If(value, "")
                Dim head As String = _columnInfo, cols As String = ""
                Dim p As Integer = _columnInfo.IndexOf("Columns:", StringComparison.Ordinal)
                If p >= 0 Then head = _columnInfo.Substring(0, p) : cols = _columnInfo.Substring(p + 8)
                Dim n As String() = head.Split(","c)
                If n.Length > 2 AndAlso IsNumeric(n(0)) AndAlso IsNumeric(n(1)) AndAlso IsNumeric(n(2)) Then
                    SetCounts(Math.Max(_rows.Count, CInt(n(1))), CInt(n(0)))
                    _fixedRows = CInt(n(1)) : _fixedCols = CInt(n(2))
                End If
                For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(cols, "(\d+)\{([^}]*)\}")
                    Dim c As Integer = CInt(m.Groups(1).Value)
                    If c >= _cols.Count Then Continue For
                    For Each kv As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(m.Groups(2).Value, "(\w+):(""([^""]*)""|[^;]*);?")
                        Dim v As String = If(kv.Groups(3).Success, kv.Groups(3).Value, kv.Groups(2).Value)
                        Select Case kv.Groups(1).Value
                            Case "Caption" : If _rows.Count > 0 Then GetCell(0, c).Text = v
                            Case "Width" : If IsNumeric(v) Then _cols(c)._width = CInt(v)
                            Case "ComboList" : _cols(c)._combo = v
                        End Select
                    Next
                Next
                Changed(True)
            End Set
        End Property

        '------------------------------------------------ current cell, selection, scrolling

        ''' <summary>Current row (-1: none). Setting it also collapses the selection to that row.</summary>
        Public Property Row As Integer
            Get
                Return _row
            End Get
            Set(ByVal value As Integer)
                FinishEdit(True)
                _row = Math.Min(value, _rows.Count - 1) : _rowSel = _row
                Changed(False)
            End Set
        End Property

        Public Property Col As Integer
            Get
                Return _col
            End Get
            Set(ByVal value As Integer)
                FinishEdit(True)
                _col = Math.Min(value, _cols.Count - 1) : _colSel = _col
                Changed(False)
            End Set
        End Property

        ''' <summary>The other end of the selected range (the current cell is one end).</summary>
        Public Property RowSel As Integer
            Get
                Return _rowSel
            End Get
            Set(ByVal value As Integer)
                _rowSel = Math.Min(value, _rows.Count - 1)
                Changed(False)
            End Set
        End Property

        Public Property ColSel As Integer
            Get
                Return _colSel
            End Get
            Set(ByVal value As Integer)
                _colSel = Math.Min(value, _cols.Count - 1)
                Changed(False)
            End Set
        End Property

        Public Overloads Sub [Select](ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            FinishEdit(True)
            _row = Math.Min(row1, _rows.Count - 1) : _col = Math.Min(col1, _cols.Count - 1)
            _rowSel = Math.Min(row2, _rows.Count - 1) : _colSel = Math.Min(col2, _cols.Count - 1)
            Changed(False)
        End Sub

        ''' <summary>First scrollable row shown at the top.</summary>
        Public Property TopRow As Integer
            Get
                Return TopRowIndex
            End Get
            Set(ByVal value As Integer)
                TopRowIndex = value
            End Set
        End Property

        Public Property LeftCol As Integer
            Get
                Return LeftColIndex
            End Get
            Set(ByVal value As Integer)
                LeftColIndex = value
            End Set
        End Property

        ''' <summary>Row and column under the mouse (-1 outside the cells).</summary>
        Public ReadOnly Property MouseRow As Integer
            Get
                Return _mouseRow
            End Get
        End Property

        Public ReadOnly Property MouseCol As Integer
            Get
                Return _mouseCol
            End Get
        End Property

        '------------------------------------------------ cell contents

        Public Property TextMatrix(ByVal row As Integer, ByVal col As Integer) As String
            Get
                Return GetText(row, col)
            End Get
            Set(ByVal value As String)
                SetText(row, col, value)
            End Set
        End Property

        ''' <summary>Text of the current cell.</summary>
        Public Shadows Property Text As String
            Get
                Return GetText(_row, _col)
            End Get
            Set(ByVal value As String)
                SetText(_row, _col, value)
            End Set
        End Property

        ''' <summary>Text in the cell editor while a cell is edited (ValidateEdit may change it).</summary>
        Public Property EditText As String
            Get
                Return EditorText
            End Get
            Set(ByVal value As String)
                EditorText = value
            End Set
        End Property

        ''' <summary>
        ''' Fills the selected range (current cell to RowSel/ColSel) from text whose columns are
        ''' separated by tabs and rows by carriage returns.
        ''' </summary>
        Public WriteOnly Property Clip As String
            Set(ByVal value As String)
                Dim lines As String() = If(value, "").Replace(vbCrLf, vbCr).Split(CChar(vbCr))
                For i As Integer = 0 To lines.Length - 1
                    Dim r As Integer = Math.Min(_row, _rowSel) + i
                    If r > Math.Max(_row, _rowSel) OrElse r < 0 OrElse r >= _rows.Count Then Exit For
                    Dim parts As String() = lines(i).Split(CChar(vbTab))
                    For j As Integer = 0 To parts.Length - 1
                        Dim c As Integer = Math.Min(_col, _colSel) + j
                        If c > Math.Max(_col, _colSel) OrElse c < 0 OrElse c >= _cols.Count Then Exit For
                        GetCell(r, c).Text = parts(j)
                    Next
                Next
                Changed(True)
            End Set
        End Property

        ''' <summary>
        ''' A property of the cell (row1, col1), or of every cell of the range to (row2, col2). Text given
        ''' to a range is split at tabs, one part per cell; text without tabs goes to every cell.
        ''' </summary>
        Public Property Cell(ByVal setting As CellPropertySettings, ByVal row1 As Integer, ByVal col1 As Integer, Optional ByVal row2 As Integer = -1, Optional ByVal col2 As Integer = -1) As Object
            Get
                Dim c As GridCell = FindCell(row1, col1)
                Select Case setting
                    Case CellPropertySettings.flexcpChecked
                        Return CType(If(c Is Nothing, 0, c.Checked), CellCheckedSettings)
                    Case CellPropertySettings.flexcpData
                        Return If(c Is Nothing, Nothing, c.Data)
                    Case Else
                        Return If(c Is Nothing, "", c.Text)
                End Select
            End Get
            Set(ByVal value As Object)
                If row2 < 0 Then row2 = row1
                If col2 < 0 Then col2 = col1
                Dim parts As String() = If(setting = CellPropertySettings.flexcpText, CStr(If(value, "")).Split(CChar(vbTab)), Nothing)
                Dim i As Integer = 0
                For r As Integer = Math.Min(row1, row2) To Math.Min(Math.Max(row1, row2), _rows.Count - 1)
                    For c As Integer = Math.Min(col1, col2) To Math.Min(Math.Max(col1, col2), _cols.Count - 1)
                        Dim gc As GridCell = GetCell(r, c)
                        Select Case setting
                            Case CellPropertySettings.flexcpChecked
                                gc.Checked = CInt(value)
                            Case CellPropertySettings.flexcpData
                                gc.Data = value
                            Case Else
                                If parts.Length = 1 Then
                                    gc.Text = parts(0)
                                ElseIf i < parts.Length Then
                                    gc.Text = parts(i)
                                End If
                                i += 1
                        End Select
                    Next
                Next
                Changed(row1 < _fixedRows)
            End Set
        End Property

        ''' <summary>Back color of the current cell.</summary>
        Public Property CellBackColor As Color
            Get
                Dim c As GridCell = FindCell(_row, _col)
                Return If(c Is Nothing, Color.Empty, c.BackColor)
            End Get
            Set(ByVal value As Color)
                If _row >= 0 AndAlso _col >= 0 Then GetCell(_row, _col).BackColor = value : Changed(False)
            End Set
        End Property

        Public Property RowData(ByVal row As Integer) As Object
            Get
                Return _rows(row).Data
            End Get
            Set(ByVal value As Object)
                _rows(row).Data = value
            End Set
        End Property

        Public Property ColData(ByVal col As Integer) As Object
            Get
                Return _cols(col).Data
            End Get
            Set(ByVal value As Object)
                _cols(col).Data = value
            End Set
        End Property

        ''' <summary>Appends a row; tabs in the text separate the cells.</summary>
        Public Sub AddItem(ByVal item As String)
            AddRow(item)
        End Sub

        ''' <summary>Empties every cell (text, data, check boxes, colors); the rows and columns stay.</summary>
        Public Sub Clear()
            FinishEdit(False)
            For Each r As Row In _rows
                r.Cells.Clear()
            Next
            Changed(True)
        End Sub

        '------------------------------------------------ sizes and alignment

        Public Property ColWidth(ByVal col As Integer) As Integer
            Get
                Return _cols(col).Width
            End Get
            Set(ByVal value As Integer)
                _cols(col).Width = value
            End Set
        End Property

        Public Property RowHeight(ByVal row As Integer) As Integer
            Get
                Return RowHeightOf(row)
            End Get
            Set(ByVal value As Integer)
                _rows(row).Height = Math.Max(0, value)
                Changed(True)
            End Set
        End Property

        Public Sub AutoSizeCol(ByVal col As Integer)
            FitColumn(col, 0)
        End Sub

        Public Sub AutoSizeCols()
            For c As Integer = 0 To _cols.Count - 1
                FitColumn(c, 0)
            Next
        End Sub

        ''' <summary>Fits columns col1 to col2 to their text, plus extraSpace twips (equal is not used).</summary>
        Public Shadows Sub AutoSize(ByVal col1 As Integer, ByVal col2 As Integer, ByVal equal As Boolean, ByVal extraSpace As Integer)
            For c As Integer = col1 To col2
                FitColumn(c, extraSpace \ 15)
            Next
        End Sub

        ''' <summary>Alignment of the column's scrollable cells.</summary>
        Public Property ColAlignment(ByVal col As Integer) As AlignmentSettings
            Get
                Return CType(_cols(col).Align, AlignmentSettings)
            End Get
            Set(ByVal value As AlignmentSettings)
                _cols(col).Align = CType(value, ContentAlignment)
                Changed(False)
            End Set
        End Property

        ''' <summary>Alignment of the column's cells in the fixed rows.</summary>
        Public Property FixedAlignment(ByVal col As Integer) As AlignmentSettings
            Get
                Return CType(_cols(col).FixedAlign, AlignmentSettings)
            End Get
            Set(ByVal value As AlignmentSettings)
                _cols(col).FixedAlign = CType(value, ContentAlignment)
                Changed(False)
            End Set
        End Property

        '------------------------------------------------ outline (subtotal rows that collapse)

        ''' <summary>A subtotal row is an outline node: collapsing it hides the rows below it up to the next one.</summary>
        Public Property IsSubtotal(ByVal row As Integer) As Boolean
            Get
                Return _rows(row).IsSubtotal
            End Get
            Set(ByVal value As Boolean)
                _rows(row).IsSubtotal = value
                Changed(True)
            End Set
        End Property

        Public Property IsCollapsed(ByVal row As Integer) As Boolean
            Get
                Return _rows(row).Collapsed
            End Get
            Set(ByVal value As Boolean)
                _rows(row).Collapsed = value
                Changed(True)
            End Set
        End Property

        ''' <summary>Any value but 0 shows the +/- buttons of the subtotal rows in OutlineCol.</summary>
        Public Property OutlineBar As OutlineBarSettings
            Get
                ' Only a flag is kept, so any non-zero setting reads back as Simple. The classic
                ' grid returns the setting that was given, for example a complete outline bar.
                Return If(_outlineBar, OutlineBarSettings.Simple, CType(0, OutlineBarSettings))
            End Get
            Set(ByVal value As OutlineBarSettings)
                _outlineBar = value <> 0
                Changed(True)
            End Set
        End Property

        Public Property OutlineCol As Integer
            Get
                Return _outlineCol
            End Get
            Set(ByVal value As Integer)
                _outlineCol = value
                Changed(True)
            End Set
        End Property

        '------------------------------------------------ behaviour and appearance

        ''' <summary>flexRDNone stops painting (while many cells are written); flexRDDirect paints again.</summary>
        Public Property Redraw As RedrawSettings
            Get
                ' Any setting other than flexRDNone reads back as flexRDDirect because only a flag
                ' is stored. The classic grid also has a buffered setting and returns whichever
                ' setting was assigned.
                Return If(_redraw, RedrawSettings.flexRDDirect, RedrawSettings.flexRDNone)
            End Get
            Set(ByVal value As RedrawSettings)
                _redraw = value <> RedrawSettings.flexRDNone
                If _redraw Then Invalidate()
            End Set
        End Property

        Public Property Editable As EditableSettings
            Get
                ' Only a flag is kept, so keyboard-only editing (value 1 in the classic grid)
                ' reads back as flexEDKbdMouse. The classic grid returns the setting that was
                ' assigned.
                Return If(_editable, EditableSettings.flexEDKbdMouse, CType(0, EditableSettings))
            End Get
            Set(ByVal value As EditableSettings)
                _editable = value <> 0
                If Not _editable Then FinishEdit(False)
            End Set
        End Property

        Public Property SelectionMode As SelModeSettings
            Get
                ' Every mode except flexSelectionByRow reads back as 0 here, because only a by-row
                ' flag is kept. The classic grid returns the assigned mode, such as selection by
                ' column or list-box selection.
                Return If(_selectByRow, SelModeSettings.flexSelectionByRow, CType(0, SelModeSettings))
            End Get
            Set(ByVal value As SelModeSettings)
                _selectByRow = value = SelModeSettings.flexSelectionByRow
                Changed(False)
            End Set
        End Property

        ''' <summary>The last column is widened to fill the grid.</summary>
        Public Property ExtendLastCol As Boolean
            Get
                Return _extendLastCol
            End Get
            Set(ByVal value As Boolean)
                _extendLastCol = value
                Changed(True)
            End Set
        End Property

        Public Property GridColorFixed As Color
            Get
                Return _gridColorFixed
            End Get
            Set(ByVal value As Color)
                _gridColorFixed = value
                Changed(False)
            End Set
        End Property

        ''' <summary>
        ''' This auto-property only stores the value and shadows the base property, so setting it
        ''' leaves the drawn border unchanged. In the classic grid, BorderStyle changes the
        ''' control's border.
        ''' </summary>
        Public Shadows Property BorderStyle As Util.BaseControls.BorderStyleEnum

        Public Property AllowUserResizing As AllowUserResizeSettings
            Get
                Return _allowUserResizing
            End Get
            Set(ByVal value As AllowUserResizeSettings)
                _allowUserResizing = value
            End Set
        End Property

        Public Property AllowDragging As AllowDraggingEnum
            Get
                Return _allowDragging
            End Get
            Set(ByVal value As AllowDraggingEnum)
                _allowDragging = value
            End Set
        End Property

        Public Property ExplorerBar As ExplorerBarSettings
            Get
                Return _explorerBar
            End Get
            Set(ByVal value As ExplorerBarSettings)
                _explorerBar = value
            End Set
        End Property

        ''' <summary>
        ''' These five auto-properties only store their values, and no code in this class reads
        ''' them. In the classic grid they affect column generation, cell labels and how the outline
        ''' tree is drawn.
        ''' </summary>
        Public Property AutoGenerateColumns As Boolean
        Public Property ShowCellLabels As Boolean
        Public Property TreeColor As Color
        Public Property NodeOpenPicture As Image
        Public Property NodeClosedPicture As Image

        '------------------------------------------------ drop-down editor

        ''' <summary>Index of the item picked in the drop-down editor (-1: none).</summary>
        Public ReadOnly Property ComboIndex As Integer
            Get
                Return _comboIndex
            End Get
        End Property

        Public ReadOnly Property ComboItem(ByVal index As Integer) As String
            Get
                Return ComboText(index)
            End Get
        End Property

    End Class

    ''' <summary>The classic grid; the get_X/set_X methods reach the numbered properties of its base.</summary>
    Public Class C1FlexGridClassic
        Inherits C1FlexGridClassicBase

        Public Shadows Function get_TextMatrix(ByVal row As Integer, ByVal col As Integer) As String
            Return TextMatrix(row, col)
        End Function

        Public Shadows Sub set_TextMatrix(ByVal row As Integer, ByVal col As Integer, ByVal value As String)
            TextMatrix(row, col) = value
        End Sub

        Public Shadows Sub set_Cell(ByVal setting As CellPropertySettings, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal value As Object)
            Cell(setting, row1, col1, row2, col2) = value
        End Sub

        Public Shadows Function get_RowData(ByVal row As Integer) As Object
            Return RowData(row)
        End Function

        Public Shadows Sub set_RowData(ByVal row As Integer, ByVal value As Object)
            RowData(row) = value
        End Sub

        Public Shadows Sub set_ColData(ByVal col As Integer, ByVal value As Object)
            ColData(col) = value
        End Sub

        Public Shadows Function get_ColWidth(ByVal col As Integer) As Integer
            Return ColWidth(col)
        End Function

        Public Shadows Sub set_ColWidth(ByVal col As Integer, ByVal value As Integer)
            ColWidth(col) = value
        End Sub

        Public Shadows Function get_RowHeight(ByVal row As Integer) As Integer
            Return RowHeight(row)
        End Function

        Public Shadows Sub set_RowHeight(ByVal row As Integer, ByVal value As Integer)
            RowHeight(row) = value
        End Sub

        Public Shadows Sub set_ColAlignment(ByVal col As Integer, ByVal value As AlignmentSettings)
            ColAlignment(col) = value
        End Sub

        Public Shadows Sub set_FixedAlignment(ByVal col As Integer, ByVal value As AlignmentSettings)
            FixedAlignment(col) = value
        End Sub

        Public Shadows Sub set_IsSubtotal(ByVal row As Integer, ByVal value As Boolean)
            IsSubtotal(row) = value
        End Sub

        Public Shadows Function get_IsCollapsed(ByVal row As Integer) As Boolean
            Return IsCollapsed(row)
        End Function

        Public Shadows Sub set_IsCollapsed(ByVal row As Integer, ByVal value As Boolean)
            IsCollapsed(row) = value
        End Sub

    End Class

End Namespace
