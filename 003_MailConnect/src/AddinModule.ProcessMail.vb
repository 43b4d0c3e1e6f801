' Takes one Outlook mail through archiving. It reads the mail's values and builds the index
' (GetMailValues, BuildIndex), can check for an earlier copy, and then either shows the fMail form
' or stores the mail automatically through SaveMail or SaveMailSingle. After a store it edits the
' item in place: it removes attachments, appends a footer with the document ID and an optional web
' client link, adds a subject prefix, writes BillingInformation, sets a category and may delete
' the mail. Per-mail results travel through the shared mMail object, which is reset first, and
' mMail._currentConfig holds the options. True is returned for stored or skipped mails and False
' for failure or cancel, and the Finally block cleans up and disposes myDocuWare after the last
' mail of a batch.
Imports AddinExpress.MSO
Imports AddinExpress.XL
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Imports System.Text

Imports System.IO

Partial Public Class AddinModule
    Inherits ADXAddinModule

    ''' <summary>
    ''' xMail is late-bound as Object, so members such as Attachments, Close and BillingInformation
    ''' resolve at run time, and a wrong item type fails only when a member is used. iCounter acts
    ''' as the batch size and iCount as this mail's position: iCounter &gt; 1 enables the batch-only
    ''' skips, and iCount = iCounter marks the last mail. isAutomatic only widens the silent skip
    ''' for mails that carry an earlier billing mark.
    ''' </summary>
    Private Function ProcessMail(ByVal xMail As Object, ByVal iCount As Integer, ByVal iCounter As Integer, Optional isAutomatic As Boolean = False) As Boolean
        ' The per-mail results in mMail are cleared before anything else. Later steps read
        ' wasStored, wasEmailStored, storedDocID, storedDocIDMSG and wasAttachment, and values
        ' left over from the previous mail would change the footer, the BillingInformation and
        ' which attachments count as stored.
        mMail.wasStored = False
        mMail.wasEmailStored = False
        mMail.storedDocID = ""
        mMail.storedDocIDMSG = ""
        mMail.wasAttachment.Clear()
        mMail._FilesToSave.Clear()
        ' This becomes True only when the user confirms a second store after the index duplicate
        ' check. It then bypasses the _MailBilling/_MailMileage duplicate question further down,
        ' so the user is not asked twice about the same mail.
        Dim DoubleProcessed As Boolean = False
        ' The wait cursor stays on through value reading, indexing and the duplicate lookup. It is
        ' switched off before the preview or form appears, and Finally switches it off again on
        ' every exit path.
        Application.UseWaitCursor = True
        Try

            cLogger.log("Process: GetMailValues")

            ' When GetMailValues returns False, nothing else runs and control drops to the final
            ' Return False, still passing through Finally.
            If GetMailValues(xMail) Then
                cLogger.log("Process: GetMailValues Done")
                cLogger.log("Process: BuildIndex")
                ' BuildIndex must succeed before anything is stored or checked; a False result
                ' returns False at once.
                If BuildIndex() Then
                    cLogger.log("Process: BuildIndex Done")

                    ' In the duplicate check by index value, only the first configured field whose
                    ' source is DocuWare_Idx and whose value is not empty is looked up. Exit For
                    ' follows that field whatever the lookup returns.
                    If mMail._currentConfig._CheckDoubleEntries Then
                        cLogger.log("Process: CheckDouble")
                        'Prüfung auf Doppeleniträge

                        For Each item As myDocuWare.DocuWareField In mMail._currentConfig.myFields
                            Try
                                If item._ValueMailProp = GetMailPropertyValue.DocuWare_Idx AndAlso item._FieldValue <> "" Then
                                    ' CheckDouble yields who stored the earlier copy, or an empty
                                    ' string when none was found. Only a non-empty result leads to
                                    ' the questions below.
                                    Dim sStoredBy As String = myDocuWare.CheckDouble(item._FieldName, item._FieldValue)
                                    If sStoredBy <> "" Then

                                        ' In a batch (iCounter > 1) with _SkipSilent, an existing
                                        ' copy skips this mail without any dialog and returns
                                        ' True, like every other skip.
                                        If mMail._currentConfig._SkipSilent And iCounter > 1 Then
                                            Return True
                                        End If

                                        Dim sMSG As String
                                        ' Any language other than English gets the German wording,
                                        ' here and in every other message of this method.
                                        If mMail.isoLang = MailConnect.mMail.Language.English Then
                                            sMSG = "The Email was already stored by " & sStoredBy & vbNewLine & "Store again?"
                                        Else
                                            sMSG = "Die Email wurde bereits archiviert von " & sStoredBy & vbNewLine & "Erneut archivieren?"
                                        End If
                                        ' Answering No to a second store still offers the
                                        ' configured after-store actions. Answering Yes marks
                                        ' DoubleProcessed and continues into normal storing.
                                        If TopMostMsgBox.Show(sMSG, "MailConnect", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                                            sMSG = ""

                                            If mMail._currentConfig._DoPreview Then
                                                xMail.Close(Outlook.OlInspectorClose.olSave)

                                            End If
                                            ' The follow-up question is built from pieces that
                                            ' each start with a space. _DeleteMail alone gives the
                                            ' delete wording; otherwise _StripMail and a non-empty
                                            ' _DoneMailPrefix add their parts, joined by " and ".
                                            ' For example, both set gives a question naming
                                            ' removing the attachments and marking the email as
                                            ' stored. When none applies, sMSG stays empty and
                                            ' nothing is asked.
                                            If mMail.isoLang = MailConnect.mMail.Language.English Then
                                                If mMail._currentConfig._DeleteMail Then
                                                    sMSG = sMSG & " delete the email"

                                                Else
                                                    If mMail._currentConfig._StripMail Then
                                                        sMSG = sMSG & " remove the attachments"

                                                    End If
                                                    If mMail._currentConfig._DoneMailPrefix <> "" Then
                                                        If sMSG <> "" Then
                                                            sMSG = sMSG & " and "
                                                        End If
                                                        sMSG = sMSG & " mark the email as stored"

                                                    End If
                                                End If
                                                If sMSG <> "" Then
                                                    sMSG = "Do you want to" & sMSG & "?"
                                                End If

                                            Else

                                                ' The German assembly follows the same rules as the
                                                ' English branch: delete alone, otherwise strip
                                                ' and/or mark, and an empty result when no action is
                                                ' configured.
                                                If mMail._currentConfig._DeleteMail Then
                                                    sMSG = sMSG & " die Email löschen"

                                                Else
                                                    If mMail._currentConfig._StripMail Then
                                                        sMSG = sMSG & " die Attachments entfernen"

                                                    End If
                                                    If mMail._currentConfig._DoneMailPrefix <> "" Then
                                                        If sMSG <> "" Then
                                                            sMSG = sMSG & " und "
                                                        End If
                                                        sMSG = sMSG & " die Email als archiviert markieren"

                                                    End If
                                                End If
                                                If sMSG <> "" Then
                                                    sMSG = "Wollen Sie" & sMSG & "?"
                                                End If

                                            End If
                                            ' An empty question means no follow-up action is
                                            ' configured, so the mail is skipped with True. Yes
                                            ' jumps to FinishMail, which runs the body, subject,
                                            ' billing, category and delete steps without a new
                                            ' store. No skips the mail.
                                            If sMSG <> "" Then
                                                If TopMostMsgBox.Show(sMSG, "MailConnect", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                                    GoTo FinishMail
                                                Else
                                                    Return True

                                                End If
                                            Else
                                                Return True

                                            End If

                                        Else
                                            DoubleProcessed = True

                                        End If

                                    End If
                                    Exit For

                                End If

                            Catch ex As Exception
                                ' A failing lookup is only logged (when _dL is on). Exit For is
                                ' then not reached, so the loop goes on to test the next field.
                                If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                            End Try

                        Next
                        cLogger.log("Process: CheckDouble Done")

                    End If

                Else
                    Return False

                End If
                ' From here on, dialogs, the preview and the form can appear, so the wait cursor
                ' is dropped before them.
                Application.UseWaitCursor = False

                ' Robot stores never open the preview. Display(False) opens the inspector without
                ' blocking, and DoEvents lets Outlook draw it before the next dialog or form
                ' appears.
                If Not mMail._currentConfig._robotStore Then
                    Try
                        If mMail._currentConfig._DoPreview Then
                            cLogger.log("Process: DisplayMail")
                            xMail.Display(False)
                            System.Windows.Forms.Application.DoEvents()

                        End If
                    Catch ex As Exception
                        If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                    End Try
                End If
                ' This second duplicate check runs only when the user has not already confirmed a
                ' repeat store above.
                If Not DoubleProcessed Then
                    cLogger.log("Process: CheckDoubleProcessed")

                    'Pruefung auf Doppeleintrag MailBilling
                    If mMail._MailBilling <> "" Or mMail._MailMileage <> "" Then
                        ' VB evaluates And before Or, so this reads isAutomatic Or (_SkipSilent
                        ' And iCounter > 1). Automatic runs and silent batches skip the mail with
                        ' True, after closing an open preview.
                        If isAutomatic Or mMail._currentConfig._SkipSilent And iCounter > 1 Then
                            Try
                                If mMail._currentConfig._DoPreview Then
                                    xMail.Close(Outlook.OlInspectorClose.olSave)

                                End If
                            Catch ex As Exception
                                If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                            End Try

                            Return True

                        Else
                            Dim sMSGx As String = ""
                            If mMail.isoLang = MailConnect.mMail.Language.English Then
                                sMSGx = "The Email has already been stored. Store again?"

                            Else
                                sMSGx = "Die Email wurde bereits archiviert. Wollen Sie diese erneut archivieren?"

                            End If
                            ' In interactive mode No skips the mail, and Yes carries on toward
                            ' storing.
                            If TopMostMsgBox.Show(sMSGx, "MailConnect", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                                Return True

                            End If
                        End If
                    End If
                    cLogger.log("Process: CheckDoubleProcessed Done")

                End If

                ' With _SkipNonOne, a mail with more than one attachment is skipped, but only in a
                ' batch. VB's And evaluates both operands, so Attachments.Count is read even for
                ' single-mail runs.
                If (mMail._currentConfig._SkipNonOne) AndAlso (xMail.Attachments.Count > 1 And iCounter > 1) Then
                    Return True

                End If
                ' With _SkipNonPDF in a batch, the mail is skipped as soon as any attachment's
                ' extension lacks "PDF". A mail with no attachments never enters the loop and is
                ' not skipped.
                If (mMail._currentConfig._SkipNonPDF) AndAlso iCounter > 1 Then
                    Dim i As Integer
                    For i = xMail.Attachments.Count To 1 Step -1
                        ' The test is a substring check on the upper-cased extension. "Scan.pdf"
                        ' gives ".PDF" and passes, while "notes.txt" gives ".TXT" and skips the
                        ' whole mail.
                        If Not IO.Path.GetExtension(xMail.Attachments(i).FileName).ToUpper.Contains("PDF") Then

                            Return True

                        End If
                    Next

                End If

                ' _ShowForm chooses between the interactive fMail form and the automatic
                ' SaveMail/SaveMailSingle branch further down. Both end in similar after-store
                ' steps on the item.
                If mMail._currentConfig._ShowForm Then
                    'Maske vorbereiten
                    cLogger.log("Process: ShowForm")
                    Dim stripAttach As Boolean
                    ' stripAttach starts from _robotStore and is handed to the form. Under
                    ' _SkipNonOne, a mail with more than one attachment turns it off.
                    stripAttach = mMail._currentConfig._robotStore

                    If mMail._currentConfig._SkipNonOne Then
                        If xMail.Attachments.Count > 1 Then
                            stripAttach = False
                        End If
                    End If

                    If mMail._currentConfig._SkipNonPDF Then
                        If iCounter > 1 Then
                            Dim i As Integer
                            For i = xMail.Attachments.Count To 1 Step -1
                                If Not IO.Path.GetExtension(xMail.Attachments(i).FileName).ToUpper.Contains("PDF") Then
                                    stripAttach = False

                                End If
                            Next

                        End If
                    End If
                    cLogger.log("Process: ShowForm Create")
                    ' DialogResult is read right after New, so the form's constructor is where the
                    ' dialog runs and the user stores or cancels.
                    Dim myForm As fMail = New fMail(xMail, stripAttach, mMail.isoLang, Me)
                    cLogger.log("Process: ShowForm Done")

                    ' Cancel does not mean nothing was stored: mMail.wasStored can be True, and
                    ' then the after-store actions are still offered.
                    If myForm.DialogResult = Windows.Forms.DialogResult.Cancel Then
                        ' When stripAttach survived the checks above and _robotStoreSkip is set,
                        ' cancel returns False at once without the later questions. Finally still
                        ' closes the preview.
                        If stripAttach And mMail._currentConfig._robotStoreSkip Then
                            Return False

                        End If
                        ' Closing the preview can fail, for example when the inspector is already
                        ' gone. That error is dropped without logging.
                        Try
                            If mMail._currentConfig._DoPreview Then
                                xMail.Close(Outlook.OlInspectorClose.olSave)
                            End If
                        Catch ex As Exception

                        End Try

                        ' Uses the same message assembly as in the duplicate check. An empty
                        ' message asks nothing, and a No or empty message falls through to the
                        ' batch question below.
                        If mMail.wasStored Then
                            Dim sMSG As String = ""
                            If mMail.isoLang = MailConnect.mMail.Language.English Then

                                If mMail._currentConfig._DeleteMail Then
                                    sMSG = sMSG & " delete the email"

                                Else
                                    If mMail._currentConfig._StripMail Then
                                        sMSG = sMSG & " remove the attachments"

                                    End If
                                    If mMail._currentConfig._DoneMailPrefix <> "" Then
                                        If sMSG <> "" Then
                                            sMSG = sMSG & " and "
                                        End If
                                        sMSG = sMSG & " mark the email as stored"

                                    End If
                                End If
                                If sMSG <> "" Then
                                    sMSG = "Do you want to" & sMSG & "?"
                                End If

                            Else

                                If mMail._currentConfig._DeleteMail Then
                                    sMSG = sMSG & " die Email löschen"

                                Else
                                    If mMail._currentConfig._StripMail Then
                                        sMSG = sMSG & " die Attachments entfernen"

                                    End If
                                    If mMail._currentConfig._DoneMailPrefix <> "" Then
                                        If sMSG <> "" Then
                                            sMSG = sMSG & " und "
                                        End If
                                        sMSG = sMSG & " die Email als archiviert markieren"

                                    End If
                                End If
                                If sMSG <> "" Then
                                    sMSG = "Wollen Sie" & sMSG & "?"
                                End If

                            End If
                            If sMSG <> "" Then
                                If TopMostMsgBox.Show(sMSG, "MailConnect", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                    GoTo FinishMail
                                End If
                            End If
                        End If

                        ' With more mails to come (iCount < iCounter, for example mail 2 of 5),
                        ' the user may stop the batch, which returns False. No falls through,
                        ' disposes the form and returns True. A single or last mail returns False
                        ' straight away.
                        If iCount < iCounter Then
                            Dim sMSG As String = ""
                            If mMail.isoLang = MailConnect.mMail.Language.English Then
                                sMSG = "Do you want to cancel storing the selected emails?"

                            Else
                                sMSG = "Wollen Sie die Archivierung der ausgewählten Emails abbrechen?"

                            End If
                            If TopMostMsgBox.Show(sMSG, "MailConnect", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                Return False
                            End If

                        Else
                            Return False

                        End If

                    Else
' FinishMail is also reached by GoTo from the duplicate check and from the cancel path, so this
' block can run even when nothing was stored in this call.
FinishMail:
                        Try
                            Dim docIDField As String = ""
                            ' Picks the index field that carries the mail's identity. For a sent
                            ' mail only _ValueMailPropSent is checked, because Continue For skips
                            ' the received-mail test; otherwise _ValueMailProp is used. For
                            ' example, a sent mail with field "MAILID" mapped to DocuWare_Idx for
                            ' sent items gives docIDField = "MAILID". With no match, docIDField
                            ' stays empty.
                            For Each myField As myDocuWare.DocuWareField In mMail._currentConfig.myFields

                                If mMail._MailWasSent Then
                                    If myField._ValueMailPropSent = GetMailPropertyValue.DocuWare_Idx Then
                                        docIDField = myField._FieldName

                                        Exit For

                                    Else
                                        Continue For
                                    End If
                                End If

                                If myField._ValueMailProp = GetMailPropertyValue.DocuWare_Idx Then

                                    docIDField = myField._FieldName
                                    Exit For

                                End If

                            Next

                            ' _doNotEdit skips all body and subject changes. The billing, category
                            ' and delete steps below still run.
                            If mMail._currentConfig._doNotEdit = False Then
                                Dim sWebClientURL As String = ""
                                ' The web client link is built only when _UseWebCLient and
                                ' _URLinBody are both set and a URL is configured. Otherwise
                                ' sWebClientURL stays empty and the footer has no link.
                                If mMail._currentConfig._UseWebCLient = True And mMail._currentConfig._URLinBody = True Then

                                    If mMail._currentConfig._WebCLientURL <> "" Then

                                        Try
                                            Dim sWebClientURLx As String = ""
                                            Dim sMailMD5x As String = ""
                                            Dim sDWfieldx As String = ""
                                            Dim sQueryx As String = ""

                                            ' With an identifying field, the link carries a search
                                            ' query. The text [FIELD]="<_MailMD5>" (for example
                                            ' [MAILID]="ab12") is turned into bytes with the
                                            ' system default code page, because
                                            ' ASCIIEncoding.Default is Encoding.Default, and
                                            ' appended in Base64 as &q=.
                                            If docIDField <> "" Then

                                                sWebClientURLx = mMail._currentConfig._WebCLientURL
                                                sMailMD5x = mMail._MailMD5
                                                sDWfieldx = docIDField
                                                sQueryx = "[" & sDWfieldx & "]=" & """" & sMailMD5x & """"
                                                sQueryx = "&q=" & Convert.ToBase64String(System.Text.ASCIIEncoding.Default.GetBytes(sQueryx))

                                            Else
                                                ' Without an identifying field, "p=RLV" in the
                                                ' configured URL is swapped for "p=V" and
                                                ' storedDocID is appended as &did=.
                                                sWebClientURLx = mMail._currentConfig._WebCLientURL
                                                sMailMD5x = mMail.storedDocID
                                                sDWfieldx = docIDField
                                                sWebClientURLx = Replace(sWebClientURLx, "p=RLV", "p=V")

                                                sQueryx = "&did=" & sMailMD5x

                                            End If
                                            ' An exception before this line leaves sWebClientURL
                                            ' empty, so the footer is written without a link.
                                            sWebClientURL = sWebClientURLx & sQueryx

                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If

                                ' stextAdd collects one line per removed attachment for the top of
                                ' the body. The footer names the configuration, storedDocIDMSG and
                                ' the current date and time in the current culture's format, and
                                ' the link comes in a plain and an HTML form to match the body
                                ' format.
                                Dim stextAdd As New StringBuilder
                                Dim sFooter As String = ""
                                Dim sFooterLinkHtml As String = ""
                                Dim sFooterLinkText As String = ""
                                If mMail.isoLang = MailConnect.mMail.Language.English Then

                                    sFooter = "Stored with MailConnect" & " (" & mMail._currentConfig._configName & ") " & "DocID " & mMail.storedDocIDMSG & " - " & Now
                                    If sWebClientURL <> "" Then
                                        sFooterLinkText = sFooterLinkText & vbNewLine & vbNewLine & "To open click here: " & sWebClientURL
                                        sFooterLinkHtml = sFooterLinkHtml & " - " & "<a href=" & """" & sWebClientURL & """" & ">" & "To open click here" & "</a>"
                                    End If

                                Else

                                    sFooter = "Archiviert mit MailConnect" & " (" & mMail._currentConfig._configName & ") " & "DocID " & mMail.storedDocIDMSG & " - " & Now
                                    If sWebClientURL <> "" Then
                                        sFooterLinkText = sFooterLinkText & vbNewLine & vbNewLine & "Zum Öffnen hier klicken: " & sWebClientURL
                                        sFooterLinkHtml = sFooterLinkHtml & " - " & "<a href=" & """" & sWebClientURL & """" & ">" & "Zum Öffnen hier klicken" & "</a>"
                                    End If

                                End If

                                ' Attachments are walked from the last index down to 1 because the
                                ' collection is 1-based and deleting shifts the later items.
                                ' Counting upward would skip the item after each deletion.
                                If mMail._currentConfig._StripMail Then
                                    ' One Try wraps the whole loop here, so an error on one
                                    ' attachment stops the remaining removals silently. The
                                    ' automatic branch catches per attachment instead.
                                    Try
                                        For i As Integer = xMail.Attachments.Count To 1 Step -1

                                            ' An attachment counts as unstored when its file name
                                            ' is not in wasAttachment and the mail was not stored
                                            ' whole in _MailFormat 0. Unstored ones are kept
                                            ' silently with _keepUnstoredAttachments, or else
                                            ' removed only after a Yes. Stored ones are removed
                                            ' without asking.
                                            If Not mMail.wasAttachment.Contains(xMail.Attachments(i).FileName) And Not (mMail.wasEmailStored And mMail._currentConfig._MailFormat = 0) Then

                                                Dim sMSGDELx As String = ""
                                                If mMail.isoLang = MailConnect.mMail.Language.English Then
                                                    sMSGDELx = "The Attachment " & """" & xMail.Attachments(i).FileName & """" & " was not stored." & vbNewLine & _
                                                        "Do you want to delete the Attachment anyway?"
                                                Else
                                                    sMSGDELx = "Das Attachment """ & xMail.Attachments(i).FileName & """" & " wurde nicht archiviert." & vbNewLine & _
                                                        "Wollen Sie es trotzdem entfernen?"

                                                End If
                                                If Not mMail._currentConfig._keepUnstoredAttachments Then
                                                    If TopMostMsgBox.Show(sMSGDELx, "MailConnect", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                                        If mMail.isoLang = MailConnect.mMail.Language.English Then
                                                            stextAdd.AppendLine("Removed Attachment: " & xMail.Attachments(i).FileName)
                                                        Else

                                                            stextAdd.AppendLine("Entferntes Attachment: " & xMail.Attachments(i).FileName)
                                                        End If

                                                        ' The note line is written before Delete because
                                                        ' FileName cannot be read from the attachment
                                                        ' afterwards.
                                                        xMail.Attachments(i).Delete()

                                                    End If

                                                End If
                                            Else
                                                If mMail.isoLang = MailConnect.mMail.Language.English Then
                                                    stextAdd.AppendLine("Removed Attachment: " & xMail.Attachments(i).FileName)
                                                Else

                                                    stextAdd.AppendLine("Entferntes Attachment: " & xMail.Attachments(i).FileName)
                                                End If

                                                xMail.Attachments(i).Delete()

                                            End If

                                        Next

                                    Catch ex As Exception

                                    End Try
                                    Try
                                        ' sFooter is set in both language branches, so the body is
                                        ' always extended at this point. Removed-attachment lines
                                        ' go on top and the archive footer goes at the bottom.
                                        If stextAdd.ToString <> "" Or sFooter <> "" Then
                                            ' For HTML bodies, the removal notes have their line
                                            ' breaks turned into <br> and the HTML link is used.
                                            ' Plain bodies get the text link with line breaks.
                                            If xMail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                                                xMail.HTMLBody = Replace(stextAdd.ToString, vbNewLine, "<br>") & "<br>" & xMail.HTMLBody & "<br>" & sFooter & sFooterLinkHtml

                                            Else

                                                xMail.Body = stextAdd.ToString & vbNewLine & xMail.Body & vbNewLine & sFooter & sFooterLinkText
                                            End If
                                        End If

                                        ' Save persists the attachment deletions and the body
                                        ' change together. If the body assignment throws, this
                                        ' Save is skipped and the error is logged.
                                        xMail.Save()
                                    Catch ex As Exception
                                        If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                                    End Try

                                Else
                                    Try
                                        ' Without stripping, only the footer is appended. sFooter
                                        ' is set in both language branches, so this always extends
                                        ' the body.
                                        If sFooter <> "" Then
                                            If xMail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                                                xMail.HTMLBody = xMail.HTMLBody & "<br>" & sFooter & sFooterLinkHtml

                                            Else
                                                xMail.Body = xMail.Body & vbNewLine & sFooter & sFooterLinkText
                                            End If
                                        End If
                                        xMail.Save()
                                    Catch ex As Exception
                                        If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                                    End Try
                                End If
                                ' The subject prefix is a template. Each {FIELDNAME} (field name
                                ' upper-cased) is replaced with that field's current value, and
                                ' {DWDOCID} with storedDocIDMSG. Replace compares
                                ' case-sensitively, so placeholders must be upper case in
                                ' _DoneMailPrefix. For example, "[Archived {DWDOCID}]" with
                                ' storedDocIDMSG "4711" becomes "[Archived 4711]".
                                Dim sSubjectPrefix As String = ""
                                Try
                                    sSubjectPrefix = mMail._currentConfig._DoneMailPrefix
                                    For Each myField As myDocuWare.DocuWareField In mMail._currentConfig.myFields
                                        If myField._FieldName.ToString <> "" Then
                                            sSubjectPrefix = Replace(sSubjectPrefix, "{" & myField._FieldName.ToUpper & "}", myField._FieldValue)

                                        End If
                                    Next
                                    If mMail.storedDocIDMSG <> "" Then
                                        sSubjectPrefix = Replace(sSubjectPrefix, "{DWDOCID}", mMail.storedDocIDMSG)

                                    End If

                                    ' An empty prefix leaves the subject untouched. A Nothing
                                    ' subject gets the prefix alone, because StartsWith cannot be
                                    ' called on Nothing.
                                    If sSubjectPrefix <> "" Then
                                        If xMail.Subject Is Nothing Then
                                            xMail.Subject = sSubjectPrefix
                                        ElseIf xMail.Subject.StartsWith(mMail._currentConfig._DoneMailPrefix & " ") = False Then

                                            xMail.Subject = sSubjectPrefix & " " & xMail.Subject
                                        End If

                                    End If
                                Catch ex As Exception
                                    If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                                    xMail.Subject = sSubjectPrefix

                                End Try
                            End If

                            ' BillingInformation holds three parts joined by "||". The first is
                            ' the web client URL, or _myGUID when no web client is used. The
                            ' second is "MD5:" plus _MailMD5 when an identifying field exists, or
                            ' storedDocID otherwise. The third is the field name. For example, a
                            ' GUID setup with field "MAILID" gives
                            ' "<GUID>||MD5:<_MailMD5>||MAILID", and without a field the text ends
                            ' in "||".
                            Try
                                If mMail._currentConfig._UseWebCLient = True And mMail._currentConfig._WebCLientURL <> "" Then

                                    If docIDField <> "" Then

                                        xMail.BillingInformation = mMail._currentConfig._WebCLientURL & "||" & "MD5:" & mMail._MailMD5 & "||" & docIDField
                                    Else
                                        xMail.BillingInformation = mMail._currentConfig._WebCLientURL & "||" & mMail.storedDocID & "||" & docIDField
                                    End If
                                Else
                                    If docIDField <> "" Then
                                        xMail.BillingInformation = mMail._currentConfig._myGUID & "||" & "MD5:" & mMail._MailMD5 & "||" & docIDField
                                    Else
                                        xMail.BillingInformation = mMail._currentConfig._myGUID & "||" & mMail.storedDocID & "||" & docIDField
                                    End If
                                End If

                            Catch ex As Exception
                                If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                            End Try

                            Try
                                'Category setzen
                                Dim sStoredwith As String = ""
                                If mMail.isoLang = MailConnect.mMail.Language.English Then
                                    sStoredwith = "Stored with MailConnect"
                                Else
                                    sStoredwith = "Archiviert mit MailConnect"

                                End If

                                ' PropertyAccessor is not available in Outlook 2003, so the
                                ' property write and the category step are skipped when
                                ' _office2003 is set.
                                If mMail._office2003 = False Then
                                    Try

                                        Const PR_NON_SEND_OPTIONS As String = "http://schemas.microsoft.com/mapi/proptag/0x10800003"
                                        Const EVERYONE As Integer = 268 ' &H10C
                                        Dim oM As Outlook.MailItem
                                        ' Assigning the Object to Outlook.MailItem throws for
                                        ' other item types. That error is logged, and the category
                                        ' step, in its own Try, still runs.
                                        oM = xMail
                                        ' The item is saved right after the property write, so the
                                        ' setting is kept even if a later step fails.
                                        oM.PropertyAccessor.SetProperty(PR_NON_SEND_OPTIONS, EVERYONE)
                                        oM.Save()

                                    Catch ex As Exception
                                        If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                                    End Try
                                    Try

                                        ' The category is added only once. An existing list gets "
                                        ' ;" plus the text unless it already contains it, and an
                                        ' empty list gets the text alone.
                                        If xMail.Categories <> "" Then
                                            If xMail.Categories.Contains(sStoredwith) = False Then
                                                xMail.Categories &= " ;" & sStoredwith
                                            End If

                                        Else
                                            xMail.Categories = sStoredwith
                                        End If
                                    Catch ex As Exception

                                    End Try
                                End If

                            Catch ex As Exception
                                If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                            End Try
                            ' An error escaping the inner Try blocks skips the rest of this block
                            ' and is logged. The delete step below has its own Try and still runs.
                            xMail.Save()
                        Catch ex As Exception
                            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                        End Try

                        Try
                            ' In the interactive path, deletion needs a Yes when only attachments
                            ' were stored (wasEmailStored False). When the mail itself was stored,
                            ' it is deleted, with one silent retry on failure.
                            If mMail._currentConfig._DeleteMail Then

                                If mMail.wasEmailStored = False Then
                                    Dim sMSG As String = ""
                                    If mMail.isoLang = MailConnect.mMail.Language.English Then
                                        sMSG = "Only Attachments were stored. Do you want to delete the Email anyway?"
                                    Else
                                        sMSG = "Es wurden nur Attachments archiviert. Wollen Síe die Email trotzdem löschen?"
                                    End If
                                    If TopMostMsgBox.Show(sMSG, "MailConnect", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                        xMail.Delete()
                                    End If
                                Else
                                    Try
                                        xMail.Delete()
                                    Catch
                                        Try
                                            xMail.Delete()
                                        Catch

                                        End Try
                                    End Try
                                End If

                            End If

                        Catch ex As Exception
                            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                        End Try
                    End If

                    ' The form is disposed after a store, a cancel or a FinishMail run. Errors
                    ' here are only logged.
                    Try
                        myForm.Dispose()
                    Catch ex As Exception
                        If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                    End Try
                Else
                    ' In the automatic branch, _storeSeperate picks SaveMailSingle and otherwise
                    ' SaveMail. Only a True result runs the after-store steps, and a False result
                    ' still ends in Return True.
                    Dim autoStored As Boolean = False
                    If mMail._currentConfig._storeSeperate Then
                        autoStored = SaveMailSingle(xMail)

                    Else
                        autoStored = SaveMail(xMail)

                    End If

                    If autoStored Then
                        Try
                            'Html Body erweitern
                            Dim docIDField As String = ""
                            ' Uses the same identifying-field choice as in FinishMail: the first
                            ' match on the sent or received mapping, depending on _MailWasSent.
                            For Each myField As myDocuWare.DocuWareField In mMail._currentConfig.myFields

                                If mMail._MailWasSent Then
                                    If myField._ValueMailPropSent = GetMailPropertyValue.DocuWare_Idx Then
                                        docIDField = myField._FieldName

                                        Exit For

                                    Else
                                        Continue For
                                    End If
                                End If

                                If myField._ValueMailProp = GetMailPropertyValue.DocuWare_Idx Then

                                    docIDField = myField._FieldName
                                    Exit For

                                End If

                            Next

                            ' From here the steps follow FinishMail, with differences in how
                            ' errors are caught and in the delete rule.
                            If mMail._currentConfig._doNotEdit = False Then

                                Dim sWebClientURL As String = ""
                                If mMail._currentConfig._UseWebCLient = True And mMail._currentConfig._URLinBody = True Then

                                    If mMail._currentConfig._WebCLientURL <> "" Then

                                        Try
                                            Dim sWebClientURLx As String = ""
                                            Dim sMailMD5x As String = ""
                                            Dim sDWfieldx As String = ""
                                            Dim sQueryx As String = ""

                                            ' Builds the same link as in FinishMail: an &q= query
                                            ' on the identifying field and _MailMD5, or "p=V" with
                                            ' &did= and storedDocID.
                                            If docIDField <> "" Then

                                                sWebClientURLx = mMail._currentConfig._WebCLientURL
                                                sMailMD5x = mMail._MailMD5
                                                sDWfieldx = docIDField
                                                sQueryx = "[" & sDWfieldx & "]=" & """" & sMailMD5x & """"
                                                sQueryx = "&q=" & Convert.ToBase64String(System.Text.ASCIIEncoding.Default.GetBytes(sQueryx))

                                            Else
                                                sWebClientURLx = mMail._currentConfig._WebCLientURL
                                                sMailMD5x = mMail.storedDocID
                                                sDWfieldx = docIDField
                                                sWebClientURLx = Replace(sWebClientURLx, "p=RLV", "p=V")

                                                sQueryx = "&did=" & sMailMD5x

                                            End If
                                            sWebClientURL = sWebClientURLx & sQueryx

                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If

                                Dim stextAdd As New StringBuilder
                                Dim sFooter As String = ""
                                Dim sFooterLinkHtml As String = ""
                                Dim sFooterLinkText As String = ""
                                If mMail.isoLang = MailConnect.mMail.Language.English Then

                                    sFooter = "Stored with MailConnect" & " (" & mMail._currentConfig._configName & ") " & "DocID " & mMail.storedDocIDMSG & " - " & Now
                                    If sWebClientURL <> "" Then
                                        sFooterLinkText = sFooterLinkText & vbNewLine & vbNewLine & "To open click here: " & sWebClientURL
                                        sFooterLinkHtml = sFooterLinkHtml & " - " & "<a href=" & """" & sWebClientURL & """" & ">" & "To open click here" & "</a>"
                                    End If

                                Else

                                    sFooter = "Archiviert mit MailConnect" & " (" & mMail._currentConfig._configName & ") " & "DocID " & mMail.storedDocIDMSG & " - " & Now
                                    If sWebClientURL <> "" Then
                                        sFooterLinkText = sFooterLinkText & vbNewLine & vbNewLine & "Zum Öffnen hier klicken: " & sWebClientURL
                                        sFooterLinkHtml = sFooterLinkHtml & " - " & "<a href=" & """" & sWebClientURL & """" & ">" & "Zum Öffnen hier klicken" & "</a>"
                                    End If

                                End If

                                If mMail._currentConfig._StripMail Then
                                    ' Unlike the interactive branch, each attachment has its own
                                    ' Try. One failure is logged, shown unless SuperSilent, and
                                    ' the loop continues with the next lower index.
                                    For i As Integer = xMail.Attachments.Count To 1 Step -1
                                        Try

                                            ' Uses the same stored/unstored rule as in FinishMail:
                                            ' asking happens only for unstored attachments when
                                            ' _keepUnstoredAttachments is off.
                                            If Not mMail.wasAttachment.Contains(xMail.Attachments(i).FileName) And Not (mMail.wasEmailStored And mMail._currentConfig._MailFormat = 0) Then

                                                Dim sMSGDELx As String = ""
                                                If mMail.isoLang = MailConnect.mMail.Language.English Then
                                                    sMSGDELx = "The Attachment " & """" & xMail.Attachments(i).FileName & """" & " was not stored." & vbNewLine & _
                                                        "Do you want to delete the Attachment anyway?"
                                                Else
                                                    sMSGDELx = "Das Attachment """ & xMail.Attachments(i).FileName & """" & " wurde nicht archiviert." & vbNewLine & _
                                                        "Wollen Sie es trotzdem entfernen?"

                                                End If
                                                If Not mMail._currentConfig._keepUnstoredAttachments Then
                                                    If TopMostMsgBox.Show(sMSGDELx, "MailConnect", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                                        If mMail.isoLang = MailConnect.mMail.Language.English Then
                                                            stextAdd.AppendLine("Removed Attachment: " & xMail.Attachments(i).FileName)
                                                        Else

                                                            stextAdd.AppendLine("Entferntes Attachment: " & xMail.Attachments(i).FileName)
                                                        End If

                                                        xMail.Attachments(i).Delete()

                                                    End If

                                                End If
                                            Else
                                                If mMail.isoLang = MailConnect.mMail.Language.English Then
                                                    stextAdd.AppendLine("Removed Attachment: " & xMail.Attachments(i).FileName)
                                                Else

                                                    stextAdd.AppendLine("Entferntes Attachment: " & xMail.Attachments(i).FileName)
                                                End If

                                                xMail.Attachments(i).Delete()

                                            End If

                                        Catch ex As Exception
                                            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                                            If mMail.SuperSilent = False Then
                                                TopMostMsgBox.Show(ex.Message)

                                            End If
                                        End Try

                                    Next
                                    If stextAdd.ToString <> "" Or sFooter <> "" Then
                                        Try

                                            If xMail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                                                xMail.HTMLBody = Replace(stextAdd.ToString, vbNewLine, "<br>") & "<br>" & xMail.HTMLBody & "<br>" & sFooter & sFooterLinkHtml
                                            Else

                                                xMail.Body = stextAdd.ToString & vbNewLine & xMail.Body & vbNewLine & sFooter & sFooterLinkText
                                            End If
                                        Catch ex As Exception
                                            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                                        End Try

                                    End If

                                    ' This Save sits outside the small Try. A failure jumps to the
                                    ' outer handler and skips the subject, billing and category
                                    ' steps, while the delete step still runs.
                                    xMail.Save()

                                Else
                                    If sFooter <> "" Then
                                        Try
                                            If xMail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then

                                                xMail.HTMLBody = xMail.HTMLBody & "<br>" & sFooter & sFooterLinkHtml
                                            Else
                                                xMail.Body = xMail.Body & vbNewLine & sFooter & sFooterLinkText
                                            End If

                                        Catch ex As Exception
                                            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                                        End Try
                                    End If

                                    xMail.Save()
                                End If

                                ' Fills the same subject template as in FinishMail, with
                                ' {FIELDNAME} and {DWDOCID} placeholders in upper case.
                                Dim sSubjectPrefix As String = ""
                                Try
                                    sSubjectPrefix = mMail._currentConfig._DoneMailPrefix
                                    For Each myField As myDocuWare.DocuWareField In mMail._currentConfig.myFields
                                        If myField._FieldName.ToString <> "" Then
                                            sSubjectPrefix = Replace(sSubjectPrefix, "{" & myField._FieldName.ToUpper & "}", myField._FieldValue)

                                        End If
                                    Next
                                    If mMail.storedDocIDMSG <> "" Then
                                        sSubjectPrefix = Replace(sSubjectPrefix, "{DWDOCID}", mMail.storedDocIDMSG)

                                    End If

                                    If sSubjectPrefix <> "" Then
                                        If xMail.Subject Is Nothing Then
                                            xMail.Subject = sSubjectPrefix
                                        ElseIf xMail.Subject.StartsWith(mMail._currentConfig._DoneMailPrefix & " ") = False Then

                                            xMail.Subject = sSubjectPrefix & " " & xMail.Subject
                                        End If

                                    End If
                                Catch ex As Exception
                                    If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                                    xMail.Subject = sSubjectPrefix

                                End Try
                                xMail.Save()
                            End If

                            ' Uses the same BillingInformation layout as in FinishMail, with the
                            ' URL or _myGUID first and "MD5:" plus _MailMD5 or storedDocID second.
                            If mMail._currentConfig._UseWebCLient = True And mMail._currentConfig._WebCLientURL <> "" Then
                                Try
                                    If docIDField <> "" Then

                                        xMail.BillingInformation = mMail._currentConfig._WebCLientURL & "||" & "MD5:" & mMail._MailMD5 & "||" & docIDField
                                    Else
                                        xMail.BillingInformation = mMail._currentConfig._WebCLientURL & "||" & mMail.storedDocID & "||" & docIDField
                                    End If

                                Catch ex As Exception
                                    If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                                End Try
                            Else
                                Try
                                    If docIDField <> "" Then
                                        xMail.BillingInformation = mMail._currentConfig._myGUID & "||" & "MD5:" & mMail._MailMD5 & "||" & docIDField
                                    Else
                                        xMail.BillingInformation = mMail._currentConfig._myGUID & "||" & mMail.storedDocID & "||" & docIDField
                                    End If

                                Catch ex As Exception
                                    If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                                End Try
                            End If

                            Try
                                'Category setzen
                                Dim sStoredwith As String = ""
                                If mMail.isoLang = MailConnect.mMail.Language.English Then
                                    sStoredwith = "Stored with MailConnect"
                                Else
                                    sStoredwith = "Archiviert mit MailConnect"

                                End If
                                ' Skipped for Outlook 2003 for the same PropertyAccessor reason as
                                ' in FinishMail. A failed cast or property write is logged, and
                                ' the category step still runs.
                                If mMail._office2003 = False Then
                                    Try

                                        Const PR_NON_SEND_OPTIONS As String = "http://schemas.microsoft.com/mapi/proptag/0x10800003"
                                        Const EVERYONE As Integer = 268 ' &H10C
                                        Dim oM As Outlook.MailItem
                                        oM = xMail
                                        oM.PropertyAccessor.SetProperty(PR_NON_SEND_OPTIONS, EVERYONE)
                                        oM.Save()

                                    Catch ex As Exception
                                        If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                                    End Try
                                    Try

                                        If xMail.Categories <> "" Then
                                            If xMail.Categories.Contains(sStoredwith) = False Then
                                                xMail.Categories &= " ;" & sStoredwith
                                            End If

                                        Else
                                            xMail.Categories = sStoredwith
                                        End If
                                    Catch ex As Exception

                                    End Try
                                End If

                            Catch ex As Exception
                                If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                            End Try

                            ' Final save of the billing and category changes for the automatic
                            ' branch.
                            xMail.Save()

                        Catch ex As Exception
                            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                        End Try

                        Try

                            ' Here the delete question depends on the configuration flag
                            ' _SaveMail, not on wasEmailStored. Without _SaveMail, only
                            ' attachments are taken as stored and a Yes is needed.
                            If mMail._currentConfig._DeleteMail Then
                                If mMail._currentConfig._SaveMail = False Then
                                    Dim sMSG As String = ""
                                    If mMail.isoLang = MailConnect.mMail.Language.English Then
                                        sMSG = "Only Attachments were stored. Do you want to delete the Email anyway?"
                                    Else
                                        sMSG = "Es wurden nur Attachments archiviert. Wollen Síe die Email trotzdem löschen?"
                                    End If
                                    If TopMostMsgBox.Show(sMSG, "MailConnect", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                        xMail.Delete()
                                    End If
                                Else
                                    Try
                                        xMail.Delete()
                                    Catch ex As Exception
                                        Try
                                            ' A single retry. When it also fails, the exception
                                            ' logged is the one from the first attempt, held by
                                            ' the outer Catch.
                                            xMail.Delete()
                                        Catch
                                            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                                        End Try
                                    End Try
                                End If

                            End If

                        Catch ex As Exception
                            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

                        End Try
                    End If
                End If

                ' Reached after a store, after a form cancel the user did not turn into a batch
                ' stop, or after an automatic save that returned False.
                Return True
            End If

            ' Reached only when GetMailValues returned False.
            Return False
        Catch ex As Exception
            ' Any unexpected error is logged, shown unless SuperSilent, and ends this mail with
            ' False.
            If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

            If mMail.SuperSilent = False Then
                TopMostMsgBox.Show("Process Mail Error - " & ex.Message)
            End If

            Return False

        Finally
            ' The Finally block runs on every exit, including returns and jumps. It resets the
            ' wait cursor, empties the temporary MailConnect folder, closes the preview with save,
            ' and disposes the DocuWare connection.
            Application.UseWaitCursor = False
            ' The temp-path subfolder is emptied on every exit so files written for this mail do
            ' not pile up. Cleanup errors are ignored.
            Dim sFilePath As String = Path.Combine(Path.GetTempPath & "\MailConnect\")
            Try
                CleanFolder(sFilePath)

            Catch ex As Exception

            End Try

            Try

                ' The preview is closed with save here even after an earlier close. A second close
                ' that fails is only logged.
                If mMail._currentConfig._DoPreview Then
                    xMail.Close(Outlook.OlInspectorClose.olSave)

                End If
            Catch ex As Exception
                If mMail._dL Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)

            End Try

            ' myDocuWare is disposed only when iCount equals iCounter, so one connection serves
            ' the whole batch. For example, with iCounter 3, the calls with iCount 1 and 2 keep it
            ' and the call with iCount 3 disposes it.
            If iCounter = iCount Then
                myDocuWare.Dispose()
            End If

        End Try

    End Function

End Class
