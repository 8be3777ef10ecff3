Partial Public Class VisualForm

    Private mvarZoom As Single = 1

    ''' <summary>The Visual Report's scale, 1 being 100 % (ZoomForm sets 0.05 to 2).</summary>
    Friend Property Zoom() As Single
        Get
            Return mvarZoom
        End Get
        Set(ByVal value As Single)
            mvarZoom = value
            Invalidate()
        End Set
    End Property

End Class
