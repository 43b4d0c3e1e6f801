Imports System.IO
Imports System.Reflection
Imports DocuWare.Platform.ServerClient
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

' The add-in keeps its state in modules and the registry: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What Outlook and Add-in Express do for the add-in, as the example host does it: the registry
''' values of an earlier start, a configuration folder, an empty archive, Outlook with its Inbox, and
''' the add-in created by its ProgId, connected and started. Message boxes are answered with Answer
''' and their texts kept in Messages.
''' </summary>
Public Class Host
    Public Const Cabinet As String = "6c4e2f3a-1d2b-4c5e-8f70-000000000001"
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "MailConnect.Tests", Guid.NewGuid().ToString("N"))
    Public ReadOnly App As Outlook.Application
    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.Yes
    Public Addin As AddinModule

    Public Sub New(Optional language As String = "1", Optional outlookVersion As String = "16.0.0.0", Optional userAddress As String = "demo@example.com")
        App = New Outlook.Application("Demo User", userAddress)
        Directory.CreateDirectory(Folder)
        Environment.SetEnvironmentVariable("DW_ARCHIVE_DATA", Path.Combine(Folder, "archive"))
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\MailConnect", False)
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\MailConnect3", False)
        Using key = Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect")
            key.SetValue("ConfigPath", Folder & "/")
            key.SetValue("Language", language)
            key.SetValue("TabName", "Mail Archive")
            key.SetValue("OutlookVersion", outlookVersion)
        End Using
    End Sub

    Public Function Start() As AddinModule
        Addin = CreateObject("MailConnect.AddinModule")
        Addin.OnConnection(App)
        Addin.OnStartupComplete()
        Return Addin
    End Function

    ''' <summary>
    ''' Writes a configuration through the project's Settings, the password through mCrypt, as the
    ''' administration does. Each setting is KEY=value, or Section/KEY=value; fields are given as
    ''' NAME:received code:sent code[:fixed value].
    ''' </summary>
    Public Sub Config(name As String, fields As String(), ParamArray settings As String())
        Dim s As New Settings(Path.Combine(Folder, name & ".mcs"))
        For Each kv In {"SERVER=localhost", "ORGANIZATION=Sample Org", "USER=demo", "FILECABINET=" & Cabinet,
                        "STOREDIALOG=6c4e2f3a-1d2b-4c5e-8f70-000000000101", "STOREMAIL=TRUE", "STOREATTACHMENT=TRUE",
                        "FIELDS=" & String.Join(";", fields.Select(Function(f) f.Split(":"c)(0)))}.Concat(settings)
            Dim key = kv.Substring(0, kv.IndexOf("="c))
            s.SaveSetting(key.Split("/"c).Last(), kv.Substring(kv.IndexOf("="c) + 1), If(key.Contains("/"), key.Split("/"c)(0), "General"))
        Next
        s.SaveSetting("PASSWORD", mCrypt.QuickEncrypt("demo"))
        For Each f In fields.Select(Function(x) (x & "::::").Split(":"c))
            s.SaveSetting("NAME", f(0), "myField" & f(0))
            s.SaveSetting("MAILPROPREC", f(1), "myField" & f(0))
            s.SaveSetting("MAILPROPSENT", f(2), "myField" & f(0))
            s.SaveSetting("FIXEDVALUE", f(3), "myField" & f(0))
        Next
    End Sub

    ''' <summary>A mail from an .eml file in the Inbox; an attachment is given as name:size, or as a file.</summary>
    Public Function Mail(subject As String, body As String, ParamArray attachments As String()) As Outlook.MailItem
        Dim message As New MimeKit.MimeMessage()
        message.From.Add(New MimeKit.MailboxAddress("Anna Buyer", "anna@customer.example"))
        message.To.Add(New MimeKit.MailboxAddress("Demo User", "demo@example.com"))
        message.Subject = subject
        Dim builder As New MimeKit.BodyBuilder With {.TextBody = body}
        For Each a In attachments
            If IO.File.Exists(a) Then builder.Attachments.Add(a) : Continue For
            builder.Attachments.Add(a.Split(":"c)(0), New Byte(CInt(a.Split(":"c)(1)) - 1) {})
        Next
        message.Body = builder.ToMessageBody()
        Dim file = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".eml")
        message.WriteTo(file)
        Return App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Add(Outlook.MailItem.FromEml(file))
    End Function

    ''' <summary>
    ''' Behind the licence check, as a licensed add-in would: loads the configurations, chooses one,
    ''' selects the mails and runs the store handler.
    ''' </summary>
    Public Sub Store(config As String, ParamArray mails As Outlook.MailItem())
        mMail.LoadConfigs()
        mMail.SetCurrentConfig(config)
        App.ActiveExplorer.ClearSelection()
        For Each m In mails
            App.ActiveExplorer.AddToSelection(m)
        Next
        Answering(Sub() GetType(AddinModule).GetMethod("ClickAction", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Addin, {Nothing}))
    End Sub

    ''' <summary>Runs the action while a timer on its message loop answers every message box.</summary>
    Public Sub Answering(action As Action)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                           Dim text = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                           If text Is Nothing Then Continue For
                                           Messages.Add(CStr(text.GetValue(f)))
                                           f.DialogResult = Answer
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
    End Sub

    ''' <summary>The documents of the mail file cabinet, by id.</summary>
    Public Function Documents() As List(Of Document)
        Dim fc = ServiceConnection.Create(New Uri("http://localhost"), "demo", "demo").GetFileCabinet(Cabinet)
        Return fc.GetDialogInfosFromSearchesRelation().Dialog(0).GetDialogFromSelfRelation().Query.PostToDialogExpressionRelationForDocumentsQueryResult(New DialogExpression).Items
    End Function

    Public Shared Function Value(doc As Document, field As String) As Object
        Return doc.GetDocumentIndexFieldsFromFieldsRelation()(field).Item
    End Function

    Public Shared Function Files(doc As Document) As String()
        Return doc.Sections.Select(Function(s) s.OriginalFileName).ToArray()
    End Function
End Class
