Imports System.ComponentModel

Namespace ResourceStrings
''' <summary>
''' The program's hidden strings, looked up by id. The texts are not held in this source: each id
''' reads back as its own decimal text, so labels, formats and formulas built from the table show
''' their ids.
''' </summary>
<LicenseProvider(GetType(LicenseHost.AppLicenseProvider))>
Module StringTable

    Sub New()
        LicenseManager.Validate(GetType(StringTable))
    End Sub

    Public Function GetString(ByVal id As Integer) As String
        Return CStr(id)
    End Function

End Module
End Namespace
