Imports Microsoft.Office.Interop
Imports Microsoft.Office
Imports System.Net.Mail
Imports AddinExpress.MSO
Imports DocuWare
Imports DocuWare.Platform.ServerClient
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class AddinModule
    Inherits ADXAddinModule

    ''' <summary>
    ''' Returns the current user's SMTP address, or an empty string when it cannot be read. Exchange
    ''' ("EX") entries are resolved through the object model on host version 14 and later; older
    ''' hosts use GetSMTPAddress and then the PR_SMTP_ADDRESS property, the same order getSender
    ''' uses. GetMailValues compares this address with the sender to decide whether a mail counts as
    ''' sent, and resolvePlacholderInFolder uses it for %USEREMAIL%.
    ''' </summary>
    Private Function getMySMTPAddress() As String
        Dim mySMTP As String = ""

        Try
            Dim entry As Outlook.AddressEntry = OutlookApp.Session.CurrentUser.AddressEntry
            If entry.Type = "EX" Then
                If HostMajorVersion >= 14 Then
                    mySMTP = mMAPI.GetSMTPAddressViaOutlookObjectModel(entry, OutlookApp)
                Else
                    mySMTP = mMAPI.GetSMTPAddress(entry.Address)
                    If mySMTP = "" Then
                        mySMTP = mMAPI.GetMAPIProp(entry.MAPIOBJECT, mMAPI.MAPI.PR_SMTP_ADDRESS)
                    End If
                End If
            Else
                mySMTP = entry.Address
            End If

        Catch ex As Exception
            ' Callers treat an empty result as unknown. GetMailValues then counts no mail as sent
            ' and leaves _MailDomain empty.
            If _dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
            mySMTP = ""
        End Try

        Return mySMTP
    End Function
    ''' <summary>
    ''' Builds the store root from the Sent Items folder path. For example, "\\Mailbox\Sent Items"
    ''' keeps everything up to the backslash after the store name, giving "\\Mailbox\".
    ''' </summary>
    Private Function getMyRootAdress() As String
        Dim myRoot As String = ""

        Try
            Dim myOOM = OutlookApp.GetNamespace("MAPI")
            myRoot = myOOM.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).FolderPath
            ' The search starts at position 3 so the two leading backslashes are skipped. If no
            ' further backslash exists, InStr returns 0 and Left gives an empty string.
            myRoot = Left(myRoot, InStr(3, myRoot, "\", CompareMethod.Text))

        Catch ex As Exception
            myRoot = ""
        End Try

        Return myRoot
    End Function
    ''' <summary>
    ''' Expands %USERNAME%, %USEREMAIL% and %USERROOT% in a configured folder path. Each is matched
    ''' case-insensitively, and every occurrence is replaced because the count is -1.
    ''' </summary>
    Private Function resolvePlacholderInFolder(path As String) As String

        Dim mySMTP As String = getMySMTPAddress()
        Dim myRoot As String = getMyRootAdress()

        Dim myReturn As String
        myReturn = path
        myReturn = Replace(myReturn, "%USERNAME%", Environment.UserName, 1, -1, CompareMethod.Text)
        myReturn = Replace(myReturn, "%USEREMAIL%", mySMTP, 1, -1, CompareMethod.Text)
        If myReturn.ToUpper.Contains("%USERROOT%") Then
            ' Any "%\" in the path triggers the trim, not only one right after %USERROOT%. For
            ' "%USERROOT%\Inbox" the root "\\Mailbox\" loses its trailing backslash, so the result
            ' is "\\Mailbox\Inbox" rather than having a doubled separator.
            If myReturn.ToUpper.Contains("%\") Then
                myRoot = myRoot.TrimEnd("\".ToCharArray)
            End If
            myReturn = Replace(myReturn, "%USERROOT%", myRoot, 1, -1, CompareMethod.Text)
        End If


        Return myReturn
    End Function

    ''' <summary>
    ''' Picks the config that monitors the folder the item arrived in. "999" means no config
    ''' matched. Because the loops never exit early, the last matching config wins.
    ''' </summary>
    Public Sub NewItemInFolder(xFolder As Outlook.MAPIFolder, xItem As Object)
        Dim configID As String = "999"

        For Each aConfig As aConfig In _myConfigs
            For Each aFolder As String In aConfig._FoldersToMonitor
                aFolder = resolvePlacholderInFolder(aFolder)
                ' A backslash is appended to both sides so a configured "\Mailbox\Inbox" matches
                ' "\Mailbox\Inbox\Sub" but not "\Mailbox\Inbox2". With Contains, the configured
                ' path may also appear in the middle of the folder path.
                If (xFolder.FolderPath.ToLower & "\").Contains(aFolder.ToLower & "\") Then
                    configID = aConfig._configGUID
                End If
            Next
        Next

        If _newFolderMonitor = True Then
            ' In this mode the whole folder is processed through WorkFolder instead of just the
            ' single new item.
            WorkFolder(xFolder, configID)
        Else

            Try
                SetOutlookSecurity(True)
                Application.EnableVisualStyles()
                Application.DoEvents()

                ' **********************************************************************
                ' *** New
                ' **********************************************************************
                If configID = "999" Then
                    Try
                        ' Unmatched items go to DoItemSend only when they were sent within the
                        ' last ten minutes. A mail sent fifteen minutes ago is skipped. An item
                        ' that is not a MailItem makes DirectCast throw, which is logged here.
                        If DirectCast(xItem, Outlook.MailItem).SentOn < DateAdd(DateInterval.Minute, -10, Now) Then
                            cLogger.log("Mail too old, will be skipped")
                            Exit Sub
                        End If

                        DoItemSend(Me, xItem)

                    Catch ex As Exception
                        If _dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                    End Try

                Else
                    ' **********************************************************************
                    ' *** Delivered
                    ' **********************************************************************
                    SetCurrentConfig(New Guid(configID))
                    ' The config must be set first, because ProcessMail works against
                    ' _currentConfig. The single item is reported as one of one.
                    ProcessMail(xItem, 1, 1, True)

                End If

            Catch ex As Exception
                If _dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Processes every item in a folder with ProcessMail and, when the config asks for it, recurses
    ''' into subfolders. It returns False as soon as one item fails; the Finally block still runs.
    ''' Each nested call runs its own SetCurrentConfig at the start and its own Finally at the end.
    ''' That means myDocuWare is disposed and security is switched off after every subfolder, and
    ''' then switched on again by the next call.
    ''' </summary>
    Friend Function WorkFolder(xMapiFolder As Outlook.MAPIFolder, configID As String) As Boolean

        cLogger.log("WorkFolder " & xMapiFolder.FullFolderPath)
        SetOutlookSecurity(True)
        Application.EnableVisualStyles()

        If _dL Then cLogger.log("### Set config")
        SetCurrentConfig(New Guid(configID))

        Try
            If _dL Then cLogger.log("### Check folder")

            If xMapiFolder.Items.Count > 0 Then
                If _dL Then cLogger.log("Found " & xMapiFolder.Items.Count & " items in folder")

                For Each xItem As Object In xMapiFolder.Items
                    ' The folder's item count is passed for both count arguments.
                    If ProcessMail(xItem, xMapiFolder.Items.Count, xMapiFolder.Items.Count, True) = False Then
                        Return False
                    End If
                Next

                ' Clearing the field values here keeps the next folder's mails from inheriting
                ' values typed for this one.
                If _currentConfig._KeepValues = False Then
                    For Each xField As myDocuWare.DocuWareField In _currentConfig.myFields
                        xField._FieldValue = ""
                    Next
                End If
            End If

            If _currentConfig._monitorSubFolders Then
                For Each xSubFolder As Outlook.MAPIFolder In xMapiFolder.Folders
                    WorkFolder(xSubFolder, configID)
                Next
            End If

        Catch ex As Exception
            If _dL Then cLogger.log("Error processing Folder: " & ex.Message)
        Finally
            Try
                ' After a robot store, field values are wiped unless the config asks to keep them.
                ' Errors during this step are ignored so that disposal and the security reset
                ' still happen.
                If _currentConfig._robotStore = True And _currentConfig._keepEntriesAfterRobotStore = False Then

                    For Each xField As myDocuWare.DocuWareField In _currentConfig.myFields
                        xField._FieldValue = ""
                    Next
                End If

            Catch ex As Exception

            End Try

            Try
                myDocuWare.Dispose()

            Catch ex As Exception

            End Try

            SetOutlookSecurity(False)
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Starts an asynchronous AdvancedSearch of the Inbox and its subfolders for configuration
    ''' mails. The results arrive in adxOutlookEvents_AdvancedSearchComplete, which acts only on a
    ''' search tagged "myMailConnectSearch".
    ''' </summary>
    Friend Sub SearchConfigMail()

        Try
            Dim outlookNamespace As Outlook.NameSpace = OutlookApp.GetNamespace("MAPI")

            Try
                Dim strFilter As String = "urn:schemas:httpmail:subject LIKE '%MailConnect Configuration Mail%'"
                Dim _inbox As Outlook.MAPIFolder = outlookNamespace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)

                ' The scope must be a quoted folder path. Single quotes in the path are doubled so
                ' that they do not end the literal.
                Dim xBoxAddress As String = "'" & _inbox.FolderPath.Replace("'", "''") & "'"
                oSearch = OutlookApp.AdvancedSearch(xBoxAddress, strFilter, True, "myMailConnectSearch")

            Catch ex As Exception
                If _dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
            Finally
                Marshal.ReleaseComObject(outlookNamespace)

            End Try

        Catch ex As Exception
            If _dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Applies settings carried in configuration mails. Each mail's body must contain a key derived
    ''' from the user's mail domain; otherwise the user is asked to confirm. A mail is then checked
    ''' for ConfigPath, UpdatePath, GAPIPath and LICENSE in that order, and only the first one found
    ''' in its body is used. Only the first mail of each kind is applied; later mails of the same
    ''' kind are deleted unread. The local oSearch hides the field of the same name.
    ''' </summary>
    Friend Sub adxOutlookEvents_AdvancedSearchComplete(ByVal sender As Object, ByVal hostObj As Object) Handles adxOutlookEvents.AdvancedSearchComplete
        Dim myResults As Outlook.Results = Nothing
        Dim oSearch As Outlook.Search = Nothing
        Dim item As Object = Nothing
        Dim importedENTRY As Boolean = False
        Dim importedUPDATE As Boolean = False
        Dim importedGAPI As Boolean = False
        Dim importedLICENSE As Boolean = False

        Try
            oSearch = hostObj
            If Not oSearch Is Nothing Then
                If oSearch.Tag = "myMailConnectSearch" Then
                    myResults = oSearch.Results
                    If myResults.Count > 0 Then
                        For i As Integer = 1 To myResults.Count
                            Try
                                ' The previous result is released before the next one is fetched.
                                ' The last item is released in Finally.
                                If item IsNot Nothing Then Marshal.ReleaseComObject(item)
                                item = myResults(i)

                                Dim strBody As String = item.Body
                                Dim strSubject As String = item.Subject

                                Dim xSMTPAddress As String = ""
                                Dim xKey As String = ""

                                ' The address is resolved as in getSender, branching on _newSMTP.
                                ' The newer branch has no PR_SMTP_ADDRESS fallback.
                                Try
                                    Dim entry As Outlook.AddressEntry = OutlookApp.Session.CurrentUser.AddressEntry
                                    Dim s As String = ""
                                    If _newSMTP = True Then
                                        If entry.Type = "EX" Then
                                            If HostMajorVersion >= 14 Then
                                                s = mMAPI.GetSMTPAddressViaOutlookObjectModel(entry, OutlookApp)
                                            Else
                                                s = mMAPI.GetSMTPAddress(entry.Address)
                                            End If
                                        Else
                                            s = entry.Address
                                        End If
                                    Else
                                        If entry.Type = "EX" Then
                                            s = mSMTP.GetMAPIProp(entry.MAPIOBJECT, mSMTP.MAPI.PR_SMTP_ADDRESS)
                                        Else
                                            s = entry.Address
                                        End If
                                    End If
                                    xSMTPAddress = s

                                Catch ex As Exception
                                    If _dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                                End Try

                                If xSMTPAddress <> "" Then
                                    If xSMTPAddress.Contains("@") Then

                                        ' The key is the encrypted, upper-cased text between the
                                        ' first and second "@". It is left empty when the address
                                        ' has no "@".
                                        xKey = mCrypt.QuickEncrypt(Split(xSMTPAddress, "@")(1).ToUpper)
                                    End If
                                End If

                                ' Choosing No skips the mail without deleting it, so a later
                                ' search finds it again.
                                If xKey = "" OrElse Not strBody.Contains(xKey) Then
                                    Dim msg As String = ""
                                    Dim xSender As String = getSender(item)

                                    If isoLang = Language.English Then
                                        msg = "You have received a configuration Message for MailConnect from " & xSender & vbNewLine & "The Message does not contain a valid authentication key authenticating the sender." & vbNewLine & "Do you want to accept the settings from " & xSender
                                    Else
                                        msg = "Sie haben eine neue Konfigurationsmail für MailConnect von " & xSender & " empfangen." & vbNewLine & "Die Nachricht enthält jedoch keinen Identitäts Schlüssel für den Absender." & vbNewLine & "Wollen Sie die Einstellungen von " & xSender & " trotzdem akzeptieren?"

                                    End If
                                    If TopMostMsgBox.Show(msg, "MailConnect", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then

                                        Continue For
                                    End If

                                End If

                                ' The check runs on the upper-cased body, but InStr with Text
                                ' comparison also finds "ConfigPath=" in any casing. The value is
                                ' the text after those 11 characters, cut after the last backslash
                                ' that follows. For example, "ConfigPath=\\srv\share\conf.xml"
                                ' gives "\\srv\share\". With no backslash the result becomes "\".
                                If strBody.ToUpper.Contains("CONFIGPATH") Then
                                    If importedENTRY = True Then
                                        item.Delete()
                                    Else
                                        Dim s As String = Mid(strBody, InStr(strBody, "ConfigPath=", CompareMethod.Text) + 11)
                                        s = Mid(s, 1, InStrRev(s, "\"))
                                        If s.EndsWith("\") = False Then
                                            s = s & "\"
                                        End If

                                        Try
                                            ' Registry failures are ignored, yet the mail is still
                                            ' marked as imported and deleted below.
                                            My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect").SetValue("ConfigPath", s, Microsoft.Win32.RegistryValueKind.String)

                                            If isoLang = Language.English Then
                                                If SuperSilent = False Then TopMostMsgBox.Show("New settings for MailConnect were received. Please resart Outlook.")

                                            Else
                                                If SuperSilent = False Then TopMostMsgBox.Show("Es wurden neue Einstellungen für MailConnect empfangen. Bitte starten Sie Outlook neu.")

                                            End If
                                        Catch ex As Exception

                                        End Try

                                        importedENTRY = True
                                        item.Delete()

                                    End If

                                ElseIf strBody.ToUpper.Contains("UPDATEPATH") Then
                                    If importedUPDATE = True Then
                                        item.Delete()
                                    Else
                                        Dim s As String = Mid(strBody, InStr(strBody, "UpdatePath=", CompareMethod.Text) + 11)
                                        s = Mid(s, 1, InStrRev(s, "\"))
                                        If s.EndsWith("\") = False Then
                                            s = s & "\"
                                        End If

                                        ' The update path is stored only when the directory
                                        ' exists. In that case it also enables AutoUpdate and
                                        ' updates myUpdateController at once. The mail is deleted
                                        ' either way.
                                        If Directory.Exists(s) Then
                                            Try
                                                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect").SetValue("UpdatePath", s, Microsoft.Win32.RegistryValueKind.String)
                                                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect").SetValue("AutoUpdate", "TRUE", Microsoft.Win32.RegistryValueKind.String)

                                                myUpdateController.UpdateLocation = s

                                            Catch ex As Exception

                                            End Try
                                        End If

                                        importedUPDATE = True
                                        item.Delete()

                                    End If

                                ElseIf strBody.ToUpper.Contains("GAPIPATH") Then
                                    If importedGAPI = True Then
                                        item.Delete()
                                    Else
                                        ' The offset is 9, the length of "GAPIPath=". The stored
                                        ' value also updates _gapiPath directly.
                                        Dim s As String = Mid(strBody, InStr(strBody, "GAPIPath=", CompareMethod.Text) + 9)
                                        s = Mid(s, 1, InStrRev(s, "\"))
                                        If s.EndsWith("\") = False Then
                                            s = s & "\"
                                        End If

                                        If Directory.Exists(s) Then
                                            Try
                                                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect").SetValue("GAPIPath", s, Microsoft.Win32.RegistryValueKind.String)
                                                _gapiPath = s

                                            Catch ex As Exception

                                            End Try
                                        End If

                                        importedGAPI = True
                                        item.Delete()

                                    End If

                                ElseIf strBody.ToUpper.Contains("LICENSE") Then
                                    If importedLICENSE = True Then
                                        item.Delete()
                                    Else
                                        ' Everything after "LICENSE=" (8 characters) to the end of
                                        ' the body is handed to InstallLic untrimmed.
                                        Dim s As String = Mid(strBody, InStr(strBody, "LICENSE=", CompareMethod.Text) + 8)

                                        InstallLic(s)

                                        importedLICENSE = True
                                        item.Delete()

                                    End If

                                End If

                            Catch ex As Exception
                                If _dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                            End Try
                        Next

                    End If

                End If

            End If

        Catch ex As Exception
            If _dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

            ' A failure outside the per-item handling stops the whole import. It is reported to
            ' the user unless SuperSilent is set.
            If SuperSilent = False Then TopMostMsgBox.Show("Import Settings Error - " & ex.Message)

        Finally
            ' The results, the last fetched item and the search are released here, whether or not
            ' the import finished.
            If Not myResults Is Nothing Then
                Marshal.ReleaseComObject(myResults)

            End If
            If Not item Is Nothing Then
                Marshal.ReleaseComObject(item)

            End If

            If Not oSearch Is Nothing Then
                Marshal.ReleaseComObject(oSearch)

            End If

        End Try

    End Sub
End Class
