' Lets the user pick a basis compressor/fan from the model, then lists database compressors/fans
' whose curves lie near that operating point. Choosing the basis in CMB_BasisPump sets
' OperatingPressurePSID, OperatingFlowCFS and OperatingDensity. BTN_Search_Click then filters
' AllDBPumpsWithCurve into ValidDBPumps and DisplayValidPumps shows the result. ProcessFileInfos
' takes a second path: it reads text files into IQXReturnString, splits the text with
' CreateStringDataArray, parses it, and appends the newest curve to ValidDBPumps. The pump arrays
' are 1-based and paired with count fields, and changing any criterion clears the grid so a fresh
' search is needed.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Windows
Partial Friend Class PumpSuggestForm
	Inherits System.Windows.Forms.Form
#Region "Designer Variables"
#End Region
#Region "Member Variables"
#End Region
#Region "Private Procedures"
	''' <summary>
	''' Hides the NPSH, apply-data and internet-source controls and relabels the pump-oriented
	''' captions and column count for compressors and fans.
	''' </summary>
	Private Sub ArrangeForm()
		LBL_OperatingNPSHAHeader.Visible = False
		LBL_OperatingNPSHA.Visible = False
        CHK_NPSH.Visible = False
        FRM_NPSH.Visible = False
		BTN_ApplyPumpData.Visible = False
		OPT_SourceDBType_Internet.Visible = False
		CMB_InternetDatabase.Visible = False
        GRD_Pumps.Cols = 8
        Me.Text = "Suggested Compressors/Fans"
        FRM_Pump.Text = "&Basis Compressor/Fan From Model"
		FRM_Head.Text = "Pressure Rise Proximity"
        FRM_Criteria.Text = "Database Compressor/Fans With Respect to Basis Operating Point"
		BTN_ShowPump.Text = "Sho&w Compressor/Fan Curve..."
		LBL_OperatingHeadHeader.Text = "Operating Point Pressure Rise:"
	End Sub
	''' <summary>
	''' Each array is emptied from the top down and then released, and its count is set to zero. A
	''' later ReDim Preserve in a search or a file load therefore starts again at index 1. Under
	''' EXE_Mode an indexing error on an already released array is skipped.
	''' </summary>
	Private Sub ClearAllFormPumps()
		If EXE_Mode Then On Error Resume Next
		Dim TmpIndex As Integer
		For TmpIndex = NumDBPumpsWithCurve To 1 Step -1
			AllDBPumpsWithCurve(TmpIndex) = Nothing
		Next TmpIndex
		AllDBPumpsWithCurve = Nothing
		NumDBPumpsWithCurve = 0
		For TmpIndex = NumValidDBPumps To 1 Step -1
			ValidDBPumps(TmpIndex) = Nothing
		Next TmpIndex
		ValidDBPumps = Nothing
		NumValidDBPumps = 0
		For TmpIndex = NumTempPumps To 1 Step -1
			TempPump(TmpIndex) = Nothing
		Next TmpIndex
		TempPump = Nothing
		NumTempPumps = 0
	End Sub
    ''' <summary>
    ''' Does nothing when NumFlashes is 0. A True call starts the 250 ms timer only if it is not
    ''' already running. A False call, or a True call while the timer runs, stops the flash and
    ''' restores the search button colour. ButtonFlashCount is reset in every case.
    ''' </summary>
    Private Sub ButtonFlash(ByRef State As Boolean)
        If Not COMPDATA.GeneralPref.NumFlashes = 0 Then
            ButtonFlashCount = 0
            With TIM_ButtonFlash
                If State And Not .Enabled Then
                    .Interval = 250
                    .Enabled = True
                Else
                    .Enabled = False
                    BTN_Search.BackColor = System.Drawing.SystemColors.Control
                End If
            End With
        End If
    End Sub
	''' <summary>
	''' Splits IQXReturnString into DataFileLine(1..NumDataFileLines), leaving index 0 unused. While
	''' the text still contains CRLF, it splits on CRLF and drops the two separator characters. The
	''' remainder after the last CRLF is split into tags instead. An empty string leaves the count
	''' at 0.
	''' </summary>
	Private Sub CreateStringDataArray(ByRef NumDataFileLines As Integer, ByRef DataFileLine() As String)
		If EXE_Mode Then On Error Resume Next
		Dim SeparatorPos As Integer
		Dim IQXLength As Integer
		Dim CurrentStart As Integer
		Dim CurrentSeparatorType As sepTypeEnum
		Dim FirstReadDone As Boolean
		Dim FirstCRLF As Integer
		Dim RecordArraySize As Integer
		Dim IQXReturnStringLocal As String
		
		CurrentSeparatorType = sepTypeEnum.septypeNone
		' FirstReadDone starts True so that CRLF splitting is tried first. It turns False once no
		' CRLF remains, and the remainder is then split into tags.
		FirstReadDone = True
		IQXReturnStringLocal = IQXReturnString
		IQXLength = VB.Len(IQXReturnStringLocal)
		CurrentStart = 1
		NumDataFileLines = 0
		
		RecordArraySize = 2000
		ReDim DataFileLine(RecordArraySize)
		
		Do While CurrentStart <= IQXLength
			Select Case CurrentSeparatorType
				Case sepTypeEnum.septypeCRLF
					SeparatorPos = InStr(CurrentStart, IQXReturnStringLocal, vbCrLf)
					If SeparatorPos = 0 Then SeparatorPos = IQXLength + 1
				Case sepTypeEnum.septypeNone
					If FirstReadDone Then
						SeparatorPos = InStr(CurrentStart, IQXReturnStringLocal, vbCrLf)
						If SeparatorPos = 0 Then FirstReadDone = False
					End If
					If Not FirstReadDone Then
						' Example with "<a><b>5</b></a>": the segments produced are "<a>"
						' (adjacent opening tag), "<b>5</b>" (element with text, kept whole up to
						' its closing ">"), then "</a>".
						SeparatorPos = InStr(CurrentStart + 1, IQXReturnStringLocal, ">")
						' A ">" that is missing, last or second-to-last makes the rest of the
						' string one segment.
						If (SeparatorPos < IQXLength - 1) And (SeparatorPos > 0) Then
							If (Mid(IQXReturnStringLocal, SeparatorPos + 1, 1) = "<") And Not (Mid(IQXReturnStringLocal, SeparatorPos + 2, 1) = "/") Then
								SeparatorPos = SeparatorPos + 1
							ElseIf Mid(IQXReturnStringLocal, CurrentStart, 2) = "</" Then 
								SeparatorPos = SeparatorPos + 1
							ElseIf Mid(IQXReturnStringLocal, SeparatorPos - 1, 2) = "/>" Then 
								SeparatorPos = SeparatorPos + 1
							Else
								' The element has text content, so the segment runs up to the ">"
								' of the next closing tag.
								SeparatorPos = InStr(SeparatorPos, IQXReturnStringLocal, "</")
								If SeparatorPos = 0 Then
									SeparatorPos = IQXLength + 1
								Else
									SeparatorPos = InStr(SeparatorPos, IQXReturnStringLocal, ">")
									If SeparatorPos = 0 Then
										SeparatorPos = IQXLength + 1
									Else
										SeparatorPos = SeparatorPos + 1
									End If
								End If
							End If
						Else
							SeparatorPos = IQXLength + 1
						End If
					End If
			End Select
			NumDataFileLines = NumDataFileLines + 1
			If NumDataFileLines > RecordArraySize Then
				RecordArraySize = RecordArraySize + 100
				ReDim Preserve DataFileLine(RecordArraySize)
			End If
			DataFileLine(NumDataFileLines) = Mid(IQXReturnStringLocal, CurrentStart, SeparatorPos - CurrentStart)
			Select Case CurrentSeparatorType
				Case sepTypeEnum.septypeCRLF
					CurrentStart = SeparatorPos + 2
				Case sepTypeEnum.septypeNone
					If FirstReadDone Then
						CurrentStart = SeparatorPos + 2
					Else
						' Tag segments have no separator character to skip, so the next segment
						' starts exactly at SeparatorPos.
						CurrentStart = SeparatorPos
					End If
			End Select
		Loop 
		ReDim Preserve DataFileLine(NumDataFileLines)
	End Sub
    Default Public ReadOnly Property CustomPumpItem(ByVal Index As Integer) As CCustomJct
        Get
            ' Only indices 1 through NumTempPumps are served; any other index returns the default
            ' value of CCustomJct.
            If Index > 0 And Index <= NumTempPumps Then
                CustomPumpItem = TempPump(Index)
            End If
        End Get
    End Property
#End Region
#Region "Public Procedures"
	''' <summary>
	''' The grid row's RowData holds an index into ValidDBPumps, and the value returned is that
	''' entry's IconRotation. Rows outside 0 to Rows-1 return 0.
	''' </summary>
	Public Function GetTempIndexFromValidRow(ByRef RowNum As Integer) As Integer
		Dim RowData As Integer
		GetTempIndexFromValidRow = 0
		If RowNum >= 0 And RowNum < CInt(GRD_Pumps.Rows) Then
			RowData = CInt(GRD_Pumps.RowData(RowNum))
			GetTempIndexFromValidRow = ValidDBPumps(RowData).IconRotation
		End If
	End Function
#End Region
#Region "Event Procedures"
	Private Sub BTN_ApplyPumpData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_ApplyPumpData.Click
	End Sub
	Private Sub BTN_Close_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Close.Click
        Dim TmpIndex As Integer
        ' The current directory is put back to OriginalDirectory before the form closes.
        System.Environment.CurrentDirectory = OriginalDirectory
        Me.Close()
	End Sub
	Private Sub BTN_Copy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Copy.Click
		'Copy Summary entries to clipboard
		Err.Clear()
		My.Computer.Clipboard.Clear()
		' The copy uses tab separators, which makes it paste into spreadsheet columns; the
		' clipboard is cleared first.
		My.Computer.Clipboard.SetText(Me.CreateOutdataText(sepTypeEnum.sepTypeTab))
	End Sub
	Private Sub BTN_Default_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Default.Click
		Dim SearchButtonEnabledVisible As Boolean
		Dim KeepLoadFlag As Boolean
		' LoadFlag is held True while the defaults are written and restored afterwards. The old
		' results are then cleared, because they no longer match the criteria.
		KeepLoadFlag = LoadFlag
		LoadFlag = True
		CHK_BEP.CheckState = System.Windows.Forms.CheckState.Checked
        TXT_HeadHigh.Text = ToSTR(DefaultHeadHigh)
		TXT_HeadLow.Text = ToSTR(DefaultHeadLow)
		TXT_BEPHigh.Text = ToSTR(DefaultBEPHigh)
        TXT_BEPLow.Text = ToSTR(DefaultBEPLow)
        OPT_Sort_OPProximity.Checked = True
		LoadFlag = KeepLoadFlag
		Call ClearGrid(True, True)
		With BTN_Search
			SearchButtonEnabledVisible = .Enabled And .Visible
			If SearchButtonEnabledVisible Then .Focus()
		End With
	End Sub
	Private Sub BTN_File_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_File.Click
		Dim ResponseString As String
		Dim LocalFileNumber As Integer
		Dim DialogResult As Windows.Forms.DialogResult
		
		With FORMMDI.CMDialogSave
			.OverwritePrompt = True
			.CheckPathExists = True
			.ShowHelp = True
			.Title = "Save Suggestions As"
			.Filter = "Text (*.txt)|*.txt|Data (*.dat)|*.dat"
			.FilterIndex = 1
			.DefaultExt = ".txt"
			.FileName = "*.txt"
			DialogResult = .ShowDialog
		End With
		If DialogResult = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
		' A nonzero Err.Number left by the dialog is turned into readable text by
		' CMDialogErrorCheck, and nothing is written.
		If Err.Number Then 'Error
			ResponseString = "The following error occurred while saving to file:" & vbCrLf & vbCrLf
			ResponseString = ResponseString & Space(6) & CMDialogErrorCheck(Err.Number)
			MsgBox(ResponseString, MsgBoxStyle.Exclamation, AFTAppName)
			Exit Sub
		End If
		System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
		LocalFileNumber = FreeFile
		FileOpen(LocalFileNumber, FORMMDI.CMDialogSave.FileName, OpenMode.Output)
        ' The file gets the comma-separated form of the same summary that is copied to the
        ' clipboard, written in one PrintLine.
        PrintLine(LocalFileNumber, Me.CreateOutdataText(sepTypeEnum.SepTypeComma))
		FileClose(LocalFileNumber)
		System.Windows.Forms.Cursor.Current = Cursors.Default
	End Sub
	Private Sub BTN_Help_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Help.Click
		Call Get_Help(590) ' = idh_pump_suggest.htm
	End Sub
	''' <summary>
	''' Each file is read line by line and rejoined with CRLF, with no trailing CRLF. So all lines
	''' but the last split on CRLF, and the last line is split into tags. Parsing appends to
	''' AllDBPumpsWithCurve. Its last entry is then added to ValidDBPumps without clearing earlier
	''' ones, so matches build up across files and calls.
	''' </summary>
	Public Sub ProcessFileInfos(ByVal FileInfos() As IO.FileInfo)
        Dim FFNum As Integer
        Dim ListFileName As String = ""
        Dim TotalGOMsg As String = ""
        Dim OneLine As String = ""
        Dim TmpIndex As Integer
        Dim DataFileLine() As String
        Dim NumDataFileLines As Integer


        Me.Cursor = Cursors.WaitCursor
        Try
            Me.Cursor = Cursors.WaitCursor
            For Each FI As IO.FileInfo In FileInfos
                ListFileName = FI.FullName
                FFNum = FreeFile()
                FileOpen(FFNum, ListFileName, OpenMode.Input, , OpenShare.Shared)
                TotalGOMsg = ""
                Do Until EOF(FFNum)
                    OneLine = LineInput(FFNum)
                    If Len(TotalGOMsg) > 0 Then TotalGOMsg = TotalGOMsg & vbCrLf
                    TotalGOMsg = TotalGOMsg & OneLine
                Loop
                FileClose(FFNum)
                IQXReturnString = TotalGOMsg
                CreateStringDataArray(NumDataFileLines, DataFileLine)
                ParseIntelliquipFile(NumDataFileLines, DataFileLine)
                NumValidDBPumps = NumValidDBPumps + 1
                ReDim Preserve ValidDBPumps(NumValidDBPumps)
                ValidDBPumps(NumValidDBPumps) = AllDBPumpsWithCurve(NumDBPumpsWithCurve)
                Try
                    Call DisplayValidPumps()
                Catch ex1 As Exception
                End Try
            Next
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Me.Cursor = Cursors.Default
    End Sub
	Private Sub BTN_Search_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Search.Click
		If EXE_Mode Then On Error Resume Next
        Dim PumpEffBEP As Single
        Dim PumpPressureRise As Single
        Dim BEPHigh As Single
        Dim HeadHigh As Single
        Dim BEPLow As Single
        Dim HeadLow As Single
        Dim TmpIndex As Integer
        Dim CurrentPumpFound As Boolean
        Dim LocalCursor As Cursor = System.Windows.Forms.Cursor.Current

        ' Option 5 of FRM_SourceDB is the internet source. It skips filtering and just redisplays
        ' whatever is already in ValidDBPumps.
        If Not GetOption(FRM_SourceDB, -1) = 5 Then
            LocalCursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            For TmpIndex = NumValidDBPumps To 1 Step -1
                ValidDBPumps(TmpIndex) = Nothing
            Next TmpIndex
            ValidDBPumps = Nothing
            NumValidDBPumps = 0
            ' With no candidate curves the handler returns before the grid refresh and before the
            ' no-match message.
            If NumDBPumpsWithCurve = 0 Then
                System.Windows.Forms.Cursor.Current = LocalCursor
                Exit Sub
            End If
            ' The percent boxes become fractions. An exact "100" is widened to 1.000001 or
            ' 0.999999 so that a curve matching exactly still passes despite Single rounding.
            If TXT_HeadHigh.Text = "100" Then
                HeadHigh = 1.000001
            Else
                HeadHigh = CSingle(TXT_HeadHigh.Text, False, False) / 100
            End If
            If TXT_HeadLow.Text = "100" Then
                HeadLow = 0.999999
            Else
                HeadLow = CSingle(TXT_HeadLow.Text, False, False) / 100
            End If
            If CHK_BEP.CheckState = System.Windows.Forms.CheckState.Checked Then
                If TXT_BEPHigh.Text = "100" Then
                    BEPHigh = 1.000001
                Else
                    BEPHigh = CSingle(TXT_BEPHigh.Text, False, False) / 100
                End If
                If TXT_BEPLow.Text = "100" Then
                    BEPLow = 0.999999
                Else
                    BEPLow = CSingle(TXT_BEPLow.Text, False, False) / 100
                End If
            End If
            ' Example: bounds of 110 and 90 with an operating rise of 50 psid accept pump rises
            ' from 45 to 55 psid.
            For TmpIndex = 1 To NumDBPumpsWithCurve
                CurrentPumpFound = True
                PumpPressureRise = GetPumpRisePSID(AllDBPumpsWithCurve(TmpIndex))
                If PumpPressureRise > HeadHigh * OperatingPressurePSID Or PumpPressureRise < HeadLow * OperatingPressurePSID Then
                    CurrentPumpFound = False
                End If
                If CurrentPumpFound = True And CHK_BEP.CheckState = System.Windows.Forms.CheckState.Checked Then
                    PumpEffBEP = GetPumpBEP_CFS(AllDBPumpsWithCurve(TmpIndex))
                    ' This test checks the operating flow against the pump's best-efficiency flow.
                    ' Example: bounds of 110 and 90 with a BEP flow of 2 ft3/s accept operating
                    ' flows from 1.8 to 2.2 ft3/s. BEPHigh and BEPLow are only read when CHK_BEP
                    ' is checked.
                    If OperatingFlowCFS > BEPHigh * PumpEffBEP Or OperatingFlowCFS < BEPLow * PumpEffBEP Then
                        CurrentPumpFound = False
                    End If
                End If
                'If the source is internet always show all pumps
                If GetOption(FRM_SourceDB, -1) = 5 Then CurrentPumpFound = True
                If CurrentPumpFound = True Then
                    NumValidDBPumps = NumValidDBPumps + 1
                    ReDim Preserve ValidDBPumps(NumValidDBPumps)
                    ValidDBPumps(NumValidDBPumps) = AllDBPumpsWithCurve(TmpIndex)
                End If
            Next TmpIndex
        End If
        Call DisplayValidPumps()
        System.Windows.Forms.Cursor.Current = LocalCursor
        ' The no-match message is suppressed while LoadFlag is set.
        If Not LoadFlag And NumValidDBPumps = 0 Then
            MsgBox("Could not find any compressor/fans that meet the criteria.", MsgBoxStyle.Information, AFTAppName)
        End If
    End Sub
    Private Sub BTN_ShowPump_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_ShowPump.Click
	End Sub
    ''' <summary>
    ''' The configuration flag wins. Otherwise efficiency data exists when the raw data set has
    ''' valid points in Y series 3, and a missing raw data set counts as no data.
    ''' </summary>
    Public Function EffDataExists(ByRef LocalConfig1 As CPumpConfiguration, ByRef RawDataObj1 As CRawDataSet) As Boolean
        If EXE_Mode Then On Error Resume Next

        If LocalConfig1.EfficiencyDataExists Then
            EffDataExists = True
        ElseIf RawDataObj1 Is Nothing Then
            EffDataExists = False
        Else
            With RawDataObj1
                If .NumValidYDataPoints(3) > 0 Then
                    EffDataExists = True
                Else
                    EffDataExists = False
                End If
            End With
        End If
    End Function
    ''' <summary>
    ''' Same rule as EffDataExists, but for NPSH, which uses Y series 2; errors here are not
    ''' suppressed.
    ''' </summary>
    Public Function NPSHDataExists(ByRef LocalConfig1 As CPumpConfiguration, ByRef RawDataObj1 As CRawDataSet) As Boolean
        If LocalConfig1.NPSHDataExists Then
            NPSHDataExists = True
        ElseIf RawDataObj1 Is Nothing Then
            NPSHDataExists = False
        Else
            With RawDataObj1
                If .NumValidYDataPoints(2) > 0 Then
                    NPSHDataExists = True
                Else
                    NPSHDataExists = False
                End If
            End With
        End If
    End Function
	Private Sub CHK_BEP_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CHK_BEP.CheckStateChanged
		Dim SearchButtonEnabledVisible As Boolean
		
        ' The BEP inputs are enabled only while the box is checked, and checking it also reloads
        ' their defaults. The grid is cleared and the search button flashes to show that results
        ' must be recomputed.
        EnableControlsInContainer(Me, FRM_BEP, (CHK_BEP.CheckState = System.Windows.Forms.CheckState.Checked), False, True)
		If CHK_BEP.CheckState = System.Windows.Forms.CheckState.Checked Then
			TXT_BEPHigh.Text = ToSTR(DefaultBEPHigh)
			TXT_BEPLow.Text = ToSTR(DefaultBEPLow)
		End If
		Call ClearGrid(True, True)
		With BTN_Search
			SearchButtonEnabledVisible = .Enabled And .Visible
			If SearchButtonEnabledVisible Then
				.Focus()
				Call ButtonFlash(True)
			End If
		End With
	End Sub
	Private Sub CHK_NPSH_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CHK_NPSH.CheckStateChanged
		Dim SearchButtonEnabledVisible As Boolean
		
        ' Works like the BEP checkbox but without the button flash.
        EnableControlsInContainer(Me, FRM_NPSH, CHK_NPSH.CheckState = System.Windows.Forms.CheckState.Checked, False, True)
        If CHK_NPSH.CheckState = System.Windows.Forms.CheckState.Checked Then TXT_NPSHLow.Text = ToSTR(DefaultNPSHLow)
		Call ClearGrid(True, True)
		With BTN_Search
			SearchButtonEnabledVisible = .Enabled And .Visible
			If SearchButtonEnabledVisible Then .Focus()
		End With
	End Sub
	Private Sub CMB_BasisPump_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_BasisPump.SelectedIndexChanged
        Dim VariableString As String
        Dim IndexOfSelectedItem As Integer
        Dim FoundItem As Integer
        Dim TmpIndex As Integer
        Dim WorkingValues(MaxJctIndex) As Double
        Dim VarArray(1) As Double
        Dim PipeIndex As Integer
        Dim PressureString As String
        Dim ElementNumArray(1) As Integer
        Dim TempValue As Double
        Dim TString As String

        ' The operating values are reset first, so a blank selection leaves the pressure at -1 and
        ' the flow and density at 0.
        OperatingPressurePSID = -1
        OperatingFlowCFS = 0
        OperatingDensity = 0

        ' AFTListSelectedValue is the junction index, and 0, including no selection, means no
        ' basis.
        If CMB_BasisPump.SelectedIndex >= 0 Then IndexOfSelectedItem = CMB_BasisPump.AFTListSelectedValue

        If IndexOfSelectedItem = 0 Then
            Exit Sub
        Else
            VariableString = "psid"
            Call GetJctOutputVars(WorkingValues, 6, VariableString, IndexOfSelectedItem, True, -1, False, 3)
            ' The junction pressure output in psid is stored with its sign reversed.
            OperatingPressurePSID = -WorkingValues(IndexOfSelectedItem)
            VariableString = "ft3/sec"
            ElementNumArray(1) = IndexOfSelectedItem
            Call GetPumpSumOutputVars(1, ElementNumArray, VarArray, pumpsumOutputEnum.pumpsumVolumeFlow, VariableString, 1, False, True, -1, False)
            OperatingFlowCFS = VarArray(1)
            ' Density comes from the static density, at index 2, of the junction's first connected
            ' pipe; the sign of the pipe index is dropped.
            PipeIndex = System.Math.Abs(JctObj(IndexOfSelectedItem).PipeIndex(1))
            VariableString = "lbm/ft3"
            OperatingDensity = PipeObj(PipeIndex).OutputRhoStatic(2)
            'Set Head Label
            PressureString = COMPDATA.ParameterData.PreferredUnits(11)
            TempValue = ConvertPressure(OperatingPressurePSID, "psid", PressureString, -1)
            LBL_OperatingHead.Text = FormattedNumber(TempValue, TempValue, TempValue, COMPDATA.OutputData.Digits) & " " & PressureString
            'Set Flow Label
            TString = COMPDATA.ParameterData.PreferredUnits(4)
            TempValue = OperatingFlowCFS * Convert_From_CFS(TString)
            LBL_OperatingFlow.Text = FormattedNumber(TempValue, TempValue, TempValue, COMPDATA.OutputData.Digits) & " " & TString
            'Append Mass Flow
            TString = COMPDATA.ParameterData.PreferredUnits(5)
            ' The mass flow is the volumetric flow times the density, then converted from lbm/s.
            ' For example, 2 ft3/s times 0.075 lbm/ft3 gives 0.15 lbm/s.
            TempValue = OperatingFlowCFS * OperatingDensity * Convert_from_lbm_s(TString)
            LBL_OperatingFlow.Text = LBL_OperatingFlow.Text & ", " & FormattedNumber(TempValue, TempValue, TempValue, COMPDATA.OutputData.Digits) & " " & TString
            'Clear all entries in the grid
            Call ClearGrid(True, True)
            With BTN_Search
                If .Enabled And .Visible Then
                    .Focus()
                    Call ButtonFlash(True)
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Tag stores the last accepted database index as text, with "-1" meaning none. Cancelling
    ''' restores the previous selection. If that raises this event again, the equal-value check
    ''' returns at once, leaving the pumps intact.
    ''' </summary>
    Private Sub CMB_InternetDatabase_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_InternetDatabase.SelectedIndexChanged
        If EXE_Mode Then On Error Resume Next
        Dim MsgBoxReturn As Integer
        Dim MsgBoxString As String
        With CMB_InternetDatabase
            If .AFTListSelectedValue < 0 Then
                .Tag = "-1"
                Exit Sub
            End If
            If .AFTListSelectedValue = CInteger(CStr(.Tag), False) Then Exit Sub
            If Not CMB_InternetDatabase.AFTListSelectedValue = CInteger(CStr(.Tag), False) And NumValidDBPumps > 0 And CInteger(CStr(.Tag), False) >= 0 Then
                MsgBoxString = "All displayed pumps will from " & InternetDatabaseTextFromIndex(CInteger(CStr(.Tag), False)) & " be erased if you change databases. Continue to change databases?"
                MsgBoxReturn = MsgBox(MsgBoxString, MsgBoxStyle.Question + MsgBoxStyle.OkCancel, AFTAppName)
                ' 2 is the Cancel result of an OK/Cancel MsgBox.
                If MsgBoxReturn = 2 Then
                    .SelectedIndex = CMB_InternetDatabase.AFTListGetIndex(CInteger(CStr(.Tag), False))
                    Exit Sub
                End If
            End If
        End With
        ' Once a switch is accepted, every loaded pump and the grid are cleared before the new
        ' index is saved in Tag.
        Call ClearAllFormPumps()
        Call ClearGrid(True, True)
        With CMB_InternetDatabase
            If .SelectedIndex >= 0 Then
                .Tag = ToSTR(CMB_InternetDatabase.AFTListSelectedValue)
            Else
                .Tag = "-1"
            End If
        End With
    End Sub
	Private Sub PumpSuggestForm_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
		With GRD_Pumps
			If .Enabled And .Visible Then .Focus()
		End With
	End Sub
    Private Sub PumpSuggestForm_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.DoubleClick
		' Outside EXE_Mode, a double-click on the form selects the internet source option.
		If Not EXE_Mode Then OPT_SourceDBType_Internet.Checked = True
    End Sub
#End Region
End Class
