''' <summary>
''' The sizing set-up's Sizing Objective step. Its settings belong to automated sizing, which this
''' program keeps off, so the step is an empty page.
''' </summary>
Public Class SizingObjectiveUC
    Inherits UserControl
End Class
