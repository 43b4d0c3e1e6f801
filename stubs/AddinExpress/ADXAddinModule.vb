' Stand-in for Add-in Express (AddinExpress.MSO and AddinExpress.Outlook), the framework through
' which Office loads the add-in. No Office is here to load it: the program that plays the host
' creates the module and calls OnConnection, OnStartupComplete and OnBeginShutdown, which raise
' the module's events as Office would, and it clicks the controls (see the other files). Only the
' members that the add-in calls are here.

Namespace AddinExpress.MSO

    Public Enum ADXOfficeHostApp
        ohaOutlook = 1
    End Enum

    ''' <summary>
    ''' The add-in module: it knows its host program and raises AddinInitialize,
    ''' AddinStartupComplete and AddinBeginShutdown when the host calls for them.
    ''' </summary>
    Public Class ADXAddinModule
        Inherits Component

        Public Event AddinInitialize(sender As Object, e As EventArgs)
        Public Event AddinStartupComplete(sender As Object, e As EventArgs)
        Public Event AddinBeginShutdown(sender As Object, e As EventArgs)

        Public Property AddinName As String = ""
        Public Property Description As String = ""
        Public Property PageTitle As String = ""
        Public Property PageType As String = ""
        Public Property RegisterForAllUsers As Boolean
        Public Property SupportedApps As ADXOfficeHostApp

        ''' <summary>The host program's application object, from OnConnection on.</summary>
        Public ReadOnly Property HostApplication As Object

        ''' <summary>The first part of the host's Version, e.g. 16 for "16.0.0.0"; 0 before OnConnection.</summary>
        Public ReadOnly Property HostMajorVersion As Integer
            Get
                If HostApplication Is Nothing Then Return 0
                Return CInt(CStr(HostApplication.Version).Split("."c)(0))
            End Get
        End Property

        ''' <summary>The container that holds the module's controls and event components.</summary>
        Public Overridable Function GetContainer() As IContainer
            Return Nothing
        End Function

        Public Overridable Sub UninstallControls()
        End Sub

        ''' <summary>
        ''' The host loads the add-in: the application events components of the module's container
        ''' are joined to the host's application, then AddinInitialize is raised.
        ''' </summary>
        Public Sub OnConnection(hostApp As Object)
            _HostApplication = hostApp
            Dim container As IContainer = GetContainer()
            If container IsNot Nothing Then
                For Each c As IComponent In container.Components
                    If TypeOf c Is ADXOutlookAppEvents Then DirectCast(c, ADXOutlookAppEvents).ConnectTo(hostApp)
                Next
            End If
            RaiseEvent AddinInitialize(Me, EventArgs.Empty)
        End Sub

        Public Sub OnStartupComplete()
            RaiseEvent AddinStartupComplete(Me, EventArgs.Empty)
        End Sub

        Public Sub OnBeginShutdown()
            RaiseEvent AddinBeginShutdown(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Lists the add-in for Outlook to load, under the current user's Office key.</summary>
        Public Shared Sub ADXRegister(t As Type)
            Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(AddinKey(t))
                key.SetValue("LoadBehavior", 3, Microsoft.Win32.RegistryValueKind.DWord)
            End Using
        End Sub

        Public Shared Sub ADXUnregister(t As Type)
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(AddinKey(t), False)
        End Sub

        Private Shared Function AddinKey(t As Type) As String
            Dim progId As Runtime.InteropServices.ProgIdAttribute = Attribute.GetCustomAttribute(t, GetType(Runtime.InteropServices.ProgIdAttribute))
            Return "Software\Microsoft\Office\Outlook\Addins\" & If(progId Is Nothing, t.FullName, progId.Value)
        End Function
    End Class

    ''' <summary>Outlook's application events, passed on from the host's application object.</summary>
    Public Class ADXOutlookAppEvents
        Inherits Component

        Public Event AdvancedSearchComplete(sender As Object, hostObj As Object)

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Friend Sub ConnectTo(hostApp As Object)
            Dim app As Global.Microsoft.Office.Interop.Outlook._Application = TryCast(hostApp, Global.Microsoft.Office.Interop.Outlook._Application)
            If app IsNot Nothing Then AddHandler app.AdvancedSearchComplete, Sub(search) RaiseEvent AdvancedSearchComplete(Me, search)
        End Sub
    End Class

    ''' <summary>A page of the add-in in Outlook's options dialog.</summary>
    Public Class ADXOlPropertyPage
        Inherits System.Windows.Forms.UserControl
    End Class

End Namespace

Namespace AddinExpress.Outlook

    ''' <summary>
    ''' Switches off Outlook's warnings when an add-in reads mails. The stand-in host has no such
    ''' warnings, so the switch is only kept.
    ''' </summary>
    Public Class SecurityManager
        Public Property DisableOOMWarnings As Boolean
    End Class

End Namespace
