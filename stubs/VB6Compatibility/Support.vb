' Stand-in for the Visual Basic 6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6):
' the helper functions the program calls as VB6.Format, VB6.SetDefault and VB6.GetItemString.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ' Formats as Visual Basic's Format does. The week settings only matter for week-based date
        ' styles, which the program does not use.
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "",
                               Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday,
                               Optional ByVal WeekOfYear As FirstWeekOfYear = FirstWeekOfYear.Jan1) As String
            ' A numeric string is formatted as the number it holds, as Visual Basic 6 did.
            If TypeOf Expression Is String AndAlso Style <> "" AndAlso IsNumeric(Expression) Then
                Expression = CDbl(Expression)
            End If
            Return Strings.Format(Expression, Style)
        End Function

        ' Makes the button its form's default (Enter) button, or stops it being the default.
        Public Sub SetDefault(ByVal Btn As Button, ByVal Value As Boolean)
            Dim F As Form = Btn.FindForm()
            If F Is Nothing Then Exit Sub
            If Value Then
                F.AcceptButton = Btn
            ElseIf F.AcceptButton Is Btn Then
                F.AcceptButton = Nothing
            End If
        End Sub

        ' The text a list box or combo box shows for the item at Index.
        Public Function GetItemString(ByVal List As Control, ByVal Index As Integer) As String
            If TypeOf List Is ComboBox Then
                Dim Combo As ComboBox = DirectCast(List, ComboBox)
                Return Combo.GetItemText(Combo.Items(Index))
            End If
            Dim Lst As ListBox = DirectCast(List, ListBox)
            Return Lst.GetItemText(Lst.Items(Index))
        End Function

    End Module

    ' The Shift argument bits of Visual Basic 6 key and mouse events.
    Public Enum ShiftConstants
        ShiftMask = 1
        CtrlMask = 2
        AltMask = 4
    End Enum

End Namespace
