' Computes actuarial values for Excel worksheets: single-life and joint-and-survivor annuity
' factors, annuities certain, conversion factors, actuarial equivalence ratios and a value from a
' mortality curve alone, plus direct reads from loaded rate tables. Each factor function returns
' #N/A when reporting is disabled. It then validates its arguments through CurveSheetReader and
' loads the mortality curves and interest points it needs. Next it calls an ActuarialHelpers
' routine at the whole ages around each fractional age and blends the results by linear, bilinear
' or trilinear interpolation before rounding to the requested digits. Each factor and lookup
' function sends runtime errors and failed checks to a handler that returns #VALUE!. The lookups
' read tables held in GlobalState and MortalityModule; the class is license-checked when the type
' is first used and sets up the report module when the add-in initializes.
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports System.ComponentModel
Imports App.Runtime
Imports ExcelActuarial
Imports ExcelMortality
Imports ExcelReporting
Imports Reporting
Imports SpreadsheetCurves
Imports TextTransforms

Namespace DorsaVan

    ''' <summary>
    ''' The dual COM class interface, fixed GUID and ProgId let COM callers reach the public
    ''' functions of this class by name. The LicenseProvider attribute names the provider that
    ''' LicenseManager.Validate consults in the shared constructor below.
    ''' </summary>
    <ClassInterface(ClassInterfaceType.AutoDual), _
     LicenseProvider(GetType(LicenseHost.AppLicenseProvider)), _
     Guid("535C19C5-0A5A-4B5A-BC0B-1D8BFB0AE591"), _
     ProgId("DorsaVan.Main")> _
    Public Class Main
        Inherits ADXExcelAddinModule

#Region "Initialize Environment"

        ''' <summary>
        ''' Casts the Add-in Express host object to the Excel application interface, so code here
        ''' can use Excel members such as Caller without repeating the cast.
        ''' </summary>
        Public ReadOnly Property ExcelApp() As Excel._Application
            Get
                Return CType(HostApplication, Excel._Application)
            End Get
        End Property

#End Region

#Region "Workbook Functions"

        ''' <summary>
        ''' Returns a single-life annuity factor for a life aged calcAge whose benefit starts at
        ''' benStartAge. It interpolates over the fractional parts of both the deferral (benStartAge
        ''' minus calcAge) and the start age. Failed validation, a curve or interest table that
        ''' cannot load, or a start age past a curve's end age all give #VALUE!; a disabled report
        ''' gives #N/A. ActEquiv calls this with iBenPeriod 999 and no guarantee.
        ''' </summary>
        Public Function PVFacSingle(ByVal defMortTable As Object, ByVal defMortAgeShift As Integer, ByVal immMortTable As Object, ByVal immMortAgeShift As Integer, _
                                    ByVal interestCode As Integer, ByVal interestRange As Object, ByVal payPeriodCount As Integer, _
                                    ByVal calcAge As Double, ByVal benStartAge As Double, ByVal iBenPeriod As Integer, ByVal iYrsGuaranteed As Integer, _
                                    ByVal numberOfDigits As Integer) As Object

            ' Any runtime error in the body, including one raised inside a helper call, jumps to
            ' ErrHandler and reaches the cell as #VALUE! instead of propagating to the host.
            On Error GoTo ErrHandler

            Dim defBenEndAge As Integer
            Dim immBenEndAge As Integer
            Dim interestTableCount As Integer
            Dim value As Object

            ' t4 is the deferral and t1 the start age; t2 and t3 are their whole parts, and t5 and
            ' t6 the next whole numbers, which together bound the interpolation cell.
            Dim t1 As Double, t2 As Integer, t3 As Integer, t4 As Double, t5 As Integer, t6 As Integer
            Dim ix1 As Double, ix2 As Double, ix3 As Double, ix4 As Double

            Dim defMort() As Double
            Dim immMort() As Double
            Dim interestRates() As GlobalState.Point2D
            Dim NYears As Long
            Dim defV As MortalityModule.DecrementInput
            Dim immV As MortalityModule.DecrementInput

            Dim i As Integer

            ' Both decrement inputs are created up front so TryLoadCurve can fill them. defV is
            ' passed to every helper call even on the path where the deferred curve is never
            ' loaded.
            defV = New MortalityModule.DecrementInput
            immV = New MortalityModule.DecrementInput

            ' Tested before any validation, so a disabled report yields #N/A even when the other
            ' arguments are bad.
            If Not ExcelReport.IsEnabled Then Return CVErr(ADXxlCVError.xlErrNA)

            Dim callerAddress As String = CType(ExcelApp.Caller, Excel.Range).Address()
            value = 0
            Dim vars As Integer = -1

            'Input Validation
            If Not CurveSheetReader.IsAtLeastOne(payPeriodCount) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeAmount(calcAge) Then GoTo ErrHandler
            If Not CurveSheetReader.IsValidStartAge(benStartAge) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeCount(iBenPeriod) Then GoTo ErrHandler
            If Not CurveSheetReader.IsWithinMaxTerm(iYrsGuaranteed) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeIndex(numberOfDigits) Then GoTo ErrHandler
            ' A benefit may not start before the calculation age; this also keeps the deferral t4
            ' at zero or above, so every interpolation weight below stays between 0 and 1.
            If calcAge > benStartAge Then GoTo ErrHandler

            ' The immediate curve is always required. Loading it also sets immBenEndAge, and a
            ' start age beyond it is an error here, whereas the joint function returns 0 in the
            ' same case.
            If Not CurveSheetReader.TryLoadCurve(immMortTable, immMortAgeShift, immBenEndAge, immMort, immV) Then GoTo ErrHandler
            If benStartAge > immBenEndAge Then GoTo ErrHandler
            ' Given the earlier check, calcAge >= benStartAge only holds when the two are equal,
            ' meaning no deferral, so the deferred curve is not loaded at all. Otherwise the
            ' deferred curve must load and reach benStartAge; if it does not, control skips the
            ' whole block, falls into ErrHandler and returns #VALUE!.
            If (calcAge >= benStartAge) OrElse (CurveSheetReader.TryLoadCurve(defMortTable, defMortAgeShift, _
                                                             defBenEndAge, defMort, defV) AndAlso Not benStartAge > defBenEndAge) Then
                ' Interest points are loaded only after both curves pass, and a failure here is
                ' reported the same way as a bad curve.
                If Not CurveSheetReader.TryLoadPoints(interestCode, interestRange, interestRates, NYears, interestTableCount) Then GoTo ErrHandler

                Dim guaranteedYears As Integer
                ' The guarantee cannot outlast the benefit period: iYrsGuaranteed 10 with
                ' iBenPeriod 5 gives 5 guaranteed years.
                guaranteedYears = TextUtilities.Min(iYrsGuaranteed, iBenPeriod)

                ' Worked example: calcAge 60.5 and benStartAge 65.25 give t4 4.75, t2 4, t5 5,
                ' then t1 65.25, t3 65, t6 66.
                t4 = benStartAge - calcAge
                t2 = Int(t4)
                t5 = t2 + 1

                t1 = benStartAge
                t3 = Int(t1)
                t6 = t3 + 1

                ' Corners that are not computed keep these zeros. They are exactly the corners
                ' whose weight in the formula below is 0, so they drop out of the result.
                ix1 = 0
                ix2 = 0
                ix3 = 0
                ix4 = 0

                ' Only corners with a non-zero weight are evaluated: one call when both values are
                ' whole, two when one is fractional, four when both are. The first argument is the
                ' whole calculation age for the corner (start-age corner minus deferral corner),
                ' and the start-age corner is passed separately. With the example above the four
                ' calls use 61/65, 60/65, 62/66 and 61/66.
                If (t4 = t2 And t1 = t3) Then
                    Call ActuarialHelpers.ComputeFirstActuarialValue(t3 - t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, t3, iBenPeriod, guaranteedYears, _
                            numberOfDigits, ix1)

                ElseIf (t4 <> t2 And t1 = t3) Then
                    ' Fractional deferral only: the second corner adds a year of deferral (t5), so
                    ' its calculation age drops by one while the start age stays at t3; the result
                    ' lands in ix2.
                    Call ActuarialHelpers.ComputeFirstActuarialValue(t3 - t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, t3, iBenPeriod, guaranteedYears, _
                            numberOfDigits, ix1)
                    Call ActuarialHelpers.ComputeFirstActuarialValue(t3 - t5, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, t3, iBenPeriod, guaranteedYears, _
                            numberOfDigits, ix2)

                ElseIf (t4 = t2 And t1 <> t3) Then
                    ' Fractional start age only: the second corner moves the start age to t6 with
                    ' the same whole deferral, so the calculation age also rises by one; the
                    ' result lands in ix3.
                    Call ActuarialHelpers.ComputeFirstActuarialValue(t3 - t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, t3, iBenPeriod, guaranteedYears, _
                            numberOfDigits, ix1)
                    Call ActuarialHelpers.ComputeFirstActuarialValue(t6 - t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, t6, iBenPeriod, guaranteedYears, _
                            numberOfDigits, ix3)

                Else
                    ' Both values fractional, so all four corners of the cell are evaluated, with
                    ' ix4 taking one more year of both deferral and start age.
                    Call ActuarialHelpers.ComputeFirstActuarialValue(t3 - t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, t3, iBenPeriod, guaranteedYears, _
                            numberOfDigits, ix1)
                    Call ActuarialHelpers.ComputeFirstActuarialValue(t3 - t5, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, t3, iBenPeriod, guaranteedYears, _
                            numberOfDigits, ix2)
                    Call ActuarialHelpers.ComputeFirstActuarialValue(t6 - t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, t6, iBenPeriod, guaranteedYears, _
                            numberOfDigits, ix3)
                    Call ActuarialHelpers.ComputeFirstActuarialValue(t6 - t5, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, t6, iBenPeriod, guaranteedYears, _
                            numberOfDigits, ix4)
                End If

                ' A numberOfDigits of 999 or more switches to a lookup mode, but only when
                ' deferral and start age are both whole. The looked-up index is numberOfDigits
                ' minus 999, so 1064 reads age 65. When either value is fractional the mode is
                ' ignored and the usual interpolated value is returned.
                If numberOfDigits >= 999 Then
                    If t4 = t2 And t1 = t3 Then
                        i = numberOfDigits - 999
                        ' Ages before the start age are read from the deferred curve, ages past
                        ' the immediate curve's end give 1, and the rest come from the immediate
                        ' curve.
                        If (i < t3) Then
                            If (Int(calcAge) >= t3) Then
                                ' With whole values, Int(calcAge) >= t3 only when calcAge equals
                                ' the start age; the deferred curve was then never loaded, so 0 is
                                ' returned instead of reading defMort.
                                Return 0
                            Else
                                Return defMort(i)
                            End If
                        ElseIf (i > immBenEndAge) Then
                            Return 1
                        Else
                            Return immMort(i)
                        End If
                    End If
                End If

                ' Bilinear interpolation: each corner is weighted by its distance to the opposite
                ' bounds. For the example the weights are 0.25×0.75 = 0.1875 for ix1, 0.25×0.25 =
                ' 0.0625 for ix3, 0.75×0.75 = 0.5625 for ix2 and 0.75×0.25 = 0.1875 for ix4,
                ' summing to 1. ix2 is the extra-deferral corner and ix3 the later-start corner.
                value = (t5 - t4) * (t6 - t1) * ix1 + (t5 - t4) * (t1 - t3) * ix3 + (t4 - t2) * (t6 - t1) * ix2 + (t4 - t2) * (t1 - t3) * ix4
                ' Rounds to numberOfDigits through the shared rounding helper, using a format
                ' entry from the string table; every factor function in this class ends with the
                ' same call.
                Return TextUtilities.RoundToPlaces(value, ResourceStrings.StringTable.GetString(17984), numberOfDigits)
            End If

' Reached by an explicit GoTo after a failed check, by the On Error jump, and by falling through
' when the deferred-curve condition above is false.
ErrHandler:
            Return CVErr(ADXxlCVError.xlErrValue)
        End Function
        ''' <summary>
        ''' Joint-and-survivor annuity factor: a primary and a secondary life, each with deferred
        ''' and immediate curves, interpolated over three quantities, namely the deferral, the
        ''' primary start age and the secondary's age at benefit start. annuityType (0 to 3),
        ''' pctContinued and iOrigGuarantee pass unchanged to the helper. Unlike PVFacSingle, a
        ''' start age beyond any curve's end returns 0 rather than #VALUE!.
        ''' </summary>
        Public Function PresentValueJointSurvivor(ByVal prmDefMortTable As Object, ByVal prmDefMortAgeShift As Integer, ByVal secDefMortTable As Object, _
                                ByVal secDefMortAgeShift As Integer, ByVal prmImmMortTable As Object, ByVal prmImmMortAgeShift As Integer, _
                                ByVal secImmMortTable As Object, ByVal secImmMortAgeShift As Integer, ByVal interestCode As Integer, _
                                ByVal interestRange As Object, ByVal payPeriodCount As Integer, ByVal annuityType As Integer, _
                                ByVal pctContinued As Double, ByVal iOrigGuarantee As Integer, ByVal prmCalcAge As Double, _
                                ByVal secCalcAge As Double, ByVal benStartAge As Double, ByVal iBenPeriod As Integer, _
                                ByVal iYrsGuaranteed As Integer, ByVal numberOfDigits As Integer) As Object

            On Error GoTo ErrHandler

            Dim prmDefBenEndAge As Integer
            Dim prmImmBenEndAge As Integer
            Dim secDefBenEndAge As Integer
            Dim secImmBenEndAge As Integer
            Dim interestTableCount As Integer
            Dim value As Object

            Dim t2 As Integer, t3 As Integer, t4 As Double, t5 As Integer
            Dim t6 As Double, t7 As Integer, t8 As Integer, t10 As Double, t11 As Integer
            Dim ix1 As Double, ix2 As Double, ix3 As Double, ix4 As Double
            Dim ix5 As Double, ix6 As Double, ix7 As Double, ix8 As Double

            Dim prmDefMort() As Double, secDefMort() As Double, prmImmMort() As Double, secImmMort() As Double
            Dim interestRates() As GlobalState.Point2D
            Dim NYears As Long
            Dim secDefV As MortalityModule.DecrementInput, secImmV As MortalityModule.DecrementInput
            Dim prmDefV As MortalityModule.DecrementInput, prmImmV As MortalityModule.DecrementInput

            ' vars1 and vars2 start at -1, and the same two variables are handed to every corner
            ' call in turn.
            Dim vars1 As Integer = -1, vars2 As Integer = -1

            value = 0

            If Not ExcelReport.IsEnabled Then Return CVErr(ADXxlCVError.xlErrNA)

            If Not CurveSheetReader.IsAtLeastOne(payPeriodCount) Then GoTo ErrHandler
            If Not CurveSheetReader.IsInRange(annuityType, 0, 3) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeValue(pctContinued) Then GoTo ErrHandler
            ' The original guarantee is validated only for annuity type 3; for other types any
            ' value passes through to the helper.
            If annuityType = 3 Then If Not CurveSheetReader.IsWithinMaxTerm(iOrigGuarantee) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeAmount(prmCalcAge) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeAmount(secCalcAge) Then GoTo ErrHandler
            If Not CurveSheetReader.IsValidStartAge(benStartAge) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeCount(iBenPeriod) Then GoTo ErrHandler
            If Not CurveSheetReader.IsWithinMaxTerm(iYrsGuaranteed) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeIndex(numberOfDigits) Then GoTo ErrHandler
            ' Only the primary age is compared with the start age; a secondary age above it simply
            ' moves the secondary's start age later.
            If prmCalcAge > benStartAge Then GoTo ErrHandler

            If Not CurveSheetReader.TryLoadCurve(prmImmMortTable, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmImmV) Then GoTo ErrHandler
            ' Returns the preset 0, not an error, when the start age lies past the primary
            ' immediate curve.
            If benStartAge > prmImmBenEndAge Then Return value
            If Not CurveSheetReader.TryLoadCurve(secImmMortTable, secImmMortAgeShift, secImmBenEndAge, secImmMort, secImmV) Then GoTo ErrHandler
            ' The secondary reaches benefit start at benStartAge shifted by the age gap: primary
            ' 60, secondary 57 and start 65 put the secondary at 62, which must not exceed the
            ' secondary immediate end age.
            If benStartAge + (secCalcAge - prmCalcAge) > secImmBenEndAge Then Return value

            ' With no deferral, meaning the primary is already at the start age, neither deferred
            ' curve is loaded and their end-age checks are skipped.
            If prmCalcAge < benStartAge Then
                If Not CurveSheetReader.TryLoadCurve(prmDefMortTable, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, prmDefV) Then GoTo ErrHandler
                If benStartAge > prmDefBenEndAge Then Return value
                If Not CurveSheetReader.TryLoadCurve(secDefMortTable, secDefMortAgeShift, secDefBenEndAge, secDefMort, secDefV) Then GoTo ErrHandler
                If benStartAge + (secCalcAge - prmCalcAge) > secDefBenEndAge Then Return value
            End If

            ' Reached only after every curve check passes, since a curve that ends too early has
            ' already returned 0.
            If Not CurveSheetReader.TryLoadPoints(interestCode, interestRange, interestRates, NYears, interestTableCount) Then GoTo ErrHandler

            Dim sAge As Double
            Dim guaranteedYears As Integer
            guaranteedYears = TextUtilities.Min(iYrsGuaranteed, iBenPeriod)
            ' sAge is the secondary's age when benefits start. It is interpolated on its own
            ' because its fraction need not match that of benStartAge.
            sAge = benStartAge + (secCalcAge - prmCalcAge)

            ' Three cells: t4, t2 and t5 for the deferral, t6, t3 and t7 for the primary start
            ' age, and t10, t8 and t11 for the secondary start age.
            t4 = benStartAge - prmCalcAge
            t2 = Int(t4)
            t5 = t2 + 1

            t6 = benStartAge
            t3 = Int(t6)
            t7 = t3 + 1

            t10 = sAge
            t8 = Int(t10)
            t11 = t8 + 1

            ix1 = 0
            ix5 = 0
            ix3 = 0
            ix2 = 0
            ix7 = 0
            ix6 = 0
            ix4 = 0
            ix8 = 0

            ' The eight branches cover every mix of whole or fractional deferral, primary age and
            ' secondary age, evaluating one, two, four or eight corners. Each call gets the
            ' primary and secondary calculation ages for its corner (age corner minus deferral
            ' corner) plus the primary start-age corner, so the deferral corner shifts both lives
            ' together.
            If t4 = t2 And t6 = t3 And t10 = t8 Then
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix1)
            ElseIf t4 <> t2 And t6 = t3 And t10 = t8 Then
                ' Fractional deferral: ix5 is the corner with one more deferral year, so both
                ' calculation ages fall by one while the start age stays at t3.
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix1)
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t5, t8 - t5, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix5)
            ElseIf t4 = t2 And t6 <> t3 And t10 = t8 Then
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix1)
                ' Fractional primary start age: ix3 uses start age t7 and primary calculation age
                ' t7 minus t2, leaving the secondary calculation age unchanged.
                Call ActuarialHelpers.ComputeJointActuarialValue(t7 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t7, iBenPeriod, guaranteedYears, numberOfDigits, ix3)
            ElseIf t4 = t2 And t6 = t3 And t10 <> t8 Then
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix1)
                ' Fractional secondary age: ix2 changes only the secondary calculation age, to t11
                ' minus t2. Example: primary 60, secondary 57.5, start 65 give t8 62 and t11 63,
                ' so ix1 uses 60/57 and ix2 uses 60/58, each weighted 0.5.
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t11 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix2)
            ElseIf t4 <> t2 And t6 <> t3 And t10 = t8 Then
                ' Deferral and primary start age fractional, secondary whole: the four corners
                ' ix1, ix3, ix5 and ix7 all share the secondary corner t8.
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix1)
                Call ActuarialHelpers.ComputeJointActuarialValue(t7 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t7, iBenPeriod, guaranteedYears, numberOfDigits, ix3)
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t5, t8 - t5, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix5)
                Call ActuarialHelpers.ComputeJointActuarialValue(t7 - t5, t8 - t5, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t7, iBenPeriod, guaranteedYears, numberOfDigits, ix7)
            ElseIf t4 <> t2 And t6 = t3 And t10 <> t8 Then
                ' Deferral and secondary age fractional, primary start age whole: ix1, ix2, ix5
                ' and ix6 all keep start age t3.
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix1)
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t11 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix2)
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t5, t8 - t5, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix5)
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t5, t11 - t5, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix6)
            ElseIf t4 = t2 And t6 <> t3 And t10 <> t8 Then
                ' Both start ages fractional, deferral whole: ix1 to ix4 all use deferral t2.
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix1)
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t11 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix2)
                Call ActuarialHelpers.ComputeJointActuarialValue(t7 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t7, iBenPeriod, guaranteedYears, numberOfDigits, ix3)
                Call ActuarialHelpers.ComputeJointActuarialValue(t7 - t2, t11 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t7, iBenPeriod, guaranteedYears, numberOfDigits, ix4)
            Else
                ' All three fractional, so all eight corners. Index map: 1 all low, 2 high
                ' secondary, 3 high primary, 4 high primary and secondary, 5 high deferral, 6 high
                ' deferral and secondary, 7 high deferral and primary, 8 all high.
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix1)
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t5, t8 - t5, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix5)
                Call ActuarialHelpers.ComputeJointActuarialValue(t7 - t2, t8 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t7, iBenPeriod, guaranteedYears, numberOfDigits, ix3)
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t2, t11 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix2)
                Call ActuarialHelpers.ComputeJointActuarialValue(t7 - t5, t8 - t5, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t7, iBenPeriod, guaranteedYears, numberOfDigits, ix7)
                Call ActuarialHelpers.ComputeJointActuarialValue(t3 - t5, t11 - t5, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t3, iBenPeriod, guaranteedYears, numberOfDigits, ix6)
                Call ActuarialHelpers.ComputeJointActuarialValue(t7 - t2, t11 - t2, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t7, iBenPeriod, guaranteedYears, numberOfDigits, ix4)
                Call ActuarialHelpers.ComputeJointActuarialValue(t7 - t5, t11 - t5, vars1, vars2, prmImmV, prmImmMortAgeShift, prmImmBenEndAge, prmImmMort, prmDefV, prmDefMortAgeShift, prmDefBenEndAge, prmDefMort, _
                        secImmV, secImmMortAgeShift, secImmBenEndAge, secImmMort, secDefV, secDefMortAgeShift, secDefBenEndAge, secDefMort, interestCode, interestRates, NYears, interestTableCount, _
                        payPeriodCount, annuityType, pctContinued, iOrigGuarantee, t7, iBenPeriod, guaranteedYears, numberOfDigits, ix8)
            End If

            ' Trilinear interpolation: each term multiplies its corner's three weights, where a
            ' low corner weighs (upper bound minus value) and a high corner (value minus lower
            ' bound). A whole value makes its high weight 0 and its low weight 1, which is why the
            ' skipped corners, left at 0, never count.
            value = (t5 - t4) * (t7 - t6) * (t11 - t10) * ix1 _
                  + (t5 - t4) * (t7 - t6) * (t10 - t8) * ix2 _
                  + (t5 - t4) * (t6 - t3) * (t11 - t10) * ix3 _
                  + (t5 - t4) * (t6 - t3) * (t10 - t8) * ix4 _
                  + (t4 - t2) * (t7 - t6) * (t11 - t10) * ix5 _
                  + (t4 - t2) * (t7 - t6) * (t10 - t8) * ix6 _
                  + (t4 - t2) * (t6 - t3) * (t11 - t10) * ix7 _
                  + (t4 - t2) * (t6 - t3) * (t10 - t8) * ix8

            Return TextUtilities.RoundToPlaces(value, ResourceStrings.StringTable.GetString(17984), numberOfDigits)
' Reached only through GoTo or an On Error jump; the successful path has already returned on the
' line above.
ErrHandler:
            Return CVErr(ADXxlCVError.xlErrValue)
        End Function
        ''' <summary>
        ''' Present value of an annuity certain paying for benPeriod years after yrsDeferred years,
        ''' with no mortality; both periods may be fractional. interestCode selects the method: 0
        ''' one rate, 1 a rate per segment with discounting chained from segment to segment, 2 each
        ''' segment discounted from time 0 at its own rate.
        ''' </summary>
        Public Function PVFacCertain(ByVal interestCode As Integer, ByVal interestRange As Object, ByVal payPeriodCount As Integer, _
                                     ByVal whenPaid As String, ByVal yrsDeferred As Double, _
                                     ByVal benPeriod As Double, ByVal numberOfDigits As Integer) As Object
            On Error GoTo ErrHandler

            Dim i As Long
            Dim value As Object
            Dim interestRates() As GlobalState.Point2D
            Dim NYears As Long
            Dim interestTableCount As Integer
            Dim scaledRates() As GlobalState.Point2D
            Dim scaledCount As Long

            Dim immediatePayment As Double
            Dim deferredCertainPayment As Double

            If Not ExcelReport.IsEnabled Then Return CVErr(ADXxlCVError.xlErrNA)

            value = 0

            If Not CurveSheetReader.IsAtLeastOne(payPeriodCount) Then GoTo ErrHandler
            ' whenPaid is only checked here and is passed unchanged to every
            ' CalculateAnnuityFactor call below.
            If Not CurveSheetReader.IsPaymentTimingName(whenPaid) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeSpread(yrsDeferred) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeSpread(benPeriod) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeIndex(numberOfDigits) Then GoTo ErrHandler

            If Not CurveSheetReader.TryLoadPoints(interestCode, interestRange, interestRates, NYears, interestTableCount) Then
                GoTo ErrHandler
            Else
                ' InsertPoint builds scaledRates and scaledCount from the loaded table and
                ' yrsDeferred. Codes 1 and 2 walk these rows, treating each row's X as a segment
                ' length and Y as its rate, while code 0 reads the loaded table directly.
                Call CurveSheetReader.InsertPoint(interestRates, NYears, interestTableCount, yrsDeferred, scaledRates, scaledCount)

                Dim pVTablePeriod As Double, rate As Double
                Dim segmentEnd As Double, segmentStart As Double
                Dim delay As Double, prevRate As Double, prevPayPeriod As Double, prevDelay As Double

                Select Case interestCode
                    ' One rate taken from the first table entry: value is the annuity factor over
                    ' benPeriod times the discount factor over yrsDeferred. Later entries are not
                    ' read in this case.
                    Case 0
                        rate = interestRates(1).Y
                        immediatePayment = CurveSheetReader.CalculateAnnuityFactor(benPeriod, rate, payPeriodCount, whenPaid)
                        deferredCertainPayment = CurveSheetReader.CalculateDiscountFactor(yrsDeferred, rate, payPeriodCount)
                        value = immediatePayment * deferredCertainPayment

                    Case 1
                        prevRate = 0
                        prevPayPeriod = 0
                        segmentStart = 0
                        segmentEnd = 0
                        deferredCertainPayment = 1
                        ' Segments are laid end to end from time 0. For each, payPeriod is the
                        ' overlap of the benefit window from yrsDeferred to yrsDeferred plus
                        ' benPeriod with the segment, and delay is the part of the deferral inside
                        ' the segment. The running discount keeps all earlier factors and
                        ' multiplies in new ones each row.
                        For i = 1 To scaledCount    'Loop Through Interest Table
                            pVTablePeriod = scaledRates(i).X
                            rate = scaledRates(i).Y
                            ' segmentEnd is the running end of the current segment and
                            ' segmentStart is its start.
                            segmentEnd = segmentEnd + pVTablePeriod
                            ' Example: deferral 2, benefit 5, a 3-year segment at r1 then a
                            ' 10-year segment at r2. Segment 1 (0 to 3): payPeriod min(7,3) minus
                            ' max(2,0) = 1, delay 2. Segment 2 (3 to 13): payPeriod min(7,13)
                            ' minus max(2,3) = 4, delay max(min(2,13) minus 3, 0) = 0.
                            Dim payPeriod As Double = TextUtilities.Max(CDbl(TextUtilities.Min(yrsDeferred + benPeriod, segmentEnd) - TextUtilities.Max(yrsDeferred, segmentStart)), 0)
                            immediatePayment = CurveSheetReader.CalculateAnnuityFactor(payPeriod, rate, payPeriodCount, whenPaid)
                            ' Uses the previous row's payment span and rate, so one segment's
                            ' payment years discount the following segments only from the next row
                            ' onward; on the first row both are 0. In the example, segment 2 gains
                            ' one year at r1 here.
                            deferredCertainPayment = deferredCertainPayment * CurveSheetReader.CalculateDiscountFactor(prevPayPeriod, prevRate, payPeriodCount)
                            delay = TextUtilities.Max(TextUtilities.Min(yrsDeferred, segmentEnd) - segmentStart, 0)
                            ' The deferral time inside this segment is discounted at this
                            ' segment's rate and stays in the running product for all later rows,
                            ' so in the example segment 1's two deferral years at r1 reach segment
                            ' 2 as well.
                            deferredCertainPayment = deferredCertainPayment * CurveSheetReader.CalculateDiscountFactor(delay, rate, payPeriodCount)
                            value = value + immediatePayment * deferredCertainPayment
                            prevRate = rate
                            segmentStart = segmentStart + pVTablePeriod
                            prevPayPeriod = payPeriod
                        Next i

                    Case 2
                        segmentEnd = 0
                        segmentStart = 0
                        prevPayPeriod = 0
                        prevDelay = 0
                        value = 0
                        ' Each segment is discounted from time 0 at its own rate over delay, the
                        ' time its payments start. With the example above, segment 1 is discounted
                        ' 2 years at r1 and segment 2 is discounted 2 + 1 = 3 years at r2.
                        For i = 1 To scaledCount
                            pVTablePeriod = scaledRates(i).X
                            rate = scaledRates(i).Y
                            segmentEnd = segmentEnd + pVTablePeriod
                            Dim payPeriod As Double = TextUtilities.Max(CDbl(TextUtilities.Min(yrsDeferred + benPeriod, segmentEnd) - TextUtilities.Max(yrsDeferred, segmentStart)), 0)
                            immediatePayment = CurveSheetReader.CalculateAnnuityFactor(payPeriod, rate, payPeriodCount, whenPaid)
                            ' The first row starts at the end of the deferral; later rows start
                            ' where the previous row's payments ended. A row lying wholly inside
                            ' the deferral has payPeriod 0, so the next row's delay stays at
                            ' yrsDeferred.
                            If i = 1 Then
                                delay = yrsDeferred
                            Else
                                delay = prevDelay + prevPayPeriod
                            End If
                            deferredCertainPayment = CurveSheetReader.CalculateDiscountFactor(delay, rate, payPeriodCount)
                            value = value + immediatePayment * deferredCertainPayment
                            segmentStart = segmentStart + pVTablePeriod
                            prevPayPeriod = payPeriod
                            prevDelay = delay
                        Next i
                End Select

                ' An interestCode outside 0 to 2 that TryLoadPoints accepts matches no case,
                ' leaving value at 0, which is then rounded and returned.
                Return TextUtilities.RoundToPlaces(value, ResourceStrings.StringTable.GetString(17984), numberOfDigits)
            End If

ErrHandler:
            Return CVErr(ADXxlCVError.xlErrValue)

        End Function
        ''' <summary>
        ''' Single-life factor at calcAge that passes both the original and new guarantee periods to
        ''' the helper and interpolates linearly between the whole ages around calcAge. A failed
        ''' check or an age past the curve's end gives #VALUE!.
        ''' </summary>
        Public Function ConversionFactorCC(ByVal mortTable As Object, ByVal mortAgeShift As Integer, ByVal interestCode As Integer, _
                                 ByVal interestRange As Object, ByVal payPeriodCount As Integer, ByVal iOrigGuarantee As Integer, _
                                 ByVal iNewGuarantee As Integer, ByVal calcAge As Double, ByVal numberOfDigits As Integer) As Object

            On Error GoTo ErrHandler

            Dim interestTableCount As Integer
            Dim benEndAge As Integer
            Dim value As Object


            Dim t1 As Double, t2 As Integer, t3 As Integer
            Dim ix1 As Double, ix2 As Double

            Dim mort() As Double
            Dim interestRates() As GlobalState.Point2D
            Dim NYears As Long

            Dim v As MortalityModule.DecrementInput

            If Not ExcelReport.IsEnabled Then Return CVErr(ADXxlCVError.xlErrNA)


            value = 0
            Dim vars As Integer = -1

            If Not CurveSheetReader.IsAtLeastOne(payPeriodCount) Then GoTo ErrHandler
            If Not CurveSheetReader.IsWithinMaxTerm(iOrigGuarantee) Then GoTo ErrHandler
            If Not CurveSheetReader.IsWithinMaxTerm(iNewGuarantee) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeAmount(calcAge) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeIndex(numberOfDigits) Then GoTo ErrHandler
            If Not CurveSheetReader.TryLoadCurve(mortTable, mortAgeShift, benEndAge, mort, v) Then GoTo ErrHandler
            ' Falling out of this If runs straight into ErrHandler, so calcAge beyond benEndAge
            ' returns #VALUE!.
            If calcAge <= benEndAge Then
                If Not CurveSheetReader.TryLoadPoints(interestCode, interestRange, interestRates, NYears, interestTableCount) Then GoTo ErrHandler

                t1 = calcAge
                t2 = Int(t1)
                t3 = t2 + 1

                ix1 = 0
                ix2 = 0

                ' Example: calcAge 62.3 evaluates ages 62 and 63 and weights them 0.7 and 0.3. A
                ' whole age needs only one call, since its partner's weight is 0 and ix2 stays 0.
                If t1 = t2 Then
                    Call ActuarialHelpers.ComputeSimpleActuarialValue(t2, vars, v, mortAgeShift, benEndAge, mort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, iOrigGuarantee, iNewGuarantee, _
                            numberOfDigits, ix1)
                Else
                    Call ActuarialHelpers.ComputeSimpleActuarialValue(t2, vars, v, mortAgeShift, benEndAge, mort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, iOrigGuarantee, iNewGuarantee, _
                            numberOfDigits, ix1)
                    Call ActuarialHelpers.ComputeSimpleActuarialValue(t3, vars, v, mortAgeShift, benEndAge, mort, interestCode, _
                            interestRates, NYears, interestTableCount, payPeriodCount, iOrigGuarantee, iNewGuarantee, _
                            numberOfDigits, ix2)
                End If

                value = (t3 - t1) * ix1 + (t1 - t2) * ix2
                Return TextUtilities.RoundToPlaces(value, ResourceStrings.StringTable.GetString(17984), numberOfDigits)
            End If

ErrHandler:
            Return CVErr(ADXxlCVError.xlErrValue)
        End Function
        ''' <summary>
        ''' Joint-life factor at two current ages, bilinear in the primary and secondary ages. Here
        ''' annuityType must be 1 to 3 and iOrigGuarantee is always checked, and an age past its
        ''' curve's end is an error rather than 0, unlike the joint present-value function.
        ''' </summary>
        Public Function ConversionFactorJS(ByVal prmMortTable As Object, ByVal prmMortAgeShift As Integer, ByVal secMortTable As Object, _
                                 ByVal secMortAgeShift As Integer, ByVal interestCode As Integer, ByVal interestRange As Object, _
                                 ByVal payPeriodCount As Integer, ByVal annuityType As Integer, ByVal pctContinued As Double, _
                                 ByVal iOrigGuarantee As Integer, ByVal iNewGuarantee As Integer, ByVal prmCalcAge As Double, _
                                 ByVal secCalcAge As Double, ByVal numberOfDigits As Integer) As Object

            On Error GoTo ErrHandler

            Dim prmBenEndAge As Integer
            Dim secBenEndAge As Integer
            Dim interestTableCount As Integer
            Dim value As Object

            Dim t1 As Double, t2 As Integer, t3 As Integer, t4 As Double, t5 As Integer, t6 As Integer
            Dim ix1 As Double, ix2 As Double, ix3 As Double, ix4 As Double

            Dim prmMort() As Double, secMort() As Double
            Dim interestRates() As GlobalState.Point2D
            Dim NYears As Long
            Dim secV As MortalityModule.DecrementInput
            Dim prmV As MortalityModule.DecrementInput

            Dim vars1 As Integer = -1
            Dim vars2 As Integer = -1


            If Not ExcelReport.IsEnabled Then Return CVErr(ADXxlCVError.xlErrNA)

            value = 0

            If Not CurveSheetReader.IsAtLeastOne(payPeriodCount) Then GoTo ErrHandler
            If Not CurveSheetReader.IsInRange(annuityType, 1, 3) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeValue(pctContinued) Then GoTo ErrHandler
            If Not CurveSheetReader.IsWithinMaxTerm(iOrigGuarantee) Then GoTo ErrHandler
            If Not CurveSheetReader.IsWithinMaxTerm(iNewGuarantee) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeAmount(prmCalcAge) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeAmount(secCalcAge) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeIndex(numberOfDigits) Then GoTo ErrHandler
            If Not CurveSheetReader.TryLoadCurve(prmMortTable, prmMortAgeShift, prmBenEndAge, prmMort, prmV) Then GoTo ErrHandler
            If prmCalcAge > prmBenEndAge Then GoTo ErrHandler
            If Not CurveSheetReader.TryLoadCurve(secMortTable, secMortAgeShift, secBenEndAge, secMort, secV) Then GoTo ErrHandler
            If secCalcAge > secBenEndAge Then GoTo ErrHandler
            If Not CurveSheetReader.TryLoadPoints(interestCode, interestRange, interestRates, NYears, interestTableCount) Then GoTo ErrHandler

            ' t4, t2 and t5 bracket the primary age and t1, t3 and t6 the secondary age; ix2 is
            ' the higher primary corner and ix3 the higher secondary corner, matching their
            ' weights below.
            t4 = prmCalcAge
            t2 = Int(t4)
            t5 = t2 + 1

            t1 = secCalcAge
            t3 = Int(t1)
            t6 = t3 + 1

            ix1 = 0
            ix2 = 0
            ix3 = 0
            ix4 = 0

            ' Example: primary 65.5 and secondary 62 evaluate (65, 62) into ix1 and (66, 62) into
            ' ix2, each weighted 0.5.
            If t4 = t2 And t1 = t3 Then
                Call ActuarialHelpers.ComputeBlendedActuarialValue(t2, t3, vars1, vars2, prmV, prmMortAgeShift, prmBenEndAge, prmMort, secV, secMortAgeShift, secBenEndAge, secMort, interestCode, _
                    interestRates, NYears, interestTableCount, payPeriodCount, annuityType, pctContinued, iOrigGuarantee, iNewGuarantee, _
                    numberOfDigits, ix1)
            ElseIf t4 <> t2 And t1 = t3 Then
                Call ActuarialHelpers.ComputeBlendedActuarialValue(t2, t3, vars1, vars2, prmV, prmMortAgeShift, prmBenEndAge, prmMort, secV, secMortAgeShift, secBenEndAge, secMort, interestCode, _
                    interestRates, NYears, interestTableCount, payPeriodCount, annuityType, pctContinued, iOrigGuarantee, iNewGuarantee, _
                    numberOfDigits, ix1)
                Call ActuarialHelpers.ComputeBlendedActuarialValue(t5, t3, vars1, vars2, prmV, prmMortAgeShift, prmBenEndAge, prmMort, secV, secMortAgeShift, secBenEndAge, secMort, interestCode, _
                    interestRates, NYears, interestTableCount, payPeriodCount, annuityType, pctContinued, iOrigGuarantee, iNewGuarantee, _
                    numberOfDigits, ix2)
            ElseIf t4 = t2 And t1 <> t3 Then
                Call ActuarialHelpers.ComputeBlendedActuarialValue(t2, t3, vars1, vars2, prmV, prmMortAgeShift, prmBenEndAge, prmMort, secV, secMortAgeShift, secBenEndAge, secMort, interestCode, _
                    interestRates, NYears, interestTableCount, payPeriodCount, annuityType, pctContinued, iOrigGuarantee, iNewGuarantee, _
                    numberOfDigits, ix1)
                Call ActuarialHelpers.ComputeBlendedActuarialValue(t2, t6, vars1, vars2, prmV, prmMortAgeShift, prmBenEndAge, prmMort, secV, secMortAgeShift, secBenEndAge, secMort, interestCode, _
                    interestRates, NYears, interestTableCount, payPeriodCount, annuityType, pctContinued, iOrigGuarantee, iNewGuarantee, _
                    numberOfDigits, ix3)
            Else
                Call ActuarialHelpers.ComputeBlendedActuarialValue(t2, t3, vars1, vars2, prmV, prmMortAgeShift, prmBenEndAge, prmMort, secV, secMortAgeShift, secBenEndAge, secMort, interestCode, _
                    interestRates, NYears, interestTableCount, payPeriodCount, annuityType, pctContinued, iOrigGuarantee, iNewGuarantee, _
                    numberOfDigits, ix1)
                Call ActuarialHelpers.ComputeBlendedActuarialValue(t5, t3, vars1, vars2, prmV, prmMortAgeShift, prmBenEndAge, prmMort, secV, secMortAgeShift, secBenEndAge, secMort, interestCode, _
                    interestRates, NYears, interestTableCount, payPeriodCount, annuityType, pctContinued, iOrigGuarantee, iNewGuarantee, _
                    numberOfDigits, ix2)
                Call ActuarialHelpers.ComputeBlendedActuarialValue(t2, t6, vars1, vars2, prmV, prmMortAgeShift, prmBenEndAge, prmMort, secV, secMortAgeShift, secBenEndAge, secMort, interestCode, _
                    interestRates, NYears, interestTableCount, payPeriodCount, annuityType, pctContinued, iOrigGuarantee, iNewGuarantee, _
                    numberOfDigits, ix3)
                Call ActuarialHelpers.ComputeBlendedActuarialValue(t5, t6, vars1, vars2, prmV, prmMortAgeShift, prmBenEndAge, prmMort, secV, secMortAgeShift, secBenEndAge, secMort, interestCode, _
                    interestRates, NYears, interestTableCount, payPeriodCount, annuityType, pctContinued, iOrigGuarantee, iNewGuarantee, _
                    numberOfDigits, ix4)
            End If

            ' The four weights sum to 1. Any corner not evaluated keeps 0 and also has weight 0.
            value = (t5 - t4) * (t6 - t1) * ix1 _
                    + (t5 - t4) * (t1 - t3) * ix3 _
                    + (t4 - t2) * (t6 - t1) * ix2 _
                    + (t4 - t2) * (t1 - t3) * ix4

            Return TextUtilities.RoundToPlaces(value, ResourceStrings.StringTable.GetString(17984), numberOfDigits)
ErrHandler:
            Return CVErr(ADXxlCVError.xlErrValue)
        End Function
        ''' <summary>
        ''' Single-life factor with a benefit reduction: it interpolates over calcAge like
        ''' ConversionFactorCC, then tests the result against benReduction. If the factor times
        ''' nfBenefit is at least benReduction, that factor is returned. Otherwise the factor is
        ''' computed again with the helper's final flag True and the raw ageBenReduced.
        ''' </summary>
        Public Function ConversionFactorLI(ByVal mortTable As Object, ByVal mortAgeShift As Integer, ByVal interestCode As Integer, _
                                 ByVal interestRange As Object, ByVal payPeriodCount As Integer, ByVal iOrigGuarantee As Integer, _
                                 ByVal iNewGuarantee As Integer, ByVal typeOfGuarantee As Integer, ByVal ageBenReduced As Integer, _
                                 ByVal calcAge As Double, ByVal nfBenefit As Double, ByVal benReduction As Double, _
                                 ByVal numberOfDigits As Integer) As Object

            On Error GoTo ErrHandler

            Dim interestTableCount As Integer
            Dim benEndAge As Integer
            Dim value As Object

            Dim t1 As Double, t2 As Integer, t3 As Integer
            Dim ix1 As Double, ix2 As Double

            Dim mort() As Double
            Dim interestRates() As GlobalState.Point2D
            Dim NYears As Long
            Dim v As MortalityModule.DecrementInput

            If Not ExcelReport.IsEnabled Then Return CVErr(ADXxlCVError.xlErrNA)

            value = 0
            Dim vars As Integer = -1

            If Not CurveSheetReader.IsAtLeastOne(payPeriodCount) Then GoTo ErrHandler
            If Not CurveSheetReader.IsWithinMaxTerm(iOrigGuarantee) Then GoTo ErrHandler
            If Not CurveSheetReader.IsWithinMaxTerm(iNewGuarantee) Then GoTo ErrHandler
            If Not CurveSheetReader.IsInRange(typeOfGuarantee, 1, 3) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativePeriod(ageBenReduced) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeAmount(calcAge) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeYield(nfBenefit) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeIndex(numberOfDigits) Then GoTo ErrHandler
            If Not CurveSheetReader.TryLoadCurve(mortTable, mortAgeShift, benEndAge, mort, v) Then GoTo ErrHandler
            ' Not binds tighter than And, so this requires calcAge no greater than benEndAge and
            ' ageBenReduced no greater than benEndAge; otherwise control falls into ErrHandler.
            If Not calcAge > benEndAge And ageBenReduced <= benEndAge Then
                If Not CurveSheetReader.TryLoadPoints(interestCode, interestRange, interestRates, NYears, interestTableCount) Then GoTo ErrHandler

                t1 = calcAge
                t2 = Int(t1)
                t3 = t2 + 1

                ix1 = 0
                ix2 = 0

                If t1 = t2 Then
                    ' On the first pass the reduction age is never earlier than the corner age:
                    ' ageBenReduced 60 with corner age 62 passes 62.
                    Call ActuarialHelpers.ComputeConditionalActuarialValue(t2, vars, v, mortAgeShift, benEndAge, mort, interestCode, interestRates, NYears, interestTableCount, payPeriodCount, _
                            iOrigGuarantee, iNewGuarantee, typeOfGuarantee, CInt(TextUtilities.Max(ageBenReduced, t2)), nfBenefit, benReduction, numberOfDigits, False, ix1)
                Else
                    Call ActuarialHelpers.ComputeConditionalActuarialValue(t2, vars, v, mortAgeShift, benEndAge, mort, interestCode, interestRates, NYears, interestTableCount, payPeriodCount, _
                            iOrigGuarantee, iNewGuarantee, typeOfGuarantee, CInt(TextUtilities.Max(ageBenReduced, t2)), nfBenefit, benReduction, numberOfDigits, False, ix1)
                    Call ActuarialHelpers.ComputeConditionalActuarialValue(t3, vars, v, mortAgeShift, benEndAge, mort, interestCode, interestRates, NYears, interestTableCount, payPeriodCount, _
                            iOrigGuarantee, iNewGuarantee, typeOfGuarantee, CInt(TextUtilities.Max(ageBenReduced, t3)), nfBenefit, benReduction, numberOfDigits, False, ix2)
                End If

                value = (t3 - t1) * ix1 + (t1 - t2) * ix2

                ' Rounded before the test, so the comparison uses the displayed factor: 12.3456 at
                ' two places becomes 12.35, and with nfBenefit 100 the test compares 1235 with
                ' benReduction.
                value = TextUtilities.RoundToPlaces(value, ResourceStrings.StringTable.GetString(17984), numberOfDigits)
                If Not (value * nfBenefit < benReduction) Then Return value
                ' Cleared so the second pass starts from zeros, as the first did.
                ix1 = 0
                ix2 = 0
                If t1 = t2 Then
                    ' Second pass: final flag True, and ageBenReduced is passed as given, not
                    ' raised to the corner age.
                    Call ActuarialHelpers.ComputeConditionalActuarialValue(t2, vars, v, mortAgeShift, benEndAge, mort, interestCode, interestRates, NYears, interestTableCount, payPeriodCount, _
                            iOrigGuarantee, iNewGuarantee, typeOfGuarantee, ageBenReduced, nfBenefit, benReduction, numberOfDigits, True, ix1)
                Else
                    Call ActuarialHelpers.ComputeConditionalActuarialValue(t2, vars, v, mortAgeShift, benEndAge, mort, interestCode, interestRates, NYears, interestTableCount, payPeriodCount, _
                            iOrigGuarantee, iNewGuarantee, typeOfGuarantee, ageBenReduced, nfBenefit, benReduction, numberOfDigits, True, ix1)
                    Call ActuarialHelpers.ComputeConditionalActuarialValue(t3, vars, v, mortAgeShift, benEndAge, mort, interestCode, interestRates, NYears, interestTableCount, payPeriodCount, _
                            iOrigGuarantee, iNewGuarantee, typeOfGuarantee, ageBenReduced, nfBenefit, benReduction, numberOfDigits, True, ix2)
                End If

                value = (t3 - t1) * ix1 + (t1 - t2) * ix2
                Return TextUtilities.RoundToPlaces(value, ResourceStrings.StringTable.GetString(17984), numberOfDigits)
            End If

ErrHandler:
            Return CVErr(ADXxlCVError.xlErrValue)
        End Function
        ''' <summary>
        ''' Compares single-life annuity values at origAge and newAge. When payPeriodCount is 1000
        ''' or less, the value is the ratio of two PVFacSingle calls. Above 1000, 1000 is subtracted
        ''' and the deferred helper is used with bilinear interpolation over both ages.
        ''' </summary>
        Public Function ActEquiv(ByVal defMortTable As Object, ByVal defMortAgeShift As Integer, ByVal immMortTable As Object, _
                                 ByVal immMortAgeShift As Integer, ByVal interestCode As Integer, _
                                 ByVal interestRange As Object, ByVal payPeriodCount As Integer, ByVal origAge As Double, _
                                 ByVal newAge As Double, ByVal numberOfDigits As Integer) As Object

            On Error GoTo ErrHandler

            Dim defBenEndAge As Integer
            Dim immBenEndAge As Integer
            Dim interestTableCount As Integer
            Dim NYears As Long

            Dim t1 As Double, t2 As Integer, t3 As Integer, t4 As Double, t5 As Integer, t6 As Integer
            Dim ix1 As Double, ix2 As Double, ix3 As Double, ix4 As Double

            Dim defMort() As Double
            Dim immMort() As Double
            Dim interestRates() As GlobalState.Point2D
            Dim defV As MortalityModule.DecrementInput
            Dim immV As MortalityModule.DecrementInput

            If Not ExcelReport.IsEnabled Then Return CVErr(ADXxlCVError.xlErrNA)

            ' With interest code 2, newAge may not exceed origAge on either path.
            If interestCode = 2 And newAge > origAge Then GoTo ErrHandler
            Dim vars As Integer = -1
            Dim imm As Integer
            Dim value As Object
            imm = payPeriodCount

            If Not CurveSheetReader.IsAtLeastOne(payPeriodCount) Then GoTo ErrHandler
            ' A value above 1000 acts as a flag: 1012 selects the second path with 12 as the
            ' count. The at-least-one check runs on the flagged value, before the 1000 is removed.
            Dim isMultiplePay As Boolean = imm > 1000
            If imm > 1000 Then imm = imm - 1000
            If Not isMultiplePay Then
                ' In both branches the younger age is the calculation age, and the ratio is the
                ' value starting at origAge over the value starting at newAge. With newAge at or
                ' below origAge, the denominator is the immediate value at newAge and the
                ' numerator the value deferred to origAge.
                If newAge <= origAge Then
                    Dim numerator As Double, denominator As Double
                    ' iBenPeriod 999 and no guarantee are fixed here. numberOfDigits is passed
                    ' through, so each PVFacSingle result is already rounded before the division,
                    ' and the ratio is rounded again.
                    denominator = PVFacSingle(defMortTable, defMortAgeShift, immMortTable, immMortAgeShift, interestCode, interestRange, imm, newAge, newAge, 999, 0, _
                                        numberOfDigits)
                    ' A zero denominator is reported as #VALUE! instead of being divided by.
                    If denominator = 0 Then GoTo ErrHandler

                    numerator = PVFacSingle(defMortTable, defMortAgeShift, immMortTable, immMortAgeShift, interestCode, interestRange, imm, newAge, origAge, 999, 0, _
                                    numberOfDigits)
                    value = numerator / denominator
                Else
                    Dim numerator As Double, denominator As Double
                    ' Here newAge exceeds origAge, so origAge is the calculation age: the
                    ' denominator is deferred to newAge and the numerator below is immediate at
                    ' origAge.
                    denominator = PVFacSingle(defMortTable, defMortAgeShift, immMortTable, immMortAgeShift, interestCode, interestRange, imm, origAge, newAge, 999, 0, _
                                                    numberOfDigits)
                    If denominator = 0 Then GoTo ErrHandler
                    numerator = PVFacSingle(defMortTable, defMortAgeShift, immMortTable, immMortAgeShift, interestCode, interestRange, imm, origAge, origAge, 999, 0, _
                                            numberOfDigits)
                    value = numerator / denominator

                End If

                Return TextUtilities.RoundToPlaces(value, ResourceStrings.StringTable.GetString(17984), numberOfDigits)
            ElseIf CurveSheetReader.IsNonNegativeAmount(origAge) AndAlso CurveSheetReader.IsNonNegativeAmount(newAge) AndAlso CurveSheetReader.IsNonNegativeIndex(numberOfDigits) Then
                If Not CurveSheetReader.TryLoadCurve(immMortTable, immMortAgeShift, immBenEndAge, immMort, immV) Then GoTo ErrHandler
                ' End ages are whole numbers, so an age inside them keeps its upper corner inside
                ' too: origAge 109.5 against end age 110 uses corners 109 and 110.
                If newAge > immBenEndAge Or origAge > immBenEndAge Then GoTo ErrHandler
                If Not CurveSheetReader.TryLoadCurve(defMortTable, defMortAgeShift, defBenEndAge, defMort, defV) Then GoTo ErrHandler
                If newAge > defBenEndAge Or origAge > defBenEndAge Then GoTo ErrHandler
                If Not CurveSheetReader.TryLoadPoints(interestCode, interestRange, interestRates, NYears, interestTableCount) Then GoTo ErrHandler

                ' t4 brackets origAge (t2, t5) and t1 brackets newAge (t3, t6). Each corner call
                ' takes an origAge corner first and a newAge corner later in the argument list.
                t4 = origAge
                t2 = Int(t4)
                t5 = t2 + 1

                t1 = newAge
                t3 = Int(t1)
                t6 = t3 + 1

                ix1 = 0
                ix2 = 0
                ix3 = 0
                ix4 = 0

                If t4 = t2 And t1 = t3 Then
                    Call ActuarialHelpers.ComputeDeferredActuarialValue(t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, imm, t3, numberOfDigits, ix1)
                ElseIf t4 <> t2 And t1 = t3 Then
                    Call ActuarialHelpers.ComputeDeferredActuarialValue(t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, imm, t3, numberOfDigits, ix1)
                    Call ActuarialHelpers.ComputeDeferredActuarialValue(t5, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, imm, t3, numberOfDigits, ix2)
                ElseIf t4 = t2 And t1 <> t3 Then
                    Call ActuarialHelpers.ComputeDeferredActuarialValue(t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, imm, t3, numberOfDigits, ix1)
                    Call ActuarialHelpers.ComputeDeferredActuarialValue(t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, imm, t6, numberOfDigits, ix3)
                Else
                    Call ActuarialHelpers.ComputeDeferredActuarialValue(t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, imm, t3, numberOfDigits, ix1)
                    Call ActuarialHelpers.ComputeDeferredActuarialValue(t5, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, imm, t3, numberOfDigits, ix2)
                    Call ActuarialHelpers.ComputeDeferredActuarialValue(t2, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, imm, t6, numberOfDigits, ix3)
                    Call ActuarialHelpers.ComputeDeferredActuarialValue(t5, vars, immV, immMortAgeShift, immBenEndAge, immMort, defV, defMortAgeShift, defBenEndAge, defMort, interestCode, _
                            interestRates, NYears, interestTableCount, imm, t6, numberOfDigits, ix4)
                End If

                ' Same bilinear weights as PVFacSingle, with ix2 the higher origAge corner and ix3
                ' the higher newAge corner.
                value = (t5 - t4) * (t6 - t1) * ix1 + (t5 - t4) * (t1 - t3) * ix3 + (t4 - t2) * (t6 - t1) * ix2 + (t4 - t2) * (t1 - t3) * ix4
                Return TextUtilities.RoundToPlaces(value, ResourceStrings.StringTable.GetString(17984), numberOfDigits)
            End If

ErrHandler:
            Return CVErr(ADXxlCVError.xlErrValue)
        End Function
        ''' <summary>
        ''' Interpolates a value from the mortality curve alone between the whole ages around
        ''' calcAge, using a one-entry interest table built here in place of a loaded one. An age
        ''' past the curve's end returns 0, and a curve that fails to load gives #VALUE!.
        ''' </summary>
        Public Function LifeExpect(ByVal mortTable As Object, ByVal mortAgeShift As Integer, ByVal calcAge As Double, _
                                     ByVal numberOfDigits As Integer) As Object

            On Error GoTo ErrHandler

            Dim benEndAge As Integer
            Dim value As Object

            Dim t1 As Double, t2 As Integer, t3 As Integer
            Dim ix1 As Double, ix2 As Double

            Dim mort() As Double
            Dim interestRates() As GlobalState.Point2D
            Dim NYears As Long
            Dim v As MortalityModule.DecrementInput

            If Not ExcelReport.IsEnabled Then Return CVErr(ADXxlCVError.xlErrNA)

            value = 0
            Dim vars As Integer = -1

            If Not CurveSheetReader.IsNonNegativeAmount(calcAge) Then GoTo ErrHandler
            If Not CurveSheetReader.IsNonNegativeIndex(numberOfDigits) Then GoTo ErrHandler

            If CurveSheetReader.TryLoadCurve(mortTable, mortAgeShift, benEndAge, mort, v) Then
                If calcAge > benEndAge Then Return value

                ' ReDim interestRates(1) creates entries 0 and 1, and only entry 1 is filled.
                ' NYears 1 gives the entry count; X is set to 999 and Y, the field PVFacCertain
                ' reads as the rate, to 0.
                NYears = 1
                ReDim interestRates(NYears)
                With interestRates(1)
                    .X = 999
                    .Y = 0
                End With

                t1 = calcAge
                t2 = Int(t1)
                t3 = t2 + 1

                ix1 = 0
                ix2 = 0

                ' Example: calcAge 80.25 weights age 80 by 0.75 and age 81 by 0.25; a whole age
                ' needs one call.
                If t1 = t2 Then
                    Call ActuarialHelpers.ComputeRoundedActuarialValue(t2, vars, v, mortAgeShift, benEndAge, mort, NYears, interestRates, ix1)
                Else
                    Call ActuarialHelpers.ComputeRoundedActuarialValue(t2, vars, v, mortAgeShift, benEndAge, mort, NYears, interestRates, ix1)
                    Call ActuarialHelpers.ComputeRoundedActuarialValue(t3, vars, v, mortAgeShift, benEndAge, mort, NYears, interestRates, ix2)
                End If

                value = (t3 - t1) * ix1 + (t1 - t2) * ix2
                Return TextUtilities.RoundToPlaces(value, ResourceStrings.StringTable.GetString(17984), numberOfDigits)
            End If

ErrHandler:
            Return CVErr(ADXxlCVError.xlErrValue)
        End Function
        ''' <summary>
        ''' Reads one rate from a loaded table by name, with sentinel ages for the table's bounds:
        ''' -999 returns MinAge and 999 returns MaxAge. Ages below the table give 0 and ages above
        ''' it give 1; an unknown name gives #VALUE!.
        ''' </summary>
        Public Function GetMort(ByVal mortTable As String, ByVal mortAge As Integer) As Object
            On Error GoTo ErrHandler
            If Not ExcelReport.IsEnabled Then Return CVErr(ADXxlCVError.xlErrNA)

            Dim getAge As Integer
            Dim value As Double

            getAge = mortAge

            Dim tPtr As Integer = CurveSheetReader.FindTableIndex(mortTable)

            If tPtr > 0 Then
                ' The sentinels are tested first, so an age of exactly 999 or -999 always returns
                ' a bound, never a rate.
                If getAge = -999 Then
                    value = GlobalState.Records(tPtr).MinAge
                ElseIf getAge = 999 Then
                    value = GlobalState.Records(tPtr).MaxAge
                ElseIf getAge < GlobalState.Records(tPtr).MinAge Then
                    value = 0.0#
                ElseIf getAge > GlobalState.Records(tPtr).MaxAge Then
                    value = 1.0#
                Else
                    value = GlobalState.Records(tPtr).Rates(getAge)
                End If
                Return value
            End If

ErrHandler:
            Return CVErr(ADXxlCVError.xlErrValue)
        End Function
        ''' <summary>
        ''' Same pattern as GetMort but on the primary header tables, and here ages above the range
        ''' give 0 rather than 1.
        ''' </summary>
        Public Function GetScale(ByVal scaleTable As String, ByVal scaleAge As Integer) As Object
            On Error GoTo ErrHandler
            If Not ExcelReport.IsEnabled Then Return CVErr(ADXxlCVError.xlErrNA)

            Dim getAge As Integer
            Dim value As Double

            getAge = scaleAge
            Dim tPtr As Integer
            tPtr = MortalityModule.FindPrimaryHeaderIndex(scaleTable)

            If tPtr > 0 Then
                If getAge = -999 Then
                    value = MortalityModule.PrimaryHeaders(tPtr).MinAge
                ElseIf getAge = 999 Then
                    value = MortalityModule.PrimaryHeaders(tPtr).MaxAge
                ElseIf getAge < MortalityModule.PrimaryHeaders(tPtr).MinAge Then
                    value = 0.0#
                ElseIf getAge > MortalityModule.PrimaryHeaders(tPtr).MaxAge Then
                    value = 0.0#
                Else
                    value = MortalityModule.PrimaryHeaders(tPtr).Rates(getAge)
                End If
                Return value
            End If

ErrHandler:
            Return CVErr(ADXxlCVError.xlErrValue)
        End Function
        ''' <summary>
        ''' Reads one entry of an age-by-year matrix from the secondary header tables. Sentinels
        ''' need the other argument to be 0: (-999, 0) gives MinAge, (999, 0) MaxAge, (0, -9999)
        ''' MinYear and (0, 9999) MaxYear.
        ''' </summary>
        Public Function Get2dScale(ByVal scaleTable As String, ByVal scaleAge As Integer, ByVal calYear As Integer) As Object
            On Error GoTo ErrHandler
            If Not ExcelReport.IsEnabled Then Return CVErr(ADXxlCVError.xlErrNA)

            Dim getAge As Integer
            Dim getYear As Integer
            Dim value As Double

            getAge = scaleAge
            getYear = calYear

            Dim tPtr As Integer
            tPtr = MortalityModule.FindSecondaryHeaderIndex(scaleTable)

            If tPtr > 0 Then
                ' Because the sentinel pairs are tested first, age 0 with year 9999 returns
                ' MaxYear even when age 0 lies inside the table.
                If getAge = -999 And getYear = 0 Then
                    value = MortalityModule.SecondaryHeaders(tPtr).MinAge
                ElseIf getAge = 999 And getYear = 0 Then
                    value = MortalityModule.SecondaryHeaders(tPtr).MaxAge
                ElseIf getAge = 0 And getYear = -9999 Then
                    value = MortalityModule.SecondaryHeaders(tPtr).MinYear
                ElseIf getAge = 0 And getYear = 9999 Then
                    value = MortalityModule.SecondaryHeaders(tPtr).MaxYear
                ElseIf getAge < MortalityModule.SecondaryHeaders(tPtr).MinAge Then
                    value = 0.0#
                ElseIf getAge > MortalityModule.SecondaryHeaders(tPtr).MaxAge Then
                    value = 0.0#
                ElseIf getYear < MortalityModule.SecondaryHeaders(tPtr).MinYear Then
                    value = 0.0#
                Else
                    ' Years past MaxYear are clamped, so a year five past MaxYear reads the
                    ' MaxYear column, while years before MinYear return 0 instead.
                    getYear = TextUtilities.Min(getYear, MortalityModule.SecondaryHeaders(tPtr).MaxYear)
                    value = MortalityModule.SecondaryHeaders(tPtr).Matrix(getAge, getYear)
                End If
                Return value
            End If

ErrHandler:
            Return CVErr(ADXxlCVError.xlErrValue)
        End Function

#Region "Test"
        ''' <summary>
        ''' Returns the program title (name and version), with no enabled check and no error handler.
        ''' </summary>
        Public Function PVTest() As Object
            Return GlobalState.ProgramTitle
        End Function
#End Region

#End Region


#Region "Auto-Generated"

        ''' <summary>
        ''' Designer container, created in InitializeComponent and disposed in Dispose.
        ''' </summary>
        Private components As IContainer

        ''' <summary>
        ''' Runs once, when the type is first used. LicenseManager.Validate throws if no valid
        ''' license is granted, so the type cannot be used without one.
        ''' </summary>
        Shared Sub New()
            LicenseManager.Validate(GetType(Main))
        End Sub

        <DebuggerNonUserCode()> _
        Public Sub New()
            MyBase.New()

            'This call is required by the Component Designer.
            InitializeComponent()

        End Sub

        'Required by the Component Designer
        <DebuggerNonUserCode()> _
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The container is disposed only on an explicit Dispose (disposing True); the Finally
            ' block still disposes the base class if that call throws.
            Try
                If disposing Then
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

#Region "Component Designer generated code"
        'NOTE: The following procedure is required by the Component Designer
        'It can be modified using the Component Designer.  Do not modify it
        'using the code editor.
        <DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container
        End Sub
#End Region

        ''' <summary>
        ''' Called when the assembly is registered for COM; hands the type to Add-in Express to
        ''' register it as an Excel add-in.
        ''' </summary>
        <ComRegisterFunction()> Public Shared Sub AddinRegister(ByVal t As Type)
            ADXExcelAddinRegister(t)
        End Sub

        ''' <summary>
        ''' Called when the assembly is unregistered for COM; hands the type to Add-in Express to
        ''' undo the registration.
        ''' </summary>
        <ComUnregisterFunction()> Public Shared Sub AddinUnregister(ByVal t As Type)
            ADXExcelAddinUnregister(t)
        End Sub

        ''' <summary>
        ''' Runs when the add-in initializes: sets up the report module, builds its lines and loads
        ''' the data files, in that order. Any error stops the remaining steps.
        ''' </summary>
        Private Sub Main_AddinInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AddinInitialize
            On Error GoTo Handler
            ReportModule.Initialize()
            ReportModule.BuildReportLines()
            ReportModule.LoadDataFiles(False)
            Exit Sub
Handler:

            ' The failure is shown as a message box with string-table text only when ShowErrors is
            ' set; otherwise it is dropped and initialization simply ends early.
            If ExcelReport.ShowErrors Then MsgBox(ResourceStrings.StringTable.GetString(17952), MsgBoxStyle.Critical, ResourceStrings.StringTable.GetString(1182))
        End Sub
#End Region
    End Class

End Namespace
