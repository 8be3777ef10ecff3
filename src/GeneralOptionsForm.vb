''' <summary>
''' Asks the user to choose one of up to three options; OptChosen is the chosen option from 0.
''' </summary>
Public Class GeneralOptionsForm
    Inherits Form

    Friend LBL_GeneralOptions As New Label With {.AutoSize = False, .Location = New Point(12, 12), .Size = New Size(400, 90)}
    Friend OPT_GeneralOptions_Option1 As New RadioButton With {.AutoSize = True, .Location = New Point(24, 108)}
    Friend OPT_GeneralOptions_Option2 As New RadioButton With {.AutoSize = True, .Location = New Point(24, 132)}
    Friend OPT_GeneralOptions_Option3 As New RadioButton With {.AutoSize = True, .Location = New Point(24, 156)}
    Friend CHK_Remember As New CheckBox With {.AutoSize = True, .Text = "Remember this choice", .Location = New Point(24, 184)}
    ''' <summary>
    ''' DialogResult.OK on the button closes the dialog with OK when clicked, with no handler code
    ''' needed.
    ''' </summary>
    Friend WithEvents BTN_OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(240, 212)}
    Friend BTN_Cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(325, 212)}
    ''' <summary>
    ''' Only the third option depends on this count: it shows at 3 or more, while options 1 and 2
    ''' always stay visible.
    ''' </summary>
    Public NumOptions As Integer = 2
    Public ShowCancel As Boolean = True
    Public ShowRemember As Boolean = True
    Public HelpID As Integer

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(424, 248)
        ' All controls sit directly on the form, so the three radio buttons form one group, and
        ' checking one unchecks the others.
        Controls.AddRange(New Control() {LBL_GeneralOptions, OPT_GeneralOptions_Option1, OPT_GeneralOptions_Option2, OPT_GeneralOptions_Option3, CHK_Remember, BTN_OK, BTN_Cancel})
        AcceptButton = BTN_OK
        CancelButton = BTN_Cancel
    End Sub

    ''' <summary>
    ''' Shows only the options in use and the buttons asked for.
    ''' </summary>
    Public Sub ArrangeForm(ByVal Compact As Boolean)
        ' NumOptions, ShowRemember and ShowCancel must be set before this call, since it reads
        ' them once.
        OPT_GeneralOptions_Option3.Visible = NumOptions >= 3
        CHK_Remember.Visible = ShowRemember
        BTN_Cancel.Visible = ShowCancel
    End Sub

    ''' <summary>
    ''' The first checked button wins: Option2 gives 1 and Option3 gives 2. If neither is checked,
    ''' including when no option is checked at all, the result is 0, the same as the first option.
    ''' </summary>
    Public ReadOnly Property OptChosen() As Integer
        Get
            If OPT_GeneralOptions_Option2.Checked Then Return 1
            If OPT_GeneralOptions_Option3.Checked Then Return 2
            Return 0
        End Get
    End Property

End Class
