''' <summary>
''' cLic.Register opens the registration dialog modally; a timer on the dialog's message loop does
''' what the user would, then closes it.
''' </summary>
Public Class fRegisterTests

    ''' <summary>
    ''' cLic.Register shows the dialog modally and returns only once it closes, so the work cannot
    ''' run after the call. A timer started beforehand runs it on the dialog's message loop instead.
    ''' Failures are caught so the dialog still closes and Register returns; they are rethrown
    ''' afterwards.
    ''' </summary>
    Private Shared Function Register(lic As cLic, work As Action(Of fRegister)) As Boolean
        Dim failure As Exception = Nothing
        ' A Windows Forms timer raises Tick on the UI thread. The 200 ms delay gives the dialog
        ' time to open.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   ' Stopping first keeps Tick to a single run, even while the
                                   ' work's clicks pump messages.
                                   timer.Stop()
                                   ' Single throws unless exactly one registration dialog is open.
                                   Dim dialog = Application.OpenForms.OfType(Of fRegister)().Single()
                                   Try
                                       work(dialog)
                                   Catch ex As Exception
                                       failure = ex
                                   End Try
                                   dialog.Close()
                               End Sub
        timer.Start()
        Dim result = lic.Register()
        timer.Dispose()
        ' The assertion error is kept as the inner exception.
        If failure IsNot Nothing Then Throw New Exception("in the dialog", failure)
        Return result
    End Function

    <Fact>
    Public Sub TheDialogRefusesCodesAndActivations()
        Dim lic As New cLic
        lic.Init(1203, 1)
        Dim result = Register(lic, Sub(dialog)
                                       Assert.Equal("MailConnect - Activate License", dialog.Text)
                                       dialog._sLicString.Text = "NOT-A-LICENCE"
                                       dialog._bSave.PerformClick()
                                       Assert.Equal("The entered license is not valid", dialog._lStatus.Text)
                                       ' The activation tabs stay disabled for an invalid code and
                                       ' are enabled for a well-formed code that needs online
                                       ' activation.
                                       Assert.False(dialog.TabControl1.Enabled)

                                       dialog._sLicString.Text = "ABCDE-FGHIJ-KLMNO"
                                       dialog._bSave.PerformClick()
                                       Assert.Equal("Your license has to be activated online", dialog._lStatus.Text)
                                       Assert.True(dialog.TabControl1.Enabled)
                                       ' The hardware key is 32 characters drawn from the Base32
                                       ' alphabet.
                                       Assert.Matches("^[A-Z2-7]{32}$", dialog._tHardwareKey.Text)

                                       ' The proxy group is enabled only while the proxy checkbox
                                       ' is checked.
                                       Assert.False(dialog.GroupBox2.Enabled)
                                       dialog._bUseProxy.Checked = True
                                       Assert.True(dialog.GroupBox2.Enabled)
                                       dialog._sProxy.Text = "127.0.0.1"
                                       dialog._bActivate.PerformClick()
                                       Assert.Equal("The activation failed", dialog._lStatus.Text)

                                       dialog.TabControl1.SelectedIndex = 1
                                       dialog._tActivationKey.Text = "OFFLINE-ACTIVATION-KEY"
                                       dialog._bOfflineActivate.PerformClick()
                                       Assert.Equal("The activation failed", dialog._lStatus.Text)

                                       ' Copy puts the machine code on the clipboard; paste brings it back.
                                       dialog._bCopy.PerformClick()
                                       dialog._sLicString.Text = ""
                                       dialog._bPaste.PerformClick()
                                       Assert.Equal(dialog._tHardwareKey.Text, dialog._sLicString.Text)

                                       ' "SHOWDETAILS" is taken as a switch rather than a code: it
                                       ' sets the status and clears the box.
                                       dialog._sLicString.Text = "SHOWDETAILS"
                                       dialog._bSave.PerformClick()
                                       Assert.Equal("Details turned on", dialog._lStatus.Text)
                                       Assert.Equal("", dialog._sLicString.Text)
                                   End Sub)
        ' The dialog closed without a successful activation, so Register returns False.
        Assert.False(result)
    End Sub

    <Fact>
    Public Sub TheDialogSpeaksGermanForOtherLanguages()
        Dim lic As New cLic
        ' Language 0 gives the German dialog.
        lic.Init(1203, 0)
        Register(lic, Sub(dialog)
                          Assert.Equal("MailConnect - Lizenz aktivieren", dialog.Text)
                          dialog._sLicString.Text = "NOT-A-LICENCE"
                          dialog._bSave.PerformClick()
                          Assert.Equal("Die eingegebene Lizenz ist ungültig", dialog._lStatus.Text)
                      End Sub)
    End Sub
End Class
