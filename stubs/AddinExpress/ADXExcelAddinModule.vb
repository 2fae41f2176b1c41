' Small stand-in for the Add-in Express framework (AddinExpress.MSO), written for this project; it is not the framework.
Namespace AddinExpress.MSO

    ''' <summary>Base of an Excel automation add-in (worksheet functions; DorsaVan.Main).</summary>
    Public Class ADXExcelAddinModule
        Inherits Component

        Private _hostApplication As Object

        Public Event AddinInitialize(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub New()
        End Sub

        Public ReadOnly Property HostApplication() As Object
            Get
                Return _hostApplication
            End Get
        End Property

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

        ''' <summary>
        ''' Stand-in hook for what Excel does when it loads the add-in: hands it the host
        ''' application and raises AddinInitialize.
        ''' </summary>
        Public Sub Connect(ByVal host As Object)
            _hostApplication = host
            RaiseEvent AddinInitialize(Me, EventArgs.Empty)
        End Sub

    End Class

    ''' <summary>Excel's CVErr numbers.</summary>
    Public Enum ADXxlCVError
        xlErrNull = 2000
        xlErrDiv0 = 2007
        xlErrValue = 2015
        xlErrRef = 2023
        xlErrName = 2029
        xlErrNum = 2036
        xlErrNA = 2042
    End Enum

End Namespace
