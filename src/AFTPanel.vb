Imports System.Drawing.Drawing2D

''' <summary>
''' A panel with a gradient background and an optional caption; the "button" colours are the
''' gradient's ends, the hover pair used while the mouse is over it.
''' </summary>
Public Class AFTPanel
    Inherits Panel

    Private mHover As Boolean
    Public Property BorderColorDark As Color
    Public Property BorderColorLight As Color
    ''' <summary>
    ''' With the gradient brush measuring angles clockwise from the x-axis, 90 runs the light colour
    ''' at the top to the dark colour at the bottom.
    ''' </summary>
    Public Property GradientAngle As Single = 90
    ''' <summary>
    ''' All four gradient colours default to the same system colour, so an unconfigured panel paints
    ''' flat.
    ''' </summary>
    Public Property GradientButtonHoverDark As Color = SystemColors.Control
    Public Property GradientButtonHoverLight As Color = SystemColors.Control
    Public Property GradientButtonNormalDark As Color = SystemColors.Control
    Public Property GradientButtonNormalLight As Color = SystemColors.Control
    Public Property TextAlign As ContentAlignment = ContentAlignment.MiddleLeft

    Private mCaption As String = ""
    Public Property Caption As String
        Get
            Return mCaption
        End Get
        Set(value As String)
            mCaption = value
            ' The panel is repainted so the new caption shows at once.
            Invalidate()
        End Set
    End Property

    Public Sub New()
        DoubleBuffered = True
        ' The gradient spans the whole client area, so a resize must repaint all of it, not just
        ' the newly exposed strip.
        ResizeRedraw = True
    End Sub

    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        ' A gradient brush cannot be built from an empty rectangle, so a collapsed panel paints
        ' nothing.
        If ClientRectangle.Width <= 0 Or ClientRectangle.Height <= 0 Then Exit Sub
        Dim light As Color = If(mHover, GradientButtonHoverLight, GradientButtonNormalLight)
        Dim dark As Color = If(mHover, GradientButtonHoverDark, GradientButtonNormalDark)
        Using b As New LinearGradientBrush(ClientRectangle, light, dark, GradientAngle)
            e.Graphics.FillRectangle(b, ClientRectangle)
        End Using
        ' The border is drawn only when BorderColorLight has been set, because its default
        ' Color.Empty means no border.
        If BorderColorLight <> Color.Empty Then ControlPaint.DrawBorder(e.Graphics, ClientRectangle, BorderColorLight, ButtonBorderStyle.Solid)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If mCaption = "" Then Exit Sub
        ' Only the horizontal part of TextAlign is used; TopRight, for example, gives Right with
        ' VerticalCenter, and left alignment needs no flag.
        Dim flags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine
        Select Case TextAlign
            Case ContentAlignment.MiddleCenter, ContentAlignment.TopCenter, ContentAlignment.BottomCenter
                flags = flags Or TextFormatFlags.HorizontalCenter
            Case ContentAlignment.MiddleRight, ContentAlignment.TopRight, ContentAlignment.BottomRight
                flags = flags Or TextFormatFlags.Right
        End Select
        TextRenderer.DrawText(e.Graphics, mCaption, Font, ClientRectangle, ForeColor, flags)
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        mHover = True
        ' The repaint switches the background to the hover colours before the MouseEnter event is
        ' raised.
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        mHover = False
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

End Class
