Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports C1.Win.C1FlexGrid.Classic
Imports AFTLegacyControls.AFTWin
Imports AFTLegacyControls
Partial Friend Class PumpSuggestForm
    Inherits System.Windows.Forms.Form

    'Intended to store the number of pumps in the selected database

    'array to hold CCustomJct objects to hold data from database 

    'I think all DBs are in the format of CDatabaseObject object
    'variables for staging DB

    'standard names for performance curves in staging databases
    'key words for pump data headings from engineering database

    'convert units for engineering databases

    Private Sub BTN_SelectSourceDB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_SelectSourceDB.Click

        Select Case CommonControls.GetOption(FRM_SourceDB, -1) 'determine what type of database is to be selected
            Case 0 'typical engineering databases

                Dim localForm As New DatabaseSelectionForm
                Dim selectedFilename As String
                With localForm
                    .DBLoadType = CDatabaseObject.dbcategoryEnum.dbcategoryEngineering
                    .ShowStaticDBLevel = CDatabaseObject.dbsourcetypeEnum.dbsourcetypeNetwork
                    'load a list created from the actively loaded databases
                    .LoadBDListFromExisting(NumEngDBs, EngDBFilename, EngDBDescription, EngDBSourceType)
                    .BTN_Browse.Visible = False
                    Select Case localForm.ShowDialog(Me)
                        Case Windows.Forms.DialogResult.Cancel
                            Exit Sub
                    End Select
                    selectedFilename = .SelectedDBFilename
                End With 'localForm
                If (selectedFilename = "") Then
                    Exit Sub
                End If
                LBL_SourceDBFileName.Text = CommonFiles.TrimFileName(selectedFilename, 100)
                Dim LocalDBDescription As String
                LocalDBDescription = CUSTOM.GetDBName(selectedFilename, False)
                LBL_SourceDBTitle.Text = LocalDBDescription
                ' GetAvailableDBIndex returns 0 when no description matches, and LoadSourceDBInfo
                ' then leaves the staging object as it was.
                SourceDBNum = GetAvailableDBIndex(LocalDBDescription)
                LoadSourceDBInfo() 'update the database information 

            Case 3 'external database
                'dialog box for selecting external database files
                GlobalMod.FORMMDI.CMDialogOpen.ShowReadOnly = False 'the flag to set read ONLY check box in Microsoft Common Dialog. 
                GlobalMod.FORMMDI.CMDialogOpen.CheckPathExists = True 'the flag to check path exist
                GlobalMod.FORMMDI.CMDialogOpen.ShowHelp = True 'the flag to show help button 
                GlobalMod.FORMMDI.CMDialogOpen.Title = "Select External Database" 'dialog box Title
                GlobalMod.FORMMDI.CMDialogOpen.Filter = "Database (*.dat)|*.dat|All (*.*)|*.*" 'file filters for opening DB from resource manager
                GlobalMod.FORMMDI.CMDialogOpen.FilterIndex = 1 'file filters index for opening DB from resource manager
                GlobalMod.FORMMDI.CMDialogOpen.DefaultExt = "dat" 'set default file extension
                GlobalMod.FORMMDI.CMDialogOpen.FileName = "*.dat" 'set the file name to be opened
                Dim oktocont As DialogResult = GlobalMod.FORMMDI.CMDialogOpen.ShowDialog()
                If oktocont = Windows.Forms.DialogResult.Cancel Then Exit Sub

                Dim localstring As String

                If Err.Number <> 0 Then
                    localstring = "The following error occurred while selecting database:" & vbCrLf & vbCrLf
                    localstring = localstring & Space(6) & WORKMOD.CMDialogErrorCheck(Err.Number)
                    MsgBox(localstring, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, AFTAppName)
                    Exit Sub
                Else
                    'set the local varible to the file to be opened
                    Dim SelectedDBFilename As String
                    SelectedDBFilename = GlobalMod.FORMMDI.CMDialogOpen.FileName 'Filename to be opened
                    LBL_SourceDBFileName.Text = CommonFiles.TrimFileName(SelectedDBFilename, 100) 'shorten filepath string

                    'determine the database description from the header
                    Dim LocalDBDescription As String
                    LocalDBDescription = CUSTOM.GetDBName(SelectedDBFilename, False)
                    LBL_SourceDBTitle.Text = LocalDBDescription

                    ' -1 marks a file outside the staged list; LoadSourceDBInfo exits at once for
                    ' this value, so the staging object is set directly below.
                    SourceDBNum = -1
                    TempSourceDBObj = Nothing
                    Dim LocalDBObj As New CDatabaseObject
                    Dim tempstring As String
                    'setup a dummy CDatabaseObject to hold external database information
                    tempstring = "0" 'this is always 0 for now
                    tempstring = tempstring & "," & LocalDBDescription
                    tempstring = tempstring & "," & CommonStrings.ToSTR(1) 'DBCategory. It is 1 = dbcategoryEngineering
                    tempstring = tempstring & "," & CommonStrings.ToSTR(1) 'DBSourceType. It is 1 dbsourcetypeExternal = 1 
                    tempstring = tempstring & "," & "None" 'original value allDBSections
                    LocalDBObj.ParseDBInfo(tempstring, SelectedDBFilename) 'update to record the database information
                    ' An invalid file clears the labels and exits before the grid is cleared, so
                    ' the previous pump list stays on screen.
                    If LocalDBObj.IsValidDBFile(False) = False Then
                        localstring = "This is not a valid engineering database. It does not contain any database sections."
                        MsgBox(localstring, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, AFTAppName)
                        ClearSourceDBInfo()
                        LocalDBObj = Nothing
                        Exit Sub

                    Else
                        TempSourceDBObj = LocalDBObj 'save this to the staging database
                        LocalDBObj = Nothing
                    End If
                End If
        End Select

        'clear the flex grid of any pump information
        ClearGrid(True, True)
        'load all the database pumps into the valid arrary buy loading a generic data set 
        BuildAllPumpArray()

        'flash 'Find pumps' if it is enabled and visible
        With BTN_Search
            ' Focus and flash only when the button can be used; focusing a hidden or disabled
            ' button would have no effect.
            If .Enabled And .Visible Then
                .Focus()
                ButtonFlash(True)
            End If
        End With 'BTN_Search
    End Sub
    Private Sub LoadSourceDBInfo()
        If EXE_Mode = True Then On Error GoTo ERRORLABEL

        'determine what type of database is being used.
        Select Case SourceDBNum
            ' 0 means no match in the staged list and -1 means an external file that already has
            ' its own staging object; neither is rebuilt here.
            Case -1, 0
                Exit Sub
            Case Is > 0

                TempSourceDBObj = Nothing
                Dim LocalDBObj As New CDatabaseObject
                Dim tempstring As String

                'setup a dummy CDatabaseObject to hold selected database information
                tempstring = "0" 'not used so it can be any value
                ' The staged arrays run from 1, so SourceDBNum must be between 1 and NumEngDBs.
                tempstring = tempstring & "," & EngDBDescription(SourceDBNum)
                tempstring = tempstring & "," & CommonStrings.ToSTR(1)
                tempstring = tempstring & "," & CommonStrings.ToSTR(EngDBSourceType(SourceDBNum))
                tempstring = tempstring & "," & "None" 'allDBSections
                LocalDBObj.ParseDBInfo(tempstring, EngDBFilename(SourceDBNum))
                TempSourceDBObj = Nothing
                TempSourceDBObj = LocalDBObj 'save this to the staging database
                LocalDBObj = Nothing
        End Select 'SourceDBNum

        Exit Sub
ERRORLABEL:
        MsgBox("program error in LoadEngDBInfo " & Err.Description)
    End Sub
    Private Function GetAvailableDBIndex(ByRef DBDescription As String) As Integer
        If EXE_Mode = True Then On Error GoTo ERRORLABEL

        Dim LocalIndex As Integer
        'this function returns the number in the dbsection object
        'that matches the database filename. This index is used to retrieve
        'information from the dbsection object
        For LocalIndex = 1 To NumEngDBs
            If EngDBDescription(LocalIndex) = DBDescription Then
                GetAvailableDBIndex = LocalIndex
                Exit Function
            End If
        Next

        'this return is made if no match is found
        GetAvailableDBIndex = 0
        Exit Function
ERRORLABEL:
        MsgBox("program Error in GetAvailableDBIndex " & Err.Description)
    End Function
    Private Sub PumpSuggestForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        SetFonts(Me)
        ' These values are percentages of operating flow, e.g. head 100 to 125 and BEP 70 to 110.
        DefaultHeadHigh = 125
        DefaultHeadLow = 100
        DefaultBEPHigh = 110
        DefaultBEPLow = 70
        DefaultNPSHLow = 100
        LoadFlag = True
        DefaultIQHeadUnits = "meters"
        DefaultIQVolFlowUnits = "m3/hr"
        HeadCurveName = "headCurveWater"
        EfficiencyCurveName = "efficiencyCurveWater"
        NPSHCurveName = "npshCurveWater"
        PumpModelHeading = "<productSize>"
        PumpImpellerSizeHeading = "<diaRatedRounded>"
        PumpSpeedHeading = "<speedRated>"
        ' This heading has no closing bracket because the curve type attribute value follows it in
        ' the file.
        CurveTypeHeading = "<performanceCurve type="
        CurveSectionHeading = "<section>"
        BeginPointsHeading = "<points>"
        EndPointsHeading = "</points>"
        PointDataHeading = "<point>"

        RecentDatabase = -1 'set to default PumpSource position

        Cursor.Current = Cursors.WaitCursor

        ' The defaults above are set before error trapping begins, so an error there is not caught
        ' by ERRORLABEL.
        If EXE_Mode = True Then On Error GoTo ERRORLABEL
        LoadFlag = True

        OriginalDirectory = CurDir()
        ArrangeForm()
        LoadAvailableDB()
        LoadBasisPumps()
        OPT_Sort_OPProximity.Checked = True 'set default value of "Sort by operating flow proximity"

        BTN_Default_Click(BTN_Default, New System.EventArgs()) 'this needs to come first because it sets the default values for a new project
        SelectInitialBasisPump() 'determine what existing pump, if any, is in the network.
        ' The source option is set only after the defaults and the basis pump, and the search runs
        ' only when a basis pump was found.
        OPT_SourceDBType_AllConnected.Checked = True
        If CMB_BasisPump.SelectedIndex >= 0 Then
            BTN_Search_Click(BTN_Search, New System.EventArgs())
        End If
        ' LoadFlag is cleared before the final display so that the grid is filled as on a normal
        ' refresh.
        LoadFlag = False
        ClearGrid(True, True)
        DisplayValidPumps()

        SizeGridGeneric(GRD_Pumps, 10, 0, False, False)
        Cursor.Current = Cursors.Default
        Exit Sub

ERRORLABEL:
        MsgBox("program error in PumpSuggestForm Load " & Err.Description)

    End Sub
    Private Sub PumpSuggestForm_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Dim localIndex As Integer
        ' Arrays run from 1; index 0 is never filled, so the loops stop at 1.
        For localIndex = NumTempPumps To 1 Step -1
            TempPump(localIndex) = Nothing
        Next localIndex

        'remove the ValidDBPumpObject array
        For localIndex = NumDBPumpsWithCurve To 1 Step -1
            AllDBPumpsWithCurve(localIndex) = Nothing
        Next localIndex

        For localIndex = NumValidDBPumps To 1 Step -1
            ValidDBPumps(localIndex) = Nothing
        Next localIndex

    End Sub
    Private Sub GRD_Pumps_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles GRD_Pumps.MouseUp
        ' The grid's current row follows the click, so the details box shows the clicked row's
        ' pump.
        UpdatePumpFiledata(GRD_Pumps.Row)
    End Sub
    Private Sub ClearSourceDBInfo()
        LBL_SourceDBFileName.Text = ""
        LBL_SourceDBTitle.Text = ""
    End Sub
    Private Sub LoadBasisPumps()
        'Builds and sorts an array to display with just the database pumps
        Dim LocalIndex As Integer
        Dim NumBasisPumps As Integer
        Dim BasisPumpIndex() As Integer
        SortedObjects(objtypesEnum.objtypeJct, sortsetEnum.sortsetJctType, NumBasisPumps, BasisPumpIndex, 17)
        'load the sorted combobox
        With CMB_BasisPump
            .BindStart()
            For LocalIndex = 1 To NumBasisPumps
                ' Only junctions with SpecialCondition 0 are listed; each item's value is the
                ' JctObj index so that a selection maps back to the model junction.
                If JctObj(BasisPumpIndex(LocalIndex)).SpecialCondition = 0 Then
                    .AFTListAdd(JctObj(BasisPumpIndex(LocalIndex)).NumberAndName(True, 3, False), BasisPumpIndex(LocalIndex)) 'CBO Item, CBO Value.
                End If
            Next
            .BindEnd()
        End With 'CMB_BasisPump
    End Sub
    Private Sub BuildAllPumpArray()
        'create a elongated array of all the pumps in the selected databases
        'that will be selected for evaluation
        Dim LocalIndex As Integer
        Dim NumSections As Integer
        Dim FileNum As Integer
        Dim HeadingFound As Integer 'result of the custom header search
        Dim NumAddedPumps As Integer 'remember
        ' The caller's cursor is saved so it can be put back once loading finishes.
        Dim SavedCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current

        Cursor.Current = Cursors.WaitCursor

        'remove the AllDBPumpsWithCure array
        For LocalIndex = NumDBPumpsWithCurve To 1 Step -1
            AllDBPumpsWithCurve(LocalIndex) = Nothing
        Next LocalIndex
        NumDBPumpsWithCurve = 0
        Erase AllDBPumpsWithCurve

        'remove the TempPump array
        For LocalIndex = NumTempPumps To 1 Step -1
            TempPump(LocalIndex) = Nothing
        Next LocalIndex
        NumTempPumps = 0
        Erase TempPump

        NumAddedPumps = 0

        'determine what type of database is being used.
        Select Case CommonControls.GetOption(FRM_SourceDB, -1) 'check which database is being selected
            ' Both file cases read TempSourceDBObj.FileName, so a staging object must have been
            ' set by the source selection before this runs.
            Case 2 'load External DB
                NumSections = SourceDBNum

                'get all the links objects in the information
                FileNum = FreeFile()
                FileOpen(FileNum, TempSourceDBObj.FileName, OpenMode.Input, , OpenShare.Shared)

                ' This snapshot of the count limits the loop below to the pumps this file appended
                ' to TempPump.
                NumAddedPumps = NumTempPumps 'remember the number of pumps that were in the temp database

                ' ReadCustCompTypeFromFile runs only when FindHeading reports 0. Otherwise
                ' NumTempPumps does not change and the loop below does nothing.
                READMOD.FindHeading(FileNum, AllJctTypeObj.GetCustomHeader(17), HeadingFound, False, False)
                If HeadingFound = 0 Then
                    CUSTOM.ReadCustCompTypeFromFile(FileNum, NumSections, 17, TempPump, NumTempPumps)
                End If

                FileClose(FileNum)

                'create a combined pumpobject file containing all the pumps in all databases
                For LocalIndex = NumAddedPumps + 1 To NumTempPumps
                    TempPump(LocalIndex).SetUpCustomData(HeadingFound, "")

                    'add all pumps with curve data to the existing array
                    If TempPump(LocalIndex).InternalJctObj.PumpType = PumpTypeEnum.PumpTypeCurve Then
                        ' The TempPump position is passed with the copy so that later curve
                        ' lookups can find the raw-data pump again by index.
                        CopyCustomDataToAllDBPumps(TempPump(LocalIndex), LocalIndex)
                    End If
                Next

            Case 0, 3 'load Engineering DB or external database
                NumSections = SourceDBNum
                FileNum = FreeFile()
                FileOpen(FileNum, TempSourceDBObj.FileName, OpenMode.Input, , OpenShare.Shared)
                NumAddedPumps = NumTempPumps 'remember the number of pumps that were in the temp database

                READMOD.FindHeading(FileNum, AllJctTypeObj.GetCustomHeader(17), HeadingFound, False, False)
                If HeadingFound = 0 Then
                    CUSTOM.ReadCustCompTypeFromFile(FileNum, NumSections, 17, TempPump, NumTempPumps)
                End If

                FileClose(FileNum)

                'create a combined pumpobject file containing all the pumps in all databases
                For LocalIndex = NumAddedPumps + 1 To NumTempPumps
                    ' DBSourceNum is set before SetUpCustomData, which also receives the file name
                    ' in this case, unlike the active-database case.
                    TempPump(LocalIndex).DBSourceNum = 3 'copied from Internal configuration
                    'note this differs from the otherwise similar code used in LoadEngDB because the TempPump is created using all the databases at one time.
                    TempPump(LocalIndex).SetUpCustomData(HeadingFound, TempSourceDBObj.FileName)

                    'add all pumps with curve data to the existing array
                    If TempPump(LocalIndex).InternalJctObj.PumpType = PumpTypeEnum.PumpTypeCurve Then
                        CopyCustomDataToAllDBPumps(TempPump(LocalIndex), LocalIndex)
                    End If
                Next
            Case 1 'load applicable active DBs
                'create a combined pumpobject file containing all the pumps in all active engineering databases
                For LocalIndex = 1 To NumDatabases
                    ' Only engineering databases connected as internal sources are read.
                    If DatabaseObj(LocalIndex).DBCategory = CDatabaseObject.dbcategoryEnum.dbcategoryEngineering And DatabaseObj(LocalIndex).IsDBFieldConnected(CDatabaseObject.dbsourcetypeEnum.dbsourcetypeInternal) Then

                        'get all the links objects in the information
                        FileNum = FreeFile()
                        FileOpen(FileNum, DatabaseObj(LocalIndex).FileName, OpenMode.Input, , OpenShare.Shared)

                        NumAddedPumps = NumTempPumps 'remember the number of pumps that were in the temp database

                        READMOD.FindHeading(FileNum, AllJctTypeObj.GetCustomHeader(17), HeadingFound, False, False)
                        If HeadingFound = 0 Then
                            CUSTOM.ReadCustCompTypeFromFile(FileNum, LocalIndex, 17, TempPump, NumTempPumps)
                        End If

                        FileClose(FileNum)

                        'create a combined pumpobject file containing all the pumps in all databases
                        For NumSections = NumAddedPumps + 1 To NumTempPumps
                            TempPump(NumSections).SetUpCustomData(HeadingFound, "")

                            'add all pumps with curve data to the existing array
                            If TempPump(NumSections).InternalJctObj.PumpType = PumpTypeEnum.PumpTypeCurve Then
                                CopyCustomDataToAllDBPumps(TempPump(NumSections), NumSections)
                            End If
                        Next
                    End If
                Next
            Case 4 'load ALL DBs
                ' Every staged engineering database is read, with its index in EngDBFilename
                ' passed as the section number.
                For LocalIndex = 1 To NumEngDBs
                    'get all the links objects in the information
                    FileNum = FreeFile()
                    FileOpen(FileNum, EngDBFilename(LocalIndex), OpenMode.Input, , OpenShare.Shared)

                    'create a combined pumpobject file containing all the pumps in all active engineering databases
                    NumAddedPumps = NumTempPumps 'remember the number of pumps that were in the temp database

                    READMOD.FindHeading(FileNum, AllJctTypeObj.GetCustomHeader(17), HeadingFound, False, False)
                    If HeadingFound = 0 Then
                        CUSTOM.ReadCustCompTypeFromFile(FileNum, LocalIndex, 17, TempPump, NumTempPumps)
                    End If

                    FileClose(FileNum)

                    'create a combined pumpobject file containing all the pumps in all databases
                    For NumSections = NumAddedPumps + 1 To NumTempPumps
                        TempPump(NumSections).SetUpCustomData(HeadingFound, EngDBFilename(LocalIndex))

                        'add all pumps with curve data to the existing array
                        If TempPump(NumSections).InternalJctObj.PumpType = PumpTypeEnum.PumpTypeCurve Then
                            CopyCustomDataToAllDBPumps(TempPump(NumSections), NumSections)
                        End If
                    Next
                Next
        End Select

        Cursor.Current = SavedCursor
    End Sub

    Private Sub LoadAvailableDB()
        'use this subroutine to create a 'staging' database list of engineering databases
        'other types of databases require filename selection through a dialog box
        LoadAvailableEngDBs(CDatabaseObject.dbsourcetypeEnum.dbsourcetypeInternal, NumEngDBs, EngDBFilename, EngDBDescription, EngDBSourceType)
    End Sub
    Private Function GetPumpHeadFeet(ByRef PumpObj As CJctCommon) As Single
        Dim OperatingHead As Double
        Dim OperatingFlow As Double

        With PumpObj.JPump
            If .FlowType = FlowBasis.Mass Then
                ' Operating flow is held in CFS. For a mass-basis curve it is turned into lbm/sec
                ' by multiplying by density and then into the pump's flow units; for example, 2
                ' ft3/sec at 62.4 lbm/ft3 gives 124.8 lbm/sec.
                OperatingFlow = Me.OperatingFlowCFS * Me.OperatingDensity * GetConversionFactor(UnitFamily.MassFlow, "lbm/sec", .FlowUnits)
            Else
                OperatingFlow = Me.OperatingFlowCFS * GetConversionFactor(UnitFamily.VolumeFlow, "ft3/sec", .FlowUnits)
            End If

            ' Only polynomial and raw-data fits are handled; any other fit type leaves the head at
            ' 0.
            Select Case .PumpConfig(.CurrentConfig).CurveFitType
                Case CurveFitTypeEnum.PumpCurveFitPolynomial
                    OperatingHead = .CalcHeadRise(.CurrentConfig, OperatingFlow, Me.OperatingDensity, 1)
                Case CurveFitTypeEnum.PumpCurveFitRawData
                    ' TempPump is indexed by the pump's IconRotation here, so that value must hold
                    ' the position in TempPump of the pump this object was copied from; the same
                    ' lookup is repeated in the NPSH, BEP and rise functions.
                    OperatingHead = TempPump(PumpObj.IconRotation)(.CurrentConfig).GetInterpolatedValue(CSng(OperatingFlow), 1, True, False)
            End Select

            ' Only a differential pressure basis is converted; any other basis returns the value
            ' in the curve's own units.
            If .PressureType = PressureBasis.Differential Then
                'change the pressure to Feet
                OperatingHead = OperatingHead * GetConversionFactor(UnitFamily.Length, .PressureUnits, "feet")
            End If

        End With

        ' The head is worked in Double and narrowed to Single on return.
        GetPumpHeadFeet = OperatingHead
    End Function
    Public Function GetPumpNPSHFeet(ByRef PumpObj As CJctCommon) As Single
        Dim OperatingNPSH As Double
        Dim OperatingFlow As Double
        Dim TempOutputFlags As Single
        'save the special condition and set-up special pump condition output for curve creation
        'the code below will limit the creation of the curve to its nominal flow range so that
        'buildhead curve does not return values that may look unusual
        TempOutputFlags = GetSpecialOutputFlags(3, False)
        With PumpObj.JPump

            ' With no NPSH data the function returns 0.
            If NPSHDataExists(.PumpConfig(.CurrentConfig), TempPump(PumpObj.IconRotation)(.CurrentConfig)) Then
                If .FlowType = FlowBasis.Mass Then
                    OperatingFlow = Me.OperatingFlowCFS * Me.OperatingDensity * GetConversionFactor(UnitFamily.MassFlow, "lbm/sec", .FlowUnits)
                Else
                    OperatingFlow = Me.OperatingFlowCFS * GetConversionFactor(UnitFamily.VolumeFlow, "ft3/sec", .FlowUnits)
                End If

                Select Case .PumpConfig(.CurrentConfig).NPSHCurveFitType
                    Case CurveFitTypeEnum.PumpCurveFitPolynomial
                        OperatingNPSH = .CalcNPSHR(.CurrentConfig, OperatingFlow, Me.OperatingDensity, 1)
                    Case CurveFitTypeEnum.PumpCurveFitRawData
                        OperatingNPSH = TempPump(PumpObj.IconRotation)(.CurrentConfig).GetInterpolatedValue(CSng(OperatingFlow), 2, True, False)
                End Select

                If .PressureType = PressureBasis.Differential Then
                    'change the pressure to Feet
                    OperatingNPSH = OperatingNPSH * GetConversionFactor(UnitFamily.Length, .PressureUnits, "feet")
                End If
            End If

        End With

        GetPumpNPSHFeet = OperatingNPSH
        SetSpecialOutputFlags(3, TempOutputFlags)
    End Function
    Public Function GetPumpBEP_CFS(ByRef PumpObj As CJctCommon) As Single
        Dim BEP As Single
        Dim tempOutputFlags As Single
        'save the special condition and set-up special pump condition output for curve creation
        'the code below will limit the creation of the curve to its nominal flow range so that 
        'buildhead curve does not return values that may look unusual
        tempOutputFlags = GetSpecialOutputFlags(3, False)
        With PumpObj.JPump
            ' With no efficiency data the function returns 0.
            If EffDataExists(.PumpConfig(.CurrentConfig), TempPump(PumpObj.IconRotation)(.CurrentConfig)) Then
                Select Case .PumpConfig(.CurrentConfig).EffCurveFitType
                    Case CurveFitTypeEnum.PumpCurveFitPolynomial
                        'find the max efficiency
                        .UpdateBEP(.CurrentConfig, 0, Me.OperatingDensity, 0)
                        If .FlowType = FlowBasis.Mass Then
                            ' A mass-basis BEP is converted to lbm/sec and then divided by density
                            ' to give ft3/sec; for example, 124.8 lbm/sec at 62.4 lbm/ft3 gives 2
                            ' ft3/sec.
                            BEP = .BEP_Flow / Me.OperatingDensity * GetConversionFactor(UnitFamily.MassFlow, .FlowUnits, "lbm/sec")
                        Else
                            BEP = .BEP_Flow * GetConversionFactor(UnitFamily.VolumeFlow, .FlowUnits, "ft3/sec")
                        End If

                    Case CurveFitTypeEnum.PumpCurveFitRawData
                        'find the max efficiency
                        BEP = TempPump(PumpObj.IconRotation)(.CurrentConfig).GetIndependentAtMaxValue(3)

                        If .FlowType = FlowBasis.Mass Then
                            BEP = BEP / Me.OperatingDensity * GetConversionFactor(UnitFamily.MassFlow, .FlowUnits, "lbm/sec")
                        Else
                            BEP = BEP * GetConversionFactor(UnitFamily.VolumeFlow, .FlowUnits, "ft3/sec")
                        End If
                End Select
            End If

        End With

        GetPumpBEP_CFS = BEP
        ' This restores the special output flag saved at the top; it must stay after all curve
        ' work.
        SetSpecialOutputFlags(3, tempOutputFlags)
    End Function
    Private Function GetPumpRisePSID(ByRef LocalJctObj As CJctCommon) As Single

        Dim OperatingRise As Double
        Dim OperatingFlow As Double

        With LocalJctObj.JPump

            If .FlowType = FlowBasis.Mass Then
                OperatingFlow = Me.OperatingFlowCFS * Me.OperatingDensity * GetConversionFactor(UnitFamily.MassFlow, "lbm/sec", .FlowUnits)
            Else
                OperatingFlow = Me.OperatingFlowCFS * GetConversionFactor(UnitFamily.VolumeFlow, "ft3/sec", .FlowUnits)
            End If

            Select Case .PumpConfig(.CurrentConfig).CurveFitType
                Case CurveFitTypeEnum.PumpCurveFitPolynomial
                    OperatingRise = .CalcPressureRise(.CurrentConfig, OperatingFlow, Me.OperatingDensity, 1)
                Case CurveFitTypeEnum.PumpCurveFitRawData
                    OperatingRise = TempPump(LocalJctObj.IconRotation)(.CurrentConfig).GetInterpolatedValue(CSng(OperatingFlow), 1, True, False)
            End Select
            ' The rise is returned in psid whichever pressure units the pump curve uses.
            OperatingRise = ConvertPressure(CSng(OperatingRise), .PressureUnits, "psid", -1)
        End With

        GetPumpRisePSID = OperatingRise

    End Function
    Private Sub DisplayValidPumps()
        'displays the valid pumps in the ValidPumps array which were generated
        'by the SearchAllDBPumps subroutine
        Dim LocalIndex As Integer
        Dim localColumn As Integer
        Dim impellerString As String
        Dim BEPFlow As Double
        Dim RPMString As String
        Dim tempsingle As Double
        Dim SavedCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current

        Cursor.Current = Cursors.WaitCursor
        ClearGrid(False, True)

        With GRD_Pumps

            'skip the display if there are no valid pumps to display
            If NumValidDBPumps = 0 Then
            Else
                ' Row 0 is the header, so N pumps need N + 1 rows and pump rows run from 1 to N.
                .Rows = NumValidDBPumps + 1
                'sort the pumps in either capacity or flow rate
                SortPumpObjects()
                For LocalIndex = 1 To NumValidDBPumps
                    ' SortedPumpIndex maps display order to ValidDBPumps positions; the grid row
                    ' number and the pump index differ once sorted.
                    localColumn = SortedPumpIndex(LocalIndex)

                    GRD_Pumps.TextMatrix(LocalIndex, 0) = ToSTR(LocalIndex)
                    With ValidDBPumps(localColumn).JPump
                        GRD_Pumps.TextMatrix(LocalIndex, 1) = ValidDBPumps(localColumn).CustomName
                        RPMString = ""
                        impellerString = ""
                        Select Case .CurrentConfig
                            ' Config 0 means no configuration data, so RPM and impeller size show
                            ' the special output text.
                            Case 0
                                RPMString = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                                impellerString = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                            Case Else
                                ' A negative RPM means no value, and impeller size is then not
                                ' shown either.
                                If .PumpConfig(.CurrentConfig).RPM < 0 Then
                                    RPMString = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                                    impellerString = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                                Else
                                    RPMString = ToSTR(.PumpConfig(.CurrentConfig).RPM)
                                    If .PumpConfig(.CurrentConfig).ImpellerDia < 0 Or Not UnitsExist(.PumpConfig(.CurrentConfig).ImpellerDiaUnits) Then
                                        impellerString = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                                    Else
                                        impellerString = FormattedNumber(.PumpConfig(.CurrentConfig).ImpellerDia, 3, 3, 3) & " " & .PumpConfig(.CurrentConfig).ImpellerDiaUnits
                                    End If
                                End If
                        End Select

                        GRD_Pumps.TextMatrix(LocalIndex, 2) = RPMString
                        GRD_Pumps.TextMatrix(LocalIndex, 3) = impellerString

                        tempsingle = ConvertPressure(GetPumpRisePSID(ValidDBPumps(localColumn)), "psid", ParameterData.PreferredUnits(11), -1)
                        GRD_Pumps.TextMatrix(LocalIndex, 4) = FormattedNumber(tempsingle, tempsingle, tempsingle, OutputData.Digits)
                        BEPFlow = GetPumpBEP_CFS(ValidDBPumps(localColumn))
                        ' GetPumpBEP_CFS returns 0 when there is no efficiency data or the fit
                        ' type is not handled, so zero means no BEP, and all three BEP columns
                        ' show the special output text instead.
                        If BEPFlow > 0 Then
                            tempsingle = BEPFlow * Convert_From_CFS(ParameterData.PreferredUnits(UnitFamily.VolumeFlow))
                            GRD_Pumps.TextMatrix(LocalIndex, 5) = FormattedNumber(tempsingle, tempsingle, tempsingle, OutputData.Digits)

                            tempsingle = BEPFlow * Me.OperatingDensity * Convert_from_lbm_s(ParameterData.PreferredUnits(UnitFamily.MassFlow))
                            GRD_Pumps.TextMatrix(LocalIndex, 6) = FormattedNumber(tempsingle, tempsingle, tempsingle, OutputData.Digits)

                            ' Operating flow as a percent of best-efficiency flow; for example,
                            ' 1.5 CFS operating against a 2 CFS BEP shows 75. The BEPFlow > 0 test
                            ' above keeps this from dividing by zero when a pump has no efficiency
                            ' data.
                            tempsingle = 100 * Me.OperatingFlowCFS / BEPFlow
                            GRD_Pumps.TextMatrix(LocalIndex, 7) = FormattedNumber(tempsingle, tempsingle, tempsingle, OutputData.Digits)
                        Else
                            GRD_Pumps.TextMatrix(LocalIndex, 5) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                            GRD_Pumps.TextMatrix(LocalIndex, 6) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                            GRD_Pumps.TextMatrix(LocalIndex, 7) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                        End If

                        ' RowData keeps the ValidDBPumps position for each grid row, so a selected
                        ' row maps back to its pump whatever sort order was used for display.
                        GRD_Pumps.RowData(LocalIndex) = localColumn

                    End With

                Next
                If .Rows > 1 Then
                    'make the row 1 the highlighted row
                    .Row = 1
                    'the data for the highlighed row will be shown in the box at the bottom of the screen
                End If

                ' Filling the details box for row 1 matches the row highlighted above.
                If NumValidDBPumps >= 1 Then UpdatePumpFiledata(1)

                ' The search button stays enabled only for source option 5.
                If CommonControls.GetOption(FRM_SourceDB, -1) <> 5 Then
                    'if the selected pump is not the current pump, disable the search button
                    ' until it is selected
                    BTN_Search.Enabled = False
                End If

                Cursor.Current = SavedCursor
            End If

        End With 'GRD_Pumps
    End Sub
End Class
