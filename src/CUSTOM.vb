''' <summary>
''' Custom components read from engineering databases. A database file starts with its title line;
''' its compressors/fans follow the heading [CUSTOM COMPRESSOR/FAN] (CJctCommon.GetCustomHeader(17)),
''' one line a compressor/fan and one line under it for each of its configurations, each line a
''' list of tab-separated Key=Value fields:
'''   Compressor = Name=...  FlowType=0 (volumetric) or 1 (mass)  FlowUnits=...  PressureType=1  PressureUnits=...
'''   Configuration = RPM=...  ImpellerDia=...  ImpellerDiaUnits=...  MaxFlow=...  Pressure=c0,c1,...  Efficiency=c0,c1,...
''' Pressure and Efficiency (percent) are polynomials in the flow; a configuration may give its
''' curves as points instead: Data=flow pressure efficiency;flow pressure efficiency;...
''' </summary>
Public Module CUSTOM

    ''' <summary>The title of a database: its file's first line ("" when the file is missing).</summary>
    Public Function GetDBName(ByVal FileName As String, ByVal ShowMessage As Boolean) As String
        If Not FileExists(FileName) Then
            If ShowMessage Then MsgBox("The database file " & FileName & " was not found.", MsgBoxStyle.Exclamation, AFTAppName)
            Return ""
        End If
        Using Reader As New IO.StreamReader(FileName)
            Return If(Reader.ReadLine(), "").Trim
        End Using
    End Function

    ''' <summary>
    ''' Reads the entries of the custom section the open file FileNum stands at (just past its
    ''' heading) up to the next heading, and adds each as a CCustomJct of junction type JctType from
    ''' database DBSourceNum to TempPump (from 1; NumTempPumps counts them).
    ''' </summary>
    Public Sub ReadCustCompTypeFromFile(ByVal FileNum As Integer, ByVal DBSourceNum As Integer, ByVal JctType As Integer, ByRef TempPump() As CCustomJct, ByRef NumTempPumps As Integer)
        Dim Entry As CCustomJct = Nothing
        Do While Not EOF(FileNum)
            Dim Line As String = LineInput(FileNum).Trim
            If Line.StartsWith("[") Then Exit Do
            Dim eq As Integer = Line.IndexOf("="c)
            If eq < 0 Then Continue Do
            Dim Fields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each Field As String In Line.Substring(eq + 1).Split(ControlChars.Tab)
                Dim f As Integer = Field.IndexOf("="c)
                If f > 0 Then Fields(Field.Substring(0, f).Trim) = Field.Substring(f + 1).Trim
            Next
            Select Case Line.Substring(0, eq).Trim.ToUpperInvariant
                Case "COMPRESSOR"
                    Entry = New CCustomJct With {.JctType = JctType, .DBSourceNum = DBSourceNum}
                    Entry.InitializeJctType(JctType)
                    Entry.CustomName = Value(Fields, "Name", "")
                    With Entry.InternalJctObj
                        .PumpType = CInt(Val(Value(Fields, "PumpType", "0")))
                        .FlowType = CInt(Val(Value(Fields, "FlowType", "0")))
                        .FlowUnits = Value(Fields, "FlowUnits", "")
                        .PressureType = CInt(Val(Value(Fields, "PressureType", "1")))
                        .PressureUnits = Value(Fields, "PressureUnits", "")
                        .ClearConfigs()
                    End With
                    NumTempPumps += 1
                    ReDim Preserve TempPump(NumTempPumps)
                    TempPump(NumTempPumps) = Entry
                Case "CONFIGURATION"
                    If Entry Is Nothing Then Continue Do
                    ReadConfiguration(Entry, Fields)
            End Select
        Loop
    End Sub

    Private Function Value(ByVal Fields As Dictionary(Of String, String), ByVal Key As String, ByVal DefaultValue As String) As String
        If Fields.ContainsKey(Key) Then Return Fields(Key)
        Return DefaultValue
    End Function

    Private Sub ReadConfiguration(ByVal Entry As CCustomJct, ByVal Fields As Dictionary(Of String, String))
        With Entry.InternalJctObj
            .AddPumpConfig()
            Dim n As Integer = .NumConfigs
            If .CurrentConfig = 0 Then .CurrentConfig = 1
            With .PumpConfig(n)
                .RPM = CSng(Val(Value(Fields, "RPM", "-1")))
                .ImpellerDia = CSng(Val(Value(Fields, "ImpellerDia", "-1")))
                .ImpellerDiaUnits = Value(Fields, "ImpellerDiaUnits", "")
                .MaxGraphX = CSng(Val(Value(Fields, "MaxFlow", "0")))
                If Fields.ContainsKey("Pressure") Then
                    .CurveFitType = CurveFitTypeEnum.PumpCurveFitPolynomial
                    .NumCurveFitConsts = ReadConstants(Fields("Pressure"), .CurveFitConstant)
                End If
                If Fields.ContainsKey("Efficiency") Then
                    .EffCurveFitType = CurveFitTypeEnum.PumpCurveFitPolynomial
                    .NumEffCurveFitConsts = ReadConstants(Fields("Efficiency"), .EffCurveFitConstant)
                    .EfficiencyDataExists = True
                End If
                If Fields.ContainsKey("Data") Then
                    .CurveFitType = CurveFitTypeEnum.PumpCurveFitRawData
                    .EffCurveFitType = CurveFitTypeEnum.PumpCurveFitRawData
                    Entry.SetUpCustomData(0, "")
                    Dim Points As CRawDataSet = Entry(n)
                    Points.XUnits = Entry.InternalJctObj.FlowUnits
                    Points.YUnits(1) = Entry.InternalJctObj.PressureUnits
                    Points.YUnits(3) = "Percent"
                    For Each Point As String In Fields("Data").Split(";"c)
                        Dim v() As String = Point.Trim.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                        If v.Length >= 2 Then Points.AddXYData(Val(v(0)), Val(v(1)), 1)
                        If v.Length >= 3 Then Points.AddXYData(Val(v(0)), Val(v(2)), 3)
                    Next
                    .MaxGraphX = CSng(Points.GetMaxXValue)
                End If
            End With
        End With
    End Sub

    ''' <summary>Reads up to five comma-separated polynomial constants; returns how many were given.</summary>
    Private Function ReadConstants(ByVal Text As String, ByVal Constants() As Double) As Integer
        Dim v() As String = Text.Split(","c)
        Dim n As Integer = Math.Min(v.Length, UBound(Constants) + 1)
        For i As Integer = 0 To UBound(Constants)
            Constants(i) = If(i < n, Val(v(i)), 0.0#)
        Next
        Return n
    End Function

End Module
