' Collects the values of an Outlook mail item into fields that are later indexed. GetMailValues
' reads the subject, body, recipients, dates and folder, and takes the sender's SMTP address from
' mMAPI. If that is empty, it uses getSender, which builds a reply and reads that reply's first
' recipient. It then decides whether the current user sent the mail, can look up company and name
' in a contacts folder through GetAddressbookValue and GetFolder, hashes an exported .msg copy and
' assigns a random ten-character ID. Errors are caught and optionally logged rather than raised.
Imports Microsoft.Office.Core
Imports AddinExpress.MSO
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.Text

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Fills mMail._MailCompany and _MailName from the first contact whose email fields equal
    ''' sEmail exactly. Failing that, it looks for a contact in the same domain, which sets only the
    ''' company. Any exception ends the lookup in the Catch, leaving whatever has been written so
    ''' far.
    ''' </summary>
    Private Sub GetAddressbookValue(sEmail As String, sFolder As String)
        Dim cMAPIFolder As Outlook.MAPIFolder = Nothing
        Dim cNamespace As Outlook._NameSpace = Nothing

        Try
            cNamespace = OutlookApp.Session
            Try
                cLogger.log("Set security")
                ' A failure to change security is ignored so the lookup still runs.
                SetOutlookSecurity(True)
            Catch ex As Exception

            End Try

            ' An empty path means the default Contacts folder. A path that GetFolder cannot
            ' resolve yields Nothing, so the Items call throws and the outer Catch handles it.
            If sFolder = "" Then
                cMAPIFolder = cNamespace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
            Else
                cMAPIFolder = GetFolder(sFolder)
            End If

            sEmail = Replace(sEmail, "'", "''")

            Dim cItem As Outlook.ContactItem = cMAPIFolder.Items.Restrict("[Email1Address] = '" & sEmail & "' Or [Email2Address] = '" & sEmail & "' Or [Email3Address] = '" & sEmail & "'").GetFirst

            If cItem IsNot Nothing Then
                mMail._MailCompany = cItem.CompanyName 'Address company
                mMail._MailName = cItem.FullName 'Address name
            Else
                ' Only a DASL filter takes the wildcard; its properties are Email1Address to
                ' Email3Address.
                Const sDASL As String = """http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80"
                cItem = cMAPIFolder.Items.Restrict("@SQL=" & sDASL & "83001f"" LIKE '%" & Mid(sEmail, InStr(sEmail, "@")) & "' OR " & sDASL & "93001f"" LIKE '%" & Mid(sEmail, InStr(sEmail, "@")) & "' OR " & sDASL & "a3001f"" LIKE '%" & Mid(sEmail, InStr(sEmail, "@")) & "'").GetFirst
                If Not cItem Is Nothing Then
                    mMail._MailCompany = cItem.CompanyName 'Address company
                    ' A domain match identifies the company, not the person, so the name is left
                    ' empty.
                    mMail._MailName = "" 'Address name
                End If
            End If

            ' GetFirst returns Nothing when no contact matches, so only a found item is released.
            If Not cItem Is Nothing Then
                Marshal.ReleaseComObject(cItem)
            End If

        Catch ex As Exception
            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
        Finally
            If Not cMAPIFolder Is Nothing Then
                Marshal.ReleaseComObject(cMAPIFolder)
            End If

            If Not cNamespace Is Nothing Then
                Marshal.ReleaseComObject(cNamespace)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Resolves a folder path by walking down from a top-level store by name. For example,
    ''' "\\Personal Folders/Contacts/Work" is trimmed and normalised to "Personal
    ''' Folders\Contacts\Work" and split into three parts: the first selects the store and the other
    ''' two are descended in order. A segment that cannot be found ends with Nothing. The caller
    ''' releases the returned folder.
    ''' </summary>
    Private Function GetFolder(strFolderPath As String) As Outlook.MAPIFolder
        cLogger.log("GetFolder - start")

        Dim cFolder As Outlook.MAPIFolder = Nothing
        Dim cNamespace As Outlook._NameSpace = Nothing

        Try
            strFolderPath = strFolderPath.TrimStart("\"c)
            strFolderPath = Replace(strFolderPath, "/", "\")

            Dim FoldersArray() As String
            Dim i As Long

            FoldersArray = Split(strFolderPath, "\")
            cNamespace = OutlookApp.GetNamespace("MAPI")
            cFolder = cNamespace.Folders.Item(FoldersArray(0))

            If Not cFolder Is Nothing Then
                For i = 1 To UBound(FoldersArray, 1)
                    Try
                        ' The With block takes the parent's Folders collection before cFolder is
                        ' cleared. If Item then throws, cFolder stays Nothing instead of silently
                        ' remaining the parent.
                        With cFolder.Folders
                            cFolder = Nothing
                            cFolder = .Item(FoldersArray(i))
                        End With
                        If cFolder Is Nothing Then Exit For
                    Catch ex As Exception
                        If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                    End Try
                Next
            End If
        Catch ex As Exception
            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
        Finally
            Try
                ' If GetNamespace failed, cNamespace is Nothing, so the release throws; the inner
                ' Try logs that instead of letting it escape from Finally.
                Marshal.ReleaseComObject(cNamespace)
            Catch ex As Exception
                If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
            End Try
        End Try

        Return cFolder
    End Function

    ''' <summary>
    ''' Builds a ten-character ID from A–Z and 0–9 using cryptographic random bytes. Each byte picks
    ''' a character by b Mod 36: byte 37 gives index 1, "B", and byte 36 gives index 0, "A".
    ''' </summary>
    Friend Function _GetUniqueID() As String
        Dim iMaxSize As Integer = 10

        Dim Chars(35) As Char
        Chars = "ABCDEFGHIJKLMNOPQRSTUVWXYZ1234567890".ToCharArray

        Dim iSize As Integer = iMaxSize
        Dim data(0) As Byte
        Dim crypto As New Security.Cryptography.RNGCryptoServiceProvider()
        crypto.GetNonZeroBytes(data)

        iSize = iMaxSize
        data = New Byte(iSize - 1) {}
        crypto.GetNonZeroBytes(data)

        Dim result As New StringBuilder(iSize)
        For Each b As Byte In data
            result.Append(Chars(b Mod Chars.Length))
        Next

        Return result.ToString()
    End Function
    ''' <summary>
    ''' Gets the sender's address from a reply, whose first recipient is the original sender.
    ''' Exchange ("EX") entries are converted to SMTP through mMAPI or mSMTP, depending on
    ''' mMail._newSMTP. Other entry types return Address unchanged. The result stays "" when any
    ''' step fails.
    ''' </summary>
    Public Function getSender(xOmail As Object) As String

        getSender = ""

        If mMail._newSMTP Then

            'OMAIL ANTWOORD SENDER ADRES - THIS CAUSES PROBLEMS WITH EXCHANGE ADDRESSES
            Try
                Dim cOmailReply As Object = xOmail.Reply
                Try
                    Dim cAddress As Outlook.AddressEntry
                    Dim sAddress = ""
                    cAddress = cOmailReply.Recipients(1).AddressEntry

                    If cAddress.Type = "EX" Then
                        ' On major version 14 or later the object-model route is used. Older hosts
                        ' try mMAPI.GetSMTPAddress and, if that returns empty, read
                        ' PR_SMTP_ADDRESS directly.
                        If HostMajorVersion >= 14 Then
                            sAddress = mMAPI.GetSMTPAddressViaOutlookObjectModel(cAddress, OutlookApp)
                        Else
                            sAddress = mMAPI.GetSMTPAddress(cAddress.Address)

                            If sAddress = "" Then
                                sAddress = mMAPI.GetMAPIProp(cAddress.MAPIOBJECT, mMAPI.MAPI.PR_SMTP_ADDRESS)
                            End If
                        End If
                    Else
                        sAddress = cAddress.Address
                    End If
                    getSender = sAddress
                Catch ex As Exception
                    If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                End Try
                ' The reply is closed with olDiscard so the temporary reply is thrown away rather
                ' than kept.
                cOmailReply.Close(Outlook.OlInspectorClose.olDiscard)
                Marshal.ReleaseComObject(cOmailReply)
            Catch ex As Exception
                If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
            End Try

        Else

            'OMAIL ANTWOORD SENDER ADRES - THIS CAUSES PROBLEMS WITH EXCHANGE ADDRESSES
            Try
                Dim cOmailReply As Object = xOmail.Reply
                Try
                    Dim cAddress As Outlook.AddressEntry = cOmailReply.Recipients(1).AddressEntry

                    If cAddress.Type = "EX" Then
                        getSender = mSMTP.GetMAPIProp(cAddress.MAPIOBJECT, mSMTP.MAPI.PR_SMTP_ADDRESS)
                    Else
                        getSender = cAddress.Address
                    End If
                Catch ex As Exception
                    If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                End Try

                cOmailReply.Close(Outlook.OlInspectorClose.olDiscard)
                Marshal.ReleaseComObject(cOmailReply)
            Catch ex As Exception
                If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
            End Try

        End If
    End Function

    ''' <summary>
    ''' Reads the mail values that BuildIndex maps to the index fields. A mail whose sender is the
    ''' current user counts as sent, and its first recipient is then the user it is filed under.
    ''' Dates follow myCult, with the time only when TIMEINDATE is set. False when the item cannot be
    ''' read as a mail.
    ''' </summary>
    Friend Function GetMailValues(ByVal xMail As Object) As Boolean
        Try
            ' Appending "" turns a Nothing property value into an empty string.
            _MailSubject = xMail.Subject & ""
            _MailBody = xMail.Body & ""
            _MailTo = xMail.To & ""
            _MailCC = xMail.CC & ""
            _MailBilling = xMail.BillingInformation & ""
            _MailMileage = xMail.Mileage & ""
            _MailSenderName = xMail.SenderName & ""
            _MailSenderAddress = mMAPI.GetSMTPSenderfromMail(xMail) & ""
            If _MailSenderAddress = "" Then _MailSenderAddress = getSender(xMail)

            Dim sMySMTP As String = getMySMTPAddress()
            _MailDomain = If(sMySMTP.Contains("@"), Mid(sMySMTP, InStr(sMySMTP, "@")), "")
            _MailWasSent = sMySMTP <> "" AndAlso String.Equals(_MailSenderAddress, sMySMTP, StringComparison.OrdinalIgnoreCase)
            If _MailWasSent Then
                ' Recipients is 1-based. A sent mail with no recipients throws here, and the
                ' function returns False.
                _MailUser = xMail.Recipients(1).Name & ""
                _MailUserAddress = xMail.Recipients(1).Address & ""
            Else
                _MailUser = _MailSenderName
                _MailUserAddress = _MailSenderAddress
            End If

            ' "G" gives date and time and "d" gives the short date, both in myCult.
            Dim sFormat As String = If(_currentConfig._UseTimeInDate, "G", "d")
            _MailSentOn = CDate(xMail.SentOn).ToString(sFormat, myCult)
            _MailReceivedTime = CDate(xMail.ReceivedTime).ToString(sFormat, myCult)
            _MailFolder = xMail.Parent.Name & ""
            _MailFullPath = xMail.Parent.FolderPath & ""

            _MailCompany = ""
            _MailName = ""
            ' The lookup uses the address chosen above, so a sent mail is matched against its
            ' recipient rather than the user.
            If _currentConfig._GetAddressBookEntries Then GetAddressbookValue(_MailUserAddress, _currentConfig._AddressBookPath)

            ' The hash of the exported mail is the key the duplicate check searches for.
            Dim sTemp As String = IO.Path.GetTempFileName()
            ' SaveAs overwrites the empty temp file with an .msg export. That file is hashed and
            ' then deleted.
            xMail.SaveAs(sTemp, Outlook.OlSaveAsType.olMSG)
            _MailMD5 = getMD5(sTemp)
            IO.File.Delete(sTemp)
            ' A new random ID is drawn on every call, so the same mail read twice gets different
            ' IDs; only the MD5 stays stable.
            _UniqueID = _GetUniqueID()
            Return True
        Catch ex As Exception
            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
            Return False
        End Try
    End Function
End Class
