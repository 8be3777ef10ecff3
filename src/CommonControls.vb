''' <summary>
''' Helpers for the program's forms and controls.
''' </summary>
Public Module CommonControls

    ''' <summary>
    ''' Gives the form and its controls the program's font where they keep the default one.
    ''' </summary>
    Public Sub SetFonts(ByVal Frm As Control)
        For Each ctl As Control In Frm.Controls
            If ctl.Font.Equals(Control.DefaultFont) Then ctl.Font = New Font("Tahoma", 8.25!)
            SetFonts(ctl)
        Next
    End Sub

End Module
