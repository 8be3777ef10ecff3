''' <summary>
''' A tile of the graph tiler holding one graph; ControllerGraph is the graph that drives the
''' tiles' animation.
''' </summary>
Public Class GraphTilerGraphUC
    Inherits UserControl
    Friend ControllerGraph As GraphForm
End Class
