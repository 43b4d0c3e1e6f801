' Lets the user enter, validate, activate, deactivate or remove a license held in the
' mMain.CustomCryptoLicense passed in by the caller. The constructor sets the UI culture, loads
' any stored license into the text box and runs SaveLic on it, and the Save button runs SaveLic
' again on whatever was typed or pasted. SaveLic decides which activate and deactivate buttons and
' the tab control are enabled, and the click handlers then act on that same license object. Paths
' that reach a valid status save the license and set mMain.bChecked to True, while failure paths
' set it to False.
Imports LogicNP.CryptoLicensing
Imports System.Text

Friend Class fRegister
    ''' <summary>
    ''' The one license object used by every handler; it is assigned in the constructor before any
    ''' handler can run.
    ''' </summary>
    Dim myLic As mMain.CustomCryptoLicense
    ''' <summary>
    ''' When True, failure paths pop up a message box listing the license's status exceptions; only
    ''' entering SHOWDETAILS in SaveLic sets it, and it stays on for the life of the form.
    ''' </summary>
    Dim showLog As Boolean = False

    ''' <summary>
    ''' sName is joined straight onto the title text with no separator, so the caller must supply
    ''' any spacing.
    ''' </summary>
    Friend Sub New(ByVal appLicense As mMain.CustomCryptoLicense, Optional ByVal sName As String = "")
        Dim strCulture As String = "en-US"
        ' The culture is chosen by isoLang 0 versus anything else, but the texts below test
        ' isoLang = 1, so a value other than 0 or 1 gives an English culture with German texts.
        Select Case mMain.isoLang
            Case 0 ' DE
                strCulture = "de-DE"
            Case Else
                strCulture = "en-US"
        End Select
        ' Comes before InitializeComponent so the designer code runs under the chosen UI culture.
        My.Application.ChangeUICulture(strCulture)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Application.EnableVisualStyles()
        myLic = appLicense
        ' Only when a stored license loads is its code shown and run through SaveLic, which also
        ' sets the button states; otherwise the designer states remain.
        If appLicense.Load() Then
            _sLicString.Text = myLic.LicenseCode
            SaveLic()
        End If

        If mMain.isoLang = 1 Then
            Me.Text = sName & "Activate License"
        Else
            Me.Text = sName & "Lizenz aktivieren"
        End If
    End Sub


    Private Sub _bPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bPaste.Click
        Try
            ' Exceptions from clipboard access are swallowed and the text box is then left as it
            ' was; SaveLic is not run, so the user must still press Save.
            _sLicString.Text = My.Computer.Clipboard.GetText
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Validates the text in _sLicString and sets the status label, the button states and
    ''' mMain.bChecked to match the result.
    ''' </summary>
    Private Sub SaveLic()
        ' SHOWDETAILS is a switch, not a license: it clears the box, turns on showLog and returns
        ' before any license handling.
        If _sLicString.Text = "SHOWDETAILS" Then
            _sLicString.Text = ""
            _lStatus.Text = "Details turned on"
            showLog = True
            Exit Sub
        End If
        ' Clearing bChecked and the license status first means no earlier result survives; only
        ' the Valid branch below sets bChecked back to True.
        mMain.bChecked = False
        myLic.ResetStatus()
        ' This fixed string removes the stored license instead of validating anything; button
        ' states are left as they were.
        If _sLicString.Text = "tz478h924g89h24gh7h78h24g5g6gdwf" Then
            myLic.Remove()
            If mMain.isoLang = 1 Then
                _lStatus.Text = "Your license has been removed"
            Else
                _lStatus.Text = "Ihre Lizenz wurde entfernt"
            End If

        ElseIf CryptoLicense.IsSerial(_sLicString.Text) Then
            If mMain.isoLang = 1 Then
                _lStatus.Text = "Your license has to be activated online"
            Else
                _lStatus.Text = "Ihre Lizenz muss online aktiviert werden"
            End If
            ' The local machine code is converted from Base64 to Base32 text before being shown,
            ' and _bCopy copies this text to the clipboard.
            _tHardwareKey.Text = myLic.Base64StringToBase32String(myLic.GetLocalMachineCodeAsString)
            _bDeactivate.Enabled = False
            _bOfflineDeActivate.Enabled = False
            _bOfflineActivate.Enabled = True
            _bActivate.Enabled = True
            TabControl1.Enabled = True
        Else
            ' The tab control starts disabled here and only the branches that need activation or
            ' deactivation enable it again.
            TabControl1.Enabled = False
            Try
                ' Assigning malformed text can throw, which the Catch below reports as an invalid
                ' license.
                myLic.LicenseCode = _sLicString.Text
                ' A license limited by activations gets the same activation-needed screen as a
                ' serial; Exit Sub skips the status checks below.
                If myLic.HasMaxActivations Then
                    If mMain.isoLang = 1 Then
                        _lStatus.Text = "Your license has to be activated online"
                    Else
                        _lStatus.Text = "Ihre Lizenz muss online aktiviert werden"
                    End If
                    _tHardwareKey.Text = myLic.Base64StringToBase32String(myLic.GetLocalMachineCodeAsString)
                    _bDeactivate.Enabled = False
                    _bOfflineDeActivate.Enabled = False

                    _bActivate.Enabled = True
                    _bOfflineActivate.Enabled = True
                    TabControl1.Enabled = True
                    Exit Sub
                End If

                If myLic.Status = LicenseStatus.Valid Then
                    ' Saving happens only for a Valid status, so an invalid entry never overwrites
                    ' the stored license.
                    myLic.Save()
                    mMain.bChecked = True
                    If myLic.IsEvaluationLicense Then
                        If myLic.HasMaxUsageDays Then
                            If mMain.isoLang = 1 Then
                                ' Remaining days are MaxUsageDays minus CurrentUsageDays, e.g. 30
                                ' and 12 give "expire in 18 days"; an evaluation license with
                                ' neither limit leaves the status text unchanged.
                                _lStatus.Text = "Your trial license will expire in " & CInt(myLic.MaxUsageDays - myLic.CurrentUsageDays) & " days"
                            Else
                                _lStatus.Text = "Ihre Testlizenz läuft in " & CInt(myLic.MaxUsageDays - myLic.CurrentUsageDays) & " Tagen ab"
                            End If
                        ElseIf myLic.HasDateExpires Then
                            If mMain.isoLang = 1 Then
                                _lStatus.Text = "Your trial license will expire on " & myLic.DateExpires.ToShortDateString
                            Else
                                _lStatus.Text = "Ihre Testlizenz läuft am " & myLic.DateExpires.ToShortDateString & " ab"
                            End If
                        End If
                    Else
                        If myLic.HasUserData Then
                            ' UserData that is exactly the bare prefix counts as a single-seat
                            ' license and enables deactivation; any other value shows the text
                            ' after the prefix is stripped and leaves the buttons unchanged.
                            If myLic.UserData = "organisation=" Then
                                If mMain.isoLang = 1 Then
                                    _lStatus.Text = "Activated single license"
                                Else
                                    _lStatus.Text = "Aktivierte Einzelplatzlizenz"
                                End If
                                _bDeactivate.Enabled = True
                                _bOfflineActivate.Enabled = True
                                _bActivate.Enabled = False
                                _bOfflineActivate.Enabled = False
                                TabControl1.Enabled = True
                            Else
                                If mMain.isoLang = 1 Then
                                    _lStatus.Text = "Licensed to " & Replace(myLic.UserData, "organisation=", "")
                                Else
                                    _lStatus.Text = "Lizensiert für " & Replace(myLic.UserData, "organisation=", "")
                                End If
                            End If

                        Else
                            If mMain.isoLang = 1 Then
                                _lStatus.Text = "Activated single license"
                            Else
                                _lStatus.Text = "Aktivierte Einzelplatzlizenz"
                            End If
                            _bDeactivate.Enabled = True
                            _bOfflineActivate.Enabled = True
                            _bActivate.Enabled = False
                            _bOfflineActivate.Enabled = False
                            TabControl1.Enabled = True
                        End If
                    End If

                ElseIf myLic.Status = CType(262144, LicenseStatus) Then
                    If mMain.isoLang = 1 Then
                        _lStatus.Text = "Your license has to be activated online"
                    Else
                        _lStatus.Text = "Ihre Lizenz muss online aktiviert werden"
                    End If
                    TabControl1.Enabled = True
                    _bDeactivate.Enabled = False
                    _bOfflineDeActivate.Enabled = False
                    _bActivate.Enabled = True
                    _bOfflineActivate.Enabled = True
                Else
                    ' Any other status is reported as invalid; the per-status details appear only
                    ' when showLog is on.
                    If showLog = True Then
                        MsgBox(GetAllStatusExceptionsAsString(myLic))
                    End If
                    If mMain.isoLang = 1 Then
                        _lStatus.Text = "The entered license is not valid"
                    Else
                        _lStatus.Text = "Die eingegebene Lizenz ist ungültig"
                    End If
                End If


            Catch ex As Exception
                ' The exception message comes first, then the status details for the same license.
                If showLog = True Then
                    MsgBox(ex.Message & vbNewLine & GetAllStatusExceptionsAsString(myLic))
                End If
                If mMain.isoLang = 1 Then
                    _lStatus.Text = "The entered license is not valid"
                Else
                    _lStatus.Text = "Die eingegebene Lizenz ist ungültig"
                End If
            End Try

        End If
    End Sub


    Private Sub _bSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bSave.Click
        SaveLic()
    End Sub

    ''' <summary>
    ''' Walks every LicenseStatus value, asks the license for that status's exception, and joins
    ''' each one found as "Name: message". Each entry ends with vbNewLine and later entries are also
    ''' preceded by a line feed; with no exceptions the result is an empty string.
    ''' </summary>
    Function GetAllStatusExceptionsAsString(ByVal license As mMain.CustomCryptoLicense) As String
        Dim SValues As LicenseStatus() = [Enum].GetValues(GetType(LicenseStatus))
        Dim builder As New StringBuilder
        For Each SValue As LicenseStatus In SValues
            Dim exception As Exception = license.GetStatusException(SValue)
            If exception IsNot Nothing Then
                If builder.Length > 0 Then
                    builder.Append(ControlChars.Lf)
                End If
                builder.Append(SValue.ToString)
                builder.Append(": ")
                builder.Append(exception.Message)
                builder.Append(vbNewLine)
            End If
        Next SValue
        Return builder.ToString
    End Function

    Private Sub _bUseProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bUseProxy.CheckedChanged
        ' The proxy fields can be edited only while the proxy checkbox is ticked.
        GroupBox2.Enabled = _bUseProxy.Checked
    End Sub

    ''' <summary>
    ''' Runs online activation by re-evaluating the entered license code and sets bChecked and the
    ''' button states from the resulting status.
    ''' </summary>
    Private Sub _bActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bActivate.Click
        ' Disabled at once so the button cannot be pressed again during activation; every branch
        ' below sets it again.
        _bActivate.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Try
            ' The proxy settings are written to mMain before the status is read, so code that
            ' reads them during that check sees the current form values.
            mMain.bProxy = _bUseProxy.Checked
            mMain.sProxyAddress = _sProxy.Text
            mMain.sProxyPort = _sPort.Text
            mMain.sProxyUser = _sUser.Text
            mMain.sProxyPass = _sPass.Text

            ' Resetting before reassigning the code makes Status reflect this attempt rather than
            ' an earlier one.
            myLic.ResetStatus()
            myLic.LicenseCode = _sLicString.Text
            If myLic.Status = LicenseStatus.Valid Then
                myLic.Save()
                mMain.bChecked = True
                If mMain.isoLang = 1 Then
                    _lStatus.Text = "Your license has been successfuly acivated"
                Else
                    _lStatus.Text = "Ihre Lizenz wurde erfolgreich aktiviert"
                End If
                _bActivate.Enabled = False
                _bOfflineActivate.Enabled = False
                _bDeactivate.Enabled = True
                _bOfflineDeActivate.Enabled = True
            ElseIf myLic.Status = CType(262144, LicenseStatus) Then
                If mMain.isoLang = 1 Then
                    _lStatus.Text = "The license has been deactivated on this computer"
                Else
                    _lStatus.Text = "Die Lizenz wurde auf diesem Computer deaktiviert"
                End If
                mMain.bChecked = False
                _sLicString.Text = ""
                _bActivate.Enabled = False
                _bOfflineActivate.Enabled = False
                _bDeactivate.Enabled = False
                _bOfflineDeActivate.Enabled = False
            Else
                If showLog = True Then
                    ' The numeric status is shown ahead of the per-status details.
                    MsgBox(CInt(myLic.Status) & vbNewLine & GetAllStatusExceptionsAsString(myLic))
                End If
                If mMain.isoLang = 1 Then
                    _lStatus.Text = "The activation failed"
                Else
                    _lStatus.Text = "Die Aktivierung ist fehlgeschlagen"
                End If
                mMain.bChecked = False
                _bActivate.Enabled = True
                _bOfflineActivate.Enabled = True
                _bDeactivate.Enabled = False
                _bOfflineDeActivate.Enabled = False
            End If
        Catch ex As Exception
            If showLog = True Then
                MsgBox(ex.Message & vbNewLine & GetAllStatusExceptionsAsString(myLic))
            End If
            If mMain.isoLang = 1 Then
                _lStatus.Text = "The activation failed"
            Else
                _lStatus.Text = "Die Aktivierung ist fehlgeschlagen"
            End If
            mMain.bChecked = False
            _bActivate.Enabled = True
            _bOfflineActivate.Enabled = True
            _bDeactivate.Enabled = False
            _bOfflineDeActivate.Enabled = False
        Finally
            ' Finally restores the cursor on success, failure and exception alike.
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub _bDeactivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bDeactivate.Click
        _bActivate.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        ' A non-empty return from Deactivate counts as success; the license status is then reset
        ' and the entry box cleared, so a new code must be entered.
        If myLic.Deactivate <> "" Then
            myLic.ResetStatus()
            If mMain.isoLang = 1 Then
                _lStatus.Text = "The license has been deactivated"
            Else
                _lStatus.Text = "Die Lizenz wurde deaktiviert"
            End If
            _sLicString.Text = ""
            mMain.bChecked = False
            _bActivate.Enabled = True
            _bOfflineActivate.Enabled = True
            _bDeactivate.Enabled = False
            _bOfflineDeActivate.Enabled = False
            ' After deactivation the tab control is disabled until SaveLic enables it again.
            TabControl1.Enabled = False
        Else
            If mMain.isoLang = 1 Then
                _lStatus.Text = "The deactivation failed"
            Else
                _lStatus.Text = "Die Deaktivierung ist fehlgeschlagen"
            End If
            _bActivate.Enabled = False
            _bOfflineActivate.Enabled = False
            _bDeactivate.Enabled = True
            _bOfflineDeActivate.Enabled = True
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Offline activation uses the pasted activation key as the license code; an empty key makes
    ''' the click do nothing.
    ''' </summary>
    Private Sub _bOfflineActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bOfflineActivate.Click
        If _tActivationKey.Text <> "" Then
            myLic.LicenseCode = _tActivationKey.Text
            Try
                If myLic.Status = LicenseStatus.Valid Then
                    myLic.Save()
                    mMain.bChecked = True
                    If mMain.isoLang = 1 Then
                        _lStatus.Text = "Your license has been successfuly acivated"
                    Else
                        _lStatus.Text = "Ihre Lizenz wurde erfolgreich aktiviert"
                    End If
                    _tActivationKey.Text = ""
                    mMain.bChecked = True
                    ' After success the tab control is disabled, hiding the offline key entry.
                    TabControl1.Enabled = False
                    _bActivate.Enabled = False
                    _bOfflineActivate.Enabled = False
                    _bDeactivate.Enabled = True
                    _bOfflineDeActivate.Enabled = True
                ElseIf myLic.Status = CType(262144, LicenseStatus) Then
                    If mMain.isoLang = 1 Then
                        _lStatus.Text = "The license has been deactivated on this computer"
                    Else
                        _lStatus.Text = "Die Lizenz wurde auf diesem Computer deaktiviert"
                    End If
                    mMain.bChecked = False
                    ' The rejected key is cleared, and all four buttons are disabled as in the
                    ' online handler.
                    _tActivationKey.Text = ""
                    _bActivate.Enabled = False
                    _bOfflineActivate.Enabled = False
                    _bDeactivate.Enabled = False
                    _bOfflineDeActivate.Enabled = False
                Else
                    If mMain.isoLang = 1 Then
                        _lStatus.Text = "The activation failed"
                    Else
                        _lStatus.Text = "Die Aktivierung ist fehlgeschlagen"
                    End If
                    mMain.bChecked = False
                    _bActivate.Enabled = True
                    _bOfflineActivate.Enabled = True
                    _bDeactivate.Enabled = False
                    _bOfflineDeActivate.Enabled = False
                End If
            Catch ex As Exception
                If mMain.isoLang = 1 Then
                    _lStatus.Text = "The activation failed"
                Else
                    _lStatus.Text = "Die Aktivierung ist fehlgeschlagen"
                End If
                mMain.bChecked = False
                _bActivate.Enabled = True
                _bOfflineActivate.Enabled = True
                _bDeactivate.Enabled = False
                _bOfflineDeActivate.Enabled = False
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Clipboard.SetText throws on an empty string, for instance before any machine code has been
    ''' shown; the Catch swallows that and any other clipboard error.
    ''' </summary>
    Private Sub _bCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _bCopy.Click
        Try
            My.Computer.Clipboard.SetText(_tHardwareKey.Text)
        Catch ex As Exception

        End Try
    End Sub
End Class
