' Stand-in for the DevExpress WinForms libraries: DevExpress.XtraBars.Docking2010 (DocumentManager with a
' TabbedView that shows its documents as tabs of a TabControl; WindowsUIButtonPanel).
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraBars.Docking2010.Views
Imports DevExpress.XtraEditors.ButtonPanel

Namespace DevExpress.XtraBars.Docking2010

    ''' <summary>
    ''' Shows its View in ContainerControl (built at EndInit). DocumentActivate fires when a document's tab is
    ''' selected or its floating window is activated.
    ''' </summary>
    Public Class DocumentManager
        Inherits Component
        Implements ISupportInitialize

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property BarAndDockingController As BarAndDockingController
        Public Property ContainerControl As Control
        Public Property View As BaseView
        Public ReadOnly Property ViewCollection As New List(Of BaseView)

        Public Event DocumentActivate(sender As Object, e As DocumentEventArgs)

        Friend Sub OnDocumentActivate(d As BaseDocument)
            RaiseEvent DocumentActivate(Me, New DocumentEventArgs(d))
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ' A View or ContainerControl assigned after EndInit is never attached in this stub,
            ' whereas DevExpress shows a view assigned to the manager at any time.
            If View IsNot Nothing AndAlso ContainerControl IsNot Nothing Then View.Attach(Me)
        End Sub
    End Class

    Public Enum ImageLocation
        [Default]
        AboveText
        BelowText
        BeforeText
        AfterText
    End Enum

    Public Enum ButtonStyle
        PushButton
        CheckButton
    End Enum

    Public Class ButtonEventArgs
        Inherits EventArgs
        Public Sub New(button As IBaseButton)
            Me.Button = button
        End Sub
        Public ReadOnly Property Button As IBaseButton
    End Class

    ''' <summary>One button of a WindowsUIButtonPanel: caption (Properties.Caption) under its image.</summary>
    Public Class WindowsUIButton
        Implements IBaseButton

        Friend Image As Image
        Friend Style As ButtonStyle
        Friend Width As Integer
        Friend Enabled As Boolean
        Friend Visible As Boolean

        ''' <summary>
        ''' The designer's argument order: caption, image, imageIndex, imageLocation, style (CheckButton for
        ''' buttons that stay pressed and raise ButtonChecked), toolTip, useCaption, width (0 = fit the
        ''' caption), enabled, superTip, visible, checked, isLeft, tag, groupKey, visibleIndex, useImage,
        ''' isSeparator. Only caption, image, style, width, enabled, visible, checked and tag are used.
        ''' </summary>
        Public Sub New(caption As String, image As Image, imageIndex As Integer, imageLocation As ImageLocation,
                       style As ButtonStyle, toolTip As String, useCaption As Boolean, width As Integer,
                       enabled As Boolean, superTip As SuperToolTip, visible As Boolean, checked As Boolean,
                       isLeft As Boolean, tag As Object, groupKey As Object, visibleIndex As Integer,
                       useImage As Boolean, isSeparator As Boolean)
            Properties.Caption = caption
            Properties.Tag = tag
            Me.Image = image
            Me.Style = style
            Me.Width = width
            Me.Enabled = enabled
            Me.Visible = visible
            Me.Checked = checked
        End Sub

        Public ReadOnly Property Properties As New ButtonProperties Implements IBaseButton.Properties
        Public Property Checked As Boolean

        Public ReadOnly Property IsChecked As Boolean
            Get
                Return Checked
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Lays its buttons out left to right, ButtonInterval apart, and draws them. A click on a CheckButton
    ''' toggles it and, when it becomes checked, raises ButtonChecked.
    ''' </summary>
    Public Class WindowsUIButtonPanel
        Inherits Control

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint, True)
        End Sub

        Public ReadOnly Property Buttons As New List(Of IBaseButton)
        Public Property AllowGlyphSkinning As Boolean
        Public Property AutoSizeInLayoutControl As Boolean
        Public Property ButtonInterval As Integer

        Public Event ButtonChecked(sender As Object, e As ButtonEventArgs)

        Friend Function ButtonBounds(g As Graphics) As List(Of KeyValuePair(Of WindowsUIButton, Rectangle))
            Dim result As New List(Of KeyValuePair(Of WindowsUIButton, Rectangle))
            Dim x As Integer = 0
            For Each b As WindowsUIButton In Buttons
                If Not b.Visible Then Continue For
                Dim w As Integer = b.Width
                If w <= 0 Then
                    w = TextRenderer.MeasureText(g, If(b.Properties.Caption, ""), Font).Width + 8
                    If b.Image IsNot Nothing Then w = Math.Max(w, b.Image.Width + 8)
                End If
                result.Add(New KeyValuePair(Of WindowsUIButton, Rectangle)(b, New Rectangle(x, 0, w, Height)))
                x += w + ButtonInterval
            Next
            Return result
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each kv In ButtonBounds(e.Graphics)
                Dim b As WindowsUIButton = kv.Key, r As Rectangle = kv.Value
                If b.Checked Then
                    Using br As New SolidBrush(Color.FromArgb(60, ForeColor))
                        e.Graphics.FillRectangle(br, r)
                    End Using
                End If
                Dim top As Integer = r.Top + 4
                If b.Image IsNot Nothing Then
                    e.Graphics.DrawImage(b.Image, r.Left + (r.Width - b.Image.Width) \ 2, top, b.Image.Width, b.Image.Height)
                    top += b.Image.Height + 4
                End If
                Dim flags As TextFormatFlags = TextFormatFlags.Top Or TextFormatFlags.WordBreak
                Select Case b.Properties.Appearance.TextOptions.HAlignment
                    Case HorzAlignment.Center : flags = flags Or TextFormatFlags.HorizontalCenter
                    Case HorzAlignment.Far : flags = flags Or TextFormatFlags.Right
                End Select
                Dim fore As Color = If(b.Enabled, ForeColor, SystemColors.GrayText)
                TextRenderer.DrawText(e.Graphics, b.Properties.Caption, Font, New Rectangle(r.Left, top, r.Width, r.Bottom - top), fore, flags)
            Next
        End Sub

        Private Function ButtonAt(p As Point) As WindowsUIButton
            Using g As Graphics = CreateGraphics()
                For Each kv In ButtonBounds(g)
                    If kv.Value.Contains(p) Then Return kv.Key
                Next
            End Using
            Return Nothing
        End Function

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim b As WindowsUIButton = ButtonAt(e.Location)
            ' A click on a PushButton raises nothing in this stub, whereas DevExpress raises
            ' ButtonClick for every button that is clicked.
            If b Is Nothing OrElse Not b.Enabled OrElse b.Style <> ButtonStyle.CheckButton Then Return
            b.Checked = Not b.Checked
            ' Unchecking a button raises no event here, whereas DevExpress raises ButtonUnchecked
            ' for it.
            If b.Checked Then RaiseEvent ButtonChecked(Me, New ButtonEventArgs(b))
            Invalidate()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraBars.Docking2010.Views

    Public Class DocumentEventArgs
        Inherits EventArgs
        Public Sub New(document As BaseDocument)
            Me.Document = document
        End Sub
        Public ReadOnly Property Document As BaseDocument
    End Class

    Public Class DocumentCancelEventArgs
        Inherits CancelEventArgs
        Public Sub New(document As BaseDocument)
            Me.Document = document
        End Sub
        Public ReadOnly Property Document As BaseDocument
    End Class

    Public Class DocumentProperties
        Public Property AllowClose As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowFloat As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowFloatOnDoubleClick As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowActivate As DefaultBoolean = DefaultBoolean.Default
    End Class

    ''' <summary>A view of a DocumentManager.</summary>
    Public MustInherit Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Friend Manager As DocumentManager

        Friend MustOverride Sub Attach(manager As DocumentManager)

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A document: the control named by ControlName (a DockPanel of the manager's form) shown under Caption.</summary>
    Public MustInherit Class BaseDocument
        Inherits Component
        Implements ISupportInitialize

        Friend View As Tabbed.TabbedView
        Friend Page As TabPage
        Private mCaption As String = ""

        Public Property Caption As String
            Get
                Return mCaption
            End Get
            Set(value As String)
                mCaption = value
                If Page IsNot Nothing Then Page.Text = value
            End Set
        End Property

        Public Property Control As Control
        Public Property ControlName As String = ""
        Public Property FloatLocation As Point
        Public Property FloatSize As Size
        Public ReadOnly Property Properties As New DocumentProperties

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraBars.Docking2010.Views.Tabbed

    Public Class Document
        Inherits BaseDocument

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub
    End Class

    Public Class DocumentGroupProperties
        Public Property ShowDocumentSelectorButton As DefaultBoolean = DefaultBoolean.Default
    End Class

    ''' <summary>The tab order of the documents: Items.</summary>
    Public Class DocumentGroup
        Inherits Component
        Implements ISupportInitialize

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Items As New List(Of Document)
        Public ReadOnly Property Properties As New DocumentGroupProperties

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class DocumentGroupDefaults
        Public Property HeaderButtons As DevExpress.XtraTab.TabButtons
        Public Property HeaderButtonsShowMode As DevExpress.XtraTab.TabButtonShowMode
        Public Property ShowDocumentSelectorButton As Boolean = True
    End Class

    Public Class PageAppearance
        Public ReadOnly Property Header As New AppearanceObject
        Public ReadOnly Property HeaderActive As New AppearanceObject
        Public ReadOnly Property HeaderSelected As New AppearanceObject
    End Class

    Public Class TabbedViewController
        Private ReadOnly View As TabbedView

        Friend Sub New(view As TabbedView)
            Me.View = view
        End Sub

        ''' <summary>Puts a docked document's tab at the index.</summary>
        Public Sub Move(document As BaseDocument, index As Integer)
            View.MovePage(document, index)
        End Sub

        ''' <summary>Selects a docked document's tab.</summary>
        Public Sub Activate(document As BaseDocument)
            View.ActivatePage(document)
        End Sub
    End Class

    ''' <summary>
    ''' Shows the documents as tabs (in the order of the first DocumentGroup). Selecting a tab raises
    ''' DocumentActivated (and the manager's DocumentActivate); a tab whose AllowActivate is False cannot be
    ''' selected, and TabMouseActivating may cancel it. A double click on a tab floats its document
    ''' (BeginFloating, Floating, EndFloating) into FloatPanels; docking it back as a tab raises EndDocking.
    ''' </summary>
    Public Class TabbedView
        Inherits BaseView

        Private Tabs As TabControl
        Private mMoving As Boolean

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
            Controller = New TabbedViewController(Me)
        End Sub

        ''' <summary>
        ''' These appearance and group settings are only held in this stub, and the TabControl draws
        ''' its headers with its own defaults, whereas DevExpress applies them to the document tabs.
        ''' </summary>
        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property AppearancePage As New PageAppearance
        Public ReadOnly Property DocumentGroupProperties As New DocumentGroupDefaults
        Public ReadOnly Property DocumentGroups As New List(Of DocumentGroup)
        Public ReadOnly Property Documents As New List(Of BaseDocument)
        Public ReadOnly Property FloatPanels As New List(Of BaseDocument)
        Public ReadOnly Property Controller As TabbedViewController

        Public ReadOnly Property Bounds As Rectangle
            Get
                Return If(Tabs Is Nothing, Rectangle.Empty, Tabs.Bounds)
            End Get
        End Property

        Public Event DocumentActivated(sender As Object, e As DocumentEventArgs)
        ''' <summary>
        ''' Never raised in this stub, whose tabs have no close button and whose AllowClose is
        ''' ignored, whereas DevExpress raises it when the user closes a document.
        ''' </summary>
        Public Event DocumentClosing(sender As Object, e As DocumentCancelEventArgs)
        Public Event BeginFloating(sender As Object, e As DocumentCancelEventArgs)
        Public Event Floating(sender As Object, e As DocumentEventArgs)
        Public Event EndFloating(sender As Object, e As DocumentEventArgs)
        Public Event EndDocking(sender As Object, e As DocumentEventArgs)
        Public Event TabMouseActivating(sender As Object, e As DocumentCancelEventArgs)

        Friend Overrides Sub Attach(manager As DocumentManager)
            Me.Manager = manager
            Tabs = New TabControl With {.Dock = DockStyle.Fill}
            AddHandler Tabs.Selecting, AddressOf Tabs_Selecting
            AddHandler Tabs.SelectedIndexChanged, AddressOf Tabs_SelectedIndexChanged
            AddHandler Tabs.MouseDoubleClick, AddressOf Tabs_MouseDoubleClick
            AddHandler Tabs.HandleCreated, Sub() Tabs.BeginInvoke(New MethodInvoker(AddressOf ActivateSelected))
            manager.ContainerControl.Controls.Add(Tabs)
            Tabs.BringToFront()
            ' All DocumentGroups are merged into one row of tabs here, in group order and then in
            ' Documents order, whereas DevExpress shows each DocumentGroup as its own tab area.
            Dim order As New List(Of BaseDocument)
            For Each g As DocumentGroup In DocumentGroups
                For Each d As Document In g.Items
                    If Documents.Contains(d) AndAlso Not order.Contains(d) Then order.Add(d)
                Next
            Next
            For Each d As BaseDocument In Documents
                If Not order.Contains(d) Then order.Add(d)
            Next
            For Each d As BaseDocument In order
                d.View = Me
                Dim p As DockPanel = DockManager.FindPanel(manager.ContainerControl, d.ControlName)
                If p IsNot Nothing Then
                    d.Control = p
                    p.Document = d
                End If
                AddPage(d)
            Next
        End Sub

        Private Sub AddPage(d As BaseDocument)
            d.Page = New TabPage(d.Caption) With {.Tag = d}
            If d.Control IsNot Nothing Then
                If TypeOf d.Control Is DockPanel Then
                    CType(d.Control, DockPanel).SetHost(d.Page, DockStyle.Fill, Padding.Empty)
                Else
                    d.Page.Controls.Add(d.Control)
                    d.Control.Dock = DockStyle.Fill
                End If
            End If
            Tabs.TabPages.Add(d.Page)
        End Sub

        ''' <summary>Shows a floating document as a tab again and selects it.</summary>
        Friend Sub DockDocument(d As BaseDocument)
            If d.Page IsNot Nothing OrElse Tabs Is Nothing Then Return
            FloatPanels.Remove(d)
            If Not Documents.Contains(d) Then Documents.Add(d)
            AddPage(d)
            Tabs.SelectedTab = d.Page
            RaiseEvent EndDocking(Me, New DocumentEventArgs(d))
        End Sub

        ''' <summary>Takes a document's tab away once its control has left it.</summary>
        Friend Sub RemoveDocumentPage(d As BaseDocument, floating As Boolean)
            If d.Page Is Nothing Then Return
            Tabs.TabPages.Remove(d.Page)
            d.Page.Dispose()
            d.Page = Nothing
            Documents.Remove(d)
            If floating AndAlso Not FloatPanels.Contains(d) Then FloatPanels.Add(d)
        End Sub

        Friend Sub MovePage(d As BaseDocument, index As Integer)
            If d.Page Is Nothing OrElse Not Tabs.TabPages.Contains(d.Page) Then Return
            Dim selected As TabPage = Tabs.SelectedTab
            mMoving = True
            Try
                Tabs.TabPages.Remove(d.Page)
                Tabs.TabPages.Insert(Math.Min(Math.Max(index, 0), Tabs.TabPages.Count), d.Page)
                If selected IsNot Nothing Then Tabs.SelectedTab = selected
            Finally
                mMoving = False
            End Try
        End Sub

        Friend Sub ActivatePage(d As BaseDocument)
            If d.Page IsNot Nothing AndAlso Tabs IsNot Nothing Then Tabs.SelectedTab = d.Page
        End Sub

        Friend Sub OnDocumentActivate(d As BaseDocument)
            If Manager IsNot Nothing Then Manager.OnDocumentActivate(d)
        End Sub

        Private Sub ActivateSelected()
            If Tabs.SelectedTab Is Nothing Then Return
            Dim d As BaseDocument = CType(Tabs.SelectedTab.Tag, BaseDocument)
            RaiseEvent DocumentActivated(Me, New DocumentEventArgs(d))
            OnDocumentActivate(d)
        End Sub

        Private Sub Tabs_Selecting(sender As Object, e As TabControlCancelEventArgs)
            If mMoving OrElse e.TabPage Is Nothing Then Return
            Dim d As BaseDocument = CType(e.TabPage.Tag, BaseDocument)
            If d.Properties.AllowActivate = DefaultBoolean.False Then
                e.Cancel = True
                Return
            End If
            Dim ce As New DocumentCancelEventArgs(d)
            ' Raised here for every change of the selected tab, including Controller.Activate and
            ' the keyboard, whereas DevExpress raises it only when a document tab is clicked with
            ' the mouse.
            RaiseEvent TabMouseActivating(Me, ce)
            e.Cancel = ce.Cancel
        End Sub

        Private Sub Tabs_SelectedIndexChanged(sender As Object, e As EventArgs)
            If Not mMoving Then ActivateSelected()
        End Sub

        Private Sub Tabs_MouseDoubleClick(sender As Object, e As MouseEventArgs)
            For i As Integer = 0 To Tabs.TabCount - 1
                If Tabs.GetTabRect(i).Contains(e.Location) Then
                    FloatDocument(CType(Tabs.TabPages(i).Tag, BaseDocument))
                    Return
                End If
            Next
        End Sub

        Private Sub FloatDocument(d As BaseDocument)
            Dim p As DockPanel = TryCast(d.Control, DockPanel)
            ' Only a document hosted by a DockPanel can float in this stub, whereas DevExpress
            ' floats any tabbed document into a window of its own.
            If p Is Nothing OrElse d.Properties.AllowFloat = DefaultBoolean.False OrElse
               d.Properties.AllowFloatOnDoubleClick = DefaultBoolean.False Then Return
            Dim ce As New DocumentCancelEventArgs(d)
            RaiseEvent BeginFloating(Me, ce)
            If ce.Cancel Then Return
            If Not d.FloatLocation.IsEmpty Then p.FloatLocation = d.FloatLocation
            If Not d.FloatSize.IsEmpty Then p.FloatSize = d.FloatSize
            p.Dock = DockingStyle.Float
            RaiseEvent Floating(Me, New DocumentEventArgs(d))
            RaiseEvent EndFloating(Me, New DocumentEventArgs(d))
        End Sub
    End Class

End Namespace
