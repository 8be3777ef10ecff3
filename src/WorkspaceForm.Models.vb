''' <summary>
''' The workspace's picture of the model: each pipe a line between its junctions with its number
''' (P1, ...) at the middle, each junction at its position (tanks as squares, other junctions as
''' circles) with its number (J1, ...).
''' </summary>
Partial Public Class WorkspaceForm

    Private Sub DrawModel(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        If JctObj Is Nothing Or PipeObj Is Nothing Then Exit Sub
        Dim Up, Down As PointF
        Using LabelFont As New Font("Arial", 8.25!)
            For i As Integer = 1 To Math.Min(MaxPipeIndex, UBound(PipeObj))
                With PipeObj(i)
                    If .UpstreamJctIndex < 1 Or .DownstreamJctIndex < 1 Then Continue For
                    Up = New PointF(JctObj(.UpstreamJctIndex).XLocation, JctObj(.UpstreamJctIndex).YLocation)
                    Down = New PointF(JctObj(.DownstreamJctIndex).XLocation, JctObj(.DownstreamJctIndex).YLocation)
                    e.Graphics.DrawLine(Pens.Blue, Up, Down)
                    e.Graphics.DrawString("P" & .Number, LabelFont, Brushes.Blue, (Up.X + Down.X) / 2, (Up.Y + Down.Y) / 2 - 14)
                End With
            Next
            For i As Integer = 1 To Math.Min(MaxJctIndex, UBound(JctObj))
                With JctObj(i)
                    Dim Icon As New RectangleF(.XLocation - 8, .YLocation - 8, 16, 16)
                    If .JctType = 2 Then
                        e.Graphics.FillRectangle(Brushes.SteelBlue, Icon)
                    Else
                        e.Graphics.FillEllipse(Brushes.DarkOrange, Icon)
                    End If
                    e.Graphics.DrawString("J" & .Number, LabelFont, Brushes.Black, .XLocation - 8, .YLocation + 10)
                End With
            Next
        End Using
    End Sub

End Class
