''' <summary>
''' The storage mask as ProcessMail opens it for a configuration with storage-mask fields. A timer on
''' the mask's message loop hands each mask and keyword list to the test once it shows, and the test
''' answers it as the user would.
''' </summary>
Public Class fMailTests
   Implements IDisposable

   ''' <summary>
   ''' The database of the SQL lookup test; it goes through mCrypt.QuickEncrypt before it is put
   ''' into a field's SQLCONNECTION setting, so the mask has to decrypt it to connect.
   ''' </summary>
   Private Const Conn As String = "Server=127.0.0.1;Database=mctest;Uid=mctest;Pwd=mctest;"

   ''' <summary>
   ''' xUnit disposes the class after each test, so each test starts without the program's registry
   ''' settings. The False argument keeps a test that wrote no key from failing here.
   ''' limitResultList is shared module state, so it is put back to 1000 for the next test.
   ''' </summary>
   Public Sub Dispose() Implements IDisposable.Dispose
      Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\MailConnect", False)
      mMail.limitResultList = 1000
   End Sub

   ''' <summary>
   ''' Stores the mails and hands each mask or keyword form to act once; one left open is closed.
   ''' Each kind has its own timer, as a timer does not tick again while its handler runs.
   ''' </summary>
   Private Shared Function Store(h As Host, config As String, act As Action(Of Form), ParamArray mails As Microsoft.Office.Interop.Outlook.MailItem()) As List(Of Form)
      ' Collects every form already handed to act, so a form that stays open over several ticks is
      ' answered only once. It is also returned, so a caller can check whether any mask appeared
      ' at all.
      Dim shown As New List(Of Form)
      ' An exception thrown in a Tick handler would not reach the test, so failed assertions are
      ' kept here and the first one is rethrown once the mails are stored.
      Dim errors As New List(Of Exception)
      ' The keyword form opens while the mask's handler is still inside act, waiting in a button
      ' click. Only a second timer, tagged with fKeyWord, can reach it then. The Tag carries the
      ' form type that each handler compares with.
      Dim timers = {GetType(fMail), GetType(fKeyWord)}.Select(Function(kind) New Timer With {.Interval = 100, .Tag = kind}).ToList()
      For Each t In timers
         AddHandler t.Tick, Sub(sender, e)
                               ' The list is copied with ToList before the loop, because act and
                               ' Close change Application.OpenForms while it is being walked. The
                               ' exact type check on sender.Tag keeps each timer to its own kind
                               ' of form.
                               For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.GetType() Is sender.Tag AndAlso Not shown.Contains(x)).ToList()
                                  shown.Add(f)
                                  Try
                                     act(f)
                                  Catch ex As Exception
                                     errors.Add(ex)
                                  End Try
                                  ' A mask whose OK was refused stays visible, so it is closed
                                  ' here and the store run can go on to the next mail. The Visible
                                  ' check skips a form that act already closed.
                                  If f.Visible Then f.Close()
                               Next
                            End Sub
         ' The timers must run before h.Store is called, because the masks open inside that call
         ' and the ticks are handled on this thread while they are shown.
         t.Start()
      Next
      ' All mask handling happens within this call; the timers are disposed only after it returns,
      ' so no tick can touch forms of a later Store.
      h.Store(config, mails)
      timers.ForEach(Sub(t) t.Dispose())
      ' Only the first collected failure is rethrown, after the documents were already written.
      If errors.Count > 0 Then Throw errors(0)
      Return shown
   End Function

   ''' <summary>
   ''' Each mask field is a ComboBox in Panel1 named after its field, for example "COMPANY".
   ''' </summary>
   Private Shared Function Box(f As Form, name As String) As ComboBox
      Return CType(CType(f, fMail).Panel1.Controls(name), ComboBox)
   End Function

   ''' <summary>
   ''' Clicks OK as the user would. If a check fails the mask stays open, so tests correct a value
   ''' and call this again.
   ''' </summary>
   Private Shared Sub Ok(f As Form)
      CType(f, fMail)._btnOK.PerformClick()
   End Sub

   <Fact>
   Public Sub MaskShowsTheMaskFieldsPrefilledAndNeedsTheMandatoryOne()
      Dim h As New Host()
      ' MAIL_MD5 has no STORAGEMASK setting, so it gets no label or box. The three mask fields
      ' give the three labels and box texts recorded below.
      h.Config("Mask", {"SUBJECT:3:3", "SENDER:6:7", "COMPANY:0:0", "MAIL_MD5:50:50"}, "OKCLOSEONLY=TRUE", "BACKCOLOR=yellow",
               "myFieldSUBJECT/STORAGEMASK=TRUE", "myFieldSENDER/STORAGEMASK=TRUE", "myFieldSENDER/READONLY=TRUE",
               "myFieldCOMPANY/STORAGEMASK=TRUE", "myFieldCOMPANY/MUSTBEFILLED=TRUE")
      h.Start()
      Dim seen As New List(Of String)
      Store(h, "Mask", Sub(f)
                          Dim mask = CType(f, fMail)
                          seen.AddRange(mask.Panel1.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                          seen.AddRange(mask.Panel1.Controls.OfType(Of ComboBox)().Select(Function(c) c.Text))
                          ' Records in one string the read-only SENDER box's Enabled, the store
                          ' button's visibility under OKCLOSEONLY and the mandatory COMPANY box's
                          ' colour from BACKCOLOR. Together they read "False False Color
                          ' [Yellow]".
                          seen.Add(Box(f, "SENDER").Enabled & " " & mask._btnStore.Visible & " " & GetType(Control).GetProperty("BackColor").GetValue(Box(f, "COMPANY")).ToString())
                          ' The first OK meets the empty mandatory COMPANY and is refused with the
                          ' message asserted below. The second OK, after the box is filled,
                          ' stores.
                          Ok(f)
                          Box(f, "COMPANY").Text = "Acme"
                          Ok(f)
                       End Sub, h.Mail("Order 4711", "Hi"))

      ' Labels come first, then the box texts: SUBJECT is prefilled from the mail's subject,
      ' SENDER from its sender address, and COMPANY starts empty.
      Assert.Equal({"SUBJECT", "SENDER", "COMPANY", "Order 4711", "anna@customer.example", "", "False False Color [Yellow]"}, seen)
      Assert.Equal({"Please fill in the field ""COMPANY""."}, h.Messages)
      Dim doc = h.Documents().Single()
      Assert.Equal("Acme", Host.Value(doc, "COMPANY"))
      Assert.Equal("Order 4711", Host.Value(doc, "SUBJECT"))
   End Sub

   <Fact>
   Public Sub SelectListsComeFromTheArchiveNarrowedByTheOtherFields()
      Dim h As New Host()
      ' ALWAYSSELECTIVE makes COMPANY's list come from the archive, narrowed by the mask's other
      ' values. LIMITRESULTLISTS=2 caps its length. ONLYSELECTLIST refuses any entry outside that
      ' list.
      h.Config("Lists", {"SENDER:6:7", "COMPANY:0:0"}, "ALWAYSSELECTIVE=TRUE", "LIMITRESULTLISTS=2",
               "myFieldSENDER/STORAGEMASK=TRUE", "myFieldCOMPANY/STORAGEMASK=TRUE", "myFieldCOMPANY/ONLYSELECTLIST=TRUE")
      h.Start()
      ' Seeds the same file cabinet Host uses, through the DocuWare Platform client. Each seed
      ' document gets one small file and a SENDER and COMPANY index value.
      Dim fc = DocuWare.Platform.ServerClient.ServiceConnection.Create(New Uri("http://localhost"), "demo", "demo").GetFileCabinet(Host.Cabinet)
      Dim file = IO.Path.Combine(h.Folder, "seed.txt")
      IO.File.WriteAllText(file, "seed")
      ' Each entry is "address:company", split at the colon. Three of the four share the mail's
      ' sender, and the capped list keeps two of them.
      For Each pair In {"carl@sample.org:Alpha", "anna@customer.example:Gamma", "anna@customer.example:Beta", "anna@customer.example:Delta"}
         fc.EasyUploadDocument({New IO.FileInfo(file)}, New DocuWare.Platform.ServerClient.Document With {.Fields = New List(Of DocuWare.Platform.ServerClient.DocumentIndexField) From {
            DocuWare.Platform.ServerClient.DocumentIndexField.Create("SENDER", pair.Split(":"c)(0)), DocuWare.Platform.ServerClient.DocumentIndexField.Create("COMPANY", pair.Split(":"c)(1))}})
      Next
      Dim items As String() = Nothing

      Store(h, "Lists", Sub(f)
                           ' Invoking the protected OnDropDown by reflection raises DropDown as
                           ' opening the list would. The items are read right after that.
                           GetType(ComboBox).GetMethod("OnDropDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Box(f, "COMPANY"), {EventArgs.Empty})
                           items = Box(f, "COMPANY").Items.Cast(Of String)().ToArray()
                           ' "Omega" is in no seeded document, so OK is refused with the
                           ' select-list message. "Delta" is in the list and is stored.
                           Box(f, "COMPANY").Text = "Omega"
                           Ok(f)
                           Box(f, "COMPANY").Text = "Delta"
                           Ok(f)
                        End Sub, h.Mail("Order", "Hi"))

      Assert.Equal({"Beta", "Delta"}, items)
      Assert.Equal({"The field ""COMPANY"" only takes values of its select list."}, h.Messages)
      ' Last is the stored mail, since the four seeded documents were uploaded first.
      Assert.Equal("Delta", Host.Value(h.Documents().Last(), "COMPANY"))
   End Sub

   <Fact>
   Public Sub SqlLookupsFillTheFieldsFromTheDatabaseAndFollowTheirChanges()
      Dim h As New Host()
      ' Builds the four settings that turn one field into a mask field with an SQL lookup of type
      ' 1.
      Dim sql = Function(field As String, query As String) {"myField" & field & "/STORAGEMASK=TRUE", "myField" & field & "/SQLTYPE=1",
                                                             "myField" & field & "/SQLCONNECTION=" & mCrypt.QuickEncrypt(Conn), "myField" & field & "/SQLQUERY=" & query}
      ' The lookups form a chain. COMPANY is found from the sender's address and domain
      ' placeholders, and SENDER and SUBJECT from {COMPANY}. SQLONENTER makes SUBJECT's lookup
      ' wait until its box is entered, so SUBJECT first shows the mail's subject.
      h.Config("Sql", {"COMPANY:0:0", "SENDER:0:0", "SUBJECT:3:3"},
               sql("COMPANY", "SELECT company FROM customers WHERE email = {@EmailAddress} AND email LIKE '%@{@EmailDomain}'").Concat(
               sql("SENDER", "SELECT contact FROM customers WHERE company = {COMPANY} ORDER BY id DESC")).Concat(
               sql("SUBJECT", "SELECT note FROM customers WHERE company = {COMPANY} AND note IS NOT NULL")).Concat({"myFieldSUBJECT/SQLONENTER=TRUE"}).ToArray())
      h.Start()
      Dim m = h.Mail("Order", "Hi")
      ' The sender address feeds {@EmailAddress} and {@EmailDomain}, so COMPANY's query finds the
      ' matching customer row when the mask opens.
      m.SenderEmailAddress = "ben@example.com"
      Dim seen As New List(Of String)

      Store(h, "Sql", Sub(f)
                         seen.AddRange({Box(f, "COMPANY").Text, Box(f, "SENDER").Text, Box(f, "SUBJECT").Text})
                         ' Selecting COMPANY and then SUBJECT moves the focus as a user would.
                         ' After COMPANY changes, SENDER follows to that company's contact, and
                         ' entering SUBJECT runs its lookup, which yields "new".
                         Box(f, "COMPANY").Select()
                         Box(f, "COMPANY").Text = "Sample GmbH"
                         Box(f, "SUBJECT").Select()
                         seen.AddRange({Box(f, "SENDER").Text, Box(f, "SUBJECT").Text})
                         Ok(f)
                      End Sub, m)

      Assert.Equal({"Example Ltd", "Ben Jones", "Order", "Carl Meier", "new"}, seen)
      Assert.Equal("Carl Meier", Host.Value(h.Documents().Single(), "SENDER"))
   End Sub

   <Fact>
   Public Sub KeywordFieldTakesTheKeywordListAndItsCancelKeepsTheValue()
      Dim h As New Host()
      ' The fourth part "a;b" is the field's starting value. ISKEYWORD gives the field a button,
      ' btnTAGS, that opens the keyword form.
      h.Config("Keys", {"TAGS:0:0:a;b"}, "myFieldTAGS/STORAGEMASK=TRUE", "myFieldTAGS/ISKEYWORD=TRUE")
      h.Start()
      Dim seen As New List(Of String)

      Store(h, "Keys", Sub(f)
                          If TypeOf f Is fKeyWord Then
                             Dim k = CType(f, fKeyWord)
                             ' seen is still empty while the first keyword form is open, because
                             ' the mask's act adds to seen only after btn.PerformClick returns.
                             ' Button1 there leaves "a;b" as it was. On the second form, "c" is
                             ' typed and Button3 and then Button2 make the value "a;b;c".
                             If seen.Count = 0 Then
                                k.Button1.PerformClick()
                             Else
                                k._cbxValue.Text = "c"
                                k.Button3.PerformClick()
                                k.Button2.PerformClick()
                             End If
                             Return
                          End If
                          ' Each click waits inside PerformClick until the fKeyWord timer has
                          ' answered and closed the keyword form.
                          Dim btn = CType(CType(f, fMail).Panel1.Controls("btnTAGS"), Button)
                          btn.PerformClick()
                          seen.Add(Box(f, "TAGS").Text)
                          btn.PerformClick()
                          seen.Add(Box(f, "TAGS").Text)
                          Ok(f)
                       End Sub, h.Mail("Order", "Hi"))

      Assert.Equal({"a;b", "a;b;c"}, seen)
      ' The semicolon-separated value is stored as a keyword field with one entry per part.
      Assert.Equal({"a", "b", "c"}, DirectCast(Host.Value(h.Documents().Single(), "TAGS"), DocuWare.Platform.ServerClient.DocumentIndexFieldKeywords).Keyword)
   End Sub

   <Fact>
   Public Sub OkChecksTheDateInTheCultureTheDialogMaskAndTheLength()
      ' With this host the date and length messages come in German, and "12/31/2024" is not taken
      ' as a date while "31.12.2024" is.
      Dim h As New Host("0")
      h.Config("Checks", {"SENT_ON:0:0", "CUSTOMER_NO:0:0", "COMPANY:0:0"},
               "myFieldSENT_ON/STORAGEMASK=TRUE", "myFieldCUSTOMER_NO/STORAGEMASK=TRUE", "myFieldCOMPANY/STORAGEMASK=TRUE")
      h.Start()

      ' Each OK reports one fault, in the order date, the dialog's digit mask, then length. The
      ' first three OKs each fix the previous fault, and the fourth stores. For example, 101
      ' characters is one over COMPANY's 100.
      Store(h, "Checks", Sub(f)
                            Box(f, "SENT_ON").Text = "12/31/2024"
                            Box(f, "CUSTOMER_NO").Text = "12a"
                            Box(f, "COMPANY").Text = New String("x"c, 101)
                            Ok(f)
                            Box(f, "SENT_ON").Text = "31.12.2024"
                            Ok(f)
                            Box(f, "CUSTOMER_NO").Text = "4711"
                            Ok(f)
                            Box(f, "COMPANY").Text = "Acme"
                            Ok(f)
                         End Sub, h.Mail("Order", "Hi"))

      Assert.Equal({"Das Feld ""SENT_ON"" benötigt ein gültiges Datum.", "Enter up to six digits.", "Das Feld ""COMPANY"" erlaubt höchstens 100 Zeichen."}, h.Messages)
      Dim doc = h.Documents().Single()
      ' SENT_ON is stored as a date and CUSTOMER_NO as the number 4711, not as the typed strings.
      Assert.Equal(#12/31/2024#, Host.Value(doc, "SENT_ON"))
      Assert.Equal(4711, Host.Value(doc, "CUSTOMER_NO"))
   End Sub

   <Fact>
   Public Sub EntriesGoUpperCaseWhereTheFileCabinetWantsIt()
      Dim h As New Host()
      ' This configuration names its own file cabinet and store dialog; with them the typed entry
      ' is turned into upper case on OK. The same upper-case value appears in the MARKMAIL prefix
      ' of the mail's subject.
      h.Config("Invoices", {"COMPANY:0:0"}, "FILECABINET=6c4e2f3a-1d2b-4c5e-8f70-000000000002", "STOREDIALOG=6c4e2f3a-1d2b-4c5e-8f70-000000000111",
               "MARKMAIL=[{COMPANY}]", "myFieldCOMPANY/STORAGEMASK=TRUE")
      h.Start()
      Dim m = h.Mail("Order", "Hi")
      Dim seen As String = ""

      Store(h, "Invoices", Sub(f)
                              Box(f, "COMPANY").Text = "Acme"
                              Ok(f)
                              seen = Box(f, "COMPANY").Text
                           End Sub, m)

      Assert.Equal("ACME", seen)
      Assert.Equal("[ACME] Order", m.Subject)
   End Sub

   <Fact>
   Public Sub OkStoresMailAndAttachmentsForTheFinishingSteps()
      Dim h As New Host()
      ' MAILFORMAT=1 files the mail itself as email.pdf. SEPERATEFILES with the *.pdf filter files
      ' a.pdf as a document of its own and leaves notes.txt out. STRIPMAIL then takes the filed
      ' attachment off the mail. COMPANY's mapping fills the attachment document with its file
      ' name.
      h.Config("Separate", {"SUBJECT:3:3", "MAIL_MD5:50:50", "COMPANY:93:93"}, "MAILFORMAT=1", "SEPERATEFILES=TRUE", "USEFILTER=TRUE", "ATTACHMENTFILTER=*.pdf",
               "STRIPMAIL=TRUE", "MARKMAIL=[{SUBJECT} {DWDOCID}]", "myFieldSUBJECT/STORAGEMASK=TRUE")
      h.Start()
      Dim m = h.Mail("Order", "Hi", "a.pdf:1500", "notes.txt:10")
      h.Answer = DialogResult.No

      Store(h, "Separate", Sub(f)
                              Box(f, "SUBJECT").Text = "Order 7"
                              Ok(f)
                           End Sub, m)

      Dim docs = h.Documents()
      Assert.Equal({"email.pdf"}, Host.Files(docs(0)))
      Assert.Equal({"a.pdf"}, Host.Files(docs(1)))
      Assert.Equal("Order 7", Host.Value(docs(1), "SUBJECT"))
      Assert.Equal("a.pdf", Host.Value(docs(1), "COMPANY"))
      ' The MARKMAIL marker takes the SUBJECT entry and the {DWDOCID} value.
      Assert.Equal("[Order 7 1] Order", m.Subject)
      Assert.Equal({"notes.txt"}, m.Attachments.Cast(Of Microsoft.Office.Interop.Outlook.Attachment)().Select(Function(a) a.FileName))
      ' The mail keeps the cabinet, the MD5 stored on the mail's document and the field name
      ' MAIL_MD5, joined by "||".
      Assert.Equal(Host.Cabinet & "||MD5:" & CStr(Host.Value(docs(0), "MAIL_MD5")) & "||MAIL_MD5", m.BillingInformation)
   End Sub

   <Fact>
   Public Sub CancelAfterAStoreOffersTheFinishingSteps()
      Dim h As New Host()
      h.Config("Twice", {"SUBJECT:3:3"}, "MARKMAIL=[archived]", "myFieldSUBJECT/STORAGEMASK=TRUE")
      h.Start()
      Dim m = h.Mail("Order", "Hi")

      ' The store button files and keeps the mask open, so the second click files the changed
      ' subject as a second document. Closing after a store asks the marking question once, and
      ' the subject shows that the mail was marked.
      Store(h, "Twice", Sub(f)
                           CType(f, fMail)._btnStore.PerformClick()
                           Box(f, "SUBJECT").Text = "Order B"
                           CType(f, fMail)._btnStore.PerformClick()
                           CType(f, fMail)._btnClose.PerformClick()
                        End Sub, m)

      Assert.Equal({"Order", "Order B"}, h.Documents().Select(Function(d) CStr(Host.Value(d, "SUBJECT"))))
      Assert.Equal({"Do you want to mark the email as stored?"}, h.Messages)
      Assert.Equal("[archived] Order", m.Subject)
   End Sub

   <Fact>
   Public Sub RobotStoreFilesWithoutTheMaskAndAlwaysKeepValuesKeepsTheValues()
      Dim h As New Host()
      ' ROBOTSTORE files each mail without showing a mask, so act never runs. COMPANY's default
      ' fills the mandatory data.
      h.Config("Robot", {"SUBJECT:3:3", "COMPANY:0:0:Acme"}, "ROBOTSTORE=TRUE", "KEEPVALUES=TRUE", "ALWAYSKEEPVALUES=TRUE",
               "myFieldSUBJECT/STORAGEMASK=TRUE", "myFieldCOMPANY/STORAGEMASK=TRUE")
      h.Start()

      Dim shown = Store(h, "Robot", Sub(f)
                                    End Sub, h.Mail("One", "x"), h.Mail("Two", "y"))

      Assert.Empty(shown)
      Assert.Equal({"One", "Two"}, h.Documents().Select(Function(d) CStr(Host.Value(d, "SUBJECT"))))
      ' With ALWAYSKEEPVALUES, the shared configuration's first field, SUBJECT, still holds the
      ' last mail's value "Two" after the run.
      Assert.Equal("Two", mMail._currentConfig.myFields(0)._FieldValue)
   End Sub

   <Fact>
   Public Sub RobotStoreSkipStopsAtAMailItCannotFile()
      Dim h As New Host()
      ' With the mandatory COMPANY empty and no mask to fill it, the first mail cannot be filed.
      ' The single message shows that the run stops there rather than going on to "Two".
      h.Config("Robot", {"COMPANY:0:0"}, "ROBOTSTORE=TRUE", "ROBOTSTORESKIP=TRUE", "myFieldCOMPANY/STORAGEMASK=TRUE", "myFieldCOMPANY/MUSTBEFILLED=TRUE")
      h.Start()

      Store(h, "Robot", Sub(f)
                        End Sub, h.Mail("One", "x"), h.Mail("Two", "y"))

      Assert.Empty(h.Documents())
      Assert.Equal({"Please fill in the field ""COMPANY""."}, h.Messages)
   End Sub

   <Fact>
   Public Sub StampIsPlacedAndTheDuplicateCheckStopsASecondStore()
      Dim h As New Host()
      ' CHECKDOUBLE makes a second store of the same mail stop before any mask opens. STAMPNAME
      ' and STAMPXY place a stamp written into the archive's index.
      h.Config("Dup", {"SUBJECT:3:3", "MAIL_MD5:50:50"}, "CHECKDOUBLE=TRUE", "DONOTEDITMAIL=TRUE", "STAMPNAME=FILED", "STAMPXY=10;20",
               "myFieldSUBJECT/STORAGEMASK=TRUE")
      h.Start()
      Dim m = h.Mail("Order", "Hi")

      Dim first = Store(h, "Dup", AddressOf Ok, m)
      ' Whatever the host is asked during the second run is answered No.
      h.Answer = DialogResult.No
      Dim second = Store(h, "Dup", AddressOf Ok, m)

      Assert.Single(first)
      Assert.Empty(second)
      Assert.Single(h.Documents())
      Assert.StartsWith("The Email was already stored by Demo User - ", h.Messages.Single())
      ' The index of the local archive records the stamp's name, layer 1 and the position 10;20
      ' from STAMPXY, followed by the stored Subject value.
      Dim index = IO.File.ReadAllText(IO.Path.Combine(h.Folder, "archive", "localhost", Host.Cabinet, "index.xml"))
      Assert.Matches("Stamp=""FILED"" Layer=""1"" X=""10"" Y=""20"">\s*<Field Name=""Subject"" Value=""Order""", index)
   End Sub

End Class
