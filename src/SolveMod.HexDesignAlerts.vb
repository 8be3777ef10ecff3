Option Compare Text
#Region "Imports"
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
#End Region

Partial Friend Module SolveMod

#Region "Global Variable Declarations"

    '             ======================
    '             DECLARE SHARED ROUTINE
    '             ======================
    'Solution routines

#End Region

#Region "DispHexDesignAlerts"

    ' ********************************************************************************************
    ' Procedure: DispHexDesignAlerts
    '
    '    Purpose: Checks for design alerts set for the exchanger and
    '             prints a warning message if an alert is exceeded or
    '             reached

    'NOTE: For exchanger current input variables, flags the summary table output cell

    '   Inputs: SetupOutput - True to write the alert statements to the warning list
    '           TimeStep - time step to read the output values for

    '   Calls: FillJctArray
    '          GetDAIndexFromSetID
    '          GetCalcOutputParamIDFromAlertParam
    '          GetHexSumOutputVars
    '          GetHexOutputVarsTimeRangeSingleHex
    '          FindMaxMinLimitInArrayD
    '          AddBlankLineIfNeeded
    '          SetGridCellColor
    '          SetGridCellColorInvert

    ' *******************************************************************************************
    Private Sub DispHexDesignAlerts(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

        '============================
        'DEFINE VARIABLES, CONSTANTS
        '============================
        'Define variables
        Dim vj As Integer 'Vessel index
        Dim vjIndex(MaxJctIndex) As Integer 'Array of vessels to find alerts for
        Dim numvj As Integer 'Total number of vessels to list summary info for
        Dim DAIndex As Integer 'Design alerts array index
        Dim DAOutputParamID As Integer 'Parameter identification number
        Dim DAThisParamID As MaxMinEnum 'Minimum or maximum alert
        Dim DAThisGridRow As Integer 'column in summary grid
        Dim hx As Integer 'Current index
        Dim i As Integer 'Index variable
        Dim dat As Integer 'Index variable
        Dim dof As Integer 'Index variable
        Dim numdof As Integer 'Number of output parameters for the alert parameter
        Dim numdofTemp As Integer
        Dim summarynum As Integer
        Dim DALineSet As Boolean 'True if already has a design alert on this line
        Dim TempStringA As String 'Temporary string variable
        Dim TempStringB As String 'Temporary string variable
        Dim DAString As String 'Temporary string variable
        Dim Sigfig As Integer 'Number of significant figures to display
        Dim StreamSide As Integer 'Upstream or downstream output parameter
        Dim hsIndex As Integer
        Dim InVar2Value As Double
        Dim OutVar2Value As Double
        Dim TimeIndexDummy As Integer
        Dim aa As Integer
        Dim InvarTimeValue As Double
        Dim hvChange As Boolean
        Dim InvarChanged As Boolean
        Dim mvChanged As Boolean
        Dim mChangeString As String
        Dim StartPos As Integer
        Dim hsCount As Integer
        Dim flag As Boolean
        Dim HxArray(1) As Double
        Dim DataElemOutputArray() As Double
        Dim DimArray() As Integer
        Dim TextUpstream As String
        Dim TextDownstream As String
        Dim VaporFlag As Boolean
        Dim FlowFlag As Boolean
        Dim CODEFlagText As String
        Dim CODEFlagRstrText As String

        'Get text once so it is not looked up for every junction
        TextUpstream = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Upstream", "", "", "", "")
        TextDownstream = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Downstream", "", "", "", "")
        CODEFlagText = ""
        ' This stays True until the first alert line is written, so the header appears at most
        ' once per call.
        flag = True

        'Create an array of object pointers for those objects which have alerts
        FillJctArray(ObjSelectEnum.ObjSelectAll, vjIndex, numvj, True, -1, 15)
        'Exit the sub if there are no jcts in the specified view
        If numvj = 0 Then Exit Sub

        StartPos = 0
        'Open data slices for the time range, if not already open
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH And TransientSolverError = SolverErrorEnum.NO_ERRORS Then
            ' The open here and the close after the loops use the same condition, so the file is
            ' only closed when it was opened.
            TransOutFile.OpenFile(False, -1, False)
        End If

        'Create an array of exchanger alert data
        For vj = 1 To numvj
            'Set the variable for current exchanger index
            hx = vjIndex(vj)
            'Create the output value array
            If JctObj(hx).NumDesignAlerts > 0 Then ReDim DataElemOutputArray(hx)

            ' Each entry of the exchanger is a design alert set ID, which is turned into an index
            ' into DesignAlertMgr.
            For dat = 1 To JctObj(hx).NumDesignAlerts
                'Store index to current design alert set
                DAIndex = DesignAlertMgr.GetDAIndexFromSetID(JctObj(hx)(dat))

                'Evaluate design alerts for exchanger summary data
                If DesignAlertMgr.DesignAlertSet(DAIndex).DASetObjType = objtypesEnum.objtypeHexSummary Then
                    For i = 1 To DesignAlertMgr.DesignAlertSet(DAIndex).NumDesignAlertParams

                        ' This is reset for each alert parameter, and the dof loop skips an output
                        ' while it is 0. A parameter with no mapped output then reports nothing.
                        DAOutputParamID = 0
                        'Set value for number of significant figures to use for numerical output
                        Sigfig = 0
                        FlowFlag = False
                        VaporFlag = False

                        With DesignAlertMgr.DesignAlertSet(DAIndex).DesignAlertParam(i)
                            DAThisParamID = .MinMax
                            mvChanged = False
                            DALineSet = False

                            'Get the number of output parameters for the alert parameter
                            DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(objtypesEnum.objtypeHexSummary, .Parameter, 0, DAThisParamID, numdof, DAOutputParamID, StreamSide, Sigfig)
                            'Step through each exchanger output parameter
                            For dof = 1 To numdof
                                ' The first call, with dof 0, only returns how many outputs the
                                ' alert maps to. This call fetches the output ID, stream side and
                                ' significant figures for one of them. Its count goes to
                                ' numdofTemp, so the loop bound set by the first call stays fixed.
                                DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(objtypesEnum.objtypeHexSummary, .Parameter, dof, DAThisParamID, numdofTemp, DAOutputParamID, StreamSide, Sigfig)

                                'Get label string for output header
                                Select Case StreamSide
                                    ' A stream side of 1 or 2 adds an upstream or downstream label
                                    ' to the message. Any other side adds CODEFlagText, which is
                                    ' empty.
                                    Case 1
                                        CODEFlagRstrText = TextUpstream
                                    Case 2
                                        CODEFlagRstrText = TextDownstream
                                    Case Else
                                        CODEFlagRstrText = CODEFlagText
                                End Select

                                If DAOutputParamID <> 0 And mvChanged = False Then
                                    ' The alert's own units are handed to the output lookups
                                    ' below.
                                    mChangeString = .Units
                                    'Check if data is beyond design alert; if it is,
                                    'add to summary output statements
                                    Select Case FORMMDI.AnalysisType

                                        Case analysisTypeEnum.analysisTypeSteady, analysisTypeEnum.analysisTypeTransientWH

                                            'Get outvar values
                                            If DAOutputParamID >= 0 Then
                                                ReDim DimArray(1)
                                                DimArray(1) = hx
                                                GetHexSumOutputVars(1, DimArray, DataElemOutputArray, DAOutputParamID, mChangeString, 1, True, TimeStep, False)
                                            End If

                                            ' A steady run has one value, so it serves as both the
                                            ' time-step value and the range extremes tested by the
                                            ' message checks below.
                                            InvarTimeValue = DataElemOutputArray(1)
                                            InVar2Value = InvarTimeValue
                                            OutVar2Value = InvarTimeValue

                                        Case analysisTypeEnum.analysisTypeTransientXTS

                                            'Get outvar values
                                            If SetupOutput = True Then
                                                ' With SetupOutput, the exchanger's values over the
                                                ' time range are read into HxArray, and hsIndex
                                                ' returns their count.
                                                GetHexOutputVarsTimeRangeSingleHex(HxArray, hsIndex, DAOutputParamID, mChangeString, hx, True)

                                                'Get the values and times for exceedance time columns
                                                Select Case DAThisParamID
                                                    ' A minimum alert stores its extreme in OutVar2Value
                                                    ' and its time text in TempStringB. A maximum alert
                                                    ' uses InVar2Value and TempStringA. The message
                                                    ' branches below read the matching pair.
                                                    Case MaxMinEnum.MinFlag
                                                        'Time at which minimum value occurs
                                                        FindMaxMinLimitInArrayD(HxArray, hsIndex, 0, MaxMinEnum.MinFlag, OutVar2Value, TimeIndexDummy, 1, TempStringB, True, .Value)
                                                    Case MaxMinEnum.MaxFlag
                                                        'Time at which maximum value occurs
                                                        FindMaxMinLimitInArrayD(HxArray, hsIndex, 0, MaxMinEnum.MaxFlag, InVar2Value, TimeIndexDummy, 1, TempStringA, True, .Value)
                                                End Select
                                            End If

                                            'Get outvar value
                                            ReDim DimArray(1)
                                            DimArray(1) = hx
                                            ' The highlight uses the value at TimeStep, while the
                                            ' warning text uses the extreme over the whole time
                                            ' range found above. A cell can therefore stay
                                            ' unhighlighted for a breach that is still reported in
                                            ' the list.
                                            GetHexSumOutputVars(1, DimArray, DataElemOutputArray, DAOutputParamID, mChangeString, 1, True, TimeStep, True)
                                            InvarTimeValue = DataElemOutputArray(1)

                                    End Select
                                    hvChange = False
                                    'Check if data is beyond design alert
                                    Select Case DAThisParamID
                                        Case MaxMinEnum.MinFlag
                                            ' Values at or below GetSpecialOutputFlags(0, True)
                                            ' are never treated as a breach, for either a minimum
                                            ' or a maximum alert.
                                            If (InvarTimeValue < .Value) And (InvarTimeValue > GetSpecialOutputFlags(0, True)) Then
                                                hvChange = True
                                            End If
                                        Case MaxMinEnum.MaxFlag
                                            If (InvarTimeValue > .Value) And (InvarTimeValue > GetSpecialOutputFlags(0, True)) Then
                                                hvChange = True
                                            End If
                                    End Select
                                    'If there is an alert condition, display it to the Warning File
                                    If SetupOutput Then
                                        InvarChanged = False
                                        Select Case DAThisParamID
                                            Case MaxMinEnum.MinFlag
                                                If (OutVar2Value < .Value) And (OutVar2Value > GetSpecialOutputFlags(0, True)) Then
                                                    ' Under this analysis type the message carries a
                                                    ' steady-state prefix and names the junction by
                                                    ' number and name. Otherwise it shows only the
                                                    ' junction number.
                                                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                                                        ' .Parameter indexes HexSumOutputParams, so a
                                                        ' negative value leaves the message text unset.
                                                        If .Parameter >= 0 Then
                                                            'EXAMPLE: Outlet vapor quality is below the minimum design alert of 0.18 lb/lb dry at HX_1 [1]
                                                            DAString = LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Steady-State xxxx Is below the minimum design alert of yyyy at Junction zzzz", StripAvg(HexSumOutputParams(.Parameter).OutputCtrlName), ToSTR(.Value) & " " & .Units, JctObj(hx).NumberAndName(False, 1, True), "")
                                                        End If
                                                    Else
                                                        If .Parameter >= 0 Then
                                                            DAString = LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "xxxx Is below the minimum design alert of yyyy at Junction zzzz", StripAvg(HexSumOutputParams(.Parameter).OutputCtrlName), ToSTR(.Value) & " " & .Units, ToSTR(JctObj(hx).Number), "")
                                                        End If
                                                    End If
                                                    ' The stream-side label is appended after the
                                                    ' language string is built.
                                                    DAString = DAString & CODEFlagRstrText
                                                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                        ' Adds the time of the extreme, in the output time
                                                        ' units, in parentheses. For example, " (12.5 sec)".
                                                        DAString = DAString & " " & AddParen(TempStringB & " " & OutputData.TimeFormat, False)
                                                    End If
                                                    InvarChanged = True
                                                End If
                                            Case MaxMinEnum.MaxFlag
                                                ' The maximum message tests InVar2Value and the
                                                ' minimum message tests OutVar2Value. For a
                                                ' transient run these are the range extremes, and
                                                ' for a steady run both equal the single value.
                                                If InVar2Value > .Value And InVar2Value > GetSpecialOutputFlags(0, True) Then
                                                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                                                        If .Parameter >= 0 Then
                                                            'EXAMPLE: Outlet vapor quality is above the maximum design alert of 0.25 lb/lb dry at HX_1 [1]
                                                            DAString = LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "Steady-State xxxx is above the maximum design alert of yyyy at Junction zzzz", StripAvg(HexSumOutputParams(.Parameter).OutputCtrlName), ToSTR(.Value) & " " & .Units, JctObj(hx).NumberAndName(False, 1, True), "")
                                                        End If
                                                    Else
                                                        If .Parameter >= 0 Then
                                                            DAString = LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_CHECKS, "xxxx is above the maximum design alert of yyyy at Junction zzzz", StripAvg(HexSumOutputParams(.Parameter).OutputCtrlName), ToSTR(.Value) & " " & .Units, ToSTR(JctObj(hx).Number), "")
                                                        End If
                                                    End If
                                                    DAString = DAString & CODEFlagRstrText
                                                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                        DAString = DAString & " " & AddParen(TempStringA & " " & OutputData.TimeFormat, False)
                                                    End If
                                                    InvarChanged = True
                                                End If
                                        End Select
                                        If InvarChanged = True And DALineSet = False Then
                                            With FORMOutput.LST_GeneralWarnings
                                                ' The header line and the summary grid ColData(0)
                                                ' mark are written once per call, before the first
                                                ' alert line. Later alerts only add their own line.
                                                If flag = True Then
                                                    FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex).ColData(0) = 1
                                                    AddBlankLineIfNeeded(FORMOutput.LST_GeneralWarnings)
                                                    .Items.Add("===== " & LanguageObj.GetLangString(LangGroupEnum.langgroupCONSTRAINTS, "Heat Exchanger Design Alerts", "", "", "", "") & " =====")
                                                    flag = False
                                                End If
                                                .Items.Add(DAString)
                                                ' Any alert line raises the output warning level to
                                                ' 3 and records that design alerts exist.
                                                FORMOutput.WarningLevel = 3
                                                FORMOutput.DesignAlertsExist = True
                                            End With
                                        End If
                                    End If

                                    'Save hx as an alert location
                                    If hvChange And mvChanged = False Then
                                        ' Highlighting applies only to exchangers shown in the
                                        ' output. Their grid row is the one whose RowData equals
                                        ' hx. Row 0 is skipped, and hsCount stays 0 when no row
                                        ' matches, so nothing is colored.
                                        If JctObj(hx).ShowInOutput <> 0 Then
                                            If DAOutputParamID >= 0 Then
                                                hsCount = 0
                                                For aa = 1 To (FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex).Rows - 1)
                                                    If FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex).RowData(aa) = hx Then 'found right hx
                                                        hsCount = aa
                                                        Exit For
                                                    End If
                                                Next aa
                                                'find right column for summary param
                                                If hsCount > 0 Then
                                                    ' Each display-order entry whose ParamID equals the
                                                    ' output ID has its column colored. StartPos is 0
                                                    ' here, so the grid column is used as stored.
                                                    For summarynum = 1 To OutputData.NumHexSumParamsUsed
                                                        If OutputData.DisplayOrderHexSum(summarynum).ParamID = DAOutputParamID Then
                                                            DAThisGridRow = OutputData.DisplayOrderHexSum(summarynum).GridColumn + StartPos
                                                            ' In reverse-color mode the cell gets the alert
                                                            ' background and its text is inverted. Otherwise
                                                            ' only the background is set.
                                                            If OutputData.DesignAlertReverseColors = True Then
                                                                SetGridCellColor(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex), OutputData.DesignAlertBackColor, hsCount, DAThisGridRow)
                                                                SetGridCellColorInvert(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex), True, hsCount, DAThisGridRow)
                                                            Else
                                                                SetGridCellColor(FORMOutput.GRDLST_Summary(OutputForm.summarygridEnum.summarygridHex), OutputData.DesignAlertBackColor, hsCount, DAThisGridRow)

                                                            End If
                                                        End If
                                                    Next summarynum
                                                End If
                                            End If
                                        End If
                                    End If
                                End If 'If DAOutputParamID <> 0
                            Next dof
                        End With
                    Next i
                End If
            Next dat
        Next vj
        'Close output file if working in Watchlist mode
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH And TransientSolverError = SolverErrorEnum.NO_ERRORS Then TransOutFile.CloseFile(False)


    End Sub

#End Region

End Module
