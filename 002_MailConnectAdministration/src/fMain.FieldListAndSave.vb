' Lets the user stage DocuWare field mappings in memory and write the whole configuration to a
' settings file. SetFieldsToMem reads the field editor controls into a DocuWareField, takes the
' input mask and its error text from the selected store dialog, and appends the entry to myFields;
' GetFieldsFromMem does the reverse for one label and drops that entry from myFields.
' ReloadDWFields fills four index-aligned combo boxes with the cabinet's fields not yet in
' myFields, and the selection handlers keep those boxes on the same index. SaveToFile validates
' the form, asks for a path only once, then writes the general options, the monitored folders and
' one section per field.
Imports System.IO
Imports System.Text.RegularExpressions
Imports DocuWare.Platform.ServerClient
Imports System.Security.Cryptography
Imports Kjs.AppLife.Update.Controller
Imports MailConnect_Community
Imports CleanCodeControls
Imports DocuWare.Platform.ServerClient.ApiMeta
Imports DocuWare.Platform.ServerClient.Extensions
Imports MailConnectAdministration.SearchDocCC


Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the field entry from the editor controls and appends it to myFields without checking
    ''' for an existing entry with the same label; the file cabinet and the dialog are fetched from
    ''' the server on each call.
    ''' </summary>
    Private Sub SetFieldsToMem()
        Dim dwFC As FileCabinet = serviceCon.GetFileCabinet(_DWFCGUID.Text)
        Dim dwDiag As DialogInfo
        ' Scans every dialog of the cabinet's store relation; when none has the id in
        ' _DWDialogGUID, dwDiag stays Nothing, and GetRegEx and GetRegExErr then return empty
        ' strings through their Catch.
        For Each di As DialogInfo In dwFC.GetDialogInfosFromStoresRelation().Dialog
            If di.Id = _DWDialogGUID.Text Then
                ' Only the matching dialog info is expanded into the full dialog, which carries
                ' the field masks.
                dwDiag = di.GetDialogFromSelfRelation()
            End If
        Next

        Dim myfld = New DocuWareField()
        myfld._FieldName = _fDWFieldDB.Text
        myfld._FieldLabel = _fLabel.Text
        myfld._ValueMailProp = _fMailPropValRec.Text
        myfld._ValueMailPropSent = _fMailPropValSent.Text
        myfld._ValueFixed = _fFixed.Text
        myfld._ValueFixedSent = _fFixedOut.Text
        myfld._SQLQuery = _sqlQuery.Text
        myfld._SQLConnection = _sqlConnection.Text
        myfld._SQLType = _sqlType.SelectedIndex
        myfld._SQLonEnter = _sqlOnFocus.Checked
        myfld._IsNotSelektiv = _fnotSelektiv.Checked
        myfld._IsOnlySelectList = _fOnlySelectlist.Checked
        myfld._IsReadOnly = _fReadOnly.Checked
        myfld._IsStorageMask = _fInStoreMask.Checked
        myfld._IsMustBeFilled = _fNotEmpty.Checked
        ' The type text is compared upper-cased: exactly "DATE" sets the date flag, and any type
        ' containing "KEYWORD" sets the keyword flag.
        myfld._IsDate = _fDWFieldType.Text.ToUpper() = "DATE"
        myfld._ISKeyword = _fDWFieldType.Text.ToUpper().Contains("KEYWORD")
        ' Enum.Parse is case-sensitive here and throws when the type text is not a DWFieldType
        ' member name, so in that case the entry is never added.
        myfld._dwFieldType = DirectCast([Enum].Parse(GetType(DWFieldType), _fDWFieldType.Text), DWFieldType)
        myfld._fieldLength = _fDWFieldLength.Text

        ' The mask is looked up by exact DB field name, so it comes from the dialog field bound to
        ' the chosen column.
        myfld._RegEx = GetRegEx(_fDWFieldDB.Text, dwDiag)
        myfld._RegExError = GetRegExErr(_fDWFieldDB.Text, dwDiag)

        myFields.Add(myfld)
    End Sub

    ''' <summary>
    ''' Moves one stored entry back into the editor: the first entry whose label matches sName
    ''' ignoring case fills the controls and is then removed from myFields, so storing it again
    ''' through SetFieldsToMem does not duplicate it.
    ''' </summary>
    Private Sub GetFieldsFromMem(ByVal sName As String)
        For Each myDoc As DocuWareField In myFields
            If myDoc._FieldLabel.ToUpper() = sName.ToUpper() Then
                ResetFields(False)
                ' The field's own DB name is passed as sIgnore because the entry is still in
                ' myFields at this point; otherwise the reload would leave it out of the very
                ' lists it is about to be shown in.
                ReloadDWFields(myDoc._FieldName)
                _fDWFieldDB.Text = myDoc._FieldName
                _fLabel.Text = myDoc._FieldLabel
                _fMailPropValRec.Text = myDoc._ValueMailProp
                _fMailPropValSent.Text = myDoc._ValueMailPropSent
                _fFixed.Text = myDoc._ValueFixed
                _fFixedOut.Text = myDoc._ValueFixedSent
                _fInStoreMask.Checked = myDoc._IsStorageMask
                _fnotSelektiv.Checked = myDoc._IsNotSelektiv
                _fOnlySelectlist.Checked = myDoc._IsOnlySelectList
                _fReadOnly.Checked = myDoc._IsReadOnly
                _fNotEmpty.Checked = myDoc._IsMustBeFilled
                ' The SQL option is only switched on here; an entry with an empty query leaves
                ' _fUseSQL unchanged.
                If Not myDoc._SQLQuery = "" Then
                    _fUseSQL.Checked = True
                End If
                _sqlQuery.Text = myDoc._SQLQuery
                _sqlConnection.Text = myDoc._SQLConnection
                _sqlType.SelectedIndex = myDoc._SQLType
                _sqlOnFocus.Checked = myDoc._SQLonEnter
                ' The stored enum is written back as its name, the same text form that
                ' SetFieldsToMem parses.
                _fDWFieldType.Text = myDoc._dwFieldType.ToString
                _fDWFieldLength.Text = myDoc._fieldLength
                ' RemoveEntry clears the collection this loop walks, so the loop must end right
                ' after it.
                RemoveEntry(sName)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Drops every entry whose label matches sName ignoring case, so duplicates go too. The old
    ''' collection object is cleared before myFields is pointed at the new one, so any other
    ''' reference to it sees an empty list.
    ''' </summary>
    Private Sub RemoveEntry(ByVal sName As String)
        Dim myTempListe As New DocuWareFields
        For Each myitem As DocuWareField In myFields
            If Not myitem._FieldLabel.ToUpper() = sName.ToUpper() Then
                myTempListe.Add(myitem)
            End If
        Next
        myFields.Clear()
        myFields = myTempListe
    End Sub

    ''' <summary>
    ''' Rebuilds the field pickers from the cabinet's fields. _fDWField, _fDWFieldDB, _fDWFieldType
    ''' and _fDWFieldLength each receive one item per field in the same pass, so an index means the
    ''' same field in all four; the selection handlers rely on that. The two regex lists are only
    ''' emptied.
    ''' </summary>
    Private Sub ReloadDWFields(Optional sIgnore As String = "")
        Dim dwFC As FileCabinet = serviceCon.GetFileCabinet(_DWFCGUID.Text)
        _fDWField.Items.Clear()
        _fDWFieldDB.Items.Clear()
        _fDWFieldType.Items.Clear()
        _fDWFieldLength.Items.Clear()
        _fDWFieldRegExError.Items.Clear()
        _fDWFieldRegEx.Items.Clear()
        Dim bFound As Boolean = False

        For Each item As DocuWare.Platform.ServerClient.FileCabinetField In dwFC.Fields
            bFound = False
            ' Only fields with Scope 0 are offered for selection.
            If item.Scope = 0 Then
                ' A field named by sIgnore, ignoring case, stays listed even though it is in
                ' myFields. Example: myFields holds COMPANY and the cabinet has COMPANY and
                ' DOCDATE; with sIgnore "company" both are listed, with any other value only
                ' DOCDATE.
                If sIgnore.ToUpper() = item.DBFieldName.ToUpper() Then
                    bFound = False

                Else
                    For Each myDoc As DocuWareField In myFields
                        If myDoc._FieldName.ToUpper() = item.DBFieldName.ToUpper() Then
                            bFound = True

                            Exit For
                        End If
                    Next
                End If

                If bFound = False Then
                    _fDWField.Items.Add(item.DisplayName)
                    _fDWFieldDB.Items.Add(item.DBFieldName)
                    _fDWFieldType.Items.Add(item.DWFieldType)
                    _fDWFieldLength.Items.Add(item.Length)
                End If
            End If

            ' Runs for every cabinet field regardless of scope and refreshes the length and type
            ' of stored entries from the server; this match is case-sensitive, unlike the one
            ' above.
            For Each myDoc As DocuWareField In myFields
                If myDoc._FieldName = item.DBFieldName Then
                    myDoc._fieldLength = item.Length
                    myDoc._dwFieldType = item.DWFieldType
                End If
            Next

        Next
    End Sub

    ''' <summary>
    '''     Finds the Regex for a field in the store dialog
    ''' </summary>
    ''' <param name="sField">The field we search the Regex for</param>
    ''' <param name="myDiag">Object that has all information regarding the stores dialog</param>
    ''' <returns>Either the regex or an empty string if none was found</returns>
    Friend Function GetRegEx(sField As String, myDiag As Dialog) As String
        ' A Nothing dialog, as SetFieldsToMem passes when no dialog id matched, fails inside the
        ' Try and yields an empty string.
        Try

            For Each fld As DialogField In myDiag.Fields
                ' The first dialog field whose DB name matches exactly, case-sensitive, wins.
                If fld.DBFieldName = sField Then
                    Return fld.Mask
                End If
            Next

            Return ""
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    '''     Gets the custom error message if the Regex returns false
    ''' </summary>
    ''' <param name="sField">The field name to find the error message for</param>
    ''' <param name="myDiag">The dialog where we find the information</param>
    ''' <returns>Either the text or an empty string in case of an error</returns>
    Friend Function GetRegExErr(sField As String, myDiag As Dialog) As String
        Try
            ' Same lookup as GetRegEx, so the message and the mask come from the same dialog
            ' field.
            For Each fld As DialogField In myDiag.Fields
                If fld.DBFieldName = sField Then
                    Return fld.MaskErrorText
                End If
            Next

            Return ""
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Selecting a display name selects the same index in the type, DB-name and length lists, then
    ''' derives a label by turning each listed punctuation character into a space. Example:
    ''' "Invoice-No." becomes "Invoice No "; letters, digits and underscores are kept. The label
    ''' later also names the field's settings section, with spaces replaced by underscores.
    ''' </summary>
    Private Sub _fDWField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _fDWField.SelectedIndexChanged
        _fDWFieldType.SelectedIndex = _fDWField.SelectedIndex
        _fDWFieldDB.SelectedIndex = _fDWField.SelectedIndex
        _fDWFieldLength.SelectedIndex = _fDWField.SelectedIndex
        Dim _ActChars As String = "!@#$%^&*()+=-[]\';,./{}|:<>?" & ControlChars.Quote
        Dim sName As String = _fDWField.Text
        For index As Integer = 0 To _ActChars.Length - 1
            sName = Replace(sName, _ActChars(index), " ")
        Next
        _fLabel.Text = sName

    End Sub

    ''' <summary>
    ''' Keeps the lists aligned when the DB name is picked instead. Setting _fDWField.SelectedIndex
    ''' raises that control's handler when the index changes, which also rewrites _fLabel.
    ''' </summary>
    Private Sub _fDWFieldDB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _fDWFieldDB.SelectedIndexChanged
        _fDWFieldType.SelectedIndex = _fDWFieldDB.SelectedIndex
        _fDWField.SelectedIndex = _fDWFieldDB.SelectedIndex
        ' Read after the line above, so _fDWField already holds the DB list's index.
        _fDWFieldLength.SelectedIndex = _fDWField.SelectedIndex
    End Sub

    ''' <summary>
    ''' Loads the selected label's stored settings back into the editor and removes the entry from
    ''' myFields and from the list; the list position is kept in currIndex.
    ''' </summary>
    Private Sub _btnFieldRemove_Click(sender As Object, e As EventArgs) Handles _btnFieldRemove.Click
        If _lvFields.SelectedItems.Count > 0 Then
            Dim sFieldname As String = _lvFields.SelectedItem
            GetFieldsFromMem(sFieldname)
            ' Must be read before RemoveAt, which changes the selection.
            currIndex = _lvFields.SelectedIndex
            _lvFields.Items.RemoveAt(_lvFields.SelectedIndex)
        End If
    End Sub

    Private Sub _btnDisconnect_Click(sender As Object, e As EventArgs) Handles _btnDisconnect.Click
        DoInit()
    End Sub

    Private Sub NeuToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NeuToolStripMenuItem.Click
        DoInit()
    End Sub

    Private Sub BeendenToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles BeendenToolStripMenuItem1.Click
        Close()
    End Sub

    Private Sub _btnSave_Click(sender As Object, e As EventArgs) Handles _btnSave.Click
        ' The save dialog starts in AppData\MailConnect3 when that folder exists, otherwise in
        ' AppData\MailConnect, which is created if missing. The start folder only matters when
        ' SaveToFile actually shows the dialog, that is, while no file name is set.
        If Not Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\") Then
            If Not Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\") Then
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\")
            End If
            SaveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\"
        Else
            SaveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\"
        End If
        SaveToFile()
    End Sub

    ''' <summary>
    ''' Checks the form in a fixed order and stops at the first failure, selecting the tab that
    ''' holds the control and setting an ErrorProvider message, English when isoLang is 1 and German
    ''' otherwise; it then returns False without writing. On success it writes every setting and
    ''' returns True.
    ''' </summary>
    Private Function SaveToFile() As Boolean
        ResetErrorProvider()
        If _DWFC.Text = "" Then
            TabControl1.SelectTab(0)
            If isoLang = 1 Then
                ErrorProvider1.SetError(_DWFC, "Please select your file cabinet")
            Else
                ErrorProvider1.SetError(_DWFC, "Wählen Sie ein Archiv aus")
            End If

            ' A failing Focus call is ignored so the validation result is still returned.
            Try
                _DWFC.Focus()
            Catch ex As Exception
            End Try
            Return False
        End If
        If _DWDialog.Text = "" Then
            TabControl1.SelectTab(0)
            If isoLang = 1 Then
                ErrorProvider1.SetError(_DWDialog, "Please select a dialog for your select lists")
            Else
                ErrorProvider1.SetError(_DWDialog, "Wählen Sie eine Dialog für die Auswahllisten")
            End If

            Try
                _DWDialog.Focus()
            Catch ex As Exception
            End Try
            Return False
        End If
        If _lvFields.Items.Count < 1 Then
            TabControl1.SelectTab(1)
            If isoLang = 1 Then
                ErrorProvider1.SetError(_lvFields, "Define at least one field")
            Else
                ErrorProvider1.SetError(_lvFields, "Legen Sie mindestens ein Feld an")
            End If

            Return False
        End If
        ' And evaluates both sides; a URL is only required when the WebClient option is checked.
        If _useWC.Checked And _WebCLientURL.Text = "" Then
            TabControl1.SelectTab(2)
            If isoLang = 1 Then
                ErrorProvider1.SetError(_useWC, "Please enter a URL for the WebClient")
            Else
                ErrorProvider1.SetError(_useWC, "Bitte geben Sie die URL für den WebClient ein")
            End If

            Return False
        End If
        If _chkWB.Checked And _DWWB.SelectedIndex = -1 Then
            TabControl1.SelectTab(1)
            If isoLang = 1 Then
                ErrorProvider1.SetError(_DWWB, "Please select a WebBasket")
            Else
                ErrorProvider1.SetError(_DWWB, "Bitte wählen Sie einen WebBriefkorb aus")
            End If

            Return False
        End If

        If Not _StoreMail.Checked And Not _StoreAttachment.Checked Then
            TabControl1.SelectTab(2)
            If isoLang = 1 Then
                ErrorProvider1.SetError(_StoreMail, "You have to either store the email or the attachment or both")
                ErrorProvider1.SetError(_StoreAttachment, "You have to either store the email or the attachment or both")
            Else
                ErrorProvider1.SetError(_StoreMail, "Sie müssen entweder die Email, die Attachments oder Beides archivieren")
                ErrorProvider1.SetError(_StoreAttachment, "Sie müssen entweder die Email, die Attachments oder Beides archivieren")
            End If

            Return False
        End If
        ' The file dialog appears only on the first save; later saves overwrite the file already
        ' named in sFileName. Cancelling returns False with nothing written.
        If sFileName = "" Then
            If SaveFileDialog.ShowDialog() = DialogResult.OK Then
                sFileName = SaveFileDialog.FileName
            Else
                Return False
            End If
        End If


        ' The title shows the text after the last backslash, e.g. "C:\cfg\office" gives "office";
        ' with no backslash, InStrRev returns 0 and the whole name is shown.
        Me.Text = "MailConnect Administration - " & Mid(sFileName, InStrRev(sFileName, "\") + 1)
        Dim mySettings As New Settings(sFileName)
        mySettings.SaveSetting("GAPIPATH", _GapiPath.Text, "General")
        mySettings.SaveSetting("NEWFOLDERMONITOR", chkNewMonitor.Checked, "General")
        mySettings.SaveSetting("SERVER", _DWServer.Text, "General")
        mySettings.SaveSetting("PORT", _DWPort.Text, "General")
        mySettings.SaveSetting("ORGANIZATION", _DWOrg.Text, "General")
        mySettings.SaveSetting("WINDOWSAUTH", _UseWinAuth.Checked, "General")
        mySettings.SaveSetting("USER", _User.Text, "General")
        ' The password is stored through mCrypt.QuickEncrypt; each field's SQL connection string
        ' below gets the same treatment.
        mySettings.SaveSetting("PASSWORD", mCrypt.QuickEncrypt(_Pass.Text), "General")
        mySettings.SaveSetting("FILECABINET", _DWFCGUID.Text, "General")
        mySettings.SaveSetting("STOREDIALOG", _DWDialogGUID.Text, "General")
        mySettings.SaveSetting("MAILFORMAT", _MailFormat.SelectedIndex.ToString, "General")

        mySettings.SaveSetting("STOREMAIL", _StoreMail.Checked.ToString, "General")
        mySettings.SaveSetting("STOREATTACHMENT", _StoreAttachment.Checked.ToString, "General")
        mySettings.SaveSetting("SEPERATEFILES", _seperateElements.Checked.ToString, "General")
        mySettings.SaveSetting("USEFILTER", _UseFilter.Checked.ToString, "General")
        mySettings.SaveSetting("ATTACHMENTFILTER", _AttachmentFilter.Text, "General")
        mySettings.SaveSetting("DELETEMAIL", _DeleteMail.Checked.ToString, "General")
        mySettings.SaveSetting("STRIPMAIL", _StripMail.Checked.ToString, "General")
        mySettings.SaveSetting("MARKMAIL", _MarkMail.Text, "General")
        mySettings.SaveSetting("USEADDRESSBOOK", _UseAdressbook.Checked.ToString, "General")
        mySettings.SaveSetting("ADDRESSBOOKPATH", _AddressbookPath.Text, "General")
        mySettings.SaveSetting("PREVIEWMAIL", _PreviewMail.Checked.ToString, "General")
        mySettings.SaveSetting("KEEPVALUES", _KeepValues.Checked.ToString, "General")
        mySettings.SaveSetting("CHECKDOUBLE", _CheckDouble.Checked.ToString, "General")
        mySettings.SaveSetting("STOREONSEND", _StoreOnSend.Checked.ToString, "General")
        mySettings.SaveSetting("PREVENTSELECTION", _PreventSelectElements.Checked.ToString, "General")
        ' Key names are stored exactly as spelled here, e.g. SEPERATEFILES.
        ' Respelling one writes a different key.
        mySettings.SaveSetting("LANGUAGE", isoLang.ToString, "General")
        mySettings.SaveSetting("OKCLOSEONLY", _OkCloseOnly.Checked.ToString, "General")
        mySettings.SaveSetting("CHECKFORUPDATE", AutomatischNachUpdatesSuchenToolStripMenuItem.Checked.ToString, "General")
        mySettings.SaveSetting("USEWEBCLIENT", _useWC.Checked.ToString, "General")
        mySettings.SaveSetting("WEBCLIENTURL", _WebCLientURL.Text, "General")
        mySettings.SaveSetting("SKIPSILENT", _SkipSilent.Checked.ToString, "General")
        mySettings.SaveSetting("SKIPINTERNAL", _SkipInternal.Checked.ToString, "General")
        mySettings.SaveSetting("USESSPI", useSSPI.Checked.ToString, "General")
        mySettings.SaveSetting("ROBOTSTORE", _robotStore.Checked.ToString, "General")
        mySettings.SaveSetting("WEBBASKET", _DWWBGUID.Text, "General")
        mySettings.SaveSetting("WEBBASKETNAME", _DWWB.Text, "General")
        mySettings.SaveSetting("MAILATEND", _MailAtEnd.Checked.ToString, "General")
        mySettings.SaveSetting("STAMPNAME", _DWSTMPID.Text, "General")
        mySettings.SaveSetting("STAMPLAYER", "1", "General")
        mySettings.SaveSetting("MONITORSUBFOLDERS", chkSubs.Checked.ToString, "General")
        mySettings.SaveSetting("MINATTACHSIZE", minFileSize.Value.ToString, "General")

        ' Deletes FOLDER1, FOLDER2 and so on up to FOLDER100 until DeleteSetting returns False, so
        ' stale keys from a longer earlier list disappear. Example: five folders saved before and
        ' three now: FOLDER1 to FOLDER5 are deleted, FOLDER6 stops the loop, and FOLDER1 to
        ' FOLDER3 are written again. A thrown error skips only that key.
        For myCounter As Integer = 0 To 99
            Try
                If mySettings.DeleteSetting("FOLDER" & (myCounter + 1).ToString, "MonitoredFolders") = False Then Exit For
            Catch ex As Exception

            End Try
        Next
        ' Keys are numbered from 1 in list order.
        For myCounter = 0 To _lvMonitoredFolders.Items.Count - 1
            mySettings.SaveSetting("FOLDER" & (myCounter + 1).ToString, _lvMonitoredFolders.Items(myCounter), "MonitoredFolders")
        Next
        mySettings.SaveSetting("CHECKONSTART", _CheckFoldersOnStart.Checked.ToString, "General")


        Dim sFields As New System.Text.StringBuilder
        ' Labels are joined with semicolons, e.g. "Company;Date"; TrimEnd removes the trailing
        ' separator along with any other trailing semicolons.
        For myCounter = 0 To _lvFields.Items.Count - 1
            sFields.Append(_lvFields.Items(myCounter) & ";")
        Next
        mySettings.SaveSetting("FIELDS", sFields.ToString.TrimEnd(";"), "General")

        For Each myDoc As DocuWareField In myFields
            ' Each field gets its own section, "myField" plus the label with spaces turned into
            ' underscores, e.g. "Due Date" gives "myFieldDue_Date"; FIELDS lists the labels those
            ' section names come from.
            Dim sFieldLabel As String = Replace(myDoc._FieldLabel, " ", "_")


            mySettings.SaveSetting("NAME", myDoc._FieldName, "myField" & sFieldLabel)
            mySettings.SaveSetting("LABEL", myDoc._FieldLabel, "myField" & sFieldLabel)
            mySettings.SaveSetting("MAILPROPREC", myDoc._ValueMailProp, "myField" & sFieldLabel)
            mySettings.SaveSetting("MAILPROPSENT", myDoc._ValueMailPropSent, "myField" & sFieldLabel)
            mySettings.SaveSetting("FIXEDVALUE", myDoc._ValueFixed, "myField" & sFieldLabel)
            mySettings.SaveSetting("FIXEDVALUESENT", myDoc._ValueFixedSent, "myField" & sFieldLabel)
            mySettings.SaveSetting("SQLQUERY", myDoc._SQLQuery, "myField" & sFieldLabel)
            mySettings.SaveSetting("SQLCONNECTION", mCrypt.QuickEncrypt(myDoc._SQLConnection), "myField" & sFieldLabel)
            mySettings.SaveSetting("SQLTYPE", myDoc._SQLType, "myField" & sFieldLabel)
            mySettings.SaveSetting("SQLONENTER", myDoc._SQLonEnter, "myField" & sFieldLabel)
            mySettings.SaveSetting("ONLYSELECTLIST", myDoc._IsOnlySelectList, "myField" & sFieldLabel)
            mySettings.SaveSetting("READONLY", myDoc._IsReadOnly, "myField" & sFieldLabel)
            mySettings.SaveSetting("STORAGEMASK", myDoc._IsStorageMask, "myField" & sFieldLabel)
            mySettings.SaveSetting("MUSTBEFILLED", myDoc._IsMustBeFilled, "myField" & sFieldLabel)
            mySettings.SaveSetting("NOTSELECTIVE", myDoc._IsNotSelektiv, "myField" & sFieldLabel)
            mySettings.SaveSetting("ISDATE", myDoc._IsDate, "myField" & sFieldLabel)
            mySettings.SaveSetting("ISKEYWORD", myDoc._ISKeyword, "myField" & sFieldLabel)
            mySettings.SaveSetting("DWTYPE", myDoc._dwFieldType, "myField" & sFieldLabel)
            mySettings.SaveSetting("LENGTH", myDoc._fieldLength, "myField" & sFieldLabel)
            mySettings.SaveSetting("REGEX", myDoc._RegEx, "myField" & sFieldLabel)
            mySettings.SaveSetting("REGEXERROR", myDoc._RegExError, "myField" & sFieldLabel)

        Next
        ' A fresh GUID is written on every save, so each saved state of the file carries a
        ' different value.
        mySettings.SaveSetting("CONFIGGUID", Guid.NewGuid.ToString, "General")

        If isoLang = 1 Then
            MsgBox("The settings were saved successfully")
        Else
            MsgBox("Die Einstellungen wurden erfolgreich gespeichert")
        End If
        ' bSaved is set only after every setting has been written.
        bSaved = True


        Return True
    End Function
End Class
