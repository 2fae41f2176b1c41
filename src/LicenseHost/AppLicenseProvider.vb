Imports System.ComponentModel

Namespace LicenseHost
''' <summary>
''' The component licence provider named on every module, form and add-in class of this assembly.
''' It grants a licence to the types of its own assembly and refuses any other type. It reads no
''' product state: whether the product is enabled is decided by the program's own key-file, copies
''' and expiry checks (ExcelReport.IsEnabled), not here.
''' </summary>
Public Class AppLicenseProvider
    Inherits LicenseProvider

    Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License
        If type IsNot Nothing AndAlso type.Assembly Is GetType(AppLicenseProvider).Assembly Then
            Return New AssemblyLicense(type.FullName)
        End If
        If allowExceptions Then Throw New LicenseException(type, instance)
        Return Nothing
    End Function

    Private Class AssemblyLicense
        Inherits License

        Private ReadOnly key As String

        Public Sub New(ByVal key As String)
            Me.key = key
        End Sub

        Public Overrides ReadOnly Property LicenseKey As String
            Get
                Return key
            End Get
        End Property

        Public Overrides Sub Dispose()
        End Sub
    End Class

End Class
End Namespace
