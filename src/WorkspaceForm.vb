''' <summary>
''' The Workspace window, where the model's pipes and junctions are drawn: each junction as a small
''' symbol with its number at its position, each pipe as a line between its two junctions, all
''' scaled by Zoom. A click selects an object (Ctrl adds to the selection), a right-click shows its
''' popup, and while renumbering (RenumberTool set) a click gives the object the next number.
''' </summary>
Partial Public Class WorkspaceForm
    Inherits Form

    ''' <summary>The drawing of the model; Selection holds the objects selected on it.</summary>
    Friend Class WorkspaceDiagram
        Public ReadOnly Selection As New List(Of Object)
    End Class

    Friend DiagramWS As New WorkspaceDiagram
    ''' <summary>The last edit, for Undo.</summary>
    Friend UndoFlag As editEnum
    ''' <summary>The pipe and junction being worked on (indexes into PipeObj and JctObj).</summary>
    Friend WorkspacePipeIndex As Integer
    Friend WorkspaceJctIndex As Integer
    ''' <summary>The renumber tool while renumbering is on (MDI_Form.SetForRenumber), else Nothing.</summary>
    Friend RenumberTool As WrkspaceRenumberUC

    ''' <summary>A junction symbol's size at 100 % zoom; junctions without a position are set out on a grid of GridStep.</summary>
    Private Const JctSize As Single = 16
    Private Const GridStep As Single = 100
    Private mvarZoom As Single = 1
    ''' <summary>The object popup shown last; the next click in the workspace closes it (its own focus loss may not come under Mono).</summary>
    Private mvarPopup As PopupDisplayForm

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        BackColor = Color.White
        AutoScroll = True
        DoubleBuffered = True
    End Sub

    ''' <summary>The drawing's scale, 1 being 100 % (ZoomForm sets 0.05 to 2).</summary>
    Friend Property Zoom() As Single
        Get
            Return mvarZoom
        End Get
        Set(ByVal value As Single)
            mvarZoom = value
            Invalidate()
            UpdateScrollSize()
        End Set
    End Property

    ''' <summary>
    ''' Forgets the zoom and scroll position of the model shown before.
    ''' </summary>
    Friend Sub ClearLastView()
        mvarZoom = 1
        AutoScrollPosition = New Point(0, 0)
        UpdateScrollSize()
        Invalidate()
    End Sub

    ''' <summary>
    ''' The workspace position of junction i: its XLocation and YLocation, or a place on a grid by
    ''' its index when it has none (both zero).
    ''' </summary>
    Friend Function JctPosition(ByVal i As Integer) As PointF
        With JctObj(i)
            If .XLocation <> 0 Or .YLocation <> 0 Then Return New PointF(.XLocation, .YLocation)
        End With
        Return New PointF(GridStep * (1 + (i - 1) Mod 10), GridStep * (1 + (i - 1) \ 10))
    End Function

    ''' <summary>Where workspace point p is drawn in the window: scaled by Zoom and scrolled.</summary>
    Friend Function ToScreen(ByVal p As PointF) As PointF
        Return New PointF(p.X * mvarZoom + AutoScrollPosition.X, p.Y * mvarZoom + AutoScrollPosition.Y)
    End Function

    ''' <summary>
    ''' The junctions at the ends of each pipe (index 0 where none): from the pipe's own
    ''' connection fields, overruled by the junctions' pipe lists.
    ''' </summary>
    Private Sub PipeEnds(ByRef Up() As Integer, ByRef Down() As Integer)
        Dim p As Integer
        ReDim Up(MaxPipeIndex)
        ReDim Down(MaxPipeIndex)
        For p = 1 To MaxPipeIndex
            Up(p) = PipeObj(p).UpstreamJctIndex
            Down(p) = PipeObj(p).DownstreamJctIndex
        Next
        For j As Integer = 1 To MaxJctIndex
            For n As Integer = 1 To JctObj(j).NumberOfPipes
                p = JctObj(j).PipeIndex(n)
                If p < 1 Or p > MaxPipeIndex Then Continue For
                If JctObj(j).PipeIndexSigned(n) < 0 Then Up(p) = j Else Down(p) = j
            Next
        Next
    End Sub

    Private Function ModelShown() As Boolean
        If PipeObj Is Nothing Or JctObj Is Nothing Then Return False
        Return MaxPipeIndex <= UBound(PipeObj) And MaxJctIndex <= UBound(JctObj)
    End Function

    ''' <summary>The scroll area covers every junction at the current zoom.</summary>
    Private Sub UpdateScrollSize()
        Dim w As Single, h As Single
        If ModelShown() Then
            For j As Integer = 1 To MaxJctIndex
                Dim p As PointF = JctPosition(j)
                w = Math.Max(w, p.X)
                h = Math.Max(h, p.Y)
            Next
        End If
        Dim Needed As New Size(CInt((w + GridStep) * mvarZoom), CInt((h + GridStep) * mvarZoom))
        If AutoScrollMinSize <> Needed Then AutoScrollMinSize = Needed
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Not ModelShown() Then Exit Sub
        UpdateScrollSize()
        Dim Up() As Integer = Nothing, Down() As Integer = Nothing
        PipeEnds(Up, Down)
        Dim g As Drawing.Graphics = e.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y)
        g.ScaleTransform(mvarZoom, mvarZoom)
        Using LabelFont As New Font("Arial", 8), PipePen As New Pen(Color.Blue, 2), SelPen As New Pen(Color.Red, 3)
            For p As Integer = 1 To MaxPipeIndex
                If Up(p) < 1 Or Down(p) < 1 Then Continue For
                Dim a As PointF = JctPosition(Up(p)), b As PointF = JctPosition(Down(p))
                g.DrawLine(If(PipeObj(p).Selected, SelPen, PipePen), a, b)
                g.DrawString("P" & PipeObj(p).Number, LabelFont, Brushes.Blue, (a.X + b.X) / 2 + 2, (a.Y + b.Y) / 2 + 2)
            Next
            For j As Integer = 1 To MaxJctIndex
                Dim c As PointF = JctPosition(j)
                Dim r As New RectangleF(c.X - JctSize / 2, c.Y - JctSize / 2, JctSize, JctSize)
                g.FillEllipse(If(JctObj(j).Selected, Brushes.Red, Brushes.LightGray), r)
                g.DrawEllipse(Pens.Black, r)
                g.DrawString("J" & JctObj(j).Number, LabelFont, Brushes.Black, c.X + JctSize / 2, c.Y + JctSize / 2)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The object drawn at window point pt: a junction within its symbol, else a pipe within a few
    ''' pixels of its line. ObjType is a COMPDATA.objtypesEnum and Index 0 when nothing is there.
    ''' </summary>
    Friend Sub ObjectAt(ByVal pt As Point, ByRef ObjType As Integer, ByRef Index As Integer)
        Index = 0
        If Not ModelShown() Then Exit Sub
        Dim m As New PointF((pt.X - AutoScrollPosition.X) / mvarZoom, (pt.Y - AutoScrollPosition.Y) / mvarZoom)
        Dim Best As Single = JctSize / 2 + 2 / mvarZoom
        For j As Integer = 1 To MaxJctIndex
            Dim c As PointF = JctPosition(j)
            Dim d As Single = CSng(Math.Sqrt((m.X - c.X) ^ 2 + (m.Y - c.Y) ^ 2))
            If d <= Best Then
                Best = d
                ObjType = COMPDATA.objtypesEnum.objtypeJct
                Index = j
            End If
        Next
        If Index > 0 Then Exit Sub
        Dim Up() As Integer = Nothing, Down() As Integer = Nothing
        PipeEnds(Up, Down)
        Best = 4 / mvarZoom
        For p As Integer = 1 To MaxPipeIndex
            If Up(p) < 1 Or Down(p) < 1 Then Continue For
            Dim d As Single = SegmentDistance(m, JctPosition(Up(p)), JctPosition(Down(p)))
            If d <= Best Then
                Best = d
                ObjType = COMPDATA.objtypesEnum.objtypePipe
                Index = p
            End If
        Next
    End Sub

    Private Shared Function SegmentDistance(ByVal m As PointF, ByVal a As PointF, ByVal b As PointF) As Single
        Dim dx As Single = b.X - a.X, dy As Single = b.Y - a.Y
        Dim t As Single = 0
        If dx <> 0 Or dy <> 0 Then t = Math.Max(0, Math.Min(1, ((m.X - a.X) * dx + (m.Y - a.Y) * dy) / (dx * dx + dy * dy)))
        Return CSng(Math.Sqrt((m.X - a.X - t * dx) ^ 2 + (m.Y - a.Y - t * dy) ^ 2))
    End Function

    ''' <summary>
    ''' Selects the object (Index 0: nothing), dropping the rest of the selection unless AddTo,
    ''' which instead toggles the object. Then SelectPipeArray and SelectJctArray are rebuilt.
    ''' </summary>
    Friend Sub SelectObject(ByVal ObjType As Integer, ByVal Index As Integer, ByVal AddTo As Boolean)
        Dim i As Integer
        If Not AddTo Then
            For i = 1 To MaxPipeIndex
                PipeObj(i).Selected = False
            Next
            For i = 1 To MaxJctIndex
                JctObj(i).Selected = False
            Next
        End If
        If Index > 0 Then
            If ObjType = COMPDATA.objtypesEnum.objtypePipe Then
                PipeObj(Index).Selected = Not (AddTo And PipeObj(Index).Selected)
            Else
                JctObj(Index).Selected = Not (AddTo And JctObj(Index).Selected)
            End If
        End If
        SetSelectedArrays()
        DiagramWS.Selection.Clear()
        For i = 1 To NumberSelectedPipes
            DiagramWS.Selection.Add(PipeObj(SelectPipeArray(i)))
        Next
        For i = 1 To NumberSelectedJunctions
            DiagramWS.Selection.Add(JctObj(SelectJctArray(i)))
        Next
        Invalidate()
    End Sub

    ''' <summary>
    ''' The popup of a pipe or junction: its number and name as title, then its connections and
    ''' main data. Shown at ScreenPt; it closes itself on a click or when it loses the focus.
    ''' </summary>
    Friend Function ShowObjectPopup(ByVal ObjType As Integer, ByVal Index As Integer, ByVal ScreenPt As Point) As PopupDisplayForm
        ClosePopup()
        Dim Popup As New PopupDisplayForm
        Dim Lines As New List(Of String)
        If ObjType = COMPDATA.objtypesEnum.objtypePipe Then
            Dim Up() As Integer = Nothing, Down() As Integer = Nothing
            PipeEnds(Up, Down)
            With PipeObj(Index)
                Popup.lblTitle.Text = "Pipe " & .Number & If(Trim(.Name) <> "", " (" & Trim(.Name) & ")", "")
                If Up(Index) > 0 Then Lines.Add("Upstream Junction: J" & JctObj(Up(Index)).Number)
                If Down(Index) > 0 Then Lines.Add("Downstream Junction: J" & JctObj(Down(Index)).Number)
                Lines.Add("Length: " & ToSTR(.LengthTotalFeet) & " feet")
            End With
        Else
            With JctObj(Index)
                Popup.lblTitle.Text = "Junction " & .NumberAndName()
                Lines.Add("Type: " & JunctionTypeText(.JctType))
                Dim Pipes As New List(Of String)
                For n As Integer = 1 To .NumberOfPipes
                    If .PipeNumber(n) <> 0 Then Pipes.Add("P" & Math.Abs(.PipeNumber(n)))
                Next
                Lines.Add("Pipes: " & If(Pipes.Count > 0, String.Join(", ", Pipes), "none"))
                Lines.Add("Elevation: " & ToSTR(.JctElevation(1)) & " feet")
            End With
        End If
        Popup.lblDesc.Text = String.Join(vbCrLf, Lines)
        Popup.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Popup.lblDesc.MinimumSize = New Size(Popup.lblTitle.PreferredWidth, 0)
        Popup.StartPosition = FormStartPosition.Manual
        Popup.Location = ScreenPt
        Popup.Show(TryCast(TopLevelControl, Form))
        Popup.Activate()
        mvarPopup = Popup
        Return Popup
    End Function

    Private Sub ClosePopup()
        If mvarPopup IsNot Nothing AndAlso Not mvarPopup.IsDisposed Then mvarPopup.Close()
        mvarPopup = Nothing
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ClosePopup()
        If e.Button <> MouseButtons.Left Then Exit Sub
        Dim ObjType As Integer, Index As Integer
        ObjectAt(e.Location, ObjType, Index)
        If RenumberTool IsNot Nothing Then
            If Index > 0 Then RenumberTool.RenumberObject(ObjType, Index)
        Else
            SelectObject(ObjType, Index, (ModifierKeys And Keys.Control) = Keys.Control)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If e.Button <> MouseButtons.Right Then Exit Sub
        Dim ObjType As Integer, Index As Integer
        ObjectAt(e.Location, ObjType, Index)
        If Index > 0 Then ShowObjectPopup(ObjType, Index, PointToScreen(New Point(e.X + 8, e.Y + 8)))
    End Sub

End Class
