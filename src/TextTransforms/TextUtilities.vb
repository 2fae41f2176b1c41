Namespace TextTransforms
<Global.System.ComponentModel.LicenseProviderAttribute(GetType(LicenseHost.AppLicenseProvider))> _
Module TextUtilities

    ''' <summary>
    ''' Runs once before any member of the module is first used, and LicenseManager.Validate throws
    ''' a LicenseException if no valid license is granted, so every helper here depends on the
    ''' licensing check passing.
    ''' </summary>
    Sub New()
        Global.System.ComponentModel.LicenseManager.Validate(GetType(TextUtilities))
    End Sub

#Region " Encrypt/Decrypt Procedures "

    '***********************************************************************
    'Purpose:   Returns the maximum of two values
    'Inputs:    Numbers
    'Returns:   Number
    '***********************************************************************
    Public Function Max(ByVal first, ByVal second)
        ' The parameters are untyped, so the comparison is late-bound, and on a tie the first
        ' argument is returned.
        If first >= second Then
            Return first
        Else
            Return second
        End If
    End Function

    '***********************************************************************
    'Purpose:   Returns the minimum of two values
    'Inputs:    Numbers
    'Returns:   Number
    '***********************************************************************
    Public Function Min(ByVal first, ByVal second)
        If first <= second Then
            Return first
        Else
            Return second
        End If
    End Function

    Public Function RoundToPlaces(ByVal value As Double, ByVal mode As String, ByVal places As Double)
        Dim result As Object, scale As Double

        result = value

        ' When places is 13 or more, or mode matches none of the three resource strings, the input
        ' is returned unchanged.
        If places < 13 Then
            scale = 10 ^ places
            If UCase(mode) = ResourceStrings.StringTable.GetString(21188) Then
                ' Int floors, so this branch drops the extra digits, e.g. 2.345 with places 2
                ' gives Int(234.5) = 234, which is 2.34.
                result = Int(result * scale)
                result = result / scale
            ElseIf UCase(mode) = ResourceStrings.StringTable.GetString(17984) Then
                ' Adding 0.5 before flooring rounds halves upward, e.g. 1.25 with places 1 gives
                ' Int(13) = 13, which is 1.3.
                result = Int(result * scale + 0.5)
                result = result / scale
            ElseIf UCase(mode) = ResourceStrings.StringTable.GetString(21194) Then
                ' Exact values are kept, and others move up one step, e.g. 1.21 with places 1
                ' gives 12.1, then 13, which is 1.3.
                If Int(result * scale) = result * scale Then
                    result = value
                Else
                    result = Int(result * scale) + 1
                    result = result / scale
                End If
            End If
        End If

        Return result
    End Function

    Public Function FlipAlternateHighBits(ByVal e As String) As String
        Dim o As String
        Dim i As Long, s As Integer

        o = ""

        For i = 1 To Len(e)
            s = Asc(Mid(e, i, 1))
            ' Only even positions (2nd, 4th, …) get their 128 bit toggled, so applying this twice
            ' restores the string.
            If 2 * Int(i / 2) = i Then
                If (s >= 128) Then
                    s = s - 128
                Else
                    s = s + 128
                End If
            End If
            o = o & Chr(s)
        Next i
        FlipAlternateHighBits = o
        Exit Function
    End Function

    Public Function ShiftPrintable(ByVal e As String, ByVal o As Integer) As String
        Dim i As Long, s As Integer, t As Integer, w As String

        t = 95
        w = ""
        For i = 1 To Len(e)
            s = Asc(Mid(e, i, 1))
            ' The 95 printable codes shift by 40 per unit of o and wrap once, e.g. 'A' (65)
            ' becomes 105 'i', and '~' (126) becomes 166 - 95 = 71 'G'.
            If (32 <= s And s <= 126) Then
                s = s + 40 * o
                If s < 32 Then s = t + s
                If s > 126 Then s = s - t
            End If
            w = w & Chr(s)
        Next i

        ShiftPrintable = w
        Exit Function
    End Function

    Public Function Encode(ByVal e As String) As String
        Dim o As String

        o = FlipAlternateHighBits(ShiftPrintable(e, 1))
        Return o

    End Function

    Public Function Decode(ByVal e As String) As String
        Dim o As String

        ' Decode undoes Encode's steps in reverse order, because the bit flip must be removed
        ' before the characters can be shifted back.
        o = ShiftPrintable(FlipAlternateHighBits(e), -1)
        Return o

    End Function
#End Region

End Module
End Namespace
