' Hosts the program's primary windows as tabbed documents in a DevExpress dock layer, beside a
' separate scenario dock panel. Document activation events from the manager and the tabbed view
' both pass the hosted child form to FORMMDI.ActiveContentChanged, store it in ActiveMDIChild,
' show or hide the graph tabber's floating windows and then call SetTabStyles. SetTabStyles
' reapplies close-button visibility and re-enables activation of the five primary documents, which
' GetDocument finds by trimmed caption. Closing documents and panels is always cancelled. While
' the scenario panel is dragged, StartDocking disables activation of those documents until
' EndDocking restores it, and LastForm lets VisibilityChanged return focus to the window that was
' active before.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking
Imports System.Drawing.Drawing2D
Imports GlobalMod
Imports DevExpress.XtraBars.Docking2010.Base
Imports DevExpress.XtraBars.Docking2010.Views
Imports DevExpress.XtraBars.Docking2010.Views.Tabbed
Imports DevExpress.XtraBars.Docking2010

Public Class MDIFormDockLayer
    ''' <summary>
    ''' Set by both activation handlers to the hosted child form, except when that form is
    ''' FORMMDIControls, which is activated but never recorded here.
    ''' </summary>
    Friend Property ActiveMDIChild As Form
    ''' <summary>
    ''' Primary window that was active when the scenario panel was last pressed or began docking;
    ''' VisibilityChanged compares it with the current one.
    ''' </summary>
    Private LastForm As PrimaryWindowEnum

    Private Sub MDIFormDockLayer_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Adds a second resize route from the panel's inner container, so resizeDockPanel also
        ' runs when only the container changes size, not just the panel itself.
        AddHandler DockPanelScenario.ControlContainer.Resize, AddressOf DockPanelScenario_Resize
    End Sub


    Private Sub MDIFormDockLayer_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim GradientStart As New Point(0, 0)
        ' The gradient runs from x 0 to the tabbed view's width, so its dark-to-light change spans
        ' the tabbed area, and the brush fills the whole clip rectangle.
        Dim GradientEnd As New Point(TabbedView1.Bounds.Width, 2)
        Using TopBarBrush As New LinearGradientBrush(GradientStart, GradientEnd, ControlPaint.Dark(FORMMenus.MDIBackColor), FORMMDI.MDIBackColorLight)
            e.Graphics.FillRectangle(TopBarBrush, e.ClipRectangle)
        End Using

        '2D DOCK (STUPID SKINNING DOESNT WORK)
        Dim RecRight As New Rectangle(TabbedView1.Bounds.Width, 0, Width - TabbedView1.Bounds.Width, 2)
        ' Overpaints the top two pixels to the right of the tabbed view with the flat light
        ' colour, e.g. form width 1000 and tabbed width 800 give the strip x 800, width 200,
        ' height 2.
        Using BrushRight As New SolidBrush(FORMMDI.MDIBackColorLight)
            e.Graphics.FillRectangle(BrushRight, RecRight)
        End Using
    End Sub

    ''' <summary>
    ''' Maps the enum to a tab caption, then searches docked documents first and floating ones
    ''' second, comparing against the trimmed caption; a value with no case leaves the caption
    ''' empty.
    ''' </summary>
    Friend Function GetDocument(ByVal frm As PrimaryWindowEnum) As BaseDocument
        Dim Caption As String = ""
        Select Case frm
            Case PrimaryWindowEnum.WORKSPACE_WINDOW
                Caption = "Workspace"
            Case PrimaryWindowEnum.VISUAL_REPORT_WINDOW
                Caption = "Visual Report"
            Case PrimaryWindowEnum.OUTPUT_WINDOW
                Caption = "Output"
            Case PrimaryWindowEnum.MODEL_DATA_WINDOW
                Caption = "Model Data"
            Case PrimaryWindowEnum.GRAPH_RESULTS_WINDOW
                Caption = "Graph Results"
        End Select

        For Each Doc As BaseDocument In TabbedView1.Documents
            If Doc.Caption.Trim = Caption Then
                Return Doc
            End If
        Next
        For Each Doc As BaseDocument In TabbedView1.FloatPanels
            If Doc.Caption.Trim = Caption Then
                Return Doc
            End If
        Next

        ' Returned when nothing matches, so callers such as SetTabStyles can set Properties
        ' without a null check; the new document is not added to the view, so those changes reach
        ' no visible tab.
        Return New Tabbed.Document 'Dummy
    End Function

#Region "MDI Change"
    Private Sub DocumentManager1_DocumentActivate(sender As Object, e As DevExpress.XtraBars.Docking2010.Views.DocumentEventArgs) Handles DocumentManager1.DocumentActivate
        ' Documents without a control carry no hosted form and are ignored.
        If e.Document.Control Is Nothing Then Exit Sub
        Try
            ' The graph animation is stopped on every activation, before the form checks below.
            FORMGraph.AnimationMode = AnimationModeEnum.AnimationModeStop
            ' Assumes the hosted form is the first child of the document control's first child; if
            ' either level has no controls, the index throws and the empty Catch silently skips
            ' the rest.
            If TypeOf e.Document.Control.Controls(0).Controls(0) Is Form Then
                Dim ChildForm As Form = CType(e.Document.Control.Controls(0).Controls(0), Form)
                ChildForm.Activate()

                If ChildForm Is FORMMDIControls Then Exit Sub
                FORMMDI.ActiveContentChanged(ChildForm)
                ActiveMDIChild = ChildForm
                ' The graph tabber's floating windows are visible only while it is the active
                ' document and hidden for every other one.
                If ChildForm Is FormGraphTabber Then
                    FormGraphTabber.ShowFloatingWindows(True)
                Else
                    FormGraphTabber.ShowFloatingWindows(False)
                End If
                SetTabStyles()

                ' The graph guide timer starts only after SetTabStyles has run for the graph
                ' tabber.
                If ChildForm Is FormGraphTabber Then FORMGraph.Tim_GraphGuide.Start()

            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DockPanelScenario_ControlAdded(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles DockPanelScenario.ControlAdded
        resizeDockPanel()
    End Sub

    Private Sub DockPanelScenario_CustomButtonClick(sender As Object, e As DevExpress.XtraBars.Docking2010.ButtonEventArgs) Handles DockPanelScenario.CustomButtonClick

    End Sub

    Private Sub DockPanelScenario_Resize(sender As Object, e As System.EventArgs) Handles DockPanelScenario.Resize
        resizeDockPanel()
    End Sub

    Public Sub resizeDockPanel()
        ' An empty container has nothing to size, and indexing Controls(0) would throw.
        If DockPanelScenario.ControlContainer.Controls.Count = 0 Then Exit Sub
        ' Places the content one pixel left of the container and one pixel taller than it, e.g. a
        ' client height of 300 gives a child 301 high at top 0; Dock is set to None so docking
        ' does not override these manual bounds.
        DockPanelScenario.ControlContainer.Controls(0).Left = -1
        DockPanelScenario.ControlContainer.Controls(0).Top = 0
        DockPanelScenario.ControlContainer.Controls(0).Width = DockPanelScenario.ClientRectangle.Width
        DockPanelScenario.ControlContainer.Controls(0).Height = DockPanelScenario.ControlContainer.ClientRectangle.Height + 1
        DockPanelScenario.ControlContainer.Controls(0).Dock = DockStyle.None
    End Sub
#End Region
#Region "Tab Control"

    ''' <summary>
    ''' Repeats the DocumentActivate sequence except stopping the animation; a change to one handler
    ''' usually needs the same change here.
    ''' </summary>
    Private Sub TabbedView1_DocumentActivated(sender As Object, e As DevExpress.XtraBars.Docking2010.Views.DocumentEventArgs) Handles TabbedView1.DocumentActivated
        If e.Document.Control Is Nothing Then Exit Sub
        Try
            If TypeOf e.Document.Control.Controls(0).Controls(0) Is Form Then
                Dim ChildForm As Form = CType(e.Document.Control.Controls(0).Controls(0), Form)
                ChildForm.Activate()

                If ChildForm Is FORMMDIControls Then Exit Sub
                FORMMDI.ActiveContentChanged(ChildForm)
                ActiveMDIChild = ChildForm
                If ChildForm Is FormGraphTabber Then
                    FormGraphTabber.ShowFloatingWindows(True)
                Else
                    FormGraphTabber.ShowFloatingWindows(False)
                End If
                SetTabStyles()

                If ChildForm Is FormGraphTabber Then FORMGraph.Tim_GraphGuide.Start()

            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TabbedView1_DocumentClosing(sender As Object, e As DevExpress.XtraBars.Docking2010.Views.DocumentCancelEventArgs) Handles TabbedView1.DocumentClosing
        ' Tabs can never be closed from the tabbed view; every close request is cancelled.
        e.Cancel = True

    End Sub

    Private Sub TabbedView1_BeginFloating(sender As Object, e As DevExpress.XtraBars.Docking2010.Views.DocumentCancelEventArgs) Handles TabbedView1.BeginFloating
        SetTabStyles()
    End Sub
    Private Sub TabbedView1_EndFloating(sender As Object, e As DevExpress.XtraBars.Docking2010.Views.DocumentEventArgs) Handles TabbedView1.EndFloating
        SetTabStyles()
    End Sub


    Private Sub TabbedView1_Floating(sender As Object, e As DevExpress.XtraBars.Docking2010.Views.DocumentEventArgs) Handles TabbedView1.Floating
        SetTabStyles()
    End Sub

    ''' <summary>
    ''' Called after activation, floating, docking and panel changes. The two Try blocks are
    ''' separate, so an error while setting close buttons does not skip re-enabling document
    ''' activation.
    ''' </summary>
    Public Sub SetTabStyles()
        Try
            Graph.SetGraphForm(FORMGraph)

            'Fix close buttons
            Dim dp As DockPanel
            ' Only floating panels show a close button, and ClosingPanel cancels that close
            ' anyway, docking the panel back.
            For Each dp In DockManager1.Panels
                If dp.FloatForm Is Nothing Then
                    dp.Options.ShowCloseButton = False
                Else
                    dp.Options.ShowCloseButton = True
                End If
            Next

        Catch ex As Exception
        End Try

        Try

            ' Keeps the float size equal to the current docked size, so floating the scenario
            ' panel keeps its present dimensions.
            DockPanelScenario.FloatSize = DockPanelScenario.Size

            ' Undoes the activation block set in StartDocking for all five primary documents.
            FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.GRAPH_RESULTS_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.True
            FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.MODEL_DATA_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.True
            FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.OUTPUT_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.True
            FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.VISUAL_REPORT_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.True
            FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.WORKSPACE_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.True

        Catch ex As Exception
        End Try
    End Sub

    Private Sub DockManager1_ActiveChildChanged(sender As Object, e As DevExpress.XtraBars.Docking.DockPanelEventArgs) Handles DockManager1.ActiveChildChanged
    End Sub

    Private Sub DockManager1_ActivePanelChanged(sender As Object, e As DevExpress.XtraBars.Docking.ActivePanelChangedEventArgs) Handles DockManager1.ActivePanelChanged
        SetTabStyles()
    End Sub

    Private Sub DockManager1_ClosingPanel(sender As Object, e As DevExpress.XtraBars.Docking.DockPanelCancelEventArgs) Handles DockManager1.ClosingPanel
        ' Panels are never really closed: the scenario panel is docked back on the right, and any
        ' other panel becomes a tabbed document.
        e.Cancel = True

        If e.Panel.Name = DockPanelScenario.Name Then
            e.Panel.Dock = Docking.DockingStyle.Right
        Else
            e.Panel.DockedAsTabbedDocument = True

            ' Restores the fixed tab order Workspace, Model Data, Output, Graph Results, Visual
            ' Report at indices 0 to 4 after a panel rejoins the tabs.
            TabbedView1.Controller.Move(GetDocument(PrimaryWindowEnum.WORKSPACE_WINDOW), 0)
            TabbedView1.Controller.Move(GetDocument(PrimaryWindowEnum.MODEL_DATA_WINDOW), 1)
            TabbedView1.Controller.Move(GetDocument(PrimaryWindowEnum.OUTPUT_WINDOW), 2)
            TabbedView1.Controller.Move(GetDocument(PrimaryWindowEnum.GRAPH_RESULTS_WINDOW), 3)
            TabbedView1.Controller.Move(GetDocument(PrimaryWindowEnum.VISUAL_REPORT_WINDOW), 4)

        End If

    End Sub
    Private Sub MDIFormDockLayer_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' Forces a full repaint because the painted gradient and right strip depend on the current
        ' form and tabbed view widths.
        Me.Invalidate()
    End Sub

    Private Sub DockManager1_EndDocking(sender As Object, e As DevExpress.XtraBars.Docking.EndDockingEventArgs) Handles DockManager1.EndDocking
        ' Once the scenario panel lands docked rather than floating, its close button is hidden; a
        ' floating drop leaves it as it was.
        If e.Panel.Name = DockPanelScenario.Name Then
            If e.Panel.Dock = DockingStyle.Float Then
            Else
                e.Panel.Options.ShowCloseButton = False
            End If
        End If

        ' Activation is re-enabled after any panel's docking ends, whichever panel started it.
        FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.GRAPH_RESULTS_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.True
        FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.MODEL_DATA_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.True
        FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.OUTPUT_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.True
        FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.VISUAL_REPORT_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.True
        FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.WORKSPACE_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.True
    End Sub
    Private Sub DockManager1_StartDocking(sender As Object, e As DevExpress.XtraBars.Docking.DockPanelCancelEventArgs) Handles DockManager1.StartDocking
        ' Only a drag of the scenario panel records the active window and blocks activation of the
        ' tabbed documents, so passing over or dropping near them does not switch tabs.
        If e.Panel.Name = DockPanelScenario.Name Then  'Check if window is scenario manager
            LastForm = FORMMDI.PrimaryWindowActive

            FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.GRAPH_RESULTS_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.False
            FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.MODEL_DATA_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.False
            FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.OUTPUT_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.False
            FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.VISUAL_REPORT_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.False
            FORMMDI.DockLayer.GetDocument(PrimaryWindowEnum.WORKSPACE_WINDOW).Properties.AllowActivate = DevExpress.Utils.DefaultBoolean.False

            ' Limits the scenario panel to docking left, right or floating during this drag.
            e.Panel.Options.AllowDockAsTabbedDocument = False
            e.Panel.Options.AllowDockTop = False
            e.Panel.Options.AllowDockBottom = False
        End If
    End Sub

    'Workaround to ensure returning focus to tabbed view.
    Private Sub DockPanelScenario_VisibilityChanged(sender As Object, e As DevExpress.XtraBars.Docking.VisibilityChangedEventArgs) Handles DockPanelScenario.VisibilityChanged
        ' Reactivates the recorded window only when the active one changed; Visual Report has no
        ' case, so it is not restored this way.
        If LastForm <> FORMMDI.PrimaryWindowActive Then
            Select Case LastForm
                Case PrimaryWindowEnum.WORKSPACE_WINDOW
                    FORMMDI.SetActiveForm(FORMWorkspace)
                Case PrimaryWindowEnum.MODEL_DATA_WINDOW
                    FORMMDI.SetActiveForm(FORMInput)
                Case PrimaryWindowEnum.OUTPUT_WINDOW
                    FORMMDI.SetActiveForm(FORMOutput)
                Case PrimaryWindowEnum.GRAPH_RESULTS_WINDOW
                    FORMMDI.SetActiveForm(FormGraphTabber)
            End Select
        End If

    End Sub

    Private Sub DockPanelScenario_MouseDown(sender As Object, e As MouseEventArgs) Handles DockPanelScenario.MouseDown
        ' Pressing the scenario panel records the active primary window before any focus change it
        ' causes.
        LastForm = FORMMDI.PrimaryWindowActive
    End Sub


    Private Sub TabbedView1_EndDocking(sender As Object, e As DevExpress.XtraBars.Docking2010.Views.DocumentEventArgs) Handles TabbedView1.EndDocking
        ' Reapplies close buttons and document activation after a tabbed document docks.
        SetTabStyles()

    End Sub
#End Region


    Private Sub DockPanel4_ActiveChildChanged(sender As Object, e As DevExpress.XtraBars.Docking.DockPanelEventArgs) Handles DockPanel4.ActiveChildChanged

    End Sub

    Private Sub TabbedView1_TabMouseActivating(sender As Object, e As DocumentCancelEventArgs) Handles TabbedView1.TabMouseActivating

    End Sub

    Private Sub DockPanelScenario_GotFocus(sender As Object, e As System.EventArgs) Handles DockPanelScenario.GotFocus

    End Sub
End Class
