' Imports pump curves from a text file in Intelliquip's tagged layout, and switches the form
' between its pump sources. ParseIntelliquipFile first reads the model, impeller size and speed.
' It then reads the head, efficiency and NPSH curves and converts them from the import units to
' the preferred units. It appends the result as a new TempPump entry and copies that entry to the
' database pump copies. The source radio-button handlers share RecentDatabase, a code for the
' current source (0 available external, 1 all connected, 2 local user, 3 other, 4 all available, 5
' Internet); each handler checks it on entry and sets it only at its end, after clearing the grid
' and rebuilding or disabling controls.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Friend Class PumpSuggestForm
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' A pump is added only when the file holds a head curve; the efficiency and NPSH curves are
	''' optional and are stored only when found.
	''' </summary>
	Private Sub ParseIntelliquipFile(ByRef NumDataFileLines As Integer, ByRef DataFileLine() As String)
		
		Dim PumpModel As String
		Dim PumpImpellerSize As String
		Dim PumpSpeed As String
		Dim HeadCurveConst(4) As Double
		Dim EfficiencyCurveConst(4) As Double
		Dim NPSHCurveConst(4) As Double
		Dim HeadCurveFound As Boolean
		Dim EfficiencyCurveFound As Boolean
		Dim NPSHCurveFound As Boolean
		Dim NumHeadCurvePoints As Integer
		Dim NumEfficiencyCurvePoints As Integer
		Dim NumNPSHCurvePoints As Integer
		Dim HeadCurveQ() As Single
		Dim HeadCurveH() As Single
		Dim EfficiencyCurveQ() As Single
		Dim EfficiencyCurveEff() As Single
		Dim NPSHCurveQ() As Single
		Dim NPSHCurveNPSH() As Single
		Dim HeadCurveCoeff1_found As Boolean
		Dim EfficiencyCurveCoeff1_found As Boolean
		Dim NPSHCurveCoeff1_found As Boolean
		Dim j As Integer
		Dim HeadConversion As Double
		Dim FlowConversion As Double
		
		'Get the pump data from the Intelliquip file
		ParseIntelliquipPumpData(NumDataFileLines, DataFileLine, PumpModel, PumpImpellerSize, PumpSpeed)
		
		'Get the conversion factors for the alternate user input units chosen for import file
		HeadConversion = UNITS.GetConversionFactor(0, DefaultIQHeadUnits, COMPDATA.ParameterData.PreferredUnits(0))
		' Parameter index 0 is head and 4 is volumetric flow, the same slots of PreferredUnits
		' used for the units set below; each factor multiplies a value in the import unit to give
		' the preferred unit, as the point loops show.
		FlowConversion = UNITS.GetConversionFactor(4, DefaultIQVolFlowUnits, COMPDATA.ParameterData.PreferredUnits(4))
		
		'Get the head vs. flow curve data from the Intelliquip file
		ParseIntelliquipCurveData(NumDataFileLines, DataFileLine, HeadCurveName, HeadCurveConst, HeadCurveQ, HeadCurveH, NumHeadCurvePoints, HeadCurveCoeff1_found, HeadCurveFound)
		' Without a head curve no pump is created, so NumTempPumps and TempPump are left
		' unchanged.
		If Not HeadCurveFound Then Exit Sub
		
		'Convert units found in the Intelliquip file to RENVEVIA Fathom standard units
		'Constants and RPM were scaled to a linear/linear scale during parsing, so unscale them per Fathom rules
		For j = 0 To 4
			' For H = sum c_j Q^j, with H' = H*Hc and Q' = Q*F, substitution gives c_j' =
			' c_j*Hc/F^j; for example Hc = 1, F = 2 and c_2 = 4 give c_2' = 4/4 = 1.
			HeadCurveConst(j) = HeadCurveConst(j) * (HeadConversion / FlowConversion ^ j)
		Next j
		'RPM scales by the flow conversion linearly... we don't need to scale RPM
		'data points need conversion for their linear/linear scaling vs. RENVEVIA Fathom units
		For j = 0 To NumHeadCurvePoints - 1
			HeadCurveQ(j) = HeadCurveQ(j) * FlowConversion
			HeadCurveH(j) = HeadCurveH(j) * HeadConversion
		Next j
		
		'Get the efficiency vs. flow curve data from the Intelliquip file
		ParseIntelliquipCurveData(NumDataFileLines, DataFileLine, EfficiencyCurveName, EfficiencyCurveConst, EfficiencyCurveQ, EfficiencyCurveEff, NumEfficiencyCurvePoints, EfficiencyCurveCoeff1_found, EfficiencyCurveFound)
		If EfficiencyCurveFound Then
			'Convert units found in the Intelliquip file to RENVEVIA Fathom standard units
			'Constants were scaled to a linear/linear scale during parsing, so unscale them per Fathom rules
			For j = 0 To 4
				' Efficiency stays a percentage, so only the flow factor applies: c_j' = c_j/F^j,
				' and with F = 2 a c_1 of 10 becomes 5.
				EfficiencyCurveConst(j) = EfficiencyCurveConst(j) / FlowConversion ^ j
			Next j
			'data points need conversion for their linear/linear scaling vs. RENVEVIA Fathom units
			For j = 0 To NumEfficiencyCurvePoints - 1
				EfficiencyCurveQ(j) = EfficiencyCurveQ(j) * FlowConversion
			Next j
		End If
		
		'Get the NPSH vs. flow curve data from the Intelliquip file
		ParseIntelliquipCurveData(NumDataFileLines, DataFileLine, NPSHCurveName, NPSHCurveConst, NPSHCurveQ, NPSHCurveNPSH, NumNPSHCurvePoints, NPSHCurveCoeff1_found, NPSHCurveFound)
		If NPSHCurveFound Then
			'Convert units found in the Intelliquip file to RENVEVIA Fathom standard units
			'Constants were scaled to a linear/linear scale during parsing, so unscale them per Fathom rules
			For j = 0 To 4
				' NPSH is a head quantity, so its constants and points are scaled exactly like the
				' head curve.
				NPSHCurveConst(j) = NPSHCurveConst(j) * (HeadConversion / FlowConversion ^ j)
			Next j
			'data points need conversion for their linear/linear scaling vs. RENVEVIA Fathom units
			For j = 0 To NumNPSHCurvePoints - 1
				NPSHCurveQ(j) = NPSHCurveQ(j) * FlowConversion
				NPSHCurveNPSH(j) = NPSHCurveNPSH(j) * HeadConversion
			Next j
		End If
		
		'Add the new pump to the Source Pump temp array
		NumTempPumps = NumTempPumps + 1
		' TempPump is used from index 1 upward; ReDim Preserve grows it by one slot per import and
		' keeps the pumps imported earlier.
		ReDim Preserve TempPump(NumTempPumps)
		TempPump(NumTempPumps) = New CCustomJct
		TempPump(NumTempPumps).JctType = GlobalJctType.TypeIQPump
		TempPump(NumTempPumps).InitializeJctType()
		TempPump(NumTempPumps).InitializeRawDataSet()
		' Three Y groups hold head, NPSH and efficiency; they match the group numbers 2 and 3
		' passed to AddXYData and the three YUnits set below.
		TempPump(NumTempPumps)(1).ResetNumYGroups(3)
		' The key joins the IQ prefix with the running count, so it stays distinct for each import
		' as long as NumTempPumps only grows.
		TempPump(NumTempPumps)(1).RefKey = "IQ" & ToSTR(NumTempPumps)
		TempPump(NumTempPumps).CustomName = PumpModel
		
		With TempPump(NumTempPumps)(1)
			' Each curve is added with its own point count. The NPSH and efficiency curves are
			' added only when found in the file.
			'Set the head vs. flow curve data
			For j = 0 To NumHeadCurvePoints - 1
				' The head points are added without a group argument, unlike the NPSH points
				' (group 2) and the efficiency points (group 3).
				.AddXYData(HeadCurveQ(j), HeadCurveH(j))
			Next j
			If NPSHCurveFound Then
				For j = 0 To NumNPSHCurvePoints - 1
					.AddXYData(NPSHCurveQ(j), NPSHCurveNPSH(j), 2)
				Next j
			End If
			If EfficiencyCurveFound Then
				For j = 0 To NumEfficiencyCurvePoints - 1
					.AddXYData(EfficiencyCurveQ(j), EfficiencyCurveEff(j), 3)
				Next j
			End If
			' Head and NPSH share the preferred head units because both were converted with the
			' same head factor; efficiency was never converted and stays in percent.
			.XUnits = COMPDATA.ParameterData.PreferredUnits(4)
			.YUnits(1) = COMPDATA.ParameterData.PreferredUnits(0)
			.YUnits(2) = COMPDATA.ParameterData.PreferredUnits(0)
			.YUnits(3) = "Percent"
		End With
		
		With TempPump(NumTempPumps).InternalJctObj
			'Set the pump object parameters
			.PumpType = PumpTypeEnum.PumpTypeCurve
			' The pump is reset to one configuration, which is made current before PumpConfig(1)
			' is filled in.
			.ClearConfigs()
			.AddPumpConfig()
			.CurrentConfig = 1
			.PressureType = PressureTypeEnum.TYPE_HGL
			.FlowType = FlowTypeEnum.TYPE_VOLFLOW
			.PowerType = PowerTypeEnum.TYPE_EFFICIENCY
			.PressureUnits = COMPDATA.ParameterData.PreferredUnits(0)
			.FlowUnits = COMPDATA.ParameterData.PreferredUnits(4)
			.PowerUnits = "Percent"
			
			'Set the pump configuration parameters
			With .PumpConfig(1)
				' Five-constant polynomials (orders 0 to 4) are used only when none of the three
				' curves set its Coeff1 flag; if any curve did, all three curves switch to XY
				' interpolation of the imported points. In the polynomial case, a curve missing
				' from the file gets whatever its constant array holds.
				If Not HeadCurveCoeff1_found And Not EfficiencyCurveCoeff1_found And Not NPSHCurveCoeff1_found Then
					.CurveFitType = curvefittypeEnums.curvefittypePolynomial
					.NPSHCurveFitType = curvefittypeEnums.curvefittypePolynomial
					.EffCurveFitType = curvefittypeEnums.curvefittypePolynomial
					.NumCurveFitConsts = 5
					.NumNPSHCurveFitConsts = 5
					.NumEffCurveFitConsts = 5
					For j = 0 To 4
						.CurveFitConstant(j) = HeadCurveConst(j)
						.NPSHCurveFitConstant(j) = NPSHCurveConst(j)
						.EffCurveFitConstant(j) = EfficiencyCurveConst(j)
					Next j
				Else
					.CurveFitType = curvefittypeEnums.curvefittypeXYInterpolation
					.NPSHCurveFitType = curvefittypeEnums.curvefittypeXYInterpolation
					.EffCurveFitType = curvefittypeEnums.curvefittypeXYInterpolation
				End If
				' Speed is stored as read, with no unit conversion.
				.RPM = CSingle(PumpSpeed)
				' The file gives the impeller size in mm. It is converted to the preferred length
				' units (parameter 10), formatted through FormattedNumber, and read back as a
				' Single, so the stored diameter carries that formatting's rounding.
				PumpImpellerSize = FormattedNumber(CSingle(PumpImpellerSize) * GetConversionFactor(10, "mm", COMPDATA.ParameterData.PreferredUnits(10)), 3, 3)
				.ImpellerDia = CSingle(PumpImpellerSize)
				.ImpellerDiaUnits = COMPDATA.ParameterData.PreferredUnits(10)
				' The graph limit is taken from the data set after all the curves above were added
				' to it.
				.MaxGraphX = TempPump(NumTempPumps)(1).GetMaxXValue
			End With
		End With
		
		'Copy the custom pump data from the Source Pump array to the master pump array database copies for later processing
		CopyCustomDataToAllDBPumps(TempPump(NumTempPumps), NumTempPumps)
	End Sub
	
	
	''' <summary>
	''' Scans the lines for three tagged values of the form &lt;Tag&gt;value&lt;/Tag&gt; and returns
	''' each one as a string through its ByRef argument; a tag that never appears leaves its
	''' argument as the caller passed it.
	''' </summary>
	Private Sub ParseIntelliquipPumpData(ByRef NumDataFileLines As Integer, ByRef DataFileLine() As String, ByRef PumpModel As String, ByRef PumpImpellerSize As String, ByRef PumpSpeed As String)
		
		Dim i As Integer
		Dim sKeyWordBeg As Integer
		Dim sKeyWordEnd As Integer
		Dim s As String
		Dim sKeyWord As String
		Dim PumpModelFound As Boolean
		Dim PumpImpellerSizeFound As Boolean
		Dim PumpSpeedFound As Boolean
		
		For i = 1 To NumDataFileLines
			s = DataFileLine(i)
			sKeyWordBeg = InStr(s, "<")
			sKeyWordEnd = InStr(s, ">") + 1
			' The keyword runs from the first < through the first >, brackets included: for
			' <Speed>1750</Speed>, Beg = 1, the > is at 7, End = 8, and Mid(s, 1, 7) gives
			' <Speed>, which is the text compared to the headings below.
			sKeyWord = Mid(s, sKeyWordBeg, sKeyWordEnd - sKeyWordBeg)
			
			If sKeyWord = PumpModelHeading Then
				sKeyWordBeg = sKeyWordEnd
				sKeyWordEnd = GetPosOfNthCharacter(s, "<", 2)
				' The value runs from just after the > up to the position GetPosOfNthCharacter
				' returns for the second <; continuing the example, Beg = 8 and that position is
				' 12, so Mid(s, 8, 4) gives 1750.
				sKeyWord = Mid(s, sKeyWordBeg, sKeyWordEnd - sKeyWordBeg)
				'Do any decimal separator filtering for international settings
				PumpModel = sKeyWord
				PumpModel = CDecimalRead(PumpModel)
				PumpModelFound = True
			ElseIf sKeyWord = PumpImpellerSizeHeading Then
				sKeyWordBeg = sKeyWordEnd
				sKeyWordEnd = GetPosOfNthCharacter(s, "<", 2)
				sKeyWord = Mid(s, sKeyWordBeg, sKeyWordEnd - sKeyWordBeg)
				'Do any decimal separator filtering for international settings
				PumpImpellerSize = sKeyWord
				PumpImpellerSize = CDecimalRead(PumpImpellerSize)
				PumpImpellerSizeFound = True
			ElseIf sKeyWord = PumpSpeedHeading Then
				sKeyWordBeg = sKeyWordEnd
				sKeyWordEnd = GetPosOfNthCharacter(s, "<", 2)
				sKeyWord = Mid(s, sKeyWordBeg, sKeyWordEnd - sKeyWordBeg)
				'Do any decimal separator filtering for international settings
				PumpSpeed = sKeyWord
				PumpSpeed = CDecimalRead(PumpSpeed)
				PumpSpeedFound = True
			End If
			
			' Scanning stops once all three values are found; until then a repeated tag overwrites
			' the value read earlier.
			If PumpModelFound And PumpImpellerSizeFound And PumpSpeedFound Then Exit For
		Next i
	End Sub
	
	''' <summary>
	''' Fills the Internet database combo between BindStart and BindEnd with its single entry, index
	''' 1, and selects the first item.
	''' </summary>
	Private Sub LoadInternetPumpList()
		
		Dim i As Integer
		
		With CMB_InternetDatabase
			.BindStart()
			For i = 1 To 1
				.AFTListAdd(InternetDatabaseTextFromIndex(i), i)
			Next i
			.BindEnd()
			.SelectedIndex = 0
		End With
	End Sub
	
	''' <summary>
	''' Maps a combo index to its display text; any index other than 1 yields an empty string.
	''' </summary>
	Private Function InternetDatabaseTextFromIndex(ByRef Index As Integer) As String
		
		Dim DatabaseText As String = ""
		
		Select Case Index
			Case 1
				DatabaseText = "Intelliquip"
		End Select
		
		Return DatabaseText
	End Function
	
	Private Sub OPT_Sort_Alphabetically_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_Sort_Alphabetically.CheckedChanged
		' Re-sorting is skipped while LoadFlag is set, so option changes made during loading don't
		' redisplay the list; the two sort handlers below follow the same rule.
		If Not LoadFlag Then DisplayValidPumps()
	End Sub
	
	Private Sub OPT_Sort_BEPProximity_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_Sort_BEPProximity.CheckedChanged
		If Not LoadFlag Then DisplayValidPumps()
	End Sub
	
	Private Sub OPT_Sort_OPProximity_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_Sort_OPProximity.CheckedChanged
		If Not LoadFlag Then DisplayValidPumps()
	End Sub
	
	Private Sub OPT_SourceDBType_AllAvailable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_SourceDBType_AllAvailable.CheckedChanged
		
		Dim Response As Integer
		Dim Msg As String
		
		' In EXE_Mode, errors in this handler are ignored and execution goes on with the next
		' statement.
		If EXE_Mode Then On Error Resume Next
		
		' The handler returns at once when this source is already current; because RecentDatabase
		' is set only at the end, a repeated event for the same source does nothing.
		If RecentDatabase = 4 Then Exit Sub
		
		' Leaving the Internet source while pumps are listed needs confirmation. On Cancel the
		' Internet option is re-checked, and its handler returns at once because RecentDatabase is
		' still 5; this handler then stops before changing anything.
		If RecentDatabase = 5 And NumValidDBPumps > 0 Then
			Msg = "All displayed Internet pumps will be erased if you change databases. Continue to change databases?"
			Response = MsgBox(Msg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, AFTAppName)
			If Response = MsgBoxResult.Cancel Then
				OPT_SourceDBType_Internet.Checked = True
				Exit Sub
			End If
		End If
		
		BTN_SelectSourceDB.Enabled = False
		LBL_SourceDBFileNameHeader.Enabled = True
		LBL_SourceDBTitleHeader.Enabled = True
		Me.ClearGrid(True, True)
		' DoEvents lets the cleared grid repaint before the longer rebuild of the pump array.
		Application.DoEvents()
		ClearSourceDBInfo()
		LBL_SourceDBFileNameHeader.Enabled = False
		LBL_SourceDBTitleHeader.Enabled = False
		' The pump array is rebuilt from the newly chosen source before the criteria controls are
		' re-enabled, so Search works on the new pumps.
		BuildAllPumpArray()
		EnableControlsInContainer(Me, FRM_Criteria, True, True, True)
		
		' Focus and the flash go to Search, since this source needs no file choice before
		' searching.
		With BTN_Search
			If .Enabled And .Visible Then
				.Focus()
				Me.ButtonFlash(True)
			End If
		End With
		
		RecentDatabase = 4
	End Sub
	
	Private Sub OPT_SourceDBType_AllConnected_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_SourceDBType_AllConnected.CheckedChanged
		
		Dim Response As Integer
		Dim Msg As String
		
		If EXE_Mode Then On Error Resume Next
		
		If RecentDatabase = 1 Then Exit Sub
		
		If RecentDatabase = 5 And NumValidDBPumps > 0 Then
			Msg = "All displayed Internet pumps will be erased if you change databases. Continue to change databases?"
			Response = MsgBox(Msg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, AFTAppName)
			If Response = MsgBoxResult.Cancel Then
				OPT_SourceDBType_Internet.Checked = True
				Exit Sub
			End If
		End If
		
		BTN_SelectSourceDB.Enabled = False
		LBL_SourceDBFileNameHeader.Enabled = True
		LBL_SourceDBTitleHeader.Enabled = True
		Me.ClearGrid(True, True)
		Application.DoEvents()
		ClearSourceDBInfo()
		LBL_SourceDBFileNameHeader.Enabled = False
		LBL_SourceDBTitleHeader.Enabled = False
		BuildAllPumpArray()
		EnableControlsInContainer(Me, FRM_Criteria, True, True, True)
		
		With BTN_Search
			If .Enabled And .Visible Then
				.Focus()
				Me.ButtonFlash(True)
			End If
		End With
		
		RecentDatabase = 1
	End Sub
	
	Private Sub OPT_SourceDBType_AvailableExternal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_SourceDBType_AvailableExternal.CheckedChanged
		
		Dim Response As Integer
		Dim Msg As String
		
		If EXE_Mode Then On Error Resume Next
		
		If RecentDatabase = 0 Then Exit Sub
		
		If RecentDatabase = 5 And NumValidDBPumps > 0 Then
			Msg = "All displayed Internet pumps will be erased if you change databases. Continue to change databases?"
			Response = MsgBox(Msg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, AFTAppName)
			If Response = MsgBoxResult.Cancel Then
				OPT_SourceDBType_Internet.Checked = True
				Exit Sub
			End If
		End If
		
		BTN_SelectSourceDB.Enabled = False
		LBL_SourceDBFileNameHeader.Enabled = True
		LBL_SourceDBTitleHeader.Enabled = True
		Me.ClearGrid(True, True)
		Application.DoEvents()
		EnableControlsInContainer(Me, FRM_Criteria, True, True, True)
		' This source needs a database file chosen first, so the select button is enabled, Search
		' is disabled, and focus and the flash go to the select button.
		BTN_SelectSourceDB.Enabled = True
		ClearSourceDBInfo()
		BTN_Search.Enabled = False
		
		With BTN_SelectSourceDB
			If .Enabled And .Visible Then
				.Focus()
				Me.ButtonFlash(True)
			End If
		End With
		
		RecentDatabase = 0
	End Sub
	
	Private Sub OPT_SourceDBType_Internet_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_SourceDBType_Internet.CheckedChanged
		
		Dim Response As Integer
		Dim Msg As String
		
		If EXE_Mode Then On Error Resume Next
		
		' The confirmation block below can't run here, because the guard has already returned when
		' RecentDatabase is 5.
		If RecentDatabase = 5 Then Exit Sub
		
		If RecentDatabase = 5 And NumValidDBPumps > 0 Then
			Msg = "All displayed Internet pumps will be erased if you change databases. Continue to change databases?"
			Response = MsgBox(Msg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, AFTAppName)
			If Response = MsgBoxResult.Cancel Then
				OPT_SourceDBType_Internet.Checked = True
				Exit Sub
			End If
		End If
		
		BTN_SelectSourceDB.Enabled = False
		LBL_SourceDBFileNameHeader.Enabled = True
		LBL_SourceDBTitleHeader.Enabled = True
		Me.ClearGrid(True, True)
		Application.DoEvents()
		' The Internet source replaces the form's pump list, so the list is emptied and
		' EnableControlsInContainer is called with False, False instead of the True, True the
		' other handlers pass.
		ClearAllFormPumps()
		EnableControlsInContainer(Me, FRM_Criteria, False, False, True)
		ClearSourceDBInfo()
		LBL_SourceDBFileNameHeader.Enabled = False
		LBL_SourceDBTitleHeader.Enabled = False
		' Only the Internet database combo is re-enabled, and it is then filled with its entries.
		CMB_InternetDatabase.Enabled = True
		LoadInternetPumpList()
		
		With BTN_Search
			' Search is enabled directly and focused with no flash, because the Internet search
			' needs no database file.
			.Enabled = True
			If .Enabled And .Visible Then .Focus()
		End With
		
		RecentDatabase = 5
	End Sub
	
	Private Sub OPT_SourceDBType_LocalUserDB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_SourceDBType_LocalUserDB.CheckedChanged
		
		Dim Response As Integer
		Dim Msg As String
		
		If EXE_Mode Then On Error Resume Next
		
		If RecentDatabase = 2 Then Exit Sub
		
		If RecentDatabase = 5 And NumValidDBPumps > 0 Then
			Msg = "All displayed Internet pumps will be erased if you change databases. Continue to change databases?"
			Response = MsgBox(Msg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, AFTAppName)
			If Response = MsgBoxResult.Cancel Then
				OPT_SourceDBType_Internet.Checked = True
				Exit Sub
			End If
		End If
		
		BTN_SelectSourceDB.Enabled = False
		LBL_SourceDBFileNameHeader.Enabled = True
		LBL_SourceDBTitleHeader.Enabled = True
		Me.ClearGrid(True, True)
		Application.DoEvents()
		ClearSourceDBInfo()
		' Database slot 2 serves as the local user database: its file name (trimmed by
		' TrimFileName with limit 100) and its description fill the labels. SourceDBNum is set to
		' 2 before LoadSourceDBInfo and BuildAllPumpArray run.
		LBL_SourceDBFileName.Text = TrimFileName(EngDBFilename(2), 100)
		LBL_SourceDBTitle.Text = EngDBDescription(2)
		SourceDBNum = 2
		LoadSourceDBInfo()
		BuildAllPumpArray()
		EnableControlsInContainer(Me, FRM_Criteria, True, True, True)
		
		With BTN_Search
			If .Enabled And .Visible Then
				.Focus()
				Me.ButtonFlash(True)
			End If
		End With
		
		RecentDatabase = 2
	End Sub
	
	Private Sub OPT_SourceDBType_Other_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_SourceDBType_Other.CheckedChanged
		
		Dim Response As Integer
		Dim Msg As String
		
		If EXE_Mode Then On Error Resume Next
		
		If RecentDatabase = 3 Then Exit Sub
		
		If RecentDatabase = 5 And NumValidDBPumps > 0 Then
			Msg = "All displayed Internet pumps will be erased if you change databases. Continue to change databases?"
			Response = MsgBox(Msg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, AFTAppName)
			If Response = MsgBoxResult.Cancel Then
				OPT_SourceDBType_Internet.Checked = True
				Exit Sub
			End If
		End If
		
		BTN_SelectSourceDB.Enabled = False
		LBL_SourceDBFileNameHeader.Enabled = True
		LBL_SourceDBTitleHeader.Enabled = True
		Me.ClearGrid(True, True)
		Application.DoEvents()
		' As with the external option, a file must be chosen first, so Search stays disabled;
		' unlike that handler, the criteria controls are enabled after ClearSourceDBInfo rather
		' than before it.
		BTN_SelectSourceDB.Enabled = True
		ClearSourceDBInfo()
		BTN_Search.Enabled = False
		EnableControlsInContainer(Me, FRM_Criteria, True, True, True)
		
		With BTN_SelectSourceDB
			If .Enabled And .Visible Then
				.Focus()
				Me.ButtonFlash(True)
			End If
		End With
		
		RecentDatabase = 3
	End Sub
	
End Class
