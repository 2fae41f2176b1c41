Namespace TextTransforms
<Global.System.ComponentModel.LicenseProviderAttribute(GetType(LicenseHost.AppLicenseProvider))> _
Module TextUtilities

    Sub New()
        Global.System.ComponentModel.LicenseManager.Validate(GetType(TextUtilities))
    End Sub

#Region " Encrypt/Decrypt Procedures "

    '***********************************************************************
    'Purpose:   Returns the maximum of two values
    'Inputs:    Numbers
    'Returns:   Number
    '***********************************************************************
    Public Function Max(ByVal e, ByVal o)
        If e >= o Then
            Return e
        Else
            Return o
        End If
    End Function

    '***********************************************************************
    'Purpose:   Returns the minimum of two values
    'Inputs:    Numbers
    'Returns:   Number
    '***********************************************************************
    Public Function Min(ByVal e, ByVal o)
        If e <= o Then
            Return e
        Else
            Return o
        End If
    End Function

    Public Function RoundToPlaces(ByVal e As Double, ByVal o As String, ByVal s As Double)
        Dim t As Object, w As Double

        t = e

        If s < 13 Then
            w = 10 ^ s
            If UCase(o) = ResourceStrings.StringTable.GetString(21188) Then
                t = Int(t * w)
                t = t / w
            ElseIf UCase(o) = ResourceStrings.StringTable.GetString(17984) Then
                t = Int(t * w + 0.5)
                t = t / w
            ElseIf UCase(o) = ResourceStrings.StringTable.GetString(21194) Then
                If Int(t * w) = t * w Then
                    t = e
                Else
                    t = Int(t * w) + 1
                    t = t / w
                End If
            End If
        End If

        Return t
    End Function

    Public Function FlipAlternateHighBits(ByVal e As String) As String
        Dim o As String
        Dim i As Long, s As Integer

        o = ""

        For i = 1 To Len(e)
            s = Asc(Mid(e, i, 1))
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

        o = ShiftPrintable(FlipAlternateHighBits(e), -1)
        Return o

    End Function
#End Region

End Module
End Namespace
