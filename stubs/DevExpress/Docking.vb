' Stand-in for the DevExpress WinForms libraries: DevExpress.XtraBars docking (DockManager, DockPanel,
' ControlContainer, BarAndDockingController). A dock panel hosts its ControlContainer and sits at a side of
' the manager's form, in a floating window, or in a tab of the tabbed view.
Imports System.ComponentModel
Imports DevExpress.Utils

Namespace DevExpress.XtraBars

    ''' <summary>Look settings shared by the dock manager and the document manager; held only.</summary>
    Public Class BarAndDockingController
        Inherits Component
        Implements ISupportInitialize

        ''' <summary>
        ''' Imitates DevExpress docking with plain WinForms panels: a DockPanel sits in its
        ''' manager's form with a DockStyle and a padded caption strip it paints itself, or in a
        ''' SizableToolWindow form it creates while floating, or in a tabbed view through its
        ''' Document. Setting Dock or DockedAsTabbedDocument calls ApplyDock, which moves the panel
        ''' and disposes the old float window. While the manager is unset or initialising, the move
        ''' only docks the panel at a side of its current parent, and EndInit then reapplies every
        ''' root panel. Every manager stays in a shared list until disposed, so FindPanel can look a
        ''' panel up by form and name.
        ''' </summary>
        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property AppearancesDocking As New DockingAppearances
        Public ReadOnly Property LookAndFeel As New LookAndFeelSettings
        Public ReadOnly Property PropertiesBar As New BarProperties

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class DockingAppearances
        Public ReadOnly Property ActiveTab As New AppearanceObject
        Public ReadOnly Property FloatFormCaption As New AppearanceObject
        Public ReadOnly Property FloatFormCaptionActive As New AppearanceObject
        Public ReadOnly Property Panel As New AppearanceObject
        Public ReadOnly Property PanelCaption As New AppearanceObject
        Public ReadOnly Property PanelCaptionActive As New AppearanceObject
    End Class

    Public Class LookAndFeelSettings
        Public Property SkinName As String = ""
        Public Property UseDefaultLookAndFeel As Boolean = True
    End Class

    Public Class BarProperties
        Public Property AllowLinkLighting As Boolean = True
        Public Property DefaultGlyphSize As Size
        Public Property DefaultLargeGlyphSize As Size
    End Class

End Namespace

Namespace DevExpress.XtraBars.Docking

    Public Enum DockingStyle
        Float
        Top
        Bottom
        Left
        Right
        Fill
    End Enum

    Public Class DockPanelEventArgs
        Inherits EventArgs
        Public Sub New(panel As DockPanel)
            Me.Panel = panel
        End Sub
        Public ReadOnly Property Panel As DockPanel
    End Class

    Public Class DockPanelCancelEventArgs
        Inherits CancelEventArgs
        Public Sub New(panel As DockPanel)
            Me.Panel = panel
        End Sub
        Public ReadOnly Property Panel As DockPanel
    End Class

    Public Class ActivePanelChangedEventArgs
        Inherits DockPanelEventArgs
        Public Sub New(panel As DockPanel)
            MyBase.New(panel)
        End Sub
    End Class

    Public Class EndDockingEventArgs
        Inherits DockPanelEventArgs
        Public Sub New(panel As DockPanel)
            MyBase.New(panel)
        End Sub
    End Class

    Public Class VisibilityChangedEventArgs
        Inherits DockPanelEventArgs
        Public Sub New(panel As DockPanel)
            MyBase.New(panel)
        End Sub
    End Class

    ''' <summary>
    ''' Owns the dock panels of one form (Form). Its events: StartDocking/EndDocking around every move of a
    ''' panel between side, floating window and tab; ClosingPanel when the user closes a panel (cancel keeps
    ''' it); ActivePanelChanged when focus moves to another panel.
    ''' </summary>
    Public Class DockManager
        Inherits Component
        Implements ISupportInitialize

        Friend Shared ReadOnly All As New List(Of DockManager)
        Friend Initializing As Boolean
        Private mActive As DockPanel

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
            All.Add(Me)
        End Sub

        Public Property Controller As BarAndDockingController
        Public Property Form As Control
        Public ReadOnly Property RootPanels As New List(Of DockPanel)
        ''' <summary>
        ''' Held but never read in this stub, whereas DevExpress uses this list to keep the named
        ''' control types above the dock panels.
        ''' </summary>
        Public ReadOnly Property TopZIndexControls As New List(Of String)

        ''' <summary>
        ''' Returns the same list as RootPanels, so panels nested inside other panels are left out
        ''' here, unlike DevExpress, where Panels lists every panel of the manager.
        ''' </summary>
        Public ReadOnly Property Panels As List(Of DockPanel)
            Get
                Return RootPanels
            End Get
        End Property

        ''' <summary>
        ''' Never raised in this stub, whereas DevExpress raises it when the active child of a tab
        ''' container changes.
        ''' </summary>
        Public Event ActiveChildChanged(sender As Object, e As DockPanelEventArgs)
        Public Event ActivePanelChanged(sender As Object, e As ActivePanelChangedEventArgs)
        Public Event ClosingPanel(sender As Object, e As DockPanelCancelEventArgs)
        Public Event StartDocking(sender As Object, e As DockPanelCancelEventArgs)
        Public Event EndDocking(sender As Object, e As EndDockingEventArgs)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            Initializing = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Initializing = False
            For Each p As DockPanel In RootPanels
                p.Manager = Me
                p.ApplyDock()
            Next
        End Sub

        Friend Shared Function FindPanel(form As Control, name As String) As DockPanel
            For Each m As DockManager In All
                If m.Form Is form Then
                    For Each p As DockPanel In m.Panels
                        If p.Name = name Then Return p
                    Next
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>True when the move may go on.</summary>
        Friend Function OnStartDocking(p As DockPanel) As Boolean
            Dim e As New DockPanelCancelEventArgs(p)
            RaiseEvent StartDocking(Me, e)
            Return Not e.Cancel
        End Function

        Friend Sub OnEndDocking(p As DockPanel)
            RaiseEvent EndDocking(Me, New EndDockingEventArgs(p))
        End Sub

        ''' <summary>True when the panel may close.</summary>
        Friend Function OnClosingPanel(p As DockPanel) As Boolean
            Dim e As New DockPanelCancelEventArgs(p)
            RaiseEvent ClosingPanel(Me, e)
            Return Not e.Cancel
        End Function

        Friend Sub SetActivePanel(p As DockPanel)
            If p Is mActive Then Return
            mActive = p
            RaiseEvent ActivePanelChanged(Me, New ActivePanelChangedEventArgs(p))
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            All.Remove(Me)
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class DockPanelOptions
        Private ReadOnly Owner As DockPanel
        Private mShowClose As Boolean = True

        Friend Sub New(owner As DockPanel)
            Me.Owner = owner
        End Sub

        Public Property ShowCloseButton As Boolean
            Get
                Return mShowClose
            End Get
            Set(value As Boolean)
                If value = mShowClose Then Return
                mShowClose = value
                Dim ff As Form = Owner.FloatForm
                If ff IsNot Nothing Then
                    ff.ControlBox = value
                    ' Mono redraws the title bar (and its close box) only when the size changes.
                    ff.Width += 1
                    ff.Width -= 1
                End If
                Owner.Invalidate()
            End Set
        End Property

        Public Property ShowMaximizeButton As Boolean = True
        Public Property AllowDockLeft As Boolean = True
        Public Property AllowDockRight As Boolean = True
        Public Property AllowDockTop As Boolean = True
        Public Property AllowDockBottom As Boolean = True
        Public Property AllowDockFill As Boolean = True
        Public Property AllowDockAsTabbedDocument As Boolean = True
    End Class

    ''' <summary>The inner panel of a DockPanel; it fills the panel and holds the hosted controls.</summary>
    Public Class ControlContainer
        Inherits Panel
    End Class

    ''' <summary>
    ''' A panel with a caption that hosts its ControlContainer. Docked at a side it shows its caption (with a
    ''' close button when ShowCloseButton) and can be resized at its inner edge; a double click on the
    ''' caption floats it. Floating, it lives in its own window (FloatForm); moving that window onto an edge
    ''' (or onto the tabs) docks it there, and its close button raises the manager's ClosingPanel.
    ''' </summary>
    Public Class DockPanel
        Inherits Panel

        Private Const CaptionHeight As Integer = 19
        Private Const Border As Integer = 4
        Friend Manager As DockManager
        Friend Document As DevExpress.XtraBars.Docking2010.Views.BaseDocument
        Private mDock As DockingStyle = DockingStyle.Float
        Private mTabbed As Boolean
        Private mFloatForm As Form
        Private mSizing As Boolean
        Private mMoveStart As Point
        Private mMoveAllowed As Boolean

        Public Sub New()
            Options = New DockPanelOptions(Me)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        Public ReadOnly Property Options As DockPanelOptions
        Public Property FloatVertical As Boolean
        Public Property ID As Guid
        Public Property OriginalSize As Size
        Public Property SavedIndex As Integer
        Public Property SavedMdiDocument As Boolean
        Public Property FloatLocation As Point
        Public Property FloatSize As Size

        ''' <summary>
        ''' ActiveChildChanged and CustomButtonClick are never raised in this stub. DevExpress
        ''' raises them when the active tab of a tabbed container changes and when a custom caption
        ''' button is clicked.
        ''' </summary>
        Public Event ActiveChildChanged(sender As Object, e As DockPanelEventArgs)
        Public Event VisibilityChanged(sender As Object, e As VisibilityChangedEventArgs)
        Public Event CustomButtonClick(sender As Object, e As DevExpress.XtraBars.Docking2010.ButtonEventArgs)

        Public ReadOnly Property ControlContainer As ControlContainer
            Get
                For Each c As Control In Controls
                    If TypeOf c Is ControlContainer Then Return CType(c, ControlContainer)
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>The window the panel floats in; Nothing while docked.</summary>
        Public ReadOnly Property FloatForm As Form
            Get
                Return mFloatForm
            End Get
        End Property

        Public Shadows Property Dock As DockingStyle
            Get
                Return mDock
            End Get
            Set(value As DockingStyle)
                mDock = value
                mTabbed = False
                ApplyDock()
            End Set
        End Property

        Public Property DockedAsTabbedDocument As Boolean
            Get
                Return mTabbed
            End Get
            Set(value As Boolean)
                mTabbed = value
                ApplyDock()
            End Set
        End Property

        ''' <summary>Moves the panel to the place its Dock and DockedAsTabbedDocument name (not while the manager initialises).</summary>
        Friend Sub ApplyDock()
            If Manager Is Nothing OrElse Manager.Initializing Then
                If mDock <> DockingStyle.Float AndAlso Not mTabbed Then SetHost(Parent, DockFor(mDock), SidePadding)
                Return
            End If
            Dim oldParent As Control = Parent
            Dim oldFloat As Form = mFloatForm
            Dim view = If(Document Is Nothing, Nothing, Document.View)
            If mTabbed Then
                If view Is Nothing Then Return
                mFloatForm = Nothing
                view.DockDocument(Document)
            ElseIf mDock = DockingStyle.Float Then
                If mFloatForm Is Nothing Then MakeFloatForm()
            Else
                mFloatForm = Nothing
                SetHost(Manager.Form, DockFor(mDock), SidePadding)
                For Each c As Control In Manager.Form.Controls
                    If c.Dock = DockStyle.Fill Then c.BringToFront()
                Next
            End If
            If view IsNot Nothing AndAlso Not mTabbed Then view.RemoveDocumentPage(Document, mDock = DockingStyle.Float)
            If oldFloat IsNot Nothing AndAlso oldFloat IsNot mFloatForm Then
                RemoveHandler oldFloat.FormClosing, AddressOf FloatForm_FormClosing
                oldFloat.Hide()
                If oldFloat.IsHandleCreated Then oldFloat.BeginInvoke(New MethodInvoker(AddressOf oldFloat.Dispose)) Else oldFloat.Dispose()
            End If
            If Parent IsNot oldParent Then
                Visible = True
                RaiseEvent VisibilityChanged(Me, New VisibilityChangedEventArgs(Me))
            End If
        End Sub

        Private Shared ReadOnly Property SidePadding As Padding
            Get
                Return New Padding(Border, Border + CaptionHeight, Border, Border)
            End Get
        End Property

        Private Shared Function DockFor(style As DockingStyle) As DockStyle
            Select Case style
                Case DockingStyle.Top : Return DockStyle.Top
                Case DockingStyle.Bottom : Return DockStyle.Bottom
                Case DockingStyle.Left : Return DockStyle.Left
                Case DockingStyle.Right : Return DockStyle.Right
                Case Else : Return DockStyle.Fill
            End Select
        End Function

        Friend Sub SetHost(host As Control, style As DockStyle, pad As Padding)
            If host IsNot Nothing AndAlso Parent IsNot host Then host.Controls.Add(Me)
            MyBase.Dock = style
            Padding = pad
            Invalidate()
        End Sub

        Private Sub MakeFloatForm()
            Dim ff As New Form With {.FormBorderStyle = FormBorderStyle.SizableToolWindow, .ShowInTaskbar = False,
                .StartPosition = FormStartPosition.Manual, .Text = Text, .ControlBox = Options.ShowCloseButton,
                .Location = If(FloatLocation.IsEmpty, Cursor.Position, FloatLocation),
                .Size = If(FloatSize.IsEmpty, Size, FloatSize)}
            AddHandler ff.FormClosing, AddressOf FloatForm_FormClosing
            AddHandler ff.ResizeBegin, AddressOf FloatForm_ResizeBegin
            AddHandler ff.ResizeEnd, AddressOf FloatForm_ResizeEnd
            AddHandler ff.Activated, AddressOf FloatForm_Activated
            mFloatForm = ff
            SetHost(ff, DockStyle.Fill, Padding.Empty)
            Dim owner As Form = If(Manager.Form Is Nothing, Nothing, Manager.Form.FindForm())
            If owner IsNot Nothing Then ff.Show(owner) Else ff.Show()
        End Sub

        ''' <summary>The user closes the panel: the manager's ClosingPanel may cancel, else it hides.</summary>
        Private Function RequestClose() As Boolean
            If Not Manager.OnClosingPanel(Me) Then Return False
            If mFloatForm IsNot Nothing Then mFloatForm.Hide()
            Visible = False
            RaiseEvent VisibilityChanged(Me, New VisibilityChangedEventArgs(Me))
            Return True
        End Function

        Private Sub FloatForm_FormClosing(sender As Object, e As FormClosingEventArgs)
            If e.CloseReason <> CloseReason.UserClosing Then Return
            e.Cancel = True
            RequestClose()
        End Sub

        Private Sub FloatForm_ResizeBegin(sender As Object, e As EventArgs)
            mMoveStart = mFloatForm.Location
            mMoveAllowed = Manager.OnStartDocking(Me)
        End Sub

        Private Sub FloatForm_ResizeEnd(sender As Object, e As EventArgs)
            Dim ff As Form = mFloatForm
            If ff Is Nothing Then Return
            FloatLocation = ff.Location
            FloatSize = ff.Size
            If Not mMoveAllowed Then Return
            If ff.Location <> mMoveStart Then DropAt(Cursor.Position)
            Manager.OnEndDocking(Me)
        End Sub

        Private Sub FloatForm_Activated(sender As Object, e As EventArgs)
            Manager.SetActivePanel(Me)
            If Document IsNot Nothing AndAlso Document.View IsNot Nothing Then Document.View.OnDocumentActivate(Document)
        End Sub

        ''' <summary>Docks the floating panel at the edge of the manager's form the point is near, or as a tab over the tabs.</summary>
        Private Sub DropAt(pt As Point)
            Dim host As Control = Manager.Form
            Dim r As Rectangle = host.RectangleToScreen(host.ClientRectangle)
            If Not r.Contains(pt) Then Return
            Const Margin As Integer = 40
            If Options.AllowDockLeft AndAlso pt.X < r.Left + Margin Then
                Dock = DockingStyle.Left
            ElseIf Options.AllowDockRight AndAlso pt.X >= r.Right - Margin Then
                Dock = DockingStyle.Right
            ElseIf Options.AllowDockTop AndAlso pt.Y < r.Top + Margin Then
                Dock = DockingStyle.Top
            ElseIf Options.AllowDockBottom AndAlso pt.Y >= r.Bottom - Margin Then
                Dock = DockingStyle.Bottom
            ElseIf Options.AllowDockAsTabbedDocument AndAlso Document IsNot Nothing Then
                DockedAsTabbedDocument = True
            End If
        End Sub

        Private ReadOnly Property HasCaption As Boolean
            Get
                Return Padding.Top > Border
            End Get
        End Property

        Private ReadOnly Property CloseBox As Rectangle
            Get
                Return New Rectangle(Width - Border - CaptionHeight, Border, CaptionHeight, CaptionHeight)
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Not HasCaption Then Return
            Dim r As New Rectangle(Border, Border, Width - 2 * Border, CaptionHeight)
            e.Graphics.FillRectangle(SystemBrushes.ControlLight, r)
            TextRenderer.DrawText(e.Graphics, Text, Font, r, ForeColor,
                TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            If Options.ShowCloseButton Then
                TextRenderer.DrawText(e.Graphics, "×", Font, CloseBox, ForeColor,
                    TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            End If
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            If mFloatForm IsNot Nothing Then mFloatForm.Text = Text
            Invalidate()
        End Sub

        Private Function OnInnerEdge(p As Point) As Boolean
            Select Case MyBase.Dock
                Case DockStyle.Right : Return p.X < Border
                Case DockStyle.Left : Return p.X >= Width - Border
                Case DockStyle.Bottom : Return p.Y < Border
                Case DockStyle.Top : Return p.Y >= Height - Border
            End Select
            Return False
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If Not HasCaption OrElse e.Button <> MouseButtons.Left Then Return
            If OnInnerEdge(e.Location) Then
                mSizing = True
            ElseIf Options.ShowCloseButton AndAlso CloseBox.Contains(e.Location) AndAlso Manager IsNot Nothing Then
                RequestClose()
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If mSizing Then
                Select Case MyBase.Dock
                    Case DockStyle.Right : Width = Math.Max(30, Width - e.X)
                    Case DockStyle.Left : Width = Math.Max(30, e.X)
                    Case DockStyle.Bottom : Height = Math.Max(30, Height - e.Y)
                    Case DockStyle.Top : Height = Math.Max(30, e.Y)
                End Select
            ElseIf HasCaption AndAlso OnInnerEdge(e.Location) Then
                Cursor = If(MyBase.Dock = DockStyle.Left OrElse MyBase.Dock = DockStyle.Right, Cursors.VSplit, Cursors.HSplit)
            Else
                Cursor = Cursors.Default
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            mSizing = False
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            If Not HasCaption OrElse Manager Is Nothing OrElse e.Y >= Padding.Top Then Return
            If Not Manager.OnStartDocking(Me) Then Return
            If FloatSize.IsEmpty Then FloatSize = Size
            Dock = DockingStyle.Float
            Manager.OnEndDocking(Me)
        End Sub

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            If TypeOf e.Control Is ControlContainer Then e.Control.Dock = DockStyle.Fill
            MyBase.OnControlAdded(e)
        End Sub

        Protected Overrides Sub OnEnter(e As EventArgs)
            MyBase.OnEnter(e)
            If Manager IsNot Nothing Then Manager.SetActivePanel(Me)
        End Sub
    End Class

End Namespace
