Imports App.Runtime
Imports LicenseHost
Imports ResourceStrings
Imports SpreadsheetCurves
Imports TextTransforms

Namespace Pricing

    ''' <summary>
    ''' This names the provider that LicenseManager.Validate uses for this module.
    ''' </summary>
    <System.ComponentModel.LicenseProvider(GetType(AppLicenseProvider))>
    Module OptionPricer

        '''<summary>Returns the expected present value of a series of payments that depend on survival, with an optional deferral period and certain period.
        '''</summary>
        '''<param name="PrimaryDecrement">Array of decrement probabilities used during the deferral period.</param>
        '''<param name="PrimaryLastRow">The last row of the array PrimaryDecrement.</param>
        '''<param name="SecondaryDecrement">Array of decrement probabilities used during the payment period.</param>
        '''<param name="SecondaryLastRow">The last row of the array SecondaryDecrement.</param>
        '''<param name="RateCount">Number of entries in RateSegments.</param>
        '''<param name="RateSegments">Rate segments: X is the number of rows of a segment, Y its rate.</param>
        '''<param name="PaymentsPerYear">Number of payments in a year.</param>
        '''<param name="StartRow">The row in the input arrays where this function should start.</param>
        '''<param name="PaymentStartRow">The row in the input arrays where payments start.</param>
        '''<param name="PaymentRows">Number of rows with payments.</param>
        '''<param name="CertainRows">Number of rows at the start of the payments that do not depend on survival.</param>
        Public Function ComputeAnnuityValue(ByVal PrimaryDecrement() As Double, ByVal PrimaryLastRow As Integer, ByVal PrimarySelectDecrement() As Double, ByVal PrimarySelectLastRow As Integer, ByVal SecondaryDecrement() As Double, ByVal SecondaryLastRow As Integer, ByVal SecondarySelectDecrement() As Double, ByVal SecondarySelectLastRow As Integer, ByVal PrimaryDecrementType As String, ByVal SecondaryDecrementType As String, ByVal RateCount As Long, ByVal RateSegments() As GlobalState.Point2D, ByVal Timing As Integer, ByVal StartStatus As Object, ByVal PaymentsPerYear As Integer, ByVal PaymentTiming As String, ByVal StartRow As Integer, ByVal SelectRow As Integer, ByVal PaymentStartRow As Integer, ByVal PaymentRows As Integer, ByVal CertainRows As Integer) As Double
            ' Any runtime error, such as an index past an array end, returns the number in string
            ' 17996 instead of raising.
            On Error GoTo ErrorHandler
            Dim Result As Double = 0.0
            Dim SurvivalProduct, DiscountProduct As Double
            Dim DeferralRows, CertainPaymentRows, LifePaymentRows, SelectOffset As Integer
            Dim PeriodFactor, CertainValue, TimingAdjustment As Double
            Dim PayInAdvance As Boolean
            Dim EndDiscount, EndSurvival As Double
            Dim SegmentIndex, PeriodIndex, RowIndex, SelectIndex, PaymentIndex, Frequency, ExtraRows As Integer
            ' Arrays are indexed by the row number itself, from 0 to SecondaryLastRow.
            Dim Survival(SecondaryLastRow) As Double
            Dim Rates(SecondaryLastRow) As Double
            Dim Discount(SecondaryLastRow) As Double
            Dim GrowthRates(SecondaryLastRow) As Double
            Dim GrowthFactors(SecondaryLastRow) As Double

            Frequency = PaymentsPerYear
            DeferralRows = PaymentStartRow - StartRow
            ' Payment rows are clamped to those left in the table, not below 0. Example: 30 rows
            ' from row 80 with SecondaryLastRow 100 leave 21.
            Dim AvailableRows As Integer = CInt(TextUtilities.Max(TextUtilities.Min(PaymentRows, SecondaryLastRow - PaymentStartRow + 1), 0))
            ' This is capped by PaymentRows but not by the table end, so a certain period can run
            ' past SecondaryLastRow. ExtraRows covers that case.
            CertainPaymentRows = CInt(TextUtilities.Min(CertainRows, PaymentRows))
            ' With this sizing the last life row is never past SecondaryLastRow, so the life loops
            ' stay inside the table.
            LifePaymentRows = CInt(TextUtilities.Max(AvailableRows - CertainPaymentRows, 0))
            SelectOffset = SelectRow - StartRow
            PayInAdvance = UCase(PaymentTiming) = StringTable.GetString(18098)

            'Initialize decrement arrays
            For RowIndex = StartRow To SecondaryLastRow
                Survival(RowIndex) = 1.0
            Next RowIndex

            If DeferralRows > 0 Then
                'Calculate decrement arrays for the deferral period
                If UCase(PrimaryDecrementType) = StringTable.GetString(17990) Then
                    For RowIndex = StartRow To PaymentStartRow - 1
                        Survival(RowIndex) = 1.0 - PrimaryDecrement(RowIndex)
                    Next RowIndex
                Else
                    For RowIndex = StartRow To PaymentStartRow - 1
                        ' The select row is clamped to 0..PrimarySelectLastRow, so rows past the
                        ' select table reuse its last entry.
                        SelectIndex = CInt(TextUtilities.Min(TextUtilities.Max(RowIndex + SelectOffset, 0), PrimarySelectLastRow))
                        Survival(RowIndex) = (1.0 - PrimaryDecrement(RowIndex)) * (1.0 - PrimarySelectDecrement(SelectIndex))
                    Next RowIndex
                End If
            End If

            'Calculate decrement arrays for the payment period
            If UCase(SecondaryDecrementType) = StringTable.GetString(17990) Then
                For RowIndex = PaymentStartRow To SecondaryLastRow
                    Survival(RowIndex) = 1.0 - SecondaryDecrement(RowIndex)
                Next RowIndex
            Else
                For RowIndex = PaymentStartRow To SecondaryLastRow
                    SelectIndex = CInt(TextUtilities.Min(TextUtilities.Max(RowIndex + SelectOffset, 0), SecondarySelectLastRow))
                    Survival(RowIndex) = (1.0 - SecondaryDecrement(RowIndex)) * (1.0 - SecondarySelectDecrement(SelectIndex))
                Next RowIndex
            End If

            'Extend the arrays for a certain period that runs past the last row
            ExtraRows = CInt(TextUtilities.Max(0, PaymentStartRow + CertainPaymentRows - SecondaryLastRow))
            ' ExtraRows counts how far the certain period overruns the table. Example:
            ' PaymentStartRow 95, 10 certain rows and SecondaryLastRow 100 give 5, so the arrays
            ' grow to index 105.
            If ExtraRows > 0 Then
                ' Only Survival keeps its values, and the last row's survival is reused for the
                ' extra rows. The other arrays are cleared here, which works only because they are
                ' all filled after this point, so this block must stay before the rate loop.
                ReDim Preserve Survival(SecondaryLastRow + ExtraRows)
                For RowIndex = SecondaryLastRow + 1 To SecondaryLastRow + ExtraRows
                    Survival(RowIndex) = Survival(SecondaryLastRow)
                Next RowIndex
                ReDim Rates(SecondaryLastRow + ExtraRows)
                ReDim Discount(SecondaryLastRow + ExtraRows)
                ReDim GrowthRates(SecondaryLastRow + ExtraRows)
                ReDim GrowthFactors(SecondaryLastRow + ExtraRows)
            End If

            'Loop through the rate segments
            RowIndex = StartRow - 1
            ' Segments are read from index 1, and each fills the next X rows with rate Y. Rows
            ' past the last segment keep rate 0 and are not discounted. Example: (5, 0.03), (10,
            ' 0.04) gives 3% for the first 5 rows from StartRow and 4% for the next 10.
            For SegmentIndex = 1 To CInt(RateCount)
                ' CInt rounds a fractional X to a whole row count.
                For PeriodIndex = 1 To CInt(RateSegments(SegmentIndex).X)
                    RowIndex = RowIndex + 1
                    ' Filling stops at the array end. Both this Exit For and the outer one are
                    ' needed to leave both loops.
                    If RowIndex > SecondaryLastRow + ExtraRows Then
                        Exit For
                    End If
                    Rates(RowIndex) = RateSegments(SegmentIndex).Y
                Next PeriodIndex

                If RowIndex > SecondaryLastRow + ExtraRows Then
                    Exit For
                End If
            Next SegmentIndex

            For RowIndex = StartRow To SecondaryLastRow + ExtraRows
                ' At 4% this is 1/1.04, about 0.9615.
                Discount(RowIndex) = 1.0 / (1.0 + Rates(RowIndex))
            Next RowIndex

            ' All growth rates are 0, so every growth factor is 1 and payments are level.
            For RowIndex = StartRow To SecondaryLastRow + ExtraRows
                GrowthRates(RowIndex) = 0.0
            Next RowIndex

            GrowthFactors(StartRow) = 1.0 + GrowthRates(StartRow)

            For RowIndex = StartRow + 1 To SecondaryLastRow + ExtraRows
                GrowthFactors(RowIndex) = GrowthFactors(RowIndex - 1) * (1.0 + GrowthRates(RowIndex))
            Next RowIndex

            'Payments that depend on survival, after the certain period
            If LifePaymentRows > 0 And PaymentStartRow + CertainPaymentRows <= SecondaryLastRow Then
                DiscountProduct = 1.0
                SurvivalProduct = 1.0
                RowIndex = PaymentStartRow + CertainPaymentRows - 1

                ' Here each payment carries discount and survival through its own row. In the
                ' other branch the first payment carries factor 1 and each later one carries the
                ' factors of the rows before it. The timing adjustment is added for this branch
                ' and subtracted for the other, so change both together.
                If PayInAdvance Then
                    For PaymentIndex = 1 To LifePaymentRows
                        RowIndex = RowIndex + 1
                        If RowIndex > SecondaryLastRow Then
                            Exit For
                        End If
                        DiscountProduct *= Discount(RowIndex)
                        SurvivalProduct *= Survival(RowIndex)
                        Result += GrowthFactors(RowIndex) * DiscountProduct * SurvivalProduct
                    Next PaymentIndex
                Else
                    For PaymentIndex = 1 To LifePaymentRows
                        RowIndex = RowIndex + 1
                        If RowIndex > SecondaryLastRow Then
                            Exit For
                        End If
                        Result += GrowthFactors(RowIndex) * DiscountProduct * SurvivalProduct
                        DiscountProduct *= Discount(RowIndex)
                        SurvivalProduct *= Survival(RowIndex)
                    Next PaymentIndex
                End If

                'Adjustment for payments made more than once a year
                TimingAdjustment = (Frequency - 1) / (2 * Frequency)

                ' Above 365 payments a year the formula's limit of 0.5 is used.
                If Frequency > 365 Then
                    TimingAdjustment = 0.5
                End If

                EndDiscount = 1.0
                EndSurvival = 1.0
                For RowIndex = PaymentStartRow + CertainPaymentRows To PaymentStartRow + CertainPaymentRows + LifePaymentRows - 1
                    EndDiscount *= Discount(RowIndex)
                    EndSurvival *= Survival(RowIndex)
                Next RowIndex

                ' The adjustment is scaled by 1 minus the discount and survival over all life
                ' rows.
                TimingAdjustment *= 1.0 - EndDiscount * EndSurvival

                ' Applied only when the life sum is positive. Result holds no certain-period value
                ' yet.
                If Result > 0.0 Then
                    If PayInAdvance Then
                        Result += TimingAdjustment
                    Else
                        Result -= TimingAdjustment
                    End If
                End If
            End If

            'Payments during the certain period
            If CertainPaymentRows > 0 Then
                ' The life value is as at the end of the certain period. It is carried back to
                ' PaymentStartRow through each certain row's survival and discount before the
                ' certain value is added. Swapping these steps would scale the certain value too.
                If Result > 0.0 Then
                    PeriodFactor = 1.0
                    For RowIndex = PaymentStartRow To PaymentStartRow + CertainPaymentRows - 1
                        PeriodFactor = PeriodFactor * Survival(RowIndex) * Discount(RowIndex)
                    Next RowIndex
                    Result *= PeriodFactor
                End If

                CertainValue = 0.0
                DiscountProduct = 1.0
                If PayInAdvance Then
                    For RowIndex = PaymentStartRow To PaymentStartRow + CertainPaymentRows - 1
                        For PaymentIndex = 1 To Frequency
                            ' Each row is split into Frequency payments, each discounted by the
                            ' row's factor to the power 1/Frequency. At 4% and 12 payments that is
                            ' about 0.99674 per payment.
                            DiscountProduct *= Discount(RowIndex) ^ (1.0 / Frequency)
                            CertainValue += GrowthFactors(RowIndex) * DiscountProduct
                        Next PaymentIndex
                    Next RowIndex
                Else
                    For RowIndex = PaymentStartRow To PaymentStartRow + CertainPaymentRows - 1
                        For PaymentIndex = 1 To Frequency
                            CertainValue += GrowthFactors(RowIndex) * DiscountProduct
                            DiscountProduct *= Discount(RowIndex) ^ (1.0 / Frequency)
                        Next PaymentIndex
                    Next RowIndex
                End If

                ' Dividing by Frequency makes each row pay one unit in total.
                CertainValue /= Frequency
                Result += CertainValue
            End If

            ' When payments start at or before StartRow, no deferral factor is applied.
            If DeferralRows <= 0 Then
                Return Result
            End If

            'Discount and decrement over the deferral period
            PeriodFactor = 1.0
            For RowIndex = StartRow To StartRow + DeferralRows - 1
                PeriodFactor = PeriodFactor * Survival(RowIndex) * Discount(RowIndex)
            Next RowIndex

            Return Result * PeriodFactor
ErrorHandler:
            Return CDbl(StringTable.GetString(17996))
        End Function

        '''<summary>Returns the expected present value of a series of payments that depend on survival. In mode 2 each rate segment is valued separately with its own rate and the values are added.
        '''</summary>
        '''<param name="Mode">2 = value each rate segment separately; other values = value all segments at once.</param>
        '''<param name="RateCount">Number of entries in RateSegments.</param>
        '''<param name="RateSegments">Rate segments: X is the number of rows of a segment, Y its rate.</param>
        '''<param name="PaymentsPerYear">Number of payments in a year.</param>
        '''<param name="StartRow">The row in the input arrays where this function should start.</param>
        '''<param name="PaymentStartRow">The row in the input arrays where payments start.</param>
        '''<param name="PaymentRows">Number of rows with payments.</param>
        '''<param name="CertainRows">Number of rows at the start of the payments that do not depend on survival.</param>
        Public Function ComputeSegmentedAnnuityValue(ByVal PrimaryDecrement() As Double, ByVal PrimaryLastRow As Integer, ByVal PrimarySelectDecrement() As Double, ByVal PrimarySelectLastRow As Integer, ByVal SecondaryDecrement() As Double, ByVal SecondaryLastRow As Integer, ByVal SecondarySelectDecrement() As Double, ByVal SecondarySelectLastRow As Integer, ByVal DecrementType As String, ByVal Mode As Integer, ByVal RateCount As Long, ByVal RateSegments() As GlobalState.Point2D, ByVal PaymentsPerYear As Integer, ByVal StartRow As Integer, ByVal SelectRow As Integer, ByVal PaymentStartRow As Integer, ByVal PaymentRows As Integer, ByVal CertainRows As Integer) As Double
            ' Index 0 is unused because ComputeAnnuityValue reads segments from index 1.
            Dim SingleRate(1) As GlobalState.Point2D
            On Error GoTo ErrorHandler
            Dim SegmentValue, DeferralFactor, StartProbability, SegmentTotal, Result As Double
            Dim SegmentIndex, PriorIndex, SelectStartRow As Integer
            ' This is compared as given, without UCase, unlike the type checks in
            ' ComputeAnnuityValue.
            Dim IsSimpleDecrement As Boolean = DecrementType = StringTable.GetString(18010)
            Dim SegmentRows, SegmentStartRow, SegmentEndRow, FirstRow, SelectFirstRow As Integer
            Dim SelectOffset As Integer = SelectRow - StartRow
            SelectStartRow = PaymentStartRow + SelectOffset

            If Mode = 2 Then
                Result = 0.0
                ' This is one segment of 999 rows, so each call values its rows, up to 999 from
                ' its StartRow, at this segment's rate.
                SingleRate(1).X = 999.0
                For SegmentIndex = 1 To CInt(RateCount)
                    SingleRate(1).Y = RateSegments(SegmentIndex).Y
                    ' A segment starts after the rows of all earlier segments. Example: X values 5
                    ' and 10 with StartRow 0 put segment 2 at rows 5 to 14, with SegmentEndRow 15.
                    SegmentStartRow = StartRow
                    For PriorIndex = 1 To SegmentIndex - 1
                        SegmentStartRow = CInt(SegmentStartRow + RateSegments(PriorIndex).X)
                    Next PriorIndex
                    SegmentEndRow = CInt(SegmentStartRow + RateSegments(SegmentIndex).X)
                    ' The end row is exclusive and is kept at most SecondaryLastRow + 1.
                    SegmentEndRow = CInt(TextUtilities.Min(SegmentEndRow, SecondaryLastRow + 1))

                    'Certain payments in the segment
                    FirstRow = CInt(TextUtilities.Max(PaymentStartRow, SegmentStartRow))
                    SelectFirstRow = FirstRow + SelectOffset
                    ' The certain rows here are the overlap of the certain period with the
                    ' segment, not below 0. They do not depend on survival, so the segment is not
                    ' cut at the end of the table here.
                    SegmentRows = CInt(TextUtilities.Max(CInt(TextUtilities.Min(PaymentStartRow + CertainRows, SegmentStartRow + RateSegments(SegmentIndex).X)) - FirstRow, 0))
                    If SegmentRows <= 0 Then
                        SegmentValue = 0.0
                    Else
                        SegmentValue = CurveSheetReader.CalculateAnnuityFactor(SegmentRows, SingleRate(1).Y, PaymentsPerYear, StringTable.GetString(18092))
                    End If
                    If FirstRow <= PaymentStartRow Then
                        DeferralFactor = 1.0
                    Else
                        DeferralFactor = CurveSheetReader.CalculateDiscountFactor(FirstRow - PaymentStartRow, SingleRate(1).Y, PaymentsPerYear)
                    End If
                    ' This weight runs from StartRow to PaymentStartRow through the primary tables
                    ' at this segment's rate. A payment start past the primary table, or past its
                    ' select table for the simple type, gives 0.
                    If PaymentStartRow <= StartRow Then
                        StartProbability = 1.0
                    ElseIf PaymentStartRow > PrimaryLastRow Or (IsSimpleDecrement And SelectStartRow > PrimarySelectLastRow) Then
                        StartProbability = 0.0
                    Else
                        StartProbability = ComputeAnnuityValue(PrimaryDecrement, PrimaryLastRow, PrimarySelectDecrement, PrimarySelectLastRow, PrimaryDecrement, PrimaryLastRow, PrimarySelectDecrement, PrimarySelectLastRow, DecrementType, DecrementType, 1L, SingleRate, 0, 0.0, 1, StringTable.GetString(18092), StartRow, SelectRow, PaymentStartRow, 1, 0)
                    End If
                    SegmentTotal = SegmentValue * DeferralFactor * StartProbability
                    Result += SegmentTotal

                    'Payments in the segment that depend on survival
                    FirstRow = CInt(TextUtilities.Max(PaymentStartRow + CertainRows, SegmentStartRow))
                    ' The select row moves with FirstRow by the same offset.
                    SelectFirstRow = FirstRow + SelectOffset
                    SegmentRows = CInt(TextUtilities.Max(CInt(TextUtilities.Min(PaymentStartRow + PaymentRows, SegmentEndRow)) - FirstRow, 0))
                    If FirstRow > SecondaryLastRow Or (IsSimpleDecrement And SelectFirstRow > SecondarySelectLastRow) Then
                        SegmentValue = 0.0
                    ElseIf SegmentRows <= 0 Then
                        SegmentValue = 0.0
                    Else
                        SegmentValue = ComputeAnnuityValue(SecondaryDecrement, SecondaryLastRow, SecondarySelectDecrement, SecondarySelectLastRow, SecondaryDecrement, SecondaryLastRow, SecondarySelectDecrement, SecondarySelectLastRow, DecrementType, DecrementType, 1L, SingleRate, 0, 0.0, PaymentsPerYear, StringTable.GetString(18092), FirstRow, SelectFirstRow, FirstRow, SegmentRows, 0)
                    End If
                    If FirstRow <= PaymentStartRow Then
                        DeferralFactor = 1.0
                    ElseIf FirstRow > SecondaryLastRow Or (IsSimpleDecrement And SelectFirstRow > SecondarySelectLastRow) Then
                        DeferralFactor = 0.0
                    Else
                        ' This factor covers the rows from PaymentStartRow to the segment's first
                        ' life row, through the secondary tables.
                        DeferralFactor = ComputeAnnuityValue(SecondaryDecrement, SecondaryLastRow, SecondarySelectDecrement, SecondarySelectLastRow, SecondaryDecrement, SecondaryLastRow, SecondarySelectDecrement, SecondarySelectLastRow, DecrementType, DecrementType, 1L, SingleRate, 0, 0.0, 1, StringTable.GetString(18092), PaymentStartRow, SelectStartRow, FirstRow, 1, 0)
                    End If
                    If PaymentStartRow <= StartRow Then
                        StartProbability = 1.0
                    ElseIf PaymentStartRow > PrimaryLastRow Or (IsSimpleDecrement And SelectStartRow > PrimarySelectLastRow) Then
                        StartProbability = 0.0
                    Else
                        StartProbability = ComputeAnnuityValue(PrimaryDecrement, PrimaryLastRow, PrimarySelectDecrement, PrimarySelectLastRow, PrimaryDecrement, PrimaryLastRow, PrimarySelectDecrement, PrimarySelectLastRow, DecrementType, DecrementType, 1L, SingleRate, 0, 0.0, 1, StringTable.GetString(18092), StartRow, SelectRow, PaymentStartRow, 1, 0)
                    End If
                    SegmentTotal = SegmentValue * DeferralFactor * StartProbability
                    Result += SegmentTotal
                Next SegmentIndex
            Else
                ' Other modes value all segments in one call.
                Result = ComputeAnnuityValue(PrimaryDecrement, PrimaryLastRow, PrimarySelectDecrement, PrimarySelectLastRow, SecondaryDecrement, SecondaryLastRow, SecondarySelectDecrement, SecondarySelectLastRow, DecrementType, DecrementType, RateCount, RateSegments, 0, 0.0, PaymentsPerYear, StringTable.GetString(18092), StartRow, SelectRow, PaymentStartRow, PaymentRows, CertainRows)
            End If

            Return Result
ErrorHandler:
            Return CDbl(StringTable.GetString(17996))
        End Function

        ''' <summary>
        ''' A Module's Sub New runs once before first use. If Validate throws, the caller gets a
        ''' type initialization error, not the functions' On Error result.
        ''' </summary>
        Sub New()
            System.ComponentModel.LicenseManager.Validate(GetType(OptionPricer))
        End Sub
    End Module
End Namespace
