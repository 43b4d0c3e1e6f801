' Fills DocuWare index fields for a mail, runs the store-on-send flow when a mail is sent, and
' prepares the add-in once Outlook has started. BuildIndex reads the _Mail* fields of the module
' and the fields of _currentConfig, so the mail values and the current configuration must be set
' before it runs. DoItemSend calls GetMailValues and SetCurrentConfig, lets the user confirm or
' choose a store-on-send configuration in the ribbon or command-bar drop-down, then hands the item
' to ProcessMail. Startup records the Outlook version, ensures the "stored" category exists and
' attaches FolderAction watchers that route new items to NewItemInFolder. It then adds a
' monitored-folders button and searches for the configuration mail.
Imports Microsoft.Win32
Imports DocuWare.Platform.ServerClient
Imports AddinExpress.MSO
Imports Microsoft.Office.Interop
Imports MailConnect.myDocuWare

Partial Public Class AddinModule
    Inherits ADXAddinModule

#Region "Designer Support"
#End Region
#Region "Building Index"
    ''' <summary>
    ''' Fills every field of the current configuration in three passes: mail-property codes or fixed
    ''' texts, then a value cut from the subject, then values cut from the body. Later passes
    ''' overwrite earlier ones. Errors in the subject and body passes are caught inside their own
    ''' blocks, so only a failure in the first pass makes the function return False.
    ''' </summary>
    Private Function BuildIndex() As Boolean
        Try
            Dim iMailProp As Integer = 0
            For Each myField As DocuWareField In _currentConfig.myFields
                cLogger.log(myField._FieldName)
                ' With KeepValues off, each field starts empty, so a code with no matching Case
                ' leaves it blank. With KeepValues on, such a field keeps its value from the
                ' previous mail.
                If _currentConfig._KeepValues = False Then myField._FieldValue = ""
                ' Sent mails use the separate sent-mail code, so one field can take, for example,
                ' the sender on received mail and the recipients on sent mail.
                If _MailWasSent = True Then
                    iMailProp = myField._ValueMailPropSent
                Else
                    iMailProp = myField._ValueMailProp
                End If
                ' A positive code takes precedence over any fixed text. Only a field whose code is
                ' zero or negative falls through to its fixed value.
                If iMailProp > 0 Then
                    cLogger.log(iMailProp)
                    Select Case iMailProp
                        Case 1
                            myField._FieldValue = _MailUser
                        Case 2
                            myField._FieldValue = _MailUserAddress
                        Case 3
                            myField._FieldValue = _MailSubject
                        Case 4
                            myField._FieldValue = _MailSentOn
                        Case 5
                            myField._FieldValue = _MailReceivedTime
                        Case 6
                            myField._FieldValue = _MailSenderAddress
                        Case 7
                            myField._FieldValue = _MailTo
                        Case 8
                            myField._FieldValue = _MailCC
                        Case 9
                            myField._FieldValue = _MailBody
                        Case 10
                            myField._FieldValue = _MailCompany
                        Case 11
                            myField._FieldValue = _MailName
                        Case 12
                            myField._FieldValue = _MailSenderName
                        Case 19 : myField._FieldValue = _MailFolder
                        ' Select Case takes the first matching branch, so this named constant is
                        ' reached only if its value differs from every numeric case above it.
                        Case GetMailPropertyValue.DocuWare_Idx : myField._FieldValue = _MailMD5
                        Case 60 : myField._FieldValue = myDocuWare.ShortUser
                        Case 61 : myField._FieldValue = myDocuWare.LongUser
                        Case 70 : myField._FieldValue = _UniqueID

                        ' Codes 91 to 93 always blank the field, whatever KeepValues says.
                        Case 91
                            myField._FieldValue = ""
                        Case 92
                            myField._FieldValue = ""
                        Case 93
                            myField._FieldValue = ""
                    End Select

                ElseIf myField._ValueFixed <> "" Then

                    ' Both the received and the sent fixed texts are resolved here, even though
                    ' only one of them is stored below.
                    Dim FixedValue As String = myField._ValueFixed
                    Dim FixedValueSent As String = myField._ValueFixedSent

                    ' "FOLDER#n" takes the zero-based segment n of _MailFullPath split on
                    ' backslashes. For example, with a path of "A\B\C", "FOLDER#1" gives "B". A
                    ' non-numeric suffix or an index past the last segment throws, and the value
                    ' becomes empty.
                    If Left(FixedValue, 7) = "FOLDER#" Then
                        Try
                            Dim FolderLayer As Integer = 0
                            FolderLayer = CInt(Mid(FixedValue, 8))
                            FixedValue = Split(_MailFullPath, "\")(FolderLayer)
                        Catch ex As System.Exception
                            FixedValue = ""
                        End Try
                    End If
                    If Left(FixedValueSent, 7) = "FOLDER#" Then
                        Try
                            Dim FolderLayer As Integer = 0
                            FolderLayer = CInt(Mid(FixedValueSent, 8))
                            FixedValueSent = Split(_MailFullPath, "\")(FolderLayer)
                        Catch ex As System.Exception
                            FixedValueSent = ""
                        End Try
                    End If
                    ' The sent text is used only when it is non-empty and the mail was sent. An
                    ' empty sent text, including one whose FOLDER# lookup failed, falls back to
                    ' the received text.
                    If FixedValueSent = "" Then
                        myField._FieldValue = FixedValue
                    ElseIf _MailWasSent = True Then
                        myField._FieldValue = FixedValueSent
                    Else
                        myField._FieldValue = FixedValue
                    End If
                ElseIf _currentConfig._KeepValues = False Then
                    myField._FieldValue = ""
                End If
                ' Logs the final value of every field for tracing.
                cLogger.log(myField._FieldValue)
            Next
            Dim bSubjectFieldFound As Boolean = False
            Try
                ' All three subject settings must be non-empty. Otherwise subject extraction is
                ' skipped entirely.
                If _currentConfig._SubjectKeyField <> "" And _currentConfig._SubjectKeyStart <> "" And _currentConfig._SubjectKeyEnd <> "" Then
                    If _MailSubject.Contains(_currentConfig._SubjectKeyStart) And _MailSubject.Contains(_currentConfig._SubjectKeyEnd) Then
                        ' InStr is one-based here. Adding the marker length points just past the
                        ' start marker. For example, with subject "Order [123] done", start "["
                        ' and end "]": "[" is found at 7, so intStart is 8; "]" is found at 11, so
                        ' the length is 3 and Mid returns "123". The first search ignores case and
                        ' the second uses the project's compare setting.
                        Dim intStart As Integer = InStr(_MailSubject, _currentConfig._SubjectKeyStart, CompareMethod.Text) + _currentConfig._SubjectKeyStart.Length
                        ' If the end marker appears only before the start marker, InStr returns 0.
                        ' The length is then negative, Mid throws, and the catch leaves every
                        ' field unchanged.
                        Dim intLength As Integer = InStr(intStart, _MailSubject, _currentConfig._SubjectKeyEnd) - intStart
                        Dim FieldContent As String = Mid(_MailSubject, intStart, intLength)

                        ' Only the first field with a matching name receives the value.
                        For Each myField As DocuWareField In _currentConfig.myFields
                            If myField._FieldName = _currentConfig._SubjectKeyField Then
                                myField._FieldValue = FieldContent
                                bSubjectFieldFound = True
                                Exit For
                            End If


                        Next
                        ' When no field matches, a plain text field is appended to the
                        ' configuration's own list. Later runs then find it by name, so it is not
                        ' added twice.
                        If Not bSubjectFieldFound = True Then
                            Dim newField As New DocuWareField
                            newField._FieldLabel = "SubjectKeyField"
                            newField._FieldName = _currentConfig._SubjectKeyField
                            newField._fieldType = DWFieldType.Text
                            newField._FieldValue = FieldContent
                            newField._IsDate = False
                            newField._IsKeyWord = False
                            newField._IsMustBeFilled = False
                            newField._IsNotSelektiv = True
                            newField._IsOnlySelectList = False
                            newField._IsReadOnly = False
                            newField._IsSelective = False
                            newField._IsStorageMask = False
                            newField._SQLConnection = ""
                            _currentConfig.myFields.Add(newField)
                        End If
                    End If
                End If
            Catch ex As System.Exception


            End Try
            ' The body settings are three semicolon lists paired by position. For example, fields
            ' "A;B", starts "A=;B=" and ends ".;." fill A and B from the text between each pair of
            ' markers.
            Try
                If _currentConfig._BodyKeyField <> "" And _currentConfig._BodyKeyStart <> "" And _currentConfig._BodyKeyEnd <> "" Then

                    Dim AllBodyKeyFields() As String = Split(_currentConfig._BodyKeyField, ";")
                    Dim AllBodyKeyStarts() As String = Split(_currentConfig._BodyKeyStart, ";")
                    Dim AllBodyKeyEnds() As String = Split(_currentConfig._BodyKeyEnd, ";")
                    cLogger.log("Found " & AllBodyKeyFields.Length & " BodyKeyFields to search for")
                    For i As Integer = 0 To AllBodyKeyFields.Length - 1
                        Dim bBodyFieldFound As Boolean = False
                        ' Each pair has its own Try. If the start or end list is shorter than the
                        ' field list, indexing throws only for that entry and the loop goes on.
                        Try
                            If AllBodyKeyFields(i) <> "" And AllBodyKeyStarts(i) <> "" And AllBodyKeyEnds(i) <> "" Then
                                cLogger.log("Reading " & AllBodyKeyFields(i))
                                ' The extraction works the same way as the subject extraction
                                ' above, including the skip when the end marker comes before the
                                ' start marker.
                                If _MailBody.Contains(AllBodyKeyStarts(i)) And _MailBody.Contains(AllBodyKeyEnds(i)) Then
                                    Dim intStart As Integer = InStr(_MailBody, AllBodyKeyStarts(i), CompareMethod.Text) + AllBodyKeyStarts(i).Length
                                    Dim intLength As Integer = InStr(intStart, _MailBody, AllBodyKeyEnds(i)) - intStart
                                    Dim FieldContent As String = Mid(_MailBody, intStart, intLength)

                                    For Each myField As DocuWareField In _currentConfig.myFields
                                        If myField._FieldName = AllBodyKeyFields(i) Then
                                            myField._FieldValue = FieldContent
                                            bBodyFieldFound = True
                                            Exit For
                                        End If
                                    Next
                                    If Not bBodyFieldFound = True Then
                                        Dim newField As New DocuWareField
                                        newField._FieldLabel = "BodyKeyField"
                                        newField._FieldName = AllBodyKeyFields(i)
                                        newField._fieldType = DWFieldType.Text
                                        newField._FieldValue = FieldContent
                                        newField._IsDate = False
                                        newField._IsKeyWord = False
                                        newField._IsMustBeFilled = False
                                        newField._IsNotSelektiv = True
                                        newField._IsOnlySelectList = False
                                        newField._IsReadOnly = False
                                        newField._IsSelective = False
                                        newField._IsStorageMask = False
                                        newField._SQLConnection = ""
                                        _currentConfig.myFields.Add(newField)
                                    End If
                                End If

                            End If
                        Catch ex As System.Exception


                        End Try

                    Next
                End If
            Catch ex As System.Exception
                ' Errors outside the per-entry Try are logged whatever the _dL flag says.
                cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
            End Try
            Return True
        Catch ex As System.Exception
            ' Logging here depends on _dL, and the message box is suppressed in SuperSilent mode.
            ' The False result tells the caller that indexing failed.
            If _dL = True Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
            If SuperSilent = False Then TopMostMsgBox.Show("Build Index Error - " & ex.Message)
            Return False
        End Try
    End Function

#End Region
#Region "Process Mail"

    ''' <summary>
    ''' Acts only when storeOnSend is set. Outlook security is switched on first and is switched off
    ''' again in the Finally block, which also runs on every Exit Sub inside the Try.
    ''' </summary>
    Private Sub DoItemSend(ByVal sender As Object, ByVal item As Object)
        cLogger.log("DoItemsSend - start")
        If storeOnSend = True Then
            cLogger.log("Send started")

            Try
                cLogger.log("Set security")
                SetOutlookSecurity(True)

                System.Windows.Forms.Application.EnableVisualStyles()
                ' Versions starting with 14, 15 or 16 use the ribbon drop-down. Any other version
                ' uses the command-bar list. The same test decides every later selection.
                If OutlookApp.Version.StartsWith("14") Or OutlookApp.Version.StartsWith("15") Or OutlookApp.Version.StartsWith("16") Then
                    ' This first SetCurrentConfig provides the configuration whose SkipInternal
                    ' flag is checked just below.
                    SetCurrentConfig(AdxRibbonDropDown1.Items(AdxRibbonDropDown1.SelectedItemIndex).AsRibbonItem.Caption)
                Else
                    SetCurrentConfig(AdxCommandBarDropDownList1.Text)
                End If

                cLogger.log("Set mail item")
                cLogger.log("Check if internal")
                If _currentConfig._SkipInternal = True Then

                    Try
                        If TypeOf item Is Outlook.TaskRequestItem Then Exit Sub
                    Catch ex As System.Exception

                    End Try

                    Try

                        GetMailValues(item)

                        ' A missing "@" in either address also counts as a reason not to store.
                        If _MailUserAddress.Contains("@") = False Then Exit Sub
                        Dim SendDomain As String = "@" & Split(_MailUserAddress, "@")(1).ToUpper
                        cLogger.log(SendDomain)
                        If _MailDomain.Contains("@") = False Then Exit Sub
                        Dim OwnDomain As String = _MailDomain.ToUpper
                        cLogger.log(OwnDomain)
                        If SendDomain = OwnDomain Then Exit Sub
                    Catch ex As System.Exception
                        If _dL = True Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                    End Try

                End If

                Dim myCFG As New ArrayList

                cLogger.log("Check if store on send")
                ' Collects the names of all configurations with StoreOnSend, in _myConfigs order.
                For Each it As aConfig In _myConfigs
                    If it._StoreOnSend = True Then
                        myCFG.Add(it._configName)
                    End If

                Next
                Try


                    ' With several candidates, the user picks one in a dialog that starts on the
                    ' first entry. Cancel ends the handler without storing.
                    If myCFG.Count > 1 Then
                        'ask user
                        cLogger.log(">1 configs")
                        Dim configSelect As New fSelect(isoLang)
                        Try
                            configSelect.TopMost = True
                        Catch ex As System.Exception

                        End Try
                        For Each it As String In myCFG
                            configSelect.cbxConfig.Items.Add(it)
                        Next

                        configSelect.cbxConfig.SelectedIndex = 0
                        If configSelect.ShowDialog() = DialogResult.Cancel Then configSelect.Dispose() : Exit Sub
                        If OutlookApp.Version.StartsWith("14") Or OutlookApp.Version.StartsWith("15") Or OutlookApp.Version.StartsWith("16") Then
                            ' The chosen name is selected in the UI control by exact caption
                            ' match. If nothing matches, the previous selection stays.
                            For i2 As Integer = 0 To AdxRibbonDropDown1.Items.Count - 1
                                If AdxRibbonDropDown1.Items(i2).AsRibbonItem.Caption = configSelect.cbxConfig.Text Then
                                    AdxRibbonDropDown1.SelectedItemIndex = i2
                                    Exit For
                                End If
                            Next


                        Else

                            For i2 As Integer = 0 To AdxCommandBarDropDownList1.Items.Count - 1
                                If AdxCommandBarDropDownList1.Items(i2) = configSelect.cbxConfig.Text Then
                                    ' The zero-based loop index is stored plus one, matching the
                                    ' one-based ListIndex the code assumes for the command-bar
                                    ' list.
                                    AdxCommandBarDropDownList1.ListIndex = i2 + 1
                                    Exit For
                                End If
                            Next


                        End If
                        configSelect.Dispose()
                    ElseIf myCFG.Count = 1 Then
                        Dim sMsg As String = ""
                        cLogger.log("Show message")
                        If isoLang = Language.English Then sMsg = "Store the sent Email?" Else sMsg = "Wollen Sie die gesendete Email archivieren?"
                        cLogger.log("Create form")
                        Dim fakeform As New Form

                        fakeform.BringToFront()
                        fakeform.TopMost = True
                        cLogger.log("Ask user")
                        If MessageBox.Show(fakeform, sMsg, "MailConnect", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            cLogger.log("Select config")
                            If OutlookApp.Version.StartsWith("14") Or OutlookApp.Version.StartsWith("15") Or OutlookApp.Version.StartsWith("16") Then
                                For i2 As Integer = 0 To AdxRibbonDropDown1.Items.Count - 1
                                    If AdxRibbonDropDown1.Items(i2).AsRibbonItem.Caption = myCFG(0) Then
                                        AdxRibbonDropDown1.SelectedItemIndex = i2

                                        Exit For
                                    End If
                                Next


                            Else
                                For i2 As Integer = 0 To AdxCommandBarDropDownList1.Items.Count - 1
                                    If AdxCommandBarDropDownList1.Items(i2) = myCFG(0) Then
                                        AdxCommandBarDropDownList1.ListIndex = i2 + 1
                                        Exit For
                                    End If
                                Next
                            End If
                        Else
                            ' Answering No disposes the helper form and ends without storing.
                            fakeform.Dispose()
                            Exit Sub
                        End If
                        fakeform.Dispose()

                    Else
                        ' No configuration stores on send, so nothing happens to the mail.
                        Exit Sub

                    End If

                Catch ex As System.Exception
                    ' A failure while choosing is only logged, and the mail is then processed with
                    ' whatever selection the control holds.
                    If _dL = True Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                End Try
                ' The configuration is read again from the UI because the dialog or prompt above
                ' may have changed the selection.
                Try
                    If OutlookApp.Version.StartsWith("14") Or OutlookApp.Version.StartsWith("15") Or OutlookApp.Version.StartsWith("16") Then
                        SetCurrentConfig(AdxRibbonDropDown1.Items(AdxRibbonDropDown1.SelectedItemIndex).AsRibbonItem.Caption)
                    Else
                        SetCurrentConfig(AdxCommandBarDropDownList1.Text)
                    End If
                Catch ex As System.Exception

                End Try
                cLogger.log("Process mail")
                ProcessMail(item, 1, 1, False)

            Catch ex As System.Exception
                If _dL = True Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
            Finally
                SetOutlookSecurity(False)
            End Try
        End If
    End Sub


#End Region
#Region "Addin Events"
    Private Sub AddinModule_AddinBeginShutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AddinBeginShutdown

    End Sub

    Private Sub AddinModule_AddinInitialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.AddinInitialize
        ' The security manager is created once at initialization, before any send or startup work
        ' runs.
        mySecurityManager = New AddinExpress.Outlook.SecurityManager()

        MailConnectCommandBar.UseForRibbon = bNot2010

        System.Windows.Forms.Application.EnableVisualStyles()
    End Sub

    ''' <summary>
    ''' Runs once Outlook has started. Each step has its own error handling where shown, so a
    ''' failure in registry, category or button setup does not stop folder monitoring or the
    ''' configuration-mail search.
    ''' </summary>
    Private Sub AddinModule_AddinStartupComplete(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.AddinStartupComplete
        Try
            ' The version is written under HKCU\SOFTWARE\MailConnect. Any registry failure is
            ' ignored.
            Using rKey As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect")
                rKey.SetValue("OutlookVersion", OutlookApp.Version, RegistryValueKind.String)
            End Using
        Catch ex As System.Exception

        End Try

        Try
            ' Outlook version 11 skips category creation and only sets _office2003.
            If OutlookApp.Version.StartsWith("11") = False Then
                Dim categories As Microsoft.Office.Interop.Outlook.Categories = OutlookApp.GetNamespace("MAPI").Categories
                Dim newCategoryName As String = ""
                If isoLang = Language.English Then
                    newCategoryName = "Stored with MailConnect"
                Else
                    newCategoryName = "Archiviert mit MailConnect"
                End If
                Dim categoryExist As Boolean = False
                ' The category is found by exact name, so it is added once per profile. Because
                ' the name depends on the language, switching language adds a second category.
                For Each category As Microsoft.Office.Interop.Outlook.Category In categories
                    If category.Name = newCategoryName Then
                        ' Category already exist
                        categoryExist = True
                        Exit For
                    End If
                Next

                If categoryExist = False Then categories.Add(newCategoryName, Microsoft.Office.Interop.Outlook.OlCategoryColor.olCategoryColorGreen)
            Else
                _office2003 = True
            End If
        Catch ex As System.Exception
            If _dL = True Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
        End Try


        Dim bCheckFolders As Boolean = False
        Dim bHasFoldersToMonitor As Boolean = False
        Dim bHasFolderToStoreSent As Boolean = False
        ' For each configuration, every monitored path is resolved for placeholders and looked up.
        ' Each folder found gets its own watcher, with the configuration's subfolder flag, whose
        ' NewItemAdded2 event goes to NewItemInFolder.
        For Each co As aConfig In _myConfigs
            If co._FoldersToMonitor.Count > 0 Then

                For Each fld As String In co._FoldersToMonitor
                    Dim folderpath As String = resolvePlacholderInFolder(fld)
                    Try

                        Dim myFld As Outlook.MAPIFolder = GetFolder(folderpath)

                        If myFld IsNot Nothing Then
                            cLogger.log("### Füge Überwachung hinzu für Ordner: " & myFld.Name.ToString)
                            Dim folderWatcher As FolderAction = New FolderAction(Me)
                            folderWatcher.ConnectTo(myFld, True, co._monitorSubFolders)
                            AddHandler folderWatcher.NewItemAdded2, AddressOf NewItemInFolder
                            bHasFoldersToMonitor = True
                            ' When startup checking is on, existing items are processed with the
                            ' configuration's GUID. If WorkFolder returns False and the user
                            ' answers Yes, bCheckFolders stops startup processing for all later
                            ' folders and configurations, but their watchers are still attached.
                            If co._CheckFoldersOnStartup = True Then
                                If bCheckFolders = False Then
                                    If WorkFolder(myFld, co._configGUID) = False Then
                                        'Auto Processing failed
                                        Dim sMsg As String = ""
                                        If isoLang = Language.English Then
                                            sMsg = "Do you want to cancel the processing of monitored folders?"
                                        Else
                                            sMsg = "Wollen Sie die Verarbeitung der Überwachten Ordner abbrechen?"
                                        End If
                                        If TopMostMsgBox.Show(sMsg, "MailConnect", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                            bCheckFolders = True
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf isoLang = Language.English Then
                            If SuperSilent = False Then
                                TopMostMsgBox.Show("The following folder is set to be monitored but does not exist in your Outlook profile:" & vbNewLine & ControlChars.Quote & folderpath & ControlChars.Quote & vbNewLine & "Please check your settings")
                            End If
                        Else
                            If SuperSilent = False Then
                                TopMostMsgBox.Show("Der folgende Ordner soll überwacht werden, wurde aber in Ihrem Outlook Profil nicht gefunden:" & vbNewLine & ControlChars.Quote & folderpath & ControlChars.Quote & vbNewLine & "Bitte überprüfen Sie Ihre Einstellungen")
                            End If
                        End If
                    Catch ex As System.Exception
                        If _dL = True Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
                    End Try
                Next

            End If

            ' The default Sent Items folder is watched at most once, however many configurations
            ' store on send. The flag is set only after a folder is actually returned.
            If co._StoreOnSend = True And bHasFolderToStoreSent = False Then
                Dim F As Microsoft.Office.Interop.Outlook.MAPIFolder = Nothing
                F = OutlookApp.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
                If Not F Is Nothing Then
                    Dim folderWatcher As FolderAction = New FolderAction(Me)
                    folderWatcher.ConnectTo(F, True)
                    AddHandler folderWatcher.NewItemAdded2, AddressOf NewItemInFolder
                    bHasFolderToStoreSent = True
                End If
            End If

        Next


        ' The button is added only when at least one monitored folder was found. The Sent Items
        ' watcher alone does not count.
        If bHasFoldersToMonitor = True Then
            cLogger.log("Has Folders to Monitor")
            Try
                Dim ctl As AddinExpress.MSO.ADXCommandBarButton = New AddinExpress.MSO.ADXCommandBarButton

                AddHandler ctl.Click, AddressOf ContextClickAction

                ' A fresh GUID gives each button created this way its own control tag. Temporary
                ' means Office does not keep the button between sessions.
                ctl.ControlTag = Guid.NewGuid.ToString
                ctl.ImageTransparentColor = System.Drawing.Color.Transparent
                ctl.Temporary = True

                ctl.FaceID = 2116
                ctl.Style = AddinExpress.MSO.ADXMsoButtonStyle.adxMsoButtonIconAndCaption
                ctl.UpdateCounter = 5

                If isoLang = Language.English Then
                    ctl.Caption = "Monitored folders"
                Else
                    ctl.Caption = "Überwachte Ordner"
                End If
                ctl.Tag = 9999
                MailConnectCommandBar.Controls.Add(ctl)
            Catch ex As System.Exception
                If _dL = True Then cLogger.log(ex.StackTrace & vbNewLine & ex.Message)
            End Try

        End If


        ' The configuration-mail search and the update controller both run only when
        ' _DontSearchConfigMail is False, with the controller set up after the search.
        If _DontSearchConfigMail = False Then
            cLogger.log("Search config mail - start")
            SearchConfigMail()
            cLogger.log("Search config mail - done")

            SetUpdateController()
        End If
    End Sub
#End Region

End Class
