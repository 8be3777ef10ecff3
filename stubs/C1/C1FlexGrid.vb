' Stand-in for the ComponentOne WinForms FlexGrid (namespace C1.Win.C1FlexGrid): a Windows Forms grid
' that holds its cells, paints them itself, scrolls, and edits them with a text box, a drop-down list,
' a check box or a cell button, raising BeforeEdit, ValidateEdit, AfterEdit, ComboCloseUp and
' CellButtonClick at those moments.
Imports System.ComponentModel

Namespace C1.Win.C1FlexGrid

    ''' <summary>Cell text alignment; the values are those of System.Drawing.ContentAlignment.</summary>
    Public Enum TextAlignEnum
        CenterTop = ContentAlignment.TopCenter
        CenterCenter = ContentAlignment.MiddleCenter
        LeftBottom = ContentAlignment.BottomLeft
        CenterBottom = ContentAlignment.BottomCenter
        RightBottom = ContentAlignment.BottomRight
    End Enum

    ''' <summary>Always: cell buttons are drawn in every cell of their column, not only in the current cell.</summary>
    Public Enum ShowButtonsEnum
        Always = 1
    End Enum

    Public Enum AllowDraggingEnum
        Columns = 1
    End Enum

    Public Class RowColEventArgs
        Inherits EventArgs
        Private ReadOnly _row, _col As Integer
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            _row = row : _col = col
        End Sub
        Public ReadOnly Property Row As Integer
            Get
                Return _row
            End Get
        End Property
        Public ReadOnly Property Col As Integer
            Get
                Return _col
            End Get
        End Property
        Public Property Cancel As Boolean
    End Class

    ''' <summary>Raised before an edited value is stored; Cancel keeps the editor open.</summary>
    Public Class ValidateEditEventArgs
        Inherits RowColEventArgs
        Public Sub New(ByVal row As Integer, ByVal col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    ''' <summary>Raised for each scrollable cell just before it is painted (the handler may change styles).</summary>
    Public Class OwnerDrawCellEventArgs
        Inherits EventArgs
        Public Property Handled As Boolean
    End Class

    Public Class CellStyle
        Public Property Font As Font
    End Class

    Public Class CellStyleCollection
        Private ReadOnly _items As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>Adds a style by name; an existing style of that name is returned as it is.</summary>
        Public Function Add(ByVal name As String) As CellStyle
            If Not _items.ContainsKey(name) Then _items(name) = New CellStyle
            Return _items(name)
        End Function
        Default Public ReadOnly Property Item(ByVal name As String) As CellStyle
            Get
                Dim s As CellStyle = Nothing
                _items.TryGetValue(name, s)
                Return s
            End Get
        End Property
    End Class

    Public Class CellRange
        Private ReadOnly _grid As C1FlexGrid
        Private ReadOnly _r1, _c1, _r2, _c2 As Integer
        Friend Sub New(ByVal grid As C1FlexGrid, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            _grid = grid : _r1 = r1 : _c1 = c1 : _r2 = r2 : _c2 = c2
        End Sub
        ''' <summary>Styles every existing cell of the range.</summary>
        Public WriteOnly Property Style As CellStyle
            Set(ByVal value As CellStyle)
                For r As Integer = _r1 To Math.Min(_r2, _grid._rows.Count - 1)
                    For c As Integer = _c1 To Math.Min(_c2, _grid._cols.Count - 1)
                        If r >= 0 AndAlso c >= 0 Then _grid.GetCell(r, c).Style = value
                    Next
                Next
                _grid.Changed(False)
            End Set
        End Property
    End Class

    ''' <summary>What one cell holds.</summary>
    Friend Class GridCell
        Friend Text As String = ""
        Friend Data As Object
        Friend Checked As Integer          ' 0 no check box, 1 checked, 2 unchecked
        Friend BackColor As Color = Color.Empty
        Friend Style As CellStyle
    End Class

    ''' <summary>A row or a column of a grid.</summary>
    Public MustInherit Class RowCol
        Friend _grid As C1FlexGrid
        Friend _combo As String = ""
        ''' <summary>Items of the drop-down editor separated by "|"; "..." gives the cells a button.</summary>
        Public Property ComboList As String
            Get
                Return _combo
            End Get
            Set(ByVal value As String)
                _combo = If(value, "")
                If _grid IsNot Nothing Then _grid.Changed(False)
            End Set
        End Property
    End Class

    Public Class Row
        Inherits RowCol
        Friend Height As Integer = -1
        Friend Data As Object
        Friend IsSubtotal, Collapsed As Boolean
        Friend ReadOnly Cells As New Dictionary(Of Column, GridCell)
        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub
        ''' <summary>Position of the row in its grid, -1 once it has been removed.</summary>
        Public ReadOnly Property Index As Integer
            Get
                Return If(_grid Is Nothing, -1, _grid._rows.IndexOf(Me))
            End Get
        End Property
    End Class

    Public Class Column
        Inherits RowCol
        Friend _width As Integer = -1
        Friend Data As Object
        Friend Align, FixedAlign As ContentAlignment   ' 0 = numbers right, other text left
        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub
        ''' <summary>Position of the column in its grid, -1 once it has been removed.</summary>
        Public ReadOnly Property Index As Integer
            Get
                Return If(_grid Is Nothing, -1, _grid._cols.IndexOf(Me))
            End Get
        End Property
        ''' <summary>Width in pixels (the default width until one is set).</summary>
        Public Property Width As Integer
            Get
                Return If(_width < 0, C1FlexGrid.DefaultColWidth, _width)
            End Get
            Set(ByVal value As Integer)
                _width = Math.Max(0, value)
                If _grid IsNot Nothing Then _grid.Changed(True)
            End Set
        End Property
        ''' <summary>The text of the column's cell in row 0.</summary>
        Public Property Caption As String
            Get
                Return If(_grid Is Nothing OrElse _grid._rows.Count = 0, "", _grid.GetText(0, Index))
            End Get
            Set(ByVal value As String)
                If _grid IsNot Nothing AndAlso _grid._rows.Count > 0 Then _grid.SetText(0, Index, value)
            End Set
        End Property
    End Class

    Public Class RowCollection
        Private ReadOnly _grid As C1FlexGrid
        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub
        Default Public ReadOnly Property Item(ByVal index As Integer) As Row
            Get
                Return _grid._rows(index)
            End Get
        End Property
    End Class

    Public Class ColumnCollection
        Private ReadOnly _grid As C1FlexGrid
        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub
        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                Return _grid._cols(index)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The grid: rows and columns of cells, the first FixedRows rows and FixedCols columns fixed (grey,
    ''' not scrolled, not edited). Painted by OnPaint; scrolled with two scroll bars; edited in place.
    ''' </summary>
    Public Class C1FlexGrid
        Inherits UserControl
        Implements ISupportInitialize

        Friend Const DefaultColWidth As Integer = 75
        Private Const ButtonWidth As Integer = 18, GlyphSize As Integer = 9

        Friend ReadOnly _rows As New List(Of Row)
        Friend ReadOnly _cols As New List(Of Column)
        Friend _fixedRows As Integer = 1, _fixedCols As Integer = 1
        Friend _row As Integer = -1, _col As Integer = -1, _rowSel As Integer = -1, _colSel As Integer = -1
        Friend _editable, _selectByRow, _extendLastCol, _redraw As Boolean
        Friend _outlineCol As Integer = -1, _outlineBar As Boolean
        Friend _gridColorFixed As Color = SystemColors.ControlDark
        Private _showButtons As ShowButtonsEnum
        Private ReadOnly _styles As New CellStyleCollection
        Private ReadOnly _vs As New VScrollBar, _hs As New HScrollBar
        Private ReadOnly _textEditor As New CellTextBox, _comboEditor As New ComboBox
        Private _editing As Control, _editRow, _editCol As Integer, _finishing As Boolean
        Friend _comboIndex As Integer = -1
        Private _painting, _layoutDirty, _inLayout As Boolean
        Private _topRow, _leftCol As Integer           ' positions in the lists of scrollable rows / columns
        Private _visRows As New List(Of Integer)       ' scrollable rows not hidden under a collapsed subtotal row
        Private _drawRows As New List(Of Integer()), _drawCols As New List(Of Integer())  ' {index, start, size} on screen
        Friend _mouseRow As Integer = -1, _mouseCol As Integer = -1

        Public Event BeforeEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
        Public Event AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
        Public Event ValidateEdit(ByVal sender As Object, ByVal e As ValidateEditEventArgs)
        Public Event ComboCloseUp(ByVal sender As Object, ByVal e As RowColEventArgs)
        Public Event CellButtonClick(ByVal sender As Object, ByVal e As RowColEventArgs)
        Public Event OwnerDrawCell(ByVal sender As Object, ByVal e As OwnerDrawCellEventArgs)

        Public Sub New()
            _redraw = True
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            MyBase.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            BackColor = SystemColors.Window
            _vs.Dock = DockStyle.Right : _hs.Dock = DockStyle.Bottom
            _vs.Visible = False : _hs.Visible = False
            AddHandler _vs.ValueChanged, AddressOf ScrollChanged
            AddHandler _hs.ValueChanged, AddressOf ScrollChanged
            _textEditor.Visible = False : _textEditor.BorderStyle = Windows.Forms.BorderStyle.None
            _comboEditor.Visible = False : _comboEditor.DropDownStyle = ComboBoxStyle.DropDownList
            AddHandler _textEditor.KeyDown, AddressOf EditorKeyDown
            AddHandler _comboEditor.KeyDown, AddressOf EditorKeyDown
            AddHandler _textEditor.Leave, AddressOf EditorLeave
            AddHandler _comboEditor.Leave, AddressOf EditorLeave
            AddHandler _comboEditor.DropDownClosed, AddressOf ComboClosed
            Controls.AddRange(New Control() {_vs, _hs, _textEditor, _comboEditor})
            SetCounts(1, 1)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Changed(True)
        End Sub

        Public ReadOnly Property Rows As RowCollection
            Get
                Return New RowCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Cols As ColumnCollection
            Get
                Return New ColumnCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Styles As CellStyleCollection
            Get
                Return _styles
            End Get
        End Property

        Public Property ShowButtons As ShowButtonsEnum
            Get
                Return _showButtons
            End Get
            Set(ByVal value As ShowButtonsEnum)
                _showButtons = value
                Changed(False)
            End Set
        End Property

        Public Function GetCellRange(ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer) As CellRange
            Return New CellRange(Me, Math.Min(row1, row2), Math.Min(col1, col2), Math.Max(row1, row2), Math.Max(col1, col2))
        End Function

        ''' <summary>
        ''' The cell's rectangle in client coordinates; empty when the cell is not on screen (scrolled away
        ''' or hidden). With show True the grid first scrolls the cell into view.
        ''' </summary>
        Public Function GetCellRect(ByVal row As Integer, ByVal col As Integer, ByVal show As Boolean) As Rectangle
            If show Then ShowCell(row, col)
            EnsureLayout()
            Dim rr As Integer() = _drawRows.Find(Function(a) a(0) = row)
            Dim cc As Integer() = _drawCols.Find(Function(a) a(0) = col)
            If rr Is Nothing OrElse cc Is Nothing Then Return Rectangle.Empty
            Return New Rectangle(cc(1), rr(1), cc(2), rr(2))
        End Function

        '---------------------------------------------------------------- cells

        Friend Function FindCell(ByVal r As Integer, ByVal c As Integer) As GridCell
            If r < 0 OrElse c < 0 OrElse r >= _rows.Count OrElse c >= _cols.Count Then Return Nothing
            Dim cell As GridCell = Nothing
            _rows(r).Cells.TryGetValue(_cols(c), cell)
            Return cell
        End Function

        Friend Function GetCell(ByVal r As Integer, ByVal c As Integer) As GridCell
            Dim cell As GridCell = FindCell(r, c)
            If cell Is Nothing Then
                cell = New GridCell
                _rows(r).Cells(_cols(c)) = cell
            End If
            Return cell
        End Function

        Friend Function GetText(ByVal r As Integer, ByVal c As Integer) As String
            Dim cell As GridCell = FindCell(r, c)
            Return If(cell Is Nothing, "", cell.Text)
        End Function

        Friend Sub SetText(ByVal r As Integer, ByVal c As Integer, ByVal value As String)
            GetCell(r, c).Text = If(value, "")
            Changed(r < _fixedRows)
        End Sub

        Friend Sub SetCounts(ByVal nRows As Integer, ByVal nCols As Integer)
            nRows = Math.Max(0, nRows) : nCols = Math.Max(0, nCols)
            FinishEdit(False)
            While _rows.Count > nRows
                _rows(_rows.Count - 1)._grid = Nothing
                _rows.RemoveAt(_rows.Count - 1)
            End While
            While _rows.Count < nRows
                _rows.Add(New Row(Me))
            End While
            While _cols.Count > nCols
                _cols(_cols.Count - 1)._grid = Nothing
                _cols.RemoveAt(_cols.Count - 1)
            End While
            While _cols.Count < nCols
                _cols.Add(New Column(Me))
            End While
            _row = Math.Min(_row, nRows - 1) : _rowSel = Math.Min(_rowSel, nRows - 1)
            _col = Math.Min(_col, nCols - 1) : _colSel = Math.Min(_colSel, nCols - 1)
            Changed(True)
        End Sub

        ''' <summary>Appends a row whose cells take the tab-separated parts of text.</summary>
        Friend Sub AddRow(ByVal text As String)
            FinishEdit(False)
            _rows.Add(New Row(Me))
            Dim parts As String() = If(text, "").Split(ControlChars.Tab)
            For c As Integer = 0 To Math.Min(parts.Length, _cols.Count) - 1
                GetCell(_rows.Count - 1, c).Text = parts(c)
            Next
            Changed(True)
        End Sub

        ''' <summary>Width the column needs to show every cell's text.</summary>
        Friend Sub FitColumn(ByVal c As Integer, ByVal extra As Integer)
            If c < 0 OrElse c >= _cols.Count Then Exit Sub
            Dim w As Integer = 0
            Dim col As Column = _cols(c)
            For Each row As Row In _rows
                Dim cell As GridCell = Nothing
                If row.Cells.TryGetValue(col, cell) AndAlso cell.Text.Length > 0 Then
                    w = Math.Max(w, TextRenderer.MeasureText(cell.Text, CellFont(cell)).Width + If(cell.Checked <> 0, 16, 0))
                End If
            Next
            If c = _outlineCol AndAlso _outlineBar Then w += GlyphSize + 6
            If col._combo = "..." Then w += ButtonWidth
            col._width = Math.Max(8, w + 8 + extra)
            Changed(True)
        End Sub

        Private Function CellFont(ByVal cell As GridCell) As Font
            If cell IsNot Nothing AndAlso cell.Style IsNot Nothing AndAlso cell.Style.Font IsNot Nothing Then Return cell.Style.Font
            Return Font
        End Function

        ''' <summary>Height of a row: set explicitly, or enough for the lines of a fixed row's text.</summary>
        Friend Function RowHeightOf(ByVal r As Integer) As Integer
            Dim row As Row = _rows(r)
            If row.Height >= 0 Then Return row.Height
            Dim lines As Integer = 1
            If r < _fixedRows Then
                For Each cell As GridCell In row.Cells.Values
                    lines = Math.Max(lines, cell.Text.Split(ControlChars.Lf).Length)
                Next
            End If
            Return lines * Font.Height + 6
        End Function

        ''' <summary>Call after any change: relayout when the sizes, counts or outline changed, then repaint.</summary>
        Friend Sub Changed(ByVal layout As Boolean)
            If layout Then _layoutDirty = True
            If Not _painting AndAlso _redraw Then Invalidate()
        End Sub

        '---------------------------------------------------------------- current cell and scrolling

        Friend Sub SetCurrent(ByVal r As Integer, ByVal c As Integer)
            _row = r : _rowSel = r : _col = c : _colSel = c
            Changed(False)
        End Sub

        Friend Property TopRowIndex As Integer
            Get
                EnsureLayout()
                Return If(_topRow < _visRows.Count, _visRows(_topRow), _fixedRows)
            End Get
            Set(ByVal value As Integer)
                EnsureLayout()
                Dim p As Integer = _visRows.IndexOf(value)
                If p < 0 Then p = _visRows.FindIndex(Function(x) x >= value)
                _topRow = Math.Max(0, p)
                Changed(True)
            End Set
        End Property

        Friend Property LeftColIndex As Integer
            Get
                Return _fixedCols + _leftCol
            End Get
            Set(ByVal value As Integer)
                _leftCol = Math.Max(0, value - _fixedCols)
                Changed(True)
            End Set
        End Property

        ''' <summary>Scrolls so that the cell is wholly on screen.</summary>
        Private Sub ShowCell(ByVal r As Integer, ByVal c As Integer)
            EnsureLayout()
            Dim area As Rectangle = CellArea
            Dim p As Integer = _visRows.IndexOf(r)
            If p >= 0 Then
                Dim room As Integer = area.Height
                For i As Integer = 0 To Math.Min(_fixedRows, _rows.Count) - 1
                    room -= RowHeightOf(i)
                Next
                Dim t As Integer = p
                While t > _topRow AndAlso room - RowHeightOf(_visRows(t)) >= RowHeightOf(_visRows(t - 1))
                    room -= RowHeightOf(_visRows(t)) : t -= 1
                End While
                If p < _topRow OrElse t > _topRow Then _topRow = If(p < _topRow, p, t) : Changed(True)
            End If
            If c >= _fixedCols AndAlso c < _cols.Count Then
                Dim room As Integer = area.Width
                For i As Integer = 0 To _fixedCols - 1
                    room -= _cols(i).Width
                Next
                Dim q As Integer = c - _fixedCols, t As Integer = q
                While t > _leftCol AndAlso room - _cols(_fixedCols + t).Width >= _cols(_fixedCols + t - 1).Width
                    room -= _cols(_fixedCols + t).Width : t -= 1
                End While
                If q < _leftCol OrElse t > _leftCol Then _leftCol = If(q < _leftCol, q, t) : Changed(True)
            End If
            EnsureLayout()
        End Sub

        Private Sub ScrollChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _inLayout Then Exit Sub
            FinishEdit(True)
            _topRow = _vs.Value : _leftCol = _hs.Value
            Changed(True)
        End Sub

        Private ReadOnly Property CellArea As Rectangle
            Get
                Return New Rectangle(0, 0, ClientSize.Width - If(_vs.Visible, _vs.Width, 0), ClientSize.Height - If(_hs.Visible, _hs.Height, 0))
            End Get
        End Property

        ''' <summary>Works out the visible rows, the scroll bars and where each row and column is on screen.</summary>
        Private Sub EnsureLayout()
            If Not _layoutDirty OrElse _inLayout Then Exit Sub
            _layoutDirty = False
            _inLayout = True
            ' Rows under a collapsed subtotal row are hidden up to the next subtotal row.
            _visRows.Clear()
            Dim hiding As Boolean = False
            For r As Integer = _fixedRows To _rows.Count - 1
                If _rows(r).IsSubtotal Then
                    hiding = _rows(r).Collapsed
                    _visRows.Add(r)
                ElseIf Not hiding Then
                    _visRows.Add(r)
                End If
            Next
            Dim fixedH, fixedW As Integer
            For r As Integer = 0 To Math.Min(_fixedRows, _rows.Count) - 1
                fixedH += RowHeightOf(r)
            Next
            For c As Integer = 0 To Math.Min(_fixedCols, _cols.Count) - 1
                fixedW += _cols(c).Width
            Next
            ' Two passes, since one scroll bar taking room can make the other one needed.
            For pass As Integer = 1 To 2
                Dim area As Rectangle = CellArea
                Dim maxTop As Integer = _visRows.Count, h As Integer = fixedH
                While maxTop > 0 AndAlso h + RowHeightOf(_visRows(maxTop - 1)) <= area.Height
                    maxTop -= 1 : h += RowHeightOf(_visRows(maxTop))
                End While
                Dim nCols As Integer = Math.Max(0, _cols.Count - _fixedCols)
                Dim maxLeft As Integer = nCols, w As Integer = fixedW
                While maxLeft > 0 AndAlso w + _cols(_fixedCols + maxLeft - 1).Width <= area.Width
                    maxLeft -= 1 : w += _cols(_fixedCols + maxLeft).Width
                End While
                SetBar(_vs, maxTop, _visRows.Count, _topRow)
                SetBar(_hs, maxLeft, nCols, _leftCol)
            Next
            _topRow = _vs.Value : _leftCol = _hs.Value
            _inLayout = False
            ' Screen positions of the rows and columns that are drawn.
            Dim a As Rectangle = CellArea
            _drawRows.Clear()
            Dim y As Integer = 0
            For r As Integer = 0 To Math.Min(_fixedRows, _rows.Count) - 1
                _drawRows.Add(New Integer() {r, y, RowHeightOf(r)}) : y += RowHeightOf(r)
            Next
            For p As Integer = _topRow To _visRows.Count - 1
                If y >= a.Height Then Exit For
                _drawRows.Add(New Integer() {_visRows(p), y, RowHeightOf(_visRows(p))}) : y += RowHeightOf(_visRows(p))
            Next
            _drawCols.Clear()
            Dim x As Integer = 0
            For c As Integer = 0 To _cols.Count - 1
                If c >= _fixedCols AndAlso c < _fixedCols + _leftCol Then Continue For
                If x >= a.Width Then Exit For
                Dim cw As Integer = _cols(c).Width
                If _extendLastCol AndAlso c = _cols.Count - 1 AndAlso x + cw < a.Width Then cw = a.Width - x
                _drawCols.Add(New Integer() {c, x, cw}) : x += cw
            Next
            If _editing IsNot Nothing Then PlaceEditor()
        End Sub

        Private Sub SetBar(ByVal bar As ScrollBar, ByVal maxValue As Integer, ByVal count As Integer, ByVal value As Integer)
            bar.Visible = maxValue > 0
            If maxValue <= 0 Then bar.Value = 0 : Exit Sub
            bar.Minimum = 0
            bar.LargeChange = Math.Max(1, count - maxValue)
            bar.SmallChange = 1
            bar.Maximum = maxValue + bar.LargeChange - 1
            bar.Value = Math.Max(0, Math.Min(value, maxValue))
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            Changed(True)
            MyBase.OnResize(e)
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            Changed(True)
            MyBase.OnFontChanged(e)
        End Sub

        '---------------------------------------------------------------- painting

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If Not _redraw Then Exit Sub
            ' A paint that comes while the scroll bars change during a layout waits for the layout.
            If _inLayout Then Invalidate() : Exit Sub
            _painting = True
            Try
                EnsureLayout()
                Dim g As Graphics = e.Graphics
                Dim area As Rectangle = CellArea
                g.SetClip(area)
                For Each rr As Integer() In _drawRows
                    For Each cc As Integer() In _drawCols
                        Dim rect As New Rectangle(cc(1), rr(1), cc(2), rr(2))
                        If rect.IntersectsWith(e.ClipRectangle) Then DrawCell(g, rr(0), cc(0), rect)
                    Next
                Next
                g.ResetClip()
            Finally
                _painting = False
            End Try
            MyBase.OnPaint(e)
        End Sub

        Private Function InSelection(ByVal r As Integer, ByVal c As Integer) As Boolean
            If _row < 0 Then Return False
            Dim inRows As Boolean = r >= Math.Min(_row, _rowSel) AndAlso r <= Math.Max(_row, _rowSel)
            If _selectByRow Then Return inRows
            Return inRows AndAlso _col >= 0 AndAlso c >= Math.Min(_col, _colSel) AndAlso c <= Math.Max(_col, _colSel)
        End Function

        Private Function HasButton(ByVal r As Integer, ByVal c As Integer) As Boolean
            Return r >= _fixedRows AndAlso c >= _fixedCols AndAlso _cols(c)._combo = "..." AndAlso
                (_showButtons = ShowButtonsEnum.Always OrElse (r = _row AndAlso c = _col))
        End Function

        Private Sub DrawCell(ByVal g As Graphics, ByVal r As Integer, ByVal c As Integer, ByVal rect As Rectangle)
            Dim isFixed As Boolean = r < _fixedRows OrElse c < _fixedCols
            ' This stub raises OwnerDrawCell only for scrollable cells, with arguments that carry
            ' no row, column, graphics or bounds, and it never reads Handled afterwards, so the
            ' grid's own painting of the cell always follows. In C1FlexGrid, a handler that sets
            ' Handled to True makes the grid skip its default drawing of that cell.
            If Not isFixed Then RaiseEvent OwnerDrawCell(Me, New OwnerDrawCellEventArgs)
            Dim cell As GridCell = FindCell(r, c)
            Dim isCurrent As Boolean = r = _row AndAlso c = _col
            Dim back As Color = If(isFixed, SystemColors.Control, BackColor)
            Dim fore As Color = ForeColor
            If cell IsNot Nothing AndAlso Not cell.BackColor.IsEmpty Then back = cell.BackColor
            If Not isFixed AndAlso InSelection(r, c) AndAlso (Not isCurrent OrElse _selectByRow) Then
                back = SystemColors.Highlight : fore = SystemColors.HighlightText
            End If
            Using b As New SolidBrush(back)
                g.FillRectangle(b, rect)
            End Using
            Dim textRect As Rectangle = rect
            textRect.Inflate(-2, 0)
            If r >= _fixedRows AndAlso c = _outlineCol AndAlso _outlineBar AndAlso _rows(r).IsSubtotal Then
                Dim box As New Rectangle(textRect.X + 1, rect.Y + (rect.Height - GlyphSize) \ 2, GlyphSize - 1, GlyphSize - 1)
                g.FillRectangle(SystemBrushes.Window, box)
                g.DrawRectangle(SystemPens.ControlDark, box)
                g.DrawLine(SystemPens.ControlText, box.X + 2, box.Y + box.Height \ 2, box.Right - 2, box.Y + box.Height \ 2)
                If _rows(r).Collapsed Then g.DrawLine(SystemPens.ControlText, box.X + box.Width \ 2, box.Y + 2, box.X + box.Width \ 2, box.Bottom - 2)
                textRect = New Rectangle(textRect.X + GlyphSize + 4, textRect.Y, Math.Max(0, textRect.Width - GlyphSize - 4), textRect.Height)
            End If
            If cell IsNot Nothing AndAlso cell.Checked <> 0 Then
                Dim box As New Rectangle(textRect.X, rect.Y + (rect.Height - 13) \ 2, 13, 13)
                ControlPaint.DrawCheckBox(g, box, If(cell.Checked = 1, ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                textRect = New Rectangle(textRect.X + 16, textRect.Y, Math.Max(0, textRect.Width - 16), textRect.Height)
            End If
            If HasButton(r, c) Then
                Dim btn As New Rectangle(rect.Right - ButtonWidth - 1, rect.Y + 1, ButtonWidth, rect.Height - 2)
                ControlPaint.DrawButton(g, btn, ButtonState.Normal)
                TextRenderer.DrawText(g, "...", Font, btn, SystemColors.ControlText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                textRect.Width = Math.Max(0, textRect.Width - ButtonWidth)
            End If
            If cell IsNot Nothing AndAlso cell.Text.Length > 0 Then
                TextRenderer.DrawText(g, cell.Text, CellFont(cell), textRect, fore, AlignFlags(cell.Text, If(isFixed, _cols(c).FixedAlign, _cols(c).Align)))
            End If
            Using p As New Pen(If(isFixed, _gridColorFixed, SystemColors.ControlLight))
                g.DrawLine(p, rect.Right - 1, rect.Y, rect.Right - 1, rect.Bottom - 1)
                g.DrawLine(p, rect.X, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
            End Using
            If isCurrent AndAlso Not isFixed AndAlso Not _selectByRow Then
                ControlPaint.DrawFocusRectangle(g, New Rectangle(rect.X + 1, rect.Y + 1, rect.Width - 3, rect.Height - 3))
            End If
        End Sub

        Private Shared Function AlignFlags(ByVal text As String, ByVal align As ContentAlignment) As TextFormatFlags
            If align = 0 Then align = If(IsNumeric(text), ContentAlignment.MiddleRight, ContentAlignment.MiddleLeft)
            Dim f As TextFormatFlags = TextFormatFlags.NoPrefix Or TextFormatFlags.EndEllipsis
            Select Case align
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    f = f Or TextFormatFlags.HorizontalCenter
                Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                    f = f Or TextFormatFlags.Right
            End Select
            Select Case align
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                    f = f Or TextFormatFlags.VerticalCenter
                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                    f = f Or TextFormatFlags.Bottom
            End Select
            Return f
        End Function

        '---------------------------------------------------------------- mouse and keyboard

        Private Sub HitTest(ByVal p As Point, ByRef r As Integer, ByRef c As Integer, ByRef rect As Rectangle)
            EnsureLayout()
            r = -1 : c = -1
            If Not CellArea.Contains(p) Then Exit Sub
            Dim rr As Integer() = _drawRows.Find(Function(a) p.Y >= a(1) AndAlso p.Y < a(1) + a(2))
            Dim cc As Integer() = _drawCols.Find(Function(a) p.X >= a(1) AndAlso p.X < a(1) + a(2))
            If rr Is Nothing OrElse cc Is Nothing Then Exit Sub
            r = rr(0) : c = cc(0)
            rect = New Rectangle(cc(1), rr(1), cc(2), rr(2))
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            HitTest(e.Location, _mouseRow, _mouseCol, Nothing)
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Dim r, c As Integer, rect As Rectangle
            HitTest(e.Location, r, c, rect)
            _mouseRow = r : _mouseCol = c
            If Not Focused Then Focus()
            If e.Button = MouseButtons.Left AndAlso r >= _fixedRows AndAlso c = _outlineCol AndAlso _outlineBar AndAlso
                _rows(r).IsSubtotal AndAlso e.X < rect.X + GlyphSize + 6 Then
                _rows(r).Collapsed = Not _rows(r).Collapsed
                Changed(True)
            ElseIf e.Button = MouseButtons.Left AndAlso r >= _fixedRows AndAlso c >= _fixedCols AndAlso FinishEdit(True) Then
                Dim wasCurrent As Boolean = r = _row AndAlso c = _col
                SetCurrent(r, c)
                Dim cell As GridCell = FindCell(r, c)
                If HasButton(r, c) AndAlso e.X >= rect.Right - ButtonWidth - 1 Then
                    RaiseEvent CellButtonClick(Me, New RowColEventArgs(r, c))
                ElseIf wasCurrent OrElse (cell IsNot Nothing AndAlso cell.Checked <> 0) Then
                    StartEdit(Nothing)
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            If _editing Is Nothing Then StartEdit(Nothing)
            MyBase.OnDoubleClick(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            If _vs.Visible Then _vs.Value = Math.Max(0, Math.Min(_vs.Maximum - _vs.LargeChange + 1, _vs.Value - Math.Sign(e.Delta) * 3))
            MyBase.OnMouseWheel(e)
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            Dim r As Integer = Math.Max(_row, _fixedRows), c As Integer = Math.Max(_col, _fixedCols)
            EnsureLayout()
            Dim p As Integer = _visRows.IndexOf(r)
            Select Case e.KeyCode
                Case Keys.Up : If p > 0 Then r = _visRows(p - 1)
                Case Keys.Down : If p >= 0 AndAlso p < _visRows.Count - 1 Then r = _visRows(p + 1)
                Case Keys.PageUp : If p >= 0 Then r = _visRows(Math.Max(0, p - 10))
                Case Keys.PageDown : If p >= 0 Then r = _visRows(Math.Min(_visRows.Count - 1, p + 10))
                Case Keys.Left : c = Math.Max(_fixedCols, c - 1)
                Case Keys.Right : c = Math.Min(_cols.Count - 1, c + 1)
                Case Keys.F2, Keys.Enter, Keys.Space
                    StartEdit(Nothing) : e.Handled = True
                    MyBase.OnKeyDown(e)
                    Exit Sub
                Case Else
                    MyBase.OnKeyDown(e)
                    Exit Sub
            End Select
            If r < _rows.Count AndAlso c < _cols.Count Then
                SetCurrent(r, c)
                ShowCell(r, c)
            End If
            e.Handled = True
            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            If _editing Is Nothing AndAlso Not Char.IsControl(e.KeyChar) AndAlso e.KeyChar <> " "c Then
                StartEdit(e.KeyChar.ToString)
                e.Handled = True
            End If
            MyBase.OnKeyPress(e)
        End Sub

        '---------------------------------------------------------------- editing

        ''' <summary>
        ''' Edits the current cell: BeforeEdit (may cancel), then a check box cell toggles and AfterEdit
        ''' follows; other cells open a drop-down list (ComboList) or a text box.
        ''' </summary>
        Friend Sub StartEdit(ByVal firstChar As String)
            Dim r As Integer = _row, c As Integer = _col
            If Not _editable OrElse _editing IsNot Nothing OrElse r < _fixedRows OrElse c < _fixedCols OrElse r >= _rows.Count OrElse c >= _cols.Count Then Exit Sub
            Dim be As New RowColEventArgs(r, c)
            RaiseEvent BeforeEdit(Me, be)
            If be.Cancel Then Exit Sub
            Dim cell As GridCell = FindCell(r, c)
            If cell IsNot Nothing AndAlso cell.Checked <> 0 Then
                cell.Checked = If(cell.Checked = 1, 2, 1)
                Changed(False)
                RaiseEvent AfterEdit(Me, New RowColEventArgs(r, c))
                Exit Sub
            End If
            Dim list As String = If(_rows(r)._combo <> "", _rows(r)._combo, _cols(c)._combo)
            _editRow = r : _editCol = c
            ' Empty items are skipped when the list is split, so a leading "|" only adds an empty
            ' item that is dropped, and the editor stays a DropDownList. In C1FlexGrid, a leading
            ' "|" makes the list editable. Here "|..." also opens a list containing the item "..."
            ' instead of showing a cell button.
            If list <> "" AndAlso list <> "..." Then
                _comboEditor.Items.Clear()
                For Each item As String In list.Split("|"c)
                    If item <> "" Then _comboEditor.Items.Add(item)
                Next
                _comboIndex = _comboEditor.Items.IndexOf(GetText(r, c))
                _comboEditor.SelectedIndex = _comboIndex
                _editing = _comboEditor
            Else
                _textEditor.Text = If(firstChar, GetText(r, c))
                _editing = _textEditor
            End If
            ShowCell(r, c)
            PlaceEditor()
            _editing.Visible = True
            _editing.Focus()
            If _editing Is _comboEditor Then
                _comboEditor.DroppedDown = True
            ElseIf firstChar Is Nothing Then
                _textEditor.SelectAll()
            Else
                _textEditor.SelectionStart = _textEditor.TextLength
            End If
        End Sub

        Private Sub PlaceEditor()
            Dim rect As Rectangle = GetCellRect(_editRow, _editCol, False)
            If rect.IsEmpty Then rect = New Rectangle(-1000, -1000, 10, 10)
            _editing.Bounds = New Rectangle(rect.X + 1, rect.Y + 1, rect.Width - 2, rect.Height - 2)
        End Sub

        ''' <summary>Text in the open editor, or the current cell's text when no editor is open.</summary>
        Friend Property EditorText As String
            Get
                If _editing Is _comboEditor Then Return _comboEditor.Text
                If _editing Is _textEditor Then Return _textEditor.Text
                Return GetText(_row, _col)
            End Get
            Set(ByVal value As String)
                If _editing Is _comboEditor Then
                    _comboEditor.SelectedIndex = _comboEditor.Items.IndexOf(value)
                ElseIf _editing Is _textEditor Then
                    _textEditor.Text = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Closes the editor. With commit, ValidateEdit may refuse the value (the editor stays open and
        ''' False is returned); else the text is stored and AfterEdit is raised.
        ''' </summary>
        Friend Function FinishEdit(ByVal commit As Boolean) As Boolean
            If _editing Is Nothing OrElse _finishing Then Return _editing Is Nothing
            _finishing = True
            Try
                If commit Then
                    Dim ve As New ValidateEditEventArgs(_editRow, _editCol)
                    RaiseEvent ValidateEdit(Me, ve)
                    If ve.Cancel Then
                        _editing.Focus()
                        Return False
                    End If
                    GetCell(_editRow, _editCol).Text = EditorText
                End If
                Dim ed As Control = _editing
                _editing = Nothing
                ed.Visible = False
                Changed(False)
                If ed.Focused Then Focus()
                If commit Then RaiseEvent AfterEdit(Me, New RowColEventArgs(_editRow, _editCol))
                Return True
            Finally
                _finishing = False
            End Try
        End Function

        Private Sub EditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Tab
                    e.Handled = True : e.SuppressKeyPress = True
                    FinishEdit(True)
                Case Keys.Escape
                    e.Handled = True : e.SuppressKeyPress = True
                    FinishEdit(False)
            End Select
        End Sub

        Private Sub EditorLeave(ByVal sender As Object, ByVal e As EventArgs)
            If sender Is _editing Then FinishEdit(True)
        End Sub

        Private Sub ComboClosed(ByVal sender As Object, ByVal e As EventArgs)
            If _editing IsNot _comboEditor Then Exit Sub
            _comboIndex = _comboEditor.SelectedIndex
            RaiseEvent ComboCloseUp(Me, New RowColEventArgs(_editRow, _editCol))
            FinishEdit(True)
        End Sub

        ''' <summary>The text box editor keeps Enter, Tab and Escape for itself (not the form's buttons).</summary>
        Private Class CellTextBox
            Inherits TextBox
            Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
                Select Case keyData
                    Case Keys.Enter, Keys.Tab, Keys.Escape
                        Return True
                End Select
                Return MyBase.IsInputKey(keyData)
            End Function
        End Class

        Friend Function ComboText(ByVal index As Integer) As String
            If index < 0 OrElse index >= _comboEditor.Items.Count Then Return ""
            Return CStr(_comboEditor.Items(index))
        End Function

    End Class

End Namespace

Namespace C1.Win.C1FlexGrid.Util.BaseControls

    Public Enum BorderStyleEnum
        Light3D = 3
    End Enum

End Namespace
