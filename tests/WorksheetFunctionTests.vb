Imports System.Globalization
Imports System.IO
Imports ExcelMortality
Imports SpreadsheetCurves

''' <summary>
''' The worksheet functions of DorsaVan.Main, evaluated by the host as formulas in cells. Expected
''' values are worked out here from the shipped tables' own numbers (read from their CSV files),
''' not by the program. Near the end of DV24M/DV24F only three ages are left (108, 109, 110, then
''' certain death at 111), so most values are short sums. Inputs on the sheet: A1 a flat 5%;
''' D1:E2 a (years, rate) range, 1 year at 3% then 5%; A3 a table name in a cell; G1:G6 a
''' vertical projection block (method 1) and G8:L8 a horizontal one (method 2).
''' </summary>
Public Class WorksheetFunctionTests

    Public Sub New()
        Session.ExcelApp.Workbooks.Add()
        For Each line As String In {"A1 0.05", "D1 1", "E1 0.03", "D2 999", "E2 0.05", "A3 DV24M",
                                    "G1 1", "G2 DV24F", "G3 DVIS24", "G4 2020", "G5 2025", "G6 13",
                                    "G8 2", "H8 DV24M", "I8 DVPS24", "J8 2020", "K8 2025", "L8 13"}
            Run(line)
        Next
    End Sub

#Region "Host and reference helpers"

    ' The formula's value, evaluated by the host in H1 with the product enabled.
    Private Function Value(ByVal formula As String) As Double
        Dim v As Object = Nothing
        Enabled(Sub()
                    Run("H1 " & formula)
                    v = Sheet.Range("H1").Value
                End Sub)
        Assert.True(TypeOf v Is Double, formula & " gave " & CStr(Sheet.Range("H1").Text))
        Return CDbl(v)
    End Function

    ' The formulas ask for 10 digits; intermediate values are rounded to 10 digits too.
    Private Sub Near(ByVal expected As Double, ByVal formula As String)
        Dim actual As Double = Value(formula)
        Assert.True(Math.Abs(actual - expected) < 0.00000001, formula & ": expected " & expected.ToString("R") & ", got " & actual.ToString("R"))
    End Sub

    Private Shared ReadOnly Folder As String = Path.GetDirectoryName(New Uri(GetType(WorksheetFunctionTests).Assembly.CodeBase).LocalPath)

    ' Column col of a shipped table by age 0..111 (Tables/README.md: "age,value,..." rows after the "Age,..." line).
    Private Shared Function Column(ByVal name As String, Optional ByVal col As Integer = 1) As Double()
        Dim v(111) As Double, inData As Boolean = False
        For Each line As String In File.ReadAllLines(Path.Combine(Folder, "Tables", name & ".csv"))
            Dim p() As String = line.Split(","c)
            If inData AndAlso p.Length > col Then v(CInt(p(0))) = Double.Parse(p(col), CultureInfo.InvariantCulture)
            If p(0) = "Age" Then inData = True
        Next
        Return v
    End Function

    ' A qx table (both end at 110) followed by certain death at 111.
    Private Shared Function Qx(ByVal name As String) As Double()
        Dim q() As Double = Column(name)
        q(111) = 1
        Return q
    End Function

    ' 1 a year in advance from age x while alive, for at most `years` payments, the first
    ' `certain` paid in any case; 5% a year, except firstRate in the first year.
    Private Shared Function Ann(ByVal q() As Double, ByVal x As Integer, Optional ByVal certain As Integer = 0,
                                Optional ByVal firstRate As Double = 0.05, Optional ByVal years As Integer = 999) As Double
        Dim total As Double = 0, v As Double = 1, p As Double = 1
        For k As Integer = 0 To Math.Min(111 - x, years - 1)
            total += v * If(k < certain, 1, p)
            v /= 1 + If(k = 0, firstRate, 0.05)
            p *= 1 - q(x + k)
        Next
        Return total
    End Function

    ' Valued at x, paid from s: survival on table f and 5% over the deferral, then Ann on table m.
    Private Shared Function Deferred(ByVal f() As Double, ByVal m() As Double, ByVal x As Integer, ByVal s As Integer) As Double
        Dim factor As Double = 1
        For t As Integer = x To s - 1
            factor *= (1 - f(t)) / 1.05
        Next
        Return factor * Ann(m, s)
    End Function

    ' 1 a year in advance while both lives (x on q1, y on q2) are alive, at 5%.
    Private Shared Function Joint(ByVal q1() As Double, ByVal x As Integer, ByVal q2() As Double, ByVal y As Integer) As Double
        Dim total As Double = 0, v As Double = 1, p As Double = 1
        For k As Integer = 0 To 111 - Math.Max(x, y)
            total += v * p
            v /= 1.05
            p *= (1 - q1(x + k)) * (1 - q2(y + k))
        Next
        Return total
    End Function

    ' Whole future years lived from x, plus half a year.
    Private Shared Function Expectation(ByVal q() As Double, ByVal x As Integer) As Double
        Dim total As Double = 0.5, p As Double = 1
        For t As Integer = x To 110
            p *= 1 - q(t)
            total += p
        Next
        Return total
    End Function

    ' Method 1 block (G1:G6): q(i) * (1 - scale(i)) ^ (2025 - 2020 + years by which i exceeds x).
    Private Shared Function ProjectedScale(ByVal x As Integer) As Double()
        Dim f() As Double = Qx("DV24F"), s() As Double = Column("DVIS24"), q(111) As Double
        For i As Integer = 0 To 111
            q(i) = If(f(i) >= 1, f(i), f(i) * (1 - s(i)) ^ (5 + Math.Max(0, i - x)))
        Next
        Return q
    End Function

    ' Method 2 block (G8:L8): q(i) times (1 - rate(i, year)) for each year 2021 .. 2025 + (i - x),
    ' years after 2030 taking 2030's rate.
    Private Shared Function ProjectedMatrix(ByVal x As Integer) As Double()
        Dim m() As Double = Qx("DV24M"), q(111) As Double
        Dim years As New List(Of Double())
        For col As Integer = 1 To 11
            years.Add(Column("DVPS24", col))          ' 2020 .. 2030
        Next
        For i As Integer = 0 To 111
            q(i) = m(i)
            If m(i) >= 1 Then Continue For
            For yr As Integer = 2021 To 2025 + Math.Max(0, i - x)
                q(i) *= 1 - years(Math.Min(yr, 2030) - 2020)(i)
            Next
        Next
        Return q
    End Function

#End Region

    <Fact>
    Public Sub PVFacSingle_ImmediateDeferredAndBilinear()
        Dim m() As Double = Qx("DV24M"), f() As Double = Qx("DV24F")
        Near(Ann(m, 108), "=PVFacSingle(""DV24F"",0,""DV24M"",0,0,A1,1,108,108,999,0,10)")
        ' Deferred a year on DV24F, the table named in A3 (DV24M) after.
        Near(Deferred(f, m, 107, 108), "=PVFacSingle(""DV24F"",0,A3,0,0,A1,1,107,108,999,0,10)")
        ' Interest code 1 on the (years, rate) range: the first year at 3%.
        Near(Ann(m, 108, firstRate:=0.03), "=PVFacSingle(""DV24F"",0,""DV24M"",0,1,D1:E2,1,108,108,999,0,10)")
        ' Deferral 1.25 and start 108.5: weights 0.75/0.25 on deferral 1/2, 0.5/0.5 on start 108/109.
        Near(0.75 * 0.5 * (Deferred(f, m, 107, 108) + Deferred(f, m, 108, 109)) + 0.25 * 0.5 * (Deferred(f, m, 106, 108) + Deferred(f, m, 107, 109)),
             "=PVFacSingle(""DV24F"",0,""DV24M"",0,0,A1,1,107.25,108.5,999,0,10)")
        ' Interest code 2, each segment of D1:E2 valued at its own rate, 5 years guaranteed from
        ' 108: past the table (last age 111) only the guaranteed payments count, all five. The
        ' segments' timing is the hidden key 18092, not BEGIN, so they fall at the years' ends.
        Near(1 / 1.03 + Enumerable.Range(2, 4).Sum(Function(k) 1.05 ^ -k), "=PVFacSingle(""DV24F"",0,""DV24M"",0,2,D1:E2,1,108,108,999,5,10)")
    End Sub

    <Fact>
    Public Sub PresentValueJointSurvivor_ContingentHalfToTheSecondLife()
        Dim m() As Double = Qx("DV24M"), f() As Double = Qx("DV24F")
        ' Annuity type 1, 50% continued: life annuity of the first life plus half of the second's after it.
        Dim js = Function(y As Integer) Ann(m, 108) + 0.5 * (Ann(f, y) - Joint(m, 108, f, y))
        Near(js(105), "=PresentValueJointSurvivor(""DV24M"",0,""DV24F"",0,""DV24M"",0,""DV24F"",0,0,A1,1,1,0.5,0,108,105,108,999,0,10)")
        ' Second life aged 105.75: weights 0.25 on 105 and 0.75 on 106.
        Near(0.25 * js(105) + 0.75 * js(106), "=PresentValueJointSurvivor(""DV24M"",0,""DV24F"",0,""DV24M"",0,""DV24F"",0,0,A1,1,1,0.5,0,108,105.75,108,999,0,10)")
    End Sub

    <Fact>
    Public Sub PVFacCertain_FlatAndChainedSegments()
        Dim tenYears As Double = 0
        For k As Integer = 0 To 9
            tenYears += 1.05 ^ -k
        Next
        Near(tenYears, "=PVFacCertain(0,A1,1,""BEGIN"",0,10,10)")
        ' Deferred 2 years: the first at 3%, the second at 5%, then ten payments at 5%.
        Near(tenYears / 1.03 / 1.05, "=PVFacCertain(1,D1:E2,1,""BEGIN"",2,10,10)")
    End Sub

    <Fact>
    Public Sub ConversionFactorCC_NoGuaranteeOverTwoYearsGuaranteed()
        Dim m() As Double = Qx("DV24M")
        Dim cc = Function(x As Integer) Ann(m, x) / Ann(m, x, certain:=2)
        Near(cc(108), "=ConversionFactorCC(""DV24M"",0,0,A1,1,0,2,108,10)")
        ' Age 108.25: weights 0.75 on 108 and 0.25 on 109.
        Near(0.75 * cc(108) + 0.25 * cc(109), "=ConversionFactorCC(""DV24M"",0,0,A1,1,0,2,108.25,10)")
    End Sub

    <Fact>
    Public Sub ConversionFactorJS_LifeOverHalfJointAndSurvivor()
        Dim m() As Double = Qx("DV24M")
        Dim cf = Function(x As Integer, q() As Double, y As Integer) Ann(m, x) / (Ann(m, x) + 0.5 * (Ann(q, y) - Joint(m, x, q, y)))
        Near(cf(108, Qx("DV24F"), 105), "=ConversionFactorJS(""DV24M"",0,""DV24F"",0,0,A1,1,1,0.5,0,0,108,105,10)")
        ' Second life from the projection block at age 0; first life 108.5: weights 0.5 on 108 and 109.
        Dim q0() As Double = ProjectedScale(0)
        Near(0.5 * cf(108, q0, 0) + 0.5 * cf(109, q0, 0), "=ConversionFactorJS(""DV24M"",0,G1:G6,0,0,A1,1,1,0.5,0,0,108.5,0,10)")
    End Sub

    <Fact>
    Public Sub ConversionFactorLI_BothPasses()
        Dim m() As Double = Qx("DV24M")
        ' Type 2, reduced at 110, benefit 1, reduction 0.5: 1 + 0.5 * (a - temporary a to 110) / a.
        Dim li = Function(x As Integer) 1 + 0.5 * (Ann(m, x) - Ann(m, x, years:=110 - x)) / Ann(m, x)
        Near(0.5 * li(108) + 0.5 * li(109), "=ConversionFactorLI(""DV24M"",0,0,A1,1,0,0,2,110,108.5,1,0.5,10)")
        ' Reduction 5: the first result times the benefit is below it, so the direct ratio is used.
        Near(Ann(m, 108) / Ann(m, 108, years:=2), "=ConversionFactorLI(""DV24M"",0,0,A1,1,0,0,2,110,108,1,5,10)")
    End Sub

    <Fact>
    Public Sub ActEquiv_RatioAndDirectBranches()
        Dim m() As Double = Qx("DV24M"), f() As Double = Qx("DV24F")
        Dim ratio As Double = Deferred(f, m, 107, 108) / Ann(m, 107)
        Near(ratio, "=ActEquiv(""DV24F"",0,""DV24M"",0,0,A1,1,108,107,10)")
        ' 1001: the direct branch, still one payment a year.
        Near(ratio, "=ActEquiv(""DV24F"",0,""DV24M"",0,0,A1,1001,108,107,10)")
        ' New age 107.5: weights 0.5 on 107 and on 108 (where the ratio is 1).
        Near(0.5 * ratio + 0.5, "=ActEquiv(""DV24F"",0,""DV24M"",0,0,A1,1001,108,107.5,10)")
    End Sub

    <Fact>
    Public Sub LifeExpect_TableAndProjectionBlock()
        Near(Expectation(Qx("DV24M"), 108), "=LifeExpect(""DV24M"",0,108,10)")
        ' Age 95.5 on the method 2 block: weights 0.5 on 95 and 96, each projected from its own age.
        Near(0.5 * Expectation(ProjectedMatrix(95), 95) + 0.5 * Expectation(ProjectedMatrix(96), 96), "=LifeExpect(G8:L8,0,95.5,10)")
    End Sub

    ' Rules on the joined ProfileRecord slots (Name, MinAge, MaxAge, Rates, MinYear, MaxYear, Matrix).
    <Theory>
    <InlineData("=GetMort(""DV24M"",65)", 0.017606)>
    <InlineData("=GetMort(""dv24m"",-999)", 20)>
    <InlineData("=GetMort(""DV24M"",999)", 110)>
    <InlineData("=GetMort(""DV24M"",19)", 0)>
    <InlineData("=GetMort(""DV24M"",111)", 1)>
    <InlineData("=GetScale(""DVIS24"",30)", 0.015)>
    <InlineData("=GetScale(""DVIS24"",-999)", 20)>
    <InlineData("=GetScale(""DVIS24"",999)", 100)>
    <InlineData("=GetScale(""DVIS24"",19)", 0)>
    <InlineData("=GetScale(""DVIS24"",101)", 0)>
    <InlineData("=Get2dScale(""DVPS24"",100,2020)", 0.008)>
    <InlineData("=Get2dScale(""DVPS24"",100,2031)", 0.004)>
    <InlineData("=Get2dScale(""DVPS24"",100,2019)", 0)>
    <InlineData("=Get2dScale(""DVPS24"",101,2025)", 0)>
    <InlineData("=Get2dScale(""DVPS24"",-999,0)", 20)>
    <InlineData("=Get2dScale(""DVPS24"",999,0)", 100)>
    <InlineData("=Get2dScale(""DVPS24"",0,-9999)", 2020)>
    <InlineData("=Get2dScale(""DVPS24"",0,9999)", 2030)>
    <InlineData("=Get2dScale(""DVPS24"",-999,2025)", 0)>
    Public Sub TableLookups_EntriesBoundsAndOutOfRange(ByVal formula As String, ByVal expected As Double)
        Assert.Equal(expected, Value(formula))
    End Sub

    <Fact>
    Public Sub PVTest_GivesTheProgramIdentityWithoutTheLicence()
        Assert.Equal("DorsaVan " & GetType(DorsaVan.Main).Assembly.GetName().Version.ToString(), Run("H1 =PVTest()"))
    End Sub

    <Theory>
    <InlineData("=PVFacSingle(""DV24F"",0,""DV24M"",0,0,A1,1,109,108,999,0,10)")>
    <InlineData("=PresentValueJointSurvivor(""DV24M"",0,""DV24F"",0,""DV24M"",0,""DV24F"",0,0,A1,1,1,0.5,0,109,105,108,999,0,10)")>
    <InlineData("=PVFacCertain(0,A1,1,""BEGIN"",-1,10,10)")>
    <InlineData("=ConversionFactorCC(""DV24M"",0,0,A1,1,0,2,-1,10)")>
    <InlineData("=ConversionFactorJS(""DV24M"",0,""DV24F"",0,0,A1,1,1,0.5,0,0,108,-1,10)")>
    <InlineData("=ConversionFactorLI(""DV24M"",0,0,A1,1,0,0,2,-1,108,1,0.5,10)")>
    <InlineData("=ActEquiv(""DV24F"",0,""DV24M"",0,2,D1:E2,1,107,108,10)")>
    <InlineData("=LifeExpect(""DV24M"",0,-1,10)")>
    <InlineData("=GetMort(""NOPE"",65)")>
    <InlineData("=GetScale(""NOPE"",30)")>
    <InlineData("=Get2dScale(""NOPE"",100,2020)")>
    Public Sub CheckedMistake_GivesValueError(ByVal formula As String)
        Enabled(Sub() Assert.Equal("#VALUE!", Run("H1 " & formula)))
    End Sub

    <Theory>
    <InlineData("=PVFacSingle(""DV24F"",0,""DV24M"",0,0,A1,1,108,108,999,0,10)")>
    <InlineData("=PresentValueJointSurvivor(""DV24M"",0,""DV24F"",0,""DV24M"",0,""DV24F"",0,0,A1,1,1,0.5,0,108,105,108,999,0,10)")>
    <InlineData("=PVFacCertain(0,A1,1,""BEGIN"",0,10,10)")>
    <InlineData("=ConversionFactorCC(""DV24M"",0,0,A1,1,0,2,108,10)")>
    <InlineData("=ConversionFactorJS(""DV24M"",0,""DV24F"",0,0,A1,1,1,0.5,0,0,108,105,10)")>
    <InlineData("=ConversionFactorLI(""DV24M"",0,0,A1,1,0,0,2,110,108,1,0.5,10)")>
    <InlineData("=ActEquiv(""DV24F"",0,""DV24M"",0,0,A1,1,108,107,10)")>
    <InlineData("=LifeExpect(""DV24M"",0,108,10)")>
    <InlineData("=GetScale(""DVIS24"",30)")>
    <InlineData("=Get2dScale(""DVPS24"",100,2020)")>
    Public Sub WithoutTheLicence_GivesNA(ByVal formula As String)
        Assert.Equal("#N/A", Run("H1 " & formula))
    End Sub

    <Fact>
    Public Sub TryLoadCurve_TableName()
        Dim m() As Double = Qx("DV24M")
        Dim top As Integer, q() As Double = Nothing, input As MortalityModule.DecrementInput
        ' As text (any case): the table by actual age, then certain death appended; no projection.
        Assert.True(CurveSheetReader.TryLoadCurve("dv24m", 0, top, q, input))
        Assert.Equal({111, m(108), 1.0, -1.0}, {top, q(108), q(111), input.Method})
        ' In a cell, shifted 2 ages: age 108's rate read at 106, death certain at 109.
        Assert.True(CurveSheetReader.TryLoadCurve(Sheet.Range("A3"), 2, top, q, input))
        Assert.Equal({109, m(108), 1.0}, {top, q(106), q(109)})
        Assert.False(CurveSheetReader.TryLoadCurve("DV24M", 26, top, q, input))
        Assert.False(CurveSheetReader.TryLoadCurve("NOPE", 0, top, q, input))
    End Sub

End Class
