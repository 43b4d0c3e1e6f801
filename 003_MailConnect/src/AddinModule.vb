Imports System.Runtime.InteropServices
Imports System.Threading
Imports AddinExpress.MSO

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "ADX Add-in internal code"

    'NOTE: The following procedure is required by the Add-in Express Add-in Module
    'Do not modify it in the code editor. Instead, please use the Visual Designer
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MailConnectCommandBar = New AddinExpress.MSO.ADXOlExplorerCommandBar(Me.components)
        Me.AdxCommandBarDropDownList1 = New AddinExpress.MSO.ADXCommandBarDropDownList(Me.components)
        Me.AdxCommandBarButton3 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton1 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.AdxCommandBarButton2 = New AddinExpress.MSO.ADXCommandBarButton(Me.components)
        Me.adxOutlookEvents = New AddinExpress.MSO.ADXOutlookAppEvents(Me.components)
        Me.AdxRibbonTab1 = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        Me.AdxRibbonGroup1 = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.AdxRibbonBox1 = New AddinExpress.MSO.ADXRibbonBox(Me.components)
        Me.AdxRibbonLabel1 = New AddinExpress.MSO.ADXRibbonLabel(Me.components)
        Me.AdxRibbonButton3 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonDropDown1 = New AddinExpress.MSO.ADXRibbonDropDown(Me.components)
        Me.AdxRibbonSeparator1 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
        Me.AdxRibbonButton1 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonButton2 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonContextMenu1 = New AddinExpress.MSO.ADXRibbonContextMenu(Me.components)
        Me.AdxRibbonMenuSeparator1 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.AdxRibbonSplitButton1 = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.AdxRibbonMenu1 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.AdxRibbonButton5 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonButton4 = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        '
        'MailConnectCommandBar
        '
        Me.MailConnectCommandBar.CommandBarName = "MailConnect"
        Me.MailConnectCommandBar.CommandBarTag = "8377f46b-7e32-4fb8-aec8-3c7b62e523fd"
        Me.MailConnectCommandBar.Controls.Add(Me.AdxCommandBarDropDownList1)
        Me.MailConnectCommandBar.Controls.Add(Me.AdxCommandBarButton3)
        Me.MailConnectCommandBar.Controls.Add(Me.AdxCommandBarButton1)
        Me.MailConnectCommandBar.Controls.Add(Me.AdxCommandBarButton2)
        Me.MailConnectCommandBar.Description = "MailConnect"
        Me.MailConnectCommandBar.Protection = AddinExpress.MSO.ADXMsoBarProtection.msoBarNoCustomize
        Me.MailConnectCommandBar.Temporary = True
        Me.MailConnectCommandBar.UpdateCounter = 19
        '
        'AdxCommandBarDropDownList1
        '
        Me.AdxCommandBarDropDownList1.Caption = "MailConnect"
        Me.AdxCommandBarDropDownList1.ControlTag = "500d6e52-f2a3-4e5e-805a-e07e2c520175"
        Me.AdxCommandBarDropDownList1.Temporary = True
        Me.AdxCommandBarDropDownList1.UpdateCounter = 4
        '
        'AdxCommandBarButton3
        '
        Me.AdxCommandBarButton3.Caption = "Refresh"
        Me.AdxCommandBarButton3.ControlTag = "8da51f7f-d9ea-4fef-8ccd-ed760c3d86f8"
        Me.AdxCommandBarButton3.FaceID = 1020
        Me.AdxCommandBarButton3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton3.Style = AddinExpress.MSO.ADXMsoButtonStyle.msoButtonIcon
        Me.AdxCommandBarButton3.Temporary = True
        Me.AdxCommandBarButton3.UpdateCounter = 3
        '
        'AdxCommandBarButton1
        '
        Me.AdxCommandBarButton1.Caption = "Archivieren"
        Me.AdxCommandBarButton1.ControlTag = "82b82e8b-e22d-4794-9224-514ff0ebcd86"
        Me.AdxCommandBarButton1.FaceID = 2116
        Me.AdxCommandBarButton1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton1.Style = AddinExpress.MSO.ADXMsoButtonStyle.msoButtonIconAndCaption
        Me.AdxCommandBarButton1.Temporary = True
        Me.AdxCommandBarButton1.UpdateCounter = 10
        '
        'AdxCommandBarButton2
        '
        Me.AdxCommandBarButton2.Caption = "Öffnen"
        Me.AdxCommandBarButton2.ControlTag = "e908af97-749d-4f7a-a333-98abe360e1cd"
        Me.AdxCommandBarButton2.FaceID = 5
        Me.AdxCommandBarButton2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxCommandBarButton2.Style = AddinExpress.MSO.ADXMsoButtonStyle.msoButtonIconAndCaption
        Me.AdxCommandBarButton2.Temporary = True
        Me.AdxCommandBarButton2.UpdateCounter = 6
        '
        'AdxRibbonTab1
        '
        Me.AdxRibbonTab1.Caption = "MailConnect"
        Me.AdxRibbonTab1.Controls.Add(Me.AdxRibbonGroup1)
        Me.AdxRibbonTab1.Id = "adxRibbonTab_b3d6107050604bfaad7fd0b1a2f96bbe"
        Me.AdxRibbonTab1.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonGroup1
        '
        Me.AdxRibbonGroup1.Caption = "MailConnect"
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonBox1)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonDropDown1)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonSeparator1)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButton1)
        Me.AdxRibbonGroup1.Controls.Add(Me.AdxRibbonButton2)
        Me.AdxRibbonGroup1.Id = "adxRibbonGroup_ecfddb22e92b42648772ed62ecbe9503"
        Me.AdxRibbonGroup1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonGroup1.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonBox1
        '
        Me.AdxRibbonBox1.Controls.Add(Me.AdxRibbonLabel1)
        Me.AdxRibbonBox1.Controls.Add(Me.AdxRibbonButton3)
        Me.AdxRibbonBox1.Id = "adxRibbonBox_a052000d13e646389694b135cf9bf1e8"
        Me.AdxRibbonBox1.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonLabel1
        '
        Me.AdxRibbonLabel1.Caption = "Konfiguration"
        Me.AdxRibbonLabel1.Id = "adxRibbonLabel_e621b7cf252e4cb5a61f75b5e4a85471"
        Me.AdxRibbonLabel1.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonButton3
        '
        Me.AdxRibbonButton3.Caption = "Reload"
        Me.AdxRibbonButton3.Id = "adxRibbonButton_e8686abc18554ead88d2dddb11bef73f"
        Me.AdxRibbonButton3.ImageMso = "Refresh"
        Me.AdxRibbonButton3.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButton3.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButton3.ShowCaption = False
        '
        'AdxRibbonDropDown1
        '
        Me.AdxRibbonDropDown1.Caption = "MailConnect"
        Me.AdxRibbonDropDown1.Id = "adxRibbonDropDown_e8143039986741efb21cc2ca72d893c4"
        Me.AdxRibbonDropDown1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonDropDown1.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonDropDown1.ShowCaption = False
        '
        'AdxRibbonSeparator1
        '
        Me.AdxRibbonSeparator1.Id = "adxRibbonSeparator_89b67317bd2d4acd92028d526dc6edc6"
        Me.AdxRibbonSeparator1.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonButton1
        '
        Me.AdxRibbonButton1.Caption = "Archivieren"
        Me.AdxRibbonButton1.Id = "adxRibbonButton_8316da9f4cb043cabbf31bb1a94e93eb"
        Me.AdxRibbonButton1.ImageMso = "RecordsSaveRecord"
        Me.AdxRibbonButton1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButton1.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButton1.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxrcsLarge
        '
        'AdxRibbonButton2
        '
        Me.AdxRibbonButton2.Caption = "Öffnen"
        Me.AdxRibbonButton2.Id = "adxRibbonButton_8b6cc682d386448e8ce8b45081833bff"
        Me.AdxRibbonButton2.ImageMso = "ViewPageLayoutView"
        Me.AdxRibbonButton2.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButton2.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonButton2.Size = AddinExpress.MSO.ADXRibbonXControlSize.adxrcsLarge
        '
        'AdxRibbonContextMenu1
        '
        Me.AdxRibbonContextMenu1.ContextMenuNames.AddRange(New String() {"Outlook.Explorer.ContextMenuMailItem", "Outlook.Explorer.ContextMenuMailMoreActions"})
        Me.AdxRibbonContextMenu1.Controls.Add(Me.AdxRibbonMenuSeparator1)
        Me.AdxRibbonContextMenu1.Controls.Add(Me.AdxRibbonSplitButton1)
        Me.AdxRibbonContextMenu1.Controls.Add(Me.AdxRibbonButton4)
        Me.AdxRibbonContextMenu1.Ribbons = CType(16777235, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonMenuSeparator1
        '
        Me.AdxRibbonMenuSeparator1.Caption = "AdxRibbonMenuSeparator1"
        Me.AdxRibbonMenuSeparator1.Id = "adxRibbonMenuSeparator_47ef9fb34a3846cea8cb851a9393e20f"
        Me.AdxRibbonMenuSeparator1.Ribbons = CType(16777235, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonSplitButton1
        '
        Me.AdxRibbonSplitButton1.Caption = "Archivieren"
        Me.AdxRibbonSplitButton1.Controls.Add(Me.AdxRibbonMenu1)
        Me.AdxRibbonSplitButton1.Id = "adxRibbonSplitButton_4a8890b604bc4e72b5cc8305be1ba506"
        Me.AdxRibbonSplitButton1.ImageMso = "RecordsSaveRecord"
        Me.AdxRibbonSplitButton1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonSplitButton1.Ribbons = CType(16777235, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonMenu1
        '
        Me.AdxRibbonMenu1.Caption = "AdxRibbonMenu1"
        Me.AdxRibbonMenu1.Controls.Add(Me.AdxRibbonButton5)
        Me.AdxRibbonMenu1.Id = "adxRibbonMenu_fae77d8eb2774053b6e3588b3c1c7a05"
        Me.AdxRibbonMenu1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu1.Ribbons = CType(16777235, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonButton5
        '
        Me.AdxRibbonButton5.Caption = "AdxRibbonButton5"
        Me.AdxRibbonButton5.Id = "adxRibbonButton_d0718ca968444da89c6195fd878c1fe5"
        Me.AdxRibbonButton5.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButton5.Ribbons = CType(16777235, AddinExpress.MSO.ADXRibbons)
        '
        'AdxRibbonButton4
        '
        Me.AdxRibbonButton4.Caption = "Öffnen"
        Me.AdxRibbonButton4.Id = "adxRibbonButton_f2b23e1878a84a8594521d4ad2abc2c5"
        Me.AdxRibbonButton4.ImageMso = "ViewPageLayoutView"
        Me.AdxRibbonButton4.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonButton4.Ribbons = CType(16777235, AddinExpress.MSO.ADXRibbons)
        '
        'AddinModule
        '
        Me.AddinName = "MailConnect"
        Me.Description = "DocuWare Integration for Outlook"
        Me.PageTitle = "MailConnect"
        Me.PageType = "MailConnect.mySettingsPage"
        Me.RegisterForAllUsers = True
        Me.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaOutlook

    End Sub
    ''' <summary>
    ''' The container is created on demand if InitializeComponent has not run yet.
    ''' </summary>
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        If components Is Nothing Then
            components = New System.ComponentModel.Container
        End If
        GetContainer = components
    End Function

    ''' <summary>
    ''' COM registration and unregistration are delegated to Add-in Express.
    ''' </summary>
    <ComRegisterFunctionAttribute()> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        ADXAddinModule.ADXRegister(t)
    End Sub

    <ComUnregisterFunctionAttribute()> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        ADXAddinModule.ADXUnregister(t)
    End Sub

    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()

    End Sub
#End Region


    ''' <summary>
    ''' Building the module runs the whole start-up at once: culture, Outlook version, captions,
    ''' licence check and configuration lists are all set before Add-in Express first uses the
    ''' module.
    ''' </summary>
    Sub New()
        MyBase.New()

        DoInit(True)

    End Sub
    ''' <summary>
    ''' Steps run in a fixed order: the culture is set first, then the stored Outlook version
    ''' decides bNot2010 and is2013, then the lists are emptied and the captions, licence state and
    ''' configuration entries are rebuilt. The shared fields bNot2010, is2013, sLic and licOrg are
    ''' written here, and is2013 decides whether ribbon context-menu buttons are built further down.
    ''' Calling it again with bInit False refreshes the lists in the existing controls.
    ''' </summary>
    Public Sub DoInit(ByVal bInit As Boolean)
        cLogger.log("MailConnect init - start")
        cLogger.log("Version:  4.5.21131")

        'Set language
        Dim sLang As String
        sLang = mMail.ChangeLanguage
        ' The same culture name goes to the application UI culture and to both thread cultures, so
        ' resource lookups and number and date formatting agree.
        My.Application.ChangeUICulture(sLang)
        Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(sLang)
        Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(sLang)

        ' bNot2010 starts as True and is cleared only when a stored OutlookVersion starts with 14,
        ' 15 or 16.
        bNot2010 = True
        ' The caption and list code below touches the designer controls, so they must exist first.
        ' With bInit False, the controls created by an earlier call are reused.
        If bInit Then
            InitializeComponent()
        End If

        Try  'Try to set the name of the ribbon tab
            Dim sVer As String = ""
            Dim rKey As Microsoft.Win32.RegistryKey
            ' The MailConnect key is read first and MailConnect3 only when it is missing. If
            ' neither exists, rKey stays Nothing and sVer stays "", so the tab name falls back to
            ' "MailConnect" and is2013 is left unchanged.
            rKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect", False)
            If Not rKey Is Nothing Then
                ' If the key exists but has no OutlookVersion value, sVer is Nothing and
                ' StartsWith throws. The outer Catch then sets is2013 to True and keeps the
                ' designer caption.
                sVer = rKey.GetValue("OutlookVersion")
                ' Because Or evaluates all three tests, a value such as "14.0.0.7012" sets
                ' bNot2010 to False, while "12.0" leaves it True.
                If sVer.StartsWith("14") Or sVer.StartsWith("15") Or sVer.StartsWith("16") Then
                    bNot2010 = False
                Else
                    bNot2010 = True
                End If


            Else
                ' MailConnect3 is read with the same version rule, and rKey then points at that
                ' key for the TabName lookup below.
                rKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False)
                If Not rKey Is Nothing Then
                    sVer = rKey.GetValue("OutlookVersion")
                    If sVer.StartsWith("14") Or sVer.StartsWith("15") Or sVer.StartsWith("16") Then
                        bNot2010 = False
                    Else
                        bNot2010 = True
                    End If

                End If
            End If

            Dim sTabName As String = "MailConnect"
            ' When neither registry key exists, rKey is Nothing, so GetValue throws and the Catch
            ' keeps the default name.
            Try
                ' A missing TabName value yields Nothing, which VB treats as equal to "", so it
                ' falls back as well.
                sTabName = rKey.GetValue("TabName")
                If sTabName = "" Then
                    sTabName = "MailConnect"
                End If
            Catch ex As Exception
                sTabName = "MailConnect"
            End Try
            ' is2013 is only ever set to True here, never back to False, so a repeated call keeps
            ' an earlier True. A version starting with "14" clears bNot2010 but leaves is2013 as
            ' it was, which removes the context menu further down.
            If sVer.StartsWith("15") Or sVer.StartsWith("16") Then
                is2013 = True
                ' Only a version starting with "15" gets an upper-cased tab, e.g. "MailConnect"
                ' becomes "MAILCONNECT". Version "16" keeps the name as stored.
                If sVer.StartsWith("15") Then
                    AdxRibbonTab1.Caption = sTabName.ToUpper
                Else
                    AdxRibbonTab1.Caption = sTabName
                End If
            Else
                AdxRibbonTab1.Caption = sTabName
            End If
        Catch ex As Exception
            ' On any failure the add-in assumes a newer Outlook, so the context menu is kept and
            ' ribbon menu items are built below.
            is2013 = True
            If _dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
        End Try

        'Clear all comboboxes and contextmenus

        Try 'RibbonDropDown
            ' Each clear has its own Try so one failure does not stop the others. On a repeated
            ' call these lists still hold the previous entries and would otherwise be filled
            ' twice.
            AdxRibbonDropDown1.Items.Clear()
        Catch ex As Exception
        End Try
        Try 'DropdownList in Commandbar
            ' The command-bar list is cleared separately from the ribbon drop-down because each is
            ' filled again below and would otherwise collect duplicate names.
            AdxCommandBarDropDownList1.Clear()
        Catch ex As Exception

        End Try
        Try 'DropDown in RibbonMenu
            ' The configuration buttons of an earlier call leave the module's container too.
            For Each oldButton As ADXRibbonButton In AdxRibbonMenu1.Controls.OfType(Of ADXRibbonButton).ToList
                oldButton.Dispose()
            Next
            AdxRibbonMenu1.Controls.Clear()
        Catch ex As Exception

        End Try
        Try
            ' The install path is stored with a trailing backslash. Registry errors are ignored.
            Using rKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect")
                rKey.SetValue("InstallPath", My.Application.Info.DirectoryPath & "\", Microsoft.Win32.RegistryValueKind.String)
            End Using
        Catch
        End Try
        ' isoLang 1 selects English captions and any other value selects German. The reload button
        ' has no caption because ShowCaption is False.
        If isoLang = Language.English Then
            AdxCommandBarButton1.Caption = "Store"
            AdxCommandBarButton3.Caption = "Refresh"
            AdxCommandBarButton2.Caption = "Open"
            AdxRibbonSplitButton1.Caption = "Store"
            AdxRibbonButton1.Caption = "Store"
            AdxRibbonButton2.Caption = "Open"
            AdxRibbonButton3.Caption = ""
            AdxRibbonLabel1.Caption = "Configuration"
        Else
            AdxCommandBarButton1.Caption = "Archivieren"
            AdxCommandBarButton3.Caption = "Aktualisieren"
            AdxCommandBarButton2.Caption = "Öffnen"
            AdxRibbonSplitButton1.Caption = "Archivieren"
            AdxRibbonButton1.Caption = "Archivieren"
            AdxRibbonButton2.Caption = "Öffnen"
            AdxRibbonButton3.Caption = ""
            AdxRibbonLabel1.Caption = "Konfiguration"
        End If
        ' bLic stays False unless one of the licence branches below sets it. Any exception in the
        ' licence code also forces False.
        Dim bLic As Boolean = False
        Dim myLic As SecuLib.cLic
        Try
            myLic = New SecuLib.cLic
            ' If Check fails, the add-in is licensed only when a stored licence loads and
            ' activates. If Check passes but this is a trial, a stored licence is activated when
            ' one exists. Without a stored licence the trial stays valid. An Init failure leaves
            ' the add-in unlicensed.
            If myLic.Init(1203, isoLang, False) Then
                If Not myLic.Check Then
                    If LoadLicense() Then
                        If Not myLic.Activate(_LicString) Then
                            bLic = False
                        Else
                            bLic = True
                            ' licOrg is updated only when a licence is fully valid or has just
                            ' been activated. A trial without a stored licence keeps the earlier
                            ' licOrg.
                            licOrg = myLic.Info
                        End If
                    End If

                Else
                    If myLic.Trial() Then
                        If LoadLicense() Then
                            If Not myLic.Activate(_LicString) Then
                                bLic = False
                            Else
                                bLic = True
                                licOrg = myLic.Info
                            End If
                        Else
                            bLic = True
                        End If

                    Else
                        bLic = True
                        licOrg = myLic.Info

                    End If
                End If
            Else
                bLic = False
            End If
            ' This is not reached when a licence call throws, so sLic keeps its earlier value.
            sLic = myLic.Status()


        Catch ex As Exception
            If _dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
            bLic = False
        End Try

        ' The closed list keeps a fixed width of 115 while its open list is 200 wide, so long
        ' configuration names stay readable in the toolbar.
        AdxCommandBarDropDownList1.Width = 115
        AdxCommandBarDropDownList1.DropDownWidth = 200
        ' Below version 15, the whole mail context menu is removed.
        If is2013 = False Then
            ' The configuration loop adds ribbon menu buttons only when is2013 is True, so nothing
            ' is put back into the menu that was just cleared.
            AdxRibbonContextMenu1.Controls.Clear()
        End If

        If bLic Then
            ' _myConfigs.Count is read outside any Try right after LoadConfigs, so an exception
            ' there leaves DoInit instead of being logged.
            LoadConfigs()
            ' With no configurations, every action is disabled and a single placeholder entry
            ' explains why.
            If _myConfigs.Count < 1 Then
                AdxCommandBarButton1.Enabled = False
                AdxCommandBarButton2.Enabled = False
                AdxRibbonButton1.Enabled = False
                AdxRibbonButton2.Enabled = False
                AdxRibbonDropDown1.Enabled = False
                AdxRibbonSplitButton1.Enabled = False


                Dim rItem As New ADXRibbonItem
                If isoLang = Language.English Then
                    AdxCommandBarDropDownList1.Items.Add("No configuration file found")
                    rItem.Caption = "No configuration file found"
                Else
                    AdxCommandBarDropDownList1.Items.Add("Keine Konfiguration vorhanden")
                    rItem.Caption = "Keine Konfiguration vorhanden"
                End If
                ' This fixed Id is the same one used for the licence-expired entry. Only one of
                ' the two branches runs per call, and the drop-down was cleared first, so the Id
                ' occurs once in the list.
                rItem.Id = "adxRibbonItem_c2189763eea946b78904f904e5a1119a"
                rItem.ImageTransparentColor = System.Drawing.Color.Transparent
                AdxRibbonDropDown1.Items.Add(rItem)


            Else
                For Each aC As aConfig In _myConfigs
                    ' A failure on one configuration is logged and skipped, and the rest are still
                    ' listed.
                    Try
                        ' Each configuration name becomes an entry in the command-bar list and in
                        ' the ribbon drop-down, in the order of _myConfigs. When is2013 is True it
                        ' also becomes a button under the Store split button.
                        AdxCommandBarDropDownList1.Items.Add(aC._configName)


                        Dim rItem As New ADXRibbonItem
                        rItem.Caption = aC._configName
                        ' The "N" format gives 32 hex digits without hyphens, matching the form of
                        ' the designer Ids. The ribbon button Id below uses the default format
                        ' with hyphens.
                        rItem.Id = "adxRibbonItem_" & Guid.NewGuid.ToString("N")
                        rItem.ImageTransparentColor = System.Drawing.Color.Transparent
                        AdxRibbonDropDown1.Items.Add(rItem)

                        Dim cMenuItem As New AddinExpress.MSO.ADXCommandBarButton
                        AddHandler cMenuItem.Click, AddressOf ContextClickAction
                        cMenuItem.ControlTag = Guid.NewGuid.ToString
                        cMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
                        cMenuItem.Temporary = True
                        cMenuItem.FaceID = 2116
                        cMenuItem.Style = AddinExpress.MSO.ADXMsoButtonStyle.msoButtonIconAndCaption
                        cMenuItem.UpdateCounter = 5
                        cMenuItem.Caption = aC._configName
                        cMenuItem.Tag = 1
                        If is2013 Then
                            ' Creating the button in components ties its lifetime to the module
                            ' container. A fresh GUID keeps each Id unique.
                            Dim ribbonMenuItem As New ADXRibbonButton(components)
                            ' Every generated button shares RibbonButtonContextClick, and its
                            ' Caption holds the configuration name, the only value that tells the
                            ' buttons apart.
                            AddHandler ribbonMenuItem.OnClick, AddressOf RibbonButtonContextClick
                            ribbonMenuItem.ImageMso = "RecordsSaveRecord"
                            ribbonMenuItem.Id = "adxRibbonButton_" & Guid.NewGuid.ToString
                            ribbonMenuItem.ImageTransparentColor = System.Drawing.Color.Transparent
                            ribbonMenuItem.Ribbons = CType((16777219), AddinExpress.MSO.ADXRibbons)
                            ribbonMenuItem.Caption = aC._configName
                            ribbonMenuItem.Tag = 1
                            AdxRibbonMenu1.Controls.Add(ribbonMenuItem)
                        End If
                    Catch ex As Exception
                        If _dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
                    End Try
                Next
            End If
        Else
            ' An unlicensed add-in shows the same disabled state as an empty configuration list,
            ' but with an expiry message as the only list entry.
            AdxCommandBarButton1.Enabled = False
            AdxCommandBarButton2.Enabled = False
            AdxRibbonSplitButton1.Enabled = False
            AdxRibbonButton1.Enabled = False
            AdxRibbonButton2.Enabled = False
            AdxRibbonDropDown1.Enabled = False
            Dim rItem As New ADXRibbonItem
            If isoLang = 1 Then
                AdxCommandBarDropDownList1.Items.Add("Your trial license has expired")
                rItem.Caption = "Your trial license has expired"
            Else
                AdxCommandBarDropDownList1.Items.Add("Ihre Testlizenz ist abgelaufen")
                rItem.Caption = "Ihre Testlizenz ist abgelaufen"
            End If
            rItem.Id = "adxRibbonItem_c2189763eea946b78904f904e5a1119a"
            rItem.ImageTransparentColor = System.Drawing.Color.Transparent
            AdxRibbonDropDown1.Items.Add(rItem)
        End If
        ' If every configuration failed in the loop, both lists are empty. The index assignments
        ' below may then throw, and the error is logged while the rest of the add-in still starts.
        Try
            ' Office command-bar lists count from 1, so this selects the first entry. The ribbon
            ' drop-down below counts from 0.
            AdxCommandBarDropDownList1.ListIndex = 1
        Catch ex As Exception
            If _dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
        End Try
        Try
            ' On a licensed add-in with configurations, index 0 is the first name of _myConfigs,
            ' or the single placeholder entry in the other cases.
            AdxRibbonDropDown1.SelectedItemIndex = 0
        Catch ex As Exception
            If _dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The message appears only after a successful activation and when SuperSilent is off. Failures
    ''' are only logged.
    ''' </summary>
    Private Sub InstallLic(ByVal sLicKey As String)
        ' A new licence object is created for each key, so activation does not depend on the
        ' object DoInit used. Unlike DoInit, this neither checks for a trial nor loads a stored
        ' licence. It only activates the key it is given.
        Dim bLic As Boolean = False
        Try
            Dim myLic As New SecuLib.cLic

            If myLic.Init(1203, isoLang, False) Then
                If Not myLic.Activate(sLicKey) Then
                    bLic = False
                Else
                    bLic = True
                    licOrg = myLic.Info
                End If
                ' licOrg is assigned again whatever the activation result, so after a failed
                ' Activate it still holds myLic.Info and not an earlier value.
                licOrg = myLic.Info
            Else
                bLic = False
            End If
            ' sLic is refreshed even when activation fails, so the status shown elsewhere reflects
            ' this attempt.
            sLic = myLic.Status()

            ' isoLang 1 picks the English text and any other value picks German. In both languages
            ' the message joins the status and the licence information on separate lines.
            If isoLang = 1 Then
                If bLic Then
                    If Not SuperSilent Then
                        TopMostMsgBox.Show("New MailConnect license received and activated:" + vbCrLf + sLic + vbCrLf + licOrg)
                    End If
                End If
            Else
                If bLic Then
                    If Not SuperSilent Then
                        TopMostMsgBox.Show("Neue MailConnect lizenz empfangen und aktiviert:" + vbCrLf + sLic + vbCrLf + licOrg)
                    End If
                End If
            End If

        Catch ex As Exception
            ' When Init or Activate throws, sLic and licOrg keep whatever values they held before
            ' the call, because the assignments above are skipped.
            If _dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
            bLic = False
        End Try
    End Sub

End Class
