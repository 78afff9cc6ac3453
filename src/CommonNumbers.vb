Imports System.Globalization

Module CommonNumbers

    Friend Sub Incr(ByRef Value As Integer)
        Value += 1
    End Sub

#Region "Text to and from numbers"

    ''' <summary>
    ''' Number text for the model file: the user's decimal separator (as ToSTR and ToString write
    ''' it) becomes a period, so the file reads the same in every culture.
    ''' </summary>
    Friend Function CDecimalWrite(ByVal Text As String) As String
        If Text Is Nothing Then Return ""
        Dim Sep As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If Sep = "." Then Return Text
        Return Text.Replace(Sep, ".")
    End Function

    ''' <summary>A flag for the model file: "1" for True, "0" for False (GetBooleanData reads both, and True/False).</summary>
    Friend Function CBooleanWrite(ByVal Value As Boolean) As String
        Return If(Value, "1", "0")
    End Function

    ''' <summary>
    ''' Reads a number whatever the culture that wrote it: a period is always a decimal point and so
    ''' is the user's own decimal separator. Booleans count as -1/0 as in Visual Basic.
    ''' </summary>
    Private Function ParseNumber(ByVal Value As Object, ByRef Result As Double) As Boolean
        If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return False
        If TypeOf Value Is String OrElse TypeOf Value Is Char Then
            Dim Text As String = CStr(Value).Trim
            If Text.Length = 0 Then Return False
            If Double.TryParse(Text, NumberStyles.Float, CultureInfo.InvariantCulture, Result) Then Return True
            If Double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, Result) Then Return True
            If String.Equals(Text, "True", StringComparison.OrdinalIgnoreCase) Then Result = -1 : Return True
            If String.Equals(Text, "False", StringComparison.OrdinalIgnoreCase) Then Result = 0 : Return True
            Return Double.TryParse(Text.Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, Result)
        End If
        If TypeOf Value Is Boolean Then Result = If(CBool(Value), -1, 0) : Return True
        Try
            Result = Convert.ToDouble(Value, CultureInfo.InvariantCulture)
            Return True
        Catch ex As InvalidCastException
            Return False
        End Try
    End Function

    ''' <summary>The value as a Double; a text that is not a number gives 0, or an InvalidCastException when RaiseError.</summary>
    Private Function ToNumber(ByVal Value As Object, ByVal RaiseError As Boolean) As Double
        Dim Result As Double
        If ParseNumber(Value, Result) Then Return Result
        If RaiseError Then Throw New InvalidCastException("Not a number: " & If(Value Is Nothing, "Nothing", Value.ToString))
        Return 0
    End Function

    ''' <summary>Culture-independent conversion to Integer (rounded as CInt rounds).</summary>
    Friend Function CInteger(ByVal Value As Object, Optional ByVal RaiseError As Boolean = False) As Integer
        Return CInt(ToNumber(Value, RaiseError))
    End Function

    ''' <summary>Culture-independent conversion to Long (rounded as CLng rounds).</summary>
    Friend Function CLong(ByVal Value As Object, Optional ByVal RaiseError As Boolean = False) As Long
        Return CLng(ToNumber(Value, RaiseError))
    End Function

    ''' <summary>
    ''' Culture-independent conversion to Single. CurrentCultureOnly reads a text in the user's
    ''' culture only (group separators allowed).
    ''' </summary>
    Friend Function CSingle(ByVal Value As Object, Optional ByVal RaiseError As Boolean = False, Optional ByVal CurrentCultureOnly As Boolean = False) As Single
        Return CSng(CDouble(Value, RaiseError, CurrentCultureOnly))
    End Function

    ''' <summary>Culture-independent conversion to Double; see CSingle.</summary>
    Friend Function CDouble(ByVal Value As Object, Optional ByVal RaiseError As Boolean = False, Optional ByVal CurrentCultureOnly As Boolean = False) As Double
        If CurrentCultureOnly AndAlso TypeOf Value Is String Then
            Dim Result As Double
            If Double.TryParse(CStr(Value), NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, Result) Then Return Result
            If RaiseError Then Throw New InvalidCastException("Not a number: " & CStr(Value))
            Return 0
        End If
        Return ToNumber(Value, RaiseError)
    End Function

    ''' <summary>
    ''' A number text shown with at most MaxDecimals decimals and at least MinDecimals (trailing
    ''' zeros beyond MinDecimals dropped), in the user's culture. A text that is not a number is
    ''' returned unchanged.
    ''' </summary>
    Friend Function FormatNum(ByVal Value As String, ByVal MaxDecimals As Integer, ByVal MinDecimals As Integer) As String
        Dim Number As Double
        If Not ParseNumber(Value, Number) Then Return Value
        MinDecimals = Math.Max(0, MinDecimals)
        MaxDecimals = Math.Max(MinDecimals, MaxDecimals)
        Dim Pattern As String = "0"
        If MaxDecimals > 0 Then Pattern &= "." & New String("0"c, MinDecimals) & New String("#"c, MaxDecimals - MinDecimals)
        Return Number.ToString(Pattern, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>Significant digits FormattedNumber shows when it is given none (Digits 0 or less).</summary>
    Private Const DefaultSignificantDigits As Integer = 5

    ''' <summary>
    ''' Value with Digits significant digits, in the user's culture. The number of decimals is set
    ''' by the largest magnitude of Value, RangeMin and RangeMax, so values of one range share
    ''' one format; magnitudes of 1E7 and more, or below 1E-3, are written in E notation.
    ''' </summary>
    Friend Function FormattedNumber(ByVal Value As Double, ByVal RangeMin As Double, ByVal RangeMax As Double, ByVal Digits As Integer) As String
        If Digits <= 0 Then Digits = DefaultSignificantDigits
        Dim Largest As Double = Math.Max(Math.Abs(Value), Math.Max(Math.Abs(RangeMin), Math.Abs(RangeMax)))
        If Largest = 0 Then Return Value.ToString("F" & (Digits - 1).ToString, CultureInfo.CurrentCulture)
        If Largest >= 10000000.0 OrElse Largest < 0.001 Then
            Return Value.ToString("E" & (Digits - 1).ToString, CultureInfo.CurrentCulture)
        End If
        Dim Decimals As Integer = Math.Max(0, Digits - 1 - CInt(Math.Floor(Math.Log10(Largest))))
        Return Value.ToString("F" & Decimals.ToString, CultureInfo.CurrentCulture)
    End Function

#End Region

#Region "Bits and rounding"

    ''' <summary>Bit Position (1 = lowest, worth 1; 2 worth 2; 3 worth 4 ...) of Value: 1 or 0.</summary>
    Friend Function GetBit(ByVal Position As Integer, ByVal Value As Integer) As Integer
        Return (Value >> (Position - 1)) And 1
    End Function

    ''' <summary>Sets (BitValue 1) or clears (BitValue 0) bit Position of Value; positions as in GetBit.</summary>
    Friend Sub PutBit(ByVal BitValue As Integer, ByVal Position As Integer, ByRef Value As Integer)
        Dim Mask As Integer = 1 << (Position - 1)
        If BitValue <> 0 Then
            Value = Value Or Mask
        Else
            Value = Value And Not Mask
        End If
    End Sub

    ''' <summary>Nearest Integer; halves go away from zero when HalfAwayFromZero, else to the even neighbour.</summary>
    Friend Function NearInteger(ByVal Value As Double, Optional ByVal HalfAwayFromZero As Boolean = True) As Integer
        Return CInt(Math.Round(Value, If(HalfAwayFromZero, MidpointRounding.AwayFromZero, MidpointRounding.ToEven)))
    End Function

    ''' <summary>Nearest Long; halves as in NearInteger.</summary>
    Friend Function NearLong(ByVal Value As Double, Optional ByVal HalfAwayFromZero As Boolean = True) As Long
        Return CLng(Math.Round(Value, If(HalfAwayFromZero, MidpointRounding.AwayFromZero, MidpointRounding.ToEven)))
    End Function

    ''' <summary>
    ''' True when A and B have the same sign and the smaller magnitude is at least Closeness times
    ''' the larger (Closeness 0.99999 means within 0.001 %). Two zeros are near.
    ''' </summary>
    Friend Function NearRealNumbers(ByVal A As Double, ByVal B As Double, ByVal Closeness As Double) As Boolean
        If A = B Then Return True
        If Math.Sign(A) <> Math.Sign(B) Then Return False
        Return Math.Min(Math.Abs(A), Math.Abs(B)) >= Closeness * Math.Max(Math.Abs(A), Math.Abs(B))
    End Function

    Friend Sub SwapIntegers(ByRef A As Integer, ByRef B As Integer)
        Dim Temp As Integer = A
        A = B
        B = Temp
    End Sub

    Friend Function Sqrt(ByVal Value As Double) As Double
        Return Math.Sqrt(Value)
    End Function

#End Region

#Region "Interpolation"

    ''' <summary>Straight-line interpolation (or extrapolation) of y at X between (X1, Y1) and (X2, Y2); Y1 when X1 = X2.</summary>
    Friend Function Interpolate_Y(ByVal X As Double, ByVal X1 As Double, ByVal X2 As Double, ByVal Y1 As Double, ByVal Y2 As Double) As Double
        If X2 = X1 Then Return Y1
        Return Y1 + (X - X1) * (Y2 - Y1) / (X2 - X1)
    End Function

    ''' <summary>Interpolate_Y for arguments of any numeric type.</summary>
    Friend Function Interpolate_Y_Variant(ByVal X As Object, ByVal X1 As Object, ByVal X2 As Object, ByVal Y1 As Object, ByVal Y2 As Object) As Double
        Return Interpolate_Y(CDbl(X), CDbl(X1), CDbl(X2), CDbl(Y1), CDbl(Y2))
    End Function

    ''' <summary>
    ''' Piecewise polynomial through the points {x, y} (any order; repeated x values after the
    ''' first are skipped). Order is the number of points each piece passes through, so its degree
    ''' is Order - 1 (2 straight lines, 3 parabolas ...): the piece between two neighbouring points
    ''' runs through the Order points centred on them. The result is keyed by each piece's starting
    ''' x and holds the piece's coefficients c(0..Order-1) in powers of (x - key).
    ''' </summary>
    Friend Function BuildSpline(ByVal Points As List(Of Double()), ByVal Order As Integer) As SortedList(Of Double, Double())
        Dim Sorted As New SortedList(Of Double, Double)
        For Each P As Double() In Points
            If Not Sorted.ContainsKey(P(0)) Then Sorted.Add(P(0), P(1))
        Next
        Dim N As Integer = Sorted.Count
        Dim Spline As New SortedList(Of Double, Double())
        If N = 0 Then Return Spline
        Dim Xs As IList(Of Double) = Sorted.Keys
        Dim Ys As IList(Of Double) = Sorted.Values
        If N = 1 Then
            Spline.Add(Xs(0), New Double() {Ys(0)})
            Return Spline
        End If
        Dim K As Integer = Math.Max(2, Math.Min(Order, N))
        For I As Integer = 0 To N - 2
            Dim First As Integer = Math.Max(0, Math.Min(I - (K - 2) \ 2, N - K))
            Spline.Add(Xs(I), PolynomialThrough(Xs, Ys, First, K, Xs(I)))
        Next
        Return Spline
    End Function

    ''' <summary>
    ''' Coefficients, in powers of (x - Origin), of the polynomial through the Count points from
    ''' index First (Newton divided differences, then expanded).
    ''' </summary>
    Private Function PolynomialThrough(ByVal Xs As IList(Of Double), ByVal Ys As IList(Of Double), ByVal First As Integer, ByVal Count As Integer, ByVal Origin As Double) As Double()
        Dim T(Count - 1) As Double
        Dim D(Count - 1) As Double
        For J As Integer = 0 To Count - 1
            T(J) = Xs(First + J) - Origin
            D(J) = Ys(First + J)
        Next
        For Level As Integer = 1 To Count - 1
            For J As Integer = Count - 1 To Level Step -1
                D(J) = (D(J) - D(J - 1)) / (T(J) - T(J - Level))
            Next
        Next
        ' Horner expansion of D(0) + D(1)(t-T0) + D(2)(t-T0)(t-T1) + ...
        Dim C(Count - 1) As Double
        C(0) = D(Count - 1)
        Dim Used As Integer = 1
        For J As Integer = Count - 2 To 0 Step -1
            ' C = C * (t - T(J)) + D(J)
            For M As Integer = Used To 1 Step -1
                C(M) = C(M - 1) - T(J) * C(M)
            Next
            C(0) = D(J) - T(J) * C(0)
            Used += 1
        Next
        Return C
    End Function

    ''' <summary>
    ''' Values of a BuildSpline result at each X: the piece starting at or before X is used, the
    ''' first piece below the first point and the last piece beyond the last point (extrapolation).
    ''' </summary>
    Friend Function InterpolateFromSpline(ByVal Spline As SortedList(Of Double, Double()), ByVal Xs As List(Of Double)) As List(Of Double)
        Dim Result As New List(Of Double)(Xs.Count)
        Dim Keys As IList(Of Double) = Spline.Keys
        For Each X As Double In Xs
            Dim Lo As Integer = 0
            Dim Hi As Integer = Keys.Count - 1
            Do While Lo < Hi
                Dim Mid As Integer = (Lo + Hi + 1) \ 2
                If Keys(Mid) <= X Then Lo = Mid Else Hi = Mid - 1
            Loop
            Dim Coef As Double() = Spline.Values(Lo)
            Dim T As Double = X - Keys(Lo)
            Dim Y As Double = 0
            For J As Integer = Coef.Length - 1 To 0 Step -1
                Y = Y * T + Coef(J)
            Next
            Result.Add(Y)
        Next
        Return Result
    End Function

#End Region

    ''' <summary>True for an even whole number.</summary>
    Friend Function IsEvenNumber(ByVal Value As Integer) As Boolean
        Return Value Mod 2 = 0
    End Function

    ''' <summary>
    ''' Value rounded to Digits significant digits: Direction -1 rounds down, 1 rounds up, 0 to the
    ''' nearest (an axis end rounded outward keeps every point inside it).
    ''' </summary>
    Friend Function RoundNumber(ByVal Value As Double, ByVal Direction As Integer, ByVal Digits As Integer) As Double
        If Value = 0 OrElse Double.IsNaN(Value) OrElse Double.IsInfinity(Value) Then Return Value
        Dim Scale As Double = 10 ^ (Digits - 1 - Math.Floor(Math.Log10(Math.Abs(Value))))
        Select Case Math.Sign(Direction)
            Case -1 : Return Math.Floor(Value * Scale) / Scale
            Case 1 : Return Math.Ceiling(Value * Scale) / Scale
        End Select
        Return Math.Round(Value * Scale, MidpointRounding.AwayFromZero) / Scale
    End Function

    ''' <summary>The largest (MaxMin = MaxFlag) or smallest value of the 1-based Values.</summary>
    Friend Function MaxMinSet(ByVal Values() As Single, ByVal MaxMin As Integer) As Single
        Dim Result As Single = Values(1)
        For Index As Integer = 2 To UBound(Values)
            If MaxMin = MaxMinEnum.MaxFlag Then
                If Values(Index) > Result Then Result = Values(Index)
            ElseIf Values(Index) < Result Then
                Result = Values(Index)
            End If
        Next
        Return Result
    End Function


    Friend Enum ValidationDataType
        Float
        Int
    End Enum

    ''' <summary>
    ''' True when Value is a number of DataType (in the user's culture) between Min and Max, each
    ''' bound included when its flag says so. A bound that is not a number does not limit.
    ''' </summary>
    Friend Function ValueOK(ByVal Value As String, ByVal Min As Object, ByVal MinInclusive As Boolean, ByVal Max As Object, ByVal MaxInclusive As Boolean,
                            ByVal DataType As ValidationDataType) As Boolean
        Dim Number As Double
        If DataType = ValidationDataType.Int Then
            Dim Whole As Integer
            If Not Integer.TryParse(Value, Globalization.NumberStyles.Integer, Globalization.CultureInfo.CurrentCulture, Whole) Then Return False
            Number = Whole
        ElseIf Not Double.TryParse(Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, Number) Then
            Return False
        End If
        Dim Bound As Double
        If Double.TryParse(CStr(Min), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, Bound) Then
            If Number < Bound OrElse (Number = Bound AndAlso Not MinInclusive) Then Return False
        End If
        If Double.TryParse(CStr(Max), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, Bound) Then
            If Number > Bound OrElse (Number = Bound AndAlso Not MaxInclusive) Then Return False
        End If
        Return True
    End Function

End Module
