' Lets the user choose how pipes with an OptimizeFlag of 4 or more are linked into common size
' groups: all in one group, each pipe on its own, or by custom groups. Picking an option rewrites
' each such pipe's LinkData, where -1 marks a group's basis pipe, a positive value is the index of
' that basis pipe, and 0 means unlinked. Custom groups are the workspace groups of common-size
' type, created or edited through GroupManagerForm. After the dialog is confirmed, the links are
' recomputed and the tree is reloaded, with pipes ordered by pipe number.
Option Strict Off
Option Explicit On

Imports ArrowEngine
Imports ArrowGlobal
Imports ArrowDialoguesUS
Imports ArrowSizingDialogues
Imports ArrowReportUS
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.Utils

Public Class SizingComSizeGroupUC

    ''' <summary>
    ''' Member order matches the order the Load handler adds images to LinkingIcons, one image per
    ''' member.
    ''' </summary>
    Private Enum linkEnum
        linkPipes
        linkBasis
        linkNone
        linkRegular
        linkDependent
        LinkErr
    End Enum

    Private LinkingIcons As New ImageList

    Private Sub BTN_CreateCSG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_CreateCSG.Click
        Using GroupMgr As New GroupManagerForm

        ' With no pipes or junctions there is nothing to put in a group, so the dialog is never
        ' shown.
        If MaxPipeIndex + MaxJctIndex = 0 Then
            MsgBox("There are no pipes or junctions for a group.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, AFTAppName)
            Exit Sub
        End If

        Call GroupMgr.SetUpGroupManagerForm(True, CGroup.grouptypeEnum.grouptypeCommonSize)
        ' A cancelled dialog returns here, and the Using block still disposes the form, so links
        ' and tree stay as they were.
        If GroupMgr.DialogResult <> DialogResult.OK Then Exit Sub

        ' Reset links.
        Call ResetLinksFromCustomSizeGroups()

        ' Just reload the TreeView.
        Call LoadCommonSizeGroupTree()
        End Using

    End Sub

    Private Sub BTN_EditCSG_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_EditCSG.Click
        Using GroupMgr As New GroupManagerForm

        ' Same flow as create, but passing False as the first argument.
        Call GroupMgr.SetUpGroupManagerForm(False, CGroup.grouptypeEnum.grouptypeCommonSize)
        If GroupMgr.DialogResult <> DialogResult.OK Then Exit Sub

        ' Reset links.
        Call ResetLinksFromCustomSizeGroups()

        ' Just reload the TreeView.
        Call LoadCommonSizeGroupTree()
        End Using

    End Sub

    Private Sub LoadCommonSizeGroupTree()
        Dim p As Integer
        Dim P_Opt() As Integer 'array of pipe optimize codes
        Dim P_Ind() As Integer 'Pipe sorted index array (ptrs to pipe obj array)
        Dim PipeIcon As Integer
        Dim linkIcon As Integer
        Dim CopyIcon As Integer

        ' Both arrays are sized to MaxPipeIndex + 1 so the loop can use indices 1 to MaxPipeIndex;
        ' slot 0 is unused.
        ReDim P_Opt(MaxPipeIndex)
        ReDim P_Ind(MaxPipeIndex)

        If MaxPipeIndex > 0 Then
            For p = 1 To MaxPipeIndex
                P_Opt(p) = PipeObj(p).Number
                P_Ind(p) = p
            Next p
            ' The sort carries the P_Ind entries along with the pipe numbers, so P_Ind ends up
            ' listing pipe object indices in pipe-number order.
            Call Sort_Integer_Array_With_IntegerData(P_Opt, P_Ind, MaxPipeIndex, False)
        End If

        Call FillCommonSizeGroups(Me.TVW_Links, P_Opt, P_Ind, True, PipeIcon, linkIcon, CopyIcon)

    End Sub

    ''' <summary>
    ''' Rewrites LinkData for every pipe with OptimizeFlag 4 or more, according to the option that
    ''' is checked; other pipes keep their values.
    ''' </summary>
    Private Sub ResetLinksFromCustomSizeGroups()
        Dim FirstPipeIndex As Integer
        Dim g As Integer
        Dim i As Integer
        Dim p As Integer
        Dim PipeIndex As Integer

        ' Reset links.
        If OPT_AllSameCSG.Checked = True Then
            FirstPipeIndex = 0
            For p = 1 To MaxPipeIndex
                If PipeObj(p).OptimizeFlag < 4 Then GoTo NextPipeA
                ' The first eligible pipe becomes the basis and the rest point at it; for eligible
                ' pipes 2, 5 and 7, pipe 2 gets -1 and pipes 5 and 7 get 2.
                If FirstPipeIndex = 0 Then
                    ' Set to linkBasis.
                    PipeObj(p).LinkData = -1
                    FirstPipeIndex = p
                Else
                    ' Link to first.
                    PipeObj(p).LinkData = FirstPipeIndex
                End If
NextPipeA:
            Next p

        ElseIf OPT_SeparateCSG.Checked = True Then
            For p = 1 To MaxPipeIndex
                If PipeObj(p).OptimizeFlag < 4 Then GoTo NextPipeB
                ' Set to linkNone.
                PipeObj(p).LinkData = 0
NextPipeB:
            Next p

        ElseIf OPT_CustomCSG.Checked = True Then
            ' Reset all to linkNone.
            For p = 1 To MaxPipeIndex
                If PipeObj(p).OptimizeFlag < 4 Then GoTo NextPipeC
                ' Set to linkNone.
                PipeObj(p).LinkData = 0
NextPipeC:
            Next p
            For g = 1 To WkspGroups.NumGroups
                If WkspGroups.Group(g).GroupType = CGroup.grouptypeEnum.grouptypeCommonSize Then
                    ' Each group has its own basis pipe, and a pipe listed in two groups keeps the
                    ' value from the later group.
                    FirstPipeIndex = 0
                    For i = 1 To WkspGroups.Group(g).NumPipes
                        PipeIndex = WkspGroups.Group(g).PipeIndex(i)
                        ' A stored index of 0 is resolved from the pipe's tag.
                        If PipeIndex = 0 Then PipeIndex = PipeIndexFromTag(WkspGroups.Group(g).PipeTag(i))
                        If PipeObj(PipeIndex).OptimizeFlag < 4 Then GoTo NextPipeD
                        If FirstPipeIndex = 0 Then
                            ' Set to linkBasis.
                            PipeObj(PipeIndex).LinkData = -1
                            FirstPipeIndex = PipeIndex
                        Else
                            ' Link to first.
                            PipeObj(PipeIndex).LinkData = FirstPipeIndex
                        End If
NextPipeD:
                    Next i
                End If
            Next g

        End If

    End Sub


    Private Sub SizingComSizeGroupUC_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        With LinkingIcons
            ' The count check stops images from being added twice if Load runs again.
            If .Images.Count = 0 Then
                .Images.Add(My.Resources.COSTDB_Pipe)           'linkPipes
                .Images.Add(My.Resources.COSTDB_LinkBasis)      'linkBasis
                .Images.Add(My.Resources.COSTDB_LinkError)      'linkNone
                .Images.Add(My.Resources.COSTDB_LinkedPipe)     'linkRegular
                .Images.Add(My.Resources.COSTDB_DependentDesign) 'linkDependent
                .Images.Add(My.Resources.COSTDB_LinkError) 'LinkErr
            End If
        End With

        Call LoadCommonSizeGroupTree()

    End Sub

    Private Sub OPT_AllSameCSG_CheckedChanged(sender As Object, e As EventArgs) Handles OPT_AllSameCSG.CheckedChanged
        ' This event also fires when the option is cleared, so the reset follows whichever option
        ' is checked at that moment.
        Call ResetLinksFromCustomSizeGroups()

        ' Links are set automatically here, so group editing and the tree are turned off.
        Me.BTN_CreateCSG.Enabled = False
        Me.BTN_EditCSG.Enabled = False
        Me.TVW_Links.Enabled = False

    End Sub

    Private Sub OPT_SeparateCSG_CheckedChanged(sender As Object, e As EventArgs) Handles OPT_SeparateCSG.CheckedChanged
        Call ResetLinksFromCustomSizeGroups()

        Me.BTN_CreateCSG.Enabled = False
        Me.BTN_EditCSG.Enabled = False
        Me.TVW_Links.Enabled = False

    End Sub

    ''' <summary>
    ''' Links are not reset here; they are recomputed only after a group dialog is confirmed.
    ''' </summary>
    Private Sub OPT_CustomCSG_CheckedChanged(sender As Object, e As EventArgs) Handles OPT_CustomCSG.CheckedChanged

        Me.BTN_CreateCSG.Enabled = True
        Me.BTN_EditCSG.Enabled = True
        Me.TVW_Links.Enabled = True

    End Sub
End Class
