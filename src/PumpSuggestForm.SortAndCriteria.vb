#Region "Imports"

Imports System.Drawing.Graphics
Imports System.Math
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports RENVEVIAEngLib

#End Region

Partial Friend Class PumpSuggestForm
    Inherits System.Windows.Forms.Form

#Region "Vars"
    'Global Temp. Star schematic objects, so they can be deleted when the form is unloaded

#End Region

#Region "Methods"
    Private Sub SortPumpObjects()

        'Lists of Numbers/Names to be sorted.
        Dim MetricIndex() As Integer
        Dim NameIndex() As Integer
        Dim PumpSortMetric() As Single
        Dim PointIndex As Integer
        Dim PumpSortName() As String

        'Sort type selected by the user.
        Dim PumpType As PumpSortEnum

        ' All these arrays are 1-based. Slot 0 is allocated but never used, so each holds
        ' NumValidDBPumps + 1 elements. With no valid pumps the loops do nothing and
        ' SortedPumpIndex keeps only slot 0.
        ReDim PumpSortMetric(NumValidDBPumps)
        ReDim PumpSortName(NumValidDBPumps)
        ReDim MetricIndex(NumValidDBPumps)
        ReDim NameIndex(NumValidDBPumps)
        ReDim SortedPumpIndex(NumValidDBPumps)

        ' In EXE_Mode any runtime error is skipped and execution continues, so the cursor restore
        ' at the end still runs.
        If EXE_Mode Then On Error Resume Next
        Dim SaveCursor As Cursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        PumpType = CType(CommonControls.GetOption(FRM_Sort, -1), PumpSortEnum)

        'Load the indicies and the sorting names/numbers.
        For PointIndex = 1 To NumValidDBPumps

            ' Both index arrays start as 1..N and are handed to the sort helpers alongside the
            ' keys. The order the helpers leave them in is what SortedPumpIndex receives.
            MetricIndex(PointIndex) = PointIndex            'Index for 1 through the number of points
            NameIndex(PointIndex) = PointIndex              'Index for 1 through the number of points
            Select Case PumpType
                Case PumpSortEnum.PumpSortAlphabet
                    PumpSortName(PointIndex) = ValidDBPumps(PointIndex).CustomName    'Sort name

                Case PumpSortEnum.PumpSortPressure
                    ' The pressure metric is pump rise over operating pressure, folded so it never
                    ' exceeds 1 for positive values. For example, 80/100 and 125/100 both give
                    ' 0.8, and 1 means an exact match. A zero operating pressure does not throw in
                    ' Single arithmetic; it gives Infinity, which the fold turns into 0.
                    PumpSortMetric(PointIndex) = _
                        (GetPumpRisePSID(ValidDBPumps(PointIndex))) / (OperatingPressurePSID)       'Sorting Metric
                    If PumpSortMetric(PointIndex) > 1 Then PumpSortMetric(PointIndex) = 1 / PumpSortMetric(PointIndex)

                Case PumpSortEnum.PumpSortBEP
                    ' The BEP metric is operating flow over the pump's best-efficiency flow,
                    ' folded the same way. For example, 2 cfs against a 2.5 cfs BEP gives 0.8, and
                    ' against a 1.6 cfs BEP gives 1/1.25 = 0.8.
                    PumpSortMetric(PointIndex) = OperatingFlowCFS / (GetPumpBEP_CFS(ValidDBPumps(PointIndex)))       'Sorting Metric
                    If PumpSortMetric(PointIndex) > 1 Then PumpSortMetric(PointIndex) = 1 / PumpSortMetric(PointIndex)

                ' Any other sort option fills no keys, and SortedPumpIndex is left all zeros
                ' below.
                Case Else

            End Select
        Next

        'Sort the pump names/metrics.
        Select Case PumpType
            Case PumpSortEnum.PumpSortAlphabet
                Sort_String_Array_With_LongData(PumpSortName, NameIndex, NumValidDBPumps)
            Case PumpSortEnum.PumpSortPressure, PumpSortEnum.PumpSortBEP
                SortSingleArrayWithIntegerAscending(PumpSortMetric, MetricIndex, NumValidDBPumps)
        End Select

        'Set the sort index array from the indicies available.
        For PointIndex = 1 To NumValidDBPumps

            'Reverse sort order for decreasing lists.
            Select Case PumpType
                Case PumpSortEnum.PumpSortAlphabet
                    ' SortedPumpIndex(k) is a position in ValidDBPumps, not in
                    ' AllDBPumpsWithCurve.
                    SortedPumpIndex(PointIndex) = NameIndex(PointIndex)
                Case PumpSortEnum.PumpSortPressure, PumpSortEnum.PumpSortBEP
                    SortedPumpIndex(PointIndex) = MetricIndex(PointIndex)
                Case Else
            End Select

        Next PointIndex
        System.Windows.Forms.Cursor.Current = SaveCursor

    End Sub


    Private Sub SelectInitialBasisPump()

        '***************************************************************************
        'Purpose: When user opens form, select first row found in Summary grid
        '         that is a pump object as the basis pump.  This matches the
        '         functionailty of the Pump Curve features.

        Dim HEnum As Integer
        Dim ListIndex As Integer
        Dim PumpTag As Integer
        Dim PumpString As String

        'We have to have at least two pump objects to fill the combo box
        If CMB_BasisPump.AFTList.Count = 0 Then  'No pumps on schematic
            Exit Sub

        ElseIf CMB_BasisPump.AFTList.Count = 1 Then   'Only one pump, so it is by default the basis pump.
            CMB_BasisPump.SelectedIndex = 0       'Select it.
            Exit Sub

        End If

        With FORMOutput.GRDLST_Summary(1)
            ' Row 0 is the header row of the summary grid, so only Row > 0 means a data row is
            ' selected.
            If .Row > 0 Then        'Get the pump tag from the selected row (if any)
                PumpString = .TextMatrix(.Row, 0)
                PumpTag = CommonNumbers.CInteger(PumpString, False)
                HEnum = JctIndexFromTag(PumpTag)    'Index in the Hash arrays
                ListIndex = CMB_BasisPump.AFTListGetIndex(HEnum)
                'If a pump is currently selected in one of the pump grids (ListIndex > 0), then
                'Show it on the form.  Otherwise, set the form to the first pump in the list.
                If ListIndex > 0 Then
                    CMB_BasisPump.SelectedIndex = ListIndex
                Else
                    CMB_BasisPump.SelectedIndex = 0
                End If

            Else    'Row = 0, Nothing is selected in the summary tab, so we will use the first pump on schem.
                CMB_BasisPump.SelectedIndex = 0
            End If
        End With

    End Sub


    Private Sub ClearGrid(Optional ByRef ReSizeGrid As Boolean = True, Optional ByRef DeleteAllRows As Boolean = True)

        ' Skipped while the form is loading, so TextChanged events raised during initialization
        ' leave the grid alone.
        If LoadFlag Then Exit Sub

        With GRD_Pumps
            .Clear()                    'Clear all values
            ' Row 0 stays as the header, and its captions are written again below.
            If DeleteAllRows Then .Rows = 1                 'Delete rows
            .set_TextMatrix(0, 1, "Compressor/Fan Name")
            .set_TextMatrix(0, 2, "RPM")
            .set_TextMatrix(0, 3, "Impeller Diameter")
            .set_TextMatrix(0, 4, "Pressure" & vbCrLf & CommonStrings.AddParen(COMPDATA.ParameterData.PreferredUnits(11), False))
            .set_TextMatrix(0, 5, "BEP" & vbCrLf & CommonStrings.AddParen(COMPDATA.ParameterData.PreferredUnits(4), False))
            .set_TextMatrix(0, 6, "BEP" & vbCrLf & CommonStrings.AddParen(COMPDATA.ParameterData.PreferredUnits(5), False))
            .set_TextMatrix(0, 7, "Percent of BEP")
            Dim Cycle As Integer
            For Cycle = 0 To .Cols - 1
                .set_FixedAlignment(Cycle, AlignmentSettings.flexAlignCenterTop)
                If Cycle = 0 Then
                    .set_ColAlignment(Cycle, AlignmentSettings.flexAlignCenterCenter)
                ElseIf Cycle = 1 Then
                    .set_ColAlignment(Cycle, AlignmentSettings.flexAlignLeftCenter)
                Else
                    .set_ColAlignment(Cycle, AlignmentSettings.flexAlignRightCenter)
                End If
            Next

            'Autosize the grid
            If ReSizeGrid Then .AutoSize(1, .Cols - 1, False, 300)
            .Refresh()

        End With

        'Reset all of the labels.
        LBL_Database.Text = "Database:"
        LBL_DatabaseFile.Text = "Database Filename:"

        'Enable the Search Button and disable the Pump Show button
        BTN_Search.Enabled = True
        BTN_ShowPump.Enabled = False

    End Sub

    Private Sub ParseIntelliquipCurveData(ByRef NumDataFileLines As Integer, ByRef DataFileLine() As String, ByRef curvetype As String, ByRef CurveConstants() As Double, ByRef XPoints() As Single, ByRef YPoints() As Single, ByRef NumberOfPoints As Integer, ByRef InterpolateCurve As Boolean, ByRef CurveDataFound As Boolean)

        Dim i As Integer
        Dim CharPos1 As Integer
        Dim CharPos2 As Integer
        Dim TempString As String
        Dim DataString As String
        Dim MaxNumPoints As Integer
        Dim DuplicateFirstPoint As Integer
        Dim Cycle As Integer

        DuplicateFirstPoint = -1

        'Initialize number of points used in the curve and the interpolate flag
        NumberOfPoints = 0
        InterpolateCurve = True

        'If we don't find a curve between two datapoints will use the default curve of zero
        CurveDataFound = False

        'There is a limit of 100 points in the curve, will dimension the array and dynamically increase it if needed
        'We actually default to 101 so we make room for the potential second point
        MaxNumPoints = 100
        ' These arrays are 0-based, so 0..100 gives 101 slots. Points are stored at NumberOfPoints
        ' - 1.
        ReDim XPoints(MaxNumPoints)
        ReDim YPoints(MaxNumPoints)

        'Loop through data in the array
        For i = 1 To NumDataFileLines
            TempString = DataFileLine(i)
            'Find the starting character position (<)
            CharPos1 = InStr(TempString, "<")
            'Find the ending character position (=)
            CharPos2 = InStr(TempString, "=") + 1
            If CharPos2 = 1 Then CharPos2 = InStr(TempString, ">") + 1
            'Find the characters just before characters we are interested in
            'Grab the actual interesting string
            DataString = Mid(TempString, CharPos1, CharPos2 - CharPos1)
            DataString = CDecimalRead(DataString)

            'Parse based on the string we found
            If DataString = CurveTypeHeading Then
                'This data has curve data maybe.  We first need to verify that we are looking at the current curve type.
                'We may have varaible speed and constant speed data
                'Set the number of points to zero a new type of curve has been found
                NumberOfPoints = 0

                'Grab the curve type as a string
                CharPos1 = GetPosOfNthCharacter(TempString, """", 1) + 1
                ' The curve type name is the text between the first and second double quote on the
                ' line.
                CharPos2 = GetPosOfNthCharacter(TempString, """", 2)
                DataString = Mid(TempString, CharPos1, CharPos2 - CharPos1)
                'Will verify that we are using the "curve type" that we are searching for
                Select Case DataString
                    Case curvetype
                        ' Once set, CurveDataFound stays True for the rest of the loop.
                        CurveDataFound = True
                End Select

            ElseIf DataString = CurveSectionHeading And CurveDataFound = True Then
                'This line has an indicator for the curve constants being non-zero.
                'The curve constants will follow if non-zero.  We only look at one line after this line, no need to search farther
                'If curve constants were found it means we can't interpolate
                If DuplicateFirstPoint = 0 Then
                    DuplicateFirstPoint = DuplicateFirstPoint + 1
                    InterpolateCurve = False
                    For Cycle = 0 To 4          'Get the next five lines
                        i = i + 1
                        TempString = DataFileLine(i)
                        'Find the middle character position of the curve constant
                        CharPos1 = GetPosOfNthCharacter(TempString, ">", 1) + 1
                        'Find the ending character of the curve constant
                        CharPos2 = GetPosOfNthCharacter(TempString, "<", 2)
                        DataString = Mid(TempString, CharPos1, CharPos2 - CharPos1)
                        CurveConstants(Cycle) = CDecimalRead(DataString)        'Translate the constant to a double
                    Next
                Else
                    'Constant is zero - will interpolate
                    'Will assume interpolation at 0,0 is necessary
                    InterpolateCurve = True
                    'Reset the data values to zero in case they were used before
                    For Cycle = 0 To 4          'Get the next five lines
                        CurveConstants(Cycle) = 0
                    Next

                End If

            ElseIf DataString = PointDataHeading And CurveDataFound = True Then
                NumberOfPoints = NumberOfPoints + 1
                'Check to see if we need to increase the array size
                'We will increase it by 100 at a time
                If NumberOfPoints > MaxNumPoints Then
                    MaxNumPoints = MaxNumPoints + 100
                    'Dynamically increase the array memory without destroying data
                    ReDim Preserve XPoints(MaxNumPoints)
                    ReDim Preserve YPoints(MaxNumPoints)

                End If

                'Get the X value
                i = i + 1
                TempString = DataFileLine(i)
                'Find the middle character position of the curve constant
                CharPos1 = GetPosOfNthCharacter(TempString, ">", 1) + 1
                'Find the ending character of the curve constant
                CharPos2 = GetPosOfNthCharacter(TempString, "<", 2)
                DataString = Mid(TempString, CharPos1, CharPos2 - CharPos1)
                XPoints(NumberOfPoints - 1) = CDecimalRead(DataString)        'Translate the constant to a single

                'Get the Y value
                i = i + 1
                TempString = DataFileLine(i)
                'Find the middle character position of the curve constant
                CharPos1 = GetPosOfNthCharacter(TempString, ">", 1) + 1
                'Find the ending character of the curve constant
                CharPos2 = GetPosOfNthCharacter(TempString, "<", 2)
                DataString = Mid(TempString, CharPos1, CharPos2 - CharPos1)
                YPoints(NumberOfPoints - 1) = CDecimalRead(DataString)        'Translate the constant to a single

            ElseIf DataString = EndPointsHeading And CurveDataFound = True Then
                'Exit this block if at the end of points string.  We only use the first interpolation and constants
                'strings in the file.
                Exit For

            End If
        Next i

        'An extra check to make sure the array isin't too big
        If NumberOfPoints > 0 Then
            ReDim Preserve XPoints(NumberOfPoints - 1)
            ReDim Preserve YPoints(NumberOfPoints - 1)
        End If

    End Sub


    Private Sub TIM_ButtonFlash_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TIM_ButtonFlash.Tick
        With BTN_Search
            ' While the button is hidden or disabled, or the form is loading, ticks do nothing and
            ' the timer keeps running.
            If .Visible And .Enabled And LoadFlag = False Then
                ' NumFlashes counts only the turns to FlashColor, so each flash takes two ticks.
                ' With NumFlashes = 3 the button toggles for six ticks, and the seventh tick stops
                ' the timer and restores the colour.
                If ButtonFlashCount < GeneralPref.NumFlashes Then
                    If .BackColor = SystemColors.Control Then
                        ButtonFlashCount = ButtonFlashCount + 1
                        .BackColor = FlashColor
                    Else
                        .BackColor = SystemColors.Control
                    End If
                Else
                    ButtonFlashCount = 0
                    TIM_ButtonFlash.Enabled = False
                    .BackColor = SystemColors.Control
                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' Editing any search range discards the current results.
    ''' </summary>
    Private Sub TXT_BEPHigh_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_BEPHigh.TextChanged
        ClearGrid(True)
    End Sub


    Private Sub TXT_BEPLow_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_BEPLow.TextChanged
        ClearGrid(True)
    End Sub


    Private Sub TXT_HeadHigh_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_HeadHigh.TextChanged
        ClearGrid(True)
    End Sub


    Private Sub TXT_HeadLow_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_HeadLow.TextChanged
        ClearGrid(True)
    End Sub


    Private Sub TXT_NPSHLow_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_NPSHLow.TextChanged
        ClearGrid(True)
    End Sub


    Private Sub UpdatePumpFiledata(Optional ByRef Row As Integer = 1)
        '*****************************************************************************************
        'Purpose: Synchronize the pump database data for the label header with the
        '         Pump Selected in the grid control.

        If (Row > 0) Then
            LBL_Database.Text = "Database: "
            LBL_DatabaseFile.Text = ("Database Filename: ")
            LBL_Database.Text = (LBL_Database.Text & GetDatabaseForRow(Row))
            LBL_DatabaseFile.Text = LBL_DatabaseFile.Text & TrimFileName(GetDatabaseFilenameForRow(Row), 120)
            With GRD_Pumps
                ' Extends the selection across all columns so the whole row is highlighted.
                .RowSel = Row : .Col = 0 : .ColSel = .Cols - 1
                .Refresh()
            End With
        Else
            With GRD_Pumps
                .Row = 0 : .RowSel = 0
            End With
        End If

        ' Both buttons are enabled whichever branch ran.
        BTN_ShowPump.Enabled = True
        BTN_ApplyPumpData.Enabled = True

    End Sub


    Private Function CreateOutdataText(ByRef SepType As sepTypeEnum) As String

        Dim i, j As Integer
        Dim SepCharacter As Compatibility.VB6.FixedLengthString
        Dim TempString As String

        'Get the character type
        SepCharacter = New Compatibility.VB6.FixedLengthString(1)
        SepCharacter.Value = GetSepTypeCharacter(SepType)

        'Start with the header data
        TempString = "Suggested Compressors/Fans"
        TempString = TempString & vbCrLf
        'Add basis pump operating data.
        TempString = TempString & vbCrLf & (CMB_BasisPump.Text & " Operating Data:")
        TempString = TempString & vbCrLf & (LBL_OperatingHeadHeader.Text & SepCharacter.Value & LBL_OperatingHead.Text)
        TempString = TempString & vbCrLf & (LBL_OperatingFlowHeader.Text & SepCharacter.Value & LBL_OperatingFlow.Text)
        TempString = TempString & vbCrLf
        TempString = TempString & vbCrLf & "Compressor/Fan Pressure Proximity:"
        TempString = TempString & vbCrLf & (LBL_HeadHigh.Text & SepCharacter.Value & TXT_HeadHigh.Text)
        TempString = TempString & vbCrLf & (LBL_HeadLow.Text & SepCharacter.Value & TXT_HeadLow.Text)
        TempString = TempString & vbCrLf & (LBL_BEPHigh.Text & SepCharacter.Value & TXT_BEPHigh.Text)
        TempString = TempString & vbCrLf & (LBL_BEPLow.Text & SepCharacter.Value & TXT_BEPLow.Text)
        TempString = TempString & vbCrLf

        'Add each pump row to the file being saved.
        'Iterate through rows in grid
        With GRD_Pumps
            For j = 0 To .Rows - 1
                i = 0
                If j = 0 Then 'Add in the value in the header row.
                    ' Header captions contain vbCrLf (see ClearGrid), which would split one header
                    ' row across several lines of the export, so it is stripped here.
                    TempString = TempString & vbCrLf & CommonStrings.Non_vbCrLf_String(.get_TextMatrix(j, i))
                Else
                    TempString = TempString & vbCrLf & .get_TextMatrix(j, i)
                End If

                'Add in the rest of the item in the column.
                For i = 1 To .Cols - 1
                    If j = 0 Then   'Strip out vbcrlf's in the header row.
                        TempString = TempString & SepCharacter.Value & CommonStrings.Non_vbCrLf_String(.get_TextMatrix(j, i))
                    Else            'Just add in the item in the column.
                        TempString = TempString & SepCharacter.Value & .get_TextMatrix(j, i)
                    End If
                Next

                'Since we have two more columns than we show, add in the missing fields
                If j = 0 Then   'Add in the header row for the last two columns
                    TempString = TempString & SepCharacter.Value & SepCharacter.Value
                Else            'Add the db and filename for the last two columns
                    TempString = TempString & SepCharacter.Value & GetDatabaseForRow(j)
                    TempString = TempString & SepCharacter.Value & GetDatabaseFilenameForRow(j)
                End If

            Next j

        End With
        Return TempString
    End Function


    Private Function GetDatabaseForRow(Optional ByRef Row As Integer = 1) As String

        Dim PumpIndex As Integer
        Dim TempString As String

        If Row > 0 Then
            ' RowData, not the row number, gives the pump's position in ValidDBPumps.
            PumpIndex = CInt(GRD_Pumps.get_RowData(Row))      'Short cut to original index into the database pump array
            ' The option numbers must match those in GetDatabaseFilenameForRow. Option 1 uses
            ' IconIndex as a DatabaseObj index and option 4 as an EngDBDescription index;
            ' CopyCustomDataToAllDBPumps fills IconIndex from DBSourceNum.
            Select Case CommonControls.GetOption(FRM_SourceDB, -1)
                Case 0      'Engineering database
                    TempString = EngDBDescription(SourceDBNum)
                Case 1      'Custom Database
                    TempString = DatabaseObj(ValidDBPumps(PumpIndex).IconIndex).Description
                Case 2      'Current schematic
                    TempString = EngDBDescription(2)
                Case 3
                    TempString = TempSourceDBObj.Description
                Case 4
                    TempString = EngDBDescription(ValidDBPumps(PumpIndex).IconIndex)
                Case 5
                    TempString = "Internet"
            End Select

        End If

        ' For row 0 or an unlisted option the result is Nothing, which concatenates as an empty
        ' string.
        GetDatabaseForRow = TempString
    End Function


    Private Function GetDatabaseFilenameForRow(Optional ByRef Row As Integer = 1) As String

        Dim PumpIndex As Integer
        Dim TempString As String

        If Row > 0 Then
            PumpIndex = CInt(GRD_Pumps.get_RowData(Row))      'Short cut to original index into the database pump array
            Select Case CommonControls.GetOption(FRM_SourceDB, -1)
                Case 0      'Engineering database
                    TempString = EngDBFilename(SourceDBNum)
                Case 1      'Custom Database
                    TempString = DatabaseObj(ValidDBPumps(PumpIndex).IconIndex).FileName
                Case 2      'Current schematic
                    TempString = EngDBFilename(2)
                Case 3      'Browsed Database File
                    TempString = TempSourceDBObj.FileName
                Case 4      'Pump Data File
                    TempString = EngDBFilename(ValidDBPumps(PumpIndex).IconIndex)
                Case 5      'Internet
                    TempString = CMB_InternetDatabase.Text
            End Select

        End If

        GetDatabaseFilenameForRow = TempString

    End Function


    ''' <summary>
    ''' Adds one entry to AllDBPumpsWithCurve per configuration of LocalTempPump, each a separate
    ''' copy with its own CurrentConfig. A pump with three configurations yields three sortable
    ''' entries, and a pump with none adds nothing.
    ''' </summary>
    Private Sub CopyCustomDataToAllDBPumps(ByRef LocalTempPump As CCustomJct, ByRef TempIndex As Integer)

        Dim i As Integer
        Dim VirtualPump As CJctCommon

        'Copy temp pump curve to an array of pumps to sort.  When used for internet search,
        'number of configs is updated in configurations script.
        For i = 1 To CInt(LocalTempPump.InternalJctObj.NumConfigs())
            NumDBPumpsWithCurve = NumDBPumpsWithCurve + 1
            ' The array is 1-based and grows by one slot per entry, so it holds
            ' NumDBPumpsWithCurve + 1 elements.
            ReDim Preserve AllDBPumpsWithCurve(NumDBPumpsWithCurve)
            VirtualPump = Nothing
            VirtualPump = New CJctCommon
            VirtualPump.InitializeJctType(17)
            VirtualPump.SetInternalToCustomJct(LocalTempPump)
            'Add name, index into icon array
            AllDBPumpsWithCurve(NumDBPumpsWithCurve) = New CJctCommon
            AllDBPumpsWithCurve(NumDBPumpsWithCurve).InitializeJctType(17)
            AllDBPumpsWithCurve(NumDBPumpsWithCurve).JPump.CopyJctTypeFrom(VirtualPump, 0)        'Copy config data to new variable
            'Set the correct configuration number
            AllDBPumpsWithCurve(NumDBPumpsWithCurve).JPump.CurrentConfig = i        'Set the current config to the configuration one we just added
            AllDBPumpsWithCurve(NumDBPumpsWithCurve).CustomName = LocalTempPump.CustomName          'Set Custom name
            ' IconIndex and IconRotation are reused as storage here. IconIndex keeps the source
            ' database number used by the database lookups, and IconRotation keeps TempIndex into
            ' the temp object array.
            AllDBPumpsWithCurve(NumDBPumpsWithCurve).IconIndex = LocalTempPump.DBSourceNum     'Used for Custom database only!
            AllDBPumpsWithCurve(NumDBPumpsWithCurve).IconRotation = TempIndex   'Store the index into the temp star schematic object array
        Next

        VirtualPump = Nothing

    End Sub

    Private Sub DebugPrintTempPump()

        Dim i As Integer

        For i = 1 To NumTempPumps
        Next

    End Sub

    Private Sub DebugPrintAllDBPumps()

        Dim i As Integer

        For i = 1 To NumDBPumpsWithCurve
        Next

    End Sub


    Private Sub DebugPrintValidPumps()

        Dim i As Integer

        For i = 1 To NumValidDBPumps
        Next

    End Sub

#End Region

End Class
