' Handles the add-in's ribbon and command-bar clicks in Outlook: storing the selected mails under
' the configuration chosen in a drop-down, opening a mail's stored document, reloading, switching
' configuration, and sweeping the monitored folders. Clicks from either kind of UI lead to
' ClickAction or ClickOpen. Both first read the current configuration from the ribbon drop-down
' when the host major version is 14 or higher, and from the command-bar list otherwise.
' ClickAction lifts the object model warnings for the run and restores them in its Finally block,
' where it also releases the COM objects it took and disposes myDocuWare. ClickOpen disposes
' myDocuWare as well.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports AddinExpress.MSO
Imports System.Windows.Forms
Imports gardeRo.cOutlookAppEvents
Imports System.ComponentModel
Imports vb = Microsoft.VisualBasic
Imports yade2 = MailConnect.cYADE2
Imports cp = MailConnect.cPathes
Imports dw = MailConnect.myDocuWare

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Public ReadOnly Property OutlookApp() As Microsoft.Office.Interop.Outlook._Application
        Get
            ' The host application object is cast to the Outlook application interface so callers
            ' can use Explorer, Inspector and Version members directly.
            Return CType(HostApplication, Microsoft.Office.Interop.Outlook._Application)
        End Get
    End Property

    Private Sub SetOutlookSecurity(ByVal bUnlock As Boolean)
        ' True suppresses the Outlook object model security prompts while mails are read;
        ' ClickAction sets it back to False when it finishes.
        mySecurityManager.DisableOOMWarnings = bUnlock
    End Sub

    Private Sub RibbonButtonContextClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean)
        ContextClickAction(sender)
    End Sub

    Private Sub ContextClickAction(ByVal sender As Object)
        ' The tag "9999" marks the entry that processes every monitored folder of every loaded
        ' configuration, rather than storing the current selection.
        If sender.tag = "9999" Then
            Dim bAbort = False
            For Each config As mMail.aConfig In mMail._myConfigs
                If bAbort Then Return
                ' Each folder entry may hold placeholders, which are resolved before the folder is
                ' looked up. An error on one folder is logged and the loop moves on to the next.
                If config._FoldersToMonitor.Count > 0 Then
                    For Each folder As String In config._FoldersToMonitor
                        If bAbort Then Exit For
                        Try
                            Dim oFolder = GetFolder(resolvePlacholderInFolder(folder))
                            If oFolder IsNot Nothing Then
                                ' A False result from WorkFolder lets the user stop the whole
                                ' sweep. bAbort ends the inner loop, and the outer loop then
                                ' returns at its next pass.
                                If Not WorkFolder(oFolder, config._configGUID) Then
                                    Dim sMsg = ""
                                    If isoLang = Language.English Then
                                        sMsg = "Do you want to cancel the processing of monitored folders?"
                                    Else
                                        sMsg = "Wollen Sie die Verarbeitung der Überwachten Ordner abbrechen?"
                                    End If
                                    If TopMostMsgBox.Show(sMsg, "MailConnect", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                        bAbort = True
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            If _dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
                        End Try
                    Next
                End If

            Next
        Else
            For i = 0 To _myConfigs.Count - 1
                ' The menu caption is matched against config names so the matching drop-down entry
                ' is selected before ClickAction runs. ClickAction reads the configuration back
                ' from that drop-down, so this order matters.
                If sender.caption = _myConfigs.Item(i)._configName Then
                    ' Version strings starting with 14, 15 or 16 mean the ribbon drop-down is
                    ' used. Other versions use the command-bar list.
                    If Me.OutlookApp.Version.StartsWith("14") _
                   Or Me.OutlookApp.Version.StartsWith("15") _
                   Or Me.OutlookApp.Version.StartsWith("16") _
                   Then
                        Me.AdxRibbonDropDown1.SelectedItemIndex = i
                    Else
                        ' The command-bar list index is 1-based while the loop index is 0-based,
                        ' so config 0 becomes ListIndex 1.
                        Me.AdxCommandBarDropDownList1.ListIndex = i + 1
                    End If
                End If
            Next
            ClickAction(sender)
        End If

    End Sub

    Private Sub ClickRefresh(ByVal sender As Object) Handles AdxCommandBarButton3.Click
        ' Both the command-bar refresh and the ribbon reload call DoInit(False).
        Me.DoInit(False)
    End Sub

    Private Sub RibbonReload(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton3.OnClick
        Me.DoInit(False)
    End Sub

    Private Sub RibbonStore(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton1.OnClick
        ClickAction(sender)
    End Sub

    Private Sub ConfigChange(ByVal sender As Object) Handles AdxCommandBarDropDownList1.Change
        mMail.SetCurrentConfig(Me.AdxCommandBarDropDownList1.Text)
    End Sub

    Private Sub RibbonOpen(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles AdxRibbonButton2.OnClick
        ClickOpen(sender)
    End Sub

    ''' <summary>
    ''' Opens the stored document of the first selected mail from what the store wrote into its
    ''' BillingInformation: "URL or file cabinet||document ID or MD5:hash||field", looked up with
    ''' the chosen configuration; a document filed in a web basket cannot be opened. The download
    ''' is shown with the program the system has for it.
    ''' </summary>
    Private Sub ClickOpen(ByVal sender As Object) Handles AdxCommandBarButton2.Click
        Try
            If Me.HostMajorVersion >= 14 Then
                Call mMail.SetCurrentConfig(Me.AdxRibbonDropDown1.Items(Me.AdxRibbonDropDown1.SelectedItemIndex).AsRibbonItem.Caption)
            Else
                Call mMail.SetCurrentConfig(Me.AdxCommandBarDropDownList1.Text)
            End If
            ' Appending "||||" makes the split return at least three parts, so sParts(1) and
            ' sParts(2) exist even when BillingInformation is empty. For example, "" gives three
            ' empty strings, and "a||MD5:x||f" gives "a", "MD5:x", "f", "", "".
            Dim sParts() As String = Split(Me.OutlookApp.ActiveExplorer.Selection(1).BillingInformation & "||||", "||")
            Dim sFile As String
            If _currentConfig._myWBGUID <> "" Then
                sFile = myDocuWare.OpenDocID("", "WebBasket")
            ElseIf sParts(1).StartsWith("MD5:") Then
                ' Mid starting at 5 drops the four-character "MD5:" prefix and passes only the
                ' hash.
                sFile = myDocuWare.Open(sParts(0), sParts(2), Mid(sParts(1), 5))
            Else
                sFile = myDocuWare.OpenDocID("", sParts(1))
            End If
            ' An empty result means there is nothing to show. Otherwise the file opens with the
            ' system's default program for it.
            If sFile <> "" Then Process.Start(sFile)
        Catch ex As Exception
            If _dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
        Finally
            ' The Finally block disposes myDocuWare whether opening succeeded, failed or returned
            ' nothing.
            myDocuWare.Dispose()
        End Try
    End Sub


    Private Sub ClickAction(ByVal sender As Object) Handles AdxCommandBarButton1.Click

        Try
            Dim item As Object = Nothing
            Dim objSel As Microsoft.Office.Interop.Outlook.Selection = Nothing
            Dim explo As Microsoft.Office.Interop.Outlook._Explorer = Nothing
            Try
                ' A failure to lift the warnings is ignored, and processing goes on with prompts
                ' still active.
                Me.SetOutlookSecurity(True)
            Catch ex As System.Exception
            End Try

            Application.EnableVisualStyles()

            ' The Finally below restores the cursor and the security lock, also when the
            ' configuration cannot be read from the drop-down.
            Dim dlg As New fProgress
            Try
                Application.UseWaitCursor = True
                If Me.HostMajorVersion >= 14 Then
                    Call mMail.SetCurrentConfig(Me.AdxRibbonDropDown1.Items(Me.AdxRibbonDropDown1.SelectedItemIndex).AsRibbonItem.Caption)
                Else
                    Call mMail.SetCurrentConfig(Me.AdxCommandBarDropDownList1.Text)
                End If
                explo = Me.OutlookApp.ActiveExplorer
                If explo IsNot Nothing Then
                    Try
                        ' When an Inspector window is active, only its open item is processed,
                        ' reported as item 1 of 1, and the explorer selection is ignored.
                        If TypeName(Me.OutlookApp.ActiveWindow) = "Inspector" Then
                            item = Me.OutlookApp.ActiveWindow.CurrentItem()

                            ProcessMail(item, 1, 1, False)
                        Else
                            objSel = explo.Selection
                            If objSel.Count > 0 Then
                                Try
                                    dlg.ProgressBar1.Value = 0
                                    dlg.ProgressBar1.Maximum = objSel.Count
                                    dlg.TopLevel = True

                                    ' The progress dialog is shown only for more than one selected
                                    ' item. Progress bar errors are swallowed so they never stop
                                    ' storing.
                                    If objSel.Count > 1 Then
                                        dlg.Show()
                                    End If
                                Catch

                                End Try

                                ' Outlook selections are 1-based, so the loop runs from 1 to
                                ' Count.
                                For i = 1 To objSel.Count
                                    Try
                                        dlg.ProgressBar1.Value += 1
                                    Catch
                                    End Try
                                    ' The previous item is released before the next is fetched, so
                                    ' at most one selection item is held at a time. The last one
                                    ' is released in the Finally block.
                                    If item IsNot Nothing Then Marshal.ReleaseComObject(item)
                                    item = objSel(i)
                                    ' A False result from ProcessMail stops the remaining
                                    ' selection.
                                    If Not ProcessMail(item, i, objSel.Count, False) Then
                                        Exit For
                                    End If
                                Next
                            End If
                            ' Unless KeepValues is set, the field values are cleared after a
                            ' selection run. This does not happen on the Inspector path.
                            If _currentConfig._KeepValues = True Then
                                'do nothing
                            Else
                                For Each docuwareFeld As DocuWareField In _currentConfig.myFields
                                    docuwareFeld._FieldValue = ""
                                Next
                            End If
                        End If
                    Catch ex As Exception
                        cLogger.log("Exception: " & ex.Message)
                    End Try

                End If
            Finally
                Try
                    dlg.Dispose()
                Catch ex As Exception
                End Try

                Try
                    myDocuWare.Dispose()
                Catch ex As Exception

                End Try

                Try
                    ' After a robot store, the field values are cleared unless the configuration
                    ' keeps entries. Errors here are ignored so cleanup still runs.
                    If _currentConfig._robotStore = True And _currentConfig._keepEntriesAfterRobotStore = False Then
                        For Each docuwareFeld As DocuWareField In _currentConfig.myFields
                            docuwareFeld._FieldValue = ""
                        Next
                    End If
                Catch ex As Exception
                End Try
                Application.UseWaitCursor = False
                If item IsNot Nothing Then
                    Marshal.ReleaseComObject(item)
                End If
                If objSel IsNot Nothing Then
                    Marshal.ReleaseComObject(objSel)
                End If
                If explo IsNot Nothing Then
                    Marshal.ReleaseComObject(explo)
                End If
                ' The warnings are always restored last, after the wait cursor and COM references
                ' have been released.
                Me.SetOutlookSecurity(False)

            End Try
        Catch ex As Exception
            ' Exceptions raised outside the inner handlers, including from the Finally cleanup,
            ' are shown to the user, followed by the inner exception's message when there is one.
            MsgBox(ex.Message)
            If ex.InnerException IsNot Nothing Then
                MsgBox(ex.InnerException.Message)
            End If
        End Try
    End Sub


End Class
