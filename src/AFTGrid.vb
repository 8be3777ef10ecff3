''' <summary>
''' The program's table grid: the classic grid with the settings every output table shares.
''' </summary>
Public Class AFTGrid
    Inherits C1.Win.C1FlexGrid.Classic.C1FlexGridClassic

    ''' <summary>The name of the form the grid is on, given by InitAFTGrid.</summary>
    Public Property FormName As String = ""
    Public Property GridCollapsed As Boolean
    Public Property MouseDownRow As Integer
    Public Property MouseDownCol As Integer

    ''' <summary>
    ''' Readies the grid for a table: one header row and no fixed columns. A grid that is not
    ''' ReadOnlyGrid can be edited.
    ''' </summary>
    Public Sub InitAFTGrid(ByVal FormName As String, ByVal ReadOnlyGrid As Boolean)
        Me.FormName = FormName
        If Rows < 1 Then Rows = 1
        FixedRows = 1
        FixedCols = 0
        If Not ReadOnlyGrid Then Editable = C1.Win.C1FlexGrid.Classic.EditableSettings.flexEDKbdMouse
    End Sub

End Class
