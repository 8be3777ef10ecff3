''' <summary>
''' Printing of the output. This edition prints no reports (demo option 1 may not print results
''' at all), so a report request does nothing.
''' </summary>
Public Module PrinterMod

    Public Enum ExportEnum
        none = 0
    End Enum

    Public Class PrinterSettings
        Public PrimaryWindow As Integer
    End Class

    ''' <summary>The print settings of the next report.</summary>
    Public PrinterForm As New PrinterSettings

    Public Sub SetBasicPrinterProperties(ByVal PrintFormCode As Integer)
    End Sub

    Public Sub PrintReport(ByVal Export As ExportEnum)
    End Sub

End Module
