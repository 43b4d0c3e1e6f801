''' <summary>
''' Web Client wizard. fMain fills _FC with the info dialogs of the chosen file cabinet (a blank
''' entry first) and _FCID with their ids on the same index. OK writes the Web Client link for the
''' cabinet and the chosen dialog back to fMain._WebCLientURL. The link ends in p=RLV (result
''' list), which the add-in completes with &amp;q=... or turns into p=V&amp;did=N.
''' </summary>
Public Class fWC

    Private Sub fWC_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Label1.Text = IIf(fMain.isoLang = 1, "Info dialog:", "Infodialog:")
        _btnCancel.Text = IIf(fMain.isoLang = 1, "Cancel", "Abbrechen")
        If _FC.Items.Count > 0 Then _FC.SelectedIndex = 0
    End Sub

    Private Sub _FC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _FC.SelectedIndexChanged
        _FCID.SelectedIndex = _FC.SelectedIndex
    End Sub

    Private Sub _btnOK_Click(sender As Object, e As EventArgs) Handles _btnOK.Click
        Dim sURL As String
        ' The server is given as ConnectDW reads it: a full Platform URL or a host name.
        If fMain._DWServer.Text.ToLower.StartsWith("http") Then
            sURL = fMain._DWServer.Text.TrimEnd("/"c)
        Else
            sURL = "http://" & fMain._DWServer.Text & "/DocuWare/Platform"
        End If
        sURL &= "/WebClient/Integration?fc=" & fMain._DWFCGUID.Text
        If _FCID.Text <> "" Then sURL &= "&dlg=" & _FCID.Text
        fMain._WebCLientURL.Text = sURL & "&p=RLV"
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
