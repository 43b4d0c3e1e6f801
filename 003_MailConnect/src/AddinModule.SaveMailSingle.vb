' Exports one Outlook mail item to a temporary folder and hands the resulting files to StoreGAPI,
' before or after its attachments depending on _MailAtEnd. The temp folder under the user's temp
' path is wiped and recreated at the start and passed to CleanFolder in the Finally block, so
' files do not carry over between calls. _FilesToSave is shared state: it is cleared before each
' document is built and read by each StoreGAPI call, so the mail and each attachment become
' separate stores. Attachment-related values in _currentConfig.myFields are rewritten before each
' attachment store. The mail store passes True as StoreGAPI's third argument and attachment stores
' pass False.
Imports AddinExpress.MSO
Imports System.Windows.Forms
Imports System.Threading
Imports System.IO
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class AddinModule
    Inherits ADXAddinModule

    ''' <summary>
    ''' Files one mail item and, if configured, each attachment as a separate store call. Returns
    ''' False only when an exception escapes. The StoreGAPI outcome is kept in bStored and is not
    ''' part of the return value.
    ''' </summary>
    Friend Function SaveMailSingle(ByVal xomail As Object) As Boolean
        ' i counts store attempts so far and is read only by the bStored merge after each
        ' attachment store, where i > 0 means an earlier store has already set bStored.
        Dim i As Integer = 0

        Dim bStored As Boolean = False
        Dim myTempDir As String = ""
        Try
            Thread.Sleep(500)
            ' Starts from an empty list so the mail's file set holds nothing from an earlier call.
            _FilesToSave.Clear()
            ' Path.GetTempPath ends with a separator, so plain concatenation gives a path such as
            ' ...\Temp\MailConnect\; the trailing backslash lets later code append file names
            ' directly with &.
            myTempDir = Path.Combine(Path.GetTempPath() & "MailConnect\")
            log("Temppath: " & myTempDir)
            Try
                ' The recursive delete removes leftovers of an earlier run; a failure, for
                ' instance when the folder does not exist yet, is only logged and the run
                ' continues.
                Directory.Delete(myTempDir, True)
            Catch ex As Exception
                log("Could not delete temp " & ex.Message)
            End Try
            Try
                ' CreateDirectory does nothing if the folder still exists, so a failed delete
                ' still leaves a usable folder; a failure here is only logged, and the later
                ' SaveAs calls would then throw into the outer Catch.
                Directory.CreateDirectory(myTempDir)
            Catch ex As Exception
                log("Could not create temp " & ex.Message)
            End Try

            Dim olSave As Outlook.OlSaveAsType
            Dim myUniqueName As String

            ' With _MailAtEnd False the mail is stored before any attachment; the matching block
            ' near the end handles the True case with the same format switch.
            If Not _currentConfig._MailAtEnd Then
                If _currentConfig._SaveMail = True Then
                    myUniqueName = GetUniqueName()

                    ' _MailFormat selects the export: 0 saves an .msg only; 1, 2 and 3 save an
                    ' HTML copy under a unique name and convert it with cPDF, differing in the two
                    ' flags passed to ConvertPDF. Values outside 0 to 3 add no file, so StoreGAPI
                    ' gets an empty array.
                    Select Case _currentConfig._MailFormat
                        Case 0
                            olSave = Outlook.OlSaveAsType.olMSG
                            xomail.SaveAs(myTempDir & "email.msg", olSave)
                            _FilesToSave.Add(myTempDir & "email.msg")
                        Case 1
                            ' A non-HTML mail is switched to HTML with its plain body encoded and
                            ' CRLF turned into <br>, then saved, so the HTML export keeps the line
                            ' layout. Example: body "a<b" CRLF "c" becomes "a&lt;b<br>c". This
                            ' changes the mail item itself.
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbCrLf, "<br>")
                                xomail.Save()
                            End If
                            olSave = Outlook.OlSaveAsType.olHTML
                            xomail.SaveAs(myTempDir & myUniqueName & "email.html", olSave)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & myUniqueName & "email.html", False, False)
                            _FilesToSave.Add(myTempDir & "email.pdf")
                        Case 2
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbCrLf, "<br>")
                                xomail.Save()
                            End If
                            olSave = Outlook.OlSaveAsType.olHTML
                            xomail.SaveAs(myTempDir & myUniqueName & "email.html", olSave)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & myUniqueName & "email.html", True, False)
                            _FilesToSave.Add(myTempDir & "email.pdf")
                        Case 3
                            olSave = Outlook.OlSaveAsType.olMSG
                            ' The .msg is written before the body format is changed, so it keeps
                            ' the original format.
                            xomail.SaveAs(myTempDir & "email.msg", olSave)
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbCrLf, "<br>")
                                xomail.Save()
                            End If
                            olSave = Outlook.OlSaveAsType.olHTML
                            xomail.SaveAs(myTempDir & myUniqueName & "email.html", olSave)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & myUniqueName & "email.html", False, True)
                            _FilesToSave.Add(myTempDir & "email.pdf")
                    End Select

                    ' wasEmailStored is set before StoreGAPI runs and regardless of its result.
                    wasEmailStored = True

                    i += 1
                    bStored = StoreGAPI(_FilesToSave.ToArray(GetType(String)), _currentConfig.myFields, True)
                End If
            End If
            ' Holds the original file name of the attachment saved in the current pass; only its
            ' first entry is passed on to wasAttachment.
            Dim myAttachMentOK As New ArrayList
            If _currentConfig._SaveAttachments Then
                ' Outlook attachment collections are 1-based, hence the loop from 1 to Count; a
                ' Count of 0 skips the loop.
                Dim myCount As Integer = xomail.Attachments.Count()
                For myIndex As Integer = 1 To myCount
                    ' Each attachment becomes its own document: clearing the list every pass keeps
                    ' the mail file and earlier attachments out of this store.
                    _FilesToSave.Clear()
                    myAttachMentOK.Clear()
                    Dim aName As String = ""
                    Try
                        ' GetFileName strips any path part from the attachment's file name, so the
                        ' file is written directly into the temp folder.
                        Dim attachFileName As String = Path.GetFileName(CStr(xomail.Attachments(myIndex).FileName))
                        aName = myTempDir & attachFileName
                        ' A name clash gets a numeric prefix that counts up until the name is
                        ' free: if report.pdf exists, 1_report.pdf is tried, then 2_report.pdf.
                        If File.Exists(aName) Then
                            Dim myNum As Integer = 1
                            While File.Exists(aName)
                                aName = myTempDir & myNum & "_" & attachFileName
                                myNum += 1
                            End While
                        End If
                        Dim myAttachTooSmall As Boolean
                        ' And binds tighter than Or, so this reads (pattern enabled And pattern
                        ' not empty) Or minimum size > 0; when neither holds, the Else branch
                        ' saves the attachment unfiltered.
                        If _currentConfig._UseAttachmentSearchPattern And _currentConfig._AttachmentSearchPattern <> "" Or _currentConfig._minAttachSize > 0 Then
                            myAttachTooSmall = False

                            ' _minAttachSize is compared in units of 1000 bytes: with 50, an
                            ' attachment under 50000 bytes is skipped.
                            If _currentConfig._minAttachSize > 0 And xomail.Attachments(myIndex).Size < _currentConfig._minAttachSize * 1000 Then
                                myAttachTooSmall = True
                            End If
                            If myAttachTooSmall = False Then

                                ' The pattern applies only when enabled and non-empty; OrElse
                                ' short-circuits, so myCompare runs only then and matches against
                                ' DisplayName, not FileName.
                                If Not (_currentConfig._UseAttachmentSearchPattern And _currentConfig._AttachmentSearchPattern <> "") OrElse myCompare(xomail.Attachments(myIndex).DisplayName, _currentConfig._AttachmentSearchPattern) Then
                                    xomail.Attachments(myIndex).SaveAsFile(aName)
                                    _FilesToSave.Add(aName)
                                    myAttachMentOK.Add(xomail.Attachments(myIndex).FileName)
                                End If
                            End If
                        Else
                            xomail.Attachments(myIndex).SaveAsFile(aName)
                            _FilesToSave.Add(aName)
                            myAttachMentOK.Add(xomail.Attachments(myIndex).FileName)
                        End If

                    Catch ex As Exception
                        ' A failing save ends the whole call with False; a mail store made earlier
                        ' in this call stays, and the Finally block still cleans the temp folder.
                        If Not SuperSilent Then
                            TopMostMsgBox.Show("Save Attachment Error - " & ex.Message)
                        End If
                        _FilesToSave.Clear()
                        Return False
                    End Try
                    Try
                        ' Fields with _ValueMailProp 91, 92 and 93 take values from the current
                        ' attachment's DisplayName before it is stored: the name without
                        ' extension, the extension, and the full name. Example: "Invoice.v2.pdf"
                        ' gives "Invoice.v2", "pdf" and "Invoice.v2.pdf".
                        For Each myFeld As DocuWareField In _currentConfig.myFields
                            If myFeld._ValueMailProp > 90 And myFeld._ValueMailProp < 99 Then
                                If myFeld._ValueMailProp = 91 Then
                                    myFeld._FieldValue = ""
                                    Dim myDot As Integer = InStrRev(xomail.Attachments(myIndex).DisplayName, ".")
                                    If myDot > 0 Then
                                        myFeld._FieldValue = Mid(xomail.Attachments(myIndex).DisplayName, 1, myDot - 1)
                                    Else
                                        myFeld._FieldValue = xomail.Attachments(myIndex).DisplayName
                                    End If
                                ElseIf myFeld._ValueMailProp = 92 Then
                                    myFeld._FieldValue = ""
                                    ' Without a dot InStrRev returns 0, so Mid starts at 1 and the
                                    ' whole name becomes the extension value.
                                    myFeld._FieldValue = Mid(xomail.Attachments(myIndex).DisplayName, InStrRev(xomail.Attachments(myIndex).DisplayName, ".") + 1)
                                ElseIf myFeld._ValueMailProp = 93 Then
                                    myFeld._FieldValue = ""
                                    myFeld._FieldValue = xomail.Attachments(myIndex).DisplayName
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ' Errors while filling fields are reported but do not stop the store
                        ' below, which then uses whatever values were already set.
                        If _dL Then
                            log(ex.StackTrace & vbCrLf & ex.Message)
                        End If
                        If Not SuperSilent Then
                            TopMostMsgBox.Show("Save Attachment Error" & ex.Message)
                        End If
                    End Try
                    ' An attachment that was filtered out leaves the list empty, so no store is
                    ' made for it, yet i is still incremented below.
                    If _FilesToSave.Count > 0 Then
                        If StoreGAPI(_FilesToSave.ToArray(GetType(String)), _currentConfig.myFields, False) Then

                            ' Once a store has been counted and bStored is False, bStored stays
                            ' False. A success sets bStored to True only when no store was counted
                            ' before or the earlier result was True.
                            If i > 0 And bStored = False Then
                                bStored = False
                            Else
                                bStored = True
                            End If
                        Else
                            bStored = False

                        End If
                    End If
                    i += 1
                    If myAttachMentOK.Count > 0 Then
                        ' Only the first recorded name goes into wasAttachment; because the list
                        ' is cleared each pass, it holds at most one entry.
                        wasAttachment.Add(myAttachMentOK(0))
                    End If
                Next
            End If
            ' With _MailAtEnd True the mail is stored after all attachments, and its StoreGAPI
            ' result replaces the bStored value merged from the attachment stores.
            If _currentConfig._MailAtEnd Then
                If _currentConfig._SaveMail = True Then
                    ' The mail goes out as its own document, without the last attachment's file.
                    _FilesToSave.Clear()
                    'hier auf Format einstellen
                    myUniqueName = GetUniqueName()

                    Select Case _currentConfig._MailFormat
                        Case 0
                            olSave = Outlook.OlSaveAsType.olMSG
                            xomail.SaveAs(myTempDir & "email.msg", olSave)
                            _FilesToSave.Add(myTempDir & "email.msg")
                        Case 1
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbCrLf, "<br>")
                                xomail.Save()
                            End If
                            olSave = Outlook.OlSaveAsType.olHTML
                            xomail.SaveAs(myTempDir & myUniqueName & "email.html", olSave)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & myUniqueName & "email.html", False, False)
                            _FilesToSave.Add(myTempDir & "email.pdf")
                        Case 2
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbCrLf, "<br>")
                                xomail.Save()
                            End If
                            olSave = Outlook.OlSaveAsType.olHTML
                            xomail.SaveAs(myTempDir & myUniqueName & "email.html", olSave)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & myUniqueName & "email.html", True, False)
                            _FilesToSave.Add(myTempDir & "email.pdf")
                        Case 3
                            olSave = Outlook.OlSaveAsType.olMSG
                            xomail.SaveAs(myTempDir & "email.msg", olSave)
                            If xomail.BodyFormat <> Outlook.OlBodyFormat.olFormatHTML Then
                                xomail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                                xomail.HTMLBody = Replace(Net.WebUtility.HtmlEncode(xomail.Body), vbCrLf, "<br>")
                                xomail.Save()
                            End If
                            olSave = Outlook.OlSaveAsType.olHTML
                            xomail.SaveAs(myTempDir & myUniqueName & "email.html", olSave)
                            Dim PDF As New cPDF
                            PDF.ConvertPDF(myTempDir & myUniqueName & "email.html", False, True)
                            _FilesToSave.Add(myTempDir & "email.pdf")
                    End Select

                    wasEmailStored = True

                    i += 1
                    bStored = StoreGAPI(_FilesToSave.ToArray(GetType(String)), _currentConfig.myFields, True)
                End If
            End If
        Catch ex As Exception
            If _dL Then
                log(ex.StackTrace & vbCrLf & ex.Message)
            End If
            If Not SuperSilent Then
                TopMostMsgBox.Show("Save Mail Single Error - " & ex.Message)
            End If
            ' Clears the list so no partial file set is left behind; the Finally block below still
            ' runs.
            _FilesToSave.Clear()
            Return False
        Finally
            Try
                ' CleanFolder runs on every exit path, including the early Return False in the
                ' attachment loop; its errors are swallowed so they cannot replace the return
                ' value.
                CleanFolder(myTempDir)
            Catch ex As Exception

            End Try
        End Try
        Return True
    End Function

End Class
