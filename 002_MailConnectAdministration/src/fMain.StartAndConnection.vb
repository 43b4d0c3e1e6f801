' Handles start-up, licensing and the server connection for the main configuration form. On load,
' Dls checks the license first. The install path and update preference are then kept in the
' current user's registry, and an update check starts when enabled. Every settings group is
' disabled and DoInit is called, which re-enables only the first two groups and fills empty server
' fields from a settings file in the chosen client folder; a file named on the command line is
' loaded last. ConnectDW opens serviceCon and fills the cabinet and basket lists, while closing
' the form asks about unsaved work, disconnects and ends the application.
Option Strict Off
Imports System.IO
Imports System.Net
Imports DocuWare.Platform.ServerClient
Imports System.Windows
Imports Microsoft.Win32
Imports SecuLib

Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so this form can handle the controller's events; fMain_Load gives it the
    ''' running version and an update location before any check is started.
    ''' </summary>
    Private WithEvents UpdateController As Kjs.AppLife.Update.Controller.UpdateController

    'Reg vars

    'File vars

    Private Sub _fUseSQL_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles _fUseSQL.CheckedChanged
        ' All SQL controls follow the checkbox together, so unchecking it disables every one of
        ' them and CleanForm then empties the disabled text boxes and unchecks disabled
        ' checkboxes.
        _sqlConnection.Enabled = _fUseSQL.Checked
        _sqlOnFocus.Enabled = _fUseSQL.Checked
        _sqlQuery.Enabled = _fUseSQL.Checked
        _sqlType.Enabled = _fUseSQL.Checked
        _btnEditConnection.Enabled = _fUseSQL.Checked
        _btnSQLTest.Enabled = _fUseSQL.Checked
        CleanForm(sender)
    End Sub
    Private Sub _fInStoreMask_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles _fInStoreMask.CheckedChanged
        ' The four field options stay editable only when the field is in the store mask and not
        ' read-only; for example InStoreMask checked with ReadOnly checked leaves all four
        ' disabled, and CleanForm then unchecks them.
        _fNotEmpty.Enabled = _fInStoreMask.Checked And (Not _fReadOnly.Checked)
        _fnotSelektiv.Enabled = _fInStoreMask.Checked And (Not _fReadOnly.Checked)
        _fOnlySelectlist.Enabled = _fInStoreMask.Checked And (Not _fReadOnly.Checked)
        _fUseSQL.Enabled = _fInStoreMask.Checked And (Not _fReadOnly.Checked)
        ' ReadOnly needs InStoreMask to be both checked and enabled, so a disabled InStoreMask
        ' also locks ReadOnly.
        _fReadOnly.Enabled = _fInStoreMask.Checked And _fInStoreMask.Enabled
        CleanForm(sender)
    End Sub
    ''' <summary>
    ''' Works only on the sender's siblings, the direct children of its parent, not controls nested
    ''' deeper. Properties are reached late-bound, which Option Strict Off allows. Unchecking a
    ''' checkbox here raises its own CheckedChanged, so resets can cascade through the handlers
    ''' above. Controls of other types keep their values.
    ''' </summary>
    Private Sub CleanForm(sender As Object)
        For Each obj In sender.Parent.Controls
            If (TypeOf obj Is System.Windows.Forms.CheckBox) Then
                If obj.enabled = False Then
                    obj.checked = False
                End If
            ElseIf (TypeOf obj Is System.Windows.Forms.TextBox) Then
                If obj.enabled = False Then
                    obj.text = ""
                End If
            End If
        Next
    End Sub
    Private Sub _ButtonSelectPath_Click(sender As System.Object, e As System.EventArgs) Handles _ButtonSelectPath.Click
        If FolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The chosen folder keeps a trailing backslash in _GapiPath, which LoadGAPIConnection
            ' joins with the settings file name.
            _GapiPath.Text = FolderBrowserDialog.SelectedPath + "\"
        End If
    End Sub
    Private Sub _btnConnect_Click(sender As System.Object, e As System.EventArgs) Handles _btnConnect.Click
        ' The Boolean result is not used here; ConnectDW reports every failure itself through the
        ' ErrorProvider or a message box.
        ConnectDW()
    End Sub
    ''' <summary>
    ''' Clears error texts and resets icon alignment for the direct children of G2 to G10 before a
    ''' new validation. Under Mono the error icons are UserControls added to the same group, so
    ''' they are left out, and a copy of the list is walked while the provider adds them.
    ''' </summary>
    Private Sub ResetErrorProvider()
        For Each ctl In G2.Controls.Cast(Of Control).Where(Function(c) Not TypeOf c Is UserControl).ToList()
            ErrorProvider1.SetIconAlignment(ctl, ErrorIconAlignment.TopLeft)
            ErrorProvider1.SetError(ctl, "")
        Next
        For Each ctl In G3.Controls.Cast(Of Control).Where(Function(c) Not TypeOf c Is UserControl).ToList()
            ErrorProvider1.SetIconAlignment(ctl, ErrorIconAlignment.TopLeft)
            ErrorProvider1.SetError(ctl, "")
        Next
        For Each ctl In G4.Controls.Cast(Of Control).Where(Function(c) Not TypeOf c Is UserControl).ToList()
            ErrorProvider1.SetIconAlignment(ctl, ErrorIconAlignment.TopLeft)
            ErrorProvider1.SetError(ctl, "")
        Next
        For Each ctl In G5.Controls.Cast(Of Control).Where(Function(c) Not TypeOf c Is UserControl).ToList()
            ErrorProvider1.SetIconAlignment(ctl, ErrorIconAlignment.TopLeft)
            ErrorProvider1.SetError(ctl, "")
        Next
        For Each ctl In G6.Controls.Cast(Of Control).Where(Function(c) Not TypeOf c Is UserControl).ToList()
            ErrorProvider1.SetIconAlignment(ctl, ErrorIconAlignment.TopLeft)
            ErrorProvider1.SetError(ctl, "")
        Next
        For Each ctl In G7.Controls.Cast(Of Control).Where(Function(c) Not TypeOf c Is UserControl).ToList()
            ErrorProvider1.SetIconAlignment(ctl, ErrorIconAlignment.TopLeft)
            ErrorProvider1.SetError(ctl, "")
        Next
        For Each ctl In G8.Controls.Cast(Of Control).Where(Function(c) Not TypeOf c Is UserControl).ToList()
            ErrorProvider1.SetIconAlignment(ctl, ErrorIconAlignment.TopLeft)
            ErrorProvider1.SetError(ctl, "")
        Next
        For Each ctl In G9.Controls.Cast(Of Control).Where(Function(c) Not TypeOf c Is UserControl).ToList()
            ErrorProvider1.SetIconAlignment(ctl, ErrorIconAlignment.TopLeft)
            ErrorProvider1.SetError(ctl, "")
        Next
        For Each ctl In G10.Controls.Cast(Of Control).Where(Function(c) Not TypeOf c Is UserControl).ToList()
            ErrorProvider1.SetIconAlignment(ctl, ErrorIconAlignment.TopLeft)
            ErrorProvider1.SetError(ctl, "")
        Next
    End Sub
    ''' <summary>
    ''' Returns True only after a connection is opened and the lists are filled; a missing field, a
    ''' license mismatch or any exception shows the reason and returns False. Error markers from an
    ''' earlier attempt are cleared first.
    ''' </summary>
    Private Function ConnectDW() As Boolean
        ResetErrorProvider()
        ' Credentials are needed only when Windows authentication is off, and only the empty box
        ' gets the marker. With it on, _UseWinAuth_CheckedChanged has emptied the user box, so the
        ' Windows-authentication branch below is taken. Messages are English when isoLang is 1,
        ' German otherwise.
        If _UseWinAuth.Checked = False And (_User.TextLength = 0 Or _Pass.TextLength = 0) Then
            If isoLang = 1 Then
                If _User.Text = "" Then ErrorProvider1.SetError(_User, "Enter your DocuWare username and password or activate the windows authentication")
                If _Pass.Text = "" Then ErrorProvider1.SetError(_Pass, "Enter your DocuWare username and password or activate the windows authentication")
            Else
                If _User.Text = "" Then ErrorProvider1.SetError(_User, "Geben Sie entweder Benutzer und Passwort ein oder aktivieren Sie die Windows Authentifizierung")
                If _Pass.Text = "" Then ErrorProvider1.SetError(_Pass, "Geben Sie entweder Benutzer und Passwort ein oder aktivieren Sie die Windows Authentifizierung")
            End If
            Return False
        End If
        If _DWServer.TextLength > 0 Then
            Try
                log("Check existing GAPI client")
                log("Create new GAPI client")
                log("Get client status")
                Dim connectionUrl As Uri
                Dim sUser As String = _User.Text
                Dim sPass As String = _Pass.Text
                ' Text starting with http in any case, which includes https, is used as a full
                ' URL; any other text is taken as a host name and wrapped with the http scheme and
                ' the /DocuWare/Platform path. A malformed value throws and lands in the outer
                ' Catch.
                If _DWServer.Text.ToLower.StartsWith("http") Then
                    connectionUrl = New Uri(_DWServer.Text)
                Else
                    connectionUrl = New Uri("http://" + _DWServer.Text + "/DocuWare/Platform")
                End If
                ' An empty user name connects with the process's default Windows credentials;
                ' otherwise the organization is passed only when one was entered.
                If sUser = "" Then
                    serviceCon = ServiceConnection.CreateWithWindowsAuthentication(connectionUrl, CredentialCache.DefaultCredentials)
                Else
                    If Not _DWOrg.Text = "" Then
                        serviceCon = ServiceConnection.Create(connectionUrl, sUser, sPass, _DWOrg.Text)
                    Else
                        serviceCon = ServiceConnection.Create(connectionUrl, sUser, sPass)
                    End If
                End If
                ' When licOrg, taken from the license info in Dls, is not empty, the first
                ' organization's name must equal it ignoring case, or the session is disconnected
                ' and False returned. An exception inside this check, such as when no organization
                ' is returned, is swallowed and connecting continues.
                Try
                    If Not licOrg = "" Then
                        If Not serviceCon.Organizations(0).Name.ToUpper = licOrg.ToUpper Then
                            If isoLang = 1 Then
                                MsgBox("Your license code is only valid for uasage with the DocuWare organization: " & licOrg)
                            Else
                                MsgBox("Der Lizenzschlüssel erlaubt nur Verbindungen zur DocuWare Organisation: " & licOrg)
                            End If
                            serviceCon.Disconnect()
                            Return False
                        End If
                    End If
                Catch ex As Exception

                End Try

                ' The basket lists are rebuilt with a default entry paired with the literal 99999,
                ' so names and Ids stay aligned index by index for later lookups.
                log("Search users file cabinets")
                _DWWB.Items.Clear()
                _DWWBGUID.Items.Clear()
                _DWWB.Items.Add("(Standard WebBasket)")
                _DWWBGUID.Items.Add("99999")
                ' Only the first organization is read. Each entry is sorted by IsBasket, and its
                ' name and Id are added together, so the same index in a name list and its Id list
                ' always means the same cabinet or basket.
                For Each fc As FileCabinet In serviceCon.Organizations(0).GetFileCabinetsFromFilecabinetsRelation().FileCabinet
                    log("Found fc " & fc.Name)
                    If fc.IsBasket = False Then
                        _DWFC.Items.Add(fc.Name)
                        _DWFCGUID.Items.Add(fc.Id)
                    Else
                        log("Found wb " & fc.Name)
                        _DWWB.Items.Add(fc.Name)
                        _DWWBGUID.Items.Add(fc.Id)
                    End If
                Next
                ' On success the basket option is reset and its list disabled, and Connect and
                ' Disconnect swap, so a new connection first needs a disconnect.
                _chkWB.Checked = False
                _DWWB.Enabled = False
                _btnConnect.Enabled = False
                _btnDisconnect.Enabled = True
            Catch ex As Exception
                ' Failures from URL parsing, connecting or listing end here: message and stack
                ' trace are logged, and the message is shown in a warning box titled in the
                ' current language.
                log(ex.Message)
                Try
                    log(ex.StackTrace.ToString)
                Catch ex2 As Exception
                    ex = ex2
                End Try

                If isoLang = 1 Then
                    MessageBox.Show(ex.Message, "Connection to DocuWare", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    MessageBox.Show(ex.Message, "Verbindung mit DocuWare", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                Return False
            End Try
        Else
            ' Reached only when the server box is empty, so only that field is marked.
            If isoLang = 1 Then
                If _DWServer.Text = "" Then ErrorProvider1.SetError(_DWServer, "Please fill out all connection parameters")
            Else
                If _DWServer.Text = "" Then ErrorProvider1.SetError(_DWServer, "Bitte füllen Sie alle Verbindungseinstellungen aus")
            End If
            Return False
        End If
        Return True
    End Function
    Private Sub _UseWinAuth_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles _UseWinAuth.CheckedChanged
        ' Turning Windows authentication on disables the credentials group and empties user and
        ' password, which makes ConnectDW choose the Windows-authentication branch.
        _Credentials.Enabled = Not _UseWinAuth.Checked
        If _UseWinAuth.Checked Then
            _User.Text = ""
            _Pass.Text = ""
        End If
    End Sub
    Private Sub LoadGAPIConnection()
        ' Organization, server and port come from the settings file only into boxes still empty,
        ' so typed or loaded values win. Without the file nothing changes, including the enabled
        ' state of the two groups.
        If File.Exists(_GapiPath.Text + "\DocuWare.Gapi.dll.settings") Then
            If _DWOrg.Text = "" Then _DWOrg.Text = SettingsDW.GetSetting("Organization", _GapiPath.Text + "\DocuWare.Gapi.dll.settings")
            If _DWServer.Text = "" Then _DWServer.Text = SettingsDW.GetSetting("Server", _GapiPath.Text + "\DocuWare.Gapi.dll.settings")
            If _DWPort.Text = "" Then _DWPort.Text = SettingsDW.GetSetting("Port", _GapiPath.Text + "\DocuWare.Gapi.dll.settings")
            _G1.Enabled = True
            G2.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Returns the form to its start state: first two groups enabled, the rest disabled, no current
    ''' entry (-1) and no file name. An open session is disconnected, fields reset and Connect
    ''' re-enabled; errors there are swallowed so the combo indexes are still reset.
    ''' </summary>
    Private Sub DoInit()
        _G1.Enabled = True
        G2.Enabled = True
        ' IIf evaluates both texts and picks the English one when isoLang is 1.
        _ButtonInstGapi.Text = IIf(isoLang = 1, "Update", "Aktualisieren")
        LoadGAPIConnection()
        G3.Enabled = False
        G4.Enabled = False
        G5.Enabled = False
        G6.Enabled = False
        G7.Enabled = False
        G8.Enabled = False
        G9.Enabled = False
        G10.Enabled = False
        currIndex = -1
        sFileName = ""
        Try
            If Not serviceCon Is Nothing Then
                serviceCon.Disconnect()
                ResetFields(True)
                _btnConnect.Enabled = True
                _btnDisconnect.Enabled = False
            End If
        Catch ex As Exception

        End Try
        _MailFormat.SelectedIndex = 0
        _fMailPropTextRec.SelectedIndex = 0
        _fMailPropTextSent.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Any disconnect error, including a NullReferenceException when serviceCon was never set, is
    ''' ignored so closing can go on.
    ''' </summary>
    Private Sub LogOffDW()
        Try
            serviceCon.Disconnect()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Two checks run in order. A non-empty _fLabel means a field was typed but not added to the
    ''' list; tab 1 is shown and No cancels the close. Then, with a file cabinet chosen and bSaved
    ''' False, Yes saves, Cancel aborts and No disconnects and ends the application.
    ''' </summary>
    Private Sub fMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim sText As String = ""
        If _fLabel.Text <> "" Then
            TabControl1.SelectTab(1)
            If isoLang = 1 Then
                sText = "The field """ & _fLabel.Text & """ has not been added to the fieldlist and therefore not saved in your configuration" & vbNewLine & "Do you really want to quit without saving?"
            Else
                sText = "Das Feld """ & _fLabel.Text & """ wurde der Liste von Feldern nicht hinzugefügt und somit nicht gespeichert." & vbNewLine & "Wollen Sie wirklich fortfahren ohne das Feld zu speichern?"
            End If
            If MsgBox(sText, MsgBoxStyle.YesNo) = vbNo Then
                ' Keeping bSaved False makes the next close attempt ask about saving again.
                bSaved = False
                e.Cancel = True
                Exit Sub
            End If
        End If
        If _DWFC.Text <> "" And Not bSaved Then
            Dim r As DialogResult = MsgBox(IIf(isoLang = 1, "Do you want to save your settings?", "Wollen Sie die Einstellungen speichern?"), MsgBoxStyle.YesNoCancel)
            If r = Windows.Forms.DialogResult.Yes Then
                ' A failed save cancels the close; after a successful one the handler just returns
                ' and the form closes normally without End.
                If Not SaveToFile() Then
                    e.Cancel = True
                    Exit Sub
                End If
            ElseIf r = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
                Exit Sub
            Else
                ' End stops the application immediately after logging off.
                e.Cancel = False
                Try
                    LogOffDW()
                Catch ex As Exception
                End Try
                End
            End If
        Else
            e.Cancel = False
            Try
                LogOffDW()
            Catch ex As Exception
            End Try
            End
        End If
    End Sub
    ''' <summary>
    ''' Order matters: Dls runs first because it sets licOrg and decides whether the tab control and
    ''' save buttons are usable, and a command-line file is loaded only after the form is
    ''' initialised.
    ''' </summary>
    Private Sub fMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dls()
        AssignFileType()
        Try
            ' If the key with the 3 suffix exists it is reopened writable and gets the install
            ' path; otherwise the older key is created or opened. Registry errors are ignored.
            Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False)
            If key IsNot Nothing Then
                key.Close()
                key = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect3")
            Else
                key = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect")
            End If
            key.SetValue("InstallPath", My.Application.Info.DirectoryPath & "\", RegistryValueKind.String)
            key.Close()
        Catch ex As Exception
        End Try

        ' Beta builds get a status-bar marker and a separate update location; the version is set
        ' before any check starts.
        UpdateController.Version = My.Application.Info.Version
        ToolStripStatusVersion.Text = "Version " + My.Application.Info.Version.ToString()
        If bIsBeta Then
            ToolStripStatusVersion.Text &= " (beta)"
            UpdateController.UpdateLocation = "http://updates.example/downloads/updates/MailConnect_sp1/beta/"
        Else
            UpdateController.UpdateLocation = "http://updates.example/downloads/updates/MailConnect/"
        End If

        Dim sAutoUpdate As String = ""
        Try
            Dim key2 As Microsoft.Win32.RegistryKey = If(My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False), My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect", False))
            If Not key2 Is Nothing Then
                sAutoUpdate = CStr(key2.GetValue("AutoUpdate"))
                key2.Close()
            End If
        Catch ex As Exception
        End Try
        ' AutoUpdate is read where the menu writes it: MailConnect3, else MailConnect. A null value
        ' leaves bAutoUpdate False. An empty string, including when neither key exists, or any other
        ' value except "false" in any case, turns automatic updates on.
        If Not sAutoUpdate Is Nothing Then
            If Not sAutoUpdate.ToUpper = "FALSE" Then
                bAutoUpdate = True
            End If
        End If

        ' When on, the menu item is checked and the check runs asynchronously, so loading is not
        ' blocked; when off, the status bar says so in the current language.
        If bAutoUpdate Then
            AutomatischNachUpdatesSuchenToolStripMenuItem.Checked = True
            UpdateController.CheckForUpdateAsync()
        Else
            AutomatischNachUpdatesSuchenToolStripMenuItem.Checked = False
            If isoLang = 1 Then
                ToolStripStatusUpdate.Text = "Automatic updates are disabled"
            Else
                ToolStripStatusUpdate.Text = "Automatische Updates sind deaktiviert"
            End If
        End If

        ' isoLang 0 checks the German menu entry and any other value checks English, while the
        ' texts above choose English only for exactly 1.
        If isoLang = 0 Then
            DeutschToolStripMenuItem.Checked = True
            EnglischToolStripMenuItem.Checked = False
        Else
            EnglischToolStripMenuItem.Checked = True
            DeutschToolStripMenuItem.Checked = False
        End If

        ' Everything is disabled here. DoInit then re-enables _G1 and G2 and disconnects any
        ' earlier session.
        _G1.Enabled = False
        G2.Enabled = False
        G3.Enabled = False
        G4.Enabled = False
        G5.Enabled = False
        G6.Enabled = False
        G7.Enabled = False
        G8.Enabled = False
        G9.Enabled = False
        G10.Enabled = False
        ' The same reset DoInit performs, so the form stays consistent even when DoInit throws,
        ' because its exceptions are swallowed.
        currIndex = -1
        sFileName = ""
        _MailFormat.SelectedIndex = 0
        _fMailPropTextRec.SelectedIndex = 0
        _fMailPropTextSent.SelectedIndex = 0
        Try
            DoInit()
        Catch ex As Exception
        End Try
        Try
            ' Only the first command-line argument is used, and only if that file exists; load
            ' errors are ignored and the form stays as initialised.
            If My.Application.CommandLineArgs.Count > 0 Then
                Dim sFN As String = My.Application.CommandLineArgs(0)
                If File.Exists(sFN) Then
                    sFileName = sFN
                    LoadFromFile()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "-- Licensing --"

#Region "Business Variables"
    ''' <summary>
    ''' Locks the tab control and both save buttons, then unlocks them only when the license system
    ''' initialises and its check passes; licOrg then takes the license info, which ConnectDW uses
    ''' to restrict the organization. A failed Init or an exception leaves everything locked with a
    ''' language-dependent status message.
    ''' </summary>
    Private Sub Dls()
        Try
            TabControl1.Enabled = False
            _btnSave.Enabled = False
            _btnSaveAs.Enabled = False
            If myLic.Init(1203, isoLang, False) Then
                ToolStripStatusLicense.Text = myLic.Status
                If myLic.Check Then
                    TabControl1.Enabled = True
                    _btnSave.Enabled = True
                    _btnSaveAs.Enabled = True
                    licOrg = myLic.Info

                End If
            Else
                If isoLang = 1 Then
                    ToolStripStatusLicense.Text = "There is a Problem with the licensing system. Please check your installation"
                Else
                    ToolStripStatusLicense.Text = "Es besteht ein Problem mit dem Lizensierungs System. Bitte überprüfen Sie Ihre Installation"
                End If
            End If
        Catch ex As Exception
            If isoLang = 1 Then
                ToolStripStatusLicense.Text = "There is a Problem with the licensing system. Please check your installation"
            Else
                ToolStripStatusLicense.Text = "Es besteht ein Problem mit dem Lizensierungs System. Bitte überprüfen Sie Ihre Installation"
            End If
        End Try
    End Sub
#End Region

#End Region

End Class
