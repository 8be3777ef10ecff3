''' <summary>
''' A pipe of the model: its connections, geometry, losses, heat transfer data and the solver's
''' results at its two ends (index 1 upstream, 2 downstream). Lengths are in feet, pressures in
''' psia, temperatures in deg. R and flows in lbm/sec.
''' </summary>
Public Class CPipe

    ''' <summary>Heat transfer models of HeatTransferModel.</summary>
    Public Enum HeatTransModelEnum
        ISOTHERMAL = 1
    End Enum

    ''' <summary>The pipe's own viscosity model (non-Newtonian fluids).</summary>
    Public Class CPipeViscosityData
        Public ViscosityModel As Integer
    End Class

    ''' <summary>
    ''' The fittings of the pipe's loss data string (tokens "ID:quantity").
    ''' </summary>
    Public Class CPipeAddLosses
        Private mvarPipe As CPipe

        Public Sub New(ByVal Pipe As CPipe)
            mvarPipe = Pipe
        End Sub

        Private Function ItemTokens() As List(Of String)
            Dim Result As New List(Of String)
            For Each Token As String In Split(Trim(mvarPipe.PipeLossString & ""), " ")
                If UBound(Split(Token, ":")) = 1 Then Result.Add(Token)
            Next
            Return Result
        End Function

        Public ReadOnly Property NumAddLosses() As Integer
            Get
                Return ItemTokens.Count
            End Get
        End Property

        Public ReadOnly Property LossID(ByVal Index As Integer) As Integer
            Get
                Return CInt(Val(Split(ItemTokens(Index - 1), ":")(0)))
            End Get
        End Property
    End Class

    Public ThisIsATempObj As Boolean
    Public Number As Integer
    Public Name As String = ""
    ''' <summary>The index of this pipe in PipeObj.</summary>
    Public PipeIndex As Integer
    Public UpstreamJctIndex As Integer
    Public DownstreamJctIndex As Integer
    Public Selected As Boolean
    Public ShowInOutput As Boolean = True
    Public OutputGridRow As Integer
    Public LinkData As Integer
    ''' <summary>The solver leg holding this pipe (negative when the leg runs against the pipe).</summary>
    Public PipeInWhichLeg As Integer
    ''' <summary>Why the pipe is closed; empty when it is open.</summary>
    Public PipeClosedBy As String = ""
    Public ModelStatus As Integer
    Public SolutionStatus As Integer
    Public SpecialCondition As Integer
    Public SpecialConditionSolver As Integer
    Public ChokeStatus As Integer
    Public FluidIndex As Integer

    ' Geometry: 0 cylinder, 1 non-cylinder given by its area, 3 coil, 4 rectangular duct
    Public Geometry As Integer
    Public LengthTotalFeet As Double
    Public NonCylinderDimension1 As Double
    Public NonCylinderDimension1Units As String = "feet2"
    Public Coil_D_Ratio As Double
    Public Material As String = ""
    Public Size As String = ""
    Public MaterialType As String = ""
    Public SolverSize As String = ""
    Public SolverMaterialType As String = ""
    Private mvarIDFeet(2) As Double
    Private mvarDuctWidthFeet(2) As Double
    Private mvarDuctHeightFeet(2) As Double

    ' Friction and losses
    ''' <summary>Roughness type: 0 and 10 absolute roughness, 1 relative (eps/D), 2 smooth, 3 Hazen-Williams C, 4 friction factor entered, 7 frictionless, 8 Weymouth, 9 Panhandle.</summary>
    Public RoughnessType As Integer
    Private mvarEpsFeet(2) As Double
    Private mvarRoughnessSelect(2) As Double
    Private mvarRoughnessUnitsSelect(2) As String
    Private mvarDesignFactor(2) As Double
    Public DesignFactorLosses As Double = 1
    Public DesignFactorHeatTransfer As Double = 1
    ''' <summary>The loss data string: "ID:quantity" fittings, "code:quantity:angle:area ratio" area changes (codes 1 to 4) and "800:1:K:-1" for an additional K.</summary>
    Public PipeLossString As String = ""
    Public AddLossObj As CPipeAddLosses
    Public PreviousFfactor As Single
    Public PreviousKCorrection As Single
    Public ViscosityData As New CPipeViscosityData

    ' Elevations and orientation
    Private mvarPipeElevationFeet(2) As Double
    Public NumLengthSegments As Integer = 1
    ''' <summary>Sine of the angle from horizontal, upstream to downstream.</summary>
    Public SinePipe As Double
    Public PipeDP_Hydro As Double
    Public StaticBoundaryAngle As Double = -1
    Public StaticBoundaryAngleDownstream As Double = -1
    Public MomentumMixingLossUpstream As Boolean

    ' Heat transfer
    ''' <summary>0 adiabatic, 1 isothermal, 2 and 5 heat transfer through the wall layers.</summary>
    Public HeatTransferModel As Integer
    Public AmbientTemperatureDegR As Double = 527.67
    Public IsothermalTemperatureDegR As Double = 527.67
    Public AmbientConvectionCoef As Double
    Public InternalConvectionCoefUser As Double
    Public PipeHeatFluxWithConvection As Double
    Public HTAreaRatio As Double = 1
    ''' <summary>Heat flux into the fluid through the wall (Btu/s-ft2) for the constant flux model.</summary>
    Public PipeHeatFlux As Double
    ''' <summary>Heat rate into the fluid (Btu/s) over the whole pipe for the constant rate model.</summary>
    Public PipeHeatRate As Double
    ''' <summary>0 cylindrical wall layers, 1 plane layers.</summary>
    Public ResistanceGeometry As Integer
    Public HTResistance(6) As CPipeHTResistance
    Public HTResistanceOrder(6) As Integer
    Public PipeWallHT As New CPipeWallHT
    Public NumCompSections As Integer
    Public NumCompSectionsMin As Integer

    ' Initial flow and reference pressure
    Public InitialFlow As Double
    Public InitialFlowUnits As String = ""
    Public InitialFlowType As Integer
    Public ReferencePressure As Double
    Public ReferencePressureUnits As String = ""
    ''' <summary>0: ReferencePressure is a head; otherwise a pressure.</summary>
    Public ReferencePressureType As Integer
    ''' <summary>1 upstream end, 2 downstream end.</summary>
    Public ReferencePressureLocation As Integer = 1

    ' Sizing and cost
    ''' <summary>4 and above: the pipe is sized with discrete sizes or depends on another pipe.</summary>
    Public OptimizeFlag As Integer
    Public DesignVariableNum As Integer
    Public DesignVariableNum2 As Integer
    Public RectWidthOptimized As Boolean
    Public RectHeightOptimized As Boolean
    Public ContinuousDiaFt As Double
    Public ContinuousWidthFt As Double
    Public ContinuousHeightFt As Double
    Public DiaNumDiscreteFromCont As Integer
    Public WidthNumDiscreteFromCont As Integer
    Public HeightNumDiscreteFromCont As Integer
    Public PipeSizeRangeName As String = ""
    Public UniquePipeIndex As Integer
    Public SolverCost As Double
    Public CostTypeAmount(10) As Double
    Private mvarConstraintNames As New List(Of String)

    ' Results at the ends (1 upstream, 2 downstream)
    Public OutputFlowPipe As Double
    Public OutputFlowAccPipe As Double
    Public OutputPressureStag(2) As Double
    Public OutputPressureStatic(2) As Double
    Public OutputTemperatureStag(2) As Double
    Public OutputTemperatureStatic(2) As Double
    Public OutputEnthalpyStag(2) As Double
    Public OutputMachNumber(2) As Double
    Public OutputGamma(2) As Double
    Public OutputRg(2) As Double
    Public OutputZ(2) As Double
    Public OutputASonic(2) As Double
    Public OutputRhoStatic(2) As Double
    Public OutputPipeTemperature(2) As Double
    ''' <summary>Vapor pressure at each end.</summary>
    Public vp(2) As Double
    Public rho As Double
    Private mvarOutputConc(0) As Double
    Private mvarSavedConc(0) As Double
    Private mvarTempVars As CPipe

    Public Sub New()
        Dim i As Integer
        For i = 0 To 6
            HTResistance(i) = New CPipeHTResistance
            HTResistanceOrder(i) = i
        Next
        HTResistance(1).Applied = True
        HTResistance(6).Applied = True
        For i = 0 To 2
            mvarDesignFactor(i) = 1
        Next
        AddLossObj = New CPipeAddLosses(Me)
    End Sub

#Region "Connections and names"
    Public ReadOnly Property UpstreamJctLabel() As Integer
        Get
            If UpstreamJctIndex > 0 Then Return JctObj(UpstreamJctIndex).Number
            Return 0
        End Get
    End Property

    Public ReadOnly Property DownstreamJctLabel() As Integer
        Get
            If DownstreamJctIndex > 0 Then Return JctObj(DownstreamJctIndex).Number
            Return 0
        End Get
    End Property

    ''' <summary>The junction at end 1 (upstream) or end 2 (downstream).</summary>
    Public Function JctIndexAtPipeEnd(ByVal PipeEnd As Integer) As Integer
        If PipeEnd = 1 Then Return UpstreamJctIndex
        Return DownstreamJctIndex
    End Function

    ''' <summary>The junction at the pipe's other end from JctIndex.</summary>
    Public Function GetOtherJctIndex(ByVal JctIndex As Integer) As Integer
        If JctIndex = UpstreamJctIndex Then Return DownstreamJctIndex
        Return UpstreamJctIndex
    End Function

    ''' <summary>
    ''' "P12 (Name)": with IncludeType the letter P leads; the name follows in parentheses when
    ''' ShowName is set (or Style is 2 or more) and the pipe has one.
    ''' </summary>
    Public Function NumberAndName(Optional ByVal IncludeType As Boolean = True, Optional ByVal Style As Integer = 2, Optional ByVal ShowName As Boolean = True) As String
        Dim Result As String = CStr(Number)
        If IncludeType Then Result = "P" & Result
        If (ShowName Or Style >= 2) And Len(Trim(Name & "")) > 0 Then Result = Result & " (" & Trim(Name) & ")"
        Return Result
    End Function

    ''' <summary>A pipe is defined when both ends are connected and it has a length and diameter.</summary>
    Public Function IsPipeDefined() As Boolean
        Return UpstreamJctIndex > 0 And DownstreamJctIndex > 0 And LengthTotalFeet > 0 And IDFeet(diaChangeEnum.diaInput) > 0
    End Function
#End Region

#Region "Geometry"
    ''' <summary>
    ''' The inside diameter in feet. Setting the input diameter sets the solver's too; the flow
    ''' diameter (diaSolverReduced) is the hydraulic diameter 4A/P of the solver's cross section.
    ''' </summary>
    Public Property IDFeet(Optional ByVal DiaChange As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Double
        Get
            If DiaChange = diaChangeEnum.diaSolverReduced Then
                Select Case Geometry
                    Case 1, 4
                        If Perimeter(diaChangeEnum.diaSolver) > 0 Then Return 4 * Area(diaChangeEnum.diaSolver) / Perimeter(diaChangeEnum.diaSolver)
                        Return 0
                    Case Else
                        Return mvarIDFeet(diaChangeEnum.diaSolver)
                End Select
            End If
            Return mvarIDFeet(DiaChange)
        End Get
        Set(ByVal value As Double)
            mvarIDFeet(DiaChange) = value
            If DiaChange = diaChangeEnum.diaInput Then mvarIDFeet(diaChangeEnum.diaSolver) = value
        End Set
    End Property

    Public Property DuctWidthFeet(Optional ByVal DiaChange As diaChangeEnum = diaChangeEnum.diaSolver) As Double
        Get
            If DiaChange = diaChangeEnum.diaSolverReduced Then DiaChange = diaChangeEnum.diaSolver
            Return mvarDuctWidthFeet(DiaChange)
        End Get
        Set(ByVal value As Double)
            mvarDuctWidthFeet(DiaChange) = value
            If DiaChange = diaChangeEnum.diaInput Then mvarDuctWidthFeet(diaChangeEnum.diaSolver) = value
        End Set
    End Property

    Public Property DuctHeightFeet(Optional ByVal DiaChange As diaChangeEnum = diaChangeEnum.diaSolver) As Double
        Get
            If DiaChange = diaChangeEnum.diaSolverReduced Then DiaChange = diaChangeEnum.diaSolver
            Return mvarDuctHeightFeet(DiaChange)
        End Get
        Set(ByVal value As Double)
            mvarDuctHeightFeet(DiaChange) = value
            If DiaChange = diaChangeEnum.diaInput Then mvarDuctHeightFeet(diaChangeEnum.diaSolver) = value
        End Set
    End Property

    ''' <summary>Flow area in square feet: round pipes and coils from the diameter, ducts width times height, other non-round pipes their entered area.</summary>
    Public ReadOnly Property Area(Optional ByVal DiaChange As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Double
        Get
            If DiaChange = diaChangeEnum.diaSolverReduced Then DiaChange = diaChangeEnum.diaSolver
            Select Case Geometry
                Case 4
                    Return DuctWidthFeet(DiaChange) * DuctHeightFeet(DiaChange)
                Case 1
                    Return NonCylinderDimension1 * AreaUnitFactor(NonCylinderDimension1Units)
                Case Else
                    Return Math.PI / 4 * mvarIDFeet(DiaChange) ^ 2
            End Select
        End Get
    End Property

    ''' <summary>Wetted perimeter in feet; a non-round pipe of given area counts as a square.</summary>
    Public ReadOnly Property Perimeter(Optional ByVal DiaChange As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Double
        Get
            If DiaChange = diaChangeEnum.diaSolverReduced Then DiaChange = diaChangeEnum.diaSolver
            Select Case Geometry
                Case 4
                    Return 2 * (DuctWidthFeet(DiaChange) + DuctHeightFeet(DiaChange))
                Case 1
                    Return 4 * Math.Sqrt(Area(DiaChange))
                Case Else
                    Return Math.PI * mvarIDFeet(DiaChange)
            End Select
        End Get
    End Property

    Private Shared Function AreaUnitFactor(ByVal Units As String) As Double
        Select Case LCase(Trim(Units & ""))
            Case "inches2", "in2" : Return 1 / 144
            Case "meters2", "m2" : Return 10.7639104
            Case "cm2" : Return 0.00107639104
            Case "mm2" : Return 0.0000107639104
            Case Else : Return 1
        End Select
    End Function

    ''' <summary>Puts the solver's dimensions back to the entered ones.</summary>
    Public Sub ResetPipeIDandArea()
        mvarIDFeet(diaChangeEnum.diaSolver) = mvarIDFeet(diaChangeEnum.diaInput)
        mvarDuctWidthFeet(diaChangeEnum.diaSolver) = mvarDuctWidthFeet(diaChangeEnum.diaInput)
        mvarDuctHeightFeet(diaChangeEnum.diaSolver) = mvarDuctHeightFeet(diaChangeEnum.diaInput)
    End Sub

    ''' <summary>Takes the dimensions found by sizing (the Continuous values) as the solver's.</summary>
    Public Sub UpdateOptimizedParams()
        If ContinuousDiaFt > 0 Then mvarIDFeet(diaChangeEnum.diaSolver) = ContinuousDiaFt
        If ContinuousWidthFt > 0 Then mvarDuctWidthFeet(diaChangeEnum.diaSolver) = ContinuousWidthFt
        If ContinuousHeightFt > 0 Then mvarDuctHeightFeet(diaChangeEnum.diaSolver) = ContinuousHeightFt
    End Sub

    Public ReadOnly Property IsPipeDiscreteOrDependent() As Boolean
        Get
            Return OptimizeFlag >= 4
        End Get
    End Property
#End Region

#Region "Friction and losses"
    Public Property RoughnessTypeSelect(Optional ByVal DiaChange As diaChangeEnum = diaChangeEnum.diaSolver) As Integer
        Get
            Return RoughnessType
        End Get
        Set(ByVal value As Integer)
            RoughnessType = value
        End Set
    End Property

    ''' <summary>Absolute roughness in feet (from the relative roughness for type 1, 0 for smooth types).</summary>
    Public Property eps(Optional ByVal DiaChange As diaChangeEnum = diaChangeEnum.diaSolver) As Double
        Get
            Select Case RoughnessType
                Case 1
                    Return RoughnessSelect(DiaChange) * IDFeet(diaChangeEnum.diaSolverReduced)
                Case 2, 7
                    Return 0
                Case Else
                    Return mvarEpsFeet(DiaChange)
            End Select
        End Get
        Set(ByVal value As Double)
            SetForKind(mvarEpsFeet, DiaChange, value)
        End Set
    End Property

    ''' <summary>The roughness value as entered (the friction factor itself for roughness type 4).</summary>
    Public Property RoughnessSelect(Optional ByVal DiaChange As diaChangeEnum = diaChangeEnum.diaSolver) As Double
        Get
            Return mvarRoughnessSelect(DiaChange)
        End Get
        Set(ByVal value As Double)
            SetForKind(mvarRoughnessSelect, DiaChange, value)
        End Set
    End Property

    Public Property RoughnessUnitsSelect(Optional ByVal DiaChange As diaChangeEnum = diaChangeEnum.diaSolver) As String
        Get
            Return mvarRoughnessUnitsSelect(DiaChange) & ""
        End Get
        Set(ByVal value As String)
            SetForKind(mvarRoughnessUnitsSelect, DiaChange, value)
        End Set
    End Property

    ''' <summary>Multiplier on the friction factor.</summary>
    Public Property DesignFactor(Optional ByVal DiaChange As diaChangeEnum = diaChangeEnum.diaSolver) As Double
        Get
            Return mvarDesignFactor(DiaChange)
        End Get
        Set(ByVal value As Double)
            SetForKind(mvarDesignFactor, DiaChange, value)
        End Set
    End Property

    ''' <summary>
    ''' The total K of the pipe's loss data string: fittings (ID:quantity, the loss item's K for the
    ''' pipe's diameter; flow-dependent 3-K items and flanges add none) and area changes (codes 1 to
    ''' 4, K on the pipe's area basis), each times its quantity, and the additional K (code 800) once,
    ''' as the fittings and losses window reads and writes it.
    ''' </summary>
    Public Function AddLossK(Optional ByVal DoTT As Boolean = False) As Double
        Dim Total As Double
        Dim Parts() As String
        Dim Code As Integer
        Dim Quantity, Angle, AR, K As Double
        For Each Token As String In Split(Trim(PipeLossString & ""), " ")
            Parts = Split(Token, ":")
            If UBound(Parts) = 1 Then
                Dim Item As CAddLoss = COMPDATA.AddLossMgr.AddLossItem(CInt(Val(Parts(0))))
                If Item IsNot Nothing AndAlso Not Item.IsDynamicK AndAlso Item.Category <> CAddLoss.addlossCatEnum.addlossCatFlange Then
                    Total = Total + Item.CalcLossForItem(-1, IDFeet(diaChangeEnum.diaSolver), 0) * Val(Parts(1))
                End If
            ElseIf UBound(Parts) = 3 Then
                Code = CInt(Val(Parts(0)))
                Quantity = Val(Parts(1))
                Angle = Val(Replace(Parts(2), ",", "."))
                AR = Val(Replace(Parts(3), ",", "."))
                If Code = 800 Then
                    If Angle > 0 Then Total = Total + Angle
                ElseIf Code >= 1 And Code <= 4 And AR > 0 Then
                    K = Calc_PipeAreaChange_K(Code, CInt(Angle), CSng(AR))
                    If Code >= 3 Then K = K / AR ^ 2
                    Total = Total + K * Quantity
                End If
            End If
        Next
        Return Total
    End Function

    ''' <summary>K of the fittings given by the 3-K method; they come from the loss item database.</summary>
    Public Function AddLoss3K() As Double
        Return 0
    End Function

    ''' <summary>
    ''' K of an area change on the larger area's velocity: codes 1 and 3 contractions, 2 and 4
    ''' expansions; AR is the area ratio (larger over smaller, or its inverse), Angle the included
    ''' angle in degrees (outside 1 to 179 abrupt). Crane TP-410 formulas (K2 = K1 / beta^4).
    ''' Codes 1 and 2 (AR below 1) have the pipe as the larger area; for 3 and 4 callers divide by
    ''' AR^2 to have it on the pipe's (smaller) area.
    ''' </summary>
    Friend Shared Function AreaChangeK(ByVal Code As Integer, ByVal Angle As Double, ByVal AR As Double) As Double
        Dim Beta2 As Double = If(AR > 1, 1 / AR, AR)
        Dim HalfAngle As Double
        If Angle < 1 Or Angle > 179 Then Angle = 180
        HalfAngle = Angle / 2 * Math.PI / 180
        If Code = 1 Or Code = 3 Then
            If Angle <= 45 Then Return 0.8 * Math.Sin(HalfAngle) * (1 - Beta2) / Beta2 ^ 2
            Return 0.5 * Math.Sqrt(Math.Sin(HalfAngle)) * (1 - Beta2) / Beta2 ^ 2
        End If
        If Angle <= 45 Then Return 2.6 * Math.Sin(HalfAngle) * (1 - Beta2) ^ 2 / Beta2 ^ 2
        Return (1 - Beta2) ^ 2 / Beta2 ^ 2
    End Function
#End Region

#Region "Elevations"
    ''' <summary>Elevation of end 1 (upstream) or end 2 (downstream) in feet.</summary>
    Public Property PipeElevationFeet(ByVal PipeEnd As Integer) As Double
        Get
            Return mvarPipeElevationFeet(PipeEnd)
        End Get
        Set(ByVal value As Double)
            mvarPipeElevationFeet(PipeEnd) = value
        End Set
    End Property

    Public ReadOnly Property BeginElevFeet() As Double
        Get
            Return mvarPipeElevationFeet(1)
        End Get
    End Property

    ''' <summary>Elevation at the end of length segment Segment; the segments split the pipe evenly.</summary>
    Public ReadOnly Property LengthSegmentEndElevFeet(ByVal Segment As Integer) As Double
        Get
            If NumLengthSegments < 1 Then Return mvarPipeElevationFeet(2)
            Return mvarPipeElevationFeet(1) + (mvarPipeElevationFeet(2) - mvarPipeElevationFeet(1)) * Segment / NumLengthSegments
        End Get
    End Property

    ''' <summary>Takes the end elevations the junctions at both ends hold for this pipe.</summary>
    Public Sub SetEndElevationsToJcts()
        Dim Jct As Object
        If UpstreamJctIndex > 0 Then
            Jct = JctObj(UpstreamJctIndex)
            mvarPipeElevationFeet(1) = Jct.PipeElevationFeet(Number)
        End If
        If DownstreamJctIndex > 0 Then
            Jct = JctObj(DownstreamJctIndex)
            mvarPipeElevationFeet(2) = Jct.PipeElevationFeet(Number)
        End If
        SetPipeOrientation()
    End Sub

    ''' <summary>Sets SinePipe from the end elevations and the length.</summary>
    Public Sub SetPipeOrientation()
        If LengthTotalFeet > 0 Then
            SinePipe = (mvarPipeElevationFeet(2) - mvarPipeElevationFeet(1)) / LengthTotalFeet
            If SinePipe > 1 Then SinePipe = 1
            If SinePipe < -1 Then SinePipe = -1
        Else
            SinePipe = 0
        End If
    End Sub

    ''' <summary>Pressure (psi) of one foot of the fluid in the pipe, from its mean density.</summary>
    Public ReadOnly Property HToP() As Double
        Get
            Return (OutputRhoStatic(1) + OutputRhoStatic(2)) / 2 / 144
        End Get
    End Property
#End Region

#Region "Heat transfer"
    ''' <summary>Conductivity (Btu/hr-ft-R) of wall layer Layer at temperature TemperatureDegR.</summary>
    Public Function WallConductivity(ByVal Layer As Integer, ByVal TemperatureDegR As Double) As Double
        Return HTResistance(Layer).Conductivity
    End Function
#End Region

#Region "Sizing and cost"
    Public ReadOnly Property NumConstraints() As Integer
        Get
            Return mvarConstraintNames.Count
        End Get
    End Property

    Public ReadOnly Property ConstraintName(ByVal Index As Integer) As String
        Get
            If Index < 1 Or Index > mvarConstraintNames.Count Then Return ""
            Return mvarConstraintNames(Index - 1)
        End Get
    End Property

    Public Sub DeleteConstraint(ByVal Index As Integer)
        If Index >= 1 And Index <= mvarConstraintNames.Count Then mvarConstraintNames.RemoveAt(Index - 1)
    End Sub

    ''' <summary>The position (from 1) of the named design requirement set, 0 if the pipe has none of that name.</summary>
    Public Function GetConstraintIndexForPipe(ByVal ConstraintSetName As String) As Integer
        Return mvarConstraintNames.IndexOf(ConstraintSetName) + 1
    End Function

    Public Sub RenameConstraint(ByVal Index As Integer, ByVal NewName As String)
        If Index >= 1 And Index <= mvarConstraintNames.Count Then mvarConstraintNames(Index - 1) = NewName
    End Sub

    Public Function GetCostForType(ByVal CostType As Integer, Optional ByVal PipeCostType As Integer = 0) As Double
        If CostType < 0 Or CostType > UBound(CostTypeAmount) Then Return 0
        Return CostTypeAmount(CostType)
    End Function

    ''' <summary>Archived sizing results are not kept: RecIndex -1 tells the caller to use the pipe's own values.</summary>
    Public Sub GetOptArchiveOutputValue(ByVal RecString As String, ByVal OutType As Integer, ByRef ArchiveStringValue As String, ByRef RecIndex As Integer)
        RecIndex = -1
    End Sub
#End Region

#Region "Solver data and results"
    ''' <summary>Concentration of pure fluid Index in the pipe.</summary>
    ''' <summary>Clears the concentrations of the NumFluids pure fluids for a new run.</summary>
    Public Sub InitializeConcentrations(ByVal NumFluids As Integer)
        ReDim mvarOutputConc(NumFluids)
    End Sub

    ''' <summary>
    ''' The length of pipe whose friction equals the pipe's added losses (K D / fT), with fT the
    ''' fully turbulent friction factor of its roughness.
    ''' </summary>
    Public ReadOnly Property PipeTotalEquivLengthFeet() As Double
        Get
            Dim D As Double = IDFeet(diaChangeEnum.diaSolver)
            If D <= 0 Then Return 0
            Dim fT As Double = 0.25 / Math.Log10(Math.Max(eps, 0.000005 * D) / (3.7 * D)) ^ 2
            Return AddLossK() * D / fT
        End Get
    End Property

    Public Property OutputConc(ByVal Index As Integer) As Double
        Get
            If Index > UBound(mvarOutputConc) Then Return 0
            Return mvarOutputConc(Index)
        End Get
        Set(ByVal value As Double)
            If Index > UBound(mvarOutputConc) Then ReDim Preserve mvarOutputConc(Index)
            mvarOutputConc(Index) = value
        End Set
    End Property

    Public Function GetSavedConc(ByVal Index As Integer) As Double
        If Index > UBound(mvarSavedConc) Then Return 0
        Return mvarSavedConc(Index)
    End Function

    ''' <summary>Mode 0 (saverestoreEnum.dataSave) keeps the concentrations; any other mode puts the kept ones back.</summary>
    Public Sub SaveRestoreConcentrations(ByVal Mode As Integer)
        If Mode = 0 Then
            mvarSavedConc = CType(mvarOutputConc.Clone, Double())
        Else
            mvarOutputConc = CType(mvarSavedConc.Clone, Double())
        End If
    End Sub

    ''' <summary>Prepares the pipe for a run: entered dimensions, the user's special condition, no friction or loss history.</summary>
    Public Sub SetupInitialSolverData(Optional ByVal SolverType As Integer = 0)
        ResetPipeIDandArea()
        SpecialConditionSolver = SpecialCondition
        ChokeStatus = 0
        PreviousFfactor = 0
        PreviousKCorrection = 0
        PipeDP_Hydro = 0
        SetPipeOrientation()
    End Sub

    Public Sub ClearOutput()
        OutputFlowPipe = 0
        OutputFlowAccPipe = 0
        For Each A As Double() In OutputArrays()
            Array.Clear(A, 0, A.Length)
        Next
        Array.Clear(mvarOutputConc, 0, mvarOutputConc.Length)
        rho = 0
        SolutionStatus = 0
        ChokeStatus = 0
        PipeDP_Hydro = 0
    End Sub

    Private Function OutputArrays() As Double()()
        Return New Double()() {OutputPressureStag, OutputPressureStatic, OutputTemperatureStag, OutputTemperatureStatic, _
            OutputEnthalpyStag, OutputMachNumber, OutputGamma, OutputRg, OutputZ, OutputASonic, OutputRhoStatic, _
            OutputPipeTemperature, vp}
    End Function

    ''' <summary>Keeps a copy of the results, for LoadRecentOutputFromTempVars to put back.</summary>
    Public Sub SaveRecentOutputToTempVars()
        mvarTempVars = New CPipe
        CopyOutputTo(Me, mvarTempVars)
    End Sub

    Public Sub LoadRecentOutputFromTempVars()
        If mvarTempVars IsNot Nothing Then CopyOutputTo(mvarTempVars, Me)
    End Sub

    Private Shared Sub CopyOutputTo(ByVal Source As CPipe, ByVal Target As CPipe)
        Dim SourceArrays As Double()() = Source.OutputArrays
        Dim TargetArrays As Double()() = Target.OutputArrays
        For i As Integer = 0 To UBound(SourceArrays)
            Array.Copy(SourceArrays(i), TargetArrays(i), SourceArrays(i).Length)
        Next
        Target.mvarOutputConc = CType(Source.mvarOutputConc.Clone, Double())
        Target.OutputFlowPipe = Source.OutputFlowPipe
        Target.OutputFlowAccPipe = Source.OutputFlowAccPipe
        Target.rho = Source.rho
        Target.SolutionStatus = Source.SolutionStatus
        Target.ChokeStatus = Source.ChokeStatus
        Target.PipeDP_Hydro = Source.PipeDP_Hydro
    End Sub
#End Region

    ''' <summary>
    ''' Stores a value for one diameter kind; a value entered (diaInput) is also the solver's.
    ''' </summary>
    Private Shared Sub SetForKind(Of T)(ByVal Values() As T, ByVal DiaChange As diaChangeEnum, ByVal value As T)
        Values(DiaChange) = value
        If DiaChange = diaChangeEnum.diaInput Then
            Values(diaChangeEnum.diaSolver) = value
            Values(diaChangeEnum.diaSolverReduced) = value
        End If
    End Sub

End Class
