Imports System.Windows.Forms

''' <summary>
''' Name input window
''' </summary>
Partial Friend Class NameForm
	Inherits System.Windows.Forms.Form
	
	Public CharsNotAllowed As String 'Can specify characters not allowed (example: \/:*?"<>| ) (default=zilch)
	Public DontAllowOnlyNumeric As Boolean 'Can specify that the name is not allowed to be only numbers or not (example: 0.1 - dont allow) (default=false)
	
	Public Sub ShowContactForm(ByRef LocalParentForm As Form)
        If EXE_Mode Then
            On Error Resume Next
        End If
		
		'Set up the form for the contact information. If it is desired to use the default values, then just show the namenameform
		BTN_OK.Top = TXT_Phone.Top + TXT_Phone.Height + 5
		BTN_Cancel.Top = TXT_Phone.Top + TXT_Phone.Height + 5
        SetFormHeight(Me, BTN_OK, 10)
		LBL_Phone.Visible = True
		TXT_Phone.Visible = True
		LBL_Location.Visible = True
		TXT_Location.Visible = True
		Me.Text = AFTAppName & " User Log Contact Information"
		LBL_Header.Text = "Contact &Name"
    End Sub

	Private Sub BTN_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Cancel.Click
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()
    End Sub
	
	Private Sub BTN_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_OK.Click
		Dim Counter As Integer
		
		' In EXE mode a runtime error skips to the next statement instead of being raised.
		If EXE_Mode Then
			On Error Resume Next
		End If
		
		
		'Check for invalid characters
		For Counter = 1 To Len(CharsNotAllowed)
			' Each forbidden character is tested alone against the untrimmed text; an unset list
			' skips the loop.
			If InStr(TXT_Name.Text, Mid(CharsNotAllowed, Counter, 1)) > 0 Then
				MsgBox("The name cannot contain any of the following characters: " & CharsNotAllowed, MsgBoxStyle.Exclamation, AFTAppName)
				Exit Sub
			End If
		Next 
		
		'Check that a name was entered
		If Len(Trim(TXT_Name.Text)) = 0 Then
			MsgBox("No name was entered.", MsgBoxStyle.Exclamation, AFTAppName)
			Exit Sub
		End If
		

		If DontAllowOnlyNumeric Then
			' Surrounding spaces are ignored, so " 0.1 " is rejected.
			If (IsNumeric(Trim(TXT_Name.Text))) Then
				MsgBox("The name cannot be only numeric.", MsgBoxStyle.Exclamation, AFTAppName)
				Exit Sub
			End If
		End If
		

		
		' OK is returned only after every check passes.
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()
    End Sub
	
	Private Sub NameForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		
		With TXT_Name
			' The whole text is selected even when the box cannot take focus.
			If .Enabled And .Visible Then
				.Focus()
			End If
			.SelectionStart = 0
			.SelectionLength = Len(.Text)
		End With
	End Sub
	
	Private Sub NameForm_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As FormClosedEventArgs) Handles MyBase.FormClosed
		' Mono keeps a closed dialog's owner, and the message boxes it showed as its owned forms; a
		' dialog left to the collector then lays them out from the finalizer thread, ending the program.
		For Each Owned As Form In OwnedForms
			Owned.Owner = Nothing
		Next
		Owner = Nothing
	End Sub
	
	Private Sub NameForm_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		Dim KeyCode As Integer = eventArgs.KeyCode
		' Modifier bits sit above bit 16: Ctrl+K gives &H2004B \ &H10000 = 2.
		Dim Shift As Integer = eventArgs.KeyData \ &H10000
		If Shift = 2 And (KeyCode = Keys.K Or KeyCode = Keys.Add) Then 'Ctrl-K
		End If
	End Sub
	
	
	Private Sub NameForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Call SetFonts(Me)
		
		LBL_Phone.Visible = False
		TXT_Phone.Visible = False
		LBL_Location.Visible = False
		TXT_Location.Visible = False
        SetFormHeight(Me, BTN_OK, 10)
	End Sub
End Class
