Imports System.Threading
Imports System.Windows.Forms
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers

''' <summary>
''' GIS import through the workspace's opener: files chosen in the file dialog, mapped, scaled
''' and imported, or refused with their reasons.
''' </summary>
Public Class GISImportTests

    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "gis-" & Guid.NewGuid.ToString("N"))
    ''' <summary>The lines of every InfoForm answered, in order.</summary>
    Private ReadOnly Messages As New List(Of String)

    Public Sub New()
        IO.Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>A shape file with a LABEL and a SIZE column, one record per shape.</summary>
    Private Function WriteShapes(ByVal Name As String, ByVal Kind As ShapeType, ByVal Shapes As Geometry(), ByVal Sizes As Double()) As String
        Dim Path As String = IO.Path.Combine(Folder, Name & ".shp")
        Dim Options As New ShapefileWriterOptions(Kind)
        Options.AddCharacterField("LABEL", 10)
        Options.AddNumericDoubleField("SIZE")
        Using w = Shapefile.OpenWrite(Path, Options)
            For i As Integer = 0 To Shapes.Length - 1
                w.Geometry = Shapes(i)
                w.Fields("LABEL").Value = Name.Substring(0, 1).ToUpper & (i + 1)
                w.Fields("SIZE").Value = Sizes(i)
                w.Write()
            Next
        End Using
        Return Path
    End Function

    Private Shared Function Line(ParamArray xy() As Double) As LineString
        Dim c As New List(Of Coordinate)
        For i As Integer = 0 To xy.Length - 1 Step 2
            c.Add(New Coordinate(xy(i), xy(i + 1)))
        Next
        Return New LineString(c.ToArray)
    End Function

    ''' <summary>Three pipes from (100,0): from (0,0), to (200,50) with a bend, to (100,-80); 6, 8 and 4 inch.</summary>
    Private Function WriteLines(ByVal Name As String) As String
        Return WriteShapes(Name, ShapeType.PolyLine, {Line(0, 0, 100, 0), Line(100, 0, 100, 50, 200, 50), Line(100, 0, 100, -80)}, {6, 8, 4})
    End Function

    Private Function WritePoints() As String
        Return WriteShapes("junctions", ShapeType.Point, {New NetTopologySuite.Geometries.Point(0, 0), New NetTopologySuite.Geometries.Point(100, 0), New NetTopologySuite.Geometries.Point(200, 50), New NetTopologySuite.Geometries.Point(100, -80)}, {10, 20, 30, 40})
    End Function

    '------------------------------------------------------------ driving the dialogs like a user

    ''' <summary>
    ''' Runs the File menu's opener on a new model under demo option 1 while a timer does each step
    ''' in turn (a step is tried on every tick until it returns True). Clicks that open a modal
    ''' dialog are posted, so that the timer goes on ticking inside it.
    ''' </summary>
    Private Shared Sub RunImport(ParamArray Steps() As Func(Of Boolean))
        Dim Err As String = ""
        Dim Done As Integer = 0
        Err = TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                Dim Tick As New Windows.Forms.Timer With {.Interval = 100}
                Dim Started As DateTime = Now
                AddHandler Tick.Tick,
                    Sub()
                        If Done < Steps.Length AndAlso Steps(Done)() Then Done += 1
                        If (Now - Started).TotalSeconds > 60 Then
                            Err = "Stuck at step " & Done
                            For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse.Where(Function(x) x.TopLevel AndAlso x IsNot FORMMDI).ToList
                                f.Close()
                            Next
                        End If
                    End Sub
                FORMMDI.tb_File_ImportGIS.PerformClick()
                Tick.Start()
                Dim Window As GISMainForm = Shown(Of GISMainForm)()
                While Not Window.IsDisposed
                    Application.DoEvents()
                    Thread.Sleep(10)
                End While
                Tick.Stop()
            End Sub, False) & Err
        Assert.Equal("", Err)
        Assert.Equal(Steps.Length, Done)
    End Sub

    Private Shared Function Shown(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T).LastOrDefault(Function(f) f.Visible)
    End Function

    ''' <summary>The GIS file form, when it waits for the user (no other dialog open) with Rows grid rows.</summary>
    Private Shared Function Main(ByVal Rows As Integer) As GISMainForm
        Dim f As GISMainForm = Shown(Of GISMainForm)()
        If f Is Nothing OrElse Application.OpenForms.Cast(Of Form).Any(Function(o) o.Visible AndAlso o.Modal AndAlso o IsNot f) Then Return Nothing
        If f.GISFileGrid.Rows <> Rows Then Return Nothing
        Return f
    End Function

    Private Shared Function Post(ByVal f As Form, ByVal Action As Action) As Boolean
        f.BeginInvoke(Action)
        Return True
    End Function

    ''' <summary>Add File... with Rows grid rows listed, and the file dialog answered with Path.</summary>
    Private Shared Function AddFile(ByVal Rows As Integer, ByVal Path As String) As Func(Of Boolean)()
        Return {Click(Rows, Function(f) f.AddFileButton),
                Function()
                    Dim d As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.GetType.Name = "DialogForm")
                    If d Is Nothing Then Return False
                    d.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "").Text = Path
                    d.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                    Return True
                End Function}
    End Function

    ''' <summary>Reads the InfoForm's lines into Messages and closes it.</summary>
    Private Function AnswerInfo() As Boolean
        Dim f As InfoForm = Shown(Of InfoForm)()
        If f Is Nothing Then Return False
        Messages.AddRange(f.LST_Info.Items.Cast(Of Object).Select(Function(o) o.ToString))
        f.BTN_OK.PerformClick()
        Return True
    End Function

    ''' <summary>Clicks the form's button once it waits with Rows grid rows (and When holds).</summary>
    Private Shared Function Click(ByVal Rows As Integer, ByVal GetButton As Func(Of GISMainForm, Button), Optional ByVal [When] As Func(Of GISMainForm, Boolean) = Nothing) As Func(Of Boolean)
        Return Function()
                   Dim f As GISMainForm = Main(Rows)
                   If f Is Nothing OrElse ([When] IsNot Nothing AndAlso Not [When](f)) Then Return False
                   Dim b As Button = GetButton(f)
                   Return Post(f, Sub() b.PerformClick())
               End Function
    End Function

    ''' <summary>The scaling cell button of Row, answered with GridPoints grid points to 1 meter.</summary>
    Private Shared Function ScaleRow(ByVal Row As Integer, ByVal GridPoints As String) As Func(Of Boolean)()
        Return {Function()
                    Dim f As GISMainForm = Main(3)
                    If f Is Nothing Then Return False
                    Dim r As Drawing.Rectangle = f.GISFileGrid.GetCellRect(Row, 2, False)
                    Dim Down As Reflection.MethodInfo = GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    Return Post(f, Sub() Down.Invoke(f.GISFileGrid, {New MouseEventArgs(MouseButtons.Left, 1, r.Right - 4, r.Y + r.Height \ 2, 0)}))
                End Function,
                Function()
                    Dim s As GISScalingForm = Shown(Of GISScalingForm)()
                    If s Is Nothing Then Return False
                    s.GisFileScalingUserControl1.TXT_GridPoints.Text = GridPoints
                    s.GisFileScalingUserControl1.TXT_ScalePoints.Text = "1"
                    s.GisFileScalingUserControl1.CMB_Units.Text = "meters"
                    s.BTN_OK.PerformClick()
                    Return True
                End Function}
    End Function

    '------------------------------------------------------------ tests

    <Fact>
    Public Sub LineAndPointFilesBecomeConnectedPipesAndJunctionsWithMappedAndScaledValues()
        Dim Lines As String = WriteLines("pipes"), Points As String = WritePoints()
        Dim Steps As New List(Of Func(Of Boolean))
        Steps.AddRange(AddFile(1, Lines))
        Steps.AddRange(AddFile(2, Points))
        ' The pipe row's mapping: label and inner diameter (inches) from the columns
        Steps.Add(Click(3, Function(f) f.GISFileGrid.Controls.OfType(Of Button).First(Function(b) CStr(b.Tag) = "1")))
        Steps.Add(Function()
                      Dim m As DataMappingForm = Shown(Of DataMappingForm)()
                      If m Is Nothing Then Return False
                      m.CMB_Label.Text = "LABEL"
                      m.CMB_Diameter.Text = "SIZE"
                      m.CMB_DiameterUnits.Text = "inches"
                      m.BTN_OK.PerformClick()
                      Return True
                  End Function)
        ' The pipe row's scaling cell button: 2 grid points are 1 meter; the point row's: 3 are 1 meter
        Steps.AddRange(ScaleRow(1, "2"))
        Steps.AddRange(ScaleRow(2, "3"))
        ' Adding the pipe file again is refused, and the pipe file keeps its own scaling
        Steps.AddRange(AddFile(3, Lines))
        Steps.Add(AddressOf AnswerInfo)
        Steps.Add(Click(3, Function(f) f.ImportButton, Function(f) f.GISFileGrid.TextMatrix(1, 2) = "2/1 meters"))
        RunImport(Steps.ToArray)

        Assert.Equal(3, MaxPipeIndex)
        Assert.Equal(4, MaxJctIndex)
        Assert.Equal(4, NumberOfComponentTypes(JunctionTypeEnum.BRANCH))
        ' Lengths along the lines (100, 150 and 80 grid points) at 2 grid points per meter
        Assert.Equal({"P1", "P2", "P3"}, PipeObj.Skip(1).Select(Function(p) p.Name).ToArray)
        Assert.Equal({50, 75, 40}, PipeObj.Skip(1).Select(Function(p) Math.Round(p.LengthTotalFeet * 0.3048, 6)).ToArray)
        Assert.Equal({6, 8, 4}, PipeObj.Skip(1).Select(Function(p) Math.Round(p.IDFeet(diaChangeEnum.diaInput) * 12, 9)).ToArray)
        ' Pipe 1 runs from junction 1 into junction 2, where pipes 2 and 3 start
        Assert.Equal({1, 2, 2}, PipeObj.Skip(1).Select(Function(p) p.UpstreamJctIndex).ToArray)
        Assert.Equal({2, 3, 4}, PipeObj.Skip(1).Select(Function(p) p.DownstreamJctIndex).ToArray)
        Assert.Equal({1, -2, -3}, {1, 2, 3}.Select(Function(n) JctObj(2).PipeIndexSigned(n)).ToArray)
        Assert.True(PipeObj(2).IsPipeDefined)
        ' Junction 1 at (0,0) is the network's left edge; y grows downwards in the workspace
        Assert.Equal(JctObj(1).YLocation, JctObj(2).YLocation)
        Assert.True(JctObj(2).XLocation > JctObj(1).XLocation And JctObj(4).YLocation > JctObj(2).YLocation)
        Assert.False(ModelSavedFlag)
    End Sub

    <Fact>
    Public Sub DuplicateSecondLineAndUnreadableFilesAreListedWithTheirReasonsAndRemovedFilesLeaveNoButtons()
        Dim Lines As String = WriteLines("pipes"), Other As String = WriteLines("more")
        Dim Broken As String = IO.Path.Combine(Folder, "broken.shp")
        IO.File.WriteAllBytes(Broken, {1, 2, 3, 4, 5})
        Dim Steps As New List(Of Func(Of Boolean))
        Steps.AddRange(AddFile(1, Lines))
        For Each Path As String In {Other, Lines, Broken}
            Steps.AddRange(AddFile(2, Path))
            Steps.Add(AddressOf AnswerInfo)
        Next
        ' Remove File with no file row chosen removes nothing; removing the pipe file then leaves
        ' the point file with the one mapping button of its row
        Steps.AddRange(AddFile(2, WritePoints()))
        Steps.Add(Click(3, Function(f) f.RemoveFile, Function(f)
                                                          f.GISFileGrid.Row = 0
                                                          Return True
                                                      End Function))
        Steps.Add(Click(3, Function(f) f.RemoveFile, Function(f)
                                                          f.GISFileGrid.Row = 1
                                                          Return True
                                                      End Function))
        Dim Buttons As String = ""
        Steps.Add(Click(2, Function(f) f.CancelButton, Function(f)
                                                            Buttons = String.Join(" ", f.GISFileGrid.Controls.OfType(Of Button).Select(Function(b) b.Tag))
                                                            Return True
                                                        End Function))
        RunImport(Steps.ToArray)

        Assert.Equal("1", Buttons)
        Assert.Equal(3, Messages.Count)
        Assert.Equal("File Error: " & Other & " Only one pipe file can be loaded.", Messages(0))
        Assert.Equal("File already selected: " & Lines, Messages(1))
        ' The reader's own reason, not a complaint about the shape type
        Dim Reason As String = Assert.ThrowsAny(Of Exception)(Sub() Shapefile.OpenRead(Broken).Dispose()).Message
        Assert.Equal("File Error: " & Broken & " " & Reason, Messages(2))
        Assert.Equal(0, MaxPipeIndex)
    End Sub

    <Fact>
    Public Sub ImportWithoutPipeFileOrPastThePipeLimitPlacesNothing()
        Dim Points As String = WritePoints()
        Dim Six As String = WriteShapes("six", ShapeType.PolyLine, Enumerable.Range(0, 6).Select(Function(i) CType(Line(0, 100 * i, 50, 100 * i), Geometry)).ToArray, {1, 1, 1, 1, 1, 1})
        For Each Path As String In {Points, Six}
            Dim Steps As New List(Of Func(Of Boolean))
            Steps.AddRange(AddFile(1, Path))
            Steps.Add(Click(2, Function(f) f.ImportButton))
            Steps.Add(AddressOf AnswerInfo)
            RunImport(Steps.ToArray)
        Next

        Assert.Equal(2, Messages.Count)
        Assert.StartsWith("No pipe file was chosen.", Messages(0))
        Assert.Equal("The pipe file has 6 pipes. With the model's 0 pipes that is more than the 5 pipes allowed.", Messages(1))
        Assert.Equal(0, MaxPipeIndex)
        Assert.Equal(0, MaxJctIndex)
    End Sub

End Class
