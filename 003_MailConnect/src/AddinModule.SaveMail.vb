' Saves an Outlook mail item and its attachments into a fresh MailConnect folder under the system
' temp path, then hands the collected file paths and the configured index fields to
' myDocuWare.StoreGAPI. SaveMail belongs to the partial AddinModule class and works on shared
' state in mMail: it clears and fills _FilesToSave, reads _currentConfig for the save format, the
' attachment filters and the field mapping, and sets wasEmailStored and wasAttachment. The mail
' itself is written before or after the attachments depending on _MailAtEnd, which fixes its place
' in the path list. Whatever the outcome, the temp folder is passed to CleanFolder in the Finally
' block.
Imports Microsoft.Win32
Imports System.IO
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports AddinExpress.SL
Imports Microsoft.Office.Core
Imports Microsoft.CSharp
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Form Methods"
    ''' <summary>
    ''' Returns True only when the store call succeeds. An attachment save error, an empty file
    ''' list, a failed StoreGAPI call or any exception returns False. xomail is typed Object, so
    ''' every member access on it is late bound and resolved at run time.
    ''' </summary>
    Friend Function SaveMail(ByVal xomail As Object) As Boolean

        cLogger.log("SaveEmail - start")

        Dim myTempDir As String = ""

        Try
            ' _FilesToSave lives on mMail and outlasts the call, so paths from an earlier mail are
            ' dropped before any new file is added.
            mMail._FilesToSave.Clear()

            ' With one argument Path.Combine just returns the joined string. myTempDir must end in
            ' a backslash because file names are appended to it by plain concatenation.
            myTempDir = Path.Combine(Path.GetTempPath & "MailConnect\")

            cLogger.log("Temppath: " & myTempDir)

            Try

                ' The recursive delete clears files left by an earlier run. A missing folder or a
                ' locked file throws, which is only logged, so stale files can remain; that is why
                ' the attachment naming below checks for existing names. CreateDirectory does
                ' nothing if the folder still exists.
                Directory.Delete(myTempDir, True)
            Catch ex As Exception
                cLogger.log("Could not delete temp " & ex.Message)
            End Try
            Try
                Directory.CreateDirectory(myTempDir)
            Catch ex As Exception
                cLogger.log("Could not create temp " & ex.Message)
            End Try

            'Speichern der Mail als .msg 3 .htm 5
            Dim styp As Outlook.OlSaveAsType
            ' With _MailAtEnd off, the mail files go into _FilesToSave ahead of any attachment;
            ' otherwise the identical block after the attachment loop adds them last.
            If Not mMail._currentConfig._MailAtEnd Then
                cLogger.log("Saving email")
                If mMail._currentConfig._SaveMail Then

                    Dim UniqueName As String = mMail.GetUniqueName()

                    ' Format 0 saves only MSG. Formats 1 and 2 save HTML and convert it to PDF
                    ' with different ConvertPDF flags. Format 3 saves MSG and also the PDF. A
                    ' value outside 0 to 3 saves nothing, yet wasEmailStored is still set.
                    Select Case mMail._currentConfig._MailFormat
                        Case 0
                            'nur als msg
                            styp = Outlook.OlSaveAsType.olMSG
                            xomail.SaveAs(myTempDir & "email.msg", styp)
                            mMail._FilesToSave.Add(myTempDir & "email.msg")
                        Case 1
                            'nur als html
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                ' A non-HTML body is turned into HTML first. HtmlEncode escapes
                                ' characters such as < and & so plain text isn't read as markup,
                                ' and each vbNewLine becomes <br>, so a<b, newline, c becomes
                                ' a&lt;b<br>c. Save writes the changed body back to the Outlook
                                ' item itself, not only to the temp copy.
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbNewLine, "<br>")
                                xomail.Save()
                            End If
                            styp = Outlook.OlSaveAsType.olHTML
                            ' The HTML file carries the UniqueName prefix, while the path added to
                            ' the list is the fixed name email.pdf in the same folder.
                            xomail.SaveAs(myTempDir & UniqueName & "email.html", styp)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & UniqueName & "email.html", False, False)
                            mMail._FilesToSave.Add(myTempDir & "email.pdf")
                        Case 2
                            'nur als html
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbNewLine, "<br>")
                                xomail.Save()
                            End If
                            styp = Outlook.OlSaveAsType.olHTML
                            xomail.SaveAs(myTempDir & UniqueName & "email.html", styp)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & UniqueName & "email.html", True, False)
                            mMail._FilesToSave.Add(myTempDir & "email.pdf")
                        Case 3
                            'msg und pdf
                            styp = Outlook.OlSaveAsType.olMSG
                            ' The MSG is written before the body conversion below, so it keeps the
                            ' item's original body format.
                            xomail.SaveAs(myTempDir & "email.msg", styp)
                            ' In outlook MSG dokumente sind die Url verlinkungen gelöscht
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbNewLine, "<br>")
                                xomail.Save()
                            End If
                            styp = Outlook.OlSaveAsType.olHTML
                            xomail.SaveAs(myTempDir & UniqueName & "email.html", styp)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & UniqueName & "email.html", False, True)
                            mMail._FilesToSave.Add(myTempDir & "email.pdf")
                    End Select
                    ' This is set only inside the _SaveMail branch and is passed on to StoreGAPI;
                    ' this method never resets it to False.
                    mMail.wasEmailStored = True
                End If
            End If

            'Anhänge
            Dim wattach As Boolean = False
            Dim newAttach As New ArrayList
            If mMail._currentConfig._SaveAttachments Then
                cLogger.log("Saving attachments")
                ' Outlook attachment collections are indexed from 1. A mail with no attachments
                ' skips the loop entirely.
                For attachcounter As Integer = 1 To xomail.Attachments.Count
                    Dim filename1 As String = ""
                    Try
                        ' GetFileName drops any directory part of the attachment name, so the
                        ' target stays inside myTempDir.
                        Dim attachFileName As String = Path.GetFileName(CStr(xomail.Attachments(attachcounter).FileName))
                        filename1 = myTempDir & attachFileName

                        ' On a name clash a counter prefix is tried until a free name is found: if
                        ' report.pdf and 1_report.pdf both exist, the attachment is saved as
                        ' 2_report.pdf.
                        If File.Exists(filename1) Then
                            Dim cnt As Integer = 1
                            While File.Exists(filename1)
                                filename1 = myTempDir & cnt & "_" & attachFileName
                                cnt += 1
                            End While
                        End If

                        cLogger.log("Filename " & filename1)

                        If filename1 <> "" Then

                            Dim searchstring As String = xomail.Attachments(attachcounter).DisplayName

                            ' In VB, comparing a String with Nothing using = is also true for an
                            ' empty string, so an empty DisplayName falls back to FileName too.
                            If searchstring = Nothing Then
                                searchstring = xomail.Attachments(attachcounter).FileName
                            End If

                            ' And binds tighter than Or, so this reads (pattern enabled And
                            ' pattern not empty) Or minimum size set. The pattern below applies
                            ' only when it is enabled and not empty.
                            If mMail._currentConfig._UseAttachmentSearchPattern And mMail._currentConfig._AttachmentSearchPattern <> "" Or mMail._currentConfig._minAttachSize > 0 Then
                                Dim toSmall As Boolean = False
                                ' Size is in bytes and _minAttachSize is scaled by 1000, so a
                                ' setting of 5 skips attachments under 5000 bytes, and a 4800-byte
                                ' image is not saved. And evaluates both sides, so Size is read
                                ' even when no minimum is set.
                                If mMail._currentConfig._minAttachSize > 0 And xomail.Attachments(attachcounter).Size < (mMail._currentConfig._minAttachSize * 1000) Then
                                    toSmall = True
                                End If
                                If Not toSmall Then
                                    ' The check passes when no active pattern is set or when
                                    ' cStringCompare.myCompare accepts the display name. OrElse
                                    ' skips the compare when the pattern is off.
                                    If Not (mMail._currentConfig._UseAttachmentSearchPattern And mMail._currentConfig._AttachmentSearchPattern <> "") OrElse cStringCompare.myCompare(searchstring, mMail._currentConfig._AttachmentSearchPattern) Then
                                        cLogger.log("Saving " & filename1)
                                        xomail.Attachments(attachcounter).SaveAsFile(filename1)
                                        mMail._FilesToSave.Add(filename1)
                                        ' newAttach keeps the original attachment names, not the
                                        ' possibly prefixed temp paths, and is copied to
                                        ' wasAttachment only after a successful store.
                                        newAttach.Add(xomail.Attachments(attachcounter).FileName)
                                    End If
                                End If
                            Else
                                ' No filter is configured, so every attachment is saved.
                                cLogger.log("Saving " & filename1)
                                xomail.Attachments(attachcounter).SaveAsFile(filename1)
                                mMail._FilesToSave.Add(filename1)
                                newAttach.Add(xomail.Attachments(attachcounter).FileName)
                            End If
                        End If
                    Catch ex3 As Exception
                        If mMail._dL Then cLogger.log(ex3.StackTrace & vbCrLf & ex3.Message)
                        If Not mMail.SuperSilent Then
                            TopMostMsgBox.Show("Save Attachment Error - " & ex3.Message)
                        End If
                        ' Any failure saving one attachment aborts the whole mail: the list is
                        ' emptied and False is returned, though the Finally block still cleans the
                        ' temp folder.
                        mMail._FilesToSave.Clear()
                        Return False
                    End Try

                    Try
                        ' wattach is checked only before the field loop, so all mapped fields are
                        ' filled from the first attachment processed, whether or not its file
                        ' passed the filters. Later attachments leave the fields alone. If no
                        ' field has a code from 91 to 98, the loop repeats for every attachment
                        ' without setting anything.
                        If wattach = False Then
                            For Each mailField As myDocuWare.DocuWareField In mMail._currentConfig.myFields
                                Dim myattname As String = xomail.Attachments(attachcounter).DisplayName
                                If myattname = Nothing Then
                                    myattname = xomail.Attachments(attachcounter).FileName
                                End If


                                ' Codes 91 to 98 mark attachment-based fields. Codes 94 to 98 set
                                ' no value but still stop later attachments from filling fields.
                                If mailField._ValueMailProp > 90 And mailField._ValueMailProp < 99 Then
                                    If mailField._ValueMailProp = 91 Then
                                        mailField._FieldValue = ""
                                        ' This takes the name without its last extension. For
                                        ' report.final.pdf the last dot is at position 13, so Mid
                                        ' takes 12 characters and gives report.final. A name
                                        ' without a dot is taken whole.
                                        mailField._FieldValue = Mid(myattname, 1, If(InStrRev(myattname, ".") > 0, InStrRev(myattname, ".") - 1, Len(myattname)))
                                    ElseIf mailField._ValueMailProp = 92 Then
                                        mailField._FieldValue = ""
                                        ' This takes the text after the last dot, pdf for
                                        ' report.final.pdf. With no dot, InStrRev gives 0 and Mid
                                        ' from 1 returns the whole name.
                                        mailField._FieldValue = Mid(myattname, InStrRev(myattname, ".") + 1)
                                    ElseIf mailField._ValueMailProp = 93 Then
                                        mailField._FieldValue = ""
                                        ' Unlike 91 and 92, this reads DisplayName directly,
                                        ' without the FileName fallback.
                                        mailField._FieldValue = xomail.Attachments(attachcounter).DisplayName
                                    End If
                                    wattach = True
                                End If
                            Next
                        End If
                    Catch ex2 As Exception
                        ' Field-mapping errors are reported but don't abort; the loop moves on to
                        ' the next attachment.
                        If mMail._dL Then cLogger.log(ex2.StackTrace & vbCrLf & ex2.Message)
                        If Not mMail.SuperSilent Then
                            TopMostMsgBox.Show("Save Attachment Error - " & ex2.Message)
                        End If
                    End Try
                Next
            End If


            ' This is the same save block as above, run after the attachments so the mail paths
            ' end up last in the list; a new UniqueName is fetched here.
            If mMail._currentConfig._MailAtEnd Then

                If mMail._currentConfig._SaveMail Then
                    Dim UniqueName As String = mMail.GetUniqueName()
                    Select Case mMail._currentConfig._MailFormat
                        Case 0
                            'nur als msg
                            styp = Outlook.OlSaveAsType.olMSG
                            xomail.SaveAs(myTempDir & "email.msg", styp)
                            mMail._FilesToSave.Add(myTempDir & "email.msg")
                        Case 1
                            'nur als html
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbNewLine, "<br>")
                                xomail.Save()
                            End If
                            styp = Outlook.OlSaveAsType.olHTML
                            xomail.SaveAs(myTempDir & UniqueName & "email.html", styp)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & UniqueName & "email.html", False, False)
                            mMail._FilesToSave.Add(myTempDir & "email.pdf")
                        Case 2
                            'nur als html
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbNewLine, "<br>")
                                xomail.Save()
                            End If
                            styp = Outlook.OlSaveAsType.olHTML
                            xomail.SaveAs(myTempDir & UniqueName & "email.html", styp)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & UniqueName & "email.html", True, False)
                            mMail._FilesToSave.Add(myTempDir & "email.pdf")
                        Case 3
                            'msg und pdf
                            styp = Outlook.OlSaveAsType.olMSG
                            xomail.SaveAs(myTempDir & "email.msg", styp)
                            ' In outlook MSG dokumente sind die Url verlinkungen gelöscht
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbNewLine, "<br>")
                                xomail.Save()
                            End If
                            styp = Outlook.OlSaveAsType.olHTML
                            xomail.SaveAs(myTempDir & UniqueName & "email.html", styp)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & UniqueName & "email.html", False, True)
                            mMail._FilesToSave.Add(myTempDir & "email.pdf")
                    End Select
                    mMail.wasEmailStored = True
                End If

            End If

            ' Having nothing to store counts as failure, for example when mail saving is off and
            ' every attachment was filtered out or absent.
            If mMail._FilesToSave.Count < 1 Then
                Return False
            End If
            ' checkmultitiff vor errechnen der größe in StoreGAPI!
            Dim res As Boolean = myDocuWare.StoreGAPI(mMail._FilesToSave.ToArray(GetType(String)), mMail._currentConfig.myFields, mMail.wasEmailStored)

            ' StoreGAPI receives the paths in list order together with the field values set above
            ' and the wasEmailStored flag. A False result skips recording the attachments.
            If res = False Then
                Return False
            End If

            ' The attachment names are recorded only after a successful store, so a failed or
            ' aborted run leaves wasAttachment unchanged.
            mMail.wasAttachment.AddRange(newAttach)

        Catch ex As Exception
            If mMail._dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
            If Not mMail.SuperSilent Then
                TopMostMsgBox.Show("Save Email Error - " & ex.Message)
            End If
            ' Clearing here matches the attachment error path, so a failed run always leaves
            ' _FilesToSave empty.
            mMail._FilesToSave.Clear()
            Return False
        Finally
            Try
                ' This runs on every exit, including the early Return False paths. Its errors are
                ' swallowed so that cleanup can't change the result.
                CleanFolder(myTempDir)
            Catch ex As Exception

            End Try

        End Try
        ' This is reached only when the Try block finished without returning, that is, after a
        ' successful StoreGAPI call.
        Return True

    End Function
#End Region


End Class
