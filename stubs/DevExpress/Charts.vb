' Stand-in for the DevExpress WinForms libraries: DevExpress.XtraCharts (the chart control's border).
Imports DevExpress.Utils

Namespace DevExpress.XtraCharts

    ''' <summary>
    ''' Holds the chart border's thickness and visibility and repaints the owning chart on each
    ''' change; ChartControl then draws the border as a ControlDark rectangle in OnPaint.
    ''' </summary>
    Public Class BorderOptions
        Private ReadOnly Owner As Control
        Private mThickness As Integer = 1
        Private mVisibility As DefaultBoolean = DefaultBoolean.Default

        Friend Sub New(owner As Control)
            Me.Owner = owner
        End Sub

        Public Property Thickness As Integer
            Get
                Return mThickness
            End Get
            Set(value As Integer)
                mThickness = value
                Owner.Invalidate()
            End Set
        End Property

        Public Property Visibility As DefaultBoolean
            Get
                Return mVisibility
            End Get
            Set(value As DefaultBoolean)
                mVisibility = value
                Owner.Invalidate()
            End Set
        End Property
    End Class

    ''' <summary>A chart surface; it draws its border (BorderOptions) unless Visibility is False.</summary>
    Public Class ChartControl
        Inherits Control

        Public Sub New()
            BorderOptions = New BorderOptions(Me)
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        End Sub

        Public ReadOnly Property BorderOptions As BorderOptions

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If BorderOptions.Visibility = DefaultBoolean.False OrElse BorderOptions.Thickness <= 0 Then Return
            Dim t As Integer = BorderOptions.Thickness
            Using pen As New Pen(SystemColors.ControlDark, t)
                e.Graphics.DrawRectangle(pen, t \ 2, t \ 2, Width - t, Height - t)
            End Using
        End Sub
    End Class

End Namespace
