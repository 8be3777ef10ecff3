''' <summary>
''' A fitting or loss item of the loss-item data: its ID, category and literature source.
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
        addlossSourceDarby = 4
        addlossSourceOther = 5
    End Enum

    Public ID As Integer
    Public Category As addlossCatEnum

End Class
