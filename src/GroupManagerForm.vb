''' <summary>
''' Creates a named group of pipes, or changes which pipes an existing group of one type holds
''' (WkspGroups). The group keeps the pipes' numbers (tags).
''' </summary>
Friend Class GroupManagerForm
    Inherits Form

    ''' <summary>
    ''' LBL_Name labels whichever of TXT_GroupName and CMB_Groups is visible. The two sit at the
    ''' same spot, and SetUpGroupManagerForm shows only one of them.
    ''' </summary>
    Friend LBL_Name As New Label With {.Location = New Point(12, 12), .Size = New Size(276, 16)}
    Friend TXT_GroupName As New TextBox With {.Location = New Point(12, 30), .Size = New Size(276, 20)}
    Friend WithEvents CMB_Groups As New AFTComboBox With {.Location = New Point(12, 30), .Size = New Size(276, 21), .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend LBL_Pipes As New Label With {.Location = New Point(12, 60), .Size = New Size(276, 16), .Text = "&Pipes in the group:"}
    Friend LST_Pipes As New AFTCheckedListBox With {.Location = New Point(12, 78), .Size = New Size(276, 220), .CheckOnClick = True, .IntegralHeight = False}
    Friend WithEvents BTN_OK As New Button With {.Location = New Point(116, 310), .Size = New Size(84, 24), .Text = "&OK"}
    Friend WithEvents BTN_Cancel As New Button With {.Location = New Point(204, 310), .Size = New Size(84, 24), .Text = "&Cancel", .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' These are kept from SetUpGroupManagerForm so that BTN_OK_Click knows whether to add a group
    ''' and which type to give it.
    ''' </summary>
    Private mNewGroup As Boolean
    Private mGroupType As CGroup.grouptypeEnum

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(300, 346)
        Controls.AddRange(New Control() {LBL_Name, TXT_GroupName, CMB_Groups, LBL_Pipes, LST_Pipes, BTN_OK, BTN_Cancel})
        AcceptButton = BTN_OK
        CancelButton = BTN_Cancel
    End Sub

    ''' <summary>
    ''' Shows the window modally to create a group of GroupType (NewGroup) or to edit one;
    ''' DialogResult is OK when the group was made or changed.
    ''' </summary>
    Friend Sub SetUpGroupManagerForm(ByVal NewGroup As Boolean, ByVal GroupType As CGroup.grouptypeEnum)
        ' Kind goes into the caption, the name label and the nothing-to-edit message. Only
        ' grouptypeCommonSize gets its own wording; every other type reads "Group".
        Dim Kind As String = If(GroupType = CGroup.grouptypeEnum.grouptypeCommonSize, "Common Size Group", "Group")

        mNewGroup = NewGroup
        mGroupType = GroupType
        Text = If(NewGroup, "Create ", "Edit ") & Kind
        LBL_Name.Text = If(NewGroup, "&Name:", "&" & Kind & ":")
        TXT_GroupName.Visible = NewGroup
        CMB_Groups.Visible = Not NewGroup

        ' Each pipe from 1 to MaxPipeIndex is listed with its number as the item's value. That
        ' number, not the list position, is what IsPipeInGroup tests and what AddPipe and
        ' RemovePipe receive.
        LST_Pipes.BindStart()
        For p As Integer = 1 To MaxPipeIndex
            LST_Pipes.AFTListAdd(PipeObj(p).NumberAndName(), PipeObj(p).Number)
        Next
        LST_Pipes.BindEnd()

        If Not NewGroup Then
            CMB_Groups.BindStart()
            ' Each combo item's value is the group's index g in WkspGroups. The selection handler
            ' and BTN_OK_Click use it to fetch the group again.
            For g As Integer = 1 To WkspGroups.NumGroups
                If WkspGroups.Group(g).GroupType = GroupType Then CMB_Groups.AFTListAdd(WkspGroups.Group(g).GroupName, g)
            Next
            CMB_Groups.BindEnd()
            ' With no group of this type, the dialog is never shown, and the caller sees
            ' DialogResult Cancel.
            If CMB_Groups.Items.Count = 0 Then
                MsgBox("There is no " & LCase(Kind) & " to edit.", MsgBoxStyle.Exclamation, AFTAppName)
                DialogResult = DialogResult.Cancel
                Exit Sub
            End If
            ' Selecting the first group raises CMB_Groups_SelectedIndexChanged, so its pipes are
            ' ticked before the dialog appears.
            CMB_Groups.SelectedIndex = 0
        End If

        ShowDialog()
    End Sub

    ''' <summary>Ticks the pipes of the group chosen for editing.</summary>
    Private Sub CMB_Groups_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CMB_Groups.SelectedIndexChanged
        ' SelectedIndex is -1 while the combo has no selection, and there is then no group to
        ' read.
        If CMB_Groups.SelectedIndex < 0 Then Exit Sub
        Dim Group As CGroup = WkspGroups.Group(CMB_Groups.AFTListSelectedValue)
        For i As Integer = 0 To LST_Pipes.Items.Count - 1
            LST_Pipes.SetItemChecked(i, Group.IsPipeInGroup(CType(LST_Pipes.Items(i), AFTListItem).Value))
        Next
    End Sub

    ''' <summary>
    ''' Mono keeps the message boxes a closed dialog showed as its owned forms; a dialog left to the
    ''' collector would then lay them out from the finalizer thread.
    ''' </summary>
    Private Sub GroupManagerForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        For Each Owned As Form In OwnedForms
            Owned.Owner = Nothing
        Next
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        ' Only the new-group path reads the name. In edit mode the text box is hidden and the
        ' group comes from the combo.
        Dim GroupName As String = Trim(TXT_GroupName.Text)
        Dim g As Integer
        Dim PipeNumber As Integer

        If mNewGroup Then
            If GroupName = "" Then
                MsgBox("No name was entered.", MsgBoxStyle.Exclamation, AFTAppName)
                Exit Sub
            End If
            ' A result above 0 is taken as an existing group of that name, whatever its type, and
            ' the dialog stays open.
            If WkspGroups.GetGroupNameIndex(GroupName) > 0 Then
                MsgBox("A group named " & GroupName & " already exists.", MsgBoxStyle.Exclamation, AFTAppName)
                Exit Sub
            End If
            WkspGroups.AddGroup(GroupName, mGroupType)
            ' The group just added is taken to be the last one, at index NumGroups.
            g = WkspGroups.NumGroups
        Else
            g = CMB_Groups.AFTListSelectedValue
        End If

        With WkspGroups.Group(g)
            ' Every listed pipe is passed on, the ticked ones to AddPipe and the others to
            ' RemovePipe. The group's pipes then follow the ticks, whatever it held before.
            For i As Integer = 0 To LST_Pipes.Items.Count - 1
                PipeNumber = CType(LST_Pipes.Items(i), AFTListItem).Value
                If LST_Pipes.GetItemChecked(i) Then .AddPipe(PipeNumber) Else .RemovePipe(PipeNumber)
            Next
            ' SetObjectIndices runs once, after all the pipes have been added or removed.
            .SetObjectIndices()
        End With

        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
