' Computes values from one or two rate tables and combines them into single figures or ratios.
' Every public function follows the same path: it builds an adjusted curve from the caller's curve
' with CurveSheetReader.InsertPoint, then makes one or more calls to
' OptionPricer.ComputeSegmentedAnnuityValue that read that adjusted curve, combines the results
' arithmetically, and rounds through TextUtilities.RoundToPlaces. The module constructor checks
' the license before any function can run. No module-level state exists, so each call depends only
' on its arguments. Every function traps run-time errors with On Error and returns a fallback
' converted from a string-table entry instead of raising.
Imports System.ComponentModel

Namespace Numerics.Evaluation
''' <summary>
''' The LicenseProvider attribute names the provider class that LicenseManager.Validate consults for
''' this module's type.
''' </summary>
<LicenseProvider(GetType(LicenseHost.AppLicenseProvider))> Friend Module EvaluationModule

    ''' <summary>
    ''' A module's Sub New is its shared type initializer, so it runs once, before the first member
    ''' is used.
    ''' </summary>
    Sub New()
        ' Validate throws a LicenseException when no valid license is granted. Because this
        ' happens during type initialization, callers see the failure before any function body
        ' runs, and the functions' On Error handlers never catch it.
        LicenseManager.Validate(GetType(EvaluationModule))
    End Sub

    ''' <summary>
    ''' Makes a single valuation over the span from startAge to endAge and rounds it. firstRates and
    ''' secondRates each fill both slots of their pair, and startAge fills both start-age slots. For
    ''' example, startAge 60 and endAge 65 make the curve offset 5.
    ''' </summary>
    Public Function EvaluateScaled(ByVal firstRates() As Double, _
                                   ByVal firstColumn As Integer, _
                                   ByVal secondRates() As Double, _
                                   ByVal secondColumn As Integer, _
                                   ByVal interestCode As Integer, _
                                   ByVal curve() As App.Runtime.GlobalState.Point2D, _
                                   ByVal curveLength As Long, _
                                   ByVal curveColumn As Integer, _
                                   ByVal paymentsPerYear As Integer, _
                                   ByVal startAge As Integer, _
                                   ByVal endAge As Integer, _
                                   ByVal paymentTerm As Integer, _
                                   ByVal certainTerm As Integer, _
                                   ByVal decimals As Integer) As Double
        ' Any run-time error below, including a failure inside InsertPoint or the valuation, jumps
        ' to ErrorHandler, so no exception reaches the caller from this body.
        On Error GoTo ErrorHandler
        Dim result As Double
        Dim shiftedCount As Long
        Dim shiftedCurve As App.Runtime.GlobalState.Point2D()
        shiftedCurve = Nothing
        ' InsertPoint fills the shiftedCurve and shiftedCount passed here, and the valuation reads
        ' them next, so this call has to come first. The offset endAge - startAge is negative when
        ' endAge is below startAge.
        SpreadsheetCurves.CurveSheetReader.InsertPoint(curve, curveLength, curveColumn, endAge - startAge, shiftedCurve, shiftedCount)
        ' paymentTerm and certainTerm are passed through unchanged as the last two arguments. This
        ' is the only valuation in the function, so its result alone decides the returned figure.
        result = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, firstRates, firstColumn, secondRates, secondColumn, secondRates, secondColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, startAge, startAge, endAge, paymentTerm, certainTerm)
        ' The Double is handed to RoundToPlaces with decimals and a table string, and CDbl turns
        ' whatever that returns back into a Double.
        EvaluateScaled = CDbl(TextTransforms.TextUtilities.RoundToPlaces(result, ResourceStrings.StringTable.GetString(17984), decimals))
        Exit Function
ErrorHandler:
        ' This fallback replaces the figure for every trapped error. If the table string is not
        ' numeric, CDbl itself throws here, and that exception is not trapped.
        EvaluateScaled = CDbl(ResourceStrings.StringTable.GetString(17996))
    End Function

    ''' <summary>
    ''' Combines seven valuations from two rate tables and two exit tables, chosen by formula and
    ''' blended by weight. The second table runs on its own age line, shifted by the gap between
    ''' secondAge and firstAge. A formula value outside 0 to 3 leaves result at 0.
    ''' </summary>
    Public Function EvaluateWeighted(ByVal firstRates() As Double, _
                                     ByVal firstColumn As Integer, _
                                     ByVal secondRates() As Double, _
                                     ByVal secondColumn As Integer, _
                                     ByVal firstExits() As Double, _
                                     ByVal firstExitColumn As Integer, _
                                     ByVal secondExits() As Double, _
                                     ByVal secondExitColumn As Integer, _
                                     ByVal interestCode As Integer, _
                                     ByVal curve() As App.Runtime.GlobalState.Point2D, _
                                     ByVal curveLength As Long, _
                                     ByVal curveColumn As Integer, _
                                     ByVal paymentsPerYear As Integer, _
                                     ByVal formula As Integer, _
                                     ByVal weight As Double, _
                                     ByVal termLimit As Integer, _
                                     ByVal firstAge As Integer, _
                                     ByVal secondAge As Integer, _
                                     ByVal endAge As Integer, _
                                     ByVal paymentTerm As Integer, _
                                     ByVal certainTerm As Integer, _
                                     ByVal decimals As Integer) As Double
        On Error GoTo ErrorHandler
        Dim result As Double
        Dim firstValue As Double
        Dim secondValue As Double
        Dim jointValue As Double
        Dim firstIncrement As Double
        Dim secondIncrement As Double
        Dim jointIncrement As Double
        Dim firstUnlimited As Double
        Dim secondEndAge As Integer
        Dim shiftedCount As Long
        Dim shiftedCurve As App.Runtime.GlobalState.Point2D()
        shiftedCurve = Nothing
        ' One shared adjusted curve, offset by endAge - firstAge, serves all seven valuations,
        ' including the ones for the second age line.
        SpreadsheetCurves.CurveSheetReader.InsertPoint(curve, curveLength, curveColumn, endAge - firstAge, shiftedCurve, shiftedCount)
        ' The second table's end age keeps the same spacing as the first. For example, firstAge
        ' 60, secondAge 57 and endAge 65 give secondEndAge 62, which is 5 years after 57, just as
        ' 65 is after 60.
        secondEndAge = endAge + (secondAge - firstAge)
        ' Here certainTerm fills both term slots. The three plain values use this setting and
        ' serve as baselines for the increments below.
        firstValue = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, firstRates, firstColumn, firstExits, firstExitColumn, firstExits, firstExitColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, firstAge, firstAge, endAge, certainTerm, certainTerm)
        secondValue = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(secondRates, secondColumn, secondRates, secondColumn, secondExits, secondExitColumn, secondExits, secondExitColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, secondAge, secondAge, secondEndAge, certainTerm, certainTerm)
        ' The joint value pairs the first and second tables within a single call and uses a
        ' different table string from the single-table calls. Its age arguments are firstAge and
        ' secondAge, while its end age stays endAge.
        jointValue = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, secondRates, secondColumn, firstExits, firstExitColumn, secondExits, secondExitColumn, ResourceStrings.StringTable.GetString(18010), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, firstAge, secondAge, endAge, certainTerm, certainTerm)
        ' Each increment is the value over paymentTerm less the value at certainTerm alone, so
        ' the three plain values above must be computed first.
        firstIncrement = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, firstRates, firstColumn, firstExits, firstExitColumn, firstExits, firstExitColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, firstAge, firstAge, endAge, paymentTerm, certainTerm) - firstValue
        secondIncrement = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(secondRates, secondColumn, secondRates, secondColumn, secondExits, secondExitColumn, secondExits, secondExitColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, secondAge, secondAge, secondEndAge, paymentTerm, certainTerm) - secondValue
        jointIncrement = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, secondRates, secondColumn, firstExits, firstExitColumn, secondExits, secondExitColumn, ResourceStrings.StringTable.GetString(18010), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, firstAge, secondAge, endAge, paymentTerm, certainTerm) - jointValue
        ' Passes 999 and termLimit in the two term slots, unlike the other calls. Only formula 3
        ' uses this value.
        firstUnlimited = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, firstRates, firstColumn, firstExits, firstExitColumn, firstExits, firstExitColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, firstAge, firstAge, endAge, 999, termLimit)
        Select Case formula
            Case 0
                ' Formula 0 uses the joint figures alone and ignores weight and the single-table
                ' values.
                result = jointValue + jointIncrement
            Case 1
                ' Formula 1 starts from first + second - joint and adds the full first increment
                ' plus a weighted share of the second increment minus the joint increment. With
                ' weight 0, only the first increment is added.
                result = firstValue + secondValue - jointValue + (firstIncrement + weight * (secondIncrement - jointIncrement))
            Case 2
                result = firstValue + secondValue - jointValue + weight * (firstIncrement + secondIncrement)
                ' With weight 0.5 the factor 1 - 2 * weight is 0, so the joint increment drops
                ' out. With weight 0, result is first + second - joint + jointIncrement.
                result = result + (1 - 2 * weight) * jointIncrement
            Case 3
                result = firstValue + secondValue - jointValue + weight * secondIncrement
                result = result + (1 - weight) * jointIncrement
                ' Scales the result by firstUnlimited over firstUnlimited less (firstIncrement -
                ' jointIncrement). If that divisor is 0, Double division gives Infinity or NaN
                ' instead of an error, so the handler is not reached by this step.
                result = result * firstUnlimited / (firstUnlimited - (firstIncrement - jointIncrement))
        End Select
        ' Rounded the same way as the other functions, with decimals and a table string passed to
        ' RoundToPlaces.
        EvaluateWeighted = CDbl(TextTransforms.TextUtilities.RoundToPlaces(result, ResourceStrings.StringTable.GetString(17984), decimals))
        Exit Function
ErrorHandler:
        EvaluateWeighted = CDbl(ResourceStrings.StringTable.GetString(17996))
    End Function

    ''' <summary>
    ''' Divides two valuations of one rate table that differ only in their final term argument,
    ''' numeratorTerm against denominatorTerm. The same rates and column fill all four slots, age
    ''' fills all three age slots, and the curve is adjusted with offset 0.
    ''' </summary>
    Public Function EvaluateRatio(ByVal rates() As Double, _
                                  ByVal column As Integer, _
                                  ByVal interestCode As Integer, _
                                  ByVal curve() As App.Runtime.GlobalState.Point2D, _
                                  ByVal curveLength As Long, _
                                  ByVal curveColumn As Integer, _
                                  ByVal paymentsPerYear As Integer, _
                                  ByVal numeratorTerm As Integer, _
                                  ByVal denominatorTerm As Integer, _
                                  ByVal age As Integer, _
                                  ByVal decimals As Integer) As Double
        On Error GoTo ErrorHandler
        Dim result As Double
        Dim numerator As Double
        Dim denominator As Double
        Dim shiftedCount As Long
        Dim shiftedCurve As App.Runtime.GlobalState.Point2D()
        shiftedCurve = Nothing
        ' Offset 0 is used because both valuations start and end at the same age. The adjusted
        ' curve is still built, because the valuations read shiftedCurve and shiftedCount.
        SpreadsheetCurves.CurveSheetReader.InsertPoint(curve, curveLength, curveColumn, 0, shiftedCurve, shiftedCount)
        numerator = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(rates, column, rates, column, rates, column, rates, column, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, age, age, age, 999, numeratorTerm)
        denominator = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(rates, column, rates, column, rates, column, rates, column, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, age, age, age, 999, denominatorTerm)
        ' A zero denominator yields Infinity or NaN under Double division, not a trapped error,
        ' and that value then goes to rounding.
        result = numerator / denominator
        EvaluateRatio = CDbl(TextTransforms.TextUtilities.RoundToPlaces(result, ResourceStrings.StringTable.GetString(17984), decimals))
        Exit Function
ErrorHandler:
        EvaluateRatio = CDbl(ResourceStrings.StringTable.GetString(17996))
    End Function

    ''' <summary>
    ''' Builds a ratio from one plain value, three deferred values and one limited value of two rate
    ''' tables, using an offset-0 curve. formula picks how the terms combine, and weight blends the
    ''' second table's contribution. A formula outside 1 to 3 leaves numerator and denominator at 0,
    ''' so 0 / 0 gives NaN.
    ''' </summary>
    Public Function EvaluateSwitchedRatio(ByVal firstRates() As Double, _
                                          ByVal firstColumn As Integer, _
                                          ByVal secondRates() As Double, _
                                          ByVal secondColumn As Integer, _
                                          ByVal interestCode As Integer, _
                                          ByVal curve() As App.Runtime.GlobalState.Point2D, _
                                          ByVal curveLength As Long, _
                                          ByVal curveColumn As Integer, _
                                          ByVal paymentsPerYear As Integer, _
                                          ByVal formula As Integer, _
                                          ByVal weight As Double, _
                                          ByVal termLimit As Integer, _
                                          ByVal term As Integer, _
                                          ByVal firstAge As Integer, _
                                          ByVal secondAge As Integer, _
                                          ByVal decimals As Integer) As Double
        On Error GoTo ErrorHandler
        Dim result As Double
        Dim numerator As Double
        Dim denominator As Double
        Dim firstTerm As Double
        Dim firstDeferred As Double
        Dim secondDeferred As Double
        Dim jointDeferred As Double
        Dim firstLimited As Double
        Dim shiftedCount As Long
        Dim shiftedCurve As App.Runtime.GlobalState.Point2D()
        shiftedCurve = Nothing
        SpreadsheetCurves.CurveSheetReader.InsertPoint(curve, curveLength, curveColumn, 0, shiftedCurve, shiftedCount)
        ' firstTerm passes term in both term slots, with all ages at firstAge.
        firstTerm = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, firstRates, firstColumn, firstRates, firstColumn, firstRates, firstColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, firstAge, firstAge, firstAge, term, term)
        ' Each deferred value passes 999 and 0 in the term slots and an end age term years after
        ' its start. For example, firstAge 60 and term 10 give end age 70, and secondAge 57 gives
        ' 67 for the second table.
        firstDeferred = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, firstRates, firstColumn, firstRates, firstColumn, firstRates, firstColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, firstAge, firstAge, firstAge + term, 999, 0)
        secondDeferred = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(secondRates, secondColumn, secondRates, secondColumn, secondRates, secondColumn, secondRates, secondColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, secondAge, secondAge, secondAge + term, 999, 0)
        ' The joint deferred call uses the first table's deferred end age, firstAge + term, even
        ' though its second age is secondAge.
        jointDeferred = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, secondRates, secondColumn, firstRates, firstColumn, secondRates, secondColumn, ResourceStrings.StringTable.GetString(18010), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, firstAge, secondAge, firstAge + term, 999, 0)
        ' firstLimited passes 999 and termLimit, the same pattern EvaluateWeighted uses for its
        ' unlimited value.
        firstLimited = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, firstRates, firstColumn, firstRates, firstColumn, firstRates, firstColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, firstAge, firstAge, firstAge, 999, termLimit)

        Select Case formula
            Case 1
                numerator = firstLimited
                ' With weight 1, the denominator becomes firstTerm + firstDeferred +
                ' secondDeferred - jointDeferred. With weight 0, it becomes firstTerm +
                ' firstDeferred.
                denominator = firstTerm + firstDeferred + weight * (secondDeferred - jointDeferred)
            Case 2
                numerator = firstLimited
                ' At weight 0.5 the joint term vanishes and the denominator is firstTerm + 0.5 *
                ' (firstDeferred + secondDeferred).
                denominator = firstTerm + weight * (firstDeferred + secondDeferred) + (1 - 2 * weight) * jointDeferred
            Case 3
                ' Only formula 3 changes the numerator, swapping the first table's deferred part
                ' for the joint deferred part.
                numerator = firstLimited - firstDeferred + jointDeferred
                denominator = firstTerm + weight * secondDeferred + (1 - weight) * jointDeferred
        End Select

        result = numerator / denominator
        EvaluateSwitchedRatio = CDbl(TextTransforms.TextUtilities.RoundToPlaces(result, ResourceStrings.StringTable.GetString(17984), decimals))
        Exit Function
ErrorHandler:
        EvaluateSwitchedRatio = CDbl(ResourceStrings.StringTable.GetString(17996))
    End Function

    ''' <summary>
    ''' Relates a valuation at numeratorTerm to one chosen by mode, either directly or through a
    ''' factor and offset blend against the termLimit valuation. All valuations use one rate table,
    ''' age in every age slot, and an offset-0 curve. A mode outside 1 to 3 leaves modeValue at 0.
    ''' </summary>
    Public Function EvaluateConditionalRatio(ByVal rates() As Double, _
                                             ByVal column As Integer, _
                                             ByVal interestCode As Integer, _
                                             ByVal curve() As App.Runtime.GlobalState.Point2D, _
                                             ByVal curveLength As Long, _
                                             ByVal curveColumn As Integer, _
                                             ByVal paymentsPerYear As Integer, _
                                             ByVal numeratorTerm As Integer, _
                                             ByVal termLimit As Integer, _
                                             ByVal mode As Integer, _
                                             ByVal endAge As Integer, _
                                             ByVal age As Integer, _
                                             ByVal factor As Double, _
                                             ByVal offset As Double, _
                                             ByVal decimals As Integer, _
                                             ByVal directRatio As Boolean) As Double
        On Error GoTo ErrorHandler
        Dim result As Double
        Dim numerator As Double
        Dim denominator As Double
        Dim shiftedCount As Long
        Dim shiftedCurve As App.Runtime.GlobalState.Point2D()
        Dim numeratorValue As Double
        Dim limitValue As Double
        Dim modeValue As Double
        Dim remaining As Integer
        Dim boundTerm As Integer
        shiftedCurve = Nothing
        SpreadsheetCurves.CurveSheetReader.InsertPoint(curve, curveLength, curveColumn, 0, shiftedCurve, shiftedCount)
        ' remaining is the span from age to endAge. For example, endAge 65 and age 60 give 5, and
        ' it is negative when endAge is below age.
        remaining = endAge - age
        ' numeratorValue and limitValue both pass 999 first and differ only in the final term
        ' argument.
        numeratorValue = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(rates, column, rates, column, rates, column, rates, column, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, age, age, age, 999, numeratorTerm)
        limitValue = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(rates, column, rates, column, rates, column, rates, column, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, age, age, age, 999, termLimit)
        Select Case mode
            Case 1
                ' boundTerm comes from TextUtilities.Max of remaining and termLimit and passes
                ' through CInt, which rounds a fractional return to the nearest integer.
                boundTerm = CInt(TextTransforms.TextUtilities.Max(remaining, termLimit))
                modeValue = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(rates, column, rates, column, rates, column, rates, column, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, age, age, age, boundTerm, termLimit)
            Case 2
                ' Mode 2 passes remaining and 0, ignoring termLimit for this value.
                modeValue = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(rates, column, rates, column, rates, column, rates, column, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, age, age, age, remaining, 0)
            Case 3
                ' Mode 3 pairs remaining with the Min of remaining and termLimit, where mode 1
                ' paired the Max with termLimit.
                boundTerm = CInt(TextTransforms.TextUtilities.Min(remaining, termLimit))
                modeValue = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(rates, column, rates, column, rates, column, rates, column, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, age, age, age, remaining, boundTerm)
        End Select
        ' When directRatio is set, factor, offset and limitValue do not affect the result.
        If directRatio Then
            numerator = numeratorValue
            denominator = modeValue
        Else
            ' With factor 1 and offset 0, the ratio reduces to numeratorValue / limitValue. A
            ' nonzero offset adds offset times the gap between limitValue and modeValue. factor 0
            ' makes the denominator 0, which gives Infinity or NaN.
            numerator = factor * numeratorValue + offset * (limitValue - modeValue)
            denominator = factor * limitValue
        End If
        result = numerator / denominator
        EvaluateConditionalRatio = CDbl(TextTransforms.TextUtilities.RoundToPlaces(result, ResourceStrings.StringTable.GetString(17984), decimals))
        Exit Function
ErrorHandler:
        EvaluateConditionalRatio = CDbl(ResourceStrings.StringTable.GetString(17996))
    End Function

    ''' <summary>
    ''' Divides two valuations that use both tables. The branch depends on which age is larger, and
    ''' the curve offset always equals the nonnegative age gap in one call and 0 in the other.
    ''' </summary>
    Public Function EvaluateDirectionalRatio(ByVal firstRates() As Double, _
                                             ByVal firstColumn As Integer, _
                                             ByVal secondRates() As Double, _
                                             ByVal secondColumn As Integer, _
                                             ByVal interestCode As Integer, _
                                             ByVal curve() As App.Runtime.GlobalState.Point2D, _
                                             ByVal curveLength As Long, _
                                             ByVal curveColumn As Integer, _
                                             ByVal paymentsPerYear As Integer, _
                                             ByVal baseAge As Integer, _
                                             ByVal otherAge As Integer, _
                                             ByVal decimals As Integer) As Double
        On Error GoTo ErrorHandler
        Dim result As Double
        Dim numerator As Double
        Dim denominator As Double
        Dim shiftedCount As Long
        Dim shiftedCurve As App.Runtime.GlobalState.Point2D()
        ' Equal ages take this branch. Both calls then get offset 0 and the same three ages, so
        ' the numerator and denominator calls receive identical arguments.
        If otherAge <= baseAge Then
            shiftedCurve = Nothing
            ' For example, baseAge 65 and otherAge 60 give offset 5. The numerator then starts at
            ' 60 and uses 65 as its third age.
            SpreadsheetCurves.CurveSheetReader.InsertPoint(curve, curveLength, curveColumn, baseAge - otherAge, shiftedCurve, shiftedCount)
            numerator = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, firstRates, firstColumn, secondRates, secondColumn, secondRates, secondColumn, _
                                    ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, otherAge, otherAge, baseAge, _
                                    999, 0)
            ' Rebuilds the curve with offset 0 for the denominator. The shiftedCurve produced by
            ' the first call is passed back in here, not reset to Nothing.
            SpreadsheetCurves.CurveSheetReader.InsertPoint(curve, curveLength, curveColumn, 0, shiftedCurve, shiftedCount)
            denominator = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, firstRates, firstColumn, secondRates, secondColumn, secondRates, secondColumn, _
                                    ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, otherAge, otherAge, otherAge, _
                                    999, 0)
        Else
            shiftedCurve = Nothing
            ' Here the offset-0 curve comes first and feeds the numerator at baseAge.
            SpreadsheetCurves.CurveSheetReader.InsertPoint(curve, curveLength, curveColumn, 0, shiftedCurve, shiftedCount)
            numerator = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, firstRates, firstColumn, secondRates, secondColumn, _
                                    secondRates, secondColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, baseAge, baseAge, baseAge, _
                                    999, 0)
            ' The age gap otherAge - baseAge is positive in this branch. For example, 70 - 65
            ' gives 5, matching the denominator's third age of otherAge.
            SpreadsheetCurves.CurveSheetReader.InsertPoint(curve, curveLength, curveColumn, otherAge - baseAge, shiftedCurve, shiftedCount)
            denominator = Pricing.OptionPricer.ComputeSegmentedAnnuityValue(firstRates, firstColumn, firstRates, firstColumn, secondRates, secondColumn, _
                                     secondRates, secondColumn, ResourceStrings.StringTable.GetString(17990), interestCode, shiftedCount, shiftedCurve, paymentsPerYear, baseAge, baseAge, otherAge, _
                                     999, 0)
        End If
        ' The same division and rounding path as the other ratios, with a zero denominator giving
        ' Infinity or NaN rather than reaching the handler.
        result = numerator / denominator
        EvaluateDirectionalRatio = CDbl(TextTransforms.TextUtilities.RoundToPlaces(result, ResourceStrings.StringTable.GetString(17984), decimals))
        Exit Function
ErrorHandler:
        EvaluateDirectionalRatio = CDbl(ResourceStrings.StringTable.GetString(17996))
    End Function

End Module
End Namespace
