Imports System.Windows.Forms

''' <summary>
''' Suggested compressors/fans: the window opened through its command for a solved compressor and
''' driven as a user drives it, searching the shipped database (CompressorsFans.dat).
''' </summary>
Public Class PumpSuggestTests

    ' The basis: 1000 ft3/min of air (0.075 lbm/ft3) raised 4 inches of water.
    Private Const Density As Double = 0.075
    Private Shared ReadOnly RisePsid As Double = 4 * 249.08891 / 6894.757293168

    ''' <summary>
    ''' A solved model under demo option 2: J1 - P1 - compressor J2 ("Fan") - P2 - J3, with the
    ''' results the solver leaves in the pipes.
    ''' </summary>
    Private Shared Sub SolvedCompressorModel()
        TestProgram.SetUp(2)
        ReDim Preserve JctObj(3)
        ReDim Preserve PipeObj(2)
        MaxJctIndex = 3
        MaxPipeIndex = 2
        For j As Integer = 1 To 3
            JctObj(j) = New CJctCommon With {.Number = j, .JctType = If(j = 2, 17, 2)}
        Next
        JctObj(2).Name = "Fan"
        JctObj(2).NumberOfPipes = 2
        JctObj(2).PipeIndexSigned(1) = 1
        JctObj(2).PipeIndexSigned(2) = -2
        PipeObj(1) = New CPipe With {.Number = 1, .UpstreamJctIndex = 1, .DownstreamJctIndex = 2, .OutputFlowPipe = 1000 / 60 * Density}
        PipeObj(1).OutputPressureStag(2) = 14.7
        PipeObj(1).OutputRhoStatic(2) = Density
        PipeObj(2) = New CPipe With {.Number = 2, .UpstreamJctIndex = 2, .DownstreamJctIndex = 3, .OutputFlowPipe = 1000 / 60 * Density}
        PipeObj(2).OutputPressureStag(1) = 14.7 + RisePsid
        COMPDATA.OutputData.IsThereOutput = True
        With COMPDATA.ParameterData
            .PreferredUnits(4) = "ft3/min"
            .PreferredUnits(5) = "lbm/min"
            .PreferredUnits(11) = "inches H2O"
        End With
    End Sub

    ''' <summary>
    ''' Runs the suggestion command; Drive works in the window once it is loaded (then it is closed).
    ''' Other modal windows it opens meanwhile go to Answer. Errors are handed back.
    ''' </summary>
    Private Shared Sub Suggest(ByVal Drive As Action(Of PumpSuggestForm), Optional ByVal Answer As Action(Of Form) = Nothing)
        Assert.Equal("", TestProgram.Run(
            Sub()
                Dim Failure As Exception = Nothing
                Dim Driven As Boolean
                Dim DriveTimer As New Windows.Forms.Timer With {.Interval = 100}
                Dim AnswerTimer As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler DriveTimer.Tick,
                    Sub()
                        Dim Form As PumpSuggestForm = Application.OpenForms.OfType(Of PumpSuggestForm).FirstOrDefault
                        ' Loading lets messages through (DoEvents); the grid gets its header once it is done.
                        If Form Is Nothing OrElse Not Form.Visible OrElse Driven OrElse Form.GRD_Pumps.get_TextMatrix(0, 1) = "" Then Exit Sub
                        Driven = True
                        DriveTimer.Stop()
                        Try
                            Drive(Form)
                        Catch ex As Exception
                            Failure = ex
                        End Try
                        Form.Close()
                    End Sub
                AddHandler AnswerTimer.Tick,
                    Sub()
                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                            If f.Visible AndAlso f.Modal AndAlso TypeOf f IsNot PumpSuggestForm AndAlso Answer IsNot Nothing Then Answer(f)
                        Next
                    End Sub
                SolvedCompressorModel()
                DriveTimer.Start()
                AnswerTimer.Start()
                FORMMDI.tb_Analysis_SuggestCompressors.PerformClick()
                DriveTimer.Stop()
                AnswerTimer.Stop()
                If Failure IsNot Nothing Then Throw New Exception("In the suggestion window", Failure)
            End Sub, False))
    End Sub

    ''' <summary>Types FileName into a file dialog and presses its Save/Open button.</summary>
    Private Shared Sub ChooseFile(ByVal Dialog As Form, ByVal FileName As String)
        Dim Caption As Label = Dialog.Controls.OfType(Of Label).First(Function(l) l.Text = "File name:")
        Dialog.Controls.OfType(Of ComboBox).OrderBy(Function(c) Math.Abs(c.Top - Caption.Top)).First.Text = FileName
        Dialog.Controls.OfType(Of Button).First(Function(x) x.Text = "Save" Or x.Text = "Open").PerformClick()
    End Sub

    Private Shared Function Names(ByVal Form As PumpSuggestForm) As String()
        Return Enumerable.Range(1, Form.GRD_Pumps.Rows - 1).Select(Function(r) CStr(Form.GRD_Pumps.TextMatrix(r, 1))).ToArray
    End Function

    Private Shared Function Cell(ByVal Form As PumpSuggestForm, ByVal Name As String, ByVal Col As Integer) As Double
        Dim r As Integer = Array.IndexOf(Names(Form), Name) + 1
        Return Val(Form.GRD_Pumps.TextMatrix(r, Col))
    End Function

    <Fact>
    Public Sub SearchFindsTheDatabaseCompressorsThatMeetTheOperatingPointInTheChosenOrder()
        Dim ByRise, ByBEP, Alphabetical, WithoutBEP As String() : ByRise = Nothing : ByBEP = Nothing : Alphabetical = Nothing : WithoutBEP = Nothing
        Dim RiseCF12, RiseRB75, PercentBEPCF12 As Double
        Suggest(
            Sub(Form)
                Assert.Equal("J2 Fan", Form.CMB_BasisPump.Text)
                ' Found when the window opens, by operating point proximity: rise 100 to 125 %
                ' of the basis, basis flow 70 to 110 % of the best efficiency flow.
                ByRise = Names(Form)
                RiseCF12 = Cell(Form, "Centrifugal Fan CF-12", 4)
                RiseRB75 = Cell(Form, "Ring Blower RB-75", 4)
                PercentBEPCF12 = Cell(Form, "Centrifugal Fan CF-12", 7)
                Form.OPT_Sort_BEPProximity.Checked = True
                ByBEP = Names(Form)
                Form.OPT_Sort_Alphabetically.Checked = True
                Alphabetical = Names(Form)
                ' (A click sets CheckState; under Mono setting Checked does not raise CheckStateChanged.)
                Form.CHK_BEP.CheckState = CheckState.Unchecked
                Form.BTN_Search.PerformClick()
                WithoutBEP = Names(Form)
            End Sub)
        ' Rise / basis rise, at most 1: CF-14 4.8/4 -> 0.833, RB-75 (mass flow curve)
        ' 0.1606 psid / 0.1445 -> 0.900, RB-4 (data points) 4.4/4 -> 0.909, CF-12 4.2/4 -> 0.952.
        Assert.Equal({"Centrifugal Fan CF-14", "Ring Blower RB-75", "Radial Blower RB-4", "Centrifugal Fan CF-12"}, ByRise)
        ' Basis flow / best efficiency flow: RB-4 1000/1300, RB-75 75/80 lbm/min, CF-12 1000/1050, CF-14 1000/1000.
        Assert.Equal({"Radial Blower RB-4", "Ring Blower RB-75", "Centrifugal Fan CF-12", "Centrifugal Fan CF-14"}, ByBEP)
        Assert.Equal({"Centrifugal Fan CF-12", "Centrifugal Fan CF-14", "Radial Blower RB-4", "Ring Blower RB-75"}, Alphabetical)
        ' Without the BEP band RB-6 (best efficiency at 600 ft3/min) joins; CF-15 (6 in.) and
        ' AX-20 (2 in.) and CF-12 at 1150 RPM (0.68 in.) stay out on their rise.
        Assert.Equal({"Centrifugal Fan CF-12", "Centrifugal Fan CF-14", "Radial Blower RB-4", "Radial Blower RB-6", "Ring Blower RB-75"}, WithoutBEP)
        ' The rise column is in the preferred pressure difference units.
        Assert.Equal(4.2, RiseCF12, 2)
        Assert.Equal(0.160625 * 6894.757293168 / 249.08891, RiseRB75, 2)
        Assert.Equal(100 * 1000 / 1050, PercentBEPCF12, 0)
    End Sub

    <Fact>
    Public Sub CopyAndSaveWriteTheListWithTheBasisAndTheCriteria()
        Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "suggested-compressors.txt")
        IO.File.Delete(FileName)
        Dim Copied As String = Nothing
        Suggest(
            Sub(Form)
                Form.OPT_Sort_Alphabetically.Checked = True
                Form.BTN_Copy.PerformClick()
                Copied = Clipboard.GetText()
                Form.BTN_File.PerformClick()
            End Sub,
            Sub(Dialog) ChooseFile(Dialog, FileName))
        Dim Saved() As String = IO.File.ReadAllLines(FileName)
        Dim Lines() As String = Copied.Split({vbCrLf}, StringSplitOptions.None)
        ' The same list, tab-separated on the clipboard and comma-separated in the file.
        Assert.Equal(Lines.Select(Function(l) l.Replace(vbTab, ",")).ToArray, Saved.Take(Lines.Length).ToArray)
        Assert.Equal("Suggested Compressors/Fans", Lines(0))
        Assert.Contains("J2 Fan Operating Data:", Lines)
        Assert.Contains(vbTab & "Compressor/Fan Name" & vbTab & "RPM" & vbTab & "Impeller Diameter" & vbTab & "Pressure (inches H2O)", Copied)
        Dim Rows = Lines.SkipWhile(Function(l) Not l.Contains("Compressor/Fan Name")).Skip(1).Select(Function(l) l.Split(CChar(vbTab))).ToArray
        Assert.Equal({"Centrifugal Fan CF-12", "Centrifugal Fan CF-14", "Radial Blower RB-4", "Ring Blower RB-75"}, Rows.Select(Function(r) r(1)).ToArray)
        ' Each row ends with its database and file.
        Assert.Equal("COMPRESSORS AND FANS (SAMPLE DATABASE)", Rows(0)(8))
        Assert.EndsWith("CompressorsFans.dat", Rows(0)(9))
    End Sub

    <Fact>
    Public Sub AnOtherDatabaseFileIsSearchedAndOneWithoutSectionsIsRefused()
        Dim Folder As String = IO.Path.GetTempPath()
        Dim Invalid As String = IO.Path.Combine(Folder, "not-a-database.dat")
        IO.File.WriteAllText(Invalid, "A text file" & vbCrLf & "with no sections" & vbCrLf)
        Dim Valid As String = IO.Path.Combine(Folder, "fans-and-blowers.dat")
        Dim Lines() As String = IO.File.ReadAllLines(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(PumpSuggestForm).Assembly.Location), "CompressorsFans.dat"))
        Lines(0) = "Fans, blowers"
        IO.File.WriteAllLines(Valid, Lines)
        Dim Chosen As String = Invalid, Messages As Integer
        Dim TitleAfterInvalid As String = Nothing, RowsAfterInvalid As Integer, Title As String = Nothing, Database As String = Nothing
        Dim Found() As String = Nothing
        Suggest(
            Sub(Form)
                Form.OPT_SourceDBType_Other.Checked = True
                Form.BTN_SelectSourceDB.PerformClick()
                TitleAfterInvalid = Form.LBL_SourceDBTitle.Text
                RowsAfterInvalid = Form.GRD_Pumps.Rows
                Chosen = Valid
                Form.BTN_SelectSourceDB.PerformClick()
                Title = Form.LBL_SourceDBTitle.Text
                Form.BTN_Search.PerformClick()
                Found = Names(Form)
                Database = Form.LBL_Database.Text
            End Sub,
            Sub(Dialog)
                If Dialog.Controls.OfType(Of Label).Any(Function(l) l.Text = "File name:") Then
                    ChooseFile(Dialog, Chosen)
                Else
                    Messages += 1
                    Dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                End If
            End Sub)
        Assert.Equal(1, Messages)
        Assert.Equal("", TitleAfterInvalid)
        Assert.Equal(1, RowsAfterInvalid)
        Assert.Equal("Fans, blowers", Title)
        Assert.Equal({"Centrifugal Fan CF-14", "Ring Blower RB-75", "Radial Blower RB-4", "Centrifugal Fan CF-12"}, Found)
        Assert.Equal("Database: Fans, blowers", Database)
    End Sub

    <Fact>
    Public Sub TheCompressorExampleOpenedAndSolvedGetsSuggestions()
        ' As a user does it under demo option 3: open the example, run it, suggest compressors/fans
        Dim Basis As String = Nothing, Found() As String = Nothing
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(3)
                Assert.True(READMOD.OpenModelFile(TestProgram.Example("Fan Between Two Tanks")))
                SolveMod.StartSolver()
                Dim Look As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler Look.Tick,
                    Sub()
                        Dim Form As PumpSuggestForm = Application.OpenForms.OfType(Of PumpSuggestForm).FirstOrDefault
                        If Form Is Nothing OrElse Not Form.Visible OrElse Form.GRD_Pumps.get_TextMatrix(0, 1) = "" Then Exit Sub
                        Look.Stop()
                        Basis = Form.CMB_BasisPump.Text
                        Found = Names(Form)
                        Form.Close()
                    End Sub
                Look.Start()
                FORMMDI.tb_Analysis_SuggestCompressors.PerformClick()
                ' The compressor's data (type data, configuration and curves) survive a save and open
                Dim Saved As String = IO.Path.GetTempFileName(), Text As String = WRITEMOD.ModelFileText()
                Assert.Equal("", WRITEMOD.WriteModelFile(Saved))
                Assert.True(READMOD.ReadModelFile(Saved, ""))
                Assert.Equal(Text, WRITEMOD.ModelFileText())
                Assert.Contains("Config1.CurveFitConstant=6.2;0;-2E-06;0;0", Text)
            End Sub))
        Assert.Equal(SolverErrorEnum.NO_ERRORS, SolverError)
        ' The fan delivers about 1060 ft3/min against 4 inches of water
        Assert.Equal("J2 Fan", Basis)
        Assert.Equal({"Centrifugal Fan CF-14", "Ring Blower RB-75", "Radial Blower RB-4", "Centrifugal Fan CF-12"}, Found)
    End Sub

End Class
