''' <summary>
''' String helpers shared by the whole program.
''' </summary>
Module CommonStrings

    ''' <summary>
    ''' Upper case that does not depend on the user's culture, so keywords read from files compare the
    ''' same everywhere.
    ''' </summary>
    Public Function ToUpperAFT(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return s.ToUpperInvariant()
    End Function

    ''' <summary>
    ''' A number or other value as text, without surrounding spaces.
    ''' </summary>
    Public Function ToSTR(ByVal Value As Object) As String
        If Value Is Nothing Then Return ""
        Return CStr(Value).Trim
    End Function

    ''' <summary>
    ''' Replaces every Find in Source by ReplaceWith; MatchCase False ignores case.
    ''' </summary>
    Public Function ReplaceStringWithString(ByVal Source As String, ByVal Find As String, ByVal ReplaceWith As String, ByVal MatchCase As Boolean) As String
        If Source Is Nothing OrElse Find = "" Then Return Source
        Return Strings.Replace(Source, Find, ReplaceWith, 1, -1, If(MatchCase, CompareMethod.Binary, CompareMethod.Text))
    End Function

    ''' <summary>Text in parentheses, after a space unless LeadingSpace is False.</summary>
    Public Function AddParen(ByVal Text As String, Optional ByVal LeadingSpace As Boolean = True) As String
        Return If(LeadingSpace, " ", "") & "(" & Text & ")"
    End Function

    ''' <summary>Text in square brackets, after a space unless LeadingSpace is False.</summary>
    Public Function AddBrackets(ByVal Text As String, Optional ByVal LeadingSpace As Boolean = True) As String
        Return If(LeadingSpace, " ", "") & "[" & Text & "]"
    End Function

    ''' <summary>A number in the plain general format (up to six significant figures).</summary>
    Public Function FormatStandard(ByVal Value As Double, Optional ByVal Significant As Boolean = True) As String
        Return Value.ToString(If(Significant, "G6", "G"), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The text without its first Count characters ("i12" and 1 give "12").</summary>
    Public Function RightX(ByVal Text As Object, ByVal Count As Integer) As String
        Dim s As String = If(Text Is Nothing, "", CStr(Text))
        If Count >= s.Length Then Return ""
        Return s.Substring(Math.Max(0, Count))
    End Function

    ''' <summary>True when a unit text is given (not blank).</summary>
    Public Function UnitsExist(ByVal Units As String) As Boolean
        Return Not EmptyString(Units)
    End Function

    Public Function EmptyString(ByVal Text As String) As Boolean
        Return Text Is Nothing OrElse Text.Trim = ""
    End Function

    ''' <summary>Position (from 1) of the Nth occurrence of Character in Text; 0 if there is none.</summary>
    Public Function GetPosOfNthCharacter(ByVal Text As String, ByVal Character As String, ByVal N As Integer) As Integer
        Dim pos As Integer = 0
        For i As Integer = 1 To N
            pos = InStr(pos + 1, Text, Character, CompareMethod.Binary)
            If pos = 0 Then Return 0
        Next
        Return pos
    End Function

    ' A name written into a comma-separated record has its commas replaced by FluidCommaMark, and
    ' gets them back when read.
    Private Const FluidCommaMark As String = "¦"

    Public Function RemoveFluidComma(ByVal Text As String) As String
        If Text Is Nothing Then Return ""
        Return Text.Replace(",", FluidCommaMark)
    End Function

    Public Function AddFluidComma(ByVal Text As String, Optional ByVal Flag As Boolean = False) As String
        If Text Is Nothing Then Return ""
        Return Text.Replace(FluidCommaMark, ",")
    End Function

    ''' <summary>The text with its line breaks turned into spaces.</summary>
    Public Function Non_vbCrLf_String(ByVal Text As String) As String
        If Text Is Nothing Then Return ""
        Return Text.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

    ''' <summary>The text without a closing parenthesised part ("Water (liquid)" gives "Water").</summary>
    Public Function RemoveEndParentheticalString(ByVal Text As String) As String
        If Text Is Nothing Then Return ""
        Dim s As String = Text.TrimEnd
        If s.EndsWith(")") Then
            Dim open As Integer = s.LastIndexOf("(")
            If open >= 0 Then Return s.Substring(0, open).TrimEnd
        End If
        Return Text
    End Function

    ''' <summary>An output name without its averaging word ("Avg. Temperature" gives "Temperature").</summary>
    Public Function StripAvg(ByVal Text As String) As String
        If Text Is Nothing Then Return ""
        Dim s As String = Text
        For Each word As String In {"Average ", "Avg. ", "Avg "}
            s = ReplaceStringWithString(s, word, "", False)
        Next
        Return s.Trim
    End Function

    ''' <summary>The text with every occurrence of Character removed.</summary>
    Public Function StripCharacter(ByVal Text As String, ByVal Character As String) As String
        If Text Is Nothing Then Return ""
        If String.IsNullOrEmpty(Character) Then Return Text
        Return Text.Replace(Character, "")
    End Function

    ''' <summary>Splits a text at the space nearest its middle; Line2 is empty when there is no space.</summary>
    Public Sub SplitTextInTwo(ByVal Text As String, ByRef Line1 As String, ByRef Line2 As String)
        Dim s As String = If(Text, "").Trim
        Dim best As Integer = -1
        For i As Integer = 0 To s.Length - 1
            If s(i) = " "c AndAlso (best < 0 OrElse Math.Abs(i - s.Length \ 2) < Math.Abs(best - s.Length \ 2)) Then best = i
        Next
        If best < 0 Then
            Line1 = s
            Line2 = ""
        Else
            Line1 = s.Substring(0, best).TrimEnd
            Line2 = s.Substring(best + 1).TrimStart
        End If
    End Sub

End Module
