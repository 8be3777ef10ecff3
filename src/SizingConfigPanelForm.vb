' Hosts a strip of toggle buttons, each of which swaps a user control into the upper pane of a
' split container and shows matching help text in a label below it. Load stores each button's
' index in its Tag, sets captions and alignment, and places the splitter. The ButtonChecked
' handler unchecks the other buttons, disposes the old pane contents and chooses the new control
' by that Tag. ResizeBegin and Resize share DescriptionHeight so that the lower pane keeps its
' height while the form is resized, and the arrow buttons scroll the strip sideways.
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraEditors.ButtonPanel
Imports DevExpress.XtraEditors.Controls
Imports System.Drawing

Public Class SizingConfigPanelForm

    ''' <summary>
    ''' Height in pixels of the description area below the splitter. It is 150 at load, re-captured
    ''' on each ResizeBegin and read by Resize.
    ''' </summary>
    Private DescriptionHeight As Integer
    Private LoadFlag As Boolean


    ''' <summary>
    ''' The values line up with button positions, because Load stores each button's index in its Tag
    ''' and ButtonChecked compares that Tag against these members.
    ''' </summary>
    Private Enum sizingpanelButtonsEnum
        sizingpanelObjective = 0
        sizingpanelCommonSizeGroup = 1
        sizingpanelCandidateSets = 2
        sizingpanelDesignRequirements = 3
        sizingpanelSizeCostAssignments = 4
        sizingpanelSizingMethod = 5
        sizingpanelDependentDesignCases = 6
        sizingpanelAdvanced = 7
        sizingpanelSummary = 8
    End Enum


    Private Sub BTN_ButtonPanelRight_Click(sender As Object, e As EventArgs) Handles BTN_ButtonPanelRight.Click
        ' Scrolls right by 30 pixels, the same step as the left arrow, then repaints the panel at
        ' the new offset.
        SCL_SizingButtons.HorizontalScroll.Value = SCL_SizingButtons.HorizontalScroll.Value + 30
        PNL_SizingButtonPanel.Invalidate()
    End Sub

    Private Sub BTN_ButtonPanelLeft_Click(sender As Object, e As EventArgs) Handles BTN_ButtonPanelLeft.Click
        ' Math.Max stops the offset going below zero. For example, at 20 the result is 0 rather
        ' than -10.
        SCL_SizingButtons.HorizontalScroll.Value = Math.Max(0, SCL_SizingButtons.HorizontalScroll.Value - 30)
        PNL_SizingButtonPanel.Invalidate()
    End Sub

    Private Sub PNL_SizingButtonPanel_ButtonChecked(sender As Object, e As ButtonEventArgs) Handles PNL_SizingButtonPanel.ButtonChecked
        Dim btn As WindowsUIButton

        ' Skips the clicked button and unchecks any other checked one, so only one section is
        ' shown at a time.
        For Each btn In PNL_SizingButtonPanel.Buttons
            If btn Is e.Button Then
            ElseIf btn.IsChecked Then
                btn.Checked = False
            End If
        Next


        ' The array keeps references to the old controls after Clear empties the collection, so
        ' each removed user control can still be disposed.
        Dim oldControls(Me.SplitContainerControl1.Panel1.Controls.Count - 1) As Control
        Me.SplitContainerControl1.Panel1.Controls.CopyTo(oldControls, 0)
        Me.SplitContainerControl1.Panel1.Controls.Clear()
        For Each oldControl As Control In oldControls
            oldControl.Dispose()
        Next
        ' Tag holds the button's own index, so this reads the clicked button's caption. Line
        ' breaks become spaces, so "Candidate" and "Sets" on two lines becomes "Candidate Sets"
        ' for the pane title.
        Dim a As String = Me.PNL_SizingButtonPanel.Buttons(CInt(e.Button.Properties.Tag)).Properties.Caption
        a = Replace(a, vbCrLf, " ")
        Me.SplitContainerControl1.Panel1.Text = a




        ' Tag is an Object holding the Integer index set in Load. Indices without a case here show
        ' the tag in a message box.
        Select Case e.Button.Properties.Tag

            Case sizingpanelButtonsEnum.sizingpanelObjective
                ' Each case builds a fresh control docked to fill the pane, then loads the help
                ' text for the same section.
                Dim AddUC As New SizingObjectiveUC()
                AddUC.Dock = DockStyle.Fill
                Me.SplitContainerControl1.Panel1.Controls.Add(AddUC)
                FillDescriptionText(sizingpanelButtonsEnum.sizingpanelObjective)
            Case sizingpanelButtonsEnum.sizingpanelCommonSizeGroup
                Dim AddUC As New SizingComSizeGroupUC()
                AddUC.Dock = DockStyle.Fill
                Me.SplitContainerControl1.Panel1.Controls.Add(AddUC)
                FillDescriptionText(sizingpanelButtonsEnum.sizingpanelCommonSizeGroup)
            Case sizingpanelButtonsEnum.sizingpanelCandidateSets
                Dim AddUC As New SizingCandidateSetsUC()
                AddUC.Dock = DockStyle.Fill
                Me.SplitContainerControl1.Panel1.Controls.Add(AddUC)
                FillDescriptionText(sizingpanelButtonsEnum.sizingpanelCandidateSets)
            Case sizingpanelButtonsEnum.sizingpanelDesignRequirements
                Dim AddUC As New SizingDesignRequirementsUC()

                AddUC.Dock = DockStyle.Fill
                Me.SplitContainerControl1.Panel1.Controls.Add(AddUC)
                FillDescriptionText(sizingpanelButtonsEnum.sizingpanelDesignRequirements)
            Case Else
                MsgBox(e.Button.Properties.Tag)
        End Select
    End Sub

    Private Sub SCL_SizingButtons_Resize(sender As Object, e As EventArgs) Handles SCL_SizingButtons.Resize
        ' Puts the strip back at its first button whenever the scroll area changes size.
        Me.SCL_SizingButtons.HorizontalScroll.Value = 0
    End Sub

    Private Sub SizingConfigPanel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CommonControls.SetFonts(Me)
        CommonControls.SetFormStyles(Me, 0)
        Me.ControlBox = True ' close options


        ' Needed before the direct Resize call below, because ResizeBegin has not fired yet to
        ' capture a height.
        DescriptionHeight = 150

        ' Called directly so that the splitter is placed correctly when the form first opens.
        SizingConfigPanelForm_Resize(Me, e)

        ' These index tags are what ButtonChecked uses both to pick the pane control and to read
        ' the caption.
        For i = 0 To PNL_SizingButtonPanel.Buttons.Count - 1
            PNL_SizingButtonPanel.Buttons.Item(i).Properties.Tag = i
        Next
        ' Captions break across lines with vbCrLf. ButtonChecked flattens them again for the pane
        ' title.
        PNL_SizingButtonPanel.Buttons(0).Properties.Caption = "Sizing" & vbCrLf & "Objective"
        PNL_SizingButtonPanel.Buttons(1).Properties.Caption = "Common" & vbCrLf & "Size" & vbCrLf & "Groups"
        PNL_SizingButtonPanel.Buttons(2).Properties.Caption = "Candidate" & vbCrLf & "Sets"
        PNL_SizingButtonPanel.Buttons(3).Properties.Caption = "Design" & vbCrLf & "Requirements"
        PNL_SizingButtonPanel.Buttons(4).Properties.Caption = "Size/Cost" & vbCrLf & "Assignments"
        PNL_SizingButtonPanel.Buttons(5).Properties.Caption = "Sizing" & vbCrLf & "Method"
        PNL_SizingButtonPanel.Buttons(6).Properties.Caption = "Dependent" & vbCrLf & "Design" & vbCrLf & "Cases"

        PNL_SizingButtonPanel.Buttons(0).Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        PNL_SizingButtonPanel.Buttons(1).Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        PNL_SizingButtonPanel.Buttons(2).Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        PNL_SizingButtonPanel.Buttons(3).Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        PNL_SizingButtonPanel.Buttons(4).Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        PNL_SizingButtonPanel.Buttons(5).Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        PNL_SizingButtonPanel.Buttons(6).Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center

    End Sub

    Private Sub SizingConfigPanelForm_ResizeBegin(sender As Object, e As EventArgs) Handles MyBase.ResizeBegin
        ' Captures the description pane's current height when a drag starts, so Resize can keep it
        ' fixed.
        DescriptionHeight = Me.SplitContainerControl1.Height - Me.SplitContainerControl1.SplitterPosition
    End Sub
    Private Sub SizingConfigPanelForm_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        Dim newPosition As Integer

        ' A tall pane keeps the exact description height: at height 600 with 150, 600 exceeds 225,
        ' so the splitter goes to 450. A short pane splits at 67% instead: at height 200, 200 does
        ' not exceed 225, so the splitter goes to 134.
        If SplitContainerControl1.Height > DescriptionHeight * 1.5 Then
            newPosition = Me.SplitContainerControl1.Height - DescriptionHeight
            Me.SplitContainerControl1.SplitterPosition = newPosition
        Else
            newPosition = CInt(Me.SplitContainerControl1.Height * 0.67)
            Me.SplitContainerControl1.SplitterPosition = newPosition
        End If
    End Sub


    ''' <summary>
    ''' Builds the help text for a section, with AdditionalText appended after it. Only the
    ''' candidate sets section has text here; the other sections get an empty string.
    ''' </summary>
    Private Sub FillDescriptionText(TextControlID As sizingpanelButtonsEnum, Optional AdditionalText As String = "")

        Dim Text As String

        Select Case TextControlID
            Case sizingpanelButtonsEnum.sizingpanelObjective
                Text = ""
            Case sizingpanelButtonsEnum.sizingpanelCommonSizeGroup
                Text = ""
            Case sizingpanelButtonsEnum.sizingpanelCandidateSets
                ' Bold and line-break tags in the string format the text inside the label.
                Text = "A <b>Candidate Set</b> is a group of pipe sizes and types, from which the automated sizing routine can select as it determines the best combination." & "<br>"
                Text += "<br>There can be many Candidate Sets created. Each pipe that will be sized must be assigned to one Candidate Set, however, different pipes can use separate Candidate Sets." & "<br>"
                Text += "<br><br><b>Note</b> that all pipes with in a Common Size Group will use the same Candidate Set and will have the same final pipe selected."
            Case Else
                Text = ""
        End Select

        Me.LBL_DescriptionTextHTML.Height = 0


        Me.LBL_DescriptionTextHTML.Text = Text & AdditionalText
        ' The DevExpress appearance applies TextOptions such as word wrap only when UseTextOptions
        ' is true.
        LBL_DescriptionTextHTML.Appearance.TextOptions.WordWrap = WordWrap.Wrap
        LBL_DescriptionTextHTML.Appearance.Options.UseTextOptions = True

    End Sub

    Private Sub PNL_SizingButtonPanel_Click(sender As Object, e As EventArgs) Handles PNL_SizingButtonPanel.Click

    End Sub
End Class
