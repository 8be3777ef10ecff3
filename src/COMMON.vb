Imports System.Globalization

''' <summary>
''' Start-up settings and messages shared by the whole program.
''' </summary>
Public Module COMMON

    ''' <summary>The routines entered, innermost last, for error reports.</summary>
    Public CallTree As New List(Of String)

    ''' <summary>
    ''' Numbers in files and boxes use a point as decimal separator whatever the user's region.
    ''' </summary>
    Public Sub SetRegionalSettings()
        Dim culture As CultureInfo = CType(CultureInfo.CurrentCulture.Clone, CultureInfo)
        culture.NumberFormat = CultureInfo.InvariantCulture.NumberFormat
        Threading.Thread.CurrentThread.CurrentCulture = culture
    End Sub

    Public Sub InitializeCallTree()
        CallTree.Clear()
    End Sub

    ''' <summary>
    ''' Shows a message box; Style is a MsgBoxStyle value. HelpID -1 means no help topic.
    ''' </summary>
    Public Function ShowMessage(ByVal Text As String, ByVal Style As Integer, ByVal HelpID As Integer) As MsgBoxResult
        Return MsgBox(Text, CType(Style, MsgBoxStyle), AFTAppName)
    End Function

End Module
