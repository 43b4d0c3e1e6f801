Imports System.Reflection
Imports System.Xml.Linq
Imports AddinExpress.MSO
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Example host for the Outlook add-in MailConnect: it does Outlook's and Add-in Express's part and
''' no more. It builds the stand-in Outlook (stubs/) with the mails of a folder of .eml files in the
''' Inbox, creates the add-in by its ProgId, connects it, prints the ribbon and the command bar,
''' selects the mails, presses the button named on the command line (a disabled one raises no click)
''' and prints what became of the mails and of the archive. Message boxes are answered as a user
''' would: Yes (or OK), or No with --answer no.
''' </summary>
Module Program
    Private answer As DialogResult = DialogResult.Yes

    Function Main(args As String()) As Integer
        Dim rest As New List(Of String)(args)
        Dim i As Integer = rest.IndexOf("--answer")
        If i >= 0 AndAlso i + 1 < rest.Count Then
            If rest(i + 1).ToLower = "no" Then answer = DialogResult.No
            rest.RemoveRange(i, 2)
        End If
        If rest.Count < 1 OrElse Not IO.Directory.Exists(rest(0)) Then
            Console.WriteLine("Usage: ExampleHost <folder of .eml files> [button caption or ribbon image, default the ribbon's Store] [--answer no]")
            Return 2
        End If
        Dim button As String = If(rest.Count > 1, rest(1), "RecordsSaveRecord")

        Dim app As New Outlook.Application("Demo User", "demo@example.com")
        Dim inbox As Outlook.MAPIFolder = app.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
        For Each f As String In IO.Directory.GetFiles(rest(0), "*.eml").OrderBy(Function(s) s)
            inbox.Items.Add(Outlook.MailItem.FromEml(f))
        Next
        Dim mails As List(Of Outlook.MailItem) = inbox.Items.Cast(Of Outlook.MailItem)().ToList()
        Console.WriteLine($"Outlook {app.Version}: {mails.Count} mail(s) in {inbox.FolderPath}")

        Dim answerer As New Timer With {.Interval = 300}
        AddHandler answerer.Tick, AddressOf AnswerMessageBoxes
        answerer.Start()

        ' Add-in Express creates the module by its ProgId, hands it Outlook and reports the start.
        Dim addin As ADXAddinModule = CreateObject("MailConnect.AddinModule")
        addin.OnConnection(app)
        addin.OnStartupComplete()
        PrintControls(addin)

        For Each m As Outlook.MailItem In mails
            app.ActiveExplorer.AddToSelection(m)
        Next
        Dim before As List(Of XElement) = ArchivedDocuments()
        Dim control As Object = FindControl(addin, button)
        If control Is Nothing Then
            Console.WriteLine($"No button '{button}'.")
            Return 1
        End If
        Console.WriteLine($"Pressing '{control.Caption}' on {app.ActiveExplorer.Selection.Count} selected mail(s)" & If(control.Enabled, ":", ": it is disabled and raises no click."))
        control.PerformClick()

        If control.Enabled Then PrintControls(addin)

        For Each m As Outlook.MailItem In mails
            Console.WriteLine($"Mail '{m.Subject}'" & If(m.Parent Is Nothing, " (deleted)", ""))
            Console.WriteLine($"  Categories: {m.Categories}")
            Console.WriteLine($"  BillingInformation: {m.BillingInformation}")
            Console.WriteLine($"  Attachments: {String.Join(", ", m.Attachments.Cast(Of Outlook.Attachment)().Select(Function(a) a.FileName))}")
        Next
        Dim stored As List(Of XElement) = ArchivedDocuments().Where(Function(d) Not before.Any(Function(b) XNode.DeepEquals(b, d))).ToList()
        Console.WriteLine($"Archive: {stored.Count} new document(s)")
        For Each d As XElement In stored
            Console.WriteLine($"  Document {d.@Id}: " & String.Join(", ", d.Elements().Where(Function(e) e.Name <> "Section").Select(Function(e) e.Attribute("Name")?.Value & "=" & e.Value)))
            For Each s As XElement In d.<Section>
                Console.WriteLine($"    file {s.@OriginalFileName}")
            Next
        Next
        Return 0
    End Function

    ''' <summary>The documents the stand-in archive keeps (see stubs/DocuWare.Platform.ServerClient).</summary>
    Private Function ArchivedDocuments() As List(Of XElement)
        Dim data As String = Environment.GetEnvironmentVariable("DW_ARCHIVE_DATA")
        If String.IsNullOrEmpty(data) Then data = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "DocuWare.Platform.ServerClient")
        If Not IO.Directory.Exists(data) Then Return New List(Of XElement)
        Return IO.Directory.GetFiles(data, "index.xml", IO.SearchOption.AllDirectories).SelectMany(Function(f) XDocument.Load(f).Root.<Document>).ToList()
    End Function

    ''' <summary>The ribbon tabs, then the command bars, as the host shows them.</summary>
    Private Function Controls(addin As ADXAddinModule) As IEnumerable(Of Object)
        Dim all As List(Of Object) = addin.GetContainer().Components.Cast(Of Object)().ToList()
        Return all.OfType(Of ADXRibbonTab)().Cast(Of Object)().Concat(all.OfType(Of ADXOlExplorerCommandBar)())
    End Function

    Private Sub PrintControls(addin As ADXAddinModule)
        For Each c As Object In Controls(addin)
            PrintControl(c, "")
        Next
    End Sub

    ''' <summary>A control with its caption (or image), entries and state, then its children.</summary>
    Private Sub PrintControl(c As Object, indent As String)
        Dim line As String = indent & c.GetType().Name.Replace("ADXOl", "").Replace("ADX", "")
        Dim children As IEnumerable = New Object() {}
        If TypeOf c Is ADXOlExplorerCommandBar Then
            line &= $" '{DirectCast(c, ADXOlExplorerCommandBar).CommandBarName}'"
            children = DirectCast(c, ADXOlExplorerCommandBar).Controls
        ElseIf TypeOf c Is ADXRibbonControl Then
            Dim r As ADXRibbonControl = DirectCast(c, ADXRibbonControl)
            line &= $" '{r.Caption}'" & If(r.ImageMso <> "", $" [{r.ImageMso}]", "") & If(r.Enabled, "", " (disabled)")
            If TypeOf c Is ADXRibbonDropDown Then line &= $" entries: {String.Join(" | ", DirectCast(c, ADXRibbonDropDown).Items.Select(Function(x) x.Caption))}; selected {DirectCast(c, ADXRibbonDropDown).SelectedItemIndex}"
            children = r.Controls
        Else
            Dim b As ADXCommandBarControl = DirectCast(c, ADXCommandBarControl)
            line &= $" '{b.Caption}'" & If(b.Enabled, "", " (disabled)")
            If TypeOf c Is ADXCommandBarDropDownList Then line &= $" entries: {String.Join(" | ", DirectCast(c, ADXCommandBarDropDownList).Items)}; ListIndex {DirectCast(c, ADXCommandBarDropDownList).ListIndex}"
        End If
        Console.WriteLine(line)
        For Each child As Object In children
            PrintControl(child, indent & "  ")
        Next
    End Sub

    ''' <summary>The ribbon's button of that caption or image, else the command bar's.</summary>
    Private Function FindControl(addin As ADXAddinModule, name As String) As Object
        Dim found As New List(Of Object)
        Dim walk As Action(Of Object) = Sub(c)
                                            If (TypeOf c Is ADXRibbonButton OrElse TypeOf c Is ADXCommandBarButton) AndAlso
                                               (String.Equals(c.Caption, name, StringComparison.OrdinalIgnoreCase) OrElse (TypeOf c Is ADXRibbonButton AndAlso String.Equals(c.ImageMso, name, StringComparison.OrdinalIgnoreCase))) Then found.Add(c)
                                            If TypeOf c IsNot ADXCommandBarControl Then
                                                For Each child As Object In c.Controls
                                                    walk(child)
                                                Next
                                            End If
                                        End Sub
        For Each c As Object In Controls(addin)
            walk(c)
        Next
        Return found.FirstOrDefault()
    End Function

    ''' <summary>Prints each open message box and answers it.</summary>
    Private Sub AnswerMessageBoxes(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            If text Is Nothing Then Continue For
            Console.WriteLine($"[message box] {text.GetValue(f)} -> {answer}")
            f.DialogResult = answer
        Next
    End Sub
End Module
