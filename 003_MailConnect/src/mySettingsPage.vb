' Provides an Outlook property page where the user edits the add-in's options. On Load it chooses
' the registry path, then fills the controls from shared values and from the AutoUpdate registry
' value. Each change handler writes its value as a string under HKEY_CURRENT_USER at that same
' path and ignores registry errors. Changing the folder or the language also asks the user to
' restart Outlook. The page also offers an update check through myUpdateController, licence
' registration through SecuLib.cLic, and a hidden log button.
Imports AddinExpress.MSO
Imports Microsoft.Win32
Imports Kjs.AppLife.Update
Imports System.Windows.Forms
Imports SecurityManager
Imports SecuLib


<System.Runtime.InteropServices.Guid("37342A5F-8F9B-4291-B544-C6F9F1415D63"), System.Runtime.InteropServices.ProgId("mySettingsPage.OutlookPage")>
Partial Public Class mySettingsPage
    Inherits ADXOlPropertyPage
    ''' <summary>
    ''' Counts consecutive F11 presses in the path box; any other key resets it to zero, so the
    ''' fourth press in a row reveals _doLog.
    ''' </summary>
    Private pressCount As Integer = 0
    Private regPath As String = ""

    Public Sub New()
        Me.InitializeComponent()
        Application.EnableVisualStyles()
    End Sub

    Private Sub _sPathBox_KeyDown(sender As Object, e As KeyEventArgs) Handles _sPathBox.KeyDown
        If e.KeyCode = Keys.F11 Then
            pressCount += 1
            If pressCount > 3 Then
                _doLog.Visible = True
            End If
        Else

            pressCount = 0
        End If

    End Sub

    ''' <summary>
    ''' The existence of the MailConnect3 key is checked under HKEY_LOCAL_MACHINE, but the chosen
    ''' path is then used under HKEY_CURRENT_USER. Any error leaves the default path in place.
    ''' </summary>
    Private Sub setRegPath()
        regPath = "SOFTWARE\MailConnect"
        Try
            Using oKey As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\MailConnect3", False)
                If oKey IsNot Nothing Then
                    regPath = "SOFTWARE\MailConnect3"
                End If
            End Using
        Catch ex As Exception

        End Try

    End Sub

    Private Sub mySettingsPage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Label5.Text = sLic
        setRegPath()
        Dim sBuf As String


        ' Must run before _gapiPath is copied into the text box below.
        GetGAPIPath()

        Label4.Text = "Version: " & My.Application.Info.Version.ToString
        _txtGAPIPath.Text = _gapiPath

        GetConfigPath(False)
        _sPathBox.Text = _configPath

        ' Assigning the index can raise SelectedIndexChanged, but the handler writes nothing
        ' because the index already equals isoLang.
        _Lang.SelectedIndex = isoLang
        sBuf = ""
        Try
            Dim oRkey As RegistryKey
            oRkey = My.Computer.Registry.CurrentUser.OpenSubKey(regPath, False)
            If oRkey IsNot Nothing Then
                sBuf = CStr(oRkey.GetValue("AutoUpdate"))
                oRkey.Close()
            End If
        Catch
        End Try
        ' GetValue returns Nothing when the value is absent, which would make ToUpper throw, so it
        ' is replaced by an empty string.
        If sBuf Is Nothing Then
            sBuf = ""
        End If

        ' Only "false" in any letter case disables updates; a missing or other value enables them.
        ' If the state changes here, CheckedChanged fires and writes the value back during Load.
        If sBuf.ToUpper = "FALSE" Then
            _chkAutoUpdate.Checked = False
        Else
            _chkAutoUpdate.Checked = True
        End If


    End Sub

    Private Sub _btnSelectFolder_Click(sender As Object, e As EventArgs) Handles _btnSelectFolder.Click
        If FolderBrowserDialog.ShowDialog() = DialogResult.Cancel Then
            Exit Sub
        End If

        If FolderBrowserDialog.SelectedPath = "" Then
            Exit Sub
        End If

        ' A trailing backslash is appended, so C:\Data is stored as C:\Data\.
        _sPathBox.Text = FolderBrowserDialog.SelectedPath & "\"

        Try
            ' Set Values.
            Using oKey As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(regPath)
                oKey.SetValue("ConfigPath", _sPathBox.Text, RegistryValueKind.String)
            End Using

        Catch
        End Try
        ' Every language other than English gets the German message. The message appears even if
        ' the registry write failed.
        If isoLang = Language.English Then
            TopMostMsgBox.Show("Please restart Outlook for your changes to take affect.")
        Else
            TopMostMsgBox.Show("Sie müssen Outlook neu starten, damit die Einstellungen wirksam werden.")

        End If

    End Sub

    Private Sub _chkAutoUpdate_CheckedChanged(sender As Object, e As EventArgs) Handles _chkAutoUpdate.CheckedChanged
        Try
            ' Set Values.

            Using oKey As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(regPath)
                ' Boolean.ToString stores "True" or "False", which matches the case-insensitive
                ' test in Load.
                oKey.SetValue("AutoUpdate", _chkAutoUpdate.Checked.ToString, RegistryValueKind.String)
            End Using
        Catch
        End Try
    End Sub

    Private Sub _btnCheckForUpdate_Click(sender As Object, e As EventArgs) Handles _btnCheckForUpdate.Click
        If myUpdateController.ShowCheckForUpdateDialog() = DialogResult.OK Then
            DoUpdate()
        End If
    End Sub
    Private Sub DoUpdate()
        ' Updates are applied only after both the check dialog and the download dialog return OK.
        If myUpdateController.ShowDownloadUpdateDialog() = DialogResult.OK Then
            myUpdateController.ApplyUpdate()
        End If
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If FolderBrowserDialog.ShowDialog() = DialogResult.Cancel Then
            Exit Sub
        End If

        If FolderBrowserDialog.SelectedPath = "" Then
            Exit Sub
        End If

        _txtGAPIPath.Text = FolderBrowserDialog.SelectedPath & "\"

        Try
            ' Set Values.
            Using oKey As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(regPath)
                oKey.SetValue("GAPIPath", _txtGAPIPath.Text, RegistryValueKind.String)
            End Using


        Catch
        End Try
        ' Unlike the config folder, the new path also updates the shared _gapiPath immediately.
        _gapiPath = _txtGAPIPath.Text

    End Sub


    Private Sub _Lang_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _Lang.SelectedIndexChanged
        If isoLang <> _Lang.SelectedIndex Then
            isoLang = CByte(_Lang.SelectedIndex)
            Try
                ' Set Values.

                Using oKey As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(regPath)
                    ' Stored as the index in decimal text, for example "1".
                    oKey.SetValue("Language", CStr(isoLang), RegistryValueKind.String)
                End Using
            Catch
            End Try

            If isoLang = Language.English Then
                TopMostMsgBox.Show("Please restart Outlook for your changes to take affect")
            Else
                TopMostMsgBox.Show("Bitte starten Sie Outlook neu um die Einstellungen zu aktivieren")

            End If

        End If

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            Dim sec As New SecuLib.cLic
            ' Register runs only if Init succeeds. Label5 shows the status either way, unless an
            ' exception is swallowed first, in which case the label keeps its old text.
            If sec.Init(1203, isoLang, False) Then
                sec.Register("")
            End If
            Label5.Text = sec.Status

        Catch ex As Exception

        End Try

    End Sub

    Private Sub _doLog_Click(sender As Object, e As EventArgs) Handles _doLog.Click
        ' Nothing on this page sets the flag back or hides Label6 again.
        _dL = True
        Label6.Visible = True
    End Sub
End Class
