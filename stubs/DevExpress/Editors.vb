' Stand-in for the DevExpress WinForms libraries: DevExpress.XtraEditors (split container with captioned
' panels, group box with header buttons, label that shows simple HTML, scrollable panel, buttons).
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.ButtonPanel
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        [Default]
        NoBorder
        Simple
    End Enum

End Namespace

Namespace DevExpress.XtraEditors.ButtonPanel

    ''' <summary>A button shown by a button panel or a group's header.</summary>
    Public Interface IBaseButton
        ReadOnly Property Properties As ButtonProperties
    End Interface

    Public Class ButtonProperties
        Public Property Caption As String = ""
        Public Property Tag As Object
        Public ReadOnly Property Appearance As New AppearanceObject
    End Class

End Namespace

Namespace DevExpress.XtraEditors.ButtonsPanelControl

    ''' <summary>A header button of a GroupControl: its image, drawn at the right of the caption.</summary>
    Public Class GroupBoxButton
        Implements IBaseButton

        Friend Image As Image

        Public Sub New(caption As String, image As Image)
            Properties.Caption = caption
            Me.Image = image
        End Sub

        Public ReadOnly Property Properties As New ButtonProperties Implements IBaseButton.Properties
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Public Enum LabelLineOrientation
        [Default]
        Horizontal
        Vertical
    End Enum

    Friend Module CaptionBar
        Friend Const Height As Integer = 20

        Friend Sub Draw(g As Graphics, c As Control, buttons As List(Of IBaseButton))
            Dim r As New Rectangle(0, 0, c.Width, Height)
            g.FillRectangle(SystemBrushes.ControlLight, r)
            Dim right As Integer = r.Right - 2
            If buttons IsNot Nothing Then
                For Each b As IBaseButton In buttons
                    Dim img As Image = TryCast(b, ButtonsPanelControl.GroupBoxButton)?.Image
                    If img Is Nothing Then Continue For
                    right -= img.Width + 2
                    g.DrawImage(img, right, (Height - img.Height) \ 2, img.Width, img.Height)
                Next
            End If
            TextRenderer.DrawText(g, c.Text, c.Font, New Rectangle(4, 0, right - 4, Height), c.ForeColor,
                TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        End Sub
    End Module

    ''' <summary>A panel with its Text as a caption bar (showing the header buttons' images) and a thin border.</summary>
    Public Class GroupControl
        Inherits Panel
        Implements ISupportInitialize

        Public Sub New()
            Padding = New Padding(1, CaptionBar.Height, 1, 1)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        ''' <summary>
        ''' Header buttons here are only drawn, and a click on one does nothing, whereas DevExpress
        ''' raises the group's CustomButtonClick event for it.
        ''' </summary>
        Public ReadOnly Property CustomHeaderButtons As New List(Of IBaseButton)

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            CaptionBar.Draw(e.Graphics, Me, CustomHeaderButtons)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Panel1 or Panel2 of a SplitContainerControl; with ShowCaption its Text is shown as a caption bar.</summary>
    Public Class SplitGroupPanel
        Inherits Panel

        Private mShowCaption As Boolean
        Private mBorder As BorderStyles

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        Public Property ShowCaption As Boolean
            Get
                Return mShowCaption
            End Get
            Set(value As Boolean)
                mShowCaption = value
                Padding = New Padding(0, If(value, CaptionBar.Height, 0), 0, 0)
                Invalidate()
            End Set
        End Property

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return mBorder
            End Get
            Set(value As BorderStyles)
                mBorder = value
                MyBase.BorderStyle = If(value = BorderStyles.Simple, System.Windows.Forms.BorderStyle.FixedSingle, System.Windows.Forms.BorderStyle.None)
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If mShowCaption Then CaptionBar.Draw(e.Graphics, Me, Nothing)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub
    End Class

    ''' <summary>
    ''' Two panels with a movable splitter: side by side when Horizontal, else one above the other.
    ''' SplitterPosition is the size of Panel1 (kept within the control).
    ''' </summary>
    Public Class SplitContainerControl
        Inherits SplitContainer
        Implements ISupportInitialize

        Public Sub New()
            Panel1MinSize = 0
            Panel2MinSize = 0
            Panel1 = New SplitGroupPanel With {.Dock = DockStyle.Fill}
            Panel2 = New SplitGroupPanel With {.Dock = DockStyle.Fill}
            MyBase.Panel1.Controls.Add(Panel1)
            MyBase.Panel2.Controls.Add(Panel2)
            Orientation = System.Windows.Forms.Orientation.Vertical
        End Sub

        Public Shadows ReadOnly Property Panel1 As SplitGroupPanel
        Public Shadows ReadOnly Property Panel2 As SplitGroupPanel
        Public Property ShowCaption As Boolean

        Public Property Horizontal As Boolean
            Get
                Return Orientation = System.Windows.Forms.Orientation.Vertical
            End Get
            Set(value As Boolean)
                Orientation = If(value, System.Windows.Forms.Orientation.Vertical, System.Windows.Forms.Orientation.Horizontal)
            End Set
        End Property

        Public Property SplitterPosition As Integer
            Get
                Return SplitterDistance
            End Get
            Set(value As Integer)
                Dim extent As Integer = If(Horizontal, Width, Height) - SplitterWidth
                If extent > 0 Then SplitterDistance = Math.Max(0, Math.Min(value, extent))
            End Set
        End Property

        Private Sub InitBegin() Implements ISupportInitialize.BeginInit
        End Sub
        Private Sub InitEnd() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' A label. With AllowHtmlString its Text may hold &lt;b&gt;...&lt;/b&gt; and &lt;br&gt;; words wrap at the
    ''' width when WordWrap is Wrap. Unless docked to fill, its height follows its text.
    ''' </summary>
    Public Class LabelControl
        Inherits Label

        Public Property AllowHtmlString As Boolean
        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property LineOrientation As LabelLineOrientation

        Private Function RenderText(g As Graphics, draw As Boolean) As Integer
            Dim wrap As Boolean = Appearance.TextOptions.WordWrap <> WordWrap.NoWrap
            If Not AllowHtmlString Then
                Dim flags As TextFormatFlags = If(wrap, TextFormatFlags.WordBreak, TextFormatFlags.SingleLine)
                If draw Then TextRenderer.DrawText(g, Text, Font, ClientRectangle, ForeColor, flags)
                Return TextRenderer.MeasureText(g, Text, Font, New Size(Math.Max(1, Width), 0), flags).Height
            End If
            Dim x As Integer = 0, y As Integer = 0, bold As Boolean = False
            Dim space As Integer = TextRenderer.MeasureText(g, " ", Font, Size.Empty, TextFormatFlags.NoPadding).Width
            Using boldFont As New Font(Font, FontStyle.Bold)
                For Each tok As String In Regex.Split(Text, "(<[^>]*>|\s+)")
                    Select Case tok.ToLowerInvariant()
                        Case "" : Continue For
                        Case "<b>" : bold = True
                        Case "</b>" : bold = False
                        Case "<br>", "<br/>", "<br />" : x = 0 : y += Font.Height
                        Case Else
                            ' Tags other than b and br are dropped here along with their markup,
                            ' whereas DevExpress also renders tags such as i, u, color and size.
                            If tok.StartsWith("<") Then Continue For
                            If tok.Trim() = "" Then
                                If x > 0 Then x += space
                                Continue For
                            End If
                            Dim f As Font = If(bold, boldFont, Font)
                            Dim w As Integer = TextRenderer.MeasureText(g, tok, f, Size.Empty, TextFormatFlags.NoPadding).Width
                            If wrap AndAlso x > 0 AndAlso x + w > Width Then x = 0 : y += Font.Height
                            If draw Then TextRenderer.DrawText(g, tok, f, New Point(x, y), ForeColor, TextFormatFlags.NoPadding)
                            x += w
                    End Select
                Next
            End Using
            Return y + Font.Height
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If AllowHtmlString Then RenderText(e.Graphics, True) Else MyBase.OnPaint(e)
        End Sub

        Private Sub FitHeight()
            If Dock = DockStyle.Fill OrElse Dock = DockStyle.Left OrElse Dock = DockStyle.Right Then Return
            Using g As Graphics = CreateGraphics()
                Dim h As Integer = RenderText(g, False)
                If h <> Height Then Height = h
            End Using
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            FitHeight()
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            FitHeight()
        End Sub
    End Class

    ''' <summary>A panel that scrolls its content; HorizontalScroll.Value is kept within the scroll range.</summary>
    Public Class XtraScrollableControl
        Inherits ScrollableControl

        Public Sub New()
            AutoScroll = True
            HorizontalScroll = New ScrollPosition(Me)
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject
        Public Shadows ReadOnly Property HorizontalScroll As ScrollPosition

        Public Class ScrollPosition
            Private ReadOnly Owner As ScrollableControl

            Friend Sub New(owner As ScrollableControl)
                Me.Owner = owner
            End Sub

            Public Property Value As Integer
                Get
                    Return -Owner.AutoScrollPosition.X
                End Get
                Set(value As Integer)
                    Dim max As Integer = Math.Max(0, Owner.DisplayRectangle.Width - Owner.ClientSize.Width)
                    Owner.AutoScrollPosition = New Point(Math.Max(0, Math.Min(value, max)), -Owner.AutoScrollPosition.Y)
                End Set
            End Property
        End Class

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            If Appearance.Options.UseBackColor AndAlso Not Appearance.BackColor.IsEmpty Then
                e.Graphics.Clear(Appearance.BackColor)
            Else
                MyBase.OnPaintBackground(e)
            End If
        End Sub
    End Class

    ''' <summary>A named group of tiles; held only.</summary>
    Public Class TileGroup
        Inherits Component
        Public Property Name As String = ""
    End Class

End Namespace
