' Runs program startup behind a splash form. The Load handler sets up logging, checks the
' application version against SolveMod.MatLibTest.VerInfo, collects a model path from the command
' line, then initializes paths, preference files, global objects, the main MDI form and a new
' project in a fixed order, updating a status label and pumping messages between steps.
' SetInitialFileNames, CheckNetworkInstallation and InitialInfo are called from Load.
' SetInitialFileNames must run before the other two, because it sets INI_FileName, which
' CheckNetworkInstallation opens, and it creates CrcTest, which InitialInfo uses. Most results are
' stored in shared module fields such as GlobalMod, and several failures end the process with End
' after a message box.
#Region "Imports"

#End Region

''' <summary>
''' Splash form that owns the whole startup sequence. When its Load handler finishes it closes
''' itself and leaves the MDI form as the visible window.
''' </summary>
Friend Class StartForm
	Inherits System.Windows.Forms.Form
	
#Region "Declarations"
   
#End Region
	''' <summary>
	''' Each step depends on state left by earlier steps. Paths and file names come before INI
	''' reads, the MDI form before InitialInfo writes to its captions, and the project objects
	''' before the MDI form is shown. An exception not caught by an inner handler is shown as text,
	''' and the method then leaves through SUCCESS_EXIT_POINT with no further startup work.
	''' </summary>
	Private Sub StartForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load

        Const Me_NAME As String = "StartForm_Load"
        Dim CancelLoad As Integer
        Dim START_ARRAY_INDEX As Integer
        Dim CommandLineFile As String
        Dim MatLibFileName As String
        Dim CurDirCopy As String
        Dim Err_Renamed As Integer
        Dim RegisterDLL As String
        Dim ProcessID As Double
        CommonControls.SetFonts(Me)
        Dim StartupFluid As New CFluid
        Try
            CommonControls.SetFonts(Me)

            ' *********************************************************************************************************************************************
            ' Set general debugging flag. The current default is no debugging, or GlobalMod.gendebugNone.
            ' *********************************************************************************************************************************************

            GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugNone

            ' Debug lines like this one are written only when GeneralDebugFlag equals
            ' gendebugStatup. Because the flag was just set to gendebugNone, none of them are
            ' written unless that assignment is changed.
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Very first statement", 0, "", 1, 0)

            ' Check whether or not we are in EXE mode (as opposed to being run in the Visual Basic IDE)
            If Debugger.IsAttached = True Then GlobalMod.EXE_Mode = False _
            Else GlobalMod.EXE_Mode = True

            ' Switch back and forth for testing purposes
            GlobalMod.EXE_Mode = False
            ' The last assignment wins, so EXE_Mode is True from here on whatever the debugger
            ' check found. This controls the version-mismatch exit below, the tb_File_SmartPlant
            ' button, the developer menu check in InitialInfo, and whether the helper routines use
            ' On Error Resume Next.
            GlobalMod.EXE_Mode = True

            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Setting log folder", 0, "", 1, 0)

            ' Set default folder and run project type
            ' ***************************************
            Environment.CurrentDirectory = My.Application.Info.DirectoryPath
            ' The current directory is moved to the executable's folder first, so relative file
            ' names used later resolve there. The logs folder is created when it is missing, so
            ' the log writer below has a location to write to.
            If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\logs") = True Then
            Else
                IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\logs")
            End If

            My.Application.Log.DefaultFileLogWriter.CustomLocation = My.Application.Info.DirectoryPath & "\logs"
            ' The base name is the product name with its "AFT " prefix removed, followed by
            ' "Error." and a timestamp down to the second. The hh pattern gives a 12-hour clock,
            ' so a morning run and an evening run at the same clock reading produce the same name.
            My.Application.Log.DefaultFileLogWriter.BaseFileName = My.Application.Info.ProductName.Replace("AFT ", "") & "Error." & Format(Now, "yyyy.MM.dd_hh.mm.ss")

            ' Set up version info
            ' *******************
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Calling SetVersionInfo", 0, "", 1, 0)
            VERSION.SetVersionInfo()

            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Checking on Matlib, DemoType = " & ToSTR(GlobalMod.DemoType), 0, "", 1, 0)
            Dim VerMismatch As Integer = 0
            Try
                ' Major, Minor and Build are compared against VerInfo entries 1, 2 and 3. Any
                ' single difference marks a mismatch.
                If My.Application.Info.Version.Major <> SolveMod.MatLibTest.VerInfo(1) _
                Then VerMismatch = 1
                If My.Application.Info.Version.Minor <> SolveMod.MatLibTest.VerInfo(2) _
                Then VerMismatch = 1
                If My.Application.Info.Version.Build <> SolveMod.MatLibTest.VerInfo(3) _
                Then VerMismatch = 1
                ' A mismatch stops the program only in EXE mode. End terminates the process at
                ' once, without running the form's closing events.
                If VerMismatch <> 0 And GlobalMod.EXE_Mode = True Then
                    MsgBox("One or more application files are corrupted. Please rerun setup.", MsgBoxStyle.Critical, GlobalMod.AFTAppName)
                    End
                End If
            Catch ex As Exception
                ' Any exception while reading VerInfo ends the program in both modes, unlike a
                ' plain version mismatch.
                MsgBox("One or more application files are corrupted or are not found . Please rerun setup.", MsgBoxStyle.Critical, GlobalMod.AFTAppName)
                End
            End Try

            ' Get file argument (if any)
            ' **************************
            CommandLineFile = ""
            ' All arguments are joined with single spaces, which rebuilds a path the shell split
            ' at its spaces. For example, arguments "My" and "Model.ext" become "My Model.ext".
            ' With no arguments CommandLineFile stays empty, so no model is opened later.
            For START_ARRAY_INDEX = 0 To My.Application.CommandLineArgs.Count - 1
                If START_ARRAY_INDEX = 0 Then
                    CommandLineFile = My.Application.CommandLineArgs.Item(START_ARRAY_INDEX)
                Else
                    CommandLineFile = CommandLineFile & " " & My.Application.CommandLineArgs.Item(START_ARRAY_INDEX)
                End If
            Next
            'UPGRADE_WARNING: Screen property Screen.MousePointer has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor


            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Setting up spash screen", 0, "", 1, 0)
            ' Initialize splash screen and application
            ' ****************************************
            ' Set license data for demo
            FRM_Outline.BackgroundImage = My.Resources.AFT_Arrow_SplashScreen

            ' set popup information
            LBL_Version.Text = "Demo Version"
            ' The splash is filled with fixed demo text. The release-date label is hidden here and
            ' only given text later, when EnableHPTFeatures is set.
            LBL_ReleaseDate.Visible = False  ' too long for demo popup

            GlobalMod.AppLicenseNum = ""
            ' AppLicenseNum is cleared so the demo runs with no license number.
            lblLicense.Text = "Demo User"

            LBL_Copyright.Text = VERSION.GetCopyrightInfo(False)

            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Starting to show splash and moving icon", 0, "", 1, 0)

            ' now show the window
            ' *******************
            Me.Show()
            ' The form is shown and refreshed from inside its own Load handler. This makes the
            ' splash visible while the long synchronous setup below runs.
            Me.Refresh()
            Me.Visible = True
            Me.BringToFront()
            ' initialization that may require UI feedback
            ' *******************************************
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Calling SetRegionalSettings", 0, "", 1, 0)
            COMMON.SetRegionalSettings()
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Calling SetupGlobalPaths", 0, "", 1, 0)
            ' SetupGlobalPaths and SetInitialFileNames come before any INI read.
            ' CheckNetworkInstallation opens INI_FileName, which SetInitialFileNames assigns.
            IOFILES.SetupGlobalPaths()
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Calling SetInitialFileNames", 0, "", 1, 0)
            SetInitialFileNames()
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Calling Read_INI_INIControls", 0, "", 1, 0)
            IOFILES.Read_INI_INIControls()
            ' EnableHPTFeatures is tested only after Read_INI_INIControls has run.
            If GlobalMod.EnableHPTFeatures = True _
            Then LBL_ReleaseDate.Text = VERSION.GetAppVersionString(8) & " " & VERSION.GetAppVersionString(4)
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Calling CheckNetworkInstallation", 0, "", 1, 0)
            ' CheckNetworkInstallation may end the program if the user chooses to stop loading in
            ' its dialog.
            CheckNetworkInstallation()
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Setting parameters", 0, "", 1, 0)
            ' Run limits, optional modules and cost data are reset to off before the module
            ' defaults load. ModelSavedFlag starts True, so the empty startup state counts as
            ' saved.
            GlobalMod.LimitRuns = 0
            GlobalMod.MeansCostDataAvailable = False
            GlobalMod.KBaseEnabled = False
            GlobalMod.FormGlobalMesssage = New CancelForm
            GlobalMod.GSCEnabled = False
            GlobalMod.XTSEnabled = False
            GlobalMod.APSEnabled = False
            GlobalMod.ANSEnabled = False
            GlobalMod.SSLEnabled = False
            COMPDATA.LoadModuleStartDefaults()
            GlobalMod.ModelSavedFlag = True


            ' The copy-protection text is shown only for a non-viewer build with the normal demo
            ' type.
            If GlobalMod.ViewerVersion = False And GlobalMod.DemoType = GlobalMod.DEMO_TYPE_Normal Then
                If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Loading the startup message form", 0, "", 1, 0)
                LBL_RightMgmtInfo.Text = "> " & Dialog.GetCopyProtectionText(GlobalMod.ModuleEnum.ModuleNone)
                LBL_RightMgmtInfo.Visible = True
                ' DoEvents lets the label repaint, because the UI thread is busy with startup
                ' until Load returns. The same reason applies to every DoEvents call in this
                ' method.
                My.Application.DoEvents()
            End If

            GlobalMod.AutoSaveObj = Nothing
            ' Any earlier auto-save object is dropped, and a fresh one is created for the new
            ' session.
            GlobalMod.AutoSaveObj = New CAutoSave

            If GlobalMod.ViewerVersion = False And GlobalMod.DemoType = GlobalMod.DEMO_TYPE_Normal Then
                If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Unloading the startup message form", 0, "", 1, 0)
            End If
            LBL_RightMgmtInfo.Text = "> Loading user preferences."
            LBL_RightMgmtInfo.Visible = True
            My.Application.DoEvents()

            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Starting to read the INI file General Preferences", 0, "", 1, 0)
            ' General preferences are read before COMPDATA.Initialize and the unit setup that
            ' follow. BringToFront keeps the splash above any window the read may have raised.
            IOFILES.Read_INI_GeneralPref(1)
            Me.BringToFront()

            LBL_RightMgmtInfo.Text = "> Initializing application objects."
            My.Application.DoEvents()
            COMPDATA.Initialize()

            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Setting up units", 0, "", 1, 0)
            UNITS.SetUpUnitArray()
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Setting up output parameter objects", 0, "", 1, 0)
            OUTPUT.SetUpOutputParamObjects()

            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Setting up global objects", 0, "", 1, 0)
            GlobalMod.StringObj = New clsString
            GlobalMod.AllJctTypeObj = New CJctCommon
            ' AllJctTypeObj and GeneralPipeDataObj are flagged as temporary objects. PipeObj is
            ' reduced to the single slot 0, which holds a fresh pipe.
            GlobalMod.AllJctTypeObj.SetObjWithAllJctTypes()
            GlobalMod.AllJctTypeObj.ThisIsATempObj = True
            GlobalMod.GeneralPipeDataObj = New CPipe
            GlobalMod.GeneralPipeDataObj.ThisIsATempObj = True
            ReDim GlobalMod.PipeObj(0)
            GlobalMod.PipeObj(0) = New CPipe
            GlobalMod.LanguageObj = New CLanguage
            ' Output language 0 is set on the new language object before any form is built.
            GlobalMod.LanguageObj.OutputLanguage = 0

            ' Loading main form
            ' *****************
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Loading MDI_Form", 0, "", 1, 0)

            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Error = " & ToSTR(Err.Number) & " (" & Err.Description & ")", 0, "", 1, 0)

            LBL_RightMgmtInfo.Text = "> Setting up the five primary windows."
            My.Application.DoEvents()

            ' FORMMenus and FORMMDI refer to the same MDI form, so menu items reached through
            ' FORMMenus belong to this instance. It must exist and be initialized before
            ' InitialInfo sets its caption and menu text.
            GlobalMod.FORMMDI = New MDI_Form
            GlobalMod.FORMMenus = GlobalMod.FORMMDI
            GlobalMod.FORMMDI.Initiialize()


            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Loading app icons", 0, "", 1, 0)



            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Set FormMDI.Icon", 0, "", 1, 0)
            GlobalMod.FORMMDI.Icon = My.Resources.AFT_Arrow_64x64_ico
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Starting to show splash and moving icon", 0, "", 1, 0)
            LBL_RightMgmtInfo.Text = "> Setting up a new project."
            My.Application.DoEvents()
            Me.BringToFront()
            ' if the splash disappears too fast just add a Delay call with a number of seconds
            Call Delay(5)
            Me.Refresh()
            Me.BringToFront()
            Me.Refresh()

            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Calling InitialInfo", 0, "", 1, 0)
            ' InitialInfo writes to FORMMDI and FORMMenus and reads CrcTest, so it must follow the
            ' MDI form creation and SetInitialFileNames.
            InitialInfo()
            COMMON.InitializeCallTree()
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Resetting toolbars", 0, "", 1, 0)

            ' The tb_File_SmartPlant button is hidden only in EXE mode. The optimization button is
            ' hidden and the cost settings button shown every time.
            If GlobalMod.EXE_Mode = True Then
                GlobalMod.FORMMenus.tb_File_SmartPlant.Visible = False
            End If

            GlobalMod.FORMMenus.tb_Analysis_OptimizationControl.Visible = False
            GlobalMod.FORMMenus.tb_Analysis_CostSettings.Visible = True
            GlobalMod.FORMMDI.ShowMainForms()

            If CancelLoad = -1 Then GoTo CANCEL_SCREEN

            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Setting up constraints", 0, "", 1, 0)
            Optimization.PipeConstraints = New CConstraintManager
            ' Each constraint manager is set up with its own constraint-type argument: -1 for
            ' pipes, 17 for pumps, 9 for control valves and 0 for junctions.
            Optimization.PipeConstraints.InitializeConstraintTypes(-1)
            Optimization.PumpConstraints = New CConstraintManager
            Optimization.PumpConstraints.InitializeConstraintTypes(17)
            Optimization.CVConstraints = New CConstraintManager
            Optimization.CVConstraints.InitializeConstraintTypes(9)
            Optimization.JctConstraints = New CConstraintManager
            Optimization.JctConstraints.InitializeConstraintTypes(0)
            GlobalMod.TransOutFile = New CTransientOutput
            With GlobalMod.AllJctTypeObj
                VERSION.SetDemoColors()
                ' SetDemoColors runs before the three CheckAndSetIconColors calls, which take 3, 2
                ' and 1. Their results fill InitialPressure, InitialTemperature and InitialCost,
                ' and they are logged only under the gendebugMatLib flag.
                GlobalMod.AllJctTypeObj.InitialPressure = .CheckAndSetIconColors(3)
                GlobalMod.AllJctTypeObj.InitialTemperature = .CheckAndSetIconColors(2)
                GlobalMod.AllJctTypeObj.InitialCost = .CheckAndSetIconColors(1)

                If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile("AllJctTypeObj.InitialPressure = " & GlobalMod.AllJctTypeObj.InitialPressure.ToString, 0, "", 1, 0)
                If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile("AllJctTypeObj.InitialTemperature = " & GlobalMod.AllJctTypeObj.InitialTemperature.ToString, 0, "", 1, 0)
                If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile("AllJctTypeObj.InitialCost = " & GlobalMod.AllJctTypeObj.InitialCost.ToString, 0, "", 1, 0)

            End With
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Calling ReadApplicationInitializationFile", 0, "", 1, 0)
            IOFILES.ReadApplicationInitializationFile()
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Done Calling ReadApplicationInitializationFile", 0, "", 1, 0)
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Calling InitializeProjectObjects", 0, "", 1, 0)
            ' The application initialization file is read before the project objects are created
            ' and a new project is set up.
            WORKMOD.InitializeProjectObjects()
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Calling SetupNewProject", 0, "", 1, 0)
            WORKMOD.SetupNewProject()


            ' All five copy-protection token states start as unknown, so they are determined again
            ' later.
            GlobalMod.XTSTotkenState = GlobalMod.copyproStateEnum.copyproStateUnknown
            GlobalMod.GSCTotkenState = GlobalMod.copyproStateEnum.copyproStateUnknown
            GlobalMod.SSLTotkenState = GlobalMod.copyproStateEnum.copyproStateUnknown
            GlobalMod.APSTotkenState = GlobalMod.copyproStateEnum.copyproStateUnknown
            GlobalMod.ANSTotkenState = GlobalMod.copyproStateEnum.copyproStateUnknown


            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Showing MDI form", 0, "", 1, 0)

            ' Showing the MDI form has its own handler. A failure here is reported, but startup
            ' continues with the scenario manager and layout steps.
            Try
                GlobalMod.FORMMDI.Show()
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

            GlobalMod.FORMMDI.ScenarioMgrControl1.initialize()

            GlobalMod.FORMMDI.Visible = True
            ' The workspace form is made the active child of the MDI form before the saved layout
            ' is applied.
            GlobalMod.FORMMDI.SetActiveForm(GlobalMod.FORMWorkspace)
            Me.Refresh()
            My.Application.DoEvents()

            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Calling Read_INI_Layout", 0, "", 1, 0)
            IOFILES.Read_INI_Layout()
            ' If Read_INI_Layout leaves LayoutRead False, the workspace form is shown explicitly,
            ' so the user is not left with an empty MDI frame.
            If GlobalMod.LayoutRead = False Then
                Dim FORMToShow As Form = GlobalMod.FORMWorkspace
                If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Showing Workspace Form", 0, "", 1, 0)
                FORMToShow.Show()
                FORMToShow = Nothing
            End If

            VERSION.SetupDemo()
            ' A command-line file is opened only if it ends with a dot and
            ' WRITEMOD.ModelFileExtension, ignoring case. Any other argument text is ignored
            ' without a message.
            If CommandLineFile.EndsWith("." & WRITEMOD.ModelFileExtension, StringComparison.OrdinalIgnoreCase) Then READMOD.OpenModelFile(CommandLineFile)
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Unloading Start Form", 0, "", 1, 0)


            ' Unload Start Form
            ' *****************

            'UPGRADE_WARNING: Screen property Screen.MousePointer has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' Close is called from inside Load, but the rest of this method still runs. The tip
            ' form below therefore appears after the splash has closed.
            Me.Close()

            ' Show the Tip of the Days
            ' ************************
            If GeneralPref.ShowTipAtStartup <> 0 Then
                Dim TipOfTheDay As New TipForm
                TipOfTheDay.ShowFromStartup()
            End If
            ' A snapshot of memory status is logged at the end of startup under the gendebugStatup
            ' flag.
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then DbgWriteGlobalMemoryStatus(False)

            Me.Refresh()
            My.Application.DoEvents()

        Catch ex As Exception

            ' Any exception not caught inside the Try is shown as its full text, and execution
            ' then goes to SUCCESS_EXIT_POINT.
            MsgBox(ex.ToString)

        End Try
        GoTo SUCCESS_EXIT_POINT

CANCEL_SCREEN:
        'UPGRADE_WARNING: Screen property Screen.MousePointer has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Dim MessageText As String
        MessageText = "The junction source bitmap file could not be found. The required file is SOURCE.BMP" & " and a it must exist in either the " & My.Application.Info.DirectoryPath & "\GRAPHICS or the " & CurDir() & " directory."
        ShowMessage(MessageText, 48, -1)
        End
        Dim TempStringCopy As String = GlobalMod.AppNameVer
        Dim StringAfterAppend As String = ReplaceStringWithString(TempStringCopy, ".", "", False)
        TempStringCopy = StringAfterAppend
        StringAfterAppend = ReplaceStringWithString(TempStringCopy, " ", "", False)


        ' Returns things like MatLibArrow6DV.dll , when appropriate
        If GlobalMod.ViewerVersion = True Then
            MatLibFileName = "MatLib" & StringAfterAppend & "V" & ".dll"
        Else
            If GlobalMod.DemoType = GlobalMod.DEMO_TYPE_Normal Then
                MatLibFileName = "MatLib" & StringAfterAppend & ".dll"
            Else
                MatLibFileName = "MatLib" & StringAfterAppend & "D" & ".dll"
            End If
        End If
        ' *********************************************************************************
        ' Check for the presence of the Matrix library, and if not,  register it.
        ' *********************************************************************************
        CurDirCopy = CurDir()
        Err_Renamed = 0
        Environment.CurrentDirectory = My.Application.Info.DirectoryPath
        If FileExists(MatLibFileName) = False Then
            MsgBox("Please copy the matrix library file '" & MatLibFileName & "' to the folder where " & GlobalMod.AFTAppName & " is located and register it using 'regsvr32'.", MsgBoxStyle.Exclamation, GlobalMod.AFTAppName)
            End

        Else
            Dim ResponseFromRegSrvr As Integer

            ResponseFromRegSrvr = MsgBox("The matrix library file '" & MatLibFileName & "' in the " & GlobalMod.AFTAppName & " folder is not registered. Would you like to try to register it now?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, GlobalMod.AFTAppName)
            If ResponseFromRegSrvr = MsgBoxResult.No Then
                MsgBox("Please register the matrix library file '" & MatLibFileName & " using 'regsvr32'.", MsgBoxStyle.Exclamation, GlobalMod.AFTAppName)
                End
            End If

            RegisterDLL = "regsvr32" & " /s " & MatLibFileName

            ProcessID = Shell(RegisterDLL, AppWinStyle.MinimizedFocus, False, -1)

            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Regsvr32 returned " & ToSTR(ProcessID), 0, "", 1, 0)

            If ProcessID = 0 Then
                MsgBox("The DLL failed to register property. Please register the matrix library file '" & MatLibFileName & " using 'regsvr32'.", MsgBoxStyle.Exclamation, GlobalMod.AFTAppName)
                End
            End If
            Err_Renamed = 0
            Environment.CurrentDirectory = CurDirCopy
            If GlobalMod.GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugStatup Then WriteDebugLineToFile("Current folder " & CurDirCopy, 0, "", 1, 0)

        End If
SUCCESS_EXIT_POINT:
        Exit Sub
    End Sub

    ''' <summary>
    ''' Turns PathObj entries into the global file names. It creates missing INI, internal database
    ''' and user data files, moves a legacy ADB_user.dat into place, and creates CrcTest. Load calls
    ''' it before CheckNetworkInstallation and InitialInfo, which depend on INI_FileName and
    ''' CrcTest.
    ''' </summary>
    Private Sub SetInitialFileNames()

        ' In EXE mode, a failing statement is skipped and execution continues with the next one.
        ' In the IDE, errors reach Load's Try block and are shown there.
        If GlobalMod.EXE_Mode = True Then On Error Resume Next ' Turn error trapping off for release mode
        Dim INI_FileNum, FileNumber As Integer
        Dim Temp As String
        Dim InAdditionalLossDefaultSection As Boolean
        ' Set help file name - will be used any place help might be called
        HelpFilePath = BuildFilePath("ARROW.CHM", 1, 0)

        ' Get file names from path object
        ' Note other filenames are created at various points in program
        ' Other databases and include file paths are created after dbase object is created and init'd
        UserData_FileName = PathObj(1).FileNameAndPath
        ' PathObj indices 1 to 6 map to the user data, network database, user database, internal
        ' database, INI and custom toolbar files. Index 11 is the INI template and index 16 is the
        ' default user data file.
        NetworkAvailDBFileName = PathObj(2).FileNameAndPath
        UserAvailDBFileName = PathObj(3).FileNameAndPath
        DefInternalDBFile = PathObj(4).FileNameAndPath
        INI_FileName = PathObj(5).FileNameAndPath
        CustomToolbarFileName = PathObj(6).FileNameAndPath

        If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugFileRedirect Then
            WriteDebugLineToFile("     *****     ", 0, "", 1, 0)
            WriteDebugLineToFile("Setting Up File Names", 0, "", 1, 0)
            WriteDebugLineToFile("UserData: " & UserData_FileName, 0, "", 1, 0)
            WriteDebugLineToFile("NetworkAvailDB: " & NetworkAvailDBFileName, 0, "", 1, 0)
            WriteDebugLineToFile("UserAvailDB: " & UserAvailDBFileName, 0, "", 1, 0)
            WriteDebugLineToFile("DefInternalDB: " & DefInternalDBFile, 0, "", 1, 0)
            WriteDebugLineToFile("INI_File: " & INI_FileName, 0, "", 1, 0)
            WriteDebugLineToFile("CustomToolbar: " & CustomToolbarFileName, 0, "", 1, 0)
            WriteDebugLineToFile("     *****     ", 0, "", 1, 0)
        End If

        ' Have to do some processing with the INI file
        If FileExists(INI_FileName) = False Then
            If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugFileRedirect Then WriteDebugLineToFile("INI does not exist: " & INI_FileName, 0, "", 1, 0)
            ' Create new INI file
            ' *******************
            INI_FileNum = FreeFile()
            ' A new INI file begins with the upper-cased application name and version, followed by
            ' " INI FILE".
            FileOpen(INI_FileNum, INI_FileName, OpenMode.Output)
            PrintLine(INI_FileNum, ToUpperAFT(AFTAppNameVer) + " INI FILE")


            Dim INIFileName, TempStr As String
            INIFileName = PathObj(11).FileNameAndPath
            If FileExists(INIFileName) = True Then
                FileNumber = FreeFile()
                ' The template's first line is read and discarded, because the header was already
                ' written. Every remaining line is copied except the [Additional Loss Defaults]
                ' section, from its heading through the next blank line. Any "Elevation Specified"
                ' line is replaced by a fixed value. Example: "A=1", "Elevation Specified= 1",
                ' "[Additional Loss Defaults]", "X=5", "", "B=2" becomes "A=1", "Elevation
                ' Specified=  2", "B=2".
                FileOpen(FileNumber, INIFileName, OpenMode.Input, , OpenShare.Shared)
                If Not EOF(FileNumber) Then
                    TempStr = LineInput(FileNumber)
                End If
                While Not EOF(FileNumber)
                    TempStr = LineInput(FileNumber)
                    ' The Elevation test comes first, so such a line is rewritten even inside the
                    ' skipped section.
                    If InStr(TempStr, "Elevation Specified") > 0 Then
                        PrintLine(INI_FileNum, "Elevation Specified=  2")
                    ElseIf InStr(TempStr, "[Additional Loss Defaults]") > 0 Then
                        InAdditionalLossDefaultSection = True
                    ElseIf InAdditionalLossDefaultSection Then
                        If Len(Trim(TempStr)) = 0 Then
                            InAdditionalLossDefaultSection = False
                        End If
                    Else
                        PrintLine(INI_FileNum, TempStr)

                    End If
                End While
                FileClose(FileNumber)
                FileClose(INI_FileNum)
                ' Both handles are closed before Delete_INI_Section runs, so the new INI file is
                ' complete on disk before the "Primary" section is removed.
                Delete_INI_Section("Primary")
            Else
                ' With no template, the new INI file holds only its header line.
                FileClose(INI_FileNum)
            End If
        End If

        ' Create the internal database file
        ' *********************************
        If FileExists(DefInternalDBFile) = False Then
            INI_FileNum = FreeFile()
            ' A missing internal database file is created holding one header line.
            FileOpen(INI_FileNum, DefInternalDBFile, OpenMode.Output)
            PrintLine(INI_FileNum, "AFT DEFAULT INTERNAL DATABASE")
            FileClose(INI_FileNum)
        End If

        ' Should a user data file not exist, create it
        ' ********************************************     
        If FileExists(UserData_FileName) = False Then
            If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugFileRedirect Then WriteDebugLineToFile("UserData does not exist: " & UserData_FileName, 0, "", 1, 0)
            ' Create new DAT file if a default doesn't exist, otherwise copy the default
            ' ***************************************************************************
            Temp = PathObj(16).FileNameAndPath
            ' A missing user data file is copied from the default at PathObj(16) when that default
            ' exists. Otherwise it is created with a header line.
            If FileExists(Temp) = True Then
                IO.File.Copy(Temp, UserData_FileName)
            Else
                INI_FileNum = FreeFile()
                FileOpen(INI_FileNum, UserData_FileName, OpenMode.Output)
                PrintLine(INI_FileNum, ToUpperAFT(GlobalMod.AFTAppName) + " LOCAL USER DATABASE")

                FileClose(INI_FileNum)
            End If
        End If

        ' Rename the older ADB_user.dat file to act as the new updated file
        ' *****************************************************************
        Dim OrgFileName As String
        OrgFileName = BuildFilePath("ADB_user.dat", 3, 0)

        ' Should we have to upgrade the ADB_user.dat from an earlier version
        ' *******************************************************************
        ' Rename
        If FileExists(OrgFileName) = True Then
            ' The legacy file is renamed only when the new user database file does not exist, so
            ' an existing file is never replaced.
            If FileExists(UserAvailDBFileName) = False Then
                Rename(OrgFileName, UserAvailDBFileName)
            End If
        End If

        ' Fill crc table
        ' **************
        CrcTest = New clsCrc

    End Sub

    ''' <summary>
    ''' Returns at once unless Install.dat is present. The client counts as set up when the registry
    ''' value "ClientSetup" is "Done", or when the INI [Network] section has SysFilesInstalled set
    ''' to LOCAL or NETWORK in any letter case. Otherwise it asks the user whether to stop or
    ''' continue, and stopping ends the process.
    ''' </summary>
    Private Sub CheckNetworkInstallation()
        If GlobalMod.EXE_Mode = True Then On Error Resume Next ' Turn error trapping off for release mode

        Dim ValString As String
        Dim RegValString As String
        Dim MsgString As String
        Dim TempInt As Integer
        Dim FileNumber As Integer
        Dim BaseFileName As String
        Dim FileFirstUsed As Boolean
        Dim LclFileNum As Integer
        Dim NumberOfRecords As Integer
        Dim Desc As String
        Dim Valid As Boolean

        BaseFileName = BuildFilePath("Install.dat", 1, 0)
        If FileExists(BaseFileName) = False Then Exit Sub

        FileFirstUsed = True
        Call GetKeyInfoFromRegistry("ClientSetup", Valid, RegValString)
        If Valid Then
            If RegValString = "Done" Then
                FileFirstUsed = False
            End If
        End If
        If FileFirstUsed Then
            FileNumber = FreeFile()
            ' The INI file is read only when the registry did not already mark the client as set
            ' up, and it is opened shared for reading only.
            FileOpen(FileNumber, INI_FileName, OpenMode.Input, , OpenShare.Shared)
            FileFirstUsed = True
            Call LoadHeadingData(FileNumber, "[Network]", NumberOfRecords, False, False)
            If NumberOfRecords > 0 Then
                Call GetInputLine("SysFilesInstalled", LclFileNum, ValString, Desc)
                If LclFileNum > 0 Then
                    If ToUpperAFT(ValString) = "LOCAL" Or ToUpperAFT(ValString) = "NETWORK" Then FileFirstUsed = False
                End If
            End If
            FileClose(FileNumber)
        End If


        If Not FileFirstUsed Then Exit Sub

        Dim dgn_Dialog As New GeneralOptionsForm

        With dgn_Dialog
            .Text = "Network Installation"
            .ShowCancel = False
            .ShowRemember = False
            .HelpID = 566
            MsgString = "This appears to be the first time " & GlobalMod.AFTAppName & " has been run on this client."
            MsgString = MsgString & " The system files need to be registered locally in order for " & GlobalMod.AFTAppName & " to run properly."
            MsgString = MsgString & " This is done by running the ClientSetup located on the network."
            MsgString = MsgString & vbNewLine & vbNewLine & "What would you like to do?"
            .LBL_GeneralOptions.Text = MsgString
            .NumOptions = 2
            .OPT_GeneralOptions_Option1.Text = "Stop loading " & GlobalMod.AFTAppName & "."
            .OPT_GeneralOptions_Option2.Text = "Continue loading " & GlobalMod.AFTAppName & "."
            ' "Stop loading" is checked by default, so accepting the dialog unchanged stops the
            ' program.
            .OPT_GeneralOptions_Option1.Checked = True
            .ArrangeForm(False)

            Dim result = .ShowDialog


            'UPGRADE_WARNING: Couldn't resolve default property of object dgn_Dialog.OptChosen. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If result <> System.Windows.Forms.DialogResult.OK Or .OptChosen = 0 Then
                TempInt = 0
                'UPGRADE_WARNING: Couldn't resolve default property of object dgn_Dialog.OptChosen. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            ElseIf .OptChosen = 1 Then
                TempInt = 1
            End If
        End With
        If TempInt = 0 Then
            End
        ElseIf TempInt = 1 Then
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Sets the window title, help menu text, project defaults and limits. It fills
    ''' WorkspacePref.ColorArray with random values and then overwrites five slots centred on
    ''' ColorKey, the centre one with a CRC of a data file. It needs FORMMDI, FORMMenus and CrcTest
    ''' to exist, which Load ensures.
    ''' </summary>
    Private Sub InitialInfo()
        ' Set Global Variables
        ' ********************

        ' Set the application name
        ' ************************
        GlobalMod.FORMMDI.Text = GlobalMod.AFTAppName

        ' Set intial help file names
        ' **************************
        GlobalMod.FORMMenus.tb_Help_About.Text = "&About " & GlobalMod.AFTAppName & "..."
        GlobalMod.FORMMenus.tb_Help_Overview.Text = "AFT " & GlobalMod.AppName & " &Overview..."
        GlobalMod.FORMMenus.tb_Help_HowtoOrder.Text = "&How to Order AFT " & GlobalMod.AppName & "..."
        GlobalMod.FORMMenus.tb_Help_WebLatest_Release.Text = "Internet: &Latest Release..."

        ' Set developer menu checks
        ' *************************
        If GlobalMod.EXE_Mode = False Then
            ' The developer error-trapping menu item is checked only when not in EXE mode.
            GlobalMod.FORMMenus.TB_DEVELOPER_SOLVERERRORTRAPPING.Checked = True
        End If
        GlobalMod.ProjectName = "Untitled"

        GlobalMod.SettingOptimizationList = False
        ' A nonzero MaxAllowedPipes set earlier is kept. The junction and visual-image limits are
        ' always set to 99999.
        If GlobalMod.MaxAllowedPipes = 0 Then
            GlobalMod.MaxAllowedPipes = 99999
        End If
        GlobalMod.MaxAllowedJcts = 99999

        GRAPHICS.VisualOutput.MaxVRImages = 99999

        GlobalMod.ProjectDir = CurDir()
        GlobalMod.OptAFTFileName = "opt_aft.txt"
        GlobalMod.OptVRDFileName = "opt_vrd.txt"

        ReDim COMPDATA.NumberOfComponentTypes(29)
        Dim FileNumber As Integer
        Dim TotalLines As Integer
        Dim TotalText As String
        Dim AdditionalNumArray() As Integer
        ReDim AdditionalNumArray(29)
        GlobalMod.ChempakStatus = 2
        GlobalMod.ObjectBackup = New CBackup
        Randomize()
        For TotalLines = 1 To 100
            ' Randomize seeds from the timer, so the values differ on every run. Rnd returns a
            ' value in [0, 1), so each entry falls between 1 and 2147483647. Example: 0.5 gives
            ' Int(1073741823.5) + 1 = 1073741824.
            COMPDATA.WorkspacePref.ColorArray(TotalLines) = CInt(Int((2147483647 * Rnd()) + 1))
        Next
        FileNumber = FreeFile()
        Dim e As Exception
        ' The data file path comes from PathObj(13)'s file name passed to BuildFilePath with 99
        ' and 13. When the file does not exist, the five slots keep their random values.
        Dim cf As String = BuildFilePath(GlobalMod.PathObj(13).FileName, 99, 13)
        Dim lcrc As Integer
        If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile("Trying to open " + cf.ToString, 0, "", 1, 0)
        If FileExists(cf) Then
            Try

                FileOpen(FileNumber, cf, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
                ' The buffer is sized to the file length, so an empty file gives an empty array.
                ' lcrc is the upper bound, one less than the byte count: a 1000-byte file gives
                ' 999.
                Dim fdat(LOF(FileNumber) - 1) As Byte
                FileGet(FileNumber, fdat)
                FileClose(FileNumber)
                lcrc = UBound(fdat)

                If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile("lcrc = " & lcrc, 0, "", 1, 0)


                ' ColorKey - 2 through ColorKey + 2 must all be valid indices of ColorArray. The
                ' centre slot gets CrcTest.CRC32 of the file bytes with lcrc and 0. The four
                ' neighbours are computed from the OLE values of White, Yellow, Magenta and Cyan.
                WorkspacePref.ColorArray(WorkspacePref.ColorKey - 2) = Integer.MaxValue - ColorTranslator.ToOle(Color.White) * 10
                WorkspacePref.ColorArray(WorkspacePref.ColorKey - 1) = -(Integer.MaxValue - ColorTranslator.ToOle(Color.Yellow) * 100)
                WorkspacePref.ColorArray(WorkspacePref.ColorKey) = CrcTest.CRC32(fdat, lcrc, 0)
                WorkspacePref.ColorArray(WorkspacePref.ColorKey + 1) = Integer.MaxValue - ColorTranslator.ToOle(Color.Magenta) * 100
                WorkspacePref.ColorArray(WorkspacePref.ColorKey + 2) = -(Integer.MaxValue - ColorTranslator.ToOle(Color.Cyan) * 10)

                If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile((" WorkspacePref.ColorArray(" & ToSTR(WorkspacePref.ColorKey - 2) & ") = ") & WorkspacePref.ColorArray(WorkspacePref.ColorKey - 2), 0, "", 1, 0)
                If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile((" WorkspacePref.ColorArray(" & ToSTR(WorkspacePref.ColorKey - 1) & ") = ") & WorkspacePref.ColorArray(WorkspacePref.ColorKey - 1), 0, "", 1, 0)
                If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile((" WorkspacePref.ColorArray(" & ToSTR(WorkspacePref.ColorKey) & ") = ") & WorkspacePref.ColorArray(WorkspacePref.ColorKey), 0, "", 1, 0)
                If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile((" WorkspacePref.ColorArray(" & ToSTR(WorkspacePref.ColorKey + 1) & ") = ") & WorkspacePref.ColorArray(WorkspacePref.ColorKey + 1), 0, "", 1, 0)
                If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile((" WorkspacePref.ColorArray(" & ToSTR(WorkspacePref.ColorKey + 2) & ") = ") & WorkspacePref.ColorArray(WorkspacePref.ColorKey + 2), 0, "", 1, 0)
            Catch x As Exception
                ' A read or CRC failure is caught here and logged only under gendebugMatLib, and
                ' startup continues without an error message.
                e = x
                If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile("Open Failed ", 0, "", 1, 0)
                TotalText = e.Message
                If GeneralDebugFlag = GlobalMod.gendebugEnum.gendebugMatLib Then WriteDebugLineToFile("Err.Description = " & TotalText, 0, "", 1, 0)
            End Try

        End If
    End Sub

    Private Sub CheckOutRequestedModules()

    End Sub

    'UPGRADE_WARNING: Event lblProductName.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
    Private Sub lblProductName_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Closes the splash form when this handler is invoked.
        Me.Close()
    End Sub
End Class
