Imports System.Globalization

''' <summary>
''' Number helpers shared by the whole program: safe conversions of text, comparisons,
''' interpolation, roots and the formatting of output numbers.
''' </summary>
Module CommonNumbers

    Public Function Sqrt(ByVal x As Double) As Double
        Return Math.Sqrt(x)
    End Function

    ''' <summary>
    ''' -1, 0 or 1 by the sign of x; with NeverZero 0 counts as positive (1 or -1 only).
    ''' </summary>
    Public Function Sign(ByVal x As Double, Optional ByVal NeverZero As Boolean = False) As Integer
        If x > 0 Then Return 1
        If x < 0 Then Return -1
        Return If(NeverZero, 1, 0)
    End Function

    Public Function Maximum(ByVal a As Double, ByVal b As Double) As Double
        Return If(a >= b, a, b)
    End Function

    Public Function Minimum(ByVal a As Double, ByVal b As Double) As Double
        Return If(a <= b, a, b)
    End Function

    Public Function Avg_D(ByVal a As Double, ByVal b As Double) As Double
        Return 0.5 * (a + b)
    End Function

    Public Function Avg_S(ByVal a As Single, ByVal b As Single) As Single
        Return 0.5! * (a + b)
    End Function

    ' Text to number. Blank or unreadable text gives 0; a point is the decimal separator, a comma
    ' is taken as one too. The flags are accepted for the callers and change nothing.

    Private Function ParseNumber(ByVal Value As Object) As Double
        If Value Is Nothing OrElse IsDBNull(Value) Then Return 0
        If TypeOf Value Is Boolean Then Return If(CBool(Value), -1, 0)
        If Not TypeOf Value Is String Then
            Try
                Return Convert.ToDouble(Value, CultureInfo.InvariantCulture)
            Catch
                Return 0
            End Try
        End If
        Dim s As String = CStr(Value).Trim
        If s = "" Then Return 0
        Dim result As Double
        If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, result) Then Return result
        If Double.TryParse(s.Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, result) Then Return result
        Return Val(s.Replace(",", "."))
    End Function

    Public Function CDouble(ByVal Value As Object, Optional ByVal Flag1 As Boolean = False, Optional ByVal Flag2 As Boolean = False) As Double
        Return ParseNumber(Value)
    End Function

    Public Function CSingle(ByVal Value As Object, Optional ByVal Flag1 As Boolean = False, Optional ByVal Flag2 As Boolean = False) As Single
        Return CSng(ParseNumber(Value))
    End Function

    Public Function CInteger(ByVal Value As Object, Optional ByVal Flag1 As Boolean = False) As Integer
        Return NearInteger(ParseNumber(Value))
    End Function

    Public Function CLong(ByVal Value As Object, Optional ByVal Flag1 As Boolean = False) As Long
        Return NearLong(ParseNumber(Value))
    End Function

    ''' <summary>The nearest whole number (halves away from zero), kept within the Integer range.</summary>
    Public Function NearInteger(ByVal x As Double, Optional ByVal Flag1 As Boolean = False) As Integer
        If Double.IsNaN(x) Then Return 0
        Return CInt(Math.Max(Integer.MinValue, Math.Min(Integer.MaxValue, Math.Round(x, MidpointRounding.AwayFromZero))))
    End Function

    Public Function NearLong(ByVal x As Double, Optional ByVal Flag1 As Boolean = False) As Long
        If Double.IsNaN(x) Then Return 0
        Return CLng(Math.Max(Long.MinValue, Math.Min(Long.MaxValue, Math.Round(x, MidpointRounding.AwayFromZero))))
    End Function

    ''' <summary>
    ''' True when a and b are equal within the ratio Tolerance (the smaller over the larger
    ''' magnitude, same sign), or both are practically zero.
    ''' </summary>
    Public Function NearRealNumbers(ByVal a As Double, ByVal b As Double, Optional ByVal Tolerance As Double = 0.99999) As Boolean
        If a = b Then Return True
        Dim big As Double = Math.Max(Math.Abs(a), Math.Abs(b))
        If big < 1.0E-20 Then Return True
        If Math.Sign(a) <> Math.Sign(b) Then Return False
        Return Math.Min(Math.Abs(a), Math.Abs(b)) / big >= Tolerance
    End Function

    ''' <summary>True if a and b differ by more than the fraction Diff of the larger magnitude.</summary>
    Public Function ChangedAlotDouble(ByVal a As Double, ByVal b As Double, ByVal Diff As Double) As Boolean
        Return Math.Abs(a - b) > Diff * Math.Max(Math.Abs(a), Math.Abs(b))
    End Function

    ' Interpolation ------------------------------------------------------------------------------

    ''' <summary>Y at X on the line through (X1, Y1) and (X2, Y2); Y1 when X1 = X2.</summary>
    Public Function Interpolate_Y(ByVal X As Single, ByVal X1 As Single, ByVal X2 As Single, ByVal Y1 As Single, ByVal Y2 As Single) As Single
        Return CSng(Interpolate_Y_Double(X, X1, X2, Y1, Y2))
    End Function

    Public Function Interpolate_Y_Double(ByVal X As Double, ByVal X1 As Double, ByVal X2 As Double, ByVal Y1 As Double, ByVal Y2 As Double) As Double
        If X2 = X1 Then Return Y1
        Return Y1 + (X - X1) * (Y2 - Y1) / (X2 - X1)
    End Function

    ''' <summary>
    ''' The X at which Y is reached, from the three points (X1, Y1), (X2, Y2), (X3, Y3) by inverse
    ''' quadratic interpolation. (X1, Y1) and (X3, Y3) bracket Y; when the quadratic leaves the
    ''' bracket or cannot be formed, the line between them is used.
    ''' </summary>
    Public Function Interpolate_Quadratic(ByVal Y As Double, ByVal X1 As Double, ByVal Y2 As Double, ByVal Y3 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal X3 As Double) As Double
        Dim linear As Double = Interpolate_Y_Double(Y, Y1, Y3, X1, X3)
        If Y1 = Y2 OrElse Y2 = Y3 OrElse Y1 = Y3 Then Return linear
        Dim x As Double = X1 * (Y - Y2) * (Y - Y3) / ((Y1 - Y2) * (Y1 - Y3)) +
                          X2 * (Y - Y1) * (Y - Y3) / ((Y2 - Y1) * (Y2 - Y3)) +
                          X3 * (Y - Y1) * (Y - Y2) / ((Y3 - Y1) * (Y3 - Y2))
        If Double.IsNaN(x) OrElse x < Math.Min(X1, X3) OrElse x > Math.Max(X1, X3) Then Return linear
        Return x
    End Function

    ''' <summary>
    ''' Position of the first of Values(1..N) at or past X (at or below X when Descending); N when
    ''' none is. Callers interpolate between this entry and the one before it.
    ''' </summary>
    Public Function FindIndexJustAfterSingle(ByVal X As Single, ByVal Values() As Single, ByVal N As Integer, ByVal Descending As Boolean) As Integer
        For i As Integer = 1 To N
            If If(Descending, Values(i) <= X, Values(i) >= X) Then Return i
        Next
        Return N
    End Function

    Public Function FindIndexJustAfterInteger(ByVal X As Single, ByVal Values() As Integer, ByVal N As Integer, ByVal Descending As Boolean) As Integer
        For i As Integer = 1 To N
            If If(Descending, Values(i) <= X, Values(i) >= X) Then Return i
        Next
        Return N
    End Function

    ' Roots ---------------------------------------------------------------------------------------

    Private Function Polynomial(ByVal Coeffs As Object, ByVal Order As Integer, ByVal x As Double) As Double
        Dim sum As Double = 0
        For k As Integer = Order To 0 Step -1
            sum = sum * x + CDbl(Coeffs(k))
        Next
        Return sum
    End Function

    Private Function PolynomialSlope(ByVal Coeffs As Object, ByVal Order As Integer, ByVal x As Double) As Double
        Dim sum As Double = 0
        For k As Integer = Order To 1 Step -1
            sum = sum * x + k * CDbl(Coeffs(k))
        Next
        Return sum
    End Function

    ''' <summary>
    ''' A root of Coeffs(0) + Coeffs(1) x + ... + Coeffs(Order) x^Order, into Root. Quadratics are
    ''' solved exactly; higher orders by Newton's method from Guess. Positive asks for a positive
    ''' root (the larger when there are two), Negative for a negative one. Returns False, leaving
    ''' Root at Guess, when no such real root was found.
    ''' </summary>
    Public Function FindRoot(ByVal Coeffs As Object, ByVal Order As Integer, ByRef Root As Double, ByVal Guess As Double,
                             ByVal Positive As Boolean, ByVal Negative As Boolean, ByVal Flag As Boolean, ByVal Tolerance As Double) As Boolean
        Dim roots As New List(Of Double)
        Dim a As Double = If(Order >= 2, CDbl(Coeffs(2)), 0)
        Dim b As Double = If(Order >= 1, CDbl(Coeffs(1)), 0)
        Dim c As Double = CDbl(Coeffs(0))
        If Order <= 2 Then
            If a = 0 Then
                If b <> 0 Then roots.Add(-c / b)
            Else
                Dim disc As Double = b * b - 4 * a * c
                If disc >= 0 Then
                    roots.Add((-b + Math.Sqrt(disc)) / (2 * a))
                    roots.Add((-b - Math.Sqrt(disc)) / (2 * a))
                End If
            End If
        Else
            Dim x As Double = If(Guess = 0, 1.0, Guess)
            For iter As Integer = 1 To 200
                Dim slope As Double = PolynomialSlope(Coeffs, Order, x)
                If slope = 0 Then Exit For
                Dim dx As Double = Polynomial(Coeffs, Order, x) / slope
                x -= dx
                If Math.Abs(dx) <= Tolerance * Math.Max(1.0, Math.Abs(x)) Then
                    roots.Add(x)
                    Exit For
                End If
            Next
        End If
        Dim found As Boolean = False
        For Each r As Double In roots
            If Positive AndAlso r <= 0 Then Continue For
            If Negative AndAlso r >= 0 Then Continue For
            If Not found OrElse Math.Abs(r) > Math.Abs(Root) Then Root = r
            found = True
        Next
        Return found
    End Function

    ''' <summary>
    ''' The positive x at which Coeffs(0) + Coeffs(1) x + ... + Coeffs(4) x^4 equals Y: the first
    ''' sign change of the difference above 0 is bracketed and halved down. 0 if there is none.
    ''' </summary>
    Public Function FindPolynomialRoot(ByVal Coeffs As Object, ByVal Y As Double) As Double
        Dim order As Integer = UBound(Coeffs)
        Dim lo As Double = 0
        Dim flo As Double = Polynomial(Coeffs, order, lo) - Y
        If flo = 0 Then Return 0
        Dim hi As Double = 0.001
        Dim fhi As Double = Polynomial(Coeffs, order, hi) - Y
        Do While Math.Sign(fhi) = Math.Sign(flo)
            lo = hi : flo = fhi
            hi *= 1.5
            If hi > 1.0E+12 Then Return 0
            fhi = Polynomial(Coeffs, order, hi) - Y
        Loop
        For iter As Integer = 1 To 200
            Dim mid As Double = 0.5 * (lo + hi)
            Dim fmid As Double = Polynomial(Coeffs, order, mid) - Y
            If Math.Sign(fmid) = Math.Sign(flo) Then
                lo = mid : flo = fmid
            Else
                hi = mid
            End If
            If hi - lo <= 1.0E-12 * hi Then Exit For
        Next
        Return 0.5 * (lo + hi)
    End Function

    ' Output formatting ---------------------------------------------------------------------------

    ''' <summary>
    ''' The smallest and largest magnitude among Values(1..N), leaving out the special output flags.
    ''' Both stay 0 when there are none.
    ''' </summary>
    Public Sub Find_MaxMin_AbsoluteValues_In_Array(ByVal Values As Object, ByVal N As Integer, ByRef MinValue As Object, ByRef MaxValue As Object)
        Dim first As Boolean = True
        Dim lo, hi As Double
        For i As Integer = 1 To Math.Min(N, UBound(Values))
            Dim v As Double = CDbl(Values(i))
            If v <= COMMON.GetSpecialOutputFlags(0, True) OrElse Double.IsNaN(v) Then Continue For
            v = Math.Abs(v)
            If first OrElse v < lo Then lo = v
            If first OrElse v > hi Then hi = v
            first = False
        Next
        MinValue = lo
        MaxValue = hi
    End Sub

    ''' <summary>
    ''' A number shown with Digits significant figures, the decimals chosen from the largest
    ''' magnitude of the column (RangeA, RangeB in either order) so that one column reads alike.
    ''' Very large or very small columns are shown in scientific notation.
    ''' </summary>
    Public Function FormattedNumber(ByVal Value As Double, ByVal RangeA As Double, ByVal RangeB As Double, Optional ByVal Digits As Integer = 4) As String
        If Double.IsNaN(Value) OrElse Double.IsInfinity(Value) Then Return Value.ToString(CultureInfo.InvariantCulture)
        If Digits < 1 Then Digits = 1
        Dim big As Double = Math.Max(Math.Abs(RangeA), Math.Abs(RangeB))
        If big = 0 Then big = Math.Abs(Value)
        If big = 0 Then Return "0"
        Dim magnitude As Integer = CInt(Math.Floor(Math.Log10(big)))
        If magnitude >= 9 OrElse magnitude < -4 Then
            Return Value.ToString("0." & New String("0"c, Digits - 1) & "E+00", CultureInfo.InvariantCulture)
        End If
        Dim decimals As Integer = Math.Max(0, Math.Min(15, Digits - 1 - magnitude))
        Return Value.ToString("F" & decimals, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A number with Digits significant figures; Style 1 in scientific notation.</summary>
    Public Function FormatNum(ByVal Value As Double, ByVal Digits As Integer, ByVal Style As Integer) As String
        If Digits < 1 Then Digits = 1
        If Style = 1 Then Return Value.ToString("0." & New String("0"c, Digits - 1) & "E+00", CultureInfo.InvariantCulture)
        Return Value.ToString("G" & Digits, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A whole number padded on the left to the width of MaxValue (at least MinWidth).</summary>
    Public Function FormatIntValue(ByVal Value As Long, ByVal MinWidth As Integer, ByVal MaxValue As Long) As String
        Return CStr(Value).PadLeft(Math.Max(MinWidth, CStr(MaxValue).Length))
    End Function

    ' Numbers in files are written with a point as decimal separator and read back into the
    ' user's separator.

    Public Function CDecimalWrite(ByVal Value As Object) As String
        If Value Is Nothing Then Return ""
        Dim separator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim s As String = CStr(Value).Trim
        If separator <> "." Then s = s.Replace(separator, ".")
        Return s
    End Function

    Public Function CDecimalRead(ByVal Value As String) As String
        Dim separator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If Value Is Nothing Then Return ""
        If separator <> "." Then Return Value.Replace(".", separator)
        Return Value
    End Function

    Public Function CBooleanWrite(ByVal Value As Boolean) As String
        Return If(Value, "True", "False")
    End Function

End Module
