''' <summary>
''' Sets are identified by their index in PipeConstraints, while pipes refer to them by name, so
''' renaming or deleting a set must also update every pipe that uses it.
''' </summary>
Public Class SizingDesignRequirementsUC
    ' This UserControl contains the entire contents of the constraint set definition tab. It was moved
    ' here for efficiency because the constraint set UI is a large one. Rather than instantiating
    ' everything up front (too slow), we are going to instantiate parts of it only when we need it.

#Region "Local Enumerations"
    ''' <summary>
    ''' Values follow the order of the items in the context menu: Delete, Rename, Save, Save All,
    ''' Load.
    ''' </summary>
    Private Enum ActionEnum
        ActionDelete = 1
        ActionRename = 2
        ActionSave = 3
        ActionSaveAll = 4
        ActionLoad = 5
    End Enum
#End Region

#Region "Class-Level Variables"
    ''' <summary>
    ''' -1 means no set is being edited, 0 means a new set is being created, and a value above 0 is
    ''' the index of an existing set.
    ''' </summary>
    Private CurrentDesignReqIndex As Integer = -1
#End Region

#Region "Design Requirement Events Methods, And Procedures"
    Private Sub BTN_CreateConstraintSet_Click(sender As System.Object, e As System.EventArgs) Handles BTN_CreateConstraintSet.Click
        ' Creates a new constraint set.
        Dim DesignReqNameForm As NameForm = New NameForm()
        Dim NewDesignReqName As String
        If (EXE_Mode) Then
            ' Errors are suppressed only when EXE_Mode is set; otherwise they are raised normally.
            On Error Resume Next
        End If

        ' If we were editing a set already, then update the set before creating a new one
        If (CurrentDesignReqIndex > 0) Then UpdateCurrentDesignReq()

        ' Get a new set name
        With DesignReqNameForm
            .Text = "New Design Requirement Name"
            .LBL_Header.Text = "Design Requirement Name:"
            If (.ShowDialog(Me) = System.Windows.Forms.DialogResult.Cancel) Then Exit Sub
        End With

        ' A blank or all-space name abandons creation before any set is made.
        If (DesignReqNameForm.TXT_Name.Text.Trim() = "") Then Exit Sub
        NewDesignReqName = DesignReqNameForm.TXT_Name.Text.Trim()

        ' set the current index to "new" and reset the treeview to display no nodes
        CurrentDesignReqIndex = 0
        ' The index stays 0 until CreateConstraintSet returns the real index of the new set.
        ResetDesignReqArea(True)

        ' Actually create the set
        With PipeConstraints
            ' The returned index is stored as the list item's value, which is how later code maps
            ' a selection back to a set.
            CurrentDesignReqIndex = .CreateConstraintSet(DesignReqNameForm.TXT_Name.Text.Trim())

            ' Now, add the new constraint set to the list
            LST_ConstraintDataSets.AFTListAdd(.ConstraintSet(CurrentDesignReqIndex).SetName, CurrentDesignReqIndex)
        End With

        ' Make this value shown as selected
        LST_ConstraintDataSets.AFTListSetSelectedItem(CurrentDesignReqIndex)
    End Sub

    Private Sub ResetDesignReqArea(ByRef LocalEnableFlag As Boolean)
        ' Handles all situations in which we are starting a new design requirement, editing an existing
        ' design requirement, or viewing a requirement
        '
        ' The implementation was removed, but the empty sub was kept. For pipe sizing, the implementation
        ' code is specific to "Constraint_Definition_Control.vb", and for Fathom it is largely
        ' implemented in the UC_Radial_Design code.
    End Sub

    Private Sub SizingDesignRequirementsUC_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Performs the initial setup of the constraint page. This includes the fonts and the images.
        CommonControls.SetFonts(Me)

        ' Make sure that the images are set correctly
        mDeleteSet.Image = My.Resources.aft16_Delete
        mRenameSet.Image = My.Resources.aft16_Label_Rename
        mSaveSet.Image = My.Resources.tl_Common_1004_save
        mSaveAllSets.Image = My.Resources.SaveAs
        mLoadSets.Image = My.Resources.aft16_load2


        If (ViewerVersion) Then
            Me.BTN_CreateConstraintSet.Visible = False
            Me.BTN_EditConstraintSet.Visible = False
        Else
            Dim DropDownArrow As Bitmap = My.Resources.ArrowDown
            ' Pixels of exactly this colour become transparent so only the arrow shows on the
            ' button.
            DropDownArrow.MakeTransparent(Color.FromArgb(212, 208, 200))
            BTN_EditConstraintSet.Image = DropDownArrow
            BTN_EditConstraintSet.ImageAlign = ContentAlignment.MiddleRight
        End If

        ' Now do a global page load
        LoadConstraintTypes()

        ' Load the other constraint information
        PipeConstraints.LoadConstraintList(LST_ConstraintDataSets)
        ' Runs the selection handler once by hand so the initial selection is handled the same way
        ' as a user change.
        LST_ConstraintDataSets_SelectedIndexChanged(LST_ConstraintDataSets, New System.EventArgs)

        ' Make sure that the proper data fields are set as active and that the fields are
        ' cleared as required.
        Call SetConstraintComboBoxIndices()
    End Sub

#End Region

#Region "Design Requirement Text And Combo Box Control Methods"
    ''' <summary>
    ''' Does nothing for -1 or 0, since neither refers to an existing set.
    ''' </summary>
    Private Sub UpdateCurrentDesignReq()
        ' Clears the parameters of the design requirement currently being edited.
        If (EXE_Mode) Then
            On Error Resume Next
        End If

        ' If the requirement is not defined, then exit the sub (the set does not exist)
        If (CurrentDesignReqIndex <= 0) Then Exit Sub

        ' Update the set with the current data fields and default data areas
        PipeConstraints.ConstraintSet(CurrentDesignReqIndex).ClearConstraintParams()
    End Sub
#End Region

#Region "Design Requirement File Menu Click Handlers"

    ''' <summary>
    ''' Acts on the selected list item, not on CurrentDesignReqIndex, and leaves no set being edited
    ''' afterwards.
    ''' </summary>
    Private Sub DeleteConstraintSet()
        ' Deletes the current constraint set.
        If (EXE_Mode) Then
            On Error Resume Next
        End If

        Dim i As Long, j As Integer, k As Integer, Answer As System.Windows.Forms.DialogResult, Cnt As Integer
        Dim TempArray() As String
        Dim TempString As String
        Dim InfoDialog As InfoForm

        ' Get a list of all pipes which are associated with the selected constraint set
        Cnt = 0
        ' Pipes are numbered 1 to MaxPipeIndex and each pipe's constraints 1 to NumConstraints.
        For i = 1 To GlobalMod.MaxPipeIndex
            ' Check the constraints
            For j = 1 To PipeObj(i).NumConstraints
                ' If the constraint name matches then add the pipe to the list
                If (PipeObj(i).ConstraintName(j) = LST_ConstraintDataSets.AFTListSelectedNameText()) Then
                    Cnt = Cnt + 1
                    ' The array is 1-based and element 0 is unused; three matches give
                    ' TempArray(1) to TempArray(3), passed with Cnt = 3.
                    ReDim Preserve TempArray(Cnt)
                    TempArray(Cnt) = PipeObj(i).NumberAndName()
                End If
            Next j
        Next i

        ' If Cnt > 0 then a pipe was found with the set data, inform the user
        If (Cnt > 0) Then
            InfoDialog = New InfoForm()
            With InfoDialog
                If (.HelpTopic = 0) Then .HelpTopic = 2521
                .Text = "Delete Design Requirement"
                .LBL_Header.Text = "Design Requirement Info:"
                .LBL_Question.Text = "Are you sure you want to delete the design requirement: " & LST_ConstraintDataSets.AFTListSelectedNameText() & "?"

                If (Cnt > 0) Then
                    With InfoDialog.LST_Info
                        If (Cnt = 1) Then
                            TempString = "This design requirement is being used by 1 pipe."
                        Else
                            TempString = "This design requirement is being used by " & Cnt & " pipes."
                        End If
                        .AFTListAdd(TempString)
                        .AFTListAdd("If you delete this design requirement, the pipes listed below will lose their design requirement data.")
                        .AFTListAdd("")
                    End With
                    .ShowOKCancelWithArray(TempArray, Cnt)
                Else
                    .ShowOKCancel()
                End If
                Answer = .ShowDialog(Me)
                ' Cancelling here leaves both the pipes and the set unchanged.
                If (Answer = System.Windows.Forms.DialogResult.Cancel) Then Exit Sub

                ' Delete constraint from each pipe
                For i = 1 To GlobalMod.MaxPipeIndex
                    ' Check the constraints
                    For j = 1 To PipeObj(i).NumConstraints
                        ' If the constraint name matches, then remove the constraint
                        If (PipeObj(i).ConstraintName(j) = LST_ConstraintDataSets.AFTListSelectedNameText()) Then
                            PipeObj(i).DeleteConstraint(j)
                            k = PipeObj(i).IsPipeDefined()
                        End If
                    Next j
                Next i
            End With
        End If

        ' Actually delete the constraint set
        j = LST_ConstraintDataSets.AFTListSelectedValue()
        ' When no pipe uses the set, the confirmation dialog is skipped and the set is deleted
        ' directly.
        With PipeConstraints
            ' Delete the set
            .DeleteConstraintSet(j)

            ' Reset the current constraint edit index
            CurrentDesignReqIndex = -1

            ' Now load the data sets
            .LoadConstraintList(LST_ConstraintDataSets)
        End With

        ' Now reload the constrain set info
        Call LoadContraintSetInfo()

    End Sub

    Private Sub LoadConstraintSet()
        ' Load a new set of constraint information sets.
        On Error Resume Next

        Dim FileNum As Integer, Answer As Integer
        Dim FileName As String
        Dim ErrorMessage As String

        ' Read in the file name
        With GlobalMod.FORMMDI.CMDialogOpen
            .ShowReadOnly = False
            .CheckPathExists = True
            .ShowHelp = False
            .Title = "Load Design Requirement"
            .Filter = "Data Files (*.dat)|*.dat|All Files (*.*)|*.*"
            .FilterIndex = 1
            .DefaultExt = "dat"
            .FileName = "*.dat"
            Answer = .ShowDialog()
            If (Answer = System.Windows.Forms.DialogResult.Cancel) Then Exit Sub

            ' Process input file
            If (Err.Number) Then
                ErrorMessage = "The following error occurred while opening data file:" & vbCrLf & vbCrLf
                ErrorMessage = ErrorMessage & Space(6) & WORKMOD.CMDialogErrorCheck(Err.Number)
                Beep()
                MsgBox(ErrorMessage, MsgBoxStyle.Exclamation, AFTAppName)
                Exit Sub
            End If
            FileName = GlobalMod.FORMMDI.CMDialogOpen.FileName
        End With

        ' Open the file
        FileNum = READMOD.newFreeFile()
        Call READMOD.NewFileOpen(FileNum, FileName, OpenMode.Input)

        ' Check for the header. If the header is not there, it may not be a valid file
        ' The file is closed before leaving.
        If Not ReadDesignRequirements(FileNum) Then
            Beep()
            MsgBox("This is not a valid Design Requirement file", MsgBoxStyle.Exclamation, AFTAppName)
            Call READMOD.NewFileClose(FileNum)
            Exit Sub
        End If

        ' The list is rebuilt after reading so the loaded sets appear in it.
        PipeConstraints.LoadConstraintList(LST_ConstraintDataSets)

        Call READMOD.NewFileClose(FileNum)
    End Sub

    ''' <summary>
    ''' Reads the [DESIGN REQUIREMENTS] section from the open file FileNum, searching on from its
    ''' current line, and adds its sets; False when the heading is not found. ReplaceSets first
    ''' deletes the sets there are.
    ''' </summary>
    Friend Shared Function ReadDesignRequirements(ByVal FileNum As Integer, Optional ByVal ReplaceSets As Boolean = False) As Boolean
        Dim Answer As Integer

        If ReplaceSets Then ClearDesignRequirements()
        Call READMOD.LoadHeadingData(FileNum, "[DESIGN REQUIREMENTS]", Answer, False, True)
        ' No lines means the heading was not found.
        If (Answer = 0) Then Return False

        ' Read in all of the constraint sets
        PipeConstraints.ReadConstraintSetsFromFile(FileNum, Answer)
        Return True
    End Function

    ''' <summary>
    ''' For the model file's reader: the model's sets become those of File's [DESIGN REQUIREMENTS]
    ''' section (none when it has none).
    ''' </summary>
    Friend Shared Sub ReadDesignRequirements(ByVal File As AFTFile)
        Dim Found As Integer

        ClearDesignRequirements()
        READMOD.LoadHeadingDataFromFile(File, "[DESIGN REQUIREMENTS]", Found)
        If Found > 0 Then PipeConstraints.ReadConstraintSetsFromFile(File.Number, Found)
    End Sub

    Private Shared Sub ClearDesignRequirements()
        Do While PipeConstraints.NumConstraintSets > 0
            PipeConstraints.DeleteConstraintSet(1)
        Loop
    End Sub

    Private Sub LoadConstraintTypes()
        ' Loads the types of constraints which could be available.
        '
        ' The implementation was removed, but the empty sub was kept. For pipe sizing, the implementation
        ' code is specific to being loaded by "Constraint_Definition_Control.vb"

        If (EXE_Mode) Then
            On Error Resume Next
        End If

    End Sub

    Private Sub LoadContraintSetInfo()
        ' Loads the information associated with the current constraint set being used.
        '
        ' The implementation was removed, but the empty sub was kept. For pipe sizing, the implementation
        ' code is specific to being loaded by "Constraint_Definition_Control.vb"

        If (EXE_Mode) Then
            On Error Resume Next
        End If

    End Sub

    Private Sub RenameConstraintSet()
        ' Renames the current constraint set.
        Dim k As Integer, x As Integer, y As Integer
        Dim Pipe As CPipe
        Dim OldName As String, NewName As String
        Dim RenameForm As New NameForm()

        If (EXE_Mode) Then
            On Error Resume Next
        End If

        ' Check for a valid selection
        If (LST_ConstraintDataSets.SelectedIndex < 0) Then Exit Sub

        ' Now rename it
        With RenameForm
            .Text = "Rename Design Requirement"
            .LBL_Header.Text = "Design Requirement Name:"
            With .TXT_Name
                .Text = LST_ConstraintDataSets.AFTListSelectedNameText()
                .Select(0, Len(.Text))
            End With
            ' A blank or all-space name abandons the rename with nothing changed.
            If (.ShowDialog(Me) = System.Windows.Forms.DialogResult.Cancel Or Len(Trim(.TXT_Name.Text)) = 0) Then Exit Sub
            ' OldName must be read from the list before the list text is changed, because pipes
            ' are matched on the old name.
            OldName = LST_ConstraintDataSets.AFTListSelectedNameText() : NewName = Trim(.TXT_Name.Text)
        End With

        ' Get the constraint set
        k = LST_ConstraintDataSets.AFTListSelectedValue()

        ' Change the name
        PipeConstraints.ConstraintSet(k).SetName = NewName

        ' Rename the constraint for all pipes
        For x = 1 To MaxPipeIndex
            Pipe = PipeObj(x)

            ' Is there a constraint named with the original name ?
            y = Pipe.GetConstraintIndexForPipe(OldName)
            If (y > 0) Then
                Pipe.RenameConstraint(y, NewName)
            End If
            Pipe = Nothing
        Next

        ' Change the name of the constraint in the constraint list
        LST_ConstraintDataSets.AFTListChangeNameText(LST_ConstraintDataSets.SelectedIndex, NewName)

    End Sub

    ''' <summary>
    ''' Index 0 saves only the selected set; any other value saves every set from 1 to
    ''' NumConstraintSets.
    ''' </summary>
    Private Sub SaveConstraintSet(ByVal Index As Integer)
        ' Saves a selected constraint set
        Dim ConstraintIndex As Integer, FileNum As Integer
        Dim Answer As Integer
        Dim ErrorMessage As String, FileName As String
        Dim EndIndex As Integer

        ' Errors are always suppressed here, so the Err.Number check below catches dialog errors.
        On Error Resume Next

        ' If we were editing a set already, then update the set before we try to save everything
        If (CurrentDesignReqIndex > 0) Then Call UpdateCurrentDesignReq()

        ' Check for a valid selection
        If ((LST_ConstraintDataSets.SelectedIndex = -1) And Index = 0) Then Exit Sub

        ' Get the name of the file
        With GlobalMod.FORMMDI.CMDialogSave
            .CheckPathExists = True
            .ShowHelp = False
            .OverwritePrompt = True
            .Title = "Save Design Requirement"
            .Filter = "Data Files (*.dat)|*.dat|All Files (*.*)|*.*"
            .FilterIndex = 1
            .DefaultExt = "dat"
            .FileName = "*.dat"
            Answer = .ShowDialog(Me)
            If (Answer = System.Windows.Forms.DialogResult.Cancel) Then Exit Sub

            ' Process input file
            If (Err.Number) Then
                ErrorMessage = "The following error occurred while saving data:" & vbCrLf & vbCrLf
                ErrorMessage = ErrorMessage & Space(6) & WORKMOD.CMDialogErrorCheck(Err.Number)
                Beep()
                MsgBox(ErrorMessage, MsgBoxStyle.Exclamation, AFTAppName)
                Exit Sub
            End If
            FileName = GlobalMod.FORMMDI.CMDialogSave.FileName
        End With

        ' If a single constraint set is to be saved
        If (Index = 0) Then
            ' Get the selected constraint set
            EndIndex = LST_ConstraintDataSets.AFTListSelectedValue()
            ' EndIndex holds the first set to write and ConstraintIndex the last, so saving
            ' selected set 3 gives both equal to 3.
            ConstraintIndex = EndIndex
        Else
            ' Or a bunch of constraint sets will be saved...
            EndIndex = 1
            ' With 5 sets this writes sets 1 to 5.
            ConstraintIndex = PipeConstraints.NumConstraintSets
        End If

        ' Open file
        FileNum = FreeFile()
        FileOpen(FileNum, GlobalMod.FORMMDI.CMDialogSave.FileName, OpenMode.Output)

        ' Write the header at the beginning of the file
        PrintLine(FileNum, AFTAppNameVer & " Constraint Sets")
        WriteDesignRequirements(FileNum, EndIndex, ConstraintIndex)

        ' Close output file
        FileClose(FileNum)

    End Sub

    ''' <summary>
    ''' Writes the [DESIGN REQUIREMENTS] section of sets EndIndex to ConstraintIndex to the open
    ''' file FileNum; the model file writes all sets (1 to NumConstraintSets).
    ''' </summary>
    Friend Shared Sub WriteDesignRequirements(ByVal FileNum As Integer, ByVal EndIndex As Integer, ByVal ConstraintIndex As Integer)
        Dim TempString As String
        Dim CheckIndex As Integer, NewIndex As Integer

        ' This heading must match the one LoadConstraintSet searches for, or saved files will be
        ' rejected as invalid.
        PrintLine(FileNum, "[DESIGN REQUIREMENTS]")

        ' Determine the number constraint sets
        TempString = "Number Design Requirement =" & CStr(ConstraintIndex - EndIndex + 1)
        ' The count is last minus first plus one; one selected set gives 1, and five sets give 5.
        PrintLine(FileNum, TempString)

        ' Write out the constraint sets
        For CheckIndex = EndIndex To ConstraintIndex
            ' Sets are renumbered from 1 in the file, so saving only set 3 writes it as set 1.
            NewIndex = CheckIndex - EndIndex + 1
            PipeConstraints.WriteConstraintSet(CheckIndex, FileNum, NewIndex)
        Next
    End Sub

    ' This sets the index of the combo boxes to default values.  This should not be used
    ' in conjunction with "ClearConstraintData" because it will fail during deletion of
    ' the last constraint.
    Private Sub SetConstraintComboBoxIndices()
        ' Sets the displayed indices for the constraint combo boxes.
        '
        ' There was no need for this implementation in Fathom, so this code was removed

    End Sub
#End Region


    Private Sub LST_ConstraintDataSets_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles LST_ConstraintDataSets.SelectedIndexChanged
        ' Called when the constraint set is changed. No processing is needed here.

    End Sub

    Private Sub BTN_EditConstraintSet_Click(sender As System.Object, e As System.EventArgs) Handles BTN_EditConstraintSet.Click
        ' The menu display was removed because Fathom has a simpler design

    End Sub
End Class
