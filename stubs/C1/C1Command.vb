' Stand-in for the ComponentOne WinForms docking tabs (namespace C1.Win.C1Command): a tab control that
' shows its pages, and pages that can carry an image on their tab.

Namespace C1.Win.C1Command

    Public Class C1DockingTab
        Inherits TabControl

        Public Sub New()
            ImageList = New ImageList With {.ColorDepth = ColorDepth.Depth32Bit, .ImageSize = New Size(16, 16)}
        End Sub

        Public Shadows ReadOnly Property TabPages As C1DockingTabPageCollection
            Get
                Return New C1DockingTabPageCollection(MyBase.TabPages)
            End Get
        End Property

    End Class

    ''' <summary>The pages of a C1DockingTab.</summary>
    Public Class C1DockingTabPageCollection
        Private ReadOnly _pages As TabControl.TabPageCollection

        Friend Sub New(ByVal pages As TabControl.TabPageCollection)
            _pages = pages
        End Sub

        ''' <summary>Adds the page as the last tab and returns its index.</summary>
        Public Function Add(ByVal page As C1DockingTabPage) As Integer
            _pages.Add(page)
            Return _pages.IndexOf(page)
        End Function

        Public Sub Clear()
            _pages.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _pages.Count
            End Get
        End Property

        Public Function IndexOf(ByVal page As TabPage) As Integer
            Return _pages.IndexOf(page)
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As TabPage
            Get
                Return _pages(index)
            End Get
        End Property

        ''' <summary>The page with this Name, or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal name As String) As TabPage
            Get
                For Each page As TabPage In _pages
                    If page.Name = name Then Return page
                Next
                Return Nothing
            End Get
        End Property
    End Class

    Public Class C1DockingTabPage
        Inherits TabPage

        Private _image As Image

        ''' <summary>Image shown on the page's tab (through the image list of the tab control it is on).</summary>
        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(ByVal value As Image)
                _image = value
                ShowImage()
            End Set
        End Property

        Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
            MyBase.OnParentChanged(e)
            ShowImage()
        End Sub

        ''' <summary>
        ''' Puts the page's controls in again when a control's window was made before the page's
        ''' (one moved here from an earlier page): Mono leaves such a window outside the page.
        ''' </summary>
        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            Dim kids As Control() = Controls.Cast(Of Control).ToArray
            If kids.Any(Function(c) c.IsHandleCreated) Then Controls.Clear() : Controls.AddRange(kids)
        End Sub

        Private Sub ShowImage()
            Dim tabs As TabControl = TryCast(Parent, TabControl)
            If _image Is Nothing OrElse tabs Is Nothing OrElse tabs.ImageList Is Nothing Then
                ImageKey = ""
                Exit Sub
            End If
            Dim key As String = "img" & _image.GetHashCode().ToString
            If Not tabs.ImageList.Images.ContainsKey(key) Then tabs.ImageList.Images.Add(key, _image)
            ImageKey = key
        End Sub

    End Class

End Namespace
