' Small stand-in for the Add-in Express framework (AddinExpress.MSO), written for this project; it is not the framework.
Namespace AddinExpress.MSO

    ''' <summary>What the ribbon controls below have in common.</summary>
    Public MustInherit Class ADXRibbonControl
        Inherits Component
        Implements IRibbonControl

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Property Caption() As String
        Public Property Id() As String Implements IRibbonControl.Id
        Public Property ImageTransparentColor() As System.Drawing.Color
        Public Property Ribbons() As ADXRibbons
        Public Property Size() As ADXRibbonXControlSize
        Public ReadOnly Property Controls() As New List(Of Component)
    End Class

    Public Class ADXRibbonTab
        Inherits ADXRibbonControl
        Public Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonGroup
        Inherits ADXRibbonControl
        Public Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonSplitButton
        Inherits ADXRibbonControl
        Public Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonMenu
        Inherits ADXRibbonControl
        Public Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonButton
        Inherits ADXRibbonControl

        Public Event OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean)

        Public Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub

        ' Used by ADXAddinModule.ClickControl (stand-in for a user's click).
        Friend Sub RaiseClick()
            ' The pressed argument is always False in this stub, whereas Add-in Express passes the
            ' button's toggle state when the button is a toggle button.
            RaiseEvent OnClick(Me, Me, False)
        End Sub
    End Class

    ''' <summary>The ribbon control a callback is about.</summary>
    Public Interface IRibbonControl
        ReadOnly Property Id() As String
    End Interface

    Public Enum ADXRibbons
        msrExcelWorkbook
    End Enum

    Public Enum ADXRibbonXControlSize
        Large
    End Enum

End Namespace
