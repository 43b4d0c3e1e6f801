Imports System.Text
Imports Microsoft.Office.Interop

Imports DocuWare.Platform.ServerClient

Module myDocuWare


    ''' <summary>
    ''' Shared connection that every method here reuses; it is Nothing until Connect succeeds, and
    ''' Connect first probes it before logging in again.
    ''' </summary>
    Friend serviceCon As ServiceConnection
    ''' <summary>
    ''' Gates dialog loading, storing, duplicate checks and opening: while True, those methods show
    ''' the organization message and return without touching the server.
    ''' </summary>
    Private bOrgFailed As Boolean = False

    ''' <summary>
    ''' Once set to True, it stays True for the process, so Connect only looks for the desktop file
    ''' until the file is first seen.
    ''' </summary>
    Private createLog As Boolean = False

    ''' <summary>
    ''' Reuses the current session if it can still read the configured file cabinet, otherwise logs
    ''' in again and then loads the storing dialog through GetDialog; errors end in a message box
    ''' instead of being thrown.
    ''' </summary>
    Public Sub Connect()
        Try
            Dim connected As Boolean = False
            ' Extra diagnostic logging here and in StoreGAPI is switched on only by the presence
            ' of mailconnect_log.txt on the desktop.
            If Not createLog Then
                Dim logfile As String = My.Computer.FileSystem.SpecialDirectories.Desktop
                If Not logfile.EndsWith("\") Then logfile &= "\"
                logfile &= "mailconnect_log.txt"
                If IO.File.Exists(logfile) Then
                    createLog = True
                End If
            End If

            ' Probing by reading the configured cabinet also covers a serviceCon that is still
            ' Nothing: the NullReferenceException lands in the Catch and counts as not logged in.
            Try
                cLogger.log("Check if logged in")
                If serviceCon.GetFileCabinet(_currentConfig._myGUID).Name <> "" Then
                    connected = True
                    cLogger.log("Logged in")
                    ' Exit Sub skips both the new login and GetDialog, so a live session keeps the
                    ' dialog definition it already has.
                    Exit Sub
                Else
                    connected = False
                End If
            Catch ex1 As Exception
                cLogger.log("Not logged in")
                connected = False
            End Try


            Dim sUser As String
            sUser = _currentConfig._myDWUser
            Dim sPass = _currentConfig._myDWPass
            Dim serverUri As Uri
            If _currentConfig._myDWServer.ToLower().StartsWith("http") Then
                serverUri = New Uri(_currentConfig._myDWServer)
            Else
                serverUri = New Uri("http://" & _currentConfig._myDWServer & "/DocuWare/Platform")
            End If

            cLogger.log($"Connection URL:{serverUri.ToString()}")

            Try
                If Not connected Then
                    ' An empty configured user selects Windows authentication with the process
                    ' credentials; otherwise user, password and organization from the
                    ' configuration are sent.
                    If sUser = "" Then
                        cLogger.log("Logging in with WindowsAuth")
                        serviceCon = ServiceConnection.CreateWithWindowsAuthentication(serverUri, System.Net.CredentialCache.DefaultCredentials)
                    Else
                        cLogger.log("Logging in with Username/Password")
                        serviceCon = ServiceConnection.Create(serverUri, sUser, sPass, _currentConfig._myDWOrganisation)
                    End If

                    'log Dateiinformationen
                    Try
                        If createLog Then
                            cLogger.log("Login successfull")
                            cLogger.log($"DocuWare Version:{serviceCon.ServiceDescription.Version}")
                            cLogger.log($"Organisation Name:{serviceCon.Organizations(0).Name}")
                            Dim uInfo As UserInfo = serviceCon.Organizations(0).GetUserInfoFromUserInfoRelation()
                            cLogger.log($"License used:{uInfo.LoginInfo.ProductType.ToString()}")
                            cLogger.log($"User ID:{uInfo.User.Id.ToString()}")
                            cLogger.log($"User Network ID:{uInfo.User.NetworkId}")
                            cLogger.log($"User culture:{uInfo.User.RegionalSettings.Culture}")
                            For Each fc As FileCabinet In serviceCon.Organizations(0).GetFileCabinetsFromFilecabinetsRelation().FileCabinet
                                ' Baskets and cabinets come back from the same relation; only the
                                ' IsBasket flag tells them apart in the log.
                                If Not fc.IsBasket Then
                                    cLogger.log($"Found fc {fc.Name}")
                                Else
                                    cLogger.log($"Found wb {fc.Name}")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                    End Try

                    ' GetDialog sees a non-Nothing serviceCon at this point, so its own Connect
                    ' call is not triggered again.
                    GetDialog()
                End If
            Catch ex As Exception
                ' Login failures are reported to the user here and do not reach the outer handler,
                ' so serviceCon may hold a stale or Nothing connection afterwards.
                TopMostMsgBox.Show(ex.Message)
            End Try


        Catch ex As Exception
            cLogger.log(ex.Message)
            If ex.InnerException IsNot Nothing Then cLogger.log(ex.InnerException.Message)
            TopMostMsgBox.Show(ex.Message)
        Finally

        End Try
    End Sub

    Friend Sub Dispose()
        LogOff()
    End Sub
    ''' <summary>
    ''' Disconnect errors, including a serviceCon that was never set, are ignored so shutdown always
    ''' finishes.
    ''' </summary>
    Private Sub LogOff()
        Try
            serviceCon.Disconnect()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' True only when Connect leaves a session whose first organization has a non-empty name; any
    ''' exception, including no connection, gives False.
    ''' </summary>
    Friend Function GetStatus() As Boolean
        Connect()
        Try
            If serviceCon.Organizations(0).Name <> "" Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies mask, mask error text, length and field type from the loaded dialog onto each
    ''' configured field; dialog names are compared with the configured name in upper case, and the
    ''' first match wins.
    ''' </summary>
    Friend Sub FillNewFieldProps()
        ' If the dialog is not loaded yet, the NullReferenceException is swallowed and the fields
        ' keep their defaults (empty masks, length -1).
        Try
            Dim fc As FileCabinet = serviceCon.GetFileCabinet(_currentConfig._myGUID)

            For Each dwField As DocuWareField In _currentConfig.myFields
                For Each dField As DialogField In _currentConfig._DialogDefS.Fields
                    If dField.DBFieldName = dwField._FieldName.ToUpper Then
                        dwField._RegEx = dField.Mask
                        dwField._RegExError = dField.MaskErrorText
                        dwField._fieldLength = dField.Length
                        dwField._dwFieldType = dField.DWFieldType
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Picks the dialog definition used for storing and for select lists and keeps it in
    ''' _currentConfig._DialogDefS.
    ''' </summary>
    Private Sub GetDialog()
        cLogger.log("Get Dialog")
        If serviceCon Is Nothing Then Connect()
        If bOrgFailed Then
            If isoLang = Language.English Then
                TopMostMsgBox.Show("Your license code is only valid for usage with the DocuWare organization: " & licOrg)
            Else
                TopMostMsgBox.Show("Der Lizenzschlüssel erlaubt nur Verbindungen zur DocuWare Organisation: " & licOrg)
            End If
        Else
            Try
                Dim myUser As UserInfo = serviceCon.Organizations(0).GetUserInfoFromUserInfoRelation
                'load first dialog
                Dim mLoadDialog As DialogInfo = Nothing
                Dim mLoadDialogDefault As DialogInfo = Nothing
                ' The loop order sets the precedence: the dialog whose ID equals the configured
                ' one wins, then the dialog marked default, then the first dialog listed.
                For Each myDialog As DialogInfo In serviceCon.GetFileCabinet(_currentConfig._myGUID).GetDialogInfosFromStoresRelation().Dialog
                    If mLoadDialog Is Nothing Then mLoadDialog = myDialog
                    If myDialog.IsDefault Then mLoadDialogDefault = myDialog
                    If myDialog.Id.ToString = _currentConfig._myDialogID Then
                        _currentConfig._DialogDefS = myDialog.GetDialogFromSelfRelation()
                    End If
                Next
                ' If the cabinet has no store dialogs, both fallbacks are Nothing, the call
                ' throws, and the user sees the message from the Catch below.
                If _currentConfig._DialogDefS Is Nothing Then _currentConfig._DialogDefS = If(mLoadDialogDefault, mLoadDialog).GetDialogFromSelfRelation

                cLogger.log("Get Dialog success")

            Catch ex As Exception
                cLogger.log(ex.Message)
                If ex.InnerException IsNot Nothing Then cLogger.log(ex.InnerException.Message)
                TopMostMsgBox.Show(ex.Message)
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Returns True only after the upload succeeds; before that it may rewrite, convert, rename or
    ''' delete the given files on disk.
    ''' </summary>
    Friend Function StoreGAPI(ByVal sFiles As String(), ByVal cIndex As DocuWareFields, Optional ByVal containsMsg As Boolean = False) As Boolean
        cLogger.log("Store initiated")
        ' Connect runs first so the organization check and all later server calls work on a live
        ' session.
        Connect()
        Dim myCult = mMail.myCult

        If bOrgFailed Then
            If isoLang = Language.English Then
                TopMostMsgBox.Show("Your license code is only valid for uasage with the DocuWare organization: " & licOrg)
            Else
                TopMostMsgBox.Show("Der Lizenzschlüssel erlaubt nur Verbindungen zur DocuWare Organisation: " & licOrg)
            End If
            Return False
        Else
            Try
                Dim n_FilesToSave As New ArrayList
                ' Conversion happens only when a G4 option is set; the TIFF branch additionally
                ' needs _ConvertG4 and the PDF branch _convertG4Pdf.
                If _currentConfig._ConvertG4 Or _currentConfig._convertG4Pdf Then
                    For Each sfile As String In sFiles
                        If (sfile.ToUpper.EndsWith("TIF") Or sfile.ToUpper.EndsWith("TIFF")) And _currentConfig._ConvertG4 Then
                            Vintasoft.Imaging.ImagingGlobalSettings.RegisterImaging("Jane Doe", "licensing@vendor.example", "<VINTASOFT_IMAGING_LICENSE_KEY>")
                            Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfReader("<VINTASOFT_PDF_READER_LICENSE_KEY>")
                            Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfWriter("<VINTASOFT_PDF_WRITER_LICENSE_KEY>")
                            Using tf As New Vintasoft.Imaging.Codecs.Tiff.TiffFile(sfile)
                                Dim firstPageEncoder As New Vintasoft.Imaging.Codecs.TiffEncoder(True)
                                Dim nextPageEncoder As New Vintasoft.Imaging.Codecs.TiffEncoder(False)
                                firstPageEncoder.Settings.Compression = Vintasoft.Imaging.Codecs.Tiff.TiffCompression.GroupFaxT6
                                nextPageEncoder.Settings.Compression = Vintasoft.Imaging.Codecs.Tiff.TiffCompression.GroupFaxT6
                                ' Page 0 is written with an encoder that creates the .tmp file and
                                ' later pages with one that appends, so the result is one
                                ' multi-page file compressed as T6 fax.
                                For l As Integer = 0 To tf.Pages.Count - 1
                                    If l = 0 Then
                                        tf.Pages(l).Save(sfile & ".tmp", firstPageEncoder)
                                    Else
                                        tf.Pages(l).Save(sfile & ".tmp", nextPageEncoder)
                                    End If
                                Next

                            End Using
                            ' The converted copy replaces the original under the same name, so the
                            ' rename loop below picks up the converted file.
                            IO.File.Copy(sfile & ".tmp", sfile, True)
                            IO.File.Delete(sfile & ".tmp")
                        ElseIf sfile.ToUpper.EndsWith("PDF") And _currentConfig._convertG4Pdf Then
                            ' The PDF is deleted by the conversion, so the rename loop below skips
                            ' it while its page TIFFs are already in the list.
                            n_FilesToSave.AddRange(ConvertPDFtoTIFF(sfile))
                        End If
                    Next
                End If
                ' Each existing file is stored under a name with every "+" in the file name
                ' changed to "-", e.g. "C:\tmp\a+b.pdf" becomes "C:\tmp\a-b.pdf"; the directory
                ' part is kept as is.
                For Each s_file As String In sFiles
                    Dim replacePlus As String = s_file.Substring(0, s_file.Length - IO.Path.GetFileName(s_file).Length) & Replace(IO.Path.GetFileName(s_file), "+", "-")
                    If IO.File.Exists(s_file) Then
                        ' Copy and delete amount to a rename that overwrites an existing target;
                        ' files already free of "+" are left untouched.
                        If replacePlus <> s_file Then
                            IO.File.Copy(s_file, replacePlus, True)
                            IO.File.Delete(s_file)
                        End If
                        n_FilesToSave.Add(replacePlus)
                    End If
                Next

                ' Only when at least one file survived do the shared _FilesToSave list and the
                ' local sFiles switch to the new names; otherwise sFiles keeps the original paths.
                If n_FilesToSave.Count > 0 Then
                    _FilesToSave = n_FilesToSave
                    sFiles = n_FilesToSave.ToArray(GetType(String))
                End If
            Catch ex As Exception
                cLogger.log(ex.Message)
            End Try


            Dim storeInWB As Boolean = False
            ' Any non-empty basket setting sends the document to a web basket instead of the file
            ' cabinet; the cabinet is still opened because its field definitions drive the
            ' indexing.
            If _currentConfig._myWBGUID <> "" Then storeInWB = True
            Try
                cLogger.log("Connecting to FC")

                Dim fc As FileCabinet = serviceCon.GetFileCabinet(_currentConfig._myGUID)
                If fc Is Nothing Then

                    If isoLang = Language.English Then
                        TopMostMsgBox.Show("The filecabinet could not be opened")
                    Else
                        TopMostMsgBox.Show("Das Archiv konnte nicht geöffnet werden")
                    End If
                    Return False
                Else
                    cLogger.log("FC connected")
                    Dim fcToBeUsed As FileCabinet = fc
                    If storeInWB = True Then
                        cLogger.log("Is WebBasket")
                        Dim wbID As String = _currentConfig._myWBGUID
                        ' "99999" is replaced by the ID of the first basket flagged as default; if
                        ' none is flagged, the value stays "99999" and gets the prefix below.
                        If wbID = "99999" Then
                            For Each fcinner As FileCabinet In serviceCon.Organizations(0).GetFileCabinetsFromFilecabinetsRelation.FileCabinet
                                If fcinner.IsBasket = True And fcinner.Default = True Then
                                    wbID = fcinner.Id
                                    Exit For
                                End If
                            Next
                        End If
                        ' Basket IDs are looked up with the "b_" prefix, so "1234" becomes
                        ' "b_1234" while "B_1234" is kept unchanged.
                        If wbID.ToLower.StartsWith("b_") = False Then wbID = "b_" & wbID
                        Dim wb As FileCabinet = serviceCon.GetFileCabinet(wbID)
                        If wb Is Nothing Then
                            If isoLang = Language.English Then
                                TopMostMsgBox.Show("The WebBasket could not be opened")
                            Else
                                TopMostMsgBox.Show("Der WebBriefkorb konnte nicht geöffnet werden")
                            End If
                            Return False
                        Else
                            fcToBeUsed = wb
                        End If
                    End If
                    cLogger.log("Set Indexdata")
                    Dim doc As Document = New Document()
                    Dim indexFields As List(Of DocumentIndexField) = New List(Of DocumentIndexField)()
                    Dim currentUserInfo As UserInfo = serviceCon.Organizations(0).GetUserInfoFromUserInfoRelation()
                    ' Empty values are skipped, and each value is typed by the cabinet field whose
                    ' DBFieldName matches the field name exactly (case-sensitive).
                    For Each dwField As DocuWareField In cIndex
                        cLogger.log($"{dwField._FieldName}:{ dwField._FieldValue}")
                        If dwField._FieldValue <> "" Then
                            Dim fieldDef As FileCabinetField = Nothing
                            For Each ffields As FileCabinetField In fc.Fields
                                If ffields.DBFieldName = dwField._FieldName.ToString Then
                                    fieldDef = ffields
                                    Exit For
                                End If
                            Next

                            If fieldDef Is Nothing Then
                                cLogger.log($"No field {dwField._FieldName} in the file cabinet")
                            ElseIf fieldDef.DWFieldType = DWFieldType.Text Then
                                'string
                                Try
                                    ' Text is trimmed and cut to the cabinet field length: with
                                    ' length 5, " abcdefg " is stored as "abcde".
                                    indexFields.Add(DocumentIndexField.Create(fieldDef.DBFieldName, Mid(Trim(dwField._FieldValue), 1, fieldDef.Length)))
                                Catch ex As Exception
                                    cLogger.log(ex.Message)
                                End Try
                            ElseIf fieldDef.DWFieldType = DWFieldType.Memo Then
                                'memo
                                Try
                                    indexFields.Add(DocumentIndexField.Create(fieldDef.DBFieldName, dwField._FieldValue))
                                Catch ex As Exception
                                    cLogger.log(ex.Message)
                                End Try
                            ElseIf fieldDef.DWFieldType = DWFieldType.[Date] Then
                                cLogger.log("DWFieldType.Date")


                                Try
                                    ' The date string is parsed in the mail culture
                                    ' (mMail.myCult), so "03/04/2024" means March or April
                                    ' depending on that culture.
                                    indexFields.Add(DocumentIndexField.CreateDate(fieldDef.DBFieldName, DateTime.Parse(dwField._FieldValue, myCult)))
                                Catch ex As Exception
                                    cLogger.log(ex.Message)
                                End Try
                            ElseIf fieldDef.DWFieldType = DWFieldType.DateTime Then
                                cLogger.log("DWFieldType.DateTime")

                                Try
                                    ' Date-time values are parsed in the mail culture and then
                                    ' converted from local time to UTC before upload.
                                    indexFields.Add(DocumentIndexField.Create(fieldDef.DBFieldName, DateTime.Parse(dwField._FieldValue, myCult).ToUniversalTime))
                                Catch ex As Exception
                                    cLogger.log(ex.Message)
                                End Try

                            ElseIf fieldDef.DWFieldType = DWFieldType.[Integer] Then
                                'integer

                                Try
                                    ' Non-numeric values are skipped silently; a numeric value
                                    ' that CInt cannot convert, such as one too large, is logged
                                    ' by the Catch and skipped.
                                    If IsNumeric(dwField._FieldValue) Then
                                        indexFields.Add(DocumentIndexField.Create(fieldDef.DBFieldName, CInt(dwField._FieldValue)))
                                    End If
                                Catch ex As Exception
                                    cLogger.log(ex.Message)
                                End Try
                            ElseIf fieldDef.DWFieldType = DWFieldType.Keywords Then
                                ' keywords

                                Try
                                    ' Keywords are separated by ";": "a;b" gives two keywords, and
                                    ' "a;;b" also passes an empty keyword in the middle.
                                    Dim splitArray As String() = Split(dwField._FieldValue, ";")

                                    Dim kwRight As New DocumentIndexFieldKeywords()
                                    Dim kwList As New List(Of String)
                                    For Each s As String In splitArray
                                        kwList.Add(s)
                                    Next
                                    kwRight.Keyword = kwList
                                    indexFields.Add(DocumentIndexField.Create(fieldDef.DBFieldName, kwRight))
                                Catch ex As Exception
                                    cLogger.log(ex.Message)
                                End Try

                            End If
                            ' Fields with a type not handled above, and values that failed to
                            ' convert, are left out of the document without stopping the store.
                            fieldDef = Nothing
                        End If
                    Next

                    doc.Fields = indexFields
                    ' files

                    Dim flz As New List(Of IO.FileInfo)
                    For Each file As String In sFiles
                        cLogger.log($"Adding file: {file}")
                        Dim fl As New IO.FileInfo(file)
                        flz.Add(fl)
                    Next


                    cLogger.log("Storing Document")
                    ' The session is checked again right before the upload, after the possibly
                    ' long conversion and indexing steps.
                    Connect()

                    Dim udoc As Document
                    ' The upload call is chosen by the server version prefix: 6.6 and 6.7 upload
                    ' straight to the target, 6.9 uploads through the store dialog for cabinets,
                    ' and all other versions (including 6.9 with a basket) use EasyUpload.
                    If serviceCon.ServiceDescription.Version.StartsWith("6.6.") Or serviceCon.ServiceDescription.Version.StartsWith("6.7.") Then
                        'ältere, unterstützte Version < 6.8
                        cLogger.log("Uploading with upload to fc <6.8")
                        udoc = fcToBeUsed.UploadDocument(doc, flz.ToArray())
                    ElseIf serviceCon.ServiceDescription.Version.StartsWith("6.9.") And Not fcToBeUsed.IsBasket Then
                        'ältere, unterstützte Version < 6.10
                        cLogger.log("Uploading with upload to fc <6.10")
                        ' This path and the EasyUpload path for cabinets both depend on
                        ' _DialogDefS, which GetDialog fills during Connect.
                        udoc = _currentConfig._DialogDefS.UploadDocument(doc, flz.ToArray())
                    Else

                        If createLog Then
                            cLogger.log("List user rights")
                            For Each myrights As Right In fcToBeUsed.Rights
                                cLogger.log($"User has right: {myrights.ToString()}")
                            Next
                        End If

                        If Not fcToBeUsed.IsBasket Then
                            cLogger.log("Uploading with easyupload to fc")
                            udoc = _currentConfig._DialogDefS.EasyUploadDocument(flz.ToArray(), doc)
                        Else
                            cLogger.log("Uploading with easyupload to wb")
                            udoc = fcToBeUsed.EasyUploadDocument(flz.ToArray(), doc)
                        End If
                    End If
                    ' Once a message has set storedDocIDMSG, later stores without containsMsg
                    ' leave storedDocID at that message document.
                    If containsMsg Or storedDocIDMSG = "" Then storedDocID = udoc.Id
                    cLogger.log($"Stored with DOCID: {udoc.Id.ToString()}")
                    If _currentConfig._stampName <> "" Then

                        ' The stamp is placed before storedDocIDMSG is updated, and its result
                        ' does not change the True returned below.
                        AnnotateDocument(udoc.Id)
                    End If
                    If containsMsg Then storedDocIDMSG = udoc.Id
                    Return True

                End If


            Catch ex As Exception
                cLogger.log(ex.Message)
                If Not ex.InnerException Is Nothing Then cLogger.log(ex.InnerException.Message)
                cLogger.log(ex.StackTrace)
                TopMostMsgBox.Show(ex.Message)
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Places the configured stamp on the first page of the stored document; returns True on
    ''' success and False otherwise, falling through with the default False after an error message.
    ''' </summary>
    Friend Function AnnotateDocument(docID As String) As Boolean
        cLogger.log("Do annotate")
        Connect()
        Dim stB As Stamp = Nothing
        Dim isInWB As Boolean = False
        If _currentConfig._myWBGUID <> "" Then isInWB = True
        Dim fcToBeUsed As FileCabinet = Nothing
        Try
            Dim fc As FileCabinet = serviceCon.GetFileCabinet(_currentConfig._myGUID)
            If fc Is Nothing Then
                If isoLang = Language.English Then
                    TopMostMsgBox.Show("The filecabinet could not be opened")
                Else
                    TopMostMsgBox.Show("Das Archiv konnte nicht geöffnet werden")
                End If
                Return False
            Else
                fcToBeUsed = fc
                ' The target cabinet or basket is found with the same rules as in StoreGAPI, so
                ' the stamp is looked up where the document was uploaded.
                If isInWB Then
                    Dim wbID As String = _currentConfig._myWBGUID
                    If wbID = "99999" Then
                        For Each fcinner As FileCabinet In serviceCon.Organizations(0).GetFileCabinetsFromFilecabinetsRelation.FileCabinet
                            If fcinner.IsBasket = True And fcinner.Default = True Then
                                wbID = fcinner.Id
                                Exit For
                            End If
                        Next
                    End If
                    If wbID.ToLower.StartsWith("b_") = False Then wbID = "b_" & wbID
                    Dim wb As FileCabinet = serviceCon.GetFileCabinet(wbID)
                    If wb Is Nothing Then
                        If isoLang = Language.English Then
                            TopMostMsgBox.Show("The WebBasket could not be opened")
                        Else
                            TopMostMsgBox.Show("Der WebBriefkorb konnte nicht geöffnet werden")
                        End If
                        Return False
                    Else
                        fcToBeUsed = wb
                    End If
                End If
            End If
        Catch ex As Exception
            cLogger.log(ex.Message)
            Return False
        End Try
        Dim ss As String = _currentConfig._stampName

        ' Stamp names are compared without regard to case, and because the loop does not exit
        ' early, the last match wins.
        For Each s As Stamp In fcToBeUsed.GetStampsFromStampsRelation.Stamp
            If s.Name.ToUpper = ss.ToUpper Then
                stB = s
            End If
        Next
        If stB Is Nothing Then
            MsgBox("The Stampname is invalid or not assigned to the user")
            Return False
        End If
        ' The call blocks on .Result; the document ID must be numeric, because CInt throws
        ' otherwise, and the exception is not caught here.
        Dim doc As Document = serviceCon.GetFromDocumentForDocumentAsync(CInt(docID), fcToBeUsed.Id).Result

        Try


            Dim placeStamp As New StampPlacement()
            placeStamp.StampId = stB.Id
            placeStamp.Layer = 1
            cLogger.log("Setting Stamp location")
            ' The position comes from "x;y", e.g. "120;340" gives X=120 and Y=340; with an empty
            ' setting the default location is kept.
            If _currentConfig._stampXY <> "" Then
                Dim sXY As String() = Split(_currentConfig._stampXY, ";")
                placeStamp.Location.X = CInt(sXY(0))
                placeStamp.Location.Y = CInt(sXY(1))
            End If
            cLogger.log("Getting formfields")
            Dim myFields As New List(Of FormFieldValue)
            For Each mFields As StampFormField In stB.FormField
                Dim fieldV As New FormFieldValue

                fieldV.Name = mFields.Name
                ' Each stamp form field is filled from the document index field whose name equals
                ' the stamp field's Label, and the value is converted to text.
                fieldV.Value = CStr(doc.GetDocumentIndexFieldsFromFieldsRelation().Item(mFields.Label).Item)
                myFields.Add(fieldV)
            Next
            placeStamp.Field = myFields
            cLogger.log("Getting sections")
            ' The two Exit For statements limit stamping to the first page of the first section.
            For Each sec As Section In doc.GetSectionsFromSectionsRelation().Section
                cLogger.log("Got Section")
                sec = sec.GetSectionFromSelfRelation()
                For Each pg As Page In sec.Pages.GetPagesFromNextBlockRelation().Page
                    cLogger.log("Getting pages")
                    Dim myPage As Page = pg.GetPageFromSelfRelation()
                    cLogger.log("Got page")
                    myPage.PostToStampRelationForAnnotation(placeStamp)
                    Exit For
                Next
                Exit For
            Next
            Return True
        Catch ex As Exception
            TopMostMsgBox.Show("Error Placing Stamp on document" & vbNewLine & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns the length of the cabinet field with exactly this DBFieldName, and 0 if there is no
    ''' such field or the server call fails.
    ''' </summary>
    Friend Function GetFieldLength(sField As String) As Integer
        Try
            For Each fles As FileCabinetField In serviceCon.GetFileCabinet(_currentConfig._myGUID).Fields
                If fles.DBFieldName = sField Then
                    Return fles.Length
                End If
            Next
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' True when the configured cabinet wants index entries stored in upper case; this throws if
    ''' the connection or cabinet cannot be reached.
    ''' </summary>
    Friend Function IndexAllUpper() As Boolean
        Connect()
        Return serviceCon.GetFileCabinet(_currentConfig._myGUID).AddIndexEntriesInUpperCase
    End Function
    ''' <summary>
    ''' Splits a PDF into one uncompressed TIFF per page next to it, e.g. "inv.pdf" with two pages
    ''' gives "inv_0.tif" and "inv_1.tif", then deletes the PDF and returns the new paths.
    ''' </summary>
    Private Function ConvertPDFtoTIFF(pdfFile As String) As System.Collections.ArrayList
        Try
            Vintasoft.Imaging.ImagingGlobalSettings.RegisterImaging("Jane Doe", "licensing@vendor.example", "<VINTASOFT_IMAGING_LICENSE_KEY>")
            Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfReader("<VINTASOFT_PDF_READER_LICENSE_KEY>")
            Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfWriter("<VINTASOFT_PDF_WRITER_LICENSE_KEY>")
            cLogger.log("Converting PDF file to TIF")
            ' create a Vintasoft image collection
            Dim pdfImages = New Vintasoft.Imaging.ImageCollection()

            ' create a Vintasoft Tiff encoder without compression
            Dim tiffEncoder = New Vintasoft.Imaging.Codecs.TiffEncoder()
            tiffEncoder.Settings.Compression = Vintasoft.Imaging.Codecs.Tiff.TiffCompression.None

            Dim pdfTemporaryFile = New IO.FileInfo(pdfFile)
            ' add PDF file to collection
            pdfImages.Add(pdfTemporaryFile.FullName)
            ' iterate all pages of images collection
            Dim pageNumber = 0
            Dim nPdfPages = New ArrayList()
            For pageNumber = 0 To pdfImages.Count - 1

                Dim tiffTemporaryFile As String = pdfTemporaryFile.Directory.FullName & "\" & IO.Path.GetFileNameWithoutExtension(pdfTemporaryFile.FullName) & "_" & pageNumber & ".tif"
                ' An existing file with the same name is removed first, so each page is written to
                ' a fresh file.
                If (IO.File.Exists(tiffTemporaryFile)) Then
                    IO.File.Delete(tiffTemporaryFile)
                End If
                ' save current PDF page as Tiff file
                pdfImages(pageNumber).Save(tiffTemporaryFile, tiffEncoder)
                nPdfPages.Add(tiffTemporaryFile)
            Next pageNumber
            tiffEncoder.Dispose()
            pdfImages.ClearAndDisposeItems()
            pdfImages.Dispose()
            IO.File.Delete(pdfFile)
            Return nPdfPages
        Catch ex As Exception
            cLogger.log("Error converting PDF file to TIF: " & ex.Message)
            ' On failure it returns Nothing, and the PDF is not deleted if the error came before
            ' the delete step.
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Renders every PDF page at 300 dpi into a single multi-page T6 fax TIFF named like the PDF
    ''' with a .tif extension, deletes the PDF, and returns the TIFF path or Nothing on error.
    ''' </summary>
    Private Function ConvertPDFtoTIFFG4(pdfFile As String) As String
        Try
            Vintasoft.Imaging.ImagingGlobalSettings.RegisterImaging("Jane Doe", "licensing@vendor.example", "<VINTASOFT_IMAGING_LICENSE_KEY>")
            Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfReader("<VINTASOFT_PDF_READER_LICENSE_KEY>")
            Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfWriter("<VINTASOFT_PDF_WRITER_LICENSE_KEY>")
            cLogger.log("Converting PDF file to TIF")
            ' create a Vintasoft image collection
            Dim pdfImages = New Vintasoft.Imaging.ImageCollection()

            ' create a Vintasoft Tiff encoder
            Dim g4Encoder = New Vintasoft.Imaging.Codecs.TiffEncoder()

            Dim pdfTemporaryFile = New IO.FileInfo(pdfFile)
            Dim tiffTemporaryFile As String = pdfTemporaryFile.Directory.FullName & "\" & IO.Path.GetFileNameWithoutExtension(pdfTemporaryFile.FullName) & ".tif"
            If (IO.File.Exists(tiffTemporaryFile)) Then
                IO.File.Delete(tiffTemporaryFile)
            End If
            ' add PDF file to collection
            pdfImages.Add(pdfTemporaryFile.FullName)


            Dim rset As New Vintasoft.Imaging.Codecs.RenderingSettings(300, 300, System.Drawing.Drawing2D.InterpolationMode.Default, System.Drawing.Drawing2D.SmoothingMode.Default)
            pdfImages.SetRenderingSettings(rset)
            g4Encoder.Settings.Compression = Vintasoft.Imaging.Codecs.Tiff.TiffCompression.GroupFaxT6
            ' The encoder and the image collection are disposed before the stream is closed, and
            ' the PDF is deleted only after that.
            Dim fs As New IO.FileStream(tiffTemporaryFile, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite)
            g4Encoder.SaveImages(pdfImages, fs)

            g4Encoder.Dispose()
            pdfImages.ClearAndDisposeItems()
            pdfImages.Dispose()
            fs.Close()
            IO.File.Delete(pdfFile)
            Return tiffTemporaryFile
        Catch ex As Exception
            cLogger.log("Error converting PDF file to TIF: " & ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Looks up the cabinet type of a field by exact DBFieldName; an unknown field or a failed call
    ''' counts as Text, so callers treat it like a text field.
    ''' </summary>
    Friend Function GetFieldType(sField As String) As DWFieldType
        Try
            For Each fles As FileCabinetField In serviceCon.GetFileCabinet(_currentConfig._myGUID).Fields
                If fles.DBFieldName = sField Then
                    Return fles.DWFieldType
                End If
            Next
            Return DWFieldType.Text
        Catch ex As Exception
            Return DWFieldType.Text
        End Try
    End Function


    ''' <summary>
    ''' Returns the user's database name (DBName); LongUser below returns the display Name of the
    ''' same user info.
    ''' </summary>
    Friend Function ShortUser() As String
        Connect()
        Dim myUser As UserInfo
        myUser = serviceCon.Organizations(0).GetUserInfoFromUserInfoRelation()
        Return myUser.User.DBName
    End Function
    Friend Function LongUser() As String
        Connect()
        Dim myUser As UserInfo
        myUser = serviceCon.Organizations(0).GetUserInfoFromUserInfoRelation()
        Return myUser.User.Name
    End Function
    ''' <summary>
    ''' Duplicate check: finds documents where sField equals the trimmed value through the cabinet's
    ''' first search dialog, and for the first hit returns "store user - local store time", or ""
    ''' when nothing is found or anything fails.
    ''' </summary>
    Friend Function CheckDouble(sField As String, sValue As String) As String
        Connect()
        If bOrgFailed Then

            If isoLang = Language.English Then
                TopMostMsgBox.Show("Your license code is only valid for uasage with the DocuWare organization: " & licOrg)
            Else
                TopMostMsgBox.Show("Der Lizenzschlüssel erlaubt nur Verbindungen zur DocuWare Organisation: " & licOrg)
            End If
            Return ""
        Else
            Try
                cLogger.log("1")
                Dim fc As FileCabinet = serviceCon.GetFileCabinet(_currentConfig._myGUID)
                cLogger.log("2")
                If fc Is Nothing Then
                    If isoLang = Language.English Then
                        TopMostMsgBox.Show("The filecabinet could not be opened")
                    Else
                        TopMostMsgBox.Show("Das Archiv konnte nicht geöffnet werden")
                    End If
                    Return ""
                Else
                    cLogger.log("3")
                    Dim cond As DialogExpression = New DialogExpression()
                    cond.Operation = DialogExpressionOperation.[And]
                    cond.Condition = New List(Of DialogExpressionCondition)()
                    cLogger.log("4")
                    cond.Condition.Add(DialogExpressionCondition.Create(sField, sValue.Trim()))
                    cLogger.log("5")
                    ' Up to 99 hits are requested, but only the first one is read.
                    cond.Count = 99
                    cond.SortOrder = New List(Of SortedField)()

                    Dim myd As Dialog = fc.GetDialogInfosFromSearchesRelation().Dialog(0).GetDialogFromSelfRelation
                    cLogger.log(myd.DisplayName)
                    Dim res As DocumentsQueryResult = myd.Query.PostToDialogExpressionRelationForDocumentsQueryResult(cond)
                    Dim sResult As String = ""
                    If res.Items.Count > 0 Then
                        Dim doc As Document = res.Items.Item(0)
                        ' DWSTOREUSER and DWSTOREDATETIME are read from the first hit; the store
                        ' time is turned into local time before formatting, e.g. "jdoe - "
                        ' followed by the local date and time.
                        sResult = CStr(doc.GetDocumentIndexFieldsFromFieldsRelation()("DWSTOREUSER").Item) & " - "
                        Dim fDate As DateTime = CDate(doc.GetDocumentIndexFieldsFromFieldsRelation()("DWSTOREDATETIME").Item)
                        fDate = fDate.ToLocalTime

                        sResult &= fDate.ToString
                    Else
                        sResult = ""

                    End If
                    Return sResult
                End If
            Catch ex As Exception
                cLogger.log(ex.Message)
                Return ""
            End Try

        End If
    End Function

    ''' <summary>
    ''' Searches the configured cabinet, or the basket when one is configured, for the first
    ''' document whose sField equals the trimmed value and opens it through OpenDocID; returns "" if
    ''' nothing is found.
    ''' </summary>
    Friend Function Open(sGuid As String, sField As String, sValue As String) As String
        Connect()
        If bOrgFailed Then
            If isoLang = Language.English Then
                TopMostMsgBox.Show("Your license code is only valid for usage with the DocuWare organization: " & licOrg)
            Else
                TopMostMsgBox.Show("Der Lizenzschlüssel erlaubt nur Verbindungen zur DocuWare Organisation: " & licOrg)
            End If
            Return ""
        Else
            Try
                Dim fcId = _currentConfig._myGUID
                If _currentConfig._myWBGUID <> "" Then
                    fcId = _currentConfig._myWBGUID
                End If
                Dim fc As FileCabinet = serviceCon.GetFileCabinet(fcId)
                If fc Is Nothing Then
                    If isoLang = Language.English Then
                        TopMostMsgBox.Show("The filecabinet could not be opened")
                    Else
                        TopMostMsgBox.Show("Das Archiv konnte nicht geöffnet werden")
                    End If
                    Return ""
                Else
                    Dim sResult As String = ""
                    Dim cond As DialogExpression = New DialogExpression()
                    cond.Operation = DialogExpressionOperation.[And]
                    cond.Condition = New List(Of DialogExpressionCondition)()
                    cond.Condition.Add(DialogExpressionCondition.Create(sField, sValue.Trim()))
                    cond.Count = 99
                    cond.SortOrder = New List(Of SortedField)()
                    Dim res As DocumentsQueryResult = fc.GetDialogInfosFromSearchesRelation().Dialog(0).GetDialogFromSelfRelation.Query.PostToDialogExpressionRelationForDocumentsQueryResult(cond)
                    If res.Items.Count > 0 Then
                        Dim docID As String = res.Items.Item(0).GetDocumentFromSelfRelation().Id
                        ' The cabinet or basket ID from the configuration is passed on, and
                        ' OpenDocID resolves "99999" again in the same way.
                        Return OpenDocID(fcId, docID)
                    Else
                        sResult = ""

                    End If
                    Return sResult

                End If
            Catch ex As Exception
                TopMostMsgBox.Show(ex.Message)
                Return ""
            End Try
        End If
    End Function

    ''' <summary>
    ''' Requests the document with automatic file type selection, blocking on .Result, and returns
    ''' the response content stream, which the caller must read and dispose.
    ''' </summary>
    Friend Function DownloadDocumentContent(document As Document) As IO.Stream

        Dim fileDownload As New FileDownload With {.TargetFileType = FileDownloadType.Auto}
        Dim docDownload = document.PostToFileDownloadRelationForStreamAsync(fileDownload).Result
        Dim fs = IO.File.Create(IO.Path.GetFileName(docDownload.ContentHeaders.ContentDisposition.FileName))
        fs.Close()
        Return docDownload.Content

    End Function

    ''' <summary>
    ''' Downloads the first section of a document into %TEMP%\MailConnect\&lt;docId&gt;\ and returns
    ''' the local file path; "" means the document could not be opened.
    ''' </summary>
    Friend Function OpenDocID(sGuid As String, sDocID As String) As String
        If sDocID = "WebBasket" Then
            If isoLang = Language.English Then
                TopMostMsgBox.Show("The document was stored in a WebBasket and can not be opened directly")
            Else
                TopMostMsgBox.Show("Das Dokument wurde in einem WebBriefkorb gespeichert und kann daher nicht direkt geöffnet werden")
            End If
            Return ""
        Else
            Connect()
            If bOrgFailed Then
                If isoLang = Language.English Then
                    TopMostMsgBox.Show("Your license code is only valid for usage with the DocuWare organization: " & licOrg)
                Else
                    TopMostMsgBox.Show("Der Lizenzschlüssel erlaubt nur Verbindungen zur DocuWare Organisation: " & licOrg)
                End If
                Return ""
            Else
                Try
                    Dim FcId = _currentConfig._myGUID
                    If _currentConfig._myWBGUID <> "" Then FcId = _currentConfig._myWBGUID
                    ' "99999" stands for the default basket here as well, but the ID found is used
                    ' without adding the "b_" prefix.
                    If _currentConfig._myWBGUID = "99999" Then
                        For Each fcinner As FileCabinet In serviceCon.Organizations(0).GetFileCabinetsFromFilecabinetsRelation.FileCabinet
                            If fcinner.IsBasket = True And fcinner.Default = True Then
                                FcId = fcinner.Id
                                Exit For
                            End If

                        Next
                    End If
                    Dim fc As FileCabinet = serviceCon.GetFileCabinet(FcId)
                    If fc Is Nothing Then
                        If isoLang = Language.English Then
                            TopMostMsgBox.Show("The filecabinet could not be opened")
                        Else
                            TopMostMsgBox.Show("Das Archiv konnte nicht geöffnet werden")
                        End If
                        Return ""
                    Else
                        ' An explicit sGuid is used to fetch the document, and only an empty one
                        ' falls back to the resolved cabinet ID.
                        If sGuid = "" Then sGuid = FcId
                        Dim doc As Document = serviceCon.GetFromDocumentForDocumentAsync(CInt(sDocID), sGuid).Result
                        Dim pathDel As String = IO.Path.Combine(IO.Path.GetTempPath() & "\MailConnect\")
                        Try
                            ' The whole MailConnect temp folder is deleted before each download,
                            ' so a file opened earlier disappears; files still locked make the
                            ' delete fail, and that failure is ignored.
                            IO.Directory.Delete(pathDel, True)
                        Catch ex As Exception
                        End Try
                        Dim myPath = IO.Path.Combine(IO.Path.GetTempPath() & "\MailConnect\" & doc.Id & "\")

                        Try
                            IO.Directory.CreateDirectory(myPath)
                        Catch ex As Exception

                        End Try

                        ' Only the first section is downloaded, under its original file name, so
                        ' documents with several sections open only that first file.
                        Dim file = myPath & IO.Path.GetFileName(doc.Sections(0).OriginalFileName)

                        Using streamDownload As IO.FileStream = IO.File.Create(file), streamServer As IO.Stream = doc.Sections(0).GetSectionFromSelfRelation().GetStreamFromFileDownloadRelation()
                            streamServer.CopyTo(streamDownload)
                        End Using

                        Return file
                    End If
                Catch ex As Exception
                    TopMostMsgBox.Show(ex.Message)
                    Return ""
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the input mask of the dialog field with exactly this DBFieldName; "" when no dialog
    ''' is loaded, no field matches, or the cabinet cannot be opened.
    ''' </summary>
    Friend Function GetRegEx(sField As String) As String
        If serviceCon.GetFileCabinet(_currentConfig._myGUID) Is Nothing Then
            If isoLang = Language.English Then
                TopMostMsgBox.Show("The filecabinet could not be opened")
            Else
                TopMostMsgBox.Show("Das Archiv konnte nicht geöffnet werden")
            End If

            Return ""
        Else
            Dim sReturn As String = ""
            Try
                For Each df As DialogField In _currentConfig._DialogDefS.Fields
                    If df.DBFieldName = sField Then
                        Return df.Mask
                    End If
                Next
                sReturn = ""
            Catch ex As Exception
                sReturn = ""
            End Try
            Return sReturn
        End If

    End Function

    ''' <summary>
    ''' Same lookup as GetRegEx but returns the text shown when the mask is not met.
    ''' </summary>
    Friend Function GetRegExError(sField As String) As String
        If serviceCon.GetFileCabinet(_currentConfig._myGUID) Is Nothing Then
            If isoLang = Language.English Then
                TopMostMsgBox.Show("The filecabinet could not be opened")
            Else
                TopMostMsgBox.Show("Das Archiv konnte nicht geöffnet werden")
            End If

            Return ""
        Else
            Dim sReturn As String = ""
            Try
                For Each df As DialogField In _currentConfig._DialogDefS.Fields
                    If df.DBFieldName = sField Then
                        Return df.MaskErrorText
                    End If
                Next
                sReturn = ""
            Catch ex As Exception
                sReturn = ""
            End Try
            Return sReturn
        End If

    End Function

    ''' <summary>
    ''' Asks the server for the values of sField that fit what the user has already entered in
    ''' cFields, and returns them in a Collection; on any error it returns the values collected so
    ''' far, which are usually none.
    ''' </summary>
    Friend Function GetSelectList(sField As String, cFields As DocuWareFields, isSelective As Boolean) As Collection
        Connect()
        Dim sList As Collection = New Collection()
        ' The select list is posted to the store dialog, so the dialog is loaded first if Connect
        ' has not done so yet.
        If _currentConfig._DialogDefS Is Nothing Then GetDialog()
        Try

            Dim fc As FileCabinet = serviceCon.GetFileCabinet(_currentConfig._myGUID)
            If fc Is Nothing Then
                If isoLang = Language.English Then
                    TopMostMsgBox.Show("The filecabinet could not be opened")
                Else
                    TopMostMsgBox.Show("Das Archiv konnte nicht geöffnet werden")
                End If

                Return sList
            Else
                Dim iCount As Integer = cFields.Count
                For Each df As DialogField In _currentConfig._DialogDefS.Fields
                    If df.DBFieldName = sField Then

                    End If

                Next
                Dim sVersion = serviceCon.ServiceDescription.Version

                Dim listExp As SelectListExpression = New SelectListExpression()
                Dim cond As DialogExpression = New DialogExpression()
                cond.Operation = DialogExpressionOperation.And
                cond.Condition = New List(Of DialogExpressionCondition)()
                For Each dwfield As DocuWareField In cFields
                    ' GetFieldType makes one server call per field, so the cost grows with the
                    ' number of fields in cFields.
                    Dim fType As DWFieldType = GetFieldType(dwfield._FieldName)
                    ' The requested field's own text becomes the value prefix, except on 6.7
                    ' servers, where it is handled by the branch below like any other field.
                    If dwfield._FieldName = sField And Not sVersion.ToString.StartsWith("6.7") Then
                        listExp.ValuePrefix = dwfield._FieldValue.Trim()
                    ElseIf fType = DWFieldType.Text Or fType = DWFieldType.Keywords Then
                        Dim val As String = dwfield._FieldValue.Trim
                        ' Text and keyword values are filtered with a trailing wildcard inside
                        ' quotes: "Mei" becomes "Mei*", and an empty value becomes "*", which
                        ' matches everything.
                        If Not val.EndsWith("*") Then val = val & "*"
                        cond.Condition.Add(DialogExpressionCondition.Create(dwfield._FieldName, Chr(34) & val & Chr(34)))
                    End If
                Next
                Dim resultCount = mMail.limitResultList
                ' A positive mMail.limitResultList caps both the list and the search; zero or a
                ' negative value falls back to 1000.
                If resultCount > 0 Then
                    listExp.Limit = resultCount
                    cond.Count = resultCount

                Else
                    listExp.Limit = 1000
                    cond.Count = 1000
                End If
                cond.SortOrder = New List(Of SortedField)()


                listExp.FieldName = sField
                listExp.DialogExpression = cond
                Dim SelectListResList As SelectListResult = _currentConfig._DialogDefS.PostToSelectListRelationForSelectListResult(listExp)
                For i As Integer = 0 To SelectListResList.Value.Count - 1
                    sList.Add(SelectListResList.Value(i))

                Next


                Return sList
            End If
        Catch ex As Exception
            TopMostMsgBox.Show("Error creating the selectionlist: " & ex.Message)
            Return sList
        End Try
    End Function


    ''' <summary>
    ''' State of one configured index field: its name, label and current value, the mail property or
    ''' fixed text it is filled from, optional SQL lookup settings, and input rules copied from the
    ''' dialog.
    ''' </summary>
    Friend Class DocuWareField
        Friend _FieldName As String
        Friend _FieldLabel As String
        Friend _FieldValue As String
        Friend _ValueMailProp As Integer
        Friend _ValueMailPropSent As Integer
        Friend _ValueFixed As String
        Friend _ValueFixedSent As String
        Friend _SQLQuery As String
        Friend _SQLConnection As String
        Friend _SQLType As String
        Friend _SQLonEnter As Boolean
        Friend _IsOnlySelectList As Boolean = False
        Friend _IsReadOnly As Boolean = False


        Friend _fieldType As DocuWare.Platform.ServerClient.DWFieldType
        Friend _IsNotSelektiv As Boolean = False
        Friend _IsSelective As Boolean = False
        Friend _IsStorageMask As Boolean = False
        Friend _IsKeyWord As Boolean = False
        Friend _IsMustBeFilled As Boolean = False
        Friend _IsDate As Boolean = False
        Friend _RegEx As String = ""
        Friend _RegExError As String = ""
        ''' <summary>
        ''' The length and the type stay at -1 until FillNewFieldProps finds a matching dialog
        ''' field.
        ''' </summary>
        Friend _fieldLength As Integer = -1
        Friend _dwFieldType As DWFieldType = -1

    End Class

    ''' <summary>
    ''' Typed list of DocuWareField used as the index set passed to StoreGAPI and GetSelectList;
    ''' Item casts each stored entry back to DocuWareField.
    ''' </summary>
    Friend Class DocuWareFields
        Inherits CollectionBase
        Friend Sub Add(_dwfield As DocuWareField)
            Me.List.Add(_dwfield)

        End Sub
        Default Friend Overridable ReadOnly Property Item(index As Integer) As DocuWareField
            Get
                Return DirectCast(Me.List(index), DocuWareField)
            End Get
        End Property

    End Class
End Module
