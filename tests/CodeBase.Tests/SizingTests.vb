Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The automated sizing set-up (SizingSetup.ShowSizingSetup): common-size groups, design
''' requirements named with NameForm, and the groups' and requirements' file sections.
''' </summary>
Public Class SizingTests

    ''' <summary>A dialog step: the first visible form Match accepts gets Act (queued on its thread).</summary>
    Private Class DialogStep
        ''' <summary>
        ''' Tested against each visible open form on every timer tick, but only for the step at the
        ''' head of the queue, so a form meant for a later step is passed over until its turn.
        ''' </summary>
        Public Match As Func(Of Form, Boolean)
        ''' <summary>
        ''' Run later through the form's BeginInvoke, not inside the tick; an exception from it is
        ''' kept and the form is closed so the run can go on.
        ''' </summary>
        Public Act As Action(Of Form)
    End Class

    Private Shared Function [Step](match As Func(Of Form, Boolean), act As Action(Of Form)) As DialogStep
        Return New DialogStep With {.Match = match, .Act = act}
    End Function

    ''' <summary>Closes the next message box, keeping its text in Messages.</summary>
    Private Shared Function AnswerMessage(messages As List(Of String)) As DialogStep
        ' The form is recognised by its type's name, and the shown text is read from its private
        ' field msgbox_text by reflection; closing the form lets the code that showed the box
        ' carry on.
        Return [Step](Function(f) f.GetType().Name = "MessageBoxForm",
                      Sub(f)
                          messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                          f.Close()
                      End Sub)
    End Function

    ''' <summary>Runs Body in the started program while a timer applies Steps, in order, to the forms that show up.</summary>
    Private Shared Sub RunSta(body As Action, ParamArray steps() As DialogStep)
        Dim failure As Exception = Nothing
        Dim unanswered As Integer
        Assert.Equal("", TestProgram.Run(
            Sub()
                ' Steps are used up strictly in the order given: each tick checks forms only
                ' against the head, and the Exit For below takes at most one step per tick.
                Dim queue As New Queue(Of DialogStep)(steps)
                ' A Windows Forms timer ticks on the UI thread's message loop, so it keeps firing
                ' while Body or an Act sits in a modal dialog's loop; that is how later steps
                ' answer dialogs opened by earlier ones.
                Dim timer As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler timer.Tick,
                    Sub()
                        If queue.Count = 0 Then Return
                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                            If f.Visible AndAlso queue.Peek().Match(f) Then
                                Dim s As DialogStep = queue.Dequeue()
                                ' Queued rather than run here, so the tick handler returns before
                                ' Act, which may itself open modal dialogs, blocks.
                                f.BeginInvoke(New MethodInvoker(
                                    Sub()
                                        Try
                                            s.Act(f)
                                        Catch ex As Exception
                                            ' Closing the form lets the code waiting on it return,
                                            ' so Body finishes and the failure is reported instead
                                            ' of the run hanging.
                                            failure = ex
                                            f.Close()
                                        End Try
                                    End Sub))
                                Exit For
                            End If
                        Next
                    End Sub
                timer.Start()
                body()
                timer.Stop()
                ' Counted after Body returns: a step whose form never appeared stays in the queue
                ' and fails the check below.
                unanswered = queue.Count
            End Sub, False))
        ' Rethrown with the whole ToString so the stack trace from the UI thread shows in the
        ' test's failure message.
        If failure IsNot Nothing Then Throw New Exception(failure.ToString())
        Assert.Equal(0, unanswered)
    End Sub

    ''' <summary>
    ''' A new model under demo option 1 with Count pipes numbered 10, 20, ...; no groups and no
    ''' design requirements.
    ''' </summary>
    Private Shared Sub NewModel(count As Integer)
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                ' Index 0 is left as it is; pipes sit at 1 to Count with numbers ten times the
                ' index, so NewModel(4) gives P10, P20, P30 and P40.
                ReDim Preserve PipeObj(count)
                For p As Integer = 1 To count
                    PipeObj(p) = New CPipe With {.Number = 10 * p, .PipeIndex = p}
                Next
                MaxPipeIndex = count
                ' A new constraint manager drops design requirements left in the shared module
                ' state by an earlier test.
                Optimization.PipeConstraints = New CConstraintManager
                Optimization.PipeConstraints.InitializeConstraintTypes(-1)
            End Sub))
    End Sub

    ''' <summary>Clicks step button Index of the set-up's button strip where it is drawn.</summary>
    Private Shared Sub ClickStep(setup As SizingConfigPanelForm, index As Integer)
        Dim strip As DevExpress.XtraBars.Docking2010.WindowsUIButtonPanel = setup.PNL_SizingButtonPanel
        Dim bounds As IList
        Using g As System.Drawing.Graphics = strip.CreateGraphics()
            ' The button rectangles are measured with a Graphics from the strip itself, so they
            ' match where the strip draws its buttons.
            bounds = strip.ButtonBounds(g)
        End Using
        Dim r As System.Drawing.Rectangle = bounds(index).Value
        ' OnMouseClick is protected, so it is invoked by reflection at the rectangle's centre: a
        ' button at X 100 with Width 60 is clicked at X 130.
        GetType(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(strip,
            {New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)})
    End Sub

    Private Shared Function Links() As Integer()
        ' LinkData of pipes 1 to MaxPipeIndex in index order, index 0 left out.
        Return Enumerable.Range(1, MaxPipeIndex).Select(Function(p) PipeObj(p).LinkData).ToArray()
    End Function

    <Fact>
    Public Sub SetUpCommonSizeGroupsAndANamedDesignRequirement()
        NewModel(4)
        ' Pipes 1, 3 and 4 are sized; pipe 2 is not, and its LinkData 7 is a marker that each
        ' option below must leave alone.
        For Each p As Integer In {1, 3, 4}
            PipeObj(p).OptimizeFlag = 4
        Next
        PipeObj(2).LinkData = 7
        Dim allInOne(), separate(), custom() As Integer
        Dim tree As New List(Of String)
        Dim panelCaption As String = ""
        Dim listed As New List(Of String)
        Dim messages As New List(Of String)

        ' The later steps answer dialogs opened from inside the first step's Act: BTN_CreateCSG
        ' brings up GroupManagerForm, and BTN_CreateConstraintSet a NameForm that is first
        ' confirmed empty, refused with a message, and then given a name.
        RunSta(AddressOf SizingSetup.ShowSizingSetup,
            [Step](Function(f) TypeOf f Is SizingConfigPanelForm,
                Sub(f)
                    Dim setup As SizingConfigPanelForm = CType(f, SizingConfigPanelForm)
                    ' Step button 1 puts the common-size group page in the left panel; button 3
                    ' later puts the design requirements page there.
                    ClickStep(setup, 1)
                    Dim groups As SizingComSizeGroupUC = CType(setup.SplitContainerControl1.Panel1.Controls(0), SizingComSizeGroupUC)
                    groups.OPT_AllSameCSG.Checked = True
                    ' All in one: pipes 3 and 4 take LinkData 1, the index of pipe 1, giving {-1,
                    ' 7, 1, 1}.
                    allInOne = Links()
                    groups.OPT_SeparateCSG.Checked = True
                    ' Separate groups set every sized pipe's link to 0.
                    separate = Links()
                    groups.OPT_CustomCSG.Checked = True
                    ' Custom groups come from GroupManagerForm; once Mains holds P30 and P40, pipe
                    ' 3 is its basis, pipe 4 links to index 3, and pipe 1 drops back to 0.
                    groups.BTN_CreateCSG.PerformClick()
                    custom = Links()
                    For Each n As TreeNode In groups.TVW_Links.Nodes
                        ' Each top node's text followed by its children's, each after a ">", so a
                        ' node with two children reads like P30>P40.
                        tree.Add(n.Text & String.Concat(n.Nodes.Cast(Of TreeNode).Select(Function(c) ">" & c.Text)))
                    Next
                    ClickStep(setup, 3)
                    panelCaption = setup.SplitContainerControl1.Panel1.Text
                    Dim requirements As SizingDesignRequirementsUC = CType(setup.SplitContainerControl1.Panel1.Controls(0), SizingDesignRequirementsUC)
                    requirements.BTN_CreateConstraintSet.PerformClick()
                    ' Read straight after the click: the new set is selected, and because the
                    ' empty name was refused it is the only entry.
                    listed.Add(requirements.LST_ConstraintDataSets.AFTListSelectedNameText())
                    listed.Add(CStr(requirements.LST_ConstraintDataSets.Items.Count))
                    setup.Close()
                End Sub),
            [Step](Function(f) TypeOf f Is GroupManagerForm,
                Sub(f)
                    Dim manager As GroupManagerForm = CType(f, GroupManagerForm)
                    manager.TXT_GroupName.Text = "Mains"
                    ' Item indexes start at 0 and the list shows the four pipes in order, so items
                    ' 2 and 3 are P30 and P40.
                    manager.LST_Pipes.SetItemChecked(2, True)
                    manager.LST_Pipes.SetItemChecked(3, True)
                    manager.BTN_OK.PerformClick()
                End Sub),
            [Step](Function(f) TypeOf f Is NameForm, Sub(f) CType(f, NameForm).BTN_OK.PerformClick()),
            AnswerMessage(messages),
            [Step](Function(f) TypeOf f Is NameForm,
                Sub(f)
                    CType(f, NameForm).TXT_Name.Text = "Max Velocity"
                    CType(f, NameForm).BTN_OK.PerformClick()
                End Sub))

        ' Only pipes being sized (OptimizeFlag 4 and up) are linked: the first is the basis (-1).
        Assert.Equal({-1, 7, 1, 1}, allInOne)
        Assert.Equal({0, 7, 0, 0}, separate)
        Assert.Equal({0, 7, -1, 3}, custom)
        Dim g As Integer = WkspGroups.GetGroupNameIndex("Mains")
        Assert.Equal(CGroup.grouptypeEnum.grouptypeCommonSize, WkspGroups.Group(g).GroupType)
        ' The group keeps pipe numbers, not indexes: 30 and 40 rather than 3 and 4.
        Assert.Equal({30, 40}, {WkspGroups.Group(g).PipeTag(1), WkspGroups.Group(g).PipeTag(2)})
        Assert.Equal({"P10", "P20", "P30>P40"}, tree.ToArray())
        Assert.Equal("Design Requirements", panelCaption)
        Assert.Equal({"No name was entered."}, messages.ToArray())
        Assert.Equal({"Max Velocity", "1"}, listed.ToArray())
        Assert.Equal("Max Velocity", Optimization.PipeConstraints.ConstraintSet(1).SetName)
    End Sub

    <Fact>
    Public Sub NameFormRefusesBadCharactersAnEmptyNameAndOnlyNumbers()
        Dim messages As New List(Of String)
        Dim results As New List(Of DialogResult)
        RunSta(
            Sub()
                ' Shown modeless so Body can fill in the box and press OK itself; only the message
                ' boxes raised from the OK click are left to the timer steps.
                Dim nameDialog As New NameForm
                nameDialog.Show()
                ' Load resets DontAllowOnlyNumeric, so the callers set it once the form is loaded.
                nameDialog.CharsNotAllowed = "\/:"
                nameDialog.DontAllowOnlyNumeric = True
                ' One text per rule: a refused character, blanks only (counted as no name), a
                ' number with spaces around it, and last an accepted name.
                For Each text As String In {"a/b", "   ", " 0.1 ", "Set 1"}
                    nameDialog.TXT_Name.Text = text
                    nameDialog.BTN_OK.PerformClick()
                    ' A refused name leaves DialogResult at None, so the form stays open for the
                    ' next try; only Set 1 gives OK.
                    results.Add(nameDialog.DialogResult)
                Next
            End Sub,
            AnswerMessage(messages), AnswerMessage(messages), AnswerMessage(messages))

        Assert.Equal({"The name cannot contain any of the following characters: \/:", "No name was entered.", "The name cannot be only numeric."}, messages.ToArray())
        Assert.Equal({DialogResult.None, DialogResult.None, DialogResult.None, DialogResult.OK}, results.ToArray())
    End Sub

    <Fact>
    Public Sub DesignRequirementsSectionReadsBackWithEveryName()
        NewModel(1)
        ' Sets created in code take a repeated name such as C without complaint.
        For Each name As String In {"B", "C", "C"}
            Optimization.PipeConstraints.CreateConstraintSet(name)
        Next

        ' The program's file numbers belong to its own assembly: READMOD opens and closes them.
        Dim path As String = IO.Path.GetTempFileName()
        Dim fileNum As Integer = READMOD.newFreeFile()
        READMOD.NewFileOpen(fileNum, path, OpenMode.Output)
        SizingDesignRequirementsUC.WriteDesignRequirements(fileNum, 1, Optimization.PipeConstraints.NumConstraintSets)
        READMOD.NewFileClose(fileNum)
        ' An extra set made before the read shows that reading through an AFTFile replaces the
        ' model's sets: the check below finds only B, C and C.
        Optimization.PipeConstraints.CreateConstraintSet("From another model")
        Dim msg As String = ""
        SizingDesignRequirementsUC.ReadDesignRequirements(New AFTFile(fileNum, path, msg))
        Assert.Equal({"B", "C", "C"}, Enumerable.Range(1, Optimization.PipeConstraints.NumConstraintSets).Select(Function(i) Optimization.PipeConstraints.ConstraintSet(i).SetName).ToArray())

        ' Loaded into the model again (Load...): its sets are added, names in use too. Read on from
        ' there, the section is behind: not found.
        READMOD.NewFileOpen(fileNum, path, OpenMode.Input)
        Assert.True(SizingDesignRequirementsUC.ReadDesignRequirements(fileNum))
        Assert.False(SizingDesignRequirementsUC.ReadDesignRequirements(fileNum))
        READMOD.NewFileClose(fileNum)
        ' Three sets from the AFTFile read plus the same three added again make 6.
        Assert.Equal(6, Optimization.PipeConstraints.NumConstraintSets)
    End Sub

    <Fact>
    Public Sub GroupsAreSavedAndReadBack()
        NewModel(3)
        ' AddPipe takes pipe numbers, here P30 and P10 of NewModel(3), added out of order.
        WkspGroups.AddGroup("Mains", CGroup.grouptypeEnum.grouptypeCommonSize)
        WkspGroups.Group(1).AddPipe(30)
        WkspGroups.Group(1).AddPipe(10)
        WkspGroups.AddGroup("Everything")
        WkspGroups.Group(2).AddSubGroup("Mains")
        WkspGroups.AddGroup("Air")
        WkspGroups.Group(3).ParseData("Air,1,20,0,0,2,1")
        ' BuildData strings taken before saving are the yardstick for the read-back; Air's, made
        ' by ParseData, must come back as the very same text.
        Dim saved() As String = Enumerable.Range(1, 3).Select(Function(i) WkspGroups.Group(i).BuildData()).ToArray()
        Assert.Equal("Air,1,20,0,0,2,1", saved(2))

        Dim path As String = IO.Path.GetTempFileName()
        Dim fileNum As Integer = READMOD.newFreeFile()
        READMOD.NewFileOpen(fileNum, path, OpenMode.Output)
        WkspGroups.SaveAllGroups(fileNum)
        READMOD.NewFileClose(fileNum)
        ' Cleared so that every group found afterwards came from the file.
        WkspGroups.ClearAllGroups()
        Dim records As Integer, errLocation As String = ""
        READMOD.NewFileOpen(fileNum, path, OpenMode.Input)
        ' ReadAllGroups is called only after LoadHeadingData has found the [GROUPS] heading in the
        ' saved file.
        READMOD.LoadHeadingData(fileNum, "[GROUPS]", records, False, True)
        WkspGroups.ReadAllGroups(fileNum, errLocation)
        READMOD.NewFileClose(fileNum)

        ' Equal strings in equal order mean the count, order and contents of the groups all
        ' survive the round trip.
        Assert.Equal(saved, Enumerable.Range(1, WkspGroups.NumGroups).Select(Function(i) WkspGroups.Group(i).BuildData()).ToArray())
        ' Pipe 30 belongs to "Everything" only through its sub-group "Mains".
        Assert.Equal(-1, WkspGroups.GetObjIndexInGroup(2, COMPDATA.objtypesEnum.objtypePipe, 30, True, True))
    End Sub

End Class
