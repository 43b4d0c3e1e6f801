' Stand-in for the ribbon controls of Add-in Express (AddinExpress.MSO): plain objects with their
' properties and lists. The host clicks a button with PerformClick; a disabled button raises no
' event. See ADXAddinModule.vb.

Namespace AddinExpress.MSO

    Public Enum ADXRibbons
        msrNone = 0
    End Enum

    Public Enum ADXRibbonXControlSize
        adxrcsRegular = 0
        adxrcsLarge = 1
    End Enum

    ''' <summary>The control a ribbon event comes from.</summary>
    Public Interface IRibbonControl
        ReadOnly Property Id As String
    End Interface

    Public MustInherit Class ADXRibbonControl
        Inherits Component
        Implements IRibbonControl

        Public Property Caption As String = ""
        Public Property Id As String = "" Implements IRibbonControl.Id
        Public Property Ribbons As ADXRibbons
        Public Property ImageMso As String = ""
        Public Property ImageTransparentColor As Color
        Public Property ShowCaption As Boolean = True
        Public Property Size As ADXRibbonXControlSize
        Public Property Enabled As Boolean = True
        Public Property Tag As Object
        Public ReadOnly Property Controls As New List(Of ADXRibbonControl)

        Protected Sub New()
        End Sub

        Protected Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>The control as a drop-down entry; Nothing for other controls.</summary>
        Public ReadOnly Property AsRibbonItem As ADXRibbonItem
            Get
                Return TryCast(Me, ADXRibbonItem)
            End Get
        End Property
    End Class

    Public Class ADXRibbonTab
        Inherits ADXRibbonControl
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonGroup
        Inherits ADXRibbonControl
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonBox
        Inherits ADXRibbonControl
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonLabel
        Inherits ADXRibbonControl
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonSeparator
        Inherits ADXRibbonControl
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonSplitButton
        Inherits ADXRibbonControl
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonMenu
        Inherits ADXRibbonControl
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonMenuSeparator
        Inherits ADXRibbonControl
        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonContextMenu
        Inherits ADXRibbonControl

        ''' <summary>The names of Outlook's context menus the controls are shown in.</summary>
        Public ReadOnly Property ContextMenuNames As New List(Of String)

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ADXRibbonButton
        Inherits ADXRibbonControl

        Public Event OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        ''' <summary>The user clicks the button.</summary>
        Public Sub PerformClick()
            ' Pressed is always False here, whereas in Add-in Express a toggle button passes its
            ' new pressed state in this argument.
            If Enabled Then RaiseEvent OnClick(Me, Me, False)
        End Sub
    End Class

    ''' <summary>A drop-down whose entries count from 0 in SelectedItemIndex.</summary>
    Public Class ADXRibbonDropDown
        Inherits ADXRibbonControl

        Public ReadOnly Property Items As New List(Of ADXRibbonItem)
        Public Property SelectedItemIndex As Integer

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    ''' <summary>An entry of a ribbon drop-down.</summary>
    Public Class ADXRibbonItem
        Inherits ADXRibbonControl
        Public Sub New()
        End Sub
    End Class

End Namespace
