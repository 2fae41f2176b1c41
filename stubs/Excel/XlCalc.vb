' Stand-in for Microsoft Excel's object model, written for this project (a small working in-memory workbook); it is not Excel itself.
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Excel

    ' Formula evaluation, kept small: only a formula that is exactly =FuncName(arg, arg, ...) is
    ' calculated, where FuncName is a public method (any case) of an add-in registered with
    ' Application.AddAutomationAddin. An argument is a number, "text", TRUE/FALSE, an empty
    ' argument, a reference in the formula's own style (A1: B2, $B$2, A1:B3, Sheet1!A1:B3; R1C1:
    ' R3C2, R[-2]C[1], R1C1:R3C2) or a defined name. Anything else (operators, nested calls,
    ' built-in functions that are not add-in functions, ...) leaves the formula's value as it is.
    ' There is no dependency graph: Calculate simply runs the formulas row by row.
    Friend Module XlCalc

        Private ReadOnly CallShape As New Regex("^=\s*(?<f>[A-Za-z_][A-Za-z0-9_.]*)\s*\((?<args>.*)\)\s*$", RegexOptions.Singleline)
        Private ReadOnly NumberShape As New Regex("^[+-]?([0-9]+\.?[0-9]*|\.[0-9]+)([eE][+-]?[0-9]+)?$")
        Private ReadOnly Unparsed As New Object()

        Friend Sub EvaluateCell(ws As Worksheet, row As Integer, col As Integer)
            Dim cell As CellData = ws.GetCell(row, col)
            If cell Is Nothing OrElse cell.Formula Is Nothing Then Return
            Dim m As Match = CallShape.Match(cell.Formula)
            If Not m.Success Then Return
            Dim texts As List(Of String) = SplitArgs(m.Groups("args").Value)
            If texts Is Nothing Then Return
            Dim args As New List(Of Object)
            For Each t As String In texts
                Dim a As Object = ParseArg(t, ws, row, col, cell.IsR1C1)
                If a Is Unparsed Then Return
                args.Add(a)
            Next

            Dim app As Application = ws.Book.App
            Dim target As Object = Nothing
            Dim method As MethodInfo = FindFunction(app, m.Groups("f").Value, target)
            If method Is Nothing Then
                cell.Value = New ErrorWrapper(ErrName)
            Else
                cell.Value = CallFunction(app, method, target, args, ws, row, col)
            End If
        End Sub

        ' Splits at top-level commas; Nothing when brackets or quotes do not pair up.
        Private Function SplitArgs(text As String) As List(Of String)
            Dim result As New List(Of String)
            If text.Trim().Length = 0 Then Return result
            Dim depth As Integer = 0, inText As Boolean = False, inSheet As Boolean = False, start As Integer = 0
            For i As Integer = 0 To text.Length - 1
                Dim ch As Char = text(i)
                If inText Then
                    If ch = """"c Then inText = False
                ElseIf inSheet Then
                    If ch = "'"c Then inSheet = False
                ElseIf ch = """"c Then
                    inText = True
                ElseIf ch = "'"c Then
                    inSheet = True
                ElseIf ch = "("c OrElse ch = "{"c Then
                    depth += 1
                ElseIf ch = ")"c OrElse ch = "}"c Then
                    depth -= 1
                    If depth < 0 Then Return Nothing
                ElseIf ch = ","c AndAlso depth = 0 Then
                    result.Add(text.Substring(start, i - start).Trim())
                    start = i + 1
                End If
            Next
            If inText OrElse inSheet OrElse depth <> 0 Then Return Nothing
            result.Add(text.Substring(start).Trim())
            Return result
        End Function

        ' A literal value, a Range, Missing (empty argument), an error, or Unparsed.
        Private Function ParseArg(text As String, ws As Worksheet, row As Integer, col As Integer, r1c1 As Boolean) As Object
            If text.Length = 0 Then Return Type.Missing
            If text.Length >= 2 AndAlso text.StartsWith("""") AndAlso text.EndsWith("""") Then
                Dim inner As String = text.Substring(1, text.Length - 2)
                If inner.Replace("""""", "").Contains("""") Then Return Unparsed
                Return inner.Replace("""""", """")
            End If
            If NumberShape.IsMatch(text) Then Return Double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture)
            If String.Equals(text, "TRUE", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(text, "FALSE", StringComparison.OrdinalIgnoreCase) Then Return False
            Dim rng As Range = ResolveRef(text, r1c1, ws, row, col)
            If rng IsNot Nothing Then Return rng
            If Not NameShape.IsMatch(text) Then Return Unparsed
            Dim n As Name = ws.Book.Names.Find(text)
            If n Is Nothing Then Return New ErrorWrapper(ErrName)
            If n.Target Is Nothing Then Return Unparsed
            Return n.Target
        End Function

        Private Function FindFunction(app As Application, name As String, ByRef target As Object) As MethodInfo
            For Each addin As Object In app.Addins
                For Each mi As MethodInfo In addin.GetType().GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
                    If Not mi.IsSpecialName AndAlso mi.DeclaringType IsNot GetType(Object) AndAlso String.Equals(mi.Name, name, StringComparison.OrdinalIgnoreCase) Then
                        target = addin
                        Return mi
                    End If
                Next
            Next
            Return Nothing
        End Function

        ' Object parameters get what Excel passes to a Variant: the Range for a reference, the value
        ' for a literal, Missing for an omitted argument. Typed parameters get the single cell's
        ' value converted as VB converts (an empty cell as 0 / ""); an error value in that cell is
        ' the result without a call, a failed conversion gives #VALUE!. Caller is the formula cell
        ' during the call.
        Private Function CallFunction(app As Application, method As MethodInfo, target As Object, args As List(Of Object), ws As Worksheet, row As Integer, col As Integer) As Object
            Dim ps() As ParameterInfo = method.GetParameters()
            If args.Count > ps.Length Then Return New ErrorWrapper(ErrValue)
            Dim values(ps.Length - 1) As Object
            For i As Integer = 0 To ps.Length - 1
                Dim p As ParameterInfo = ps(i)
                Dim t As Type = If(p.ParameterType.IsByRef, p.ParameterType.GetElementType(), p.ParameterType)
                Dim a As Object = If(i < args.Count, args(i), Type.Missing)
                If a Is Type.Missing Then
                    If p.IsOptional Then
                        values(i) = If(TypeOf p.DefaultValue Is DBNull, Type.Missing, p.DefaultValue)
                    ElseIf t Is GetType(Object) Then
                        values(i) = Type.Missing
                    Else
                        values(i) = ToParameter(Nothing, t)
                    End If
                ElseIf t Is GetType(Object) Then
                    values(i) = a
                Else
                    Dim v As Object = a
                    Dim r As Range = TryCast(a, Range)
                    If r IsNot Nothing Then
                        If r.R1 <> r.R2 OrElse r.C1 <> r.C2 Then Return New ErrorWrapper(ErrValue)
                        v = r.Sheet.GetValue(r.R1, r.C1)
                    End If
                    If TypeOf v Is ErrorWrapper Then Return v
                    Try
                        values(i) = ToParameter(v, t)
                    Catch
                        Return New ErrorWrapper(ErrValue)
                    End Try
                End If
            Next

            Dim saved As Object = app.Caller
            app.Caller = New Range(ws, row, col, row, col)
            Try
                Return ResultValue(method.Invoke(If(method.IsStatic, Nothing, target), values))
            Catch
                Return New ErrorWrapper(ErrValue)
            Finally
                app.Caller = saved
            End Try
        End Function

        Private Function ToParameter(v As Object, t As Type) As Object
            If v Is Nothing Then
                If t Is GetType(String) Then Return ""
                If t.IsValueType Then Return Activator.CreateInstance(t)
                Return Nothing
            End If
            If t Is GetType(String) Then
                If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
                If TypeOf v Is Double Then Return CDbl(v).ToString(CultureInfo.InvariantCulture)
            ElseIf t IsNot GetType(Boolean) AndAlso t IsNot GetType(Date) Then
                If TypeOf v Is Boolean Then v = If(CBool(v), 1, 0)
                If TypeOf v Is Date Then v = CDate(v).ToOADate()
            End If
            Return CompilerServices.Conversions.ChangeType(v, t)
        End Function

        ' What the cell keeps from a function result: numbers as Double, an empty result as 0, the
        ' first element of an array, anything else (text, errors, dates) as returned.
        Private Function ResultValue(result As Object) As Object
            Dim arr As Array = TryCast(result, Array)
            If arr IsNot Nothing Then
                If arr.Length = 0 Then Return New ErrorWrapper(ErrValue)
                Dim first As Object = Nothing
                For Each x As Object In arr
                    first = x
                    Exit For
                Next
                result = first
            End If
            If result Is Nothing Then Return 0.0
            Return CellValue(result, False)
        End Function

    End Module

End Namespace
