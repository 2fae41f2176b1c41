' Small stand-in for the Add-in Express framework (AddinExpress.MSO), written for this project; it is not the framework.
Namespace AddinExpress.MSO

    ''' <summary>Base of a COM add-in module (DorsaVan.AddinModule).</summary>
    Public Class ADXAddinModule
        Inherits Component

        Private Shared _currentInstance As ADXAddinModule
        Private _hostApplication As Object

        Public Event AddinInitialize(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub New()
        End Sub

        Public Shared ReadOnly Property CurrentInstance() As ADXAddinModule
            Get
                Return _currentInstance
            End Get
        End Property

        Public ReadOnly Property HostApplication() As Object
            Get
                Return _hostApplication
            End Get
        End Property

        Public Property AddinName() As String

        Public Property SupportedApps() As ADXOfficeHostApp

        Public Overridable Function GetContainer() As IContainer
            Return Nothing
        End Function

        Public Overridable Sub UninstallControls()
        End Sub

        ' There is no COM registry here: registering does nothing.
        Public Shared Sub ADXRegister(ByVal t As Type)
        End Sub

        ' There is no COM registry here: unregistering does nothing.
        Public Shared Sub ADXUnregister(ByVal t As Type)
        End Sub

        ''' <summary>
        ''' Stand-in hook for what Office does when it loads the add-in: hands it the host
        ''' application, makes it the current instance and raises AddinInitialize.
        ''' </summary>
        Public Sub Connect(ByVal host As Object)
            _hostApplication = host
            _currentInstance = Me
            RaiseEvent AddinInitialize(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Stand-in hook for a user clicking a ribbon button: raises OnClick of the ADXRibbonButton
        ''' with this Id. False when the module has no such button.
        ''' </summary>
        Public Function ClickControl(ByVal id As String) As Boolean
            ' Every ribbon control adds itself to the module's container when it is created.
            For Each c As Object In GetContainer().Components
                If TypeOf c Is ADXRibbonButton AndAlso CType(c, ADXRibbonButton).Id = id Then
                    CType(c, ADXRibbonButton).RaiseClick(New RibbonControlRef(id))
                    Return True
                End If
            Next
            Return False
        End Function

    End Class

    Public Enum ADXOfficeHostApp
        ohaExcel
    End Enum

End Namespace
