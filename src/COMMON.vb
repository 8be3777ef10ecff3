Imports System.Globalization

''' <summary>
''' Start-up settings and messages shared by the whole program.
''' </summary>
Public Module COMMON

    ''' <summary>The routines entered, innermost last, for error reports.</summary>
    Public CallTree As New List(Of String)

    ''' <summary>
    ''' Numbers in files and boxes use a point as decimal separator whatever the user's region.
    ''' </summary>
    Public Sub SetRegionalSettings()
        Dim culture As CultureInfo = CType(CultureInfo.CurrentCulture.Clone, CultureInfo)
        culture.NumberFormat = CultureInfo.InvariantCulture.NumberFormat
        Threading.Thread.CurrentThread.CurrentCulture = culture
    End Sub

    Public Sub InitializeCallTree()
        CallTree.Clear()
    End Sub

    ''' <summary>
    ''' Shows a message box; Style is a MsgBoxStyle value. HelpID -1 means no help topic.
    ''' </summary>
    Public Function ShowMessage(ByVal Text As String, ByVal Style As Integer, ByVal HelpID As Integer) As MsgBoxResult
        Return MsgBox(Text, CType(Style, MsgBoxStyle), AFTAppName)
    End Function

    ' Special output flags ------------------------------------------------------------------------
    ' Results that are not numbers (not applicable, not calculated, no data, ...) travel through
    ' the output arrays as large negative marker values, one per flag index. Every marker lies at
    ' or below the threshold GetSpecialOutputFlags(x, True); values above it are real results.
    ' The markers are whole multiples of 2^100, so they survive a trip through Single.

    ''' <summary>Index whose flag is the threshold itself (GetSpecialOutputFlags(SPECIALFLAG_VALUE, True)).</summary>
    Public Const SPECIALFLAG_VALUE As Integer = -1
    ''' <summary>Marker of a property that is not modelled (e.g. thermal values without heat transfer).</summary>
    Public Const SPECIALFLAG_ZEROCODE As Integer = -2
    ''' <summary>Marker shown as text in place of a number that cannot be formed.</summary>
    Public Const SPECIALFLAG_TEXT As Integer = -3
    ''' <summary>Marker of a result that has no number (isolated pipes).</summary>
    Public Const OUTNONUM As Integer = -4
    ''' <summary>Index of the threshold: values above GetSpecialOutputFlags(OUTMISVAL) are results.</summary>
    Public Const OUTMISVAL As Integer = SPECIALFLAG_VALUE

    Private Const SPECIALFLAG_UNIT As Double = 1.2676506002282294E+30     ' 2^100
    Private Const SPECIALFLAG_THRESHOLD As Double = -1.1805916207174113E+21 ' -2^70
    Private SpecialFlagValues As New Dictionary(Of Integer, Double)

    Private Function SpecialFlagMarker(ByVal Index As Integer) As Double
        Return -If(Index >= 0, Index + 10, Math.Max(1, Index + 10)) * SPECIALFLAG_UNIT
    End Function

    ''' <summary>
    ''' The marker of flag Index; with Threshold the value at or below which every marker lies.
    ''' </summary>
    Public Function GetSpecialOutputFlags(ByVal Index As Integer, Optional ByVal Threshold As Boolean = False) As Double
        If Threshold OrElse Index = SPECIALFLAG_VALUE Then Return SPECIALFLAG_THRESHOLD
        Dim value As Double
        If SpecialFlagValues.TryGetValue(Index, value) Then Return value
        Return SpecialFlagMarker(Index)
    End Function

    ''' <summary>Sets the value flag Index returns (callers restore a value they read before).</summary>
    Public Sub SetSpecialOutputFlags(ByVal Index As Integer, ByVal Value As Double)
        SpecialFlagValues(Index) = Value
    End Sub

    ''' <summary>The text shown in place of a special output flag.</summary>
    Public Function GetSpecialOutputText(ByVal Value As Double) As String
        Dim index As Double = -Value / SPECIALFLAG_UNIT
        Dim text As String = "N/A"
        If Value <= SPECIALFLAG_THRESHOLD AndAlso Math.Abs(index - Math.Round(index)) < 0.000001 Then
            Select Case CInt(Math.Round(index)) - 10
                Case 2 : text = "Not Calculated"
                Case 4 : text = "Not Available"
                Case OUTNONUM : text = "No Solution"
            End Select
        End If
        Return LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, text)
    End Function

    ''' <summary>The not-applicable text.</summary>
    Public Function GetSpecialOutputTextNA() As String
        Return LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "N/A")
    End Function

    ' Time ------------------------------------------------------------------------------------------

    ''' <summary>
    ''' A time in seconds as text. HMS gives hh:mm:ss.xxx (with Days dd-hh:mm:ss.xxx); otherwise
    ''' seconds alone when MaxTime is given (transient times) or under a minute, else minutes and
    ''' seconds spelled out (run times). Decimals -1 chooses them.
    ''' </summary>
    Public Function TimeDisplay(ByVal Seconds As Double, Optional ByVal HMS As Boolean = False, Optional ByVal Days As Boolean = False,
                                Optional ByVal Decimals As Integer = -1, Optional ByVal MaxTime As Double = -1) As String
        Dim ic As CultureInfo = CultureInfo.InvariantCulture
        If Decimals < 0 Then Decimals = If(MaxTime >= 0, 3, 2)
        Dim fraction As String = If(Decimals > 0, "." & New String("0"c, Decimals), "")
        Dim t As Double = Math.Abs(Seconds)
        Dim sign As String = If(Seconds < 0, "-", "")
        Dim dd As Long = If(HMS AndAlso Days, CLng(Math.Floor(t / 86400)), 0)
        t -= dd * 86400
        Dim hh As Long = CLng(Math.Floor(t / 3600))
        Dim mm As Long = CLng(Math.Floor((t - hh * 3600) / 60))
        Dim ss As Double = t - hh * 3600 - mm * 60
        If HMS Then
            Return sign & If(Days, dd.ToString("00", ic) & "-", "") & hh.ToString("00", ic) & ":" & mm.ToString("00", ic) & ":" & ss.ToString("00" & fraction, ic)
        End If
        Dim secText As String = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "sec")
        If MaxTime >= 0 OrElse t < 60 Then Return sign & t.ToString("0" & fraction, ic) & secText
        Return sign & If(hh > 0, hh & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "hr") & " ", "") &
            mm & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "min") & " " & ss.ToString("0" & fraction, ic) & secText
    End Function

    ''' <summary>An elapsed run time as text.</summary>
    Public Function TimeElapsedDisplay(ByVal Seconds As Double) As String
        Return TimeDisplay(Seconds, False, False, 2, -1)
    End Function

    ' Errors ----------------------------------------------------------------------------------------

    ''' <summary>Tells the user of the error in Err and logs it.</summary>
    Public Sub DisplayError()
        If Err.Number = 0 Then Exit Sub
        HandleError(True, If(CallTree.Count > 0, CallTree(CallTree.Count - 1), ""), Err.Number, Err.Description, Err.Source)
    End Sub

    ''' <summary>Logs an error of a routine and, with Show, tells the user.</summary>
    Public Sub HandleError(ByVal Show As Boolean, ByVal Routine As String, ByVal Number As Integer, ByVal Description As String, ByVal Source As String)
        Dim text As String = "Error " & Number & " in " & Routine & ": " & Description & If(String.IsNullOrEmpty(Source), "", " (" & Source & ")")
        CommonFiles.WriteLog(text)
        If Show Then ShowMessage(text, MsgBoxStyle.Exclamation, -1)
    End Sub

End Module
