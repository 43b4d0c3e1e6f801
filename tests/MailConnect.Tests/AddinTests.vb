Imports System.Threading
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The add-in's jobs as Add-in Express and Outlook drive it. The stand-in licence library refuses
''' every licence, so the start ends at the refused licence and stores begin behind the check.
''' </summary>
Public Class AddinTests
    Implements IDisposable

    ''' <summary>
    ''' Each entry is NAME:received code:sent code, split by Host.Config. With no fourth part,
    ''' Config's padding leaves the fixed value empty. The array is shared by all tests, so tests
    ''' extend it with Concat and never change it.
    ''' </summary>
    Private Shared ReadOnly Fields As String() = {"SUBJECT:3:3", "SENDER:6:7", "MAIL_MD5:50:50"}

    ''' <summary>The test's registry values go, so that no later start reads its folder.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit disposes the test class after each test. Passing False makes the delete quiet when
        ' a test never wrote the key.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\MailConnect", False)
    End Sub

    <Fact>
    Public Sub StartUpReadsTheRegistryRefusesTheLicenceAndAddsTheCategoryOnce()
        Dim host As New Host()
        host.Config("Mail", Fields)
        ' Start already calls OnConnection and then OnStartupComplete once, so the captions and
        ' disabled controls below come from that first start.
        Dim addin = host.Start()

        Assert.Equal("en-GB", Thread.CurrentThread.CurrentUICulture.Name)
        Assert.Equal("Mail Archive", addin.AdxRibbonTab1.Caption)
        Assert.Equal({"Configuration", "Store", "Open", "Refresh"}, {addin.AdxRibbonLabel1.Caption, addin.AdxRibbonButton1.Caption, addin.AdxCommandBarButton2.Caption, addin.AdxCommandBarButton3.Caption})
        ' Or on Booleans evaluates every operand, so the assertion holds only if all five controls
        ' are disabled.
        Assert.False(addin.AdxRibbonButton1.Enabled Or addin.AdxRibbonButton2.Enabled Or addin.AdxRibbonDropDown1.Enabled Or addin.AdxCommandBarButton1.Enabled Or addin.AdxCommandBarButton2.Enabled)
        ' Ribbon drop-down items carry a Caption, while the command-bar list holds plain strings,
        ' so the two lists are compared differently.
        Assert.Equal({"Your trial license has expired"}, addin.AdxRibbonDropDown1.Items.Select(Function(i) i.Caption))
        Assert.Equal({"Your trial license has expired"}, addin.AdxCommandBarDropDownList1.Items)

        ' This is the second OnStartupComplete, because Start made the first. A single category
        ' afterwards shows that a repeated start does not add it again.
        addin.OnStartupComplete()
        Assert.Equal({"Stored with MailConnect"}, host.App.Session.Categories.Cast(Of Outlook.Category)().Select(Function(c) c.Name))

        ' Behind the check: the configuration the administration wrote, its password through mCrypt.
        mMail.LoadConfigs()
        Assert.Equal("Mail", mMail._myConfigs(0)._configName)
        ' Host.Config stored "demo" through mCrypt.QuickEncrypt, so this checks that the password
        ' survives the round trip.
        Assert.Equal("demo", mMail._myConfigs(0)._myDWPass)
        Assert.Equal(3, mMail._myConfigs(0).myFields.Count)
    End Sub

    <Fact>
    Public Sub ReloadRebuildsTheListsAndChoosingSetsTheConfiguration()
        Dim host As New Host()
        ' The registry is rewritten after the start, so the new values show only once the add-in
        ' reloads.
        Dim addin = host.Start()
        Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect")
            key.SetValue("Language", "0")
            key.SetValue("OutlookVersion", "15.0.0.0")
        End Using

        addin.AdxCommandBarButton3.PerformClick()
        Assert.Equal("MAIL ARCHIVE", addin.AdxRibbonTab1.Caption)
        Assert.Equal("Archivieren", addin.AdxRibbonButton1.Caption)
        Assert.Equal({"Ihre Testlizenz ist abgelaufen"}, addin.AdxCommandBarDropDownList1.Items)
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect").SetValue("Language", "1")
        ' The ribbon's refresh button reloads too, so switching Language back to "1" restores the
        ' English lists.
        addin.AdxRibbonButton3.PerformClick()
        Assert.Equal({"Your trial license has expired"}, addin.AdxRibbonDropDown1.Items.Select(Function(i) i.Caption))
        Assert.Equal({"Your trial license has expired"}, addin.AdxCommandBarDropDownList1.Items)

        ' Behind the check: the list as a licensed start fills it, then the user's choice.
        host.Config("Invoices", Fields)
        host.Config("Mail", Fields)
        mMail.LoadConfigs()
        ' The refused licence leaves only its message in the list, so the test clears it and fills
        ' the configuration names by hand.
        addin.AdxCommandBarDropDownList1.Clear()
        addin.AdxCommandBarDropDownList1.Items.AddRange({"Invoices", "Mail"})
        ' Choose counts from 1: Choose(2) picks "Mail", the second item, and Choose(1) picks
        ' "Invoices".
        addin.AdxCommandBarDropDownList1.Choose(2)
        Assert.Equal("Mail", mMail._currentConfig._configName)
        addin.AdxCommandBarDropDownList1.Choose(1)
        Assert.Equal("Invoices", mMail._currentConfig._configName)
    End Sub

    <Fact>
    Public Sub StoreFilesEachSelectedMailWithItsIndexAndFilteredAttachments()
        Dim host As New Host()
        ' REMARK, with a value, is no field of the file cabinet: it is left out.
        host.Config("Auto", Fields.Concat({"COMPANY:0:0:FOLDER#3", "CUSTOMER_NO:0:0", "TAGS:0:0", "SENT_ON:4:4", "REMARK:0:0:none"}).ToArray(),
                    "MAILFORMAT=0", "USEFILTER=TRUE", "ATTACHMENTFILTER=*.pdf", "MAILATEND=TRUE",
                    "SUBJECTKEYSTART=[A-", "SUBJECTKEYEND=]", "SUBJECTKEYFIELD=CUSTOMER_NO", "BODYKEYSTART=Tags: ", "BODYKEYEND=#", "BODYKEYFIELD=TAGS")
        host.Start()
        ' The mail carries a 1500-byte a.pdf and a 10-byte notes.txt. ATTACHMENTFILTER=*.pdf keeps
        ' only a.pdf.
        Dim order = host.Mail("Order [A-1001]", "Tags: paid#", "a.pdf:1500", "notes.txt:10")
        Dim note = host.Mail("Hello", "Hi")

        ' Two selected mails give two documents in selection order. With MAILATEND=TRUE each
        ' document lists email.msg after its attachments.
        host.Store("Auto", order, note)

        Dim docs = host.Documents()
        Assert.Equal(2, docs.Count)
        Assert.Equal({"a.pdf", "email.msg"}, Host.Files(docs(0)))
        Assert.Equal({"email.msg"}, Host.Files(docs(1)))
        Assert.Equal("Order [A-1001]", Host.Value(docs(0), "SUBJECT"))
        Assert.Equal("anna@customer.example", Host.Value(docs(0), "SENDER"))
        ' COMPANY has the fixed value FOLDER#3, and the expected result is the name of the mail's
        ' folder.
        Assert.Equal("Inbox", Host.Value(docs(0), "COMPANY"))
        ' CUSTOMER_NO is the subject text between "[A-" and "]": "Order [A-1001]" gives "1001",
        ' which is stored as the number 1001.
        Assert.Equal(1001, Host.Value(docs(0), "CUSTOMER_NO"))
        ' TAGS is the body text between "Tags: " and "#", so "Tags: paid#" gives the single
        ' keyword "paid".
        Assert.Equal({"paid"}, DirectCast(Host.Value(docs(0), "TAGS"), DocuWare.Platform.ServerClient.DocumentIndexFieldKeywords).Keyword)
        Assert.Equal(order.SentOn.Date, Host.Value(docs(0), "SENT_ON"))
        ' MAIL_MD5 must be 32 lowercase hex digits followed by at least one digit, and it must
        ' differ between the two mails.
        Assert.Matches("^[0-9a-f]{32}[0-9]+$", Host.Value(docs(0), "MAIL_MD5"))
        Assert.NotEqual(Host.Value(docs(0), "MAIL_MD5"), Host.Value(docs(1), "MAIL_MD5"))
        Assert.Equal("Hello", Host.Value(docs(1), "SUBJECT"))
        Assert.Empty(host.Messages)

        ' A file cabinet the user cannot open: the store says so and files nothing.
        host.Config("Gone", Fields, "FILECABINET=6c4e2f3a-1d2b-4c5e-8f70-000000000009")
        ' FILECABINET comes after Config's default settings and names a cabinet that cannot be
        ' opened. The store shows its message, and the document count stays at 2.
        host.Store("Gone", host.Mail("Lost", "Nowhere."))
        Assert.Contains("The filecabinet could not be opened", host.Messages)
        Assert.Equal(2, host.Documents().Count)
        ' A contact of the sender's domain gives the company when the sender is no contact.
        host.Config("Book", {"SUBJECT:3:3", "COMPANY:10:10"}, "USEADDRESSBOOK=TRUE")
        ' The note's sender is not a contact, so with USEADDRESSBOOK=TRUE the company comes from a
        ' contact whose Email2Address is at the sender's domain.
        host.App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts).Items.Add(New Outlook.ContactItem With {.CompanyName = "Customer Ltd", .Email2Address = "bob@customer.example"})
        host.Store("Book", note)
        Assert.Equal("Customer Ltd", Host.Value(host.Documents()(2), "COMPANY"))
        ' With no configuration chosen in the ribbon the store ends in its error, and the wait cursor goes.
        host.Addin.AdxRibbonDropDown1.Items.Clear()
        host.Messages.Clear()
        host.Store("Auto", note)
        Assert.Single(host.Messages)
        Assert.False(Application.UseWaitCursor)
    End Sub

    <Fact>
    Public Sub StoreWritesThePdfFormatsAndSeparateDocuments()
        Dim host As New Host()
        ' A minimum size without a filter, as the administration writes it.
        host.Config("Embedded", {"SUBJECT:3:3"}, "MAILFORMAT=3", "SEPERATEFILES=TRUE", "MINATTACHSIZE=1", "MARKMAIL=[{DWDOCID}]")
        host.Config("Pdf", Fields, "MAILFORMAT=1", "MINATTACHSIZE=1")
        host.Start()
        Dim order = host.Mail("Order", "Please see the attachment <b>now</b>.", "big.pdf:1500", "small.txt:10")

        host.Store("Embedded", order)
        ' The mail's document, stored before its attachment's; the plain text keeps its brackets as HTML.
        Assert.Contains("attachment <b>now</b>.", order.Body)
        Assert.Equal("[1] Order", order.Subject)
        Assert.Contains("DocID 1 - ", order.Body)
        Assert.Equal(Host.Cabinet & "||1||", order.BillingInformation)
        ' The same mail, already marked by the first store, is now stored as a plain PDF with its
        ' attachment in one document.
        host.Store("Pdf", order)

        Dim docs = host.Documents()
        Assert.Equal({"email.pdf"}, Host.Files(docs(0)))
        Assert.Equal({"big.pdf"}, Host.Files(docs(1)))
        Assert.Equal({"email.pdf", "big.pdf"}, Host.Files(docs(2)))
        ' MAILFORMAT=3 embeds the attachment in the mail's PDF and MAILFORMAT=1 does not, which
        ' the /EmbeddedFile marker tells apart.
        Dim embedded = New IO.StreamReader(docs(0).Sections(0).GetStreamFromFileDownloadRelation()).ReadToEnd()
        Dim plain = New IO.StreamReader(docs(2).Sections(0).GetStreamFromFileDownloadRelation()).ReadToEnd()
        Assert.StartsWith("%PDF", embedded)
        Assert.Contains("/EmbeddedFile", embedded)
        Assert.StartsWith("%PDF", plain)
        Assert.DoesNotContain("/EmbeddedFile", plain)

        ' The mail after its attachment goes alone; an attachment name without a dot is the name field whole.
        host.Config("AtEnd", {"SUBJECT:3:3"}, "SEPERATEFILES=TRUE", "MAILATEND=TRUE")
        host.Config("Names", {"SUBJECT:3:3", "COMPANY:91:91"})
        Dim notes = host.Mail("Notes", "See the file.", "README:10")
        host.Store("AtEnd", notes)
        host.Store("Names", notes)
        docs = host.Documents()
        ' Skip(3) passes the three earlier documents. AtEnd gives README and then email.msg as two
        ' documents, and Names gives email.msg and README in one.
        Assert.Equal({"README", "email.msg", "email.msg", "README"}, docs.Skip(3).SelectMany(AddressOf Host.Files))
        ' COMPANY's code 91 takes the attachment name. README has no dot, so the whole name is
        ' used.
        Assert.Equal("README", Host.Value(docs(5), "COMPANY"))
    End Sub

    <Fact>
    Public Sub StoreTurnsEachPdfAttachmentIntoTiffPages()
        Dim host As New Host()
        host.Config("Tiff", Fields, "MAILFORMAT=0", "CONVERTPDF=TRUE")
        host.Start()
        Dim pdfs As New List(Of String)
        ' Each entry is name:page count. The PDFs are saved in the host folder, so Host.Mail finds
        ' them as files and attaches them.
        For Each pdf In {"a.pdf:2", "b.pdf:1"}
            Using document As New PdfSharp.Pdf.PdfDocument()
                For i = 1 To CInt(pdf.Split(":"c)(1))
                    document.AddPage()
                Next
                pdfs.Add(IO.Path.Combine(host.Folder, pdf.Split(":"c)(0)))
                document.Save(pdfs.Last())
            End Using
        Next

        host.Store("Tiff", host.Mail("Scans", "Two scans.", pdfs.ToArray()))

        Dim doc = host.Documents().Single()
        ' Pages are numbered from 0: the two-page a.pdf gives a_0.tif and a_1.tif, and the
        ' one-page b.pdf gives b_0.tif, followed by the mail.
        Assert.Equal({"a_0.tif", "a_1.tif", "b_0.tif", "email.msg"}, Host.Files(doc))
        Dim tiff = New IO.BinaryReader(doc.Sections(0).GetStreamFromFileDownloadRelation()).ReadBytes(4)
        ' The bytes 73, 73, 42, 0 are the little-endian TIFF header "II" followed by 42.
        Assert.Equal({73, 73, 42, 0}, tiff.Select(Function(x) CInt(x)))
    End Sub

    <Fact>
    Public Sub FinishingStepsMarkStripAndDeleteTheMailAndDuplicatesAreSkipped()
        Const WebClient As String = "http://localhost/DocuWare/Platform/WebClient/Client?p=RLV"
        Dim host As New Host()
        host.Config("Finish", Fields, "MAILFORMAT=1", "USEFILTER=TRUE", "ATTACHMENTFILTER=*.pdf", "STRIPMAIL=TRUE",
                    "MARKMAIL=[archived {DWDOCID}]", "USEWEBCLIENT=TRUE", "WEBCLIENTURL=" & WebClient)
        host.Config("Delete", Fields, "DELETEMAIL=TRUE", "SKIPSILENT=TRUE")
        host.Start()
        Dim order = host.Mail("Order", "Please see the attachments.", "a.pdf:1500", "b.txt:10")

        ' Every message box in this test is answered No.
        host.Answer = DialogResult.No
        host.Store("Finish", order)

        ' The filter skips b.txt, and answering No to the question keeps that attachment on the
        ' mail.
        Assert.Equal({"The Attachment ""b.txt"" was not stored." & vbNewLine & "Do you want to delete the Attachment anyway?"}, host.Messages)
        Assert.Equal("[archived 1] Order", order.Subject)
        Assert.Equal({"b.txt"}, order.Attachments.Cast(Of Outlook.Attachment)().Select(Function(a) a.FileName))
        ' STRIPMAIL removes the stored a.pdf from the mail and notes the removal at the start of
        ' the body.
        Assert.StartsWith("Removed Attachment: a.pdf", order.Body)
        Assert.Contains("Stored with MailConnect (Finish) DocID 1 - ", order.Body)
        Assert.Contains("<a href=""" & WebClient & "&q=", order.HTMLBody)
        ' With USEWEBCLIENT the billing information joins the web client URL, "MD5:" with the
        ' stored hash, and the field name using "||". Without it, the Embedded case held the
        ' cabinet and the document id.
        Assert.Equal(WebClient & "||MD5:" & CStr(Host.Value(host.Documents()(0), "MAIL_MD5")) & "||MAIL_MD5", order.BillingInformation)
        Assert.Equal("Stored with MailConnect", order.Categories)

        ' Deleted after the store; a mail marked as stored is skipped silently among several...
        Dim fresh = host.Mail("Fresh", "New.")
        host.Messages.Clear()
        ' Under SKIPSILENT the already-stored order is passed over without a question when it is
        ' one of several mails. Only the fresh mail is stored, and DELETEMAIL then removes it.
        host.Store("Delete", fresh, order)
        Assert.Null(fresh.Parent)
        Assert.Equal(2, host.Documents().Count)
        Assert.Empty(host.Messages)
        ' ...and alone the user is asked, and No stores nothing.
        host.Store("Delete", order)
        Assert.Equal({"The Email has already been stored. Store again?"}, host.Messages)
        Assert.Equal(2, host.Documents().Count)
        Assert.NotNull(order.Parent)
    End Sub
End Class
