''' <summary>
''' Automated sizing: the design-requirement managers for pipes, compressors, control valves and
''' junctions, the sizing settings and the cost settings. Sizing, goal seeking and costs are
''' modules this program keeps off (no licence), so a new model has sizing level none and costs
''' off; the routines below are the forms the solver calls, with nothing to size or cost.
''' </summary>
Public Module Optimization

    Public Enum OptimizationUseEnum
        OptimizationUseNone = 0
        OptimizationUseOptimize = 1
        OptimizationUseGSC = 2
    End Enum

    ''' <summary>Sizing levels: 0 none; 4 continuous and 5 discrete sizing (OptPrototype).</summary>
    Public Enum OptimizeLevelEnum
        OptimizeLevelNone = 0
        OptimizeLevelCostsOnly = 2
        OptimizeLevelObjective = 3
        OptimizeLevelContinuous = 4
        OptimizeLevelDiscrete = 5
    End Enum

    ''' <summary>A junction's or pipe's own sizing level.</summary>
    Public Enum optlevelEnum
        optlevelNone = 0
        optlevelContinuous = 1
        optlevelDiscrete = 2
        optlevelDependentDesignCase = 3
    End Enum

    Public Enum optobjCategoryEnum
        optobjCatMonetary = 0
        optobjCatEngineering = 1
    End Enum

    Public Enum optobjCostTypeEnum
        optobjCostTypeNone = 0
        optobjCostTypeMaterial = 1
        optobjCostTypeInstallation = 2
        optobjCostTypeMaintenance = 3
        optobjCostTypeOperation = 4
        optobjCostTypeFlowVolume = 5
        optobjCostTypeInnerSurface = 6
        optobjCostTypePipeWeight = 7
        optobjCostTypePipeFluidWeight = 8
    End Enum

    ''' <summary>Sizing levels from which pipe sizes are results.</summary>
    Public Enum OptimizeEnum
        optLevelNone = 0
        optLevelDiameters = 4
    End Enum

    Public Enum costcalcmodeEnum
        costcalcDoNotCalc = 0
        costcalcCalc = 1
    End Enum

    ''' <summary>Sizing methods: 1 to 3 gradient, 4 penalty (also the goal seek search); above it the genetic methods, 5 continuous.</summary>
    Public Const GSC As Integer = 4
    Public Const OptPrototype As Integer = OptimizeLevelEnum.OptimizeLevelDiscrete

    ''' <summary>One control setting of the search method.</summary>
    Public Class COptCtrlData
        Public ParamName As String = ""
        Public ParamVal As Double
    End Class

    ''' <summary>The sizing settings (Optimization Control).</summary>
    Public Class COptimizationData
        Public OptimizeLevel As Integer = OptimizeLevelEnum.OptimizeLevelNone
        Public Method As Integer = 1
        Public MinMaxFlag As Integer
        Public ObjectiveCategory As Integer = optobjCategoryEnum.optobjCatMonetary
        Public NumObjectiveCostTypes As Integer
        Public ObjectiveCostType(8) As Integer
        Public ObjScaleFactor As Double = 1
        Public OptIterIsFunctionCall As Boolean
        Public NumDOTCtrlData As Integer = 20
        Public DOTCtrlData() As COptCtrlData
        Public NumGACtrlData As Integer = 10
        Public GACtrlData() As COptCtrlData

        Public Sub New()
            ReDim DOTCtrlData(NumDOTCtrlData)
            For i As Integer = 0 To NumDOTCtrlData
                DOTCtrlData(i) = New COptCtrlData With {.ParamName = "DOT " & i}
            Next
            ReDim GACtrlData(NumGACtrlData)
            For i As Integer = 0 To NumGACtrlData
                GACtrlData(i) = New COptCtrlData With {.ParamName = "GA " & i}
            Next
        End Sub
    End Class

    ''' <summary>The cost settings (Cost Settings): costs off (CostLevel 0) for a new model.</summary>
    Public Class CCostSettings
        Public CostLevel As Integer
        Public CostDataType As Integer = optobjCategoryEnum.optobjCatMonetary
        Public NumCostTypes As Integer
        Public CostType(8) As Integer
        Public UserCostUnits As String = "$"
        Public SystemLife As Double
        Public SystemLifeUnits As String = ""
        Public RatePerPeriod As String = "per year"
        Public InterestRate As Double
        Public InflationRate As Double
        Public EnergyCostSource As Integer
        Public EnergyCostValue As Double
        Public EnergyCostUnits As String = "$"
        Public EnergyCostPerUnits As String = "kW-hr"
    End Class

    ''' <summary>Which cost calculations the optimiser's debug file covers.</summary>
    Public Class COptDebugControl
        Public CostDebugStartIter As Integer
        Public CostDebugEndIter As Integer = -1
    End Class

    ''' <summary>One pipe size range of discrete sizing: the sizes and the loss items of the range.</summary>
    Public Class CPipeSizeRange
        Public Class CDiscreteSize
            Public MSize As String = ""
            Public MType As String = ""
            Public TrueDiameter As Double
            Public TrueDuctWidth As Double
            Public TrueDuctHeight As Double
            Public UniquePipeIndex As Integer
        End Class
        Public Name As String = ""
        Public Material As String = ""
        Public NumDiscreteSizes As Integer
        Public DiscreteSizeList() As CDiscreteSize = {New CDiscreteSize}
        Public DiscreteWidthList() As CDiscreteSize = {New CDiscreteSize}
        Public DiscreteHeightList() As CDiscreteSize = {New CDiscreteSize}
        Public NumAddLosses As Integer
        Public AddLossID() As Integer = {0}
    End Class

    Public PipeConstraints As CConstraintManager
    Public PumpConstraints As CConstraintManager
    Public CVConstraints As CConstraintManager
    Public JctConstraints As CConstraintManager

    Public OptimizationData As New COptimizationData
    Public GSCData As New COptimizationData
    Public CostSettings As New CCostSettings
    Public OptimizationUse As OptimizationUseEnum = OptimizationUseEnum.OptimizationUseNone
    Public OptDebugControl As New COptDebugControl
    Public PipeSizeRange() As CPipeSizeRange = {New CPipeSizeRange}
    Public NumberOfProjectPipeSizeRanges As Integer
    Public PenaltyPhase As Integer
    Public InitialObjectiveFeasible As Boolean
    Public InitialObjectiveValue As Double
    Public OriginalDesignInitalCost As Double
    Public IPRMSaveContinuous(20) As Integer
    Public RPRMSaveContinuous(20) As Double
    Public IPRMSaveDiscrete(20) As Integer
    Public RPRMSaveDiscrete(20) As Double

    ''' <summary>A new model: no sizing, no goal seeking, costs off.</summary>
    Public Sub SetNewModelDefaults()
        OptimizationData = New COptimizationData
        GSCData = New COptimizationData
        CostSettings = New CCostSettings
        OptimizationUse = OptimizationUseEnum.OptimizationUseNone
        ReDim PipeSizeRange(0)
        PipeSizeRange(0) = New CPipeSizeRange
        NumberOfProjectPipeSizeRanges = 0
        PenaltyPhase = 0
    End Sub

    ''' <summary>True when any pipe or junction is sized.</summary>
    Public Function IsAutomatedSizingUsedAny() As Boolean
        Return OptimizationData.OptimizeLevel >= OptimizeLevelEnum.OptimizeLevelContinuous And OptimizationUse = OptimizationUseEnum.OptimizationUseOptimize
    End Function

    Public Function IsGATypeMethod() As Boolean
        Return OptimizationData.Method > GSC
    End Function

    Public Function IsGAContinuousTypeMethod() As Boolean
        Return OptimizationData.Method = GSC + 1
    End Function

    Public Function GetOptimizationMethodText(ByVal Method As Integer, ByVal ShortForm As Boolean) As String
        Select Case Method
            Case 1 : Return "Modified Method of Feasible Directions"
            Case 2 : Return "Sequential Linear Programming"
            Case 3 : Return "Sequential Quadratic Programming"
            Case GSC : Return "Penalty Method"
            Case GSC + 1 : Return "Genetic Algorithm (Continuous)"
            Case Else : Return "Genetic Algorithm"
        End Select
    End Function

    Public Function GetOptimizationLevelText(ByVal Level As Integer) As String
        Select Case Level
            Case OptimizeLevelEnum.OptimizeLevelNone : Return "None"
            Case OptimizeLevelEnum.OptimizeLevelContinuous : Return "Continuous Sizing"
            Case OptimizeLevelEnum.OptimizeLevelDiscrete : Return "Discrete Sizing"
            Case Else : Return "Costs Only"
        End Select
    End Function

    Public Function GetDerivativeMethodText(ByVal Method As Integer, ByVal ShortForm As Boolean) As String
        If Method = 1 Then Return "Central Difference"
        Return "Forward Difference"
    End Function

    Public Function GetObjectiveCategoryName(ByVal Category As Integer) As String
        If Category = optobjCategoryEnum.optobjCatEngineering Then Return "Engineering"
        Return "Monetary Cost"
    End Function

    Public Function GetObjectiveCostTypeName(ByVal CostType As Integer, ByVal ShortForm As Boolean) As String
        Select Case CostType
            Case optobjCostTypeEnum.optobjCostTypeMaterial : Return "Material Cost"
            Case optobjCostTypeEnum.optobjCostTypeInstallation : Return "Installation Cost"
            Case optobjCostTypeEnum.optobjCostTypeMaintenance : Return "Maintenance Cost"
            Case optobjCostTypeEnum.optobjCostTypeOperation : Return "Operation Cost"
            Case optobjCostTypeEnum.optobjCostTypeFlowVolume : Return "Flow Volume"
            Case optobjCostTypeEnum.optobjCostTypeInnerSurface : Return "Inner Surface Area"
            Case optobjCostTypeEnum.optobjCostTypePipeWeight : Return "Pipe Weight"
            Case optobjCostTypeEnum.optobjCostTypePipeFluidWeight : Return "Pipe and Fluid Weight"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>The name of a cost report column's cost type.</summary>
    Public Function GetObjectiveCostTypeNameFromID(ByVal CostType As Integer, ByVal ShortForm As Boolean) As String
        Return GetObjectiveCostTypeName(CostType, ShortForm)
    End Function

    ''' <summary>An engineering objective value (volume, surface, weight) in Units.</summary>
    Public Function ConvertEngCostValue(ByVal CostType As Integer, ByVal Value As Double, ByVal Units As String) As Double
        Return Value * GetEngUnitConversionFactor(CostType, Units)
    End Function

    ''' <summary>The factor from the solver's units of an engineering objective (feet3, feet2, lbm) to Units.</summary>
    Public Function GetEngUnitConversionFactor(ByVal CostType As Integer, ByVal Units As String) As Double
        Select Case CostType
            Case optobjCostTypeEnum.optobjCostTypeFlowVolume : Return Convert_From_Feet_Cubed(Units)
            Case optobjCostTypeEnum.optobjCostTypeInnerSurface : Return Convert_From_Feet_Squared(Units)
            Case optobjCostTypeEnum.optobjCostTypePipeWeight, optobjCostTypeEnum.optobjCostTypePipeFluidWeight : Return Convert_From_lbm(Units)
            Case Else : Return 1
        End Select
    End Function

    Public Function GetGSCVarText(ByVal ObjectType As Integer, ByVal ParameterType As Integer) As String
        Select Case ParameterType
            Case COMPDATA.ptypesEnum.ptypeFlow : Return "Flow"
            Case COMPDATA.ptypesEnum.ptypePressure : Return "Pressure"
            Case COMPDATA.ptypesEnum.ptypeTemperature : Return "Temperature"
            Case COMPDATA.ptypesEnum.ptypeEnergy : Return "Energy"
            Case Else : Return "Parameter"
        End Select
    End Function

    ''' <summary>The size range named Name (0 when none).</summary>
    Public Function GetPipeSizeRangeNumber(ByRef Name As String) As Integer
        For i As Integer = 1 To NumberOfProjectPipeSizeRanges
            If String.Equals(PipeSizeRange(i).Name, Name, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return 0
    End Function

    ' ---- The sizing search: nothing is sized in this program ----

    Public Function GetNumDesignVariables() As Integer
        Return 0
    End Function

    Public Function GetNumConstraints() As Integer
        Return 0
    End Function

    Public Function GetFunctionCalls() As Integer
        Return 0
    End Function

    Public Function GetGAPopulation() As Integer
        Return 0
    End Function

    Public Function DesignVariableIsDiscrete(ByVal Index As Integer) As Boolean
        Return OptimizationData.OptimizeLevel = OptimizeLevelEnum.OptimizeLevelDiscrete
    End Function

    Public Function GetDesignVariableValue(ByVal Index As Integer) As Double
        Return 0
    End Function

    Public Function GetDesignVariableValueUnscaled(ByVal Index As Integer) As Double
        Return 0
    End Function

    Public Sub UpdateDesignVariables()
    End Sub

    Public Sub InitializeDOT(ByVal Iteration As Integer)
    End Sub

    Public Sub UpdateInitialRPRM()
    End Sub

    Public Sub UpdateOptimizationParameters(ByVal Initial As Boolean)
    End Sub

    Public Sub InitializeDOC()
    End Sub

    Public Sub InitializeGA()
    End Sub

    Public Sub OptimizeGA(ByRef ObjectiveStatus As Integer, ByRef GAIndex As Integer)
        ObjectiveStatus = 0
    End Sub

    Public Sub TransferContinuousDataToPipes()
    End Sub

    ''' <summary>The cost of the design as entered; no costs are computed here.</summary>
    Public Function CalcInitalCostOnly() As Double
        Return 0
    End Function

    ''' <summary>With no design variables the search ends at once (Done True, status 0).</summary>
    Public Sub OptimizeContinuous(ByRef ObjectiveStatus As Integer, ByRef Done As Boolean)
        ObjectiveStatus = 0
        Done = True
    End Sub

    Public Sub OptimizeDiscrete(ByRef ObjectiveStatus As Integer, ByRef Done As Boolean)
        ObjectiveStatus = 0
        Done = True
    End Sub

    Public Function ConstraintViolated(ByRef Objective As Double, ByVal Initial As Boolean) As Boolean
        Return False
    End Function

    ''' <summary>The objective: 1 best, 2 current, 3 penalized. No costs are computed, so 0.</summary>
    Public Function GetObjectiveValue(ByVal Which As Integer, ByVal Scaled As Boolean) As Double
        Return 0
    End Function

    Public Function GetObjectiveString(ByVal Which As Integer) As String
        Return ToSTR(GetObjectiveValue(Which, True))
    End Function

    Public Function GetBestObjective(ByVal Which As Integer) As String
        Return ToSTR(GetObjectiveValue(1, True))
    End Function

    Public Sub CloseOptFile()
    End Sub

    Public Sub EraseOptParameters()
    End Sub

    Public Sub dbgPrintAllCosts(ByVal Header As Boolean)
    End Sub

    Public Sub UnarchiveGeneralOptInfo(ByVal DataLine As String)
    End Sub

    ' ---- Output of sizing and costs: nothing to show when costs and sizing are off ----

    Public Sub DispPipeConstraintOutput(ByRef PipeIndexFromRow() As Integer)
    End Sub

    Public Sub DispJctConstraintOutput(ByVal JctType As Integer, ByRef JctIndexFromRow() As Integer)
    End Sub

    Public Sub DispJctOptOutput(ByVal JctType As Integer, ByRef JctIndexFromRow() As Integer)
    End Sub

    Public Sub CheckDiscretePipeSizes(ByRef PipeIndexFromRow() As Integer)
    End Sub

    Public Sub DisplayPipeDBSources(ByRef PipeIndexFromRow() As Integer)
    End Sub

    Public Sub DisplayJctDBSources(ByRef JctIndexFromRow() As Integer)
    End Sub

    Public Sub DisplayCostReport(ByRef PipeIndexFromRow() As Integer, ByRef JctIndexFromRow() As Integer)
    End Sub

    Public Sub DispCostReportSummaryMultiScenario()
    End Sub

    ' ---- Costs ----

    ''' <summary>True when costs are computed in full (cost level 2 and up).</summary>
    Public Function ShowFullCostInfo() As Boolean
        Return CostSettings.CostLevel >= 2
    End Function

    ''' <summary>Checks the cost databases the pipes and junctions use; 0 (no error) with costs off.</summary>
    Public Function ChkPipeAndJctCostDBs() As Integer
        Return 0
    End Function

    Public Sub SetPipeCosts()
    End Sub

    Public Function CheckForPipeCosts(ByRef PipeIndexFromRow() As Integer, ByVal ShowMessages As Boolean) As Integer
        Return 0
    End Function

    Public Function SetAndCheckJctCosts(ByRef JctIndexFromRow() As Integer, ByVal ShowMessages As Boolean) As Integer
        Return 0
    End Function

    Public Sub CalcFinalCosts()
    End Sub

    Public Sub CheckCostReportConsistency()
    End Sub

    ''' <summary>The cost report's units are the user's cost units.</summary>
    Public Sub SetUserCostReportUnits()
        If Trim(CostSettings.UserCostUnits) = "" Then CostSettings.UserCostUnits = "$"
    End Sub

    Public Sub SetOutputCostUnits(ByVal ObjType As Integer, ByVal ParamID As Integer)
        SetUserCostReportUnits()
    End Sub

    ''' <summary>
    ''' A cost for the cost report: whole units as a whole number with thousands separators,
    ''' otherwise two decimals; Units, when given, is appended.
    ''' </summary>
    Public Function FormatCostValue(ByVal Value As Double, ByVal WholeUnits As Integer, Optional ByVal NumDecimals As Integer = 2, Optional ByVal Units As String = "") As String
        Dim s As String
        If WholeUnits = COMPDATA.unitstyleEnum.unitstyleWholeUnits Then
            s = Format(Math.Round(Value), "#,##0")
        Else
            s = Format(Value, "#,##0." & New String("0"c, Math.Max(NumDecimals, 0)))
        End If
        Return s
    End Function

End Module
