''' <summary>
''' Asks which of several store-on-send configurations files a sent mail. DoItemSend fills cbxConfig
''' and, after OK, selects the configuration named by its text.
''' </summary>
Public Class fSelect
    Inherits Form

    Friend WithEvents cbxConfig As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(12, 32), .Width = 260}
    Private lblText As New Label With {.Location = New Point(12, 9), .AutoSize = True}
    Private btnOK As New Button With {.Text = "OK", .DialogResult = Windows.Forms.DialogResult.OK, .Location = New Point(116, 66)}
    Private btnCancel As New Button With {.DialogResult = Windows.Forms.DialogResult.Cancel, .Location = New Point(197, 66)}

    Public Sub New(ByVal isoLang As Byte)
        ' isoLang 1 selects English and other values German.
        If isoLang = Language.English Then
            lblText.Text = "Store the sent Email with the configuration:"
            btnCancel.Text = "Cancel"
        Else
            lblText.Text = "Gesendete Email archivieren mit der Konfiguration:"
            btnCancel.Text = "Abbrechen"
        End If
        Text = "MailConnect"
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(284, 101)
        AcceptButton = btnOK
        CancelButton = btnCancel
        Controls.AddRange(New Control() {lblText, cbxConfig, btnOK, btnCancel})
    End Sub
End Class
