Option Compare Text

Imports System.IO
Imports System.Data.DataTable
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports EGIS.ShapeFileLib
Imports EGIS.Projections
Imports EGIS.Controls
Imports CodeBase.CompData

Partial Public Class GISMainForm

#Region "Public Variables and Objects"
    ''' <summary>
    ''' Keys always run 1..N and equal the grid row that shows the file, because row 0 is the fixed
    ''' header. Every rebuild renumbers from 1 so that grid events, hosted buttons and the tooltip
    ''' can use a row index directly as a key.
    ''' </summary>
    Dim EGISWrapperDictionary As New Dictionary(Of Integer, EGISWrapper) 'Dictionary of EGISWrapper objects keyed to an integer to map to the correct row in the grid.
    Private FileCounter As Integer = 0 'Counter to iterate through the EGISWrapperDictionary and to track the number of files being processed.
    Friend SelectedUnits As String = "" 'Variable to hold the user selected Units of measure and pass to the Gis Scaling form.
    ''' <summary>
    ''' Both fields are Strings that hold "1", so they are converted wherever they are passed as
    ''' numbers.
    ''' </summary>
    Friend UserGridPoints As String = 1 'Variable to hold the grid points. Scale using Grid Points/Scale Points.
    Friend UserScalePoints As String = 1 'Variable to hold the scale points. Scale using Grid Points/Scale Points.
#End Region

#Region "Private Variables and Objects"
    ''' <summary>
    ''' Together with the checks in AddFileButton_Click, this flag keeps the list to at most one
    ''' pipe file.
    ''' </summary>
    Private PrivPipesAlreadyLoaded As Boolean = False 'Track if a pipe file has already been loaded.
    Private PrivJunctionsForComboBox As String = Nothing 'String to Hold the combobox selection that will be loaded into the ComboBox in Each Row (the values are equal to the Junction Types)
    Private PrivKeyOfPipesFile As Integer = 0
    Private CellButtonArrayList As New ArrayList

    ''' <summary>
    ''' These hold the most recent mapping, which is passed to each DataMappingForm opened after it.
    ''' </summary>
    Dim ApplyDataMapToOthers As Boolean = False 'When mapping one element of the table, apply to others of the same type
    Dim LabelColumnText As String = Nothing 'Column text the user wants to map the label column to
    Dim ElevationColumnText As String = Nothing 'Column text the user wants to map the elevation column to
    Dim ElevationUnits As String = Nothing 'Elevation units
#End Region

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        'Initialize controls based on attributes
        CommonControls.InitListControls(Me)
    End Sub

#Region "Form Events"
    ''' <summary>
    ''' Set the size and format the grid.
    ''' </summary>
    ''' <param name="sender">The Object calling the Event.</param>
    ''' <param name="e">Any Event Arguments.</param>
    ''' <remarks>Sub is called when loading the form. 
    ''' Sub positions the Form Buttons and formats the grid's column text.</remarks>
    Private Sub GISFilesForm_Load(sender As System.Object, e As EventArgs) Handles MyBase.Load
        'Initialize controls based on attributes
        CommonControls.SetFonts(Me)

        CommonControls.SetFormStyles(Me, 0)

        'Format Grid Column Text
        With GISFileGrid
            ' These captions replace the ones loaded from the designer resources.
            .ColumnCollection(0).Caption = "File Name"
            .ColumnCollection(1).Caption = "Object Type"
            .ColumnCollection(2).Caption = "Scaling (Grid Points/Units)"
            .ColumnCollection(3).Caption = "Select Mapping"
        End With

        'Define form size and button locations (CG_Gis_Gis_0002 12/17/2014)
        Dim RemovefileButtonLoc = New Point(767, 419)
        Dim ClearFileButtonLoc = New Point(666, 419)

        Me.Width = 890
        Me.Height = 500

        GISFileGrid.Width = 850

        GISFileGrid.ColumnCollection(1).Width = 120

        ImportButton.Location = RemovefileButtonLoc
        CancelButton.Location = ClearFileButtonLoc

        'CG_Gis_Sys_0005 End of Add
    End Sub
#End Region

#Region "Grid Populate Button"
    Private Sub AddFileButton_Click(sender As System.Object, e As EventArgs) Handles AddFileButton.Click
        'CG_Gis_Gis_0005 11/12/2014 Changed the code to allow user to add new layers instead of clearing the grid everytime the user clicks Add Files
        Dim ofdFileDialog As New OpenFileDialog 'Explicit object decleration for it will be used only within this scope and is a one time use object.
        ofdFileDialog.Filter = "*.shp|*.shp" 'Filter for only shape files.
        ofdFileDialog.Title = "Please Select Shape File(s)"
        ofdFileDialog.Multiselect = True 'Set the multifile selection to true.
        Dim ReturnValue As DialogResult
        Dim Notloaded As Boolean = False
        Dim IsKeyExists As Boolean = False   'set the isKeyExists variable to false.
        Dim ItemLoadError() As String = Nothing  'Declare the ItemLoadError variable as Nothing; error messages will be added to it and displayed
        Dim StoreTempEGISWrapperDictionary As Dictionary(Of Integer, EGISWrapper)

        ' The pipe key is reset on every click. It is set again only if a pipe file is loaded
        ' during this click.
        PrivKeyOfPipesFile = -1
        RemoveCellButtons()

        'Clear the user grid to add new files
        GISFileGrid.Rows = 1

        Do
            ReturnValue = ofdFileDialog.ShowDialog(Me) 'Get the dialog result of the file open dialog
            If ReturnValue = Windows.Forms.DialogResult.OK Then
                For Each FilePath As String In ofdFileDialog.FileNames 'Loop through all selected files
                    For Each KeyValue As KeyValuePair(Of Integer, EGISWrapper) In EGISWrapperDictionary 'Store the current selected file

                        Dim KeyVariable As Integer = KeyValue.Key
                        Dim ValueVariable As EGISWrapper = KeyValue.Value

                        ' Option Compare Text makes this path comparison case-insensitive, so the
                        ' same file picked with different casing still counts as a duplicate.
                        If ValueVariable.FilePath = FilePath Then 'Compare the current selected file and the stored files
                            If ItemLoadError Is Nothing Then
                                ' ReDim (1) creates two slots, and the first message goes into the
                                ' last one, index 1. Later growth adds one slot per message.
                                ReDim ItemLoadError(1)
                            Else
                                ReDim Preserve ItemLoadError(ItemLoadError.Length) 'Increment the ItemLoadError array by one
                            End If
                            'CG_Gis_Gis_0005 11/12/2014 - Added file Error (Exist) if found a match
                            ItemLoadError(ItemLoadError.Length - 1) = "File already selected: " & ValueVariable.FilePath 'Declare the Error variable here
                            ' The loop exits on a match, so after it ends IsKeyExists is True only
                            ' when this file matched a stored path.
                            IsKeyExists = True
                            Exit For 'Exit the loop if match
                        Else
                            IsKeyExists = False
                        End If
                    Next
                    'CG_Gis_Gis_0005 11/12/2014 - once finished searching key (loop) will then load the file.
                    If Not IsKeyExists Then
                        Dim ErrorMessage As String = "" ' Changed Declaration of String Variable by assigning "" to prevent intellisense reporting otherwise
                        Dim ShapeFileReader As New EGISWrapper(FilePath) 'This variable will hold the EGISWrapper object.
                        'Read and store the file
                        If ShapeFileReader.ProcessShapeFile(ErrorMessage) = False Then
                            If ItemLoadError Is Nothing Then
                                ReDim ItemLoadError(1)
                            Else
                                ReDim Preserve ItemLoadError(ItemLoadError.Length) 'Increment the ItemLoadError array by one
                            End If
                            ItemLoadError(ItemLoadError.Length - 1) = "File Error: " & FilePath & " " & ErrorMessage 'Output the error(s) detected in the file.
                            ' Continue For skips to the next selected file, so a failed file never
                            ' takes a key or a row.
                            Continue For
                        ElseIf ShapeFileReader.ShapeFileObjectType = objtypesEnum.objtypePipe AndAlso PrivPipesAlreadyLoaded = True Then
                            If ItemLoadError Is Nothing Then
                                ReDim ItemLoadError(1)
                            Else
                                ReDim Preserve ItemLoadError(ItemLoadError.Length) 'Increment the ItemLoadError array by one
                            End If
                            ' Only one pipe file can be loaded at a time. A second one is reported
                            ' and dropped.
                            ItemLoadError(ItemLoadError.Length - 1) = "File Error: " & FilePath & " Only one pipe file can be loaded."
                            Continue For
                        ElseIf ShapeFileReader.ShapeFileObjectType = objtypesEnum.objtypePipe AndAlso PrivPipesAlreadyLoaded = False AndAlso Not ShapeFileReader.GetWorkspaceScale() Then
                            If ItemLoadError Is Nothing Then
                                ReDim ItemLoadError(1)
                            Else
                                ReDim Preserve ItemLoadError(ItemLoadError.Length) 'Increment the ItemLoadError array by one
                            End If
                            ItemLoadError(ItemLoadError.Length - 1) = "File Error: " & FilePath & " Cannot scale this file to the workspace! Please ensure the grids are within the bounds of a Single data type."
                            Continue For
                        End If

                        Notloaded = True
                        FileCounter += 1
                        ' Each new file starts with the first preferred unit.
                        ShapeFileReader.SelectedUnits = COMPDATA.ParameterData.PreferredUnits(0).ToString 'Set the default units to the first unit for each object type.
                        ' A new file takes the current grid points/scale points; files already listed keep their own.
                        ShapeFileReader.ScalePipeLengths(UserGridPoints, UserScalePoints)

                        ' A zero object type marks the pipe file. It sets the one-pipe flag and
                        ' records the pipe key so the rebuild below can place it first.
                        If ShapeFileReader.ShapeFileObjectType = 0 Then
                            PrivPipesAlreadyLoaded = True
                            PrivKeyOfPipesFile = FileCounter
                        End If

                        ' FileCounter carries on from the last key, so new files follow the ones
                        ' already listed.
                        EGISWrapperDictionary.Add(FileCounter, ShapeFileReader)
                    End If
                Next
                ' Both branches set Notloaded to True, so the file dialog is shown once per click.
                Notloaded = True 'Set the boolean to True.
            Else
                Notloaded = True 'SET THE BOOLEAN to True.
                Exit Do 'Exit the loop.
            End If
        Loop Until Notloaded = True

        'CG_Gis_Gis_0007 11/21/2014 Modified the entire sub to allow to add new file(s) but not load junction twice(Error Handling)
        'CG_GI_05_0010 03/26/2015 Removed the Returnvalue check. The junction needed to be loaded if the user clicked Add File for a second time and did not select a file

        'Make a copy of EGISWrapperDictionary into TempEGISWrapper then clear it from any existing data
        StoreTempEGISWrapperDictionary = New Dictionary(Of Integer, EGISWrapper)(EGISWrapperDictionary)

        ' The grid was cut back to the header row above, so the dictionary is rebuilt from key 1
        ' to keep keys matching the rows added by LoadFileInfoToGrid.
        FileCounter = 0
        EGISWrapperDictionary.Clear()

        ' If PrivKeyOfPipesFile was > -1, then a Pipes file existed in the previous dictionary
        ' If there was no Pipes file, PrivKeyOfPipesFile will be -1 and won't be used
        If PrivPipesAlreadyLoaded = True AndAlso Not PrivKeyOfPipesFile = -1 Then
            ' Increment the File Counter, adds Pipes file to the Dictionary and Loads its information onto the Grid
            FileCounter += 1
            ' The new pipe file is re-added first so it lands on row 1, ahead of every junction
            ' file.
            EGISWrapperDictionary.Add(FileCounter, StoreTempEGISWrapperDictionary(PrivKeyOfPipesFile))
            LoadFileInfoToGrid(FileCounter)
        End If

        ' Load any non-Pipes files, which will include any files loaded with the Add File button
        LoadJunctionFilesIntoGrid(StoreTempEGISWrapperDictionary, PrivKeyOfPipesFile)

        ' Clear the temp dictionary now that the info has been added to the new dictionary
        StoreTempEGISWrapperDictionary.Clear()
        StoreTempEGISWrapperDictionary = Nothing

        ' BeforeEdit reads this list. It is set here, and rows exist only after this method has
        ' run.
        PrivJunctionsForComboBox = LoadJunctionTypesIntoComboBox()

        'Error Dialog
        If Not ItemLoadError Is Nothing Then
            'CG_Gis_Gis_0021  02/09/2015
            Dim ItemsLoadError As New InfoForm()

            ItemsLoadError.HideHelp() 'hide the help 
            ItemsLoadError.Text = "Errors Loading File(s)"  'text for the header
            ItemsLoadError.LBL_Header.Text = "File Errors:"  'text for the label header (located where it lists what is wrong: ex layer 2 Multipath....)
            ItemsLoadError.ShowDataWithArray(0, 0, ItemLoadError, ItemLoadError.Length - 1, True, True)  'set the location of the text/display options
            ItemsLoadError.StartPosition = FormStartPosition.CenterParent
            ItemsLoadError.ShowDialog(Me)  'Display this form only after the one before closed
            'CG_Gis_Gis_0021  End
        End If

        'If there is data in the grid then enable the remove file button(CG_Gis_Gis_0002)
        EnableDisableRemoveFileandImportButtons()

    End Sub

    ''' <summary>
    ''' This function adds order during junction loading instead of placing them in a disorder during loading
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadJunctionFilesIntoGrid(ByRef TempEGISWrapperDictionary As Object,
                                          Optional ByVal PrivKeyOfPipesFile As Object = -1)
        Dim KeyVariable As Integer
        Dim ValueVariable As EGISWrapper

        For Each KeyValue As KeyValuePair(Of Integer, EGISWrapper) In TempEGISWrapperDictionary
            'Variables are be used to set up the grid 
            KeyVariable = KeyValue.Key
            ValueVariable = KeyValue.Value
            'If PrivKeyOfPipesFile is -1, no pipes file exists in the Dictionary, then Junctions should be loaded as they are added
            'If PrivKeyOfPipesFile is not -1, a pipes file exists in the Dictionary, then Junctions should be of an index > PrivKeyOfPipesFile
            If KeyVariable <> PrivKeyOfPipesFile Then
                FileCounter += 1

                'place the information back in to the new array then we can change scale of the length for that file
                EGISWrapperDictionary.Add(FileCounter, ValueVariable)

                'loads junctions to all for the option of mapping and performs the Lcase clear of the junction names at this point instead of toupper.
                LoadFileInfoToGrid(FileCounter)
            End If
        Next

    End Sub

    ''' <summary>
    ''' This function provides the list of Junction types to load into the Combobox
    ''' </summary>
    ''' <returns>Strings used to set the combobox list for each on of the rows for mapping object purposes</returns>
    ''' <remarks></remarks>
    Private Function LoadJunctionTypesIntoComboBox() As String
        ' This is the FlexGrid ComboList format, with items separated by "|". The same strings are
        ' matched in ComboCloseUp and rebuilt in RemoveFile_Click, so a change here has to be made
        ' there too.
        Dim ComboboxList As String = "Branches|Compressors/Fans|Tanks|Valves"
        Return ComboboxList
    End Function

    Private Sub LoadComboBoxWithJunctionType(ByVal Type As String, ByRef ComboBoxString As String)
        ' In VB, = Nothing is also true for an empty string, so either start value makes Type the
        ' first item. For example, Nothing, then "A", then "B" gives "A|B".
        If ComboBoxString = Nothing Then
            ComboBoxString = Type.ToString
        Else
            ComboBoxString &= "|" & Type.ToString
        End If
    End Sub

    Private Sub LoadFileInfoToGrid(ByVal FileCounter As Integer)
        ' 90 is the same length MouseClick uses to decide whether to show the full path as a
        ' tooltip.
        Dim ShortFileName As String = CommonFiles.TrimFileName(EGISWrapperDictionary(FileCounter).FilePath, 90)
        With GISFileGrid
            Select Case EGISWrapperDictionary(FileCounter).ShapeFileObjectType 'Load the grid based upon the objecttype.
                Case objtypesEnum.objtypePipe
                    'Load the object type into the grid.
                    .AddItem(ShortFileName & vbTab & "Pipes" & vbTab & EGISWrapperDictionary(FileCounter).UserGridPoints & "/" & EGISWrapperDictionary(FileCounter).UserScalePoints & " " & EGISWrapperDictionary(FileCounter).SelectedUnits)
                Case objtypesEnum.objtypeJct
                    ' The type stored on the file, as named in the combo list: new junction files
                    ' are Branches until the user picks another type.
                    .AddItem(ShortFileName & vbTab & Split(LoadJunctionTypesIntoComboBox(), "|")(Array.IndexOf({JunctionTypeEnum.BRANCH, JunctionTypeEnum.PUMP, JunctionTypeEnum.TANK, JunctionTypeEnum.VALVE}, EGISWrapperDictionary(FileCounter).JunctionObjectType)) & vbTab & EGISWrapperDictionary(FileCounter).UserGridPoints & "/" & EGISWrapperDictionary(FileCounter).UserScalePoints & " " & EGISWrapperDictionary(FileCounter).SelectedUnits)
            End Select

            'Call the addButtonToRow sub in order to a button to the scaling row(CG_Gis_Gis_0001)
            AddButtonToRow(FileCounter, 3)

            'Scale the pipe lengths with the file's own grid points/scale points
            EGISWrapperDictionary(FileCounter).ScalePipeLengths(EGISWrapperDictionary(FileCounter).UserGridPoints, EGISWrapperDictionary(FileCounter).UserScalePoints)

            .ShowCellLabels = True 'Prevent a bug from caused by cell label when adding new item 
        End With
    End Sub
#End Region

    Private Sub AddButtonToRow(ByVal CellRow As Integer, ByVal CellCol As Integer)
        'When adding a button to the row, it is not possible to implement the button as that of a cell. The approach used is to create a button and add it to a control.
        'Ensure that the control is always on TOP of the cell whenever any events affecting the cell or grid takes place such as row added or deleted, Com or Vbar changes...etc.
        'It should be noted that control events such as focus changes and clicking etc. are not suitable to be executed from this Hosted Control.
        'In depth details appear in sub GISFileGrid_Paint

        Dim CellButton As New Button With {.BackColor = SystemColors.Control, .Tag = CellRow.ToString, .Text = "Select..."}

        AddHandler CellButton.Click, AddressOf Button_Click

        ' HostedControl keeps the Row and Column objects rather than indexes, so the button
        ' follows its cell when rows move. Its Tag keeps the row number, which Button_Click reads
        ' back as the dictionary key.
        CellButtonArrayList.Add(New HostedControl(GISFileGrid, CellButton, CellRow, CellCol))
    End Sub

    ''' <summary>The buttons of the old rows go with them; each row listed again gets its own.</summary>
    Private Sub RemoveCellButtons()
        For Each Hosted As HostedControl In CellButtonArrayList
            Hosted._ctl.Dispose()
        Next
        CellButtonArrayList.Clear()
    End Sub

    Private Function GetDefaultLabelSelection(ByVal Row As Integer) As String
        'Array List used to store and display dbf file fields as a default choice in the selected label combobox
        Dim ShapeList As List(Of ShapeData) = EGISWrapperDictionary(Row).GetShapes
        ' This needs at least one shape with at least one field name, because Item(0) throws on an
        ' empty list.
        Dim LabelList As List(Of String) = ShapeList.Item(0).GetFieldNames
        Dim SelectedLabel As String = ""

        SelectedLabel = Trim(LabelList.Item(0).ToString)
        ' The first field becomes the default label, and its index is stored on the wrapper.
        EGISWrapperDictionary(Row).SetSelectedLabelIndex(0)

        Return SelectedLabel
    End Function

    Private Function GetLabelSelection(ByVal EGISWrapper As EGISWrapper) As String
        Dim ShapeList As List(Of ShapeData) = EGISWrapper.GetShapes
        Dim LabelList As List(Of String) = ShapeList.Item(0).GetFieldNames
        Dim LabelListIndex As Integer = EGISWrapper.GetSelectedLabelIndex
        Dim SelectedLabel As String = ""

        ' The stored index must be within the first shape's field list.
        SelectedLabel = Trim(LabelList.Item(LabelListIndex).ToString)

        Return SelectedLabel
    End Function

    Private Function LabelsForComboBox(ByVal Row As Integer) As String
        Dim AllLabels As String
        Dim CurrentLabel As String
        Dim ShapeList As List(Of ShapeData)
        Dim LabelList As List(Of String)

        ' Row 0 is the header and has no file, so it returns Nothing.
        If Row <= 0 Then
            Return Nothing
        End If

        AllLabels = ""
        ShapeList = EGISWrapperDictionary(Row).GetShapes
        LabelList = ShapeList.Item(0).GetFieldNames
        CurrentLabel = ""

        AllLabels = ""
        ' Field names are trimmed and joined with "|". For example, "ID" and " NAME " give
        ' "ID|NAME".
        For Each ShapeLabel As String In LabelList
            If AllLabels = "" Then
                AllLabels = Trim(ShapeLabel)
            Else
                AllLabels = AllLabels & "|" & Trim(ShapeLabel)
            End If
        Next

        Return AllLabels
    End Function

    'Cancel Button
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ResetandCloseForm() 'CG_GI_05_0010 03/26/2015 Renamed ClearGrid to ResetandCloseForm 
    End Sub

    '----------------------------------END of Add-------------------------------------

    '-------------------------- Start Add CG_Gis_Gis_0002 11/14/2014 ---------------------------------
    'This method is executed to prevent the remove file and import buttons from being clicked if no files are added to the grid.
    Private Sub EnableDisableRemoveFileandImportButtons()
        'CG_Gis_Gis_0007 11/24/2014 - Add import button to the If statement
        If (Me.GISFileGrid.Rows > 1) Then
            ImportButton.Enabled = True
            RemoveFile.Enabled = True
        Else
            ImportButton.Enabled = False
            RemoveFile.Enabled = False
        End If
    End Sub

    'Clears the grid
    'CG_GI_05_0010 03/26/2015 Renamed ClearGrid to ResetandCloseForm, CG_GI_05_0010 03/26/2015 Added Close, removed Reset of FilesLoadedAndStoredFlag
    Private Sub ResetandCloseForm()
        ' All per-session state is reset before closing, so the next session starts with no pipe
        ' file and key 1.
        PrivPipesAlreadyLoaded = False
        EGISWrapperDictionary.Clear()  'CG_GIS_GI_0002 11/24/2014 - Added this line to clear the dictionary once the Files to import form is reopened after clearing the previous form.
        FileCounter = 0

        GISFileGrid.Rows = 1
        EnableDisableRemoveFileandImportButtons()

        Close()  'CG_GI_05_0010 03/26/2015 Added Close
    End Sub

    '-------------------------- Start Add CG_Gis_Gis_0010 11/26/2014 ---------------------------------
    'This event is triggered before each cell becomes an editable cell
    'Column 0 is not editable; column 1 gets the junction types combobox unless it holds the pipe file
    Private Sub GISFileGrid_BeforeEdit(sender As System.Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GISFileGrid.BeforeEdit

        If e.Row <= 0 Then
            Exit Sub
        End If

        With GISFileGrid
            Select Case e.Col
                'No editing column
                Case 0
                    ' The file name column is read-only.
                    e.Cancel = True
                Case 1
                    ' CG_UI_03_0030 03/02/2015 Reimplemented code
                    If .Cell(Classic.CellPropertySettings.flexcpText, e.Row, e.Col) <> "Pipes" Then
                        'Populate junction types into the combobox
                        CType(.ColumnCollection(e.Col), RowCol).ComboList = PrivJunctionsForComboBox
                    Else
                        'Cancel edit if a pipe file already exists in the dictionary
                        e.Cancel = True
                        Exit Sub
                    End If
                Case 2
                    'Called scaling sub at CellButtonClick event instead of BeforeEdit to avoid multiple displays of data
                Case 3
                    'CG_GI_05_0010 03/26/2015 Removed Fuzz Logic
            End Select
        End With
    End Sub
    '-------------------------- End Add -------------------------------------------------------------------------

    '-------------------------- Start Add CG_Gis_Gis_0002 11/18/2014 ---------------------------------
    Private Sub GISFileGrid_ComboCloseUp(sender As System.Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GISFileGrid.ComboCloseUp

        With GISFileGrid
            If e.Row > 0 Then 'Skip column headings.
                Select Case e.Col
                    Case 1
                        'CG_Gis_Gis_0005 11/18/2014 Moved code to check the object type of the EGIS wrapper dictionary so all can be set at once
                        Dim objectType As String = CStr(.ComboItem(.ComboIndex)) 'Get the object type of the current file.

                        ' An item that matches none of these strings leaves JunctionObjectType
                        ' unchanged. "Pumps" and "Reservoirs" are accepted even though the combo
                        ' list does not offer them.
                        If objectType = "Branches" Then
                            EGISWrapperDictionary(e.Row).JunctionObjectType = JunctionTypeEnum.BRANCH
                        ElseIf (objectType = "Pumps" OrElse objectType = "Compressors/Fans") Then
                            EGISWrapperDictionary(e.Row).JunctionObjectType = JunctionTypeEnum.PUMP
                        ElseIf (objectType = "Reservoirs" OrElse objectType = "Tanks") Then
                            EGISWrapperDictionary(e.Row).JunctionObjectType = JunctionTypeEnum.TANK
                        ElseIf objectType = "Valves" Then
                            EGISWrapperDictionary(e.Row).JunctionObjectType = JunctionTypeEnum.VALVE
                        End If
                End Select
            End If
        End With

    End Sub

    Private Sub GISFileGrid_CellButtonClick(sender As System.Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GISFileGrid.CellButtonClick

        With GISFileGrid
            If e.Row > 0 Then 'Skip column headings.
                Select Case e.Col
                    Case 2
                        ' e.Row is used directly as the dictionary key.
                        GISScalingForm.GisFileScalingUserControl1.PrepareDisplayData(EGISWrapperDictionary(e.Row)) 'Prepare the scaling form with the data from the files.
                        GISScalingForm.ShowDialog()

                        ' The file is rescaled with the form-level values after the scaling dialog
                        ' closes. The cell text below is then built from the wrapper's own values.
                        EGISWrapperDictionary(e.Row).ScalePipeLengths(UserGridPoints, UserScalePoints)

                        .Cell(Classic.CellPropertySettings.flexcpText, e.Row, e.Col) = CStr(EGISWrapperDictionary(e.Row).UserGridPoints) & "/" & CStr(EGISWrapperDictionary(e.Row).UserScalePoints) & " " & EGISWrapperDictionary(e.Row).SelectedUnits
                End Select
            End If

        End With

    End Sub

    Private Sub RemoveFile_Click(sender As System.Object, e As EventArgs) Handles RemoveFile.Click
        'Backup EGISWrapperDocument
        Dim TempEGISWrapperDocument As New Dictionary(Of Integer, EGISWrapper)(EGISWrapperDictionary)

        'Set the current row
        With Me.GISFileGrid
            Dim CurrentRow As Integer = .Row
            If CurrentRow > 0 Then
                EGISWrapperDictionary.Clear()
                RemoveCellButtons()
                FileCounter = 0
                .Rows = 1
                Dim KeyVariable As Integer
                Dim ValueVariable As EGISWrapper
                ' The remaining files are re-added in order with keys renumbered from 1, so rows
                ' still match keys after the selected one is left out.
                For Each Pair As KeyValuePair(Of Integer, EGISWrapper) In TempEGISWrapperDocument 'Add all files back except the removed one
                    KeyVariable = Pair.Key
                    ValueVariable = Pair.Value

                    ' The grid row selected when the button was clicked is the key left out.
                    If KeyVariable = CurrentRow Then 'If KeyVariable of the element matches the row, don't add to the grid
                        'CG_GIS_GI_0077 12/01/2014 - added the following elseif statements to ensure the grid is properly filled with the correct data
                        If ValueVariable.ShapeFileObjectType = objtypesEnum.objtypePipe Then
                            ' Removing the pipe file allows another pipe file to be added.
                            PrivPipesAlreadyLoaded = False
                        End If

                    Else 'Otherwise, add to the grid
                        FileCounter += 1
                        EGISWrapperDictionary.Add(FileCounter, ValueVariable)

                        'CG_GIS_GI_0077  12/04/2014 - added code to find the object type of the stored files then get get the variable and listbox string to load into the combo grid.
                        If ValueVariable.ShapeFileObjectType = 0 Then
                            PrivPipesAlreadyLoaded = True
                        End If
                        'Determine the enumeration of the current row in the grid.
                        Dim objecttype As String = Nothing 'Declare the objecttype variable as nothing

                        Dim ShortFileName As String = CommonFiles.TrimFileName(EGISWrapperDictionary(FileCounter).FilePath, 90)
                        Select Case EGISWrapperDictionary(FileCounter).ShapeFileObjectType 'Load the grid based upon the objecttype.
                            Case objtypesEnum.objtypePipe
                                objecttype = "Pipes"
                            Case objtypesEnum.objtypeJct
                                ' These strings mirror the combo list, so a rebuilt row shows the
                                ' same text the user picked.
                                Select Case EGISWrapperDictionary(FileCounter).JunctionObjectType 'Load the object type into the grid.
                                    Case JunctionTypeEnum.BRANCH
                                        objecttype = "Branches"
                                    Case JunctionTypeEnum.PUMP
                                        objecttype = "Compressors/Fans"
                                    Case JunctionTypeEnum.TANK
                                        objecttype = "Tanks"
                                    Case JunctionTypeEnum.VALVE
                                        objecttype = "Valves"
                                End Select
                        End Select

                        'CG_GIS_GI_0077  12/04/2014 - added code to load the removed files into the grid as if new files were added
                        .AddItem(ShortFileName & vbTab & objecttype & vbTab & CStr(EGISWrapperDictionary(FileCounter).UserGridPoints) & "/" & CStr(EGISWrapperDictionary(FileCounter).UserScalePoints) & " " & EGISWrapperDictionary(FileCounter).SelectedUnits)
                        AddButtonToRow(FileCounter, 3)
                    End If
                Next
                TempEGISWrapperDocument.Clear()
                TempEGISWrapperDocument = Nothing
            End If
        End With
        EnableDisableRemoveFileandImportButtons()
    End Sub

    Private Sub ImportButton_Click(sender As System.Object, e As EventArgs) Handles ImportButton.Click
        ' The form is hidden before placement so the workspace can be used while objects are
        ' placed.
        Me.Hide()  'Hide this form from view
        ' The dictionary is handed over and then cleared by ResetandCloseForm right after this
        ' call, so placement has to finish with its contents before returning.
        FORMWorkspace.GISPlaceComponents(EGISWrapperDictionary)  'Start process of placing objects
        ResetandCloseForm()
    End Sub

    '++++++++++++++++++++++++++++++++++++ Start Button Control Sub Codes +++++++++++++++++++++++++++++++++++++
    'CG_Gis_Gis_0001 11/3/2014

    Friend Class HostedControl
        Friend _flex As C1FlexGrid
        Friend _ctl As Control
        Friend _row As Row
        Friend _col As Column
        Friend Sub New(ByVal flex As C1FlexGrid, ByVal hosted As Control, ByVal row As Integer, ByVal col As Integer)
            _flex = flex
            _ctl = hosted
            _row = flex.Rows(row)
            _col = flex.Cols(col)
            _flex.Controls.Add(_ctl)
        End Sub
        Friend Function UpdatePosition() As Boolean
            Dim row As Integer = _row.Index
            Dim col As Integer = _col.Index

            ' An Index below zero means the row or column is no longer in the grid. The caller
            ' gets False and the control is left as it is.
            If row < 0 OrElse col < 0 Then
                Return False
            End If

            Dim r As Rectangle = _flex.GetCellRect(row, col, False)
            ' A button whose cell has no size or is scrolled outside the client area is hidden
            ' rather than drawn over other controls.
            If (r.Width <= 0 OrElse r.Height <= 0) OrElse (Not r.IntersectsWith(_flex.ClientRectangle)) Then
                _ctl.Visible = False
            Else
                _ctl.Bounds = r
                _ctl.Visible = True
            End If
            Return True
        End Function
    End Class

    '++++++++++++++++++++++++++++++++++++ End Button Control Sub Codes +++++++++++++++++++++++++++++++++++++++

    'CG_Gis_Gis_0019 02/13/2015
    Private Sub GISFileGrid_OwnerDrawCell(sender As System.Object, e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GISFileGrid.OwnerDrawCell

        'Row Style (rows 1 to 8)
        Dim HeaderStyle As C1.Win.C1FlexGrid.CellStyle = GISFileGrid.Styles.Add("RowStyle")
        HeaderStyle.Font = New Font("屧峕", 12, FontStyle.Regular, GraphicsUnit.Point, CType(134, Byte))

        ' The style is applied to a fixed range of rows 1 to 8 across all columns, whatever the
        ' number of listed files.
        Dim HeaderRange As C1.Win.C1FlexGrid.CellRange = GISFileGrid.GetCellRange(1, 1, 8, GISFileGrid.Cols - 1)
        HeaderRange.Style = GISFileGrid.Styles("RowStyle")

        e.Handled = True
    End Sub

    'This method is repainted everytime the grid is updated
    Private Sub GISFileGrid_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles GISFileGrid.Paint
        'Updates the Hosted Control with Mapping Button
        For Each cbtn As HostedControl In CellButtonArrayList
            ' Hosted buttons are not cells, so they are moved back over their cells after every
            ' repaint, scroll or row change.
            cbtn.UpdatePosition()
        Next
    End Sub

    Private Sub Button_Click(sender As Object, e As EventArgs)

        Dim cell As Windows.Forms.Button = CType(sender, Windows.Forms.Button)
        Dim MapData As New DataMappingForm

        ' The button's Tag holds its row, and CInt turns it back into the dictionary key.
        Select Case EGISWrapperDictionary(CInt(cell.Tag)).ShapeFileObjectType
            Case objtypesEnum.objtypePipe
                ' Pipe files get no elevation mapping, only the label column. All junction types
                ' pass the same label, elevation and units.
                MapData.LoadData(Me, EGISWrapperDictionary(CInt(cell.Tag)), ApplyDataMapToOthers, LabelColumnText, Nothing, Nothing)
                MapData.ShowDialog(Me)
            Case objtypesEnum.objtypeJct
                Select Case EGISWrapperDictionary(CInt(cell.Tag)).JunctionObjectType
                    Case JunctionTypeEnum.BRANCH
                        MapData.LoadData(Me, EGISWrapperDictionary(CInt(cell.Tag)), ApplyDataMapToOthers, LabelColumnText, ElevationColumnText, ElevationUnits)
                        MapData.ShowDialog(Me)
                    Case JunctionTypeEnum.PUMP
                        MapData.LoadData(Me, EGISWrapperDictionary(CInt(cell.Tag)), ApplyDataMapToOthers, LabelColumnText, ElevationColumnText, ElevationUnits)
                        MapData.ShowDialog(Me)
                    Case JunctionTypeEnum.TANK
                        MapData.LoadData(Me, EGISWrapperDictionary(CInt(cell.Tag)), ApplyDataMapToOthers, LabelColumnText, ElevationColumnText, ElevationUnits)
                        MapData.ShowDialog(Me)
                    Case JunctionTypeEnum.VALVE
                        MapData.LoadData(Me, EGISWrapperDictionary(CInt(cell.Tag)), ApplyDataMapToOthers, LabelColumnText, ElevationColumnText, ElevationUnits)
                        MapData.ShowDialog(Me)
                    Case Else

                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Apply the data mapping column to all other files of the same object type
    ''' </summary>
    ''' <param name="WhatToMap">The element to Map</param>
    ''' <param name="ColumnTextToMap">The column text to link to</param>
    ''' <param name="UnitsToMap">The column's units</param>
    ''' <remarks></remarks>
    Friend Sub ApplyDataMappingToOthers(ByVal WhatToMap As String, ByVal ColumnTextToMap As String, ByRef UnitsToMap As String)

        ' Select Case follows Option Compare Text, so "label" also matches. Any other value only
        ' turns the flag on.
        Select Case WhatToMap
            Case "Label"
                LabelColumnText = ColumnTextToMap
            Case "Elevation"
                ElevationColumnText = ColumnTextToMap
                ElevationUnits = UnitsToMap
        End Select

        ' The flag stays on, with the last mapped columns, until StopApplyingDataMappingToOthers
        ' is called.
        ApplyDataMapToOthers = True

    End Sub

    Friend Sub StopApplyingDataMappingToOthers()

        ApplyDataMapToOthers = False

    End Sub

    Private Sub GISFileGrid_MouseHover(sender As System.Object, e As System.EventArgs) Handles GISFileGrid.MouseHover

    End Sub

    Private Sub GISFileGrid_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles GISFileGrid.MouseClick

        ' A tooltip is shown only for the file name column, and only when the full path is longer
        ' than the 90 characters shown in the cell.
        If (GISFileGrid.MouseCol = 0) AndAlso (GISFileGrid.MouseRow > 0) AndAlso (EGISWrapperDictionary(GISFileGrid.MouseRow).FilePath.Length > 90) Then
            ToolTip1.SetToolTip(GISFileGrid, EGISWrapperDictionary(GISFileGrid.MouseRow).FilePath)
            ToolTip1.InitialDelay = 0
            ToolTip1.AutoPopDelay = 5000

        End If

    End Sub

End Class
