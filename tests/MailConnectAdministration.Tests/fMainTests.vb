''' <summary>
''' One test for each job of the administration program, run through fMain as its users run it.
''' The licence is refused here, so each test first enables the tabs (Gui.Start).
''' </summary>
Public Class fMainTests

    ''' <summary>
    ''' The file-cabinet id expected in three places: the GUID box after choosing the first cabinet,
    ''' the saved General/FILECABINET setting, and the fc parameter of the web client URL.
    ''' </summary>
    Private Const MailFC = "6c4e2f3a-1d2b-4c5e-8f70-000000000001"

    <Fact>
    Public Sub Start_ShowsStatusAndLanguageAndLoadsTheFileGivenAsArgument()
        ' The first half checks the status bar on a form inside Gui.Run; the second half starts
        ' the program as a separate process, so the two checks share no form or state.
        Gui.Run(Sub()
                    Dim f = Gui.Start()
                    ' The expected text is built from the version of the assembly that holds
                    ' fMain, so this holds for whatever version the build stamps.
                    Assert.Equal("Version " & GetType(fMain).Assembly.GetName().Version.ToString(), f.ToolStripStatusVersion.Text)
                    ' Only non-empty is checked, because the wording depends on the licence state.
                    Assert.NotEqual("", f.ToolStripStatusLicense.Text)
                    Assert.Equal("Automatic updates are disabled", f.ToolStripStatusUpdate.Text)
                    ' A start with no language argument leaves English checked and German
                    ' unchecked; the language test passes "1" explicitly.
                    Assert.True(f.EnglischToolStripMenuItem.Checked)
                    Assert.False(f.DeutschToolStripMenuItem.Checked)
                End Sub)
        ' The program itself, started with a .mcs file: it connects with the file's settings, which
        ' its debug log on the desktop shows.
        Dim childHome = Path.Combine(Gui.Home, "child")
        ' The child's HOME gets its own Desktop folder, so its debug log goes to a file this test
        ' owns rather than to the runner's desktop.
        Directory.CreateDirectory(Path.Combine(childHome, "Desktop"))
        Dim logFile = Path.Combine(childHome, "Desktop", "mailconnect.log")
        ' The empty file is what turns logging on; the debug log test shows nothing is written
        ' while the file is absent.
        File.WriteAllText(logFile, "")
        Dim mcs = Path.Combine(childHome, "start.mcs")
        Dim s As New Settings(mcs)
        s.SaveSetting("SERVER", "localhost")
        s.SaveSetting("USER", "demo")
        ' The password is stored encrypted with QuickEncrypt, the same form the save test finds in
        ' a saved file.
        s.SaveSetting("PASSWORD", mCrypt.QuickEncrypt("demo"))
        ' Both paths are wrapped in quotes so a path with spaces stays one argument;
        ' UseShellExecute must be False for EnvironmentVariables to apply.
        Dim info As New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MailConnectAdministration.exe") & """ """ & mcs & """") With {.UseShellExecute = False}
        ' Mono resolves the desktop folder from HOME, so this sends the child's log to
        ' childHome/Desktop.
        info.EnvironmentVariables("HOME") = childHome
        ' MONO_IOMAP=all lets Mono ignore case and backslash differences in the program's paths.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Diagnostics.Process.Start(info)
            Try
                Dim timeout = Date.Now.AddSeconds(30)
                ' Polls every 200 ms and stops as soon as the log holds the line or 30 seconds
                ' pass, whichever comes first.
                Do Until File.ReadAllText(logFile).Contains("Found fc Mail") OrElse Date.Now > timeout
                    Threading.Thread.Sleep(200)
                Loop
                ' After a timeout this assertion fails and shows the log's contents.
                Assert.Contains("Found fc Mail", File.ReadAllText(logFile))
            Finally
                ' The kill sits in Finally, so a child still running is stopped even when the
                ' assertion fails.
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub LicenceMenu_OpensTheRegistrationAndRefreshesTheStatus()
        Gui.Run(Sub()
                    Dim f = Gui.Start()
                    ' Clearing the label first proves that the text checked afterwards was set
                    ' again after the dialog closed.
                    f.ToolStripStatusLicense.Text = ""
                    ' The queued answer is an action on the next form shown; it closes the
                    ' registration dialog at once, so PerformClick can return.
                    Gui.Answer(New Action(Of Form)(Sub(d) d.Close()))
                    f.LizenzverwaltungToolStripMenuItem.PerformClick()
                    ' Gui.Seen records the opened dialog by its form name, which is why a name is
                    ' compared here.
                    Assert.Equal("fRegister", Gui.Seen.Last())
                    Assert.NotEqual("", f.ToolStripStatusLicense.Text)
                    ' Save stays disabled because the licence is still refused after registration
                    ' closes.
                    Assert.False(f._btnSave.Enabled)
                End Sub)
    End Sub

    <Fact>
    Public Sub Connect_ChecksTheFieldsAndFillsCabinetsAndBaskets()
        Gui.Run(Sub()
                    Dim f = Gui.Start()
                    ' With Windows authentication off, user and password become required, so one
                    ' click flags both empty boxes.
                    f._UseWinAuth.Checked = False
                    f._DWServer.Text = "localhost"
                    f._btnConnect.PerformClick()
                    Assert.NotEqual("", f.ErrorProvider1.GetError(f._User))
                    Assert.NotEqual("", f.ErrorProvider1.GetError(f._Pass))

                    f._User.Text = "demo"
                    f._Pass.Text = "demo"
                    ' Credentials are now filled, so the empty server is the error left to report.
                    f._DWServer.Text = ""
                    f._btnConnect.PerformClick()
                    Assert.NotEqual("", f.ErrorProvider1.GetError(f._DWServer))

                    f._DWServer.Text = "elsewhere"
                    ' Each answer is queued before the click that shows the message box, so the
                    ' box closes with OK and the test goes on.
                    Gui.Answer("OK")
                    f._btnConnect.PerformClick()
                    Assert.Contains("cannot be reached", Gui.Seen.Last())
                    f._DWServer.Text = "localhost"
                    f._Pass.Text = "wrong"
                    Gui.Answer("OK")
                    f._btnConnect.PerformClick()
                    Assert.Contains("wrong password", Gui.Seen.Last())
                    ' A failed login leaves the cabinet list empty.
                    Assert.Empty(f._DWFC.Items)

                    f._Pass.Text = "demo"
                    f._DWOrg.Text = "Sample Org"
                    f._btnConnect.PerformClick()
                    Assert.Equal({"Mail", "Invoices"}, Gui.Items(f._DWFC))
                    ' The basket list starts with the "(Standard WebBasket)" entry ahead of the
                    ' baskets from the server.
                    Assert.Equal({"(Standard WebBasket)", "Mail inbox"}, Gui.Items(f._DWWB))
                    ' Connect disables itself while connected; Disconnect clears the lists and
                    ' enables it again.
                    Assert.False(f._btnConnect.Enabled)

                    f._btnDisconnect.PerformClick()
                    Assert.Empty(f._DWFC.Items)
                    Assert.True(f._btnConnect.Enabled)
                    ' Checking Windows authentication clears the user box, and the next connect
                    ' succeeds without credentials.
                    f._UseWinAuth.Checked = True
                    Assert.Equal("", f._User.Text)
                    f._btnConnect.PerformClick()
                    Assert.Equal({"Mail", "Invoices"}, Gui.Items(f._DWFC))
                End Sub)
    End Sub

    <Fact>
    Public Sub ChoosingCabinetDialogBasketAndStamp_FillsTheLists()
        Gui.Run(Sub()
                    Dim f = Gui.Start()
                    Gui.Connect(f)
                    ' One index change fills the GUID box, the field list, the dialog list, the
                    ' web client dialog's lists and the stamp list.
                    f._DWFC.SelectedIndex = 0
                    Assert.Equal(MailFC, f._DWFCGUID.Text)
                    Assert.Contains("Subject", Gui.Items(f._fDWField))
                    Assert.Equal({"Store mail (default)", "Store mail (short)"}, Gui.Items(f._DWDialog))
                    ' fWC is read through the My.Forms default instance, the same instance that
                    ' fMain fills.
                    Dim wc = Global.MailConnectAdministration.My.MyProject.Forms.fWC
                    Assert.Equal({"", "Mail - Mail list"}, Gui.Items(wc._FC))
                    ' The name list and the id list are parallel: both start with an empty entry,
                    ' and each name sits at the same index as its id.
                    Assert.Equal({"", "6c4e2f3a-1d2b-4c5e-8f70-000000000301"}, Gui.Items(wc._FCID))
                    Assert.Equal({"Filed"}, Gui.Items(f._DWSTMPNAME))
                    ' The stamp checkbox is enabled once the chosen cabinet offers a stamp.
                    Assert.True(f._CBXSTMP.Enabled)

                    ' G9 stays disabled until a dialog is chosen; choosing index 1 sets the dialog
                    ' GUID and enables it.
                    Assert.False(f.G9.Enabled)
                    f._DWDialog.SelectedIndex = 1
                    Assert.Equal("6c4e2f3a-1d2b-4c5e-8f70-000000000102", f._DWDialogGUID.Text)
                    Assert.True(f.G9.Enabled)

                    ' The basket checkbox is turned on before a basket is chosen; the basket's id
                    ' is shown with a "b_" prefix.
                    f._chkWB.Checked = True
                    f._DWWB.SelectedIndex = 1
                    Assert.Equal("b_6c4e2f3a-1d2b-4c5e-8f70-000000000003", f._DWWBGUID.Text)
                    f._CBXSTMP.Checked = True
                    f._DWSTMPNAME.SelectedIndex = 0
                    ' The stamp id is shown as "FILED" for the display name "Filed".
                    Assert.Equal("FILED", f._DWSTMPID.Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub FieldMapping_ValidatesAddsEditsRemovesAndMoves()
        Gui.Run(Sub()
                    Dim f = Gui.Start()
                    Gui.Connect(f)
                    f._DWFC.SelectedIndex = 0
                    f._DWDialog.SelectedIndex = 0
                    f.TabControl1.SelectedTab = f.TabPage4
                    Dim errorOf = Function(c As Control) f.ErrorProvider1.GetError(c)

                    ' Each click reports the first check that fails, in this order: name, field,
                    ' SQL type, special characters. The test fixes one check at a time to reach
                    ' the next.
                    f._btnFieldAdd.PerformClick()
                    Assert.Contains("name", errorOf(f._fLabel))
                    f._fLabel.Text = "Anything"
                    f._btnFieldAdd.PerformClick()
                    Assert.Contains("DocuWare field", errorOf(f._fDWField))
                    ' Choosing a field copies its name into the label box, replacing "Anything".
                    f._fDWField.SelectedItem = "Subject"
                    Assert.Equal("Subject", f._fLabel.Text)
                    f._fInStoreMask.Checked = True
                    ' Use SQL checked without an SQL type chosen is refused.
                    f._fUseSQL.Checked = True
                    f._btnFieldAdd.PerformClick()
                    Assert.Contains("SQL type", errorOf(f._fUseSQL))
                    f._fUseSQL.Checked = False
                    ' A hyphen counts as a special character in a label.
                    f._fLabel.Text = "Sub-ject"
                    f._btnFieldAdd.PerformClick()
                    Assert.Contains("Special characters", errorOf(f._fLabel))

                    ' The received and sent property lists move together, text and code.
                    f._fLabel.Text = "Subject"
                    ' One selection in the received text list moves the sent text list and the
                    ' received value list to index 3 as well.
                    f._fMailPropTextRec.SelectedIndex = 3
                    Assert.Equal({3, 3}, {f._fMailPropTextSent.SelectedIndex, f._fMailPropValRec.SelectedIndex})
                    Assert.Equal("3", f._fMailPropValSent.Text)
                    ' Changing only the sent list moves only its value. Index 14 gives "50", so
                    ' the code comes from the value list, not from the index.
                    f._fMailPropTextSent.SelectedIndex = 14
                    Assert.Equal("50", f._fMailPropValSent.Text)
                    ' A successful add empties the editor, leaving the label blank.
                    f._btnFieldAdd.PerformClick()
                    Assert.Equal({"Subject"}, Gui.Items(f._lvFields))
                    Assert.Equal("", f._fLabel.Text)

                    f._fDWField.SelectedItem = "Sender"
                    ' The duplicate check ignores case, so "SUBJECT" clashes with "Subject".
                    f._fLabel.Text = "SUBJECT"
                    f._btnFieldAdd.PerformClick()
                    Assert.Contains("already exists", errorOf(f._fLabel))
                    f._fLabel.Text = "Sender"
                    f._btnFieldAdd.PerformClick()
                    Assert.Equal({"Subject", "Sender"}, Gui.Items(f._lvFields))

                    f._lvFields.SelectedIndex = 1
                    ' Up swaps the selected item with the one above it. Down then restores the
                    ' order, which shows that the selection follows the moved item.
                    f._btnUp.PerformClick()
                    Assert.Equal({"Sender", "Subject"}, Gui.Items(f._lvFields))
                    f._btnDown.PerformClick()
                    Assert.Equal({"Subject", "Sender"}, Gui.Items(f._lvFields))

                    ' A double-click takes the field back into the editor, with its settings.
                    f._lvFields.SelectedIndex = 0
                    ' OnDoubleClick is protected, so reflection with NonPublic and Instance raises
                    ' the same DoubleClick a mouse would.
                    GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f._lvFields, {EventArgs.Empty})
                    Assert.Equal("Subject", f._fLabel.Text)
                    Assert.Equal("3", f._fMailPropValRec.Text)
                    Assert.Equal("50", f._fMailPropValSent.Text)
                    Assert.True(f._fInStoreMask.Checked)
                    ' The edited field leaves the list while it is in the editor. Adding it back
                    ' puts it at its former index 0, not at the end.
                    Assert.Equal({"Sender"}, Gui.Items(f._lvFields))
                    f._btnFieldAdd.PerformClick()
                    Assert.Equal({"Subject", "Sender"}, Gui.Items(f._lvFields))

                    f._lvFields.SelectedIndex = 1
                    ' Remove also loads the removed field into the editor, as a double-click does.
                    f._btnFieldRemove.PerformClick()
                    Assert.Equal("Sender", f._fLabel.Text)
                    Assert.Equal({"Subject"}, Gui.Items(f._lvFields))
                End Sub)
    End Sub

    <Fact>
    Public Sub MonitoredFolders_AddDeleteAndEdit()
        Gui.Run(Sub()
                    Dim f = Gui.Start()
                    Gui.Connect(f)
                    f._DWFC.SelectedIndex = 0
                    f._DWDialog.SelectedIndex = 0
                    f.TabControl1.SelectedTab = f.TabPage3
                    f._txtFolderPath.Text = "Inbox\Orders"
                    ' A relative path such as Inbox\Orders is refused, and nothing is added.
                    f._btnAddFolder.PerformClick()
                    Assert.NotEqual("", f.ErrorProvider1.GetError(f._txtFolderPath))
                    Assert.Empty(f._lvMonitoredFolders.Items)
                    For Each folder In {"\\Mailbox\Inbox\Orders\\", "%Inbox%\Offers", "\\Public\Support"}
                        f._txtFolderPath.Text = folder
                        f._btnAddFolder.PerformClick()
                    Next
                    ' Trailing backslashes are trimmed, so "\\Mailbox\Inbox\Orders\\" is stored
                    ' without them, while "%Inbox%" forms pass unchanged.
                    Assert.Equal({"\\Mailbox\Inbox\Orders", "%Inbox%\Offers", "\\Public\Support"}, Gui.Items(f._lvMonitoredFolders))
                    Assert.Equal("", f._txtFolderPath.Text)

                    f._lvMonitoredFolders.SelectedIndex = 1
                    f._btnDeleteMonitored.PerformClick()
                    Assert.Equal({"\\Mailbox\Inbox\Orders", "\\Public\Support"}, Gui.Items(f._lvMonitoredFolders))
                    f._lvMonitoredFolders.SelectedIndex = 1
                    ' As with fields, a double-click moves the entry back into the text box and
                    ' out of the list.
                    GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f._lvMonitoredFolders, {EventArgs.Empty})
                    Assert.Equal("\\Public\Support", f._txtFolderPath.Text)
                    Assert.Equal({"\\Mailbox\Inbox\Orders"}, Gui.Items(f._lvMonitoredFolders))
                    f._btnDeleteAllMonitored.PerformClick()
                    Assert.Empty(f._lvMonitoredFolders.Items)
                End Sub)
    End Sub

    <Fact>
    Public Sub SaveOpenNewAndClose_WriteAndRestoreTheConfiguration()
        Gui.Run(Sub()
                    Dim f = Gui.Start()
                    ' Save starts disabled under the refused licence, so it is enabled directly to
                    ' reach the save path.
                    f._btnSave.Enabled = True
                    Dim first = Path.Combine(Gui.Home, "first.mcs")
                    Dim second = Path.Combine(Gui.Home, "second.mcs")
                    f.sFileName = first
                    ' Each call is a fresh save attempt, so the test can walk through the refusals
                    ' in order: cabinet, dialog, fields, web client, basket, then the store
                    ' options.
                    Dim errorAfterSave = Function(c As Control)
                                             f._btnSave.PerformClick()
                                             Return f.ErrorProvider1.GetError(c)
                                         End Function
                    Assert.NotEqual("", errorAfterSave(f._DWFC))
                    Gui.Connect(f)
                    f._DWFC.SelectedIndex = 0
                    Assert.NotEqual("", errorAfterSave(f._DWDialog))
                    f._DWDialog.SelectedIndex = 0
                    Assert.NotEqual("", errorAfterSave(f._lvFields))
                    f._fDWField.SelectedItem = "Subject"
                    f._fMailPropTextRec.SelectedIndex = 3
                    f._btnFieldAdd.PerformClick()
                    ' The label replaces the field's name, and the saved FIELDS list uses labels:
                    ' "Subject;Customer".
                    f._fDWField.SelectedItem = "Customer No."
                    f._fLabel.Text = "Customer"
                    f._btnFieldAdd.PerformClick()
                    f._useWC.Checked = True
                    ' Turning on the web client with nothing else set for it blocks the save.
                    Assert.NotEqual("", errorAfterSave(f._useWC))
                    f._useWC.Checked = False
                    f._chkWB.Checked = True
                    Assert.NotEqual("", errorAfterSave(f._DWWB))
                    f._DWWB.SelectedIndex = 1
                    f._CBXSTMP.Checked = True
                    f._DWSTMPNAME.SelectedIndex = 0
                    ' With basket and stamp now valid, the remaining error sits on
                    ' _StoreAttachment until StoreMail is checked.
                    Assert.NotEqual("", errorAfterSave(f._StoreAttachment))
                    ' No refused attempt has written the file.
                    Assert.False(File.Exists(first))

                    f._StoreMail.Checked = True
                    f._MailFormat.SelectedIndex = 2
                    ' Adding to Items directly skips the path checks of the add button.
                    f._lvMonitoredFolders.Items.Add("\\Mailbox\Inbox")
                    Gui.Answer("OK")
                    f._btnSave.PerformClick()
                    Assert.Equal("The settings were saved successfully", Gui.Seen.Last())
                    ' The file is XML whose setting elements carry name and value attributes. Each
                    ' element is keyed as parent element name, a slash, then name, for example
                    ' "General/PASSWORD". ToDictionary throws if a key appears twice.
                    Dim readSaved = Function() XDocument.Load(first).Descendants("setting").ToDictionary(Function(x) x.Parent.Name.LocalName & "/" & x.@name, Function(x) x.@value)
                    Dim saved = readSaved()
                    ' The password is saved encrypted, and opening the file turns it back into
                    ' "demo".
                    Assert.Equal(mCrypt.QuickEncrypt("demo"), saved("General/PASSWORD"))
                    Assert.NotEqual("demo", saved("General/PASSWORD"))
                    Assert.Equal(MailFC, saved("General/FILECABINET"))
                    Assert.Equal("Subject;Customer", saved("General/FIELDS"))
                    ' Each field gets its own section, named myField followed by its label.
                    Assert.Equal("3", saved("myFieldSubject/MAILPROPREC"))
                    ' The key that the add-in's LoadConfigs reads.
                    Assert.Equal("1", saved("General/LANGUAGE"))
                    ' Monitored folders are numbered from 1.
                    Assert.Equal("\\Mailbox\Inbox", saved("MonitoredFolders/FOLDER1"))

                    ' The first answer picks the second path in the save dialog; "OK" closes the
                    ' success message.
                    Gui.Answer(Gui.ChooseFile(f.SaveFileDialog, second), "OK")
                    f.SpeichernunterToolStripMenuItem.PerformClick()
                    Assert.True(File.Exists(second))
                    ' After Save As, sFileName points to the new file.
                    Assert.Equal(second, f.sFileName)

                    f.NeuToolStripMenuItem.PerformClick()
                    Assert.Empty(f._DWFC.Items)
                    Assert.Empty(f._lvFields.Items)

                    Gui.Answer(Gui.ChooseFile(f.OpenFileDialog, first))
                    ' Opening restores every list and combo, with each stored id shown again as
                    ' its display text.
                    f.ÖffnenToolStripMenuItem.PerformClick()
                    Assert.Equal(first, f.sFileName)
                    Assert.Equal("demo", f._Pass.Text)
                    Assert.Equal("Mail", f._DWFC.Text)
                    Assert.Equal("Store mail (default)", f._DWDialog.Text)
                    Assert.Equal("Mail inbox", f._DWWB.Text)
                    Assert.Equal("Filed", f._DWSTMPNAME.Text)
                    Assert.Equal(2, f._MailFormat.SelectedIndex)
                    Assert.True(f._StoreMail.Checked)
                    Assert.Equal({"Subject", "Customer"}, Gui.Items(f._lvFields))
                    Assert.Equal({"\\Mailbox\Inbox"}, Gui.Items(f._lvMonitoredFolders))

                    ' Unsaved changes: closing asks first, and Cancel keeps the window open.
                    Gui.Answer("Cancel")
                    f.Close()
                    Assert.Equal("Do you want to save your settings?", Gui.Seen.Last())
                    Assert.True(f.Visible)

                    ' Saved again, the opened file keeps the field's mask.
                    Gui.Answer("OK")
                    ' The test never sets the regex values; they come with the "Customer No."
                    ' field and survive the open and the second save.
                    f._btnSave.PerformClick()
                    saved = readSaved()
                    Assert.Equal("^[0-9]{1,6}$", saved("myFieldCustomer/REGEX"))
                    Assert.Equal("Enter up to six digits.", saved("myFieldCustomer/REGEXERROR"))
                End Sub)
    End Sub

    <Fact>
    Public Sub WebClientWizard_WritesTheUrlForTheChosenInfoDialog()
        Gui.Run(Sub()
                    Dim f = Gui.Start()
                    Gui.Connect(f)
                    f._DWFC.SelectedIndex = 0
                    f._DWDialog.SelectedIndex = 0
                    f.TabControl1.SelectedTab = f.TabPage2
                    f._useWC.Checked = True
                    ' The action runs on the fWC dialog, picks entry 1 and confirms with OK.
                    Gui.Answer(New Action(Of Form)(Sub(d)
                                                       Dim wc = DirectCast(d, fWC)
                                                       wc._FC.SelectedIndex = 1
                                                       wc._btnOK.PerformClick()
                                                   End Sub))
                    f._btnWCWizzard.PerformClick()
                    ' The URL joins the connected server, the cabinet GUID as fc, the id at index
                    ' 1 of _FCID as dlg, and p=RLV.
                    Assert.Equal("http://localhost/DocuWare/Platform/WebClient/Integration?fc=" & MailFC & "&dlg=6c4e2f3a-1d2b-4c5e-8f70-000000000301&p=RLV", f._WebCLientURL.Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub LanguageMenu_StoresTheChoiceAndOffersTheRestart()
        Gui.Run(Sub()
                    ' Start("1") opens in English. Choosing German stores "0" under
                    ' HKCU\SOFTWARE\MailConnect and asks, in German, to restart. Cancel declines
                    ' the restart, yet the choice stays stored and the checkmarks swap.
                    Dim f = Gui.Start("1")
                    Gui.Answer("Cancel")
                    f.DeutschToolStripMenuItem.PerformClick()
                    Assert.Equal("Die Administration wird nun neu gestartet", Gui.Seen.Last())
                    Assert.Equal("0", Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect").GetValue("Language"))
                    Assert.True(f.DeutschToolStripMenuItem.Checked)
                    Assert.False(f.EnglischToolStripMenuItem.Checked)
                    Gui.Answer("Cancel")
                    f.EnglischToolStripMenuItem.PerformClick()
                    Assert.Equal("The Administration will be restarted now", Gui.Seen.Last())
                    Assert.Equal("1", Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect").GetValue("Language"))
                End Sub)
    End Sub

    <Fact>
    Public Sub Updates_CheckNowToggleAndStatus()
        Gui.Run(Sub()
                    Dim f = Gui.Start()
                    ' Each click flips the setting and stores it as the string "True" or "False".
                    f.AutomatischNachUpdatesSuchenToolStripMenuItem.PerformClick()
                    Assert.Equal("True", Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect").GetValue("AutoUpdate"))
                    f.AutomatischNachUpdatesSuchenToolStripMenuItem.PerformClick()
                    Assert.Equal("False", Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect").GetValue("AutoUpdate"))

                    ' The folder path ends with a separator so that "version.txt" can be appended
                    ' directly.
                    Dim updates = Directory.CreateDirectory(Path.Combine(Gui.Home, "updates")).FullName & "/"
                    File.WriteAllText(updates & "version.txt", "99.0")
                    ' UpdateController is a non-public property, read by reflection and pointed at
                    ' the local folder.
                    Dim controller = CType(f.GetType().GetProperty("UpdateController", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), Kjs.AppLife.Update.Controller.UpdateController)
                    controller.UpdateLocation = updates
                    ' OK accepts the download offer, and Cancel declines the install confirmation,
                    ' so nothing is installed.
                    Gui.Answer("OK", "Cancel")
                    f.NachUpdateSuchenToolStripMenuItem.PerformClick()
                    Assert.Equal({"Version 99.0 is available. Download it?", "Download and install version 99.0?"}, Gui.Seen.Skip(Gui.Seen.Count - 2))

                    File.WriteAllText(updates & "version.txt", "0.1")
                    ' The status label changes later, after the asynchronous check, so Gui.Pump
                    ' runs the message loop until its text changes.
                    controller.CheckForUpdateAsync()
                    Gui.Pump(Function() f.ToolStripStatusUpdate.Text <> "Automatic updates are disabled")
                    Assert.Equal("Your software is up to date", f.ToolStripStatusUpdate.Text)
                    File.Delete(updates & "version.txt")
                    ' With version.txt gone, the status shows an error that names the file.
                    controller.CheckForUpdateAsync()
                    Gui.Pump(Function() f.ToolStripStatusUpdate.Text <> "Your software is up to date")
                    Assert.Contains("version.txt", f.ToolStripStatusUpdate.Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub DebugLog_IsWrittenOnlyWhenTheFileExists()
        ' The log lies on the desktop of the account running the tests; a log already there is
        ' put back afterwards.
        Dim logFile = Path.Combine(FileIO.SpecialDirectories.Desktop, "mailconnect.log")
        ' Records whether the desktop existed, so that only a desktop made by this test is
        ' deleted.
        Dim madeDesktop = Not Directory.Exists(FileIO.SpecialDirectories.Desktop)
        ' Nothing means no log existed. An existing empty log reads as "" and is written back as
        ' such.
        Dim before = If(File.Exists(logFile), File.ReadAllText(logFile), Nothing)
        Try
            ' File.Delete does not throw when the file is absent.
            File.Delete(logFile)
            Gui.Run(Sub()
                        Dim f = Gui.Start()
                        Gui.Connect(f)
                        Assert.False(File.Exists(logFile))
                        f._btnDisconnect.PerformClick()
                        Directory.CreateDirectory(FileIO.SpecialDirectories.Desktop)
                        ' Creating the file turns logging on, so the next connect writes the
                        ' cabinets it finds.
                        File.WriteAllText(logFile, "")
                        Gui.Connect(f)
                        Assert.Contains("Found fc Invoices", File.ReadAllText(logFile))
                    End Sub)
        Finally
            If before Is Nothing Then File.Delete(logFile) Else File.WriteAllText(logFile, before)
            If madeDesktop Then Directory.Delete(FileIO.SpecialDirectories.Desktop)
        End Try
    End Sub
End Class
