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
            Dim container As IContainer = GetContainer()
            If container Is Nothing Then Return False
            For Each c As Object In container.Components
                Dim button As ADXRibbonButton = FindButton(c, id)
                If button IsNot Nothing Then
                    button.RaiseClick(New RibbonControlRef(id))
                    Return True
                End If
            Next
            Return False
        End Function

        ' Looks at a ribbon control and, below it, at the controls it holds.
        Private Shared Function FindButton(ByVal control As Object, ByVal id As String) As ADXRibbonButton
            If TypeOf control Is ADXRibbonButton Then
                If CType(control, ADXRibbonButton).Id = id Then Return CType(control, ADXRibbonButton)
                Return Nothing
            End If
            Dim children As List(Of Component) = Nothing
            If TypeOf control Is ADXRibbonTab Then children = CType(control, ADXRibbonTab).Controls
            If TypeOf control Is ADXRibbonGroup Then children = CType(control, ADXRibbonGroup).Controls
            If TypeOf control Is ADXRibbonSplitButton Then children = CType(control, ADXRibbonSplitButton).Controls
            If TypeOf control Is ADXRibbonMenu Then children = CType(control, ADXRibbonMenu).Controls
            If children Is Nothing Then Return Nothing
            For Each child As Object In children
                Dim found As ADXRibbonButton = FindButton(child, id)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

    End Class

    Public Enum ADXOfficeHostApp
        ohaExcel
    End Enum

End Namespace
