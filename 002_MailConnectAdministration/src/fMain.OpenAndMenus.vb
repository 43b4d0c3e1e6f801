' Loads a settings file into the form's controls and field list, and sends the open, save and
' save-as menu actions through the shared sFileName path. It also handles language switching,
' update checks, licence registration and a few events that link controls. LoadFromFile reads each
' key from a Settings object built on sFileName and calls ConnectDW before applying
' cabinet-related values. It fills myFields and _lvFields in the same step, so their entries stay
' in the same order. The open and save-as handlers clear sFileName before calling LoadFromFile or
' SaveToFile, so LoadFromFile shows its open dialog. The language choice lives in isoLang and is
' saved under the current user's newer registry key if it exists, else the older one; it takes
' effect only after a restart, because the constructor applies it before InitializeComponent.
Imports Kjs.AppLife.Update
Imports Microsoft.Win32
Imports System.IO
Imports CleanCodeControls
Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False when the user cancels the open dialog or ConnectDW fails; on a failed
    ''' connection sFileName is reset to empty, so the next open prompts again. If sFileName is
    ''' already set, the dialog is skipped and that path is read directly.
    ''' </summary>
    Private Function LoadFromFile() As Boolean
        If sFileName = "" Then
            If OpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                sFileName = OpenFileDialog.FileName
            Else
                Return False
            End If
        End If

        ' The title shows only the file name. For C:\cfg\a.mcs, InStrRev finds the last backslash
        ' at position 7 and Mid from 8 yields a.mcs. A path with no backslash gives InStrRev 0 and
        ' the whole string.
        Text = "MailConnect Administration - " & Mid$(sFileName, InStrRev(sFileName, "\") + 1)
        Dim oSetting As New Settings(sFileName)
        _GapiPath.Text = oSetting.GetSetting("GAPIPATH", "General")
        _DWServer.Text = oSetting.GetSetting("SERVER", "General")
        _DWPort.Text = oSetting.GetSetting("PORT", "General")
        _DWOrg.Text = oSetting.GetSetting("ORGANIZATION", "General")
        ' Booleans are stored as text: any value containing TRUE, in any case, counts as checked.
        ' Anything else, including an empty or missing key, leaves the box unchecked.
        _UseWinAuth.Checked = oSetting.GetSetting("WINDOWSAUTH", "General").ToUpper.Contains("TRUE")
        _User.Text = oSetting.GetSetting("USER", "General")
        ' The stored password goes through mCrypt.QuickDecrypt before it reaches the textbox, the
        ' same as each field's SQLCONNECTION value below.
        _Pass.Text = mCrypt.QuickDecrypt(oSetting.GetSetting("PASSWORD", "General"))

        ' Connection settings are read first and the connection is tried before any cabinet,
        ' basket or stamp value is applied. On failure none of the remaining settings are loaded.
        If Not ConnectDW() Then
            sFileName = ""
            Return False
        End If

        _DWFCGUID.Text = oSetting.GetSetting("FILECABINET", "General")
        _DWWBGUID.Text = oSetting.GetSetting("WEBBASKET", "General")
        ' A stored basket GUID turns the basket option on and enables its list; an empty one turns
        ' the option off.
        If _DWWBGUID.Text <> "" Then
            _chkWB.Checked = True
            _DWWB.Enabled = True
        Else
            _chkWB.Checked = False
            _DWWB.Enabled = False
        End If

        Dim sStampName = oSetting.GetSetting("STAMPNAME", "General")

        ' The stamp name is put into _DWSTMPID by text, and the name list is then set to the same
        ' index. The two lists must therefore hold matching entries in the same order.
        If sStampName <> "" Then
            _CBXSTMP.Checked = True
            _DWSTMPID.Text = sStampName
            _DWSTMPNAME.SelectedIndex = _DWSTMPID.SelectedIndex
        End If

        _DWDialogGUID.Text = oSetting.GetSetting("STOREDIALOG", "General")
        ' An empty MAILFORMAT selects the first entry; otherwise the stored text is used as the
        ' index.
        _MailFormat.SelectedIndex = IIf(oSetting.GetSetting("MAILFORMAT", "General") = "", 0, (oSetting.GetSetting("MAILFORMAT", "General")))
        _StoreMail.Checked = oSetting.GetSetting("STOREMAIL", "General").ToUpper.Contains("TRUE")
        _StoreAttachment.Checked = oSetting.GetSetting("STOREATTACHMENT", "General").ToUpper.Contains("TRUE")
        _UseFilter.Checked = oSetting.GetSetting("USEFILTER", "General").ToUpper.Contains("TRUE")
        _AttachmentFilter.Text = oSetting.GetSetting("ATTACHMENTFILTER", "General")
        chkNewMonitor.Checked = oSetting.GetSetting("NEWFOLDERMONITOR", "General").ToUpper.Contains("TRUE")
        _DeleteMail.Checked = oSetting.GetSetting("DELETEMAIL", "General").ToUpper.Contains("TRUE")
        _StripMail.Checked = oSetting.GetSetting("STRIPMAIL", "General").ToUpper.Contains("TRUE")
        _MarkMail.Text = oSetting.GetSetting("MARKMAIL", "General")
        _UseAdressbook.Checked = oSetting.GetSetting("USEADDRESSBOOK", "General").ToUpper.Contains("TRUE")
        _AddressbookPath.Text = oSetting.GetSetting("ADDRESSBOOKPATH", "General")
        _PreviewMail.Checked = oSetting.GetSetting("PREVIEWMAIL", "General").ToUpper.Contains("TRUE")
        _KeepValues.Checked = oSetting.GetSetting("KEEPVALUES", "General").ToUpper.Contains("TRUE")
        _CheckDouble.Checked = oSetting.GetSetting("CHECKDOUBLE", "General").ToUpper.Contains("TRUE")
        _StoreOnSend.Checked = oSetting.GetSetting("STOREONSEND", "General").ToUpper.Contains("TRUE")
        _seperateElements.Checked = oSetting.GetSetting("SEPERATEFILES", "General").ToUpper.Contains("TRUE")
        _OkCloseOnly.Checked = oSetting.GetSetting("OKCLOSEONLY", "General").ToUpper.Contains("TRUE")
        _useWC.Checked = oSetting.GetSetting("USEWEBCLIENT", "General").ToUpper.Contains("TRUE")
        _WebCLientURL.Text = oSetting.GetSetting("WEBCLIENTURL", "General")
        _SkipSilent.Checked = oSetting.GetSetting("SKIPSILENT", "General").ToUpper.Contains("TRUE")
        _SkipInternal.Checked = oSetting.GetSetting("SKIPINTERNAL", "General").ToUpper.Contains("TRUE")
        useSSPI.Checked = oSetting.GetSetting("USESSPI", "General").ToUpper.Contains("TRUE")
        _robotStore.Checked = oSetting.GetSetting("ROBOTSTORE", "General").ToUpper.Contains("TRUE")
        _MailAtEnd.Checked = oSetting.GetSetting("MAILATEND", "General").ToUpper.Contains("TRUE")
        _PreventSelectElements.Checked = oSetting.GetSetting("PREVENTSELECTION", "General").ToUpper.Contains("TRUE")
        chkSubs.Checked = oSetting.GetSetting("MONITORSUBFOLDERS", "General").ToUpper.Contains("TRUE")
        Dim sMINSIZE As String
        sMINSIZE = oSetting.GetSetting("MINATTACHSIZE", "General")
        ' A missing or non-numeric MINATTACHSIZE is ignored, and the control keeps its current
        ' value.
        Try
            minFileSize.Value = CInt(sMINSIZE)
        Catch ex As Exception

        End Try

        ' Monitored folders are read as FOLDER1, FOLDER2 and so on from the MonitoredFolders
        ' section, up to 100 entries. Reading stops at the first empty key, so if FOLDER3 is
        ' missing, FOLDER4 is never read.
        Dim i As Integer = 0
        Dim sMonitorFolders As String
        Do
            sMonitorFolders = ""
            sMonitorFolders = oSetting.GetSetting("FOLDER" & CStr(i + 1), "MonitoredFolders")
            If sMonitorFolders = "" Then
                Exit Do
            Else
                _lvMonitoredFolders.Items.Add(sMonitorFolders)
            End If
            i = i + 1
        Loop While i < 100

        _CheckFoldersOnStart.Checked = oSetting.GetSetting("CHECKONSTART", "General").ToUpper.Contains("TRUE")

        Dim sFieldnames As String()
        ' FIELDS holds field names separated by semicolons; empty segments from a trailing or
        ' doubled semicolon are skipped. Each name, with spaces turned into underscores, selects
        ' its own section: Due Date is read from section myFieldDue_Date.
        sFieldnames = Split(oSetting.GetSetting("FIELDS", "General"), ";")
        Dim sField As String
        For Each sField In sFieldnames
            If sField <> "" Then
                sField = Replace(sField, " ", "_")
                Dim _myField As New DocuWareField
                _myField._FieldName = oSetting.GetSetting("NAME", "myField" & sField)
                _myField._FieldLabel = oSetting.GetSetting("LABEL", "myField" & sField)
                _myField._ValueMailProp = CInt(oSetting.GetSetting("MAILPROPREC", "myField" & sField))
                _myField._ValueMailPropSent = CInt(oSetting.GetSetting("MAILPROPSENT", "myField" & sField))
                _myField._ValueFixed = oSetting.GetSetting("FIXEDVALUE", "myField" & sField)
                _myField._ValueFixedSent = oSetting.GetSetting("FIXEDVALUESENT", "myField" & sField)
                _myField._SQLQuery = oSetting.GetSetting("SQLQUERY", "myField" & sField)
                _myField._SQLConnection = mCrypt.QuickDecrypt(oSetting.GetSetting("SQLCONNECTION", "myField" & sField))
                _myField._SQLType = oSetting.GetSetting("SQLTYPE", "myField" & sField)
                _myField._SQLonEnter = oSetting.GetSetting("SQLONENTER", "myField" & sField).ToUpper.Contains("TRUE")
                _myField._IsOnlySelectList = oSetting.GetSetting("ONLYSELECTLIST", "myField" & sField).ToUpper.Contains("TRUE")
                _myField._IsReadOnly = oSetting.GetSetting("READONLY", "myField" & sField).ToUpper.Contains("TRUE")
                _myField._IsStorageMask = oSetting.GetSetting("STORAGEMASK", "myField" & sField).ToUpper.Contains("TRUE")
                _myField._IsMustBeFilled = oSetting.GetSetting("MUSTBEFILLED", "myField" & sField).ToUpper.Contains("TRUE")
                _myField._IsNotSelektiv = oSetting.GetSetting("NOTSELECTIVE", "myField" & sField).ToUpper.Contains("TRUE")
                _myField._IsDate = oSetting.GetSetting("ISDATE", "myField" & sField).ToUpper.Contains("TRUE")
                _myField._ISKeyword = oSetting.GetSetting("ISKEYWORD", "myField" & sField).ToUpper.Contains("TRUE")
                ' Length and type are optional; if either is missing or non-numeric, the field
                ' keeps its default value.
                Try
                    _myField._fieldLength = CInt(oSetting.GetSetting("LENGTH", "myField" & sField))
                Catch ex As Exception

                End Try
                Try
                    _myField._dwFieldType = CInt(oSetting.GetSetting("DWTYPE", "myField" & sField))
                Catch ex As Exception
                End Try
                _myField._RegEx = oSetting.GetSetting("REGEX", "myField" & sField)
                _myField._RegExError = oSetting.GetSetting("REGEXERROR", "myField" & sField)

                ' The label goes to the list and the whole field object to myFields in the same
                ' step, so positions in _lvFields and myFields correspond.
                _lvFields.Items.Add(_myField._FieldLabel)
                myFields.Add(_myField)
            End If
        Next

        ' ReloadDWFields runs only after myFields is complete; bSaved is then cleared.
        ReloadDWFields("")
        bSaved = False
        Return True
    End Function

    ''' <summary>
    ''' Chooses the save dialog's starting folder: the newer application-data folder if it exists,
    ''' otherwise the older one, which is created when missing. A folder taken from the current file
    ''' overrides both. sFileName is then cleared, so SaveToFile starts without a current path.
    ''' </summary>
    Private Sub _btnSaveAs_Click(sender As Object, e As EventArgs) Handles _btnSaveAs.Click
        If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\") Then
            If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\") Then
                Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\")
            End If
            SaveFileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\"
        Else
            SaveFileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\"

        End If

        If sFileName <> "" Then
            ' Keeps the directory part with its trailing backslash: C:\cfg\a.mcs gives C:\cfg\.
            SaveFileDialog.InitialDirectory = Mid(sFileName, 1, InStrRev(sFileName, "\"))
        End If
        sFileName = ""
        SaveToFile()

    End Sub

    ''' <summary>
    ''' Maps the .mcs extension under HKEY_CLASSES_ROOT to an open command that starts this
    ''' executable with the file path as a quoted argument. Any error while writing these keys is
    ''' swallowed.
    ''' </summary>
    Private Sub AssignFileType()
        Try
            My.Computer.Registry.ClassesRoot.CreateSubKey(".mcs").SetValue("", "MailConnect", RegistryValueKind.String)
            My.Computer.Registry.ClassesRoot.CreateSubKey("MailConnect\shell\open\command").SetValue("", Application.ExecutablePath & " ""%l"" ", RegistryValueKind.String)
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Guards against losing work before opening. Text still in _fLabel means a field is in the
    ''' editor and has not been added back to the list, so the user must confirm. If a cabinet is
    ''' set: Yes saves and aborts the open if saving fails, Cancel aborts, No continues.
    ''' </summary>
    Private Sub ÖffnenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ÖffnenToolStripMenuItem.Click
        Dim iReturn As Windows.Forms.DialogResult
        Dim sText As String = ""

        If _fLabel.Text <> "" Then
            TabControl1.SelectTab(1)
            If isoLang = 1 Then
                sText = "The field """ & _fLabel.Text & """ has not been added to the fieldlist and therefore not saved in your configuration" & vbCrLf &
                    "Do you really want to quit without saving?"
            Else
                sText = "Das Feld """ & _fLabel.Text & """ wurde der Liste von Feldern nicht hinzugefügt und somit nicht gespeichert." & vbCrLf &
                    "Wollen Sie wirklich fortfahren ohne das Feld zu speichern?"
            End If
            If MsgBox(sText, MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        End If

        If _DWFC.Text <> "" Then
            iReturn = MsgBox(IIf(isoLang = 1, "Do you want to save your settings?", "Wollen Sie die Einstellungen speichern?"), MsgBoxStyle.YesNoCancel)
            If iReturn = Windows.Forms.DialogResult.Yes Then
                If Not SaveToFile() Then Exit Sub
            ElseIf iReturn = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If
        ' DoInit runs before the open dialog appears, so whatever it resets stays reset even when
        ' the user cancels the dialog and LoadFromFile returns False.
        DoInit()

        If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\") Then
            If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\") Then
                Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\")
            End If
            OpenFileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\"
        Else
            OpenFileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\"

        End If

        If sFileName <> "" Then
            OpenFileDialog.InitialDirectory = Mid(sFileName, 1, InStrRev(sFileName, "\"))
        End If
        sFileName = ""
        LoadFromFile()
    End Sub

    ''' <summary>
    ''' Unlike save-as, this keeps sFileName, so the current path is still available to SaveToFile;
    ''' only the dialog's starting folder is set.
    ''' </summary>
    Private Sub SpeichernToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles SpeichernToolStripMenuItem1.Click

        If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\") Then
            If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\") Then
                Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\")
            End If
            SaveFileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\"
        Else
            SaveFileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\"

        End If
        SaveToFile()
    End Sub

    ''' <summary>
    ''' Same steps as the save-as button: pick a start folder, prefer the current file's directory,
    ''' clear sFileName, then save.
    ''' </summary>
    Private Sub SpeichernunterToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SpeichernunterToolStripMenuItem.Click
        If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\") Then
            If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\") Then
                Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\")
            End If
            SaveFileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\"
        Else
            SaveFileDialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\"
        End If
        If sFileName <> "" Then
            SaveFileDialog.InitialDirectory = Mid(sFileName, 1, InStrRev(sFileName, "\"))
        End If
        sFileName = ""
        SaveToFile()

    End Sub

    ''' <summary>
    ''' Moves a field back into the editor: GetFieldsFromMem receives the selected label, currIndex
    ''' remembers its position, and the label is removed from the list until it is added again. The
    ''' matching entry in myFields is not removed here.
    ''' </summary>
    Private Sub _lvFields_DoubleClick(sender As Object, e As EventArgs) Handles _lvFields.DoubleClick
        If _lvFields.SelectedItems.Count > 0 Then
            Dim sLabel As String = CStr(_lvFields.SelectedItem)
            GetFieldsFromMem(sLabel)
            currIndex = _lvFields.SelectedIndex
            _lvFields.Items.RemoveAt(_lvFields.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' A confirmed check dialog leads straight to the download dialog, and the update is applied
    ''' only if that dialog is also confirmed.
    ''' </summary>
    Private Sub NachUpdateSuchenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NachUpdateSuchenToolStripMenuItem.Click

        If UpdateController.ShowCheckForUpdateDialog() = Windows.Forms.DialogResult.OK Then DoUpdate()

    End Sub

    Private Sub DoUpdate()
        If UpdateController.ShowDownloadUpdateDialog = Windows.Forms.DialogResult.OK Then
            UpdateController.ApplyUpdate()
        End If
    End Sub

    ''' <summary>
    ''' A True result starts the interactive update flow. Otherwise the status bar reports, in the
    ''' active language, that the software is current.
    ''' </summary>
    Friend Sub gotUpdate(ByVal sender As Object, ByVal e As Kjs.AppLife.Update.Controller.CheckForUpdateCompletedEventArgs) Handles UpdateController.CheckForUpdateCompleted
        Try
            If e.Result Then ' If at least one file is outdated
                UpdateController.UpdateInteractive()
            Else
                If isoLang = 1 Then
                    ToolStripStatusUpdate.Text = "Your software is up to date"
                Else
                    ToolStripStatusUpdate.Text = "Ihre Software ist auf dem neuesten Stand"

                End If
            End If
        Catch ex As Exception ' Occures if no Internet connection etc.
            ' Shows the inner exception's message when there is one, else the exception's own
            ' message.
            ToolStripStatusUpdate.Text = If(ex.InnerException, ex).Message

        End Try

    End Sub

    ''' <summary>
    ''' Writes the menu item's checked state as the text True or False. It goes to the newer
    ''' registry key if that exists, otherwise to the older one, which CreateSubKey creates if
    ''' needed; failures are ignored.
    ''' </summary>
    Private Sub AutomatischNachUpdatesSuchenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AutomatischNachUpdatesSuchenToolStripMenuItem.Click
        Try
            If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False) IsNot Nothing Then
                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect3").SetValue("AutoUpdate", AutomatischNachUpdatesSuchenToolStripMenuItem.Checked.ToString, RegistryValueKind.String)
            Else
                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect").SetValue("AutoUpdate", AutomatischNachUpdatesSuchenToolStripMenuItem.Checked.ToString, RegistryValueKind.String)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Language 0 selects German. It is saved to the registry and only applied after the restart,
    ''' since the UI culture is set in the constructor.
    ''' </summary>
    Private Sub DeutschToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeutschToolStripMenuItem.Click
        ' Hinzufügen des Eintrags.
        DeutschToolStripMenuItem.Checked = True
        EnglischToolStripMenuItem.Checked = False
        isoLang = 0
        Try
            If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False) IsNot Nothing Then
                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect3").SetValue("Language", isoLang.ToString, RegistryValueKind.String)
            Else
                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect").SetValue("Language", isoLang.ToString, RegistryValueKind.String)
            End If
        Catch ex As Exception
        End Try
        RestartApp()
    End Sub

    ''' <summary>
    ''' Language 1 selects English, with the same save and restart steps as the German item.
    ''' </summary>
    Private Sub EnglischToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnglischToolStripMenuItem.Click
        ' Hinzufügen des Eintrags.
        DeutschToolStripMenuItem.Checked = False
        EnglischToolStripMenuItem.Checked = True
        isoLang = 1
        Try
            If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False) IsNot Nothing Then
                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect3").SetValue("Language", isoLang.ToString, RegistryValueKind.String)
            Else
                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect").SetValue("Language", isoLang.ToString, RegistryValueKind.String)
            End If
        Catch ex As Exception
        End Try
        RestartApp()
    End Sub

    ''' <summary>
    ''' Cancel keeps this instance running with the new language already saved, so it applies at the
    ''' next start. On OK, a new process is started from the application directory and End stops
    ''' this one at once, without the form's normal closing events.
    ''' </summary>
    Private Sub RestartApp()
        If isoLang = 1 Then
            If MsgBox("The Administration will be restarted now", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Exit Sub

        Else
            If MsgBox("Die Administration wird nun neu gestartet", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Exit Sub
        End If

        Shell("""" & My.Application.Info.DirectoryPath & "\" & "MailConnectAdministration.exe" & """", AppWinStyle.NormalFocus)
        End
    End Sub

    ''' <summary>
    ''' Fields read from the file, kept in the same order as the labels in _lvFields.
    ''' </summary>
    Dim myFields As New DocuWareFields
    ''' <summary>
    ''' 0 means German and 1 means English. The default comes from the UI culture (DE gives 0,
    ''' anything else 1), and the constructor overwrites it from the registry.
    ''' </summary>
    Public isoLang As Byte = IIf(My.Application.UICulture.TwoLetterISOLanguageName.ToUpper = "DE", 0, 1)
    Dim bAutoUpdate As Boolean = False
    ''' <summary>
    ''' -1 means no list entry is being edited; the field-list double-click sets it.
    ''' </summary>
    Dim currIndex As Integer = -1
    ''' <summary>
    ''' Path of the current settings file; an empty value makes LoadFromFile show the open dialog.
    ''' </summary>
    Public sFileName As String = ""
    Dim bSaved As Boolean = False
    Public bIsBeta As Boolean = False
    Public myLic As SecuLib.cLic = New SecuLib.cLic
    Dim licOrg As String = ""

    ''' <summary>
    ''' The language is resolved and the UI culture changed before InitializeComponent, so any
    ''' culture-dependent resources it loads use that language.
    ''' </summary>
    Public Sub New()

        Dim strLang As String = "en-US"
        Try
            Dim oReg As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False)
            If oReg IsNot Nothing Then
                ' A missing Language value converts to 0, which is German. A non-numeric value
                ' throws, and the culture-based default stays.
                isoLang = CByte(oReg.GetValue("Language"))
            Else
                oReg = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect", False)
                If oReg IsNot Nothing Then isoLang = CByte(oReg.GetValue("Language"))
            End If
        Catch

        End Try

        ' Any value other than 0 or 1 leaves strLang at en-US, while isoLang keeps that value.
        Select Case isoLang
            Case 0
                strLang = "de-DE"
            Case 1
                strLang = "en-US"
        End Select
        ' Writes the resolved language back, so the key holds it for later starts.
        Try
            If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False) IsNot Nothing Then
                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect3").SetValue("Language", isoLang.ToString, RegistryValueKind.String)
            Else
                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect").SetValue("Language", isoLang.ToString, RegistryValueKind.String)
            End If
        Catch ex As Exception
        End Try

        My.Application.ChangeUICulture(strLang)

        ' Wird für den Windows Form-Designer benötigt.
        InitializeComponent()

        ' Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' The URL box and the wizard button are enabled only while the web client option is checked.
    ''' </summary>
    Private Sub _useWC_CheckedChanged(sender As Object, e As EventArgs) Handles _useWC.CheckedChanged
        _WebCLientURL.Enabled = _useWC.Checked
        _btnWCWizzard.Enabled = _useWC.Checked

    End Sub

    Private Sub _btnWCWizzard_Click(sender As Object, e As EventArgs) Handles _btnWCWizzard.Click
        fWC.ShowDialog()
    End Sub

    Private Sub _btnEditConnection_Click(sender As Object, e As EventArgs) Handles _btnEditConnection.Click
        fSQL._txtType.SelectedIndex = _sqlType.SelectedIndex
        If _sqlConnection.Text <> "" Then
            fSQL._txtConnectionString.Text = _sqlConnection.Text
        End If
        If _sqlQuery.Text <> "" Then
            fSQL._txtQuery.Text = _sqlQuery.Text
        End If

        fSQL._dwFields.Items.Clear()

        For Each m As DocuWareField In myFields
            fSQL._dwFields.Items.Add(m._FieldName)
        Next
        fSQL._dwFields.Items.Add("@EmailAddress")
        fSQL._dwFields.Items.Add("@EmailDomain")
        fSQL.ShowDialog()
    End Sub

    ''' <summary>
    ''' A message appears only when checkSQL returns True.
    ''' </summary>
    Private Sub _btnSQLTest_Click(sender As Object, e As EventArgs) Handles _btnSQLTest.Click
        If checkSQL() Then
            If isoLang = 1 Then
                MsgBox("The SQL settings are valid")
            Else
                MsgBox("Die SQL Einstellungen sind korrekt")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves the selected folder into the path textbox for editing and removes it from the list.
    ''' </summary>
    Private Sub _lvMonitoredFolders_DoubleClick(sender As Object, e As EventArgs) Handles _lvMonitoredFolders.DoubleClick
        If _lvMonitoredFolders.SelectedItems.Count > 0 Then
            _txtFolderPath.Text = CStr(_lvMonitoredFolders.SelectedItem)
            _lvMonitoredFolders.Items.RemoveAt(_lvMonitoredFolders.SelectedIndex)
        End If

    End Sub

    Private Sub LizenzverwaltungToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LizenzverwaltungToolStripMenuItem.Click

        myLic.Register("")


        Dls()

    End Sub

    ''' <summary>
    ''' Appends one line to the log file on the desktop, but only when that file already exists;
    ''' creating the file is what turns logging on.
    ''' </summary>
    Friend Sub log(ByVal sText As String)

        Dim sDesktopPath As String = My.Computer.FileSystem.SpecialDirectories.Desktop

        If Not sDesktopPath.EndsWith("\") Then
            sDesktopPath = sDesktopPath & "\"
        End If
        sDesktopPath = sDesktopPath & "mailconnect.log"

        If IO.File.Exists(sDesktopPath) Then
            Dim fs As New IO.FileStream(sDesktopPath, IO.FileMode.Append)

            Dim mywriter As New IO.StreamWriter(fs)

            mywriter.WriteLine(sText)
            mywriter.Close()
            fs.Close()

        End If

    End Sub

    ''' <summary>
    ''' Unchecking clears both basket lists, which stay linked by index through the two handlers
    ''' below.
    ''' </summary>
    Private Sub _chkWB_CheckedChanged(sender As Object, e As EventArgs) Handles _chkWB.CheckedChanged
        _DWWB.Enabled = _chkWB.Checked
        If Not _chkWB.Checked Then
            _DWWB.SelectedIndex = -1
            _DWWBGUID.SelectedIndex = -1

        End If
    End Sub

    ''' <summary>
    ''' Each handler copies its index to the other list. Setting an unchanged index raises no new
    ''' change event, so the pair does not loop.
    ''' </summary>
    Private Sub _DWWB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _DWWB.SelectedIndexChanged
        _DWWBGUID.SelectedIndex = _DWWB.SelectedIndex
    End Sub

    Private Sub _DWWBGUID_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _DWWBGUID.SelectedIndexChanged
        _DWWB.SelectedIndex = _DWWBGUID.SelectedIndex
    End Sub

    ''' <summary>
    ''' Unchecking clears the stamp name and, through the handler below, the ID selection too.
    ''' </summary>
    Private Sub _CBXSTMP_CheckedChanged(sender As Object, e As EventArgs) Handles _CBXSTMP.CheckedChanged
        _DWSTMPNAME.Enabled = _CBXSTMP.Checked
        If Not _CBXSTMP.Checked Then
            _DWSTMPNAME.SelectedIndex = -1
        End If

    End Sub

    ''' <summary>
    ''' Only this direction is linked: selecting an ID does not update the name list, which is why
    ''' LoadFromFile sets the name index itself.
    ''' </summary>
    Private Sub _DWSTMPNAME_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _DWSTMPNAME.SelectedIndexChanged
        _DWSTMPID.SelectedIndex = _DWSTMPNAME.SelectedIndex
    End Sub

    Private Sub chkNewMonitor_CheckedChanged(sender As Object, e As EventArgs) Handles chkNewMonitor.CheckedChanged

    End Sub

    Private Sub chkSubs_CheckedChanged(sender As Object, e As EventArgs) Handles chkSubs.CheckedChanged

    End Sub

    ''' <summary>
    ''' Disposes the designer components when disposing, and always calls the base Dispose, even if
    ''' that step throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
