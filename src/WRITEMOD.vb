''' <summary>
''' Writes the model file, a plain sectioned text file of this program's own that READMOD reads:
''' its title line, then [SYSTEM] (the fluid and the system settings that differ from a new
''' model's), [SOLUTION] (solution settings that differ), [UNITS] (preferred units that differ),
''' [JUNCTIONS] and [PIPES] ("Junction n =" and "Pipe n =" records of tab-separated Key=Value
''' fields; a compressor's configurations as "Config1.RPM=...", every field of each) and
''' [GROUPS] (CGroupManager.SaveAllGroups). Lengths are in feet and temperatures of the pipes in
''' deg. R, as the model objects hold them; junction data keep their own units.
''' </summary>
Public Module WRITEMOD

    Public Const ModelFileExtension As String = "mdl"

    ''' <summary>The first line of every model file.</summary>
    Public Function ModelFileHeader() As String
        Return AFTAppName & " Model File"
    End Function

    ' The fields of the model objects that the file holds, beside those written by name below
    Private ReadOnly PipeFields() As String = {"Number", "Name", "LengthTotalFeet", "Geometry", "RoughnessType", "NonCylinderDimension1", "NonCylinderDimension1Units", "PipeLossString", "HeatTransferModel", "AmbientTemperatureDegR", "IsothermalTemperatureDegR", "SpecialCondition", "InitialFlow", "InitialFlowUnits", "InitialFlowType"}
    Private ReadOnly JctFields() As String = {"Number", "Name", "JctType", "XLocation", "YLocation", "SpecialCondition", "DesignFactorInput", "InitialPressure", "InitialPressureUnits", "InitialPressureType", "InitialTemperature", "InitialTemperatureUnits"}
    ' Fields of settings and junction type data that are results or solver state, not input
    Private ReadOnly StateNames() As String = {"Solver", "Output", "Last", "Steady", "Parent", "IsChoked", "ReV", "RSpray", "ValveState", "Transient", "Ideal", "PowerBtups", "CompressorBaseDensity"}

    ''' <summary>
    ''' The fields of Target the model file holds: the listed ones for pipes and junctions, for
    ''' other objects every field of a plain type (numbers, text, flags and arrays of numbers)
    ''' that is not a result.
    ''' </summary>
    Public Function ObjectFields(ByVal Target As Object) As List(Of Reflection.FieldInfo)
        Dim Fields As New List(Of Reflection.FieldInfo)
        Dim Listed() As String = Nothing
        If TypeOf Target Is CPipe Then Listed = PipeFields
        If TypeOf Target Is CJctCommon Then Listed = JctFields
        Dim T As Type = Target.GetType
        Do While T IsNot Nothing AndAlso T IsNot GetType(Object)
            For Each Field As Reflection.FieldInfo In T.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
                Dim Kind As Type = If(Field.FieldType.IsArray, Field.FieldType.GetElementType, Field.FieldType)
                If Field.IsInitOnly OrElse Not (Kind.IsPrimitive Or Kind Is GetType(String)) OrElse (Field.FieldType.IsArray And Kind Is GetType(String)) Then Continue For
                If Listed IsNot Nothing Then
                    If Array.IndexOf(Listed, Field.Name) >= 0 Then Fields.Add(Field)
                ElseIf Not Array.Exists(StateNames, Function(n) Field.Name.Contains(n)) Then
                    Fields.Add(Field)
                End If
            Next
            T = T.BaseType
        Loop
        Return Fields
    End Function

    ''' <summary>A number as the file writes it (invariant, round-trip).</summary>
    Private Function FileNumber(ByVal Value As Object) As String
        If TypeOf Value Is Double Then Return CDbl(Value).ToString("R", Globalization.CultureInfo.InvariantCulture)
        If TypeOf Value Is Single Then Return CSng(Value).ToString("R", Globalization.CultureInfo.InvariantCulture)
        Return Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture).Replace(ControlChars.Tab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

    Private Function FieldText(ByVal Value As Object) As String
        If TypeOf Value Is Array Then
            Dim Parts As New List(Of String)
            For Each Item As Object In CType(Value, Array)
                Parts.Add(FileNumber(Item))
            Next
            Return String.Join(";", Parts)
        End If
        Return FileNumber(Value)
    End Function

    ''' <summary>
    ''' "Key=Value" of each field of Target the file holds whose value differs from that of
    ''' Fresh (a new object of the same kind); Prefix goes before each key.
    ''' </summary>
    Private Function ObjectPairs(ByVal Target As Object, ByVal Fresh As Object, Optional ByVal Prefix As String = "") As List(Of String)
        Dim Pairs As New List(Of String)
        For Each Field As Reflection.FieldInfo In ObjectFields(Target)
            Dim Text As String = FieldText(Field.GetValue(Target))
            If Fresh Is Nothing OrElse Text <> FieldText(Field.GetValue(Fresh)) Then Pairs.Add(Prefix & Field.Name & "=" & Text)
        Next
        Return Pairs
    End Function

    ''' <summary>
    ''' Writes the model in the workspace to FileName. Returns "" when it was written, else the
    ''' error's text; the example models' folder takes no models.
    ''' </summary>
    Public Function WriteModelFile(ByVal FileName As String) As String
        If READMOD.InExamplesFolder(FileName) Then Return "Models are not saved in the example models' folder " & READMOD.ExamplesFolder() & "."
        Dim FileNum As Integer = FreeFile()
        Dim i As Integer
        Try
            FileOpen(FileNum, FileName, OpenMode.Output)
            PrintLine(FileNum, ModelFileHeader())
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "[SYSTEM]")
            ' A run under demo option 2 renames fluid 1 (SOLVMOD2.SetupDemoFluidProps) but keeps its
            ' alias: the file then names the fluid of that alias in the fluid data.
            Dim FluidName As String = SystemData.ProjectFluid(1).FluidName
            If FLUID.LoadStandardFluid(FluidName) Is Nothing Then FluidName = GetStandardFluidNames().Find(Function(n) GetFluidAlias(n) = SystemData.ProjectFluid(1).FluidNameAlias)
            PrintLine(FileNum, "Fluid = " & FluidName)
            For Each Pair As String In ObjectPairs(SystemData, New CSystemData)
                PrintLine(FileNum, Pair.Replace("=", " = "))
            Next
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "[SOLUTION]")
            For Each Pair As String In ObjectPairs(SolutionData, New CSolutionData)
                PrintLine(FileNum, Pair.Replace("=", " = "))
            Next
            PrintLine(FileNum, " ")
            PrintLine(FileNum, "[UNITS]")
            Dim NewUnits As New CParameterData
            For i = 0 To UBound(ParameterData.PreferredUnits)
                If ParameterData.PreferredUnits(i) <> NewUnits.PreferredUnits(i) Then PrintLine(FileNum, "PreferredUnits" & i & " = " & ParameterData.PreferredUnits(i))
            Next

            PrintLine(FileNum, " ")
            PrintLine(FileNum, "[JUNCTIONS]")
            PrintLine(FileNum, "NumberOfJunctions = " & MaxJctIndex)
            For i = 1 To MaxJctIndex
                Dim Jct As CJctCommon = JctObj(i)
                Dim Fields As List(Of String) = ObjectPairs(Jct, Nothing)
                Fields.Add("Elevation=" & FileNumber(Jct.JctElevation(1)))
                Dim FreshJct As New CJctCommon With {.JctType = Jct.JctType}
                Fields.AddRange(ObjectPairs(Jct.SpecificJunctionType, FreshJct.SpecificJunctionType, "Data."))
                For c As Integer = 1 To Jct.JPump.NumConfigs
                    Fields.AddRange(ObjectPairs(Jct.JPump.PumpConfig(c), Nothing, "Config" & c & "."))
                Next
                PrintLine(FileNum, "Junction " & i & " = " & String.Join(ControlChars.Tab, Fields))
            Next

            PrintLine(FileNum, " ")
            PrintLine(FileNum, "[PIPES]")
            PrintLine(FileNum, "NumberOfPipes = " & MaxPipeIndex)
            For i = 1 To MaxPipeIndex
                Dim Pipe As CPipe = PipeObj(i)
                Dim Fields As List(Of String) = ObjectPairs(Pipe, Nothing)
                Fields.Add("Upstream=" & Pipe.UpstreamJctLabel)
                Fields.Add("Downstream=" & Pipe.DownstreamJctLabel)
                Fields.Add("IDFeet=" & FileNumber(Pipe.IDFeet(diaChangeEnum.diaInput)))
                Fields.Add("DuctWidthFeet=" & FileNumber(Pipe.DuctWidthFeet(diaChangeEnum.diaInput)))
                Fields.Add("DuctHeightFeet=" & FileNumber(Pipe.DuctHeightFeet(diaChangeEnum.diaInput)))
                Fields.Add("RoughnessFeet=" & FileNumber(Pipe.eps(diaChangeEnum.diaInput)))
                Fields.Add("Roughness=" & FileNumber(Pipe.RoughnessSelect(diaChangeEnum.diaInput)))
                Fields.Add("RoughnessUnits=" & FileNumber(Pipe.RoughnessUnitsSelect(diaChangeEnum.diaInput)))
                Fields.Add("DesignFactor=" & FileNumber(Pipe.DesignFactor(diaChangeEnum.diaInput)))
                PrintLine(FileNum, "Pipe " & i & " = " & String.Join(ControlChars.Tab, Fields))
            Next

            WkspGroups.SaveAllGroups(FileNum)
            PrintLine(FileNum, " ")
            SizingDesignRequirementsUC.WriteDesignRequirements(FileNum, 1, PipeConstraints.NumConstraintSets)
            FileClose(FileNum)
        Catch ex As Exception
            FileClose(FileNum)
            Return ex.Message
        End Try
        Return ""
    End Function

    ''' <summary>The text WriteModelFile writes for the model in the workspace.</summary>
    Public Function ModelFileText() As String
        Dim FileName As String = IO.Path.GetTempFileName()
        Dim Text As String = WriteModelFile(FileName) & IO.File.ReadAllText(FileName)
        IO.File.Delete(FileName)
        Return Text
    End Function

    ''' <summary>
    ''' Saves the model to ProjectDir\ProjectName (Quiet: errors are not shown). Demo options 1
    ''' and 3 save nothing.
    ''' </summary>
    Public Sub SaveBuildFile(ByVal FileNum As Integer, ByVal Mode As Integer, ByVal Quiet As Boolean)
        Dim ErrorText As String
        If DemoType = 1 Or DemoType = 3 Then Exit Sub
        ErrorText = WriteModelFile(IO.Path.Combine(ProjectDir, ProjectName))
        If ErrorText = "" Then
            ModelSavedFlag = True
        ElseIf Not Quiet Then
            MsgBox("The model could not be saved:" & vbCrLf & vbCrLf & ErrorText, MsgBoxStyle.Exclamation, AFTAppName)
        End If
    End Sub

    ''' <summary>
    ''' Demo options 1 and 3 save no models: says so and returns False.
    ''' </summary>
    Private Function DemoAllowsSave() As Boolean
        If DemoType <> 1 And DemoType <> 3 Then Return True
        MsgBox("Demo Option " & DemoType & " does not save models.", MsgBoxStyle.Information, AFTAppName)
        Return False
    End Function

    ''' <summary>
    ''' File, Save: saves the model under its name (an untitled model asks for one). SaveFlag
    ''' tells whether it was saved.
    ''' </summary>
    Public Sub SaveProjectDialog(ByRef SaveFlag As Boolean)
        Dim Cancelled As Boolean
        SaveFlag = False
        If Not DemoAllowsSave() Then Exit Sub
        If ToUpperAFT(Trim(ProjectName)) = "UNTITLED" Then
            SaveProjectAsDialog(Cancelled)
            SaveFlag = Not Cancelled
            Exit Sub
        End If
        SaveBuildFile(0, 0, False)
        SaveFlag = ModelSavedFlag
    End Sub

    ''' <summary>
    ''' File, Save As...: asks for a file name and saves the model there; the model takes that
    ''' name. Cancelled is True when nothing was saved.
    ''' </summary>
    Public Sub SaveProjectAsDialog(ByRef Cancelled As Boolean)
        Cancelled = True
        If Not DemoAllowsSave() Then Exit Sub
        With FORMMDI.CMDialogSave
            .Title = "Save Model As"
            .Filter = "Model Files (*." & ModelFileExtension & ")|*." & ModelFileExtension & "|All Files (*.*)|*.*"
            .FilterIndex = 1
            .DefaultExt = ModelFileExtension
            .OverwritePrompt = True
            .InitialDirectory = ProjectDir
            .FileName = If(ToUpperAFT(Trim(ProjectName)) = "UNTITLED", "", ProjectName)
            If .ShowDialog(FORMMDI) <> DialogResult.OK Then Exit Sub
            Dim ErrorText As String = WriteModelFile(.FileName)
            If ErrorText <> "" Then
                MsgBox("The model could not be saved:" & vbCrLf & vbCrLf & ErrorText, MsgBoxStyle.Exclamation, AFTAppName)
                Exit Sub
            End If
            ProjectDir = IO.Path.GetDirectoryName(IO.Path.GetFullPath(.FileName))
            ProjectName = IO.Path.GetFileName(.FileName)
            ProjectPathName = IO.Path.GetFullPath(.FileName)
        End With
        ModelSavedFlag = True
        FORMMDI.Text = AFTAppName & " - Demo Option " & DemoType & " - " & ProjectName
        Cancelled = False
    End Sub

End Module
