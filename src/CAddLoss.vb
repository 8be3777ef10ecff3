''' <summary>How a loss item's K is worked out (CAddLoss.LossModelType).</summary>
Public Enum lossModelEnum
    ''' <summary>K as given.</summary>
    lossModelKConstant = 0
    ''' <summary>L/D as given, K = L/D times fT.</summary>
    lossModelKdivfT = 1
    ''' <summary>A smooth bend: L/D as given, K = L/D times fT.</summary>
    lossModelCraneSmthBend = 2
    ''' <summary>K by the pipe's size.</summary>
    lossModelKvsD = 3
    ''' <summary>L/D by the pipe's size, K = L/D times fT.</summary>
    lossModelKvsDdivfT = 4
    ''' <summary>Darby's 3-K method, K = K1/Re + Ki (1 + Kd / D^0.3), D in inches.</summary>
    lossModelDarby3K = 5
End Enum

''' <summary>
''' A fitting or loss item of the loss-item data: its ID, category, type, literature source and
''' reference, favourite flag and K values.
''' </summary>
Public Class CAddLoss

    ''' <summary>Categories of the pipe fittings and losses window; 0 holds area changes and the extra K.</summary>
    Public Enum addlossCatEnum
        addlossCatSpecial = 0
        addlossCatElbow = 1
        addlossCatValve = 2
        addlossCatChkValve = 3
        addlossCatOrifice = 4
        addlossCatEntExit = 5
        addlossCatOther = 6
        addlossCatFlange = 7
    End Enum

    Public Enum addlossSourceEnum
        addlossSourceUser = 0
        addlossSourceCrane = 1
        addlossSourceIdelchik = 2
        addlossSourceMiller = 3
        addlossSourceDarby3K = 4
        addlossSourceOther = 5
    End Enum

    Public ID As Integer
    Public Category As addlossCatEnum
    ''' <summary>The item's type within its category (1 up; the third digit of the ID plus 1).</summary>
    Public TypeNumber As Integer
    Public TypeName As String = ""
    Public Description As String = ""
    Public Source As addlossSourceEnum
    ''' <summary>Page of the literature source.</summary>
    Public Reference As String = ""
    Public LossModelType As lossModelEnum
    ''' <summary>K (or L/D); for the 3-K method K1. LossValue2 and LossValue3 are Ki and Kd.</summary>
    Public LossValue As Single
    Public LossValue2 As Single
    Public LossValue3 As Single
    ''' <summary>K (or L/D) by size: the value of the first entry whose size (inches) is not below the pipe's.</summary>
    Public SizeLimits() As Single = {}
    Public SizeValues() As Single = {}
    Public IsFavorite As Boolean

    ''' <summary>True when the K depends on the flow (3-K method), so no single K can be shown.</summary>
    Public ReadOnly Property IsDynamicK As Boolean
        Get
            Return LossModelType = lossModelEnum.lossModelDarby3K
        End Get
    End Property

    ''' <summary>
    ''' The item's K for a pipe of inside diameter DiameterFeet. fT is the fully turbulent friction
    ''' factor for RoughnessFeet (0 or less: clean commercial steel, 0.00015 ft). Reynolds is used by
    ''' the 3-K method only (0 or less: its K1/Re part is left out). 0 without a diameter.
    ''' </summary>
    Public Function CalcLossForItem(ByVal Reynolds As Double, ByVal DiameterFeet As Double, ByVal RoughnessFeet As Double) As Single
        If DiameterFeet <= 0 Then Return 0
        If RoughnessFeet <= 0 Then RoughnessFeet = 0.00015
        Dim fT As Double = 0.25 / Math.Log10(RoughnessFeet / (3.7 * DiameterFeet)) ^ 2
        Select Case LossModelType
            Case lossModelEnum.lossModelKdivfT, lossModelEnum.lossModelCraneSmthBend
                Return CSng(LossValue * fT)
            Case lossModelEnum.lossModelKvsD
                Return ValueForSize(DiameterFeet * 12)
            Case lossModelEnum.lossModelKvsDdivfT
                Return CSng(ValueForSize(DiameterFeet * 12) * fT)
            Case lossModelEnum.lossModelDarby3K
                Return CSng(If(Reynolds > 0, LossValue / Reynolds, 0) + LossValue2 * (1 + LossValue3 / (DiameterFeet * 12) ^ 0.3))
            Case Else
                Return LossValue
        End Select
    End Function

    Private Function ValueForSize(ByVal DiameterInches As Double) As Single
        For i As Integer = 0 To SizeLimits.Length - 1
            If DiameterInches <= SizeLimits(i) Then Return SizeValues(i)
        Next
        Return If(SizeValues.Length > 0, SizeValues(SizeValues.Length - 1), 0)
    End Function

    ''' <summary>
    ''' The item's name: Style 1 the description, 2 the type and description; with ShowSource the
    ''' source letter follows in brackets, e.g. "Gate Valves, full open (C)".
    ''' </summary>
    Public Function GetDisplayName(ByVal Style As Integer, ByVal ShowSource As Boolean) As String
        Dim Result As String = If(Style >= 2 And TypeName <> "", TypeName & ", " & Description, Description)
        If ShowSource Then Result &= " (" & COMPDATA.AddLossMgr.GetSourceLetterFromNumber(Source) & ")"
        Return Result
    End Function

End Class
