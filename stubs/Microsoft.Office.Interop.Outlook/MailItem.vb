' Stand-in for the items of Outlook's object model (Microsoft.Office.Interop.Outlook): mails with
' their recipients and attachments, contacts and address entries, kept in memory. A mail is read
' from an .eml file through MimeKit. SaveAs writes the mail as MIME also where a .msg file is asked
' for (the stand-in writes no Outlook message format), or as an HTML page. There is no Exchange
' server here: every address entry is an SMTP one. See Application.vb.

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlBodyFormat
        olFormatPlain = 1
        olFormatHTML = 2
    End Enum

    Public Enum OlSaveAsType
        olMSG = 3
        olHTML = 5
    End Enum

    Public Enum OlInspectorClose
        olSave = 0
        olDiscard = 1
    End Enum

    Public Enum OlMailRecipientType
        olTo = 1
        olCC = 2
    End Enum

    Public Enum OlAddressEntryUserType
        olExchangeUserAddressEntry = 0
        olExchangeRemoteUserAddressEntry = 5
        olSmtpAddressEntry = 30
    End Enum

    Public Class MailItem
        Private mApp As _Application
        Private mParent As MAPIFolder
        Private mHtmlBody As String = ""
        Private mMessageId As String = MimeKit.Utils.MimeUtils.GenerateMessageId()

        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property BodyFormat As OlBodyFormat = OlBodyFormat.olFormatPlain
        Public Property Categories As String = ""
        Public Property BillingInformation As String = ""
        Public Property Mileage As String = ""
        Public Property SenderName As String = ""
        Public Property SenderEmailAddress As String = ""
        Public Property SenderEmailType As String = "SMTP"
        Public Property SentOn As Date = Now
        Public Property ReceivedTime As Date = Now
        Public ReadOnly Property Recipients As New Recipients()
        Public ReadOnly Property Attachments As New Attachments()
        Public ReadOnly Property PropertyAccessor As New PropertyAccessor()
        ''' <summary>True once the mail was saved.</summary>
        Public ReadOnly Property Saved As Boolean

        ''' <summary>The folder the mail is in; Nothing once deleted or before it is put in one.</summary>
        Public ReadOnly Property Parent As MAPIFolder
            Get
                Return mParent
            End Get
        End Property

        ''' <summary>Setting it makes the mail an HTML mail, and Body its text.</summary>
        Public Property HTMLBody As String
            Get
                Return mHtmlBody
            End Get
            Set(value As String)
                mHtmlBody = If(value, "")
                BodyFormat = OlBodyFormat.olFormatHTML
                Body = TextOf(mHtmlBody)
            End Set
        End Property

        Public ReadOnly Property [To] As String
            Get
                Return Recipients.NamesOf(OlMailRecipientType.olTo)
            End Get
        End Property

        Public ReadOnly Property CC As String
            Get
                Return Recipients.NamesOf(OlMailRecipientType.olCC)
            End Get
        End Property

        Public ReadOnly Property Sender As AddressEntry
            Get
                If SenderEmailAddress = "" Then Return Nothing
                Return New AddressEntry(SenderName, SenderEmailAddress)
            End Get
        End Property

        Friend Sub SetParent(folder As MAPIFolder)
            mParent = folder
            mApp = folder.App
        End Sub

        ''' <summary>The store keeps every change at once; this only marks the mail as saved.</summary>
        Public Sub Save()
            _Saved = True
        End Sub

        Public Sub SaveAs(Path As String, Optional Type As Object = OlSaveAsType.olMSG)
            Select Case CType(Type, OlSaveAsType)
                Case OlSaveAsType.olMSG
                    ToMime().WriteTo(Path)
                Case OlSaveAsType.olHTML
                    IO.File.WriteAllText(Path, ToHtml(), New Text.UTF8Encoding(True))
                Case Else
                    Throw New NotSupportedException("The stand-in saves only as MSG or HTML.")
            End Select
        End Sub

        ''' <summary>Takes the mail out of its folder, its window and the selection.</summary>
        Public Sub Delete()
            If mParent IsNot Nothing Then mParent.Items.Remove(Me)
            mParent = Nothing
            If mApp IsNot Nothing Then mApp.Forget(Me, True)
        End Sub

        Public Sub Display(Optional Modal As Object = False)
            If mApp Is Nothing Then Throw New InvalidOperationException("The mail is in no folder of Outlook.")
            mApp.ShowInspector(Me)
        End Sub

        Public Sub Close(SaveMode As OlInspectorClose)
            If SaveMode = OlInspectorClose.olSave Then Save()
            If mApp IsNot Nothing Then mApp.Forget(Me, False)
        End Sub

        ''' <summary>A new unsent mail to the sender, from the user.</summary>
        Public Function Reply() As MailItem
            Dim answer As New MailItem With {.Subject = "RE: " & Subject}
            answer.mApp = mApp
            answer.Recipients.Add(SenderName, SenderEmailAddress, OlMailRecipientType.olTo)
            If mApp IsNot Nothing Then
                answer.SenderName = mApp.Session.CurrentUser.Name
                answer.SenderEmailAddress = mApp.Session.CurrentUser.Address
            End If
            Return answer
        End Function

        ''' <summary>The host's way in: a mail read from an .eml file, in no folder yet.</summary>
        Public Shared Function FromEml(Path As String) As MailItem
            Dim message As MimeKit.MimeMessage = MimeKit.MimeMessage.Load(Path)
            Dim mail As New MailItem With {.Subject = If(message.Subject, "")}
            If message.MessageId IsNot Nothing Then mail.mMessageId = message.MessageId
            Dim from As MimeKit.MailboxAddress = message.From.Mailboxes.FirstOrDefault()
            If from IsNot Nothing Then
                mail.SenderName = If(String.IsNullOrEmpty(from.Name), from.Address, from.Name)
                mail.SenderEmailAddress = from.Address
            End If
            For Each box As MimeKit.MailboxAddress In message.To.Mailboxes
                mail.Recipients.Add(box.Name, box.Address, OlMailRecipientType.olTo)
            Next
            For Each box As MimeKit.MailboxAddress In message.Cc.Mailboxes
                mail.Recipients.Add(box.Name, box.Address, OlMailRecipientType.olCC)
            Next
            mail.SentOn = message.Date.LocalDateTime
            mail.ReceivedTime = mail.SentOn
            ' The newest Received header ends with the time of delivery.
            Dim received As String = message.Headers(MimeKit.HeaderId.Received)
            Dim delivered As DateTimeOffset
            If received IsNot Nothing AndAlso MimeKit.Utils.DateUtils.TryParse(received.Substring(received.LastIndexOf(";"c) + 1), delivered) Then
                mail.ReceivedTime = delivered.LocalDateTime
            End If
            If message.HtmlBody IsNot Nothing Then mail.HTMLBody = message.HtmlBody
            If message.TextBody IsNot Nothing Then mail.Body = message.TextBody
            For Each part As MimeKit.MimeEntity In message.Attachments
                Dim data As New IO.MemoryStream()
                Dim name As String
                If TypeOf part Is MimeKit.MessagePart Then
                    DirectCast(part, MimeKit.MessagePart).Message.WriteTo(data)
                    name = part.ContentDisposition?.FileName
                Else
                    DirectCast(part, MimeKit.MimePart).Content.DecodeTo(data)
                    name = DirectCast(part, MimeKit.MimePart).FileName
                End If
                If String.IsNullOrEmpty(name) Then name = "attachment" & (mail.Attachments.Count + 1)
                mail.Attachments.Add(name, data.ToArray())
            Next
            Return mail
        End Function

        ''' <summary>The text of an HTML page: its words, a new line for each line break or block.</summary>
        Private Shared Function TextOf(html As String) As String
            Dim text As New Text.StringBuilder()
            Dim tokens As New MimeKit.Text.HtmlTokenizer(New IO.StringReader(html))
            Dim token As MimeKit.Text.HtmlToken = Nothing
            Dim hidden As Boolean = False
            While tokens.ReadNextToken(token)
                Dim tag As MimeKit.Text.HtmlTagToken = TryCast(token, MimeKit.Text.HtmlTagToken)
                If tag IsNot Nothing Then
                    If tag.Id = MimeKit.Text.HtmlTagId.Script OrElse tag.Id = MimeKit.Text.HtmlTagId.Style OrElse tag.Id = MimeKit.Text.HtmlTagId.Head Then hidden = Not tag.IsEndTag
                    If tag.Id = MimeKit.Text.HtmlTagId.Br OrElse (tag.IsEndTag AndAlso (tag.Id = MimeKit.Text.HtmlTagId.P OrElse tag.Id = MimeKit.Text.HtmlTagId.Div OrElse tag.Id = MimeKit.Text.HtmlTagId.Tr)) Then text.AppendLine()
                ElseIf TypeOf token Is MimeKit.Text.HtmlDataToken AndAlso Not hidden Then
                    text.Append(Regex.Replace(DirectCast(token, MimeKit.Text.HtmlDataToken).Data, "\s+", " "))
                End If
            End While
            Return text.ToString().Trim()
        End Function

        ''' <summary>The mail as MIME.</summary>
        Private Function ToMime() As MimeKit.MimeMessage
            Dim message As New MimeKit.MimeMessage()
            message.From.Add(New MimeKit.MailboxAddress(SenderName, SenderEmailAddress))
            For Each r As Recipient In Recipients
                Dim box As New MimeKit.MailboxAddress(r.Name, r.Address)
                If r.Type = OlMailRecipientType.olCC Then message.Cc.Add(box) Else message.To.Add(box)
            Next
            message.Subject = Subject
            message.Date = SentOn
            message.MessageId = mMessageId
            Dim builder As New MimeKit.BodyBuilder With {.TextBody = Body}
            If BodyFormat = OlBodyFormat.olFormatHTML Then builder.HtmlBody = HTMLBody
            For Each a As Attachment In Attachments
                builder.Attachments.Add(a.FileName, a.Data)
            Next
            message.Body = builder.ToMessageBody()
            ' The boundaries come from the Message-ID, so the same mail gives the same bytes.
            Dim id As String
            Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
                id = BitConverter.ToString(md5.ComputeHash(Text.Encoding.UTF8.GetBytes(mMessageId))).Replace("-", "")
            End Using
            Dim parts As New MimeKit.MimeIterator(message)
            Dim n As Integer = 0
            While parts.MoveNext()
                If TypeOf parts.Current Is MimeKit.Multipart Then
                    n += 1
                    DirectCast(parts.Current, MimeKit.Multipart).Boundary = "=_" & id & "_" & n
                End If
            End While
            Return message
        End Function

        ''' <summary>The mail as an HTML page, with From, Sent, To, Cc and Subject above the body.</summary>
        Private Function ToHtml() As String
            Dim enc As Func(Of String, String) = Function(s) Net.WebUtility.HtmlEncode(If(s, ""))
            Dim head As String = "<p><b>From:</b> " & enc(SenderName) & " &lt;" & enc(SenderEmailAddress) & "&gt;<br>" &
                "<b>Sent:</b> " & enc(SentOn.ToString()) & "<br><b>To:</b> " & enc([To]) &
                If(CC <> "", "<br><b>Cc:</b> " & enc(CC), "") & "<br><b>Subject:</b> " & enc(Subject) & "</p>"
            Dim html As String = If(BodyFormat = OlBodyFormat.olFormatHTML, HTMLBody, Regex.Replace(enc(Body), "\r?\n", "<br>"))
            Dim bodyTag As Match = Regex.Match(html, "<body[^>]*>", RegexOptions.IgnoreCase)
            If bodyTag.Success Then Return html.Insert(bodyTag.Index + bodyTag.Length, head)
            Return "<html><head><meta charset=""utf-8""></head><body>" & head & html & "</body></html>"
        End Function
    End Class

    ''' <summary>The attachments of a mail, counted from 1.</summary>
    Public Class Attachments
        Implements IEnumerable

        Private ReadOnly mList As New List(Of Attachment)

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Attachment
            Get
                Return mList(CInt(Index) - 1)
            End Get
        End Property

        Friend Sub Add(fileName As String, data As Byte())
            mList.Add(New Attachment(Me, fileName, data))
        End Sub

        Friend Sub Remove(a As Attachment)
            mList.Remove(a)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly mOwner As Attachments
        Friend ReadOnly Data As Byte()

        Public ReadOnly Property FileName As String

        Friend Sub New(owner As Attachments, fileName As String, data As Byte())
            mOwner = owner
            Me.FileName = fileName
            Me.Data = data
        End Sub

        Public ReadOnly Property DisplayName As String
            Get
                Return FileName
            End Get
        End Property

        Public ReadOnly Property Size As Integer
            Get
                Return Data.Length
            End Get
        End Property

        Public Sub SaveAsFile(Path As String)
            IO.File.WriteAllBytes(Path, Data)
        End Sub

        Public Sub Delete()
            mOwner.Remove(Me)
        End Sub
    End Class

    ''' <summary>The recipients of a mail, counted from 1.</summary>
    Public Class Recipients
        Implements IEnumerable

        Private ReadOnly mList As New List(Of Recipient)

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Recipient
            Get
                Return mList(CInt(Index) - 1)
            End Get
        End Property

        Friend Sub Add(name As String, address As String, type As OlMailRecipientType)
            Dim r As New Recipient(Nothing, If(String.IsNullOrEmpty(name), address, name), address) With {.Type = type}
            r.Resolve()
            mList.Add(r)
        End Sub

        ''' <summary>The names of the recipients of that type, as "A; B".</summary>
        Friend Function NamesOf(type As OlMailRecipientType) As String
            Return String.Join("; ", mList.Where(Function(r) r.Type = type).Select(Function(r) r.Name))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class

    Public Class Recipient
        Private ReadOnly mSession As _NameSpace

        Public ReadOnly Property Name As String
        Public ReadOnly Property Address As String
        Public Property Type As OlMailRecipientType = OlMailRecipientType.olTo
        Public ReadOnly Property Resolved As Boolean
        Public ReadOnly Property AddressEntry As AddressEntry

        Friend Sub New(session As _NameSpace, name As String, address As String)
            mSession = session
            Me.Name = name
            Me.Address = address
        End Sub

        ''' <summary>
        ''' Finds the address: an address given as the name, or that of the user or of a contact of
        ''' that name. False when none is found.
        ''' </summary>
        Public Function Resolve() As Boolean
            If Address = "" AndAlso Name.Contains("@") Then _Address = Name
            If Address = "" AndAlso mSession IsNot Nothing Then _Address = mSession.LookUpAddress(Name)
            _Resolved = Address <> ""
            If Resolved Then _AddressEntry = New AddressEntry(Name, Address)
            Return Resolved
        End Function
    End Class

    Public Class AddressEntry
        Public ReadOnly Property Name As String
        Public ReadOnly Property Address As String
        Public ReadOnly Property Type As String = "SMTP"
        Public ReadOnly Property AddressEntryUserType As OlAddressEntryUserType = OlAddressEntryUserType.olSmtpAddressEntry
        Public ReadOnly Property PropertyAccessor As New PropertyAccessor()

        Friend Sub New(name As String, address As String)
            Me.Name = name
            Me.Address = address
        End Sub

        ''' <summary>No MAPI object is to be had here.</summary>
        Public ReadOnly Property MAPIOBJECT As Object
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>Nothing: an SMTP entry has no Exchange user.</summary>
        Public Function GetExchangeUser() As ExchangeUser
            Return Nothing
        End Function
    End Class

    ''' <summary>An Exchange user. With no Exchange server here, nothing makes one.</summary>
    Public Class ExchangeUser
        Public ReadOnly Property PrimarySmtpAddress As String
    End Class

    ''' <summary>Named properties of an item, set and read by their schema names.</summary>
    Public Class PropertyAccessor
        Private ReadOnly mValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub SetProperty(SchemaName As String, Value As Object)
            mValues(SchemaName) = Value
        End Sub

        Public Function GetProperty(SchemaName As String) As Object
            If Not mValues.ContainsKey(SchemaName) Then Throw New ArgumentException("The property is unknown: " & SchemaName)
            Return mValues(SchemaName)
        End Function
    End Class

    ''' <summary>A contact; the host fills it and puts it into the Contacts folder with Items.Add.</summary>
    Public Class ContactItem
        Public Property FullName As String = ""
        Public Property CompanyName As String = ""
        Public Property Email1Address As String = ""
        Public Property Email2Address As String = ""
        Public Property Email3Address As String = ""
        Public ReadOnly Property Parent As MAPIFolder

        Friend Sub SetParent(folder As MAPIFolder)
            _Parent = folder
        End Sub
    End Class

    ''' <summary>A task request; the add-in only tells it from a mail.</summary>
    Public Class TaskRequestItem
    End Class

End Namespace
