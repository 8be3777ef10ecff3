' Keeps the quantity box and delete button in step with the pipe-loss list, filling and enabling
' them for a selected row and clearing and disabling them when none is selected.
Partial Friend Class AddLossPipeForm
    Inherits System.Windows.Forms.Form

    Public Enum gridcolEnum
        gridcolType = 0
        gridcolQuantity = 1
        gridcolTotalK = 2
        gridcolFavorite = 3
        ''' <summary>
        ''' Shares the value 3 with gridcolFavorite, marking the last column index.
        ''' </summary>
        gridcolMax = 3
    End Enum

    Private Sub LST_PipeLosses_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles LST_PipeLosses.SelectedIndexChanged
        ' While LoadFlag is True, selection changes leave the controls untouched.
        If LoadFlag Then Return
        ' An index of -1 means no row is selected.
        If LST_PipeLosses.SelectedIndex < 0 Then
            TXT_EditQuant.Enabled = False
            LBL_EditQuant.Enabled = False
            TXT_EditQuant.Text = ""
            BTN_DeleteLoss.Enabled = False
            Return
        End If
        TXT_EditQuant.Enabled = True
        LBL_EditQuant.Enabled = True
        TXT_EditQuant.Text = CStr(GetQuantity(LST_PipeLosses, LST_PipeLosses.SelectedIndex))
        BTN_DeleteLoss.Enabled = True

    End Sub

End Class
