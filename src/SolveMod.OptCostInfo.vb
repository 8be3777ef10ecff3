' Builds the plain-text summary lines that describe the current optimization setup and the cost
' setup, appending them to a list box passed in by the caller. Each label passes through
' LanguageObj under the optimization language group, and enum or coded values are turned into
' display text by helper lookups before being joined with " = ". The cost routine first gathers
' the cost databases referenced by every unique pipe and junction, keeping the first occurrence of
' each description, and then prints one entry per database with its non-default multipliers.
' Because Option Compare Text is in effect, every string equality test here, including the
' duplicate checks on cost descriptions, ignores case.
Option Compare Text
Option Strict Off
Option Explicit On
Partial Module SolveMod


#Region "General Display Functions"
    ''' <summary>
    ''' Appends to List1 without clearing existing items. Which lines appear depends on the access
    ''' mode first, then on the enabled modules, and then on the sizing level.
    ''' </summary>
    Sub DispGenOptInfo(ByRef List1 As ListBox)

        Dim i As Integer
        Dim s As String
        Dim msgstr As String

        ' A list box bound through DataSource refuses direct changes to Items, so the binding is
        ' dropped before any line is added.
        If TypeOf List1 Is AFTListBox Then
            List1.DataSource = Nothing
        End If

        ' In this access mode only the derivative method and design-variable count are shown, and
        ' the derivative setting is read from GSCData rather than OptimizationData.
        If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
            With List1
                .Items.Add("")
                ' ParamVal is stored as a number, so it is rounded to the nearest integer before
                ' being mapped to the method name that is then translated.
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Perturbation Derivative Method") & " = " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetDerivativeMethodText(CommonNumbers.NearInteger(GSCData.DOTCtrlData(AutoDetectCount).ParamVal, True), False)))
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Number of Design Variables") & " = " & CommonStrings.ToSTR(GetNumDesignVariables))
            End With
        Else
            ' When neither module is enabled, nothing at all is added in this branch.
            If APSEnabled Or ANSEnabled Then

                With List1
                    .Items.Add("")
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Sizing Type") & " = " & GetOptimizationLevelText(OptimizationData.OptimizeLevel))
                    ' Levels below 4 show only the sizing type line; everything else below
                    ' requires level 4 or higher.
                    If OptimizationData.OptimizeLevel >= 4 Then
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Sizing Method") & " = " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetOptimizationMethodText(OptimizationData.Method, False)))
                        ' msgstr is assembled over several steps and only added at the end, so the
                        ' derivative method line lands above the objective line in the list.
                        msgstr = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Objective") & " = "
                        ' Only a MinMaxFlag of 0 gives Minimize; any other value, not just 1,
                        ' gives Maximize.
                        If OptimizationData.MinMaxFlag = 0 Then
                            msgstr = msgstr & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Minimize")
                        Else
                            msgstr = msgstr & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Maximize")
                        End If
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Perturbation Derivative Method") & " = " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetDerivativeMethodText(CommonNumbers.NearInteger(OptimizationData.DOTCtrlData(AutoDetectCount).ParamVal, True), False)))

                        ' The category name is appended after the direction, so a flag of 0 with
                        ' category name X yields "Objective = Minimize X" once translated.
                        s = GetObjectiveCategoryName(OptimizationData.ObjectiveCategory)
                        msgstr = msgstr & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, s)
                        .Items.Add(msgstr)

                        ' Each cost type goes on its own line, indented ten spaces under the
                        ' objective; a count of 0 adds none.
                        For i = 1 To OptimizationData.NumObjectiveCostTypes
                            .Items.Add(Space(10) & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetObjectiveCostTypeName(OptimizationData.ObjectiveCostType(i), False)))
                        Next
                        ' System life is listed only when its units are recognized and the value
                        ' is positive.
                        If UnitsExist(CostSettings.SystemLifeUnits) And CostSettings.SystemLife > 0 Then
                            .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "System Life") & " = " & ToSTR(CostSettings.SystemLife) & " " & CostSettings.SystemLifeUnits)
                        End If
                        ' Rates of zero or less are omitted. For example, an InterestRate of 5
                        ' with RatePerPeriod "year" gives "Interest Rate = 5 percent per year".
                        If CostSettings.InterestRate > 0.0# Then
                            .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Interest Rate") & " = " & ToSTR(CostSettings.InterestRate) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "percent per") & " " & CostSettings.RatePerPeriod)
                        End If
                        If CostSettings.InflationRate > 0.0# Then
                            .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Inflation Rate") & " = " & ToSTR(CostSettings.InflationRate) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "percent per") & " " & CostSettings.RatePerPeriod)
                        End If
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Number of Design Variables") & " = " & CommonStrings.ToSTR(GetNumDesignVariables))
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Number of Constraints") & " = " & CommonStrings.ToSTR(GetNumConstraints))
                    End If

                End With
            End If
        End If


    End Sub

    ''' <summary>
    ''' Lists the energy cost source and the distinct cost databases used by pipes and junctions.
    ''' Nothing is added when the cost level is 0, though any DataSource binding is still cleared
    ''' first.
    ''' </summary>
    Sub DispGenCostInfo(ByRef List1 As ListBox)

        Dim i As Integer
        Dim j, k As Integer
        Dim n As Integer
        Dim s As String
        Dim m As globalmultEnum

        Dim UniqueDBItem() As String
        Dim UniqueDBFile() As String
        Dim UniqueDBNum() As Integer
        Dim Dupl As Boolean

        Dim PipeObj As CUniquePipe

        If TypeOf List1 Is AFTListBox Then
            List1.DataSource = Nothing
        End If

        If CostSettings.CostLevel = 0 Then Exit Sub

        ' Only a source value of 1 produces the fixed energy cost line.
        If CostSettings.EnergyCostSource = 1 Then
            List1.Items.Add("")
            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Fixed Energy Cost") & " = " & ToSTR(CostSettings.EnergyCostValue) & " " & CostSettings.EnergyCostUnits & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "per") & " " & CostSettings.EnergyCostPerUnits)
        End If

        If ShowFullCostInfo() = True Then
            ' k counts the distinct descriptions found so far. The three parallel arrays are
            ' 1-based and grow together, so index n refers to the same database in each.
            k = 0
            For i = 1 To COMPDATA.UniquePipeSet.NumUniquePipes
                PipeObj = COMPDATA.UniquePipeSet.Item(i)
                For j = 1 To PipeObj.NumCostItems
                    s = PipeObj.CostItem(j).CostDBDesc
                    Dupl = False
                    ' This is a linear search by description, so the file name and index kept for
                    ' an entry are those of the first pipe or junction that used it.
                    For n = 1 To k
                        If UniqueDBItem(n) = s Then
                            Dupl = True
                            Exit For
                        End If
                    Next n
                    If Dupl = False Then
                        k = k + 1
                        ReDim Preserve UniqueDBItem(k)
                        ReDim Preserve UniqueDBFile(k)
                        ReDim Preserve UniqueDBNum(k)
                        UniqueDBItem(k) = s
                        UniqueDBFile(k) = PipeObj.CostItem(j).CostFileName
                        UniqueDBNum(k) = PipeObj.CostItem(j).CostDBIndex
                    End If
                Next j
                PipeObj = Nothing
            Next i
            ' Junctions are scanned after pipes, so a description already seen on a pipe is not
            ' added again.
            For i = 1 To MaxJctIndex
                For j = 1 To JctObj(i).NumCostItems
                    s = JctObj(i).CostItem(j).CostDBDesc
                    ' Junction entries described as Fixed Energy Cost are marked as duplicates up
                    ' front, because the fixed energy cost already has its own line above. Pipe
                    ' entries get no such exclusion.
                    If s = "Fixed Energy Cost" Then
                        Dupl = True
                    Else
                        Dupl = False
                    End If
                    For n = 1 To k
                        If UniqueDBItem(n) = s Then
                            Dupl = True
                            Exit For
                        End If
                    Next n
                    If Dupl = False Then
                        k = k + 1
                        ReDim Preserve UniqueDBItem(k)
                        ReDim Preserve UniqueDBFile(k)
                        ReDim Preserve UniqueDBNum(k)
                        UniqueDBItem(k) = s
                        UniqueDBFile(k) = JctObj(i).CostItem(j).CostFileName
                        UniqueDBNum(k) = JctObj(i).CostItem(j).CostDBIndex
                    End If
                Next j
            Next i

            With List1
                .Items.Add("")
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "The following cost databases were used") & ":")
                ' If no cost items were found, k stays 0 and only the header line is shown.
                For n = 1 To k
                    ' A positive database index means the entry maps to a loaded database, so its
                    ' file and settings can be shown. Otherwise only the description is printed.
                    If UniqueDBNum(n) > 0 Then
                        .Items.Add(Space(10) & UniqueDBItem(n) & "    (" & UniqueDBFile(n) & ")")
                        ' Databases in the CEP category skip the multiplier and scale-table lines.
                        If COMPDATA.DatabaseObj(UniqueDBNum(n)).DBCategory <> DBCategoryEnum.dbCategoryCEP Then
                            ' Only multipliers that differ from 1.0 are listed; a multiplier of
                            ' exactly 1 is treated as the default and hidden.
                            For m = 1 To COMPDATA.DatabaseObj(UniqueDBNum(n)).NumUserCostMultipliers
                                If COMPDATA.DatabaseObj(UniqueDBNum(n)).UserCostMultiplier(m) <> 1.0# Then
                                    ' m is converted through its string form to an integer so it
                                    ' can be passed as the header index.
                                    .Items.Add(Space(15) & COMPDATA.PipeCostDatabase.GetGlobalMultiplierHeader(CommonNumbers.CInteger(CStr(m), False), True) & " = " & ToSTR(COMPDATA.DatabaseObj(UniqueDBNum(n)).UserCostMultiplier(m)))
                                End If
                            Next m
                            ' Only a scale-table value of exactly 1 triggers the note; any other
                            ' value prints nothing.
                            If COMPDATA.DatabaseObj(UniqueDBNum(n)).ScaleTable(scaletableEnum.scaletablePower) = 1 Then
                                .Items.Add(Space(15) & "Pump power scale tables set to use the next higher cost (discrete costs).")
                            End If
                            If COMPDATA.DatabaseObj(UniqueDBNum(n)).ScaleTable(scaletableEnum.scaletableCv) = 1 Then
                                .Items.Add(Space(15) & "Control valve CV scale tables set to use the next higher cost (discrete costs).")
                            End If
                        End If
                    Else
                        .Items.Add(Space(10) & UniqueDBItem(n))
                    End If
                Next n

            End With
        End If

    End Sub

#End Region

    Private Sub DbgDisplayCurrentResults()

        Dim i, pnum As Integer
        Dim j As Integer

        For j = 1 To NumSolverLegObjs
            With SolverLegObj(j)
            End With
        Next j

        For i = 1 To NEQNS
            pnum = JctNumOfEqn(i)
        Next i

        For j = 1 To NumSolverLegObjs
            With SolverLegObj(j)
            End With
        Next j

        For i = 1 To NEQNS
            pnum = JctNumOfEqn(i)
        Next i


    End Sub

End Module
