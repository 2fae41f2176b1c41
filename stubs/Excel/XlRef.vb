' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Excel

    ' Shared helpers: sheet limits, A1 / R1C1 reference text, displayed text, errors.
    Friend Module XlRef

        Friend Const MaxRows As Integer = 1048576
        Friend Const MaxCols As Integer = 16384

        ' Error values as a worksheet function returns them (VT_ERROR codes): the ones that arise here.
        Friend Const ErrValue As Integer = &H800A07DF
        Friend Const ErrName As Integer = &H800A07ED
        Friend Const ErrNA As Integer = &H800A07FA

        Private Const SheetPart As String = "(?:(?<sheet>'(?:[^']|'')+'|[A-Za-z_][A-Za-z0-9_.]*)!)?"
        Private Const A1Cell As String = "\$?[A-Za-z]{1,3}\$?[0-9]+"
        Private Const RCCell As String = "[Rr](?:\[-?[0-9]+\]|[0-9]+)?[Cc](?:\[-?[0-9]+\]|[0-9]+)?"
        Private Const NotAfter As String = "(?<![A-Za-z0-9_.$'!\]])"
        Private Const NotBefore As String = "(?![A-Za-z0-9_.(!\[])"

        ' References inside formula text, and whole-text references.
        Private ReadOnly A1InText As New Regex(NotAfter & SheetPart & "(?<a>" & A1Cell & ")(?::(?<b>" & A1Cell & "))?" & NotBefore)
        Private ReadOnly RCInText As New Regex(NotAfter & SheetPart & "(?<a>" & RCCell & ")(?::(?<b>" & RCCell & "))?" & NotBefore)
        Private ReadOnly A1Whole As New Regex("^" & SheetPart & "(?<a>" & A1Cell & ")(?::(?<b>" & A1Cell & "))?$")
        Private ReadOnly RCWhole As New Regex("^" & SheetPart & "(?<a>" & RCCell & ")(?::(?<b>" & RCCell & "))?$")
        Private ReadOnly A1CellRx As New Regex("^(\$?)([A-Za-z]{1,3})(\$?)([0-9]+)$")
        Private ReadOnly RCCellRx As New Regex("^[Rr](\[-?[0-9]+\]|[0-9]+)?[Cc](\[-?[0-9]+\]|[0-9]+)?$")
        Friend ReadOnly NameShape As New Regex("^[A-Za-z_\\][A-Za-z0-9_.\\]*$")

        Friend Function Fail(what As String) As Exception
            Return New COMException(what & " failed (Excel stand-in).", &H800A03EC)
        End Function

        ' True for an omitted optional argument.
        Friend Function IsOmitted(value As Object) As Boolean
            Return value Is Nothing OrElse TypeOf value Is Reflection.Missing
        End Function

        Friend Function ColName(col As Integer) As String
            Dim s As String = ""
            Do While col > 0
                s = ChrW(65 + (col - 1) Mod 26) & s
                col = (col - 1) \ 26
            Loop
            Return s
        End Function

        ' "B2", "$B$2" -> row and column (False when not a cell inside the sheet).
        Friend Function ParseA1Cell(text As String, ByRef row As Integer, ByRef col As Integer, ByRef rowAbs As Boolean, ByRef colAbs As Boolean) As Boolean
            Dim m As Match = A1CellRx.Match(text)
            If Not m.Success Then Return False
            Dim c As Integer = 0
            For Each ch As Char In m.Groups(2).Value.ToUpperInvariant()
                c = c * 26 + (AscW(ch) - 64)
            Next
            Dim r As Long
            If Not Long.TryParse(m.Groups(4).Value, r) OrElse r < 1 OrElse r > MaxRows OrElse c > MaxCols Then Return False
            row = CInt(r)
            col = c
            colAbs = m.Groups(1).Length > 0
            rowAbs = m.Groups(3).Length > 0
            Return True
        End Function

        ' "R3C2", "R[-2]C[1]", "RC" -> row and column, relative parts counted from (baseRow, baseCol).
        Friend Function ParseRCCell(text As String, baseRow As Integer, baseCol As Integer, ByRef row As Integer, ByRef col As Integer, ByRef rowAbs As Boolean, ByRef colAbs As Boolean) As Boolean
            Dim m As Match = RCCellRx.Match(text)
            If Not m.Success Then Return False
            If Not RCPart(m.Groups(1).Value, baseRow, MaxRows, row, rowAbs) Then Return False
            Return RCPart(m.Groups(2).Value, baseCol, MaxCols, col, colAbs)
        End Function

        Private Function RCPart(part As String, base As Integer, max As Integer, ByRef value As Integer, ByRef isAbs As Boolean) As Boolean
            isAbs = part.Length > 0 AndAlso part(0) <> "["c
            Dim n As Long = 0
            If part.Length > 0 AndAlso Not Long.TryParse(part.Trim("["c, "]"c), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, n) Then Return False
            If Not isAbs Then n += base
            If n < 1 OrElse n > max Then Return False
            value = CInt(n)
            Return True
        End Function

        Private Function ParseCell(text As String, r1c1 As Boolean, baseRow As Integer, baseCol As Integer, ByRef row As Integer, ByRef col As Integer) As Boolean
            Dim ra, ca As Boolean
            If r1c1 Then Return ParseRCCell(text, baseRow, baseCol, row, col, ra, ca)
            Return ParseA1Cell(text, row, col, ra, ca)
        End Function

        ' Resolves a whole reference text ("B2", "$A$1:B3", "Sheet1!A1:B3", "'My sheet'!R1C1:R3C2")
        ' to a Range. Nothing when the text is not a reference (or names no sheet of the workbook).
        Friend Function ResolveRef(text As String, r1c1 As Boolean, ws As Worksheet, baseRow As Integer, baseCol As Integer) As Range
            Dim m As Match = If(r1c1, RCWhole, A1Whole).Match(text.Trim())
            If Not m.Success Then Return Nothing
            Dim target As Worksheet = ws
            If m.Groups("sheet").Success Then
                Dim sn As String = m.Groups("sheet").Value
                If sn.StartsWith("'") Then sn = sn.Substring(1, sn.Length - 2).Replace("''", "'")
                target = ws.Book.FindSheet(sn)
                If target Is Nothing Then Return Nothing
            End If
            Dim ra, ca, rb, cb As Integer
            If Not ParseCell(m.Groups("a").Value, r1c1, baseRow, baseCol, ra, ca) Then Return Nothing
            rb = ra
            cb = ca
            If m.Groups("b").Success AndAlso Not ParseCell(m.Groups("b").Value, r1c1, baseRow, baseCol, rb, cb) Then Return Nothing
            Return New Range(target, Math.Min(ra, rb), Math.Min(ca, cb), Math.Max(ra, rb), Math.Max(ca, cb))
        End Function

        ' Rewrites the references of a formula from A1 to R1C1 text or back, for the formula's cell
        ' (row, col). Text inside "..." literals is left alone; whole-row/column references are not
        ' recognised and stay as they are.
        Friend Function ConvertFormula(formula As String, row As Integer, col As Integer, toR1C1 As Boolean) As String
            Dim parts() As String = formula.Split(""""c)
            For i As Integer = 0 To parts.Length - 1 Step 2
                parts(i) = If(toR1C1, A1InText, RCInText).Replace(parts(i), Function(m) ConvertRef(m, row, col, toR1C1))
            Next
            Return String.Join("""", parts)
        End Function

        Private Function ConvertRef(m As Match, row As Integer, col As Integer, toR1C1 As Boolean) As String
            Dim s As String = If(m.Groups("sheet").Success, m.Groups("sheet").Value & "!", "")
            Dim a As String = ConvertCell(m.Groups("a").Value, row, col, toR1C1)
            If a Is Nothing Then Return "#REF!"
            s &= a
            If m.Groups("b").Success Then
                Dim b As String = ConvertCell(m.Groups("b").Value, row, col, toR1C1)
                If b Is Nothing Then Return "#REF!"
                s &= ":" & b
            End If
            Return s
        End Function

        Private Function ConvertCell(text As String, row As Integer, col As Integer, toR1C1 As Boolean) As String
            Dim r, c As Integer, ra, ca As Boolean
            If toR1C1 Then
                If Not ParseA1Cell(text, r, c, ra, ca) Then Return Nothing
                Return "R" & RCText(r, row, ra) & "C" & RCText(c, col, ca)
            End If
            If Not ParseRCCell(text, row, col, r, c, ra, ca) Then Return Nothing
            Return If(ca, "$", "") & ColName(c) & If(ra, "$", "") & r
        End Function

        Private Function RCText(n As Integer, base As Integer, isAbs As Boolean) As String
            If isAbs Then Return CStr(n)
            If n = base Then Return ""
            Return "[" & (n - base) & "]"
        End Function

        ' Absolute A1 address of a rectangle: "$B$2", "$B$2:$C$5".
        Friend Function A1Address(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As String
            Dim s As String = "$" & ColName(c1) & "$" & r1
            If r1 <> r2 OrElse c1 <> c2 Then s &= ":$" & ColName(c2) & "$" & r2
            Return s
        End Function

        Friend Function RCAddress(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As String
            Dim s As String = "R" & r1 & "C" & c1
            If r1 <> r2 OrElse c1 <> c2 Then s &= ":R" & r2 & "C" & c2
            Return s
        End Function

        ' A name that needs no quotes in a reference: letters, digits, "_", "." and "\", and not a cell.
        Friend Function IsPlainName(text As String) As Boolean
            Dim r, c As Integer, ra, ca As Boolean
            Return NameShape.IsMatch(text) AndAlso Not ParseA1Cell(text, r, c, ra, ca) AndAlso Not ParseRCCell(text, 1, 1, r, c, ra, ca)
        End Function

        ' Sheet name as written in a reference, quoted when needed.
        Friend Function SheetRef(name As String) As String
            If IsPlainName(name) Then Return name
            Return "'" & name.Replace("'", "''") & "'"
        End Function

        Friend Function ErrorText(code As Integer) As String
            Select Case code
                Case ErrValue : Return "#VALUE!"
                Case ErrName : Return "#NAME?"
            End Select
            Return "#N/A"
        End Function

        ' What a cell stores for a value given to it: numbers become Double; text that reads as a
        ' number (invariant culture) becomes a Double and TRUE/FALSE a Boolean, as when typed in
        ' Excel; a leading apostrophe keeps text as text. Dates, Booleans and errors are kept.
        Friend Function CellValue(v As Object, parseText As Boolean) As Object
            If v Is Nothing Then Return Nothing
            Select Case Type.GetTypeCode(v.GetType())
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
                Case TypeCode.String
                    Dim s As String = CStr(v)
                    If Not parseText Then Return s
                    If s.StartsWith("'") Then Return s.Substring(1)
                    Dim d As Double
                    If s.IndexOfAny("0123456789".ToCharArray()) >= 0 AndAlso Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
                    If String.Equals(s, "TRUE", StringComparison.OrdinalIgnoreCase) Then Return True
                    If String.Equals(s, "FALSE", StringComparison.OrdinalIgnoreCase) Then Return False
                    Return s
            End Select
            Return v
        End Function

        ' Displayed text of a value under a number format. Simple rendering: "General" shows up to
        ' ten significant digits (dates as M/d/yyyy); other formats go through .NET custom numeric formats.
        Friend Function DisplayText(v As Object, format As String) As String
            If v Is Nothing Then Return ""
            If TypeOf v Is ErrorWrapper Then Return ErrorText(DirectCast(v, ErrorWrapper).ErrorCode)
            If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
            If TypeOf v Is String Then Return CStr(v)
            Dim isDate As Boolean = TypeOf v Is Date
            Dim d As Double
            Try
                d = If(isDate, CDate(v).ToOADate(), Convert.ToDouble(v, CultureInfo.InvariantCulture))
            Catch
                Return CStr(v)
            End Try
            Dim fmt As String = If(format, "General")
            Try
                If fmt = "General" Then
                    If Not isDate Then Return GeneralText(d)
                    Dim t As Date = CDate(v)
                    Return t.ToString(If(t.TimeOfDay.Ticks = 0, "M/d/yyyy", "M/d/yyyy H:mm"), CultureInfo.InvariantCulture)
                End If
                Return d.ToString(fmt, CultureInfo.InvariantCulture)
            Catch
                Return GeneralText(d)
            End Try
        End Function

        Friend Function GeneralText(d As Double) As String
            If d = Math.Floor(d) AndAlso Math.Abs(d) < 100000000000.0 Then Return d.ToString("0", CultureInfo.InvariantCulture)
            Dim s As String = d.ToString("G10", CultureInfo.InvariantCulture)
            If s.Contains("E") Then s = d.ToString("0.#####E+00", CultureInfo.InvariantCulture)
            Return s
        End Function

    End Module

End Namespace
