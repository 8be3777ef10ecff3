''' <summary>
''' Dialog for choosing a zoom percentage for one of two other forms and writing it back as a
''' fraction. Each activation refills the preset list and shows the current zoom of the form named
''' by LBL_ActiveForm. OK parses, clamps and stores the value on the form named by SourceFormFlag,
''' so both selectors must name the same form. Cancel only sets Cancelled and closes.
''' </summary>
Friend Class ZoomForm
	Inherits System.Windows.Forms.Form
	
	Private mvarCancelled As Boolean
	Private mvarSourceFormFlag As Integer '1=Workspace; 5=Visual
	Public Property Cancelled() As Boolean
		Get
			Cancelled = mvarCancelled
		End Get
		Set(ByVal Value As Boolean)
			mvarCancelled = Value
		End Set
	End Property
	Public Property SourceFormFlag() As Integer
		Get
			SourceFormFlag = mvarSourceFormFlag
		End Get
		Set(ByVal Value As Integer)
			mvarSourceFormFlag = Value
		End Set
	End Property
	
	Private Sub BTN_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Cancel.Click
		Cancelled = True
		Me.Close()
	End Sub
	
	Private Sub BTN_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_OK.Click
		Dim TempSingle As Single
		Dim ZoomInput As String
		Dim TempBoolean As Boolean
		Dim TempBoolean2 As Boolean
		
		ZoomInput = CMB_Zoom.Text
		' Converts the percentage to a fraction, e.g. "150" gives 1.5.
		TempSingle = CommonNumbers.CSingle(ZoomInput, TempBoolean, TempBoolean2) / 100
		' A zero result from non-numeric text means the parse failed, so the dialog stays open.
		If TempSingle = 0 AndAlso Not IsNumeric(ZoomInput) Then Exit Sub
		
		' Clamps to 5%–200%, e.g. "300" gives 3, which becomes 2.
		Select Case TempSingle
			Case Is < 0.05
				TempSingle = 0.05
			Case Is > 2
				TempSingle = 2
		End Select
		
		' Any other flag value leaves both zooms unchanged, but the dialog still closes.
		Select Case SourceFormFlag
			Case 1
				FORMWorkspace.Zoom = TempSingle
			Case 5
				FORMVisual.Zoom = TempSingle
		End Select
		
		Me.Close()
	End Sub
	
	''' <summary>
	''' Activated fires whenever the form regains focus, so the list and the text are reset each
	''' time.
	''' </summary>
	Private Sub ZoomForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
		Call Load_AllValues()
	End Sub
	
	Private Sub ZoomForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load
		CommonControls.SetFonts(Me)
		If EXE_Mode = True Then On Error Resume Next
		
		' Cleared on load, so only the Cancel button leaves it True.
		Cancelled = False
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	End Sub
	
	Private Sub Load_AllValues()
		Dim Size As Integer
		
		With CMB_Zoom
			.AFTList.Clear()
			' Adds 200, 180, 160, 140 and 120, then the next loop adds 100 down to 5 in steps of
			' 5.
			For Size = 200 To 101 Step -20
				.AFTListAdd(ToSTR(Size), -1)
			Next Size
			
			For Size = 100 To 5 Step -5
				.AFTListAdd(ToSTR(Size), -1)
			Next Size
		End With
		
		If LBL_ActiveForm.Text = 1 Then
			CMB_Zoom.Text = ToSTR(100 * FORMWorkspace.Zoom)
		ElseIf LBL_ActiveForm.Text = 5 Then 
			CMB_Zoom.Text = ToSTR(100 * FORMVisual.Zoom)
		End If
		' Selects all of the text so typing replaces it.
		CMB_Zoom.SelectionStart = 0
		CMB_Zoom.SelectionLength = Len(CMB_Zoom.Text)
	End Sub
	
	Private Sub ZoomForm_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		
	End Sub
	
	Private Sub ZoomForm_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
		
	End Sub
End Class
