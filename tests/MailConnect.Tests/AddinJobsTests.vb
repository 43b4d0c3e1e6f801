''' <summary>
''' The add-in's remaining jobs as Outlook and Add-in Express drive them: Open, the monitored
''' folders, store on send, the configuration mail, the settings page and the updates. The licence
''' stays refused, so each test loads the configurations itself where a licensed start would.
''' </summary>
Public Class AddinJobsTests
    Implements IDisposable

    Private Shared ReadOnly Fields As String() = {"SUBJECT:3:3", "SENDER:6:7", "MAIL_MD5:50:50"}

    ''' <summary>No configuration of an earlier test may watch this test's Outlook.</summary>
    Public Sub New()
        ' xUnit builds a new instance of the class for each test, so this clearing runs before
        ' every test and not only once.
        mMail._myConfigs.Clear()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing False makes the delete quiet when the key is missing. The settings page and
        ' configuration mail tests write this key, and the sent-mail test turns storeOnSend on;
        ' both would otherwise carry over into the next test.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\MailConnect", False)
        mMail._myConfigs.Clear()
        mMail.storeOnSend = False
    End Sub

    ''' <summary>Runs the action while message boxes are answered and answer sees every other window.</summary>
    Private Shared Sub Handling(host As Host, answer As Action(Of Form), action As Action)
        ' Tick with a parameterless handler makes this the Windows Forms timer. It fires on the
        ' message loop, so it also fires while a modal dialog pumps messages inside host.Answering
        ' and can answer that dialog every 100 ms.
        Using t As New Timer With {.Interval = 100}
            ' OpenForms is copied with ToList first because answer may close a form, which would
            ' change the collection while it is being walked.
            AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form)().ToList().ForEach(answer)
            t.Start()
            host.Answering(action)
        End Using
    End Sub

    ''' <summary>The ribbon's list as a licensed start fills it.</summary>
    Private Shared Sub Choose(ribbon As AddinExpress.MSO.ADXRibbonDropDown, ParamArray configs As String())
        ribbon.Items.Clear()
        ' The order of the captions is the order of the indexes that SelectedItemIndex takes
        ' later; for example, "ByDocId" is index 1 in the first test.
        ribbon.Items.AddRange(configs.Select(Function(c) New AddinExpress.MSO.ADXRibbonItem With {.Caption = c}))
    End Sub

    <Fact>
    Public Sub OpenShowsTheStoredDocumentOfTheSelectedMail()
        Dim host As New Host()
        host.Config("ByHash", Fields)
        host.Config("ByDocId", {"SUBJECT:3:3"})
        host.Config("Basket", Fields, "WEBBASKET=b_6c4e2f3a-1d2b-4c5e-8f70-000000000003")
        Dim addin = host.Start()
        Dim byHash = host.Mail("Order", "First.")
        Dim byDocId = host.Mail("Invoice", "Second.")
        Dim inBasket = host.Mail("Offer", "Third.")
        ' Each mail is stored with its own configuration, and the ByHash document is the first one
        ' the host holds, which Documents()(0) relies on below.
        host.Store("ByHash", byHash)
        host.Store("ByDocId", byDocId)
        host.Store("Basket", inBasket)
        ' Behind the check: the list and the buttons as a licensed start leaves them.
        Choose(addin.AdxRibbonDropDown1, "ByHash", "ByDocId", "Basket")
        ' The refused licence leaves these buttons disabled, so the test enables them as a
        ' licensed start would.
        addin.AdxCommandBarButton2.Enabled = True
        addin.AdxRibbonButton2.Enabled = True
        Dim temp = IO.Path.Combine(IO.Path.GetTempPath(), "MailConnect")
        ' Makes the mail the only selection and selects the configuration by index. It empties the
        ' temp folder so that only this open's files are counted, clears the messages and clicks.
        ' It returns paths relative to temp: "/tmp/MailConnect/1/email.msg" minus the folder and
        ' its separator gives "1/email.msg".
        Dim open = Function(mail As Microsoft.Office.Interop.Outlook.MailItem, config As Integer, click As Action) As String()
                       addin.AdxRibbonDropDown1.SelectedItemIndex = config
                       host.App.ActiveExplorer.ClearSelection()
                       host.App.ActiveExplorer.AddToSelection(mail)
                       If IO.Directory.Exists(temp) Then IO.Directory.Delete(temp, True)
                       host.Messages.Clear()
                       host.Answering(click)
                       If Not IO.Directory.Exists(temp) Then Return {}
                       Return IO.Directory.GetFiles(temp, "*", IO.SearchOption.AllDirectories).Select(Function(f) f.Substring(temp.Length + 1)).ToArray()
                   End Function

        Assert.Equal({"1/email.msg"}, open(byHash, 0, AddressOf addin.AdxCommandBarButton2.PerformClick))
        ' The opened file must equal, byte for byte, the stream of the ByHash document's first
        ' section; at most 1 << 20 = 1048576 bytes are read.
        Assert.Equal(IO.File.ReadAllBytes(IO.Path.Combine(temp, "1", "email.msg")), New IO.BinaryReader(host.Documents()(0).Sections(0).GetStreamFromFileDownloadRelation()).ReadBytes(1 << 20))
        ' The subfolder is "2" although temp was deleted after the first open, so the number is
        ' not taken from what lies in the folder.
        Assert.Equal({"2/email.msg"}, open(byDocId, 1, AddressOf addin.AdxRibbonButton2.PerformClick))
        Assert.Empty(host.Messages)
        ' The basket configuration writes nothing and explains why in the one message checked
        ' next.
        Assert.Empty(open(inBasket, 2, AddressOf addin.AdxRibbonButton2.PerformClick))
        Assert.Equal({"The document was stored in a WebBasket and can not be opened directly"}, host.Messages)
        ' A mail never stored has no document ID: the archive lookup reports its error.
        Assert.Empty(open(host.Mail("Hello", "Never stored."), 1, AddressOf addin.AdxRibbonButton2.PerformClick))
        ' Exactly one message is shown, whatever its text.
        Assert.Single(host.Messages)
    End Sub

    <Fact>
    Public Sub MonitoredFoldersAreFiledAtStartOnArrivalAndOnDemand()
        Dim host As New Host()
        host.Config("Orders", Fields, "CONFIGGUID=6c4e2f3a-1d2b-4c5e-8f70-00000000c0f1", "CHECKONSTART=TRUE", "MONITORSUBFOLDERS=TRUE",
                    "MonitoredFolders/FOLDER1=%USEREMAIL%\Inbox\Orders", "MonitoredFolders/FOLDER2=%USEREMAIL%\Inbox\Later")
        Dim addin = host.Start()
        Dim inbox = host.App.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
        Dim orders = inbox.Folders.Add("Orders")
        ' Urgent lies under Orders, which only MONITORSUBFOLDERS=TRUE brings under watch.
        Dim urgent = orders.Folders.Add("Urgent")
        orders.Items.Add(host.Mail("Waiting", "Filed at start."))
        ' The configurations must be loaded before OnStartupComplete, or the start-up check and
        ' the watchers would find no Orders configuration.
        mMail.LoadConfigs()
        ' The start-up check runs under Answering because it raises the missing-folder message
        ' box.
        host.Answering(AddressOf addin.OnStartupComplete)
        Assert.Equal({"The following folder is set to be monitored but does not exist in your Outlook profile:" & vbNewLine & """demo@example.com\Inbox\Later""" & vbNewLine & "Please check your settings"}, host.Messages)

        ' The mail added to Urgent is filed on arrival; the count below shows the Later mail is
        ' not.
        host.Answering(Sub() urgent.Items.Add(host.Mail("Urgent", "Filed on arrival.")))
        ' A folder made after the start has no watcher: the button files it.
        inbox.Folders.Add("Later").Items.Add(host.Mail("Later", "Filed on demand."))
        ' Two documents are held: the mail filed at start and the one filed on arrival.
        Assert.Equal(2, host.Documents().Count)
        ' The button is found by its Tag; Single fails the test if none or several buttons carry
        ' it.
        Dim button = addin.MailConnectCommandBar.Controls.OfType(Of AddinExpress.MSO.ADXCommandBarButton)().Single(Function(b) b.Tag = 9999)
        Assert.Equal("Monitored folders", button.Caption)
        host.Answering(AddressOf button.PerformClick)
        ' The subjects come back in filing order: start, arrival, then the button.
        Assert.Equal({"Waiting", "Urgent", "Later"}, host.Documents().Select(Function(d) Host.Value(d, "SUBJECT")))
        ' An item that is no mail is not filed, and the wait cursor goes all the same.
        host.Answering(Sub() urgent.Items.Add(New Microsoft.Office.Interop.Outlook.ContactItem()))
        ' The cursor must be reset even though the contact is skipped.
        Assert.False(Application.UseWaitCursor)
    End Sub

    <Fact>
    Public Sub SentMailsAreFiledWithTheChosenConfigurationAndInternalOnesSkipped()
        Dim host As New Host()
        ' Both configurations file on send and skip internal mail; the fixed COMPANY value tells
        ' which one filed a document.
        host.Config("Sent", Fields.Concat({"COMPANY:0:0:Sent"}).ToArray(), "STOREONSEND=TRUE", "SKIPINTERNAL=TRUE")
        host.Config("Projects", Fields.Concat({"COMPANY:0:0:Projects"}).ToArray(), "STOREONSEND=TRUE", "SKIPINTERNAL=TRUE")
        Dim addin = host.Start()
        mMail.LoadConfigs()
        ' The list is filled before the start so that the selection dialog can offer both names.
        Choose(addin.AdxRibbonDropDown1, "Sent", "Projects")
        host.Answering(AddressOf addin.OnStartupComplete)
        Dim sent = host.App.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderSentMail)
        Dim asked As New List(Of String)
        Dim send = Sub(recipient As String)
                       Dim message As New MimeKit.MimeMessage()
                       message.From.Add(New MimeKit.MailboxAddress("Demo User", "demo@example.com"))
                       message.To.Add(New MimeKit.MailboxAddress("", recipient))
                       message.Subject = "To " & recipient
                       message.Body = New MimeKit.TextPart("plain") With {.Text = "Sent."}
                       Dim file = IO.Path.Combine(host.Folder, Guid.NewGuid().ToString("N") & ".eml")
                       message.WriteTo(file)
                       Handling(host, Sub(f)
                                          ' The timer ticks again while the dialog is still open,
                                          ' so a form that already has a result is left alone, and
                                          ' any other form is ignored.
                                          If TypeOf f IsNot fSelect OrElse f.DialogResult <> DialogResult.None Then Return
                                          Dim choice = DirectCast(f, fSelect).cbxConfig
                                          asked.AddRange(choice.Items.Cast(Of String)())
                                          choice.SelectedItem = "Projects"
                                          f.DialogResult = DialogResult.OK
                                      End Sub, Sub() sent.Items.Add(Microsoft.Office.Interop.Outlook.MailItem.FromEml(file)))
                   End Sub

        send("buyer@customer.example")
        ' The recipient shares the sender's domain, example.com, so this mail is internal.
        send("colleague@example.com")
        ' Two names mean the dialog was shown once: only for the external mail. The internal one
        ' is skipped before anyone is asked.
        Assert.Equal({"Projects", "Sent"}, asked.OrderBy(Function(c) c))
        Assert.Equal({"To buyer@customer.example"}, host.Documents().Select(Function(d) Host.Value(d, "SUBJECT")))
        ' The stored document carries the field values of the configuration picked in the dialog,
        ' not those of the first one.
        Assert.Equal("Projects", Host.Value(host.Documents()(0), "COMPANY"))
        Assert.Empty(host.Messages)
    End Sub

    <Fact>
    Public Sub AConfigurationMailIsImportedIntoTheRegistryAndDeleted()
        Dim host As New Host()
        Dim share = IO.Path.Combine(host.Folder, "share")
        IO.Directory.CreateDirectory(share)
        ' The add-in keeps paths with backslashes and a trailing backslash, so the expected
        ' registry values are given that form.
        share = share.Replace("/", "\") & "\"
        ' The second line of each body carries the uppercase domain of the user's address through
        ' QuickEncrypt, the form the add-in checks a configuration mail against.
        Dim key = vbNewLine & mCrypt.QuickEncrypt("EXAMPLE.COM")
        Const Subject As String = "MailConnect Configuration Mail"
        Dim mails = {host.Mail(Subject, "ConfigPath=" & share & key), host.Mail(Subject, "UpdatePath=" & share & key),
                     host.Mail(Subject, "GAPIPath=" & share & key), host.Mail(Subject, "LICENSE=ABCDE-FGHIJ-KLMNO")}
        ' The subject differs, so this mail must be left alone even though its body holds a
        ' setting.
        Dim other = host.Mail("Hello", "ConfigPath=\\elsewhere\")

        host.Answering(Sub() host.Start())

        Using reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect")
            ' AutoUpdate becomes "TRUE" although no mail names it, and GAPIPath is written as
            ' well.
            Assert.Equal({share, share, "TRUE", share}, {"ConfigPath", "UpdatePath", "AutoUpdate", "GAPIPath"}.Select(Function(n) reg.GetValue(n)))
        End Using
        ' The new paths take effect in memory at once as well as in the registry.
        Assert.Equal(share, mMail._gapiPath)
        Assert.Equal(share, mMail.myUpdateController.UpdateLocation)
        ' A Parent of Nothing means the mail was deleted from its folder; the refused licence mail
        ' is deleted too.
        Assert.All(mails, Sub(m) Assert.Null(m.Parent))
        Assert.NotNull(other.Parent)
        ' The licence came without the domain key: the user is asked, and SecuLib refuses it silently.
        Assert.Equal({"New settings for MailConnect were received. Please resart Outlook.",
                      "You have received a configuration Message for MailConnect from anna@customer.example" & vbNewLine &
                      "The Message does not contain a valid authentication key authenticating the sender." & vbNewLine &
                      "Do you want to accept the settings from anna@customer.example"}, host.Messages)

        ' Without a domain in the user's own address no key can match: the user is asked, and No keeps the settings.
        Dim noDomain As New Host(userAddress:="demo") With {.Answer = DialogResult.No}
        Dim unchecked = noDomain.Mail(Subject, "ConfigPath=" & share & key)
        noDomain.Answering(Sub() noDomain.Start())
        Assert.Single(noDomain.Messages)
        ' Answering No keeps the mail in its folder.
        Assert.NotNull(unchecked.Parent)
    End Sub

    <Fact>
    Public Sub TheSettingsPageShowsAndSavesTheSettings()
        ' The page shows the German trial text at language index 0 and the English one after
        ' switching to index 1.
        Dim host As New Host(language:="0")
        Dim updates = IO.Path.Combine(host.Folder, "updates") & "/"
        IO.Directory.CreateDirectory(updates)
        ' A version.txt of "99.0" makes the update check find a newer version.
        IO.File.WriteAllText(updates & "version.txt", "99.0")
        Using reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect")
            reg.SetValue("GAPIPath", "/opt/gapi/")
            ' Read as the string "FALSE", it shows on the page as an unchecked box ("False").
            reg.SetValue("AutoUpdate", "FALSE")
            reg.SetValue("UpdatePath", updates)
        End Using
        host.Start()
        ' OK accepts both update questions, which leads to the third update message.
        host.Answer = DialogResult.OK
        Dim page As New mySettingsPage()
        Using form As New Form()
            form.Controls.Add(page)
            ' The page is put in a shown form so that its controls are created before they are
            ' read and clicked.
            form.Show()
            Assert.Equal({host.Folder & "/\", "/opt/gapi/", "0", "False", "Ihre Testlizenz ist abgelaufen"},
                         {page._sPathBox.Text, page._txtGAPIPath.Text, CStr(page._Lang.SelectedIndex), CStr(page._chkAutoUpdate.Checked), page.Label5.Text})

            Dim chosen = IO.Path.Combine(host.Folder, "chosen")
            Dim register = 0
            Handling(host, Sub(f)
                               ' Both dialogs are matched by type name; the folder browser is
                               ' answered by setting the path that the page then reads.
                               If f.GetType().Name = "DialogForm" Then
                                   page.FolderBrowserDialog.SelectedPath = chosen
                                   f.DialogResult = DialogResult.OK
                               ElseIf f.GetType().Name = "fRegister" Then
                                   register += 1
                                   f.DialogResult = DialogResult.Cancel
                               End If
                           End Sub,
                           Sub()
                               page._Lang.SelectedIndex = 1
                               page._chkAutoUpdate.Checked = True
                               page._btnSelectFolder.PerformClick()
                               ' The messages expected below come from these clicks in this order:
                               ' two restart notices, then the update offers.
                               page.Button1.PerformClick()
                               page._btnCheckForUpdate.PerformClick()
                               page.Button2.PerformClick()
                           End Sub)
            Using reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect")
                ' The page writes Language as "1" and AutoUpdate as "True", not "TRUE". The chosen
                ' folder gets a trailing backslash and fills both ConfigPath and GAPIPath.
                Assert.Equal({"1", "True", chosen & "\", chosen & "\"}, {"Language", "AutoUpdate", "ConfigPath", "GAPIPath"}.Select(Function(n) reg.GetValue(n)))
            End Using
            Assert.Equal(chosen & "\", mMail._gapiPath)
            Assert.Equal({"Please restart Outlook for your changes to take affect", "Please restart Outlook for your changes to take affect.",
                          "Version 99.0 is available. Download it?", "Download and install version 99.0?", "The update lies at " & updates & "\. Install it from there."}, host.Messages)
            ' Exactly one registration dialog was shown and cancelled.
            Assert.Equal(1, register)
            Assert.Equal("Your trial license has expired", page.Label5.Text)

            ' Four F11 in a row in the path box show the log switch.
            Dim keyDown = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            ' OnKeyDown is protected, so it is called through reflection. The switch is checked
            ' hidden before each press, so it may appear only after the fourth.
            For i = 1 To 4
                Assert.False(page._doLog.Visible)
                keyDown.Invoke(page._sPathBox, {New KeyEventArgs(Keys.F11)})
            Next
            ' It is set to False first, so the assert can only pass if the click set it.
            mMail._dL = False
            page._doLog.PerformClick()
            ' And is used on Booleans here and gives their logical and.
            Assert.True(mMail._dL And page._doLog.Visible And page.Label6.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub StartUpChecksTheUpdateLocationFromTheRegistryAndOffersTheUpdate()
        Dim host As New Host()
        Dim updates = IO.Path.Combine(host.Folder, "updates") & "/"
        IO.Directory.CreateDirectory(updates)
        IO.File.WriteAllText(updates & "version.txt", "99.0")
        Using reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect")
            reg.SetValue("UpdatePath", updates)
            ' Here the update location comes from the registry, not from a configuration mail.
            reg.SetValue("AutoUpdate", "TRUE")
        End Using
        host.Answer = DialogResult.OK
        ' Outlook starts the add-in on its window thread, where the check reports back.
        Dim previous = Threading.SynchronizationContext.Current
        ' The add-in posts the result of its check back through the current context. A Windows
        ' Forms context makes those posts run in the DoEvents loop below; it is restored after the
        ' wait.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        host.Answering(Sub()
                           host.Start()
                           Dim until = Now.AddSeconds(30)
                           ' The loop pumps messages until both update messages have arrived, or
                           ' gives up after 30 seconds. The short sleep keeps the wait from
                           ' spinning.
                           While host.Messages.Count < 2 AndAlso Now < until
                               Application.DoEvents()
                               Threading.Thread.Sleep(10)
                           End While
                       End Sub)
        Threading.SynchronizationContext.SetSynchronizationContext(previous)
        ' The registry path comes back with a trailing backslash appended.
        Assert.Equal(updates & "\", mMail.myUpdateController.UpdateLocation)
        Assert.Equal({"Download and install version 99.0?", "The update lies at " & updates & "\. Install it from there."}, host.Messages)
    End Sub
End Class
