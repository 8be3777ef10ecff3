''' <summary>
''' The sizing set-up's Candidate Sets step. Its settings belong to automated sizing, which this
''' program keeps off, so the step is an empty page beside the panel's description.
''' </summary>
Public Class SizingCandidateSetsUC
    Inherits UserControl
End Class
