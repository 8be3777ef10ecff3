''' <summary>
''' A user control that ends renumber mode on the main MDI form and checks two text boxes: the next
''' number and the renumber increment. Each text change first limits the value to 1..99999 for the
''' next number, or keeps next number plus increment within -99999..99999, then scans the text from
''' the end and passes each non-digit to StripCharacter. The increment's limits come from the
''' next-number box's text at that moment. The four option handlers do nothing.
''' </summary>
Public Class WrkspaceRenumberUC
    Private Sub BTN_CloseRenumber_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_CloseRenumber.Click
        FORMMDI.SetForRenumber(False)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub OPT_ObjectRenumber_JctOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OPT_ObjectRenumber_JctOnly.CheckedChanged

    End Sub

    Private Sub OPT_ObjectRenumber_PipesDownJct_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OPT_ObjectRenumber_PipesDownJct.CheckedChanged

    End Sub

    Private Sub OPT_ObjectRenumber_PipesOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OPT_ObjectRenumber_PipesOnly.CheckedChanged

    End Sub

    Private Sub OPT_ObjectRenumber_PipesUpJct_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OPT_ObjectRenumber_PipesUpJct.CheckedChanged

    End Sub

    Private Sub TXT_NextNumber_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_NextNumber.TextChanged
        Dim JLNtemp As Integer
        With TXT_NextNumber
            ' An empty box is left alone, so the user can clear it while typing.
            If Len(.Text) > 0 Then
                '*** Check that new field name is greater than or equal to 1    ***
                If CLong(.Text, False) <= 0 Then
                    ' Setting .Text raises TextChanged again, so the handler runs once more on the
                    ' corrected value.
                    .Text = "1"
                ElseIf CLong(.Text, False) > 99999 Then
                    .Text = ToSTR(99999)
                End If
                '   ***** GET RID OF ANY INVALID CHARACTERS ***
                For JLNtemp = Len(.Text) To 1 Step -1
                    ' The scan runs from the last character to the first, so removing a character
                    ' does not move the positions still to be checked.
                    If Mid(.Text, JLNtemp, 1) < "0" Or Mid(.Text, JLNtemp, 1) > "9" Then
                        If Len(.Text) = 0 Then
                            .Text = vbNullString
                            Exit For
                        End If
                        .Text = StripCharacter(.Text, Mid$(.Text, JLNtemp, 1))
                        ' The caret goes back to the end after the text is replaced.
                        .SelectionStart = Len(.Text)
                    End If
                Next JLNtemp
            End If
        End With
    End Sub

    Private Sub TXT_RenumberIncrement_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_RenumberIncrement.TextChanged
        Dim JLNtemp As Integer
        With TXT_RenumberIncrement
            If Len(.Text) > 0 Then
                If CLong(.Text, False) + CLong(TXT_NextNumber.Text, False) < -99999 Then
                    ' For example, with next number 500 and increment 99600 the sum is 100100, so
                    ' the increment becomes 99999 - 500 = 99499.
                    .Text = ToSTR(-99999 - CLong(TXT_NextNumber.Text, False))
                ElseIf CLong(.Text, False) + CLong(TXT_NextNumber.Text, False) > 99999 Then
                    .Text = ToSTR(99999 - CLong(TXT_NextNumber.Text, False))
                End If
                '   ***** GET RID OF ANY INVALID CHARACTERS ***
                For JLNtemp = Len(.Text) To 1 Step -1
                    ' A minus sign is kept only in the first position, which allows negative
                    ' increments.
                    If JLNtemp = 1 And (Mid(.Text, JLNtemp, 1) = CStr("-")) Then

                    ElseIf Mid(.Text, JLNtemp, 1) < "0" Or Mid(.Text, JLNtemp, 1) > "9" Then
                        If Len(.Text) = 0 Then
                            .Text = vbNullString
                            Exit For
                        End If
                        .Text = StripCharacter(.Text, Mid$(.Text, JLNtemp, 1))
                        .SelectionStart = Len(.Text)
                    End If
                Next JLNtemp
            End If
        End With
    End Sub

    Private Sub WrkspaceRenumberUC_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SetFonts(Me)
    End Sub

End Class
