''' <summary>
''' The loss items (COMPDATA.AddLossMgr) and the reading of a pipe's loss data string: tokens
''' "ID:quantity" for loss items, and "code:quantity:angle:ratio" for area changes (codes 1 to 4)
''' and the extra K (code 800), separated by spaces.
''' </summary>
Public Class CAddLossManager

    Private ReadOnly Items As New List(Of CAddLoss)

    ''' <summary>The loss item with this ID, or Nothing.</summary>
    Public ReadOnly Property AddLossItem(ByVal ID As Integer) As CAddLoss
        Get
            Return Items.Find(Function(item) item.ID = ID)
        End Get
    End Property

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
