Imports C1.Win.C1FlexGrid.Classic

''' <summary>
''' The loss items (COMPDATA.AddLossMgr), read from the program's loss item data file
''' (AddLossData.txt), and the reading of a pipe's loss data string: tokens "ID:quantity" for loss
''' items, and "code:quantity:angle:ratio" for area changes (codes 1 to 4) and the extra K (code
''' 800), separated by spaces. AddLossMgr(Category) gives the items of one category.
''' </summary>
Public Class CAddLossManager

    Public Const AddLossDataFileName As String = "AddLossData.txt"
    Private Const SourceLetters As String = "UCIMDO"

    Private mvarItems As List(Of CAddLoss)

    Public Sub New()
    End Sub

    Private Sub New(ByVal Items As List(Of CAddLoss))
        mvarItems = Items
    End Sub

    ''' <summary>
    ''' The items, read from the data file the first time they are needed, with the favourites the
    ''' INI file lists.
    ''' </summary>
    Private ReadOnly Property Items As List(Of CAddLoss)
        Get
            If mvarItems Is Nothing Then
                mvarItems = ReadItems(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, AddLossDataFileName))
                Dim Favorites() As String = FavoriteIDsInINI()
                mvarItems.ForEach(Sub(item) item.IsFavorite = Favorites.Contains(CStr(item.ID)))
            End If
            Return mvarItems
        End Get
    End Property

    ''' <summary>
    ''' Reads the data file: one item a line, "ID|category|type|source|page|model|values|description";
    ''' lines starting with # are notes. A missing file gives no items.
    ''' </summary>
    Private Shared Function ReadItems(ByVal FileName As String) As List(Of CAddLoss)
        Dim Result As New List(Of CAddLoss)
        If Not IO.File.Exists(FileName) Then Return Result
        For Each Line As String In IO.File.ReadAllLines(FileName)
            Dim f() As String = Line.Split("|"c)
            If Line.TrimStart.StartsWith("#") Or f.Length < 8 Then Continue For
            Dim Item As New CAddLoss With {.ID = CInt(f(0)), .Category = CType(CInt(f(1)), CAddLoss.addlossCatEnum),
                .TypeName = f(2).Trim, .Source = CType(Math.Max(0, SourceLetters.IndexOf(f(3).Trim)), CAddLoss.addlossSourceEnum),
                .Reference = f(4).Trim, .Description = f(7).Trim}
            Item.TypeNumber = (Item.ID \ 1000) Mod 10 + 1
            Item.LossModelType = CType(Array.IndexOf({"K", "LDfT", "BEND", "KD", "KDfT", "3K"}, f(5).Trim), lossModelEnum)
            Dim Values() As String = f(6).Split(" "c).Where(Function(v) v <> "").ToArray
            If Item.LossModelType = lossModelEnum.lossModelKvsD Or Item.LossModelType = lossModelEnum.lossModelKvsDdivfT Then
                Item.SizeLimits = Values.Select(Function(v) CSng(Val(v.Split(":"c)(0)))).ToArray
                Item.SizeValues = Values.Select(Function(v) CSng(Val(v.Split(":"c)(1)))).ToArray
                Item.LossValue = Item.SizeValues(0)
            Else
                If Values.Length > 0 Then Item.LossValue = CSng(Val(Values(0)))
                If Values.Length > 1 Then Item.LossValue2 = CSng(Val(Values(1)))
                If Values.Length > 2 Then Item.LossValue3 = CSng(Val(Values(2)))
            End If
            Result.Add(Item)
        Next
        Return Result
    End Function

    ''' <summary>The items of one category.</summary>
    Default Public ReadOnly Property Category(ByVal Cat As CAddLoss.addlossCatEnum) As CAddLossManager
        Get
            Return New CAddLossManager(Items.FindAll(Function(item) item.Category = Cat))
        End Get
    End Property

    ''' <summary>The loss item with this ID, or Nothing.</summary>
    Public ReadOnly Property AddLossItem(ByVal ID As Integer) As CAddLoss
        Get
            Return Items.Find(Function(item) item.ID = ID)
        End Get
    End Property

    ''' <summary>All loss items.</summary>
    Public ReadOnly Property AllItems As IList(Of CAddLoss)
        Get
            Return Items.AsReadOnly
        End Get
    End Property

    ''' <summary>The letter a source is shown and filtered by: U user, C Crane, I Idelchik, M Miller, D Darby 3-K, O other.</summary>
    Public Function GetSourceLetterFromNumber(ByVal Source As CAddLoss.addlossSourceEnum) As String
        Return SourceLetters.Substring(CInt(Source), 1)
    End Function

    ''' <summary>The name of a category (Style is not used: each category has one name).</summary>
    Public Function GetAddLossCatText(ByVal Cat As CAddLoss.addlossCatEnum, ByVal Style As Integer) As String
        Return {"Area Changes", "Bends", "Valves", "Check Valves", "Orifices", "Entrances/Exits", "Other", "Flanges"}(CInt(Cat))
    End Function

    ''' <summary>True when one of the items is a favourite.</summary>
    Public Function IsAFavoriteSelected() As Boolean
        Return Items.Exists(Function(item) item.IsFavorite)
    End Function

    ''' <summary>
    ''' Fills a loss grid with the items, grouped under one outline node per type: columns name,
    ''' quantity, K and favourite (a check box). A node's RowData is "t" and its type number, an
    ''' item's "i" and its ID; the cell data of an item's column 0 is its source letter.
    ''' </summary>
    Public Sub FillLossGrid(ByVal Grid As C1FlexGridClassic)
        With Grid
            .Redraw = RedrawSettings.flexRDNone
            .Rows = 1
            .Cols = 4
            .FixedCols = 0
            .TextMatrix(0, 0) = "Component"
            .TextMatrix(0, 1) = "Quantity"
            .TextMatrix(0, 2) = "K"
            .TextMatrix(0, 3) = "Favorite"
            .OutlineCol = 0
            .OutlineBar = OutlineBarSettings.flexOutlineBarSimple
            .Editable = EditableSettings.flexEDKbdMouse
            Dim LastType As Integer = -1
            For Each Item As CAddLoss In Items.OrderBy(Function(i) i.TypeNumber).ThenBy(Function(i) i.ID)
                If Item.TypeNumber <> LastType Then
                    .AddItem(Item.TypeName)
                    .RowData(.Rows - 1) = "t" & Item.TypeNumber
                    .IsSubtotal(.Rows - 1) = True
                    LastType = Item.TypeNumber
                End If
                .AddItem(Item.GetDisplayName(1, True))
                .RowData(.Rows - 1) = "i" & Item.ID
                .Cell(CellPropertySettings.flexcpData, .Rows - 1, 0) = GetSourceLetterFromNumber(Item.Source)
                .Cell(CellPropertySettings.flexcpChecked, .Rows - 1, 3) = If(Item.IsFavorite, CellCheckedSettings.flexChecked, CellCheckedSettings.flexUnchecked)
            Next
            .Redraw = RedrawSettings.flexRDDirect
        End With
    End Sub

    ''' <summary>Fills a combo box with the items' types (value: the type number), with "All" (0) first when IncludeAll.</summary>
    Public Sub FillLossTypeCombo(ByVal Combo As AFTComboBox, ByVal IncludeAll As Boolean)
        Combo.BindStart()
        If IncludeAll Then Combo.AFTListAdd("All", 0)
        For Each Item As CAddLoss In Items.OrderBy(Function(i) i.TypeNumber)
            If Combo.AFTListGetIndex(Item.TypeNumber) < 0 Then Combo.AFTListAdd(Item.TypeName, Item.TypeNumber)
        Next
        Combo.BindEnd()
        If Combo.Items.Count > 0 Then Combo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Reads token number Position (from 1) of LossString and moves Position to the next one. A
    ''' loss item gives its Category, its ID as Kind and ID, and Quantity; an area change or the
    ''' extra K gives Category 0, its code as Kind, Quantity, and its angle (or K) and ratio in
    ''' Value1 and Value2. Past the last token Kind is -1.
    ''' </summary>
    Public Sub ParseLossString(ByRef Position As Integer, ByVal LossString As String, ByRef Category As CAddLoss.addlossCatEnum,
                               ByRef Kind As Integer, ByRef Quantity As Integer, ByRef Value1 As Single, ByRef Value2 As Single, ByRef ID As Integer)
        Dim Tokens() As String = Split(Trim(LossString & ""), " ").Where(Function(t) t <> "").ToArray
        Kind = -1
        If Position < 1 Or Position > Tokens.Length Then Exit Sub
        Dim Parts() As String = Split(Tokens(Position - 1), ":")
        Position += 1
        Quantity = CInteger(Parts(1), False)
        If Parts.Length = 2 Then
            ID = CInteger(Parts(0), False)
            Kind = ID
            Value1 = 0
            Value2 = 0
            Category = If(AddLossItem(ID) Is Nothing, CAddLoss.addlossCatEnum.addlossCatSpecial, AddLossItem(ID).Category)
        Else
            Kind = CInteger(Parts(0), False)
            ID = 0
            Value1 = CSng(Val(Parts(2)))
            Value2 = CSng(Val(Parts(3)))
            Category = CAddLoss.addlossCatEnum.addlossCatSpecial
        End If
    End Sub

End Class
