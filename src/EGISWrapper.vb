' Wraps an EGIS ShapeFile reader so that a polyline or point shapefile becomes a list of ShapeData
' records. It also derives a workspace scale and scaled pipe lengths, and holds the user's choice
' of attribute columns and units. The constructor loads the file and opens an enumerator, and
' ProcessShapeFile must run next. That call walks the records once to fill the shape list, the
' point count and the bounding box, then sets the X/Y offsets from that box. GetWorkspaceScale and
' ScalePipeLengths both read the shape list built there. The column setters store indexes and unit
' strings, and each one recomputes the flag that HasSavedData reports.
Option Explicit On

Imports System.Collections.ObjectModel

Imports EGIS.ShapeFileLib.ShapeFile


Imports CodeBase.GlobalMod
Imports CodeBase.GlobalMod.FSO


Friend Class EGISWrapper

    ' EGIS ShapeFile Lib variables
    Private _filePath As String
    ''' <summary>
    ''' Created empty with the instance; LoadFromFile fills it, and later steps read its shape type,
    ''' path and render settings.
    ''' </summary>
    Private _EGISFile As New EGIS.ShapeFileLib.ShapeFile
    ''' <summary>
    ''' Stays Nothing until LoadFile gets past LoadFromFile; ProcessShapeFile uses Nothing as its
    ''' load-failure test, then advances it one record at a time.
    ''' </summary>
    Private _EGISFileEnumerator As EGIS.ShapeFileLib.ShapeFileEnumerator
    ''' <summary>
    ''' Holds the message of the exception caught in LoadFile; ProcessShapeFile hands it back as
    ''' FailMessage.
    ''' </summary>
    Private _loadError As String = ""

    ''' <summary>
    ''' ProcessShapeFile fills this with one ShapeData per record, in enumeration order.
    ''' GetWorkspaceScale uses a record's position in this list, not its file index, as ShapeNumber.
    ''' </summary>
    Private _shapeDataList As New List(Of ShapeData)
    Private _scaledShapeDataList As New List(Of ShapeData)

    Private _processZ As Boolean = False
    Private _noZValue As Double = Double.NaN

    ''' <summary>
    ''' Set by ScalePipeLengths to UserGridPoints / UserScalePoints, and stays 1.0 until that runs.
    ''' </summary>
    Private _scalingFactor As Double = 1.0
    Private PrivUserGridPoints As Double = 1.0
    Private PrivUserScalePoints As Double = 1.0
    ''' <summary>
    ''' Rebuilt by each ScalePipeLengths call with one total per part, taken shape by shape and then
    ''' part by part; Nothing before the first call.
    ''' </summary>
    Private _scaledPipeLengths As List(Of Double) = Nothing

    ''' <summary>
    ''' NaN until GetWorkspaceScale assigns a factor; the offsets stay NaN until ProcessShapeFile
    ''' finishes its record loop.
    ''' </summary>
    Private PrivWorkspaceScalingFactor As Double = Double.NaN
    Private PrivXOffset As Double = Double.NaN
    Private PrivYOffset As Double = Double.NaN
    Private _selectedUnits As String = Nothing

    ''' <summary>
    ''' NaN means no point has been seen yet; ProcessShapeFile seeds these from the first point and
    ''' then widens them to cover every point read.
    ''' </summary>
    Private _smallestX As Double = Double.NaN
    Private _smallestY As Double = Double.NaN
    Private _smallestL As Double = Double.NaN
    Private PrivBiggestX As Double = Double.NaN
    Private PrivBiggestY As Double = Double.NaN
    Private PrivBiggestL As Double = Double.NaN


    ''' <summary>
    ''' Starts as objtypeBoth, which neither label-index Select Case handles; ProcessShapeFile sets
    ''' it to pipe or junction according to the geometry type.
    ''' </summary>
    Private PrivShapefileObjectType As COMPDATA.objtypesEnum = COMPDATA.objtypesEnum.objtypeBoth
    Private PrivJunctionObjectType As JunctionTypeEnum = Nothing
    ''' <summary>
    ''' Counts every point across all parts of all records, incremented by 1.0 per point.
    ''' </summary>
    Private PrivTotalNumberOfPoints As Double = 0

    ''' <summary>
    ''' -1 means no label column chosen; pipes and junctions keep separate slots, and
    ''' PrivShapefileObjectType picks which one is used.
    ''' </summary>
    Private SelectedLabelIndexPipes As Integer = -1
    'each of the following represent an array of the following (first element = DataIndex, 2nd element is units)
    Private FrictionArray(2) As Object
    ''' <summary>
    ''' When set, each dictionary holds exactly one DataIndex-to-units entry, because the setters
    ''' always replace it with a fresh one-entry dictionary; Nothing means no choice yet.
    ''' </summary>
    Private LengthDictionary As Dictionary(Of Integer, String) = Nothing
    Private InnerDiameterDictionary As Dictionary(Of Integer, String) = Nothing

    Private SelectedLabelIndexJunctions As Integer = -1
    'each of the following represent an array of the following (first element = DataIndex, 2nd element is units)
    Private ElevationDictionary As Dictionary(Of Integer, String) = Nothing
    Private AssignedFlowRateDictionary As Dictionary(Of Integer, String) = Nothing
    Private LiquidElevationDictionary As Dictionary(Of Integer, String) = Nothing

    ''' <summary>
    ''' Recomputed by SetSavedDataFlag after each column setter runs, so it always reflects the
    ''' current selections rather than whether a setter was ever called.
    ''' </summary>
    Private SavedDataFlag As Boolean = False

    ''' <summary>
    ''' Flipped by SetFirstLoadFlag and read through IsFirstLoad.
    ''' </summary>
    Private FirstLoad As Boolean = True

    ' get'set file path
    Public Property FilePath() As String
        Get
            Return _filePath
        End Get
        Set(ByVal value As String)
            _filePath = value

        End Set
    End Property

    Friend ReadOnly Property GetTotalNumberOfPoints() As Double
        Get
            Return PrivTotalNumberOfPoints
        End Get
    End Property

    ' get current shape reading info
    Private ReadOnly Property CurrentShapeIndexFromFile() As Object
        Get
            ' Meaningful only after MoveNext has positioned the enumerator on a record.
            Return _EGISFileEnumerator.CurrentShapeIndex
        End Get
    End Property

    ''' <summary>
    ''' Loads nothing, so the enumerator stays Nothing and ProcessShapeFile fails at its first
    ''' check.
    ''' </summary>
    Public Sub New()
        'nothing
    End Sub

    ''' <summary>
    ''' If loading fails, the enumerator stays Nothing and ProcessShapeFile reports the load error.
    ''' </summary>
    Public Sub New(ByVal FilePath As String)
        Me.FilePath = FilePath
        LoadFile(Me.FilePath)
    End Sub

    ''' <summary>
    ''' Catches any exception from either step and keeps only its message. The enumerator assignment
    ''' comes after LoadFromFile, so a load that throws never creates one.
    ''' </summary>
    Private Function LoadFile(ByVal FilePath As String) As Boolean
        Try
            ' load file
            _EGISFile.LoadFromFile(FilePath)
            _EGISFileEnumerator = _EGISFile.GetShapeFileEnumerator()

        Catch ex As Exception
            _loadError = ex.Message
            Return False
        End Try

        Return True
    End Function

    Public Property ShapeFileObjectType() As COMPDATA.objtypesEnum
        Get
            Return PrivShapefileObjectType
        End Get
        Set(ByVal value As COMPDATA.objtypesEnum)
            PrivShapefileObjectType = value
        End Set
    End Property

    Public Property JunctionObjectType() As JunctionTypeEnum
        Get
            Return PrivJunctionObjectType
        End Get
        Set(ByVal value As JunctionTypeEnum)
            PrivJunctionObjectType = value
        End Set

    End Property

   
    Public ReadOnly Property XOffset() As Double
        Get
            Return PrivXOffset
        End Get
    End Property

    Public ReadOnly Property YOffset() As Double
        Get
            Return PrivYOffset
        End Get
    End Property

    ''' <summary>
    ''' Returns False with FailMessage set when the file did not load or its geometry type is
    ''' unsupported; otherwise it reads every record and returns True. FailMessage is written only
    ''' on failure, so on success the caller's variable keeps its earlier value.
    ''' </summary>
    Public Function ProcessShapeFile(ByRef FailMessage As String) As Boolean

        If _EGISFileEnumerator Is Nothing Then
            FailMessage = _loadError
            Return False
        End If
        '' load shape file info
        Select Case _EGISFile.ShapeType
            ' Polyline files become pipes, and point or multipoint files become BRANCH junctions.
            ' Every case leaves _processZ False, and each point below is stored with a NaN Z.
            Case EGIS.ShapeFileLib.ShapeType.PolyLine
                _processZ = False
                Me.ShapeFileObjectType = COMPDATA.objtypesEnum.objtypePipe
            Case EGIS.ShapeFileLib.ShapeType.Point
                _processZ = False
                PrivShapefileObjectType = COMPDATA.objtypesEnum.objtypeJct
                PrivJunctionObjectType = JunctionTypeEnum.BRANCH
            Case EGIS.ShapeFileLib.ShapeType.MultiPoint
                _processZ = False
                PrivShapefileObjectType = COMPDATA.objtypesEnum.objtypeJct
                PrivJunctionObjectType = JunctionTypeEnum.BRANCH

            ' Every other type, polygons included, is rejected before any record is read.
            Case Else
                _processZ = False
                FailMessage = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, _
                                                             "Shape Type is not supported! Please Try Again.", "", "", "", "")
                Return False
        End Select

        ' The DbfReader exposed by these render settings supplies both the attribute field names
        ' and each record's values.
        _EGISFile.RenderSettings = New EGIS.ShapeFileLib.RenderSettings(_EGISFile.FilePath.ToString(), "", New Font("Tahoma", 12))
        Dim reader As EGIS.ShapeFileLib.DbfReader = _EGISFile.RenderSettings.DbfReader
        Dim NumFields As Integer = reader.GetFieldNames().Length

        Dim fieldnames As New List(Of String)()
        ' Field names are read once for the whole file, and the same list is shared by every
        ' ShapeData built below.
        For Each name As String In reader.GetFieldNames()
            fieldnames.Add(name)
        Next name

        While _EGISFileEnumerator.MoveNext()

            Dim fields As New List(Of String)()
            ' Values are fetched by the record's own index, so each attribute row lines up with
            ' the geometry it describes.
            For Each field As String In reader.GetFields(_EGISFileEnumerator.CurrentShapeIndex)
                fields.Add(field)
            Next field

            ' Each record keeps the shared field names, its own values, the file's shape type and
            ' its record index.
            Dim curShapeData As New ShapeData(fieldnames, fields, Me.GetShapeTypeFromFile, _EGISFileEnumerator.CurrentShapeIndex)

            '' is it pipe, connection or polygon?
            Dim ShapeLibPointIndex As Integer
            ' Current yields one point array per part, so a multi-part polyline produces several
            ' arrays for one record.
            For Each TmpPointArray As EGIS.ShapeFileLib.PointD() In Me.GetPointsFromShapeFile

                ' process shapes
                ShapeLibPointIndex = 0
                ' ShapeLibPointIndex is reset just above, so point indexes restart at 0 in every
                ' part.
                For Each p As EGIS.ShapeFileLib.PointD In TmpPointArray

                    ' Both minima start as NaN and are seeded together from the first point. Any
                    ' comparison with NaN is False, so without this seed the two tests below could
                    ' never change them.
                    If Double.IsNaN(_smallestX) And Double.IsNaN(_smallestY) Then
                        _smallestX = p.X
                        _smallestY = p.Y
                    End If

                    If p.X < _smallestX Then _smallestX = p.X
                    If p.Y < _smallestY Then _smallestY = p.Y

                    ' Same seeding for the maxima; after this, the four values bound every point
                    ' in every record seen so far.
                    If Double.IsNaN(PrivBiggestX) And Double.IsNaN(PrivBiggestY) Then
                        PrivBiggestX = p.X
                        PrivBiggestY = p.Y
                    End If

                    If p.X > PrivBiggestX Then PrivBiggestX = p.X
                    If p.Y > PrivBiggestY Then PrivBiggestY = p.Y

                    ' Z is always passed as NaN because no branch above enables Z processing.
                    curShapeData.AddPoint(ShapeLibPointIndex, p.X, p.Y, Double.NaN)
                    ShapeLibPointIndex += 1

                    PrivTotalNumberOfPoints += 1.0
                Next p

                ' Called once per part, after that part's points have been added.
                curShapeData.AddPart()
            Next TmpPointArray
            ' process shapes

            '' add shape to current list
            _shapeDataList.Add(curShapeData)

        End While
        ' The offsets are the minimum X and the maximum Y of the whole file, which is the top-left
        ' corner in Y-up coordinates. For example, points (100, 20) and (140, 80) give XOffset 100
        ' and YOffset 80.
        PrivXOffset = Me.SmallestX
        PrivYOffset = Me.BiggestY

        Return True

    End Function

    ' get shape type info
    Private ReadOnly Property GetShapeTypeFromFile() As EGIS.ShapeFileLib.ShapeType
        Get
            Return _EGISFile.ShapeType
        End Get
    End Property

    ' get shape point info
    Private ReadOnly Property GetPointsFromShapeFile() As ReadOnlyCollection(Of EGIS.ShapeFileLib.PointD())
        Get
            Return _EGISFileEnumerator.Current
        End Get
    End Property

    ' get shape z values info
    Private ReadOnly Property GetZPointsFromShapeFile() As ReadOnlyCollection(Of Double())
        Get
            Return _EGISFileEnumerator.GetCurrentZValues()
        End Get
    End Property

    ' return shape data object
    Public ReadOnly Property GetShapes() As List(Of ShapeData)
        Get
            Return _shapeDataList
        End Get
    End Property


    Public ReadOnly Property ScalingFactor() As Double
        Get
            Return _scalingFactor
        End Get
    End Property

    Public ReadOnly Property UserGridPoints() As Double
        Get
            Return PrivUserGridPoints
        End Get
    End Property

    Public ReadOnly Property UserScalePoints() As Double
        Get
            Return PrivUserScalePoints
        End Get
    End Property

    Public ReadOnly Property SmallestX() As Double
        Get
            Return _smallestX
        End Get
    End Property

    Public ReadOnly Property SmallestY() As Double
        Get
            Return _smallestY
        End Get
    End Property

    Public ReadOnly Property SmallestL() As Double
        Get
            Return _smallestL
        End Get
    End Property

    Public ReadOnly Property BiggestX() As Double
        Get
            Return PrivBiggestX
        End Get
    End Property

    Public ReadOnly Property BiggestY() As Double
        Get
            Return PrivBiggestY
        End Get
    End Property

    Public ReadOnly Property BiggestL() As Double
        Get
            Return PrivBiggestL
        End Get
    End Property

    Public ReadOnly Property WorkspaceScalingFactor() As Double
        Get
            Return PrivWorkspaceScalingFactor
        End Get
    End Property


    ''' <summary>
    ''' Derives PrivWorkspaceScalingFactor from the smallest X/Y gap found between segment
    ''' endpoints, so that this gap maps to 32 units. Returns False on a segment whose ends
    ''' coincide, when both gap components are zero, or when the extent check throws in a branch
    ''' with no fallback.
    ''' </summary>
    Public Function GetWorkspaceScale() As Boolean
        ' smallest tracks an X gap and sec_smallest the Y gap paired with it; MaxValue means no
        ' candidate has been accepted yet.
        Dim smallest As Double = Double.MaxValue
        Dim sec_smallest As Double = Double.MaxValue

        Dim idx As Integer = 0
        ' Each part is reduced to a straight segment from its first point to its last point;
        ' interior points play no part in the scale.
        Dim segments As New List(Of FlattenedGISData)
        For Each sd As ShapeData In _shapeDataList
            For Each part As KeyValuePair(Of Integer, List(Of PointData)) In sd.GetParts()
                Dim PartNumber As Integer = part.Key
                Dim listOfPoints As List(Of PointData) = part.Value
                ' idx is the record's position in _shapeDataList and becomes the segment's
                ' ShapeNumber, so every part of one record shares that number.
                segments.Add(New FlattenedGISData(idx, PartNumber, CDbl(listOfPoints(0).GetX), CDbl(listOfPoints(0).GetY), CDbl(listOfPoints(listOfPoints.Count - 1).GetX), CDbl(listOfPoints(listOfPoints.Count - 1).GetY)))
            Next part
            idx += 1
        Next sd

        ' sort pipes in the list
        Dim CurrentShapeNumber, CurrentPartNumber, NextShapeNumber, NextPartNumber As Integer
        Dim LineStartX, LineStartY, LineEndX, LineEndY, NextLineStartX, NextLineStartY, NextLineEndX, NextLineEndY As Double
        Dim CurrPathStartX_CurrPathEndX, CurrPathStartY_CurrPathEndY, _
                    StartCurrPathX_nxtPathStartX, StartCurrPathX_nxtPathStartY, EndCurrPathX_nxtPathStartX, EndCurrPathX_nxtPathStartY, _
                    StartCurrPathX_nxtPathEndX, StartCurrPathX_nxtPathEndY, EndCurrPathX_nxtPathEndX, EndCurrPathX_nxtPathEndY As Double

        ' Each unordered pair of segments is visited once (i < j). With fewer than two segments
        ' the loop does not run, and both gaps stay at MaxValue.
        For CurrentPath As Integer = 0 To segments.Count - 2
            For NextPath As Integer = CurrentPath + 1 To segments.Count - 1
                Dim CurrentShape As FlattenedGISData = segments.Item(CurrentPath)
                Dim NextShape As FlattenedGISData = segments.Item(NextPath)


                CurrentShapeNumber = CInt(CurrentShape.ShapeNumber)
                CurrentPartNumber = CInt(CurrentShape.PartNumber)
                LineStartX = CDbl(CurrentShape.StartX)
                LineStartY = CDbl(CurrentShape.StartY)
                LineEndX = CDbl(CurrentShape.EndX)
                LineEndY = CDbl(CurrentShape.EndY)

                NextShapeNumber = CInt(NextShape.ShapeNumber)
                NextPartNumber = CInt(NextShape.PartNumber)
                NextLineStartX = CDbl(NextShape.StartX)
                NextLineStartY = CDbl(NextShape.StartY)
                NextLineEndX = CDbl(NextShape.EndX)
                NextLineEndY = CDbl(NextShape.EndY)


                CurrPathStartX_CurrPathEndX = Math.Abs(LineStartX - LineEndX)
                CurrPathStartY_CurrPathEndY = Math.Abs(LineStartY - LineEndY)

                StartCurrPathX_nxtPathStartX = Math.Abs(LineStartX - NextLineStartX)
                StartCurrPathX_nxtPathStartY = Math.Abs(LineStartY - NextLineStartY)

                StartCurrPathX_nxtPathEndX = Math.Abs(LineStartX - NextLineEndX)
                StartCurrPathX_nxtPathEndY = Math.Abs(LineStartY - NextLineEndY)

                EndCurrPathX_nxtPathStartX = Math.Abs(LineEndX - NextLineStartX)
                EndCurrPathX_nxtPathStartY = Math.Abs(LineEndY - NextLineStartY)

                EndCurrPathX_nxtPathEndX = Math.Abs(LineEndX - NextLineEndX)
                EndCurrPathX_nxtPathEndY = Math.Abs(LineEndY - NextLineEndY)

                Dim CheckLineProblem As String = ""

                ' debugger check -- should not see this ever
                If LineStartX = LineEndX And LineStartY = LineEndY Then                     ' geometry should have been corrected by the usual procedures
                    ' A segment whose first and last points are identical stops the whole
                    ' computation with False; no factor is assigned.
                    Return False
                End If

                ' should already have been adjusted in a link-node file
                If ( _
                    CurrentShapeNumber = NextShapeNumber And CurrentPartNumber = NextPartNumber And _
                    ((LineStartX = NextLineStartX And LineStartY = NextLineStartY) Or _
                    (LineStartX = NextLineEndX And LineEndY = NextLineStartY) Or _
                    (LineEndX = NextLineStartX And LineEndY = NextLineStartY) Or _
                    (LineEndX = NextLineEndX And LineEndY = NextLineEndY)) _
                ) Then
                    ' Segments that share an endpoint, whether in the same part or in different
                    ' ones, are skipped so that the shared point's zero gap never becomes the
                    ' minimum.
                    Continue For

                ElseIf ( _
                    (CurrentShapeNumber <> NextShapeNumber Or CurrentPartNumber <> NextPartNumber) And _
                    ((LineStartX = NextLineStartX And LineStartY = NextLineStartY) Or _
                    (LineStartX = NextLineEndX And LineStartY = NextLineEndY) Or _
                    (LineEndX = NextLineStartX And LineEndY = NextLineStartY) Or _
                    (LineEndX = NextLineEndX And LineEndY = NextLineEndY)) _
                ) Then
                    Continue For
                End If

                ' A candidate (dx, dy) is accepted only when both components are strictly smaller,
                ' and a zero component is then replaced by the other. Example: starting from
                ' MaxValue, (0, 4) becomes (4, 4), and a later (3, 5) is rejected because 5 is not
                ' below 4.
                If (CurrPathStartX_CurrPathEndX < smallest And CurrPathStartY_CurrPathEndY < sec_smallest) Then
                    smallest = CurrPathStartX_CurrPathEndX
                    sec_smallest = CurrPathStartY_CurrPathEndY
                    If smallest = 0 Then
                        smallest = sec_smallest
                    ElseIf sec_smallest = 0 Then
                        sec_smallest = smallest
                    End If
                End If

                ' The four end-to-end gaps between the two segments are tried in a fixed order
                ' under the same rule. A candidate smaller in only one axis never displaces the
                ' current pair.
                If (StartCurrPathX_nxtPathStartX < smallest And StartCurrPathX_nxtPathStartY < sec_smallest) Then
                    smallest = StartCurrPathX_nxtPathStartX
                    sec_smallest = StartCurrPathX_nxtPathStartY
                    If smallest = 0 Then
                        smallest = sec_smallest
                    ElseIf sec_smallest = 0 Then
                        sec_smallest = smallest
                    End If
                End If

                If (StartCurrPathX_nxtPathEndX < smallest And StartCurrPathX_nxtPathEndY < sec_smallest) Then
                    smallest = StartCurrPathX_nxtPathEndX
                    sec_smallest = StartCurrPathX_nxtPathEndY
                    If smallest = 0 Then
                        smallest = sec_smallest
                    ElseIf sec_smallest = 0 Then
                        sec_smallest = smallest
                    End If
                End If

                If (EndCurrPathX_nxtPathStartX < smallest And EndCurrPathX_nxtPathStartY < sec_smallest) Then
                    smallest = EndCurrPathX_nxtPathStartX
                    sec_smallest = EndCurrPathX_nxtPathStartY
                    If smallest = 0 Then
                        smallest = sec_smallest
                    ElseIf sec_smallest = 0 Then
                        sec_smallest = smallest
                    End If
                End If

                If (EndCurrPathX_nxtPathEndX < smallest And EndCurrPathX_nxtPathEndY < sec_smallest) Then
                    smallest = EndCurrPathX_nxtPathEndX
                    sec_smallest = EndCurrPathX_nxtPathEndY
                    If smallest = 0 Then
                        smallest = sec_smallest
                    ElseIf sec_smallest = 0 Then
                        sec_smallest = smallest
                    End If
                End If

                ' Both can be zero only if an accepted candidate had zero in both axes, which the
                ' repair above cannot change; Stop breaks into an attached debugger.
                If smallest = 0 Or sec_smallest = 0 Then
                    Stop
                End If
            Next NextPath
        Next CurrentPath

        segments = Nothing
        ' These hold the scaled width and height plus a 500 margin, computed alongside the factor
        ' in each branch.
        Dim CurrentLabel_A, CurrentLabel_B As Single
        CurrentLabel_A = 0
        CurrentLabel_B = 0


        ' scale maximum factor
        If (smallest < 32.0 And sec_smallest < 32.0) Then

            ' zero check
            If smallest = 0.0 And sec_smallest = 0.0 Then
                ' The branch is taken only when both gaps are below 32, for example (4, 8), but
                ' not (10, 50). If both are zero, no factor can be formed, so the method returns
                ' False.
                Return False
            End If

            ' swap if null value
            If (smallest = 0.0 And sec_smallest > 0) Then
                ' A single zero component takes the other's value, for example (0, 6) becomes (6,
                ' 6), so the division below never uses zero.
                smallest = sec_smallest
            ElseIf (smallest > 0 And sec_smallest = 0) Then
                sec_smallest = smallest
            End If

            ' attempt to evaluate scaling factor
            Try

                ' Extents wider than the Single range are forced into the Catch, which returns
                ' False in this branch.
                If (BiggestX - SmallestX) > Single.MaxValue Or (BiggestY - SmallestY) > Single.MaxValue Then
                    Throw New Exception
                End If

                ' The factor is 32 divided by the smaller gap. For example, (4, 8) gives 32 / 4 =
                ' 8, and a width of 1000 then gives CurrentLabel_A = 8 * 1000 + 500 = 8500. Equal
                ' gaps take the Else path with the same result.
                If (smallest < sec_smallest) Then
                    CurrentLabel_A = CSng(((32.0 / smallest) * (BiggestX - SmallestX)) + 500.0)
                    CurrentLabel_B = CSng(((32.0 / smallest) * (BiggestY - SmallestY)) + 500.0)

                    PrivWorkspaceScalingFactor = 32.0 / smallest
                Else

                    CurrentLabel_A = CSng(((32.0 / sec_smallest) * (BiggestX - SmallestX)) + 500.0)
                    CurrentLabel_B = CSng(((32.0 / sec_smallest) * (BiggestY - SmallestY)) + 500.0)

                    PrivWorkspaceScalingFactor = 32.0 / sec_smallest
                End If

            Catch ex As Exception

                Return False
            End Try
        Else

            ' attempt to evaluate scaling factor
            Try

                ' When either gap is 32 or more the factor stays 1.0, unless the extents exceed
                ' the Single range, in which case the Catch below computes the factor instead.
                If (BiggestX - SmallestX) > Single.MaxValue Or (BiggestY - SmallestY) > Single.MaxValue Then
                    Throw New Exception
                End If

                PrivWorkspaceScalingFactor = 1.0

            Catch ex As Exception

                ' attempt to evaluate scaling factor
                Try
                    ' Reached only after the extent check throws; the factor falls back to 32 over
                    ' the smaller gap, as in the first branch. With fewer than two segments both
                    ' gaps are still MaxValue, so the factor comes out near zero.
                    If (smallest < sec_smallest) Then
                        CurrentLabel_A = CSng(((32.0 / smallest) * (BiggestX - SmallestX)) + 500.0)
                        CurrentLabel_B = CSng(((32.0 / smallest) * (BiggestY - SmallestY)) + 500.0)

                        PrivWorkspaceScalingFactor = 32.0 / smallest
                    Else

                        CurrentLabel_A = CSng(((32.0 / sec_smallest) * (BiggestX - SmallestX)) + 500.0)
                        CurrentLabel_B = CSng(((32.0 / sec_smallest) * (BiggestY - SmallestY)) + 500.0)

                        PrivWorkspaceScalingFactor = 32.0 / sec_smallest
                    End If
                Catch ex2 As Exception

                    Return False
                End Try

            End Try
        End If

        Return True
    End Function


    ''' <summary>
    ''' Stores both user values and then fills _scaledPipeLengths with one length per part, in the
    ''' same shape-then-part order as _shapeDataList.
    ''' </summary>
    Public Sub ScalePipeLengths(ByVal UserGridPoints As Double, ByVal UserScalePoints As Double)

        _scaledPipeLengths = New List(Of Double)
        PrivUserGridPoints = UserGridPoints
        PrivUserScalePoints = UserScalePoints
        ' For example, 10 grid points over 2 scale points gives a factor of 5. Because these are
        ' Doubles, a zero UserScalePoints yields an infinite or NaN factor rather than an
        ' exception.
        _scalingFactor = PrivUserGridPoints / PrivUserScalePoints

        For Each shape As ShapeData In _shapeDataList
            For Each part As KeyValuePair(Of Integer, List(Of PointData)) In shape.GetParts()
                Dim PartNumber As Integer = part.Key
                Dim listOfPoints As List(Of PointData) = part.Value

                Dim TotalPipeLength As Double = 0.0
                For Each dataPoint As PointData In listOfPoints
                    ' Each point's L value is divided by the factor and summed, and points with L
                    ' = 0 add nothing. With factor 5, L values 50 and 25 give 10 + 5 = 15.
                    If dataPoint.GetL <> 0.0 Then TotalPipeLength += (dataPoint.GetL / _scalingFactor)
                Next dataPoint

                _scaledPipeLengths.Add(TotalPipeLength)
                TotalPipeLength = 0.0
            Next part
        Next shape

    End Sub

    Public ReadOnly Property GetScaledPipeLengths() As List(Of Double)
        Get
            Return _scaledPipeLengths
        End Get
    End Property

    Public Property SelectedUnits() As String
        Get
            Return _selectedUnits
        End Get
        Set(ByVal value As String)
            _selectedUnits = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the list object held by this instance, not a copy.
    ''' </summary>
    Public Function GetScaledShapes() As List(Of ShapeData)
        Return _scaledShapeDataList
    End Function

   
    ''' <summary>
    ''' The three choices go into Object slots; the getters below convert them back, and the enum
    ''' MethodSelection is returned as its Integer value.
    ''' </summary>
    Friend Sub SetFrictionChoices(ByVal DataIndex As Integer, ByVal MethodSelection As frictionModels, ByVal Units As String)

        'arrays are passed by reference and cannot be assigned to
        FrictionArray(0) = DataIndex
        FrictionArray(1) = MethodSelection
        FrictionArray(2) = Units

        SetSavedDataFlag()

    End Sub

    Friend Function GetFrictionDataIndex() As Integer

        ' Each slot is Nothing until SetFrictionChoices runs. The getters then return -1 or "-1",
        ' the same sentinels that SetSavedDataFlag compares against.
        If Not FrictionArray(0) Is Nothing Then
            Return CInt(FrictionArray(0))
        Else
            Return -1
        End If

    End Function

    Friend Function GetFrictionMethodSelection() As Integer

        If Not FrictionArray(1) Is Nothing Then
            Return CInt(FrictionArray(1))
        Else
            Return -1
        End If

    End Function

    Friend Function GetFrictionUnits() As String

        If Not FrictionArray(2) Is Nothing Then
            Return CStr(FrictionArray(2))
        Else
            ' CStr(-1) yields "-1", matching the string sentinel used elsewhere for units.
            Return CStr(-1)
        End If

    End Function

   
    Friend Sub SetInnerDiameter(ByVal DataIndex As Integer, _
                          ByVal Units As String)

        ' A -1 index or "-1" units leaves the earlier choice in place, so this setter cannot clear
        ' a choice. A valid pair replaces the whole dictionary, so at most one entry exists.
        If DataIndex <> -1 And Units <> "-1" Then

            Dim tmpDictionary As New Dictionary(Of Integer, String)
            tmpDictionary.Add(DataIndex, Units)
            InnerDiameterDictionary = tmpDictionary
        End If

        SetSavedDataFlag()

    End Sub

    Friend Function GetInnerDiameterIndex() As Integer

        ' The loop leaves NextKey holding the last key enumerated, which is the only key because
        ' the setter stores one entry; the key goes through a string and back via CStr and CInt.
        Dim NextKey As String = CStr(-1)
        If InnerDiameterDictionary Is Nothing Then

            Return -1
        Else

            For Each kvp As KeyValuePair(Of Integer, String) In InnerDiameterDictionary

                NextKey = CStr(kvp.Key)

            Next

            Return CInt(NextKey)
        End If

    End Function

    Friend Function GetInnerDiameterUnits() As String

        Dim NextValue As String = CStr(-1)
        If InnerDiameterDictionary Is Nothing Then

            ' With no choice stored, the first entry of the preferred units is returned instead of
            ' "-1".
            Return COMPDATA.ParameterData.PreferredUnits(0)
        Else

            For Each kvp As KeyValuePair(Of Integer, String) In InnerDiameterDictionary

                NextValue = kvp.Value

            Next

            Return (NextValue)
        End If

    End Function

    ''' <summary>
    ''' Only the pipe and junction types store the index. For any other type the call changes
    ''' nothing but still recomputes the saved-data flag.
    ''' </summary>
    Friend Sub SetLabelIndex(ByVal DataIndex As Integer)

        Select Case PrivShapefileObjectType

            Case COMPDATA.objtypesEnum.objtypePipe

                SelectedLabelIndexPipes = DataIndex

            Case COMPDATA.objtypesEnum.objtypeJct

                SelectedLabelIndexJunctions = DataIndex

        End Select

        SetSavedDataFlag()

    End Sub

    ''' <summary>
    ''' Does exactly what SetLengthDictionary does: both replace LengthDictionary under the same -1
    ''' rule.
    ''' </summary>
    Friend Sub SetLengthChoices(ByVal DataIndex As Integer, _
                          ByVal Units As String)

        If DataIndex <> -1 And Units <> "-1" Then

            Dim tmpDictionary As New Dictionary(Of Integer, String)
            tmpDictionary.Add(DataIndex, Units)
            LengthDictionary = tmpDictionary
        End If

        SetSavedDataFlag()

    End Sub

    ''' <summary>
    ''' For a type other than pipe or junction, SelectedIndex keeps the Integer default of 0, not
    ''' -1.
    ''' </summary>
    Friend Function GetSelectedLabelIndex() As Integer

        Dim SelectedIndex As Integer

        Select Case PrivShapefileObjectType

            Case COMPDATA.objtypesEnum.objtypePipe

                SelectedIndex = SelectedLabelIndexPipes

            Case COMPDATA.objtypesEnum.objtypeJct

                SelectedIndex = SelectedLabelIndexJunctions

        End Select

        Return SelectedIndex

    End Function

    ''' <summary>
    ''' Same behaviour as SetLabelIndex.
    ''' </summary>
    Friend Sub SetSelectedLabelIndex(ByVal DataIndex As Integer)

        Select Case PrivShapefileObjectType

            Case COMPDATA.objtypesEnum.objtypePipe

                SelectedLabelIndexPipes = DataIndex

            Case COMPDATA.objtypesEnum.objtypeJct

                SelectedLabelIndexJunctions = DataIndex

        End Select

        SetSavedDataFlag()

    End Sub

    Friend Sub SetLengthDictionary(ByVal DataIndex As Integer, _
                         ByVal Units As String)

        If DataIndex <> -1 And Units <> "-1" Then

            Dim tmpDictionary As New Dictionary(Of Integer, String)
            tmpDictionary.Add(DataIndex, Units)
            LengthDictionary = tmpDictionary
        End If

        SetSavedDataFlag()

    End Sub

    ''' <summary>
    ''' Same last-key pattern as GetInnerDiameterIndex, applied to LengthDictionary.
    ''' </summary>
    Friend Function GetLengthDataIndex() As Integer

        Dim NextKey As String = CStr(-1)
        If LengthDictionary Is Nothing Then

            Return -1
        Else

            For Each kvp As KeyValuePair(Of Integer, String) In LengthDictionary

                NextKey = CStr(kvp.Key)

            Next

            Return CInt(NextKey)
        End If

    End Function

    ''' <summary>
    ''' Returns the stored units string, or preferred units entry 0 when no length column has been
    ''' chosen.
    ''' </summary>
    Friend Function GetLengthUnits() As String

        Dim NextValue As String = CStr(-1)
        If LengthDictionary Is Nothing Then

            Return COMPDATA.ParameterData.PreferredUnits(0)
        Else

            For Each kvp As KeyValuePair(Of Integer, String) In LengthDictionary

                NextValue = kvp.Value

            Next

            Return (NextValue)
        End If

    End Function

    ''' <summary>
    ''' Returns -1 until SetElevationDictionary has stored a valid pair.
    ''' </summary>
    Friend Function GetElevationDataIndex() As Integer

        Dim NextKey As String = CStr(-1)
        If ElevationDictionary Is Nothing Then

            Return -1
        Else

            For Each kvp As KeyValuePair(Of Integer, String) In ElevationDictionary

                NextKey = CStr(kvp.Key)

            Next

            Return CInt(NextKey)
        End If

    End Function

    Friend Function GetElevationUnits() As String

        Dim NextValue As String = CStr(-1)
        If ElevationDictionary Is Nothing Then

            Return COMPDATA.ParameterData.PreferredUnits(0)
        Else

            For Each kvp As KeyValuePair(Of Integer, String) In ElevationDictionary

                NextValue = kvp.Value

            Next

            Return (NextValue)
        End If

    End Function

    ''' <summary>
    ''' Follows the same rule as the other setters: -1 or "-1" input keeps the earlier choice.
    ''' </summary>
    Friend Sub SetElevationDictionary(ByVal DataIndex As Integer, _
                           ByVal Units As String)

        If DataIndex <> -1 And Units <> "-1" Then

            Dim tmpDictionary As New Dictionary(Of Integer, String)
            tmpDictionary.Add(DataIndex, Units)
            ElevationDictionary = tmpDictionary
        End If

        SetSavedDataFlag()

    End Sub

    Friend Sub SetAssignedFlowRateDictionary(ByVal DataIndex As Integer, _
                          ByVal Units As String)

        If DataIndex <> -1 And Units <> "-1" Then

            Dim tmpDictionary As New Dictionary(Of Integer, String)
            tmpDictionary.Add(DataIndex, Units)
            AssignedFlowRateDictionary = tmpDictionary
        End If

        SetSavedDataFlag()

    End Sub

    ''' <summary>
    ''' Same last-key pattern, applied to AssignedFlowRateDictionary.
    ''' </summary>
    Friend Function GetAssignedFlowRateIndex() As Integer

        Dim NextKey As String = CStr(-1)
        If AssignedFlowRateDictionary Is Nothing Then

            Return -1
        Else

            For Each kvp As KeyValuePair(Of Integer, String) In AssignedFlowRateDictionary

                NextKey = CStr(kvp.Key)

            Next

            Return CInt(NextKey)
        End If

    End Function

    Friend Function GetAssignedFlowRateUnits() As String

        Dim NextValue As String = CStr(-1)
        If AssignedFlowRateDictionary Is Nothing Then

            ' The fallback here uses preferred units entry 4, not the entry 0 used by the other
            ' units getters.
            Return COMPDATA.ParameterData.PreferredUnits(4)
        Else

            For Each kvp As KeyValuePair(Of Integer, String) In AssignedFlowRateDictionary

                NextValue = kvp.Value

            Next

            Return (NextValue)
        End If

    End Function

    ''' <summary>
    ''' Reports the value last computed by SetSavedDataFlag; it is False on a new instance because
    ''' no setter has run.
    ''' </summary>
    Friend Function HasSavedData() As Boolean

        Return SavedDataFlag

    End Function

    ''' <summary>
    ''' SavedDataFlag is False only while every listed selection still holds its unset sentinel (-1,
    ''' "-1" or Nothing). A single valid choice in any of them makes it True.
    ''' </summary>
    Private Sub SetSavedDataFlag()

        If SelectedLabelIndexPipes = -1 And GetFrictionDataIndex() = -1 _
                And GetFrictionMethodSelection() = -1 And GetFrictionUnits() = "-1" _
                And LengthDictionary Is Nothing _
                And InnerDiameterDictionary Is Nothing _
                And SelectedLabelIndexJunctions = -1 _
                And ElevationDictionary Is Nothing _
                And LiquidElevationDictionary Is Nothing Then

            SavedDataFlag = False
        Else

            SavedDataFlag = True
        End If

    End Sub

    ''' <summary>
    ''' Stores at most one DataIndex-to-units entry, ignoring -1 or "-1" input like the other
    ''' setters.
    ''' </summary>
    Friend Sub SetLiquidElevationDictionary(ByVal DataIndex As Integer, _
                          ByVal Units As String)

        If DataIndex <> -1 And Units <> "-1" Then

            Dim tmpDictionary As New Dictionary(Of Integer, String)
            tmpDictionary.Add(DataIndex, Units)
            LiquidElevationDictionary = tmpDictionary
        End If

        SetSavedDataFlag()

    End Sub

    ''' <summary>
    ''' Returns -1 until a valid liquid elevation pair has been stored.
    ''' </summary>
    Friend Function GetLiquidElevationIndex() As Integer

        Dim NextKey As String = CStr(-1)
        If LiquidElevationDictionary Is Nothing Then

            Return -1
        Else

            For Each kvp As KeyValuePair(Of Integer, String) In LiquidElevationDictionary

                NextKey = CStr(kvp.Key)

            Next

            Return CInt(NextKey)
        End If

    End Function

    ''' <summary>
    ''' Falls back to preferred units entry 0 when no liquid elevation column has been chosen.
    ''' </summary>
    Friend Function GetLiquidElevationUnits() As String

        Dim NextValue As String = CStr(-1)
        If LiquidElevationDictionary Is Nothing Then

            Return COMPDATA.ParameterData.PreferredUnits(0)
        Else

            For Each kvp As KeyValuePair(Of Integer, String) In LiquidElevationDictionary

                NextValue = kvp.Value

            Next

            Return (NextValue)
        End If

    End Function

    ''' <summary>
    ''' Each call flips the flag, so two calls restore the original value; callers must count their
    ''' calls to land on the state they want.
    ''' </summary>
    Friend Sub SetFirstLoadFlag()

        If Me.FirstLoad = True Then
            FirstLoad = False
        Else
            FirstLoad = True
        End If

    End Sub

    Friend ReadOnly Property IsFirstLoad() As Boolean

        Get
            Return FirstLoad
        End Get

    End Property

End Class
