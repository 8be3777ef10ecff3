''' <summary>
''' The program's table grid: the classic grid with the settings every output table shares, and
''' heavy top borders that separate groups of rows.
''' </summary>
Public Class AFTGrid
    Inherits C1.Win.C1FlexGrid.Classic.C1FlexGridClassic

    ''' <summary>The name of the form the grid is on, given by InitAFTGrid.</summary>
    Public Property FormName As String = ""
    Public Property GridCollapsed As Boolean
    Public Property MouseDownRow As Integer
    Public Property MouseDownCol As Integer

    ''' <summary>The top borders drawn by DrawTopBorder: row, first column, last column, width.</summary>
    Private ReadOnly TopBorders As New List(Of Integer())

    ''' <summary>
    ''' Readies the grid for a table: one header row, no borders. A grid that is not ReadOnlyGrid
    ''' can be edited.
    ''' </summary>
    Public Sub InitAFTGrid(ByVal FormName As String, ByVal ReadOnlyGrid As Boolean)
        Me.FormName = FormName
        If Rows < 1 Then Rows = 1
        If Not ReadOnlyGrid Then Editable = C1.Win.C1FlexGrid.Classic.EditableSettings.flexEDKbdMouse
        TopBorders.Clear()
    End Sub

    ''' <summary>
    ''' Readies a row for new contents: the borders it had are removed.
    ''' </summary>
    Public Sub InitCellDataStructForRow(ByVal Row As Integer)
        TopBorders.RemoveAll(Function(b) b(0) = Row)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Draws a line Width pixels wide along the top of the cells Row1, Col1 to Col2 (a group of
    ''' rows starts there; Row2 is the same row).
    ''' </summary>
    Public Sub DrawTopBorder(ByVal Row1 As Integer, ByVal Col1 As Integer, ByVal Row2 As Integer, ByVal Col2 As Integer, ByVal Width As Integer)
        TopBorders.Add(New Integer() {Row1, Math.Min(Col1, Col2), Math.Max(Col1, Col2), Width})
        Invalidate()
    End Sub

    ''' <summary>While True the grid is not painted (it is being filled).</summary>
    Public Property SupressDrawing As Boolean
        Get
            Return Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDNone
        End Get
        Set(ByVal value As Boolean)
            Redraw = If(value, C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDNone, C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect)
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        For Each border As Integer() In TopBorders
            If border(0) >= Rows Then Continue For
            Using pen As New Pen(ForeColor, border(3))
                For col As Integer = border(1) To Math.Min(border(2), Cols - 1)
                    Dim cell As Rectangle = GetCellRect(border(0), col, False)
                    If Not cell.IsEmpty Then e.Graphics.DrawLine(pen, cell.Left, cell.Top, cell.Right, cell.Top)
                Next
            End Using
        Next
    End Sub

End Class
