' Small stand-in for the Add-in Express framework (AddinExpress.MSO), written for this project; it is not the framework.
Namespace AddinExpress.MSO

    ''' <summary>Base of an Excel automation add-in (worksheet functions; DorsaVan.Main).</summary>
    Public Class ADXExcelAddinModule
        Inherits ADXModuleBase

        ' There is no COM registry here: registering does nothing.
        Public Shared Sub ADXExcelAddinRegister(ByVal t As Type)
        End Sub

        ' There is no COM registry here: unregistering does nothing.
        Public Shared Sub ADXExcelAddinUnregister(ByVal t As Type)
        End Sub

        ''' <summary>
        ''' An Excel error value (VT_ERROR) for a worksheet function to return. Converting it to a
        ''' number throws.
        ''' </summary>
        Protected Function CVErr(ByVal e As ADXxlCVError) As Object
            Return New System.Runtime.InteropServices.ErrorWrapper(&H800A0000 Or CInt(e))
        End Function

    End Class

    ''' <summary>Excel's CVErr numbers (the two the project returns).</summary>
    Public Enum ADXxlCVError
        xlErrValue = 2015
        xlErrNA = 2042
    End Enum

End Namespace
