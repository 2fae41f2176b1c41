' Small stand-in for the Add-in Express framework (AddinExpress.MSO), written for this project; it is not the framework.
Namespace AddinExpress.MSO

    ''' <summary>What both add-in module classes have: the host application and the start event.</summary>
    Public MustInherit Class ADXModuleBase
        Inherits Component

        Private _hostApplication As Object

        Public Event AddinInitialize(ByVal sender As Object, ByVal e As EventArgs)

        Public ReadOnly Property HostApplication() As Object
            Get
                Return _hostApplication
            End Get
        End Property

        ''' <summary>
        ''' Stand-in hook for what Office does when it loads the add-in: hands it the host
        ''' application and raises AddinInitialize.
        ''' </summary>
        Public Overridable Sub Connect(ByVal host As Object)
            _hostApplication = host
            RaiseEvent AddinInitialize(Me, EventArgs.Empty)
        End Sub

    End Class

    ''' <summary>Base of a COM add-in module (DorsaVan.AddinModule).</summary>
    Public Class ADXAddinModule
        Inherits ADXModuleBase

        Private Shared _currentInstance As ADXAddinModule

        Public Shared ReadOnly Property CurrentInstance() As ADXAddinModule
            Get
                Return _currentInstance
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

        ''' <summary>Connects as above, and makes this module the current instance first.</summary>
        Public Overrides Sub Connect(ByVal host As Object)
            _currentInstance = Me
            MyBase.Connect(host)
        End Sub

        ''' <summary>
        ''' Stand-in hook for a user clicking a ribbon button: raises OnClick of the ADXRibbonButton
        ''' with this Id. False when the module has no such button.
        ''' </summary>
        Public Function ClickControl(ByVal id As String) As Boolean
            ' Every ribbon control adds itself to the module's container when it is created.
            For Each c As Object In GetContainer().Components
                If TypeOf c Is ADXRibbonButton AndAlso CType(c, ADXRibbonButton).Id = id Then
                    CType(c, ADXRibbonButton).RaiseClick()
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
