' Stand-in for the command-bar controls of Add-in Express (AddinExpress.MSO): plain objects with
' their properties and lists. The host clicks a button with PerformClick and picks a list entry
' with Choose; a disabled control raises no event. See ADXAddinModule.vb.

Namespace AddinExpress.MSO

    Public Enum ADXMsoBarProtection
        msoBarNoProtection = 0
        msoBarNoCustomize = 1
    End Enum

    Public Enum ADXMsoButtonStyle
        msoButtonIcon = 1
        msoButtonIconAndCaption = 3
        adxMsoButtonIconAndCaption = 3
    End Enum

    ''' <summary>A command bar of Outlook's explorer window.</summary>
    Public Class ADXOlExplorerCommandBar
        Inherits Component

        Public Property CommandBarName As String = ""
        Public Property CommandBarTag As String = ""
        Public Property Description As String = ""
        Public Property Protection As ADXMsoBarProtection
        Public Property Temporary As Boolean
        Public Property UpdateCounter As Integer
        Public Property UseForRibbon As Boolean
        Public ReadOnly Property Controls As New List(Of ADXCommandBarControl)

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub
    End Class

    Public MustInherit Class ADXCommandBarControl
        Inherits Component

        Public Property Caption As String = ""
        Public Property ControlTag As String = ""
        Public Property Enabled As Boolean = True
        Public Property Tag As Object
        Public Property Temporary As Boolean
        Public Property UpdateCounter As Integer

        Protected Sub New()
        End Sub

        Protected Sub New(container As IContainer)
            container.Add(Me)
        End Sub
    End Class

    Public Class ADXCommandBarButton
        Inherits ADXCommandBarControl

        Public Event Click(sender As Object)

        Public Property FaceID As Integer
        Public Property ImageTransparentColor As Color
        Public Property Style As ADXMsoButtonStyle

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        ''' <summary>The user clicks the button.</summary>
        Public Sub PerformClick()
            If Enabled Then RaiseEvent Click(Me)
        End Sub
    End Class

    ''' <summary>A drop-down list whose entries count from 1 in ListIndex (0: none chosen).</summary>
    Public Class ADXCommandBarDropDownList
        Inherits ADXCommandBarControl

        Private mListIndex As Integer

        Public Event Change(sender As Object)

        Public Property Width As Integer
        Public Property DropDownWidth As Integer
        Public ReadOnly Property Items As New List(Of String)

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Property ListIndex As Integer
            Get
                Return mListIndex
            End Get
            Set(value As Integer)
                If value < 0 OrElse value > Items.Count Then Throw New ArgumentOutOfRangeException(NameOf(ListIndex))
                mListIndex = value
            End Set
        End Property

        ''' <summary>The chosen entry; "" when none is chosen.</summary>
        Public ReadOnly Property Text As String
            Get
                If mListIndex = 0 Then Return ""
                Return Items(mListIndex - 1)
            End Get
        End Property

        Public Sub Clear()
            Items.Clear()
            mListIndex = 0
        End Sub

        ''' <summary>The user chooses the entry at listIndex (from 1).</summary>
        Public Sub Choose(listIndex As Integer)
            If Not Enabled Then Return
            Me.ListIndex = listIndex
            RaiseEvent Change(Me)
        End Sub
    End Class

End Namespace
