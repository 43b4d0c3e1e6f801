''' <summary>
''' Progress of a store over several selected mails. ClickAction sets the maximum to the number of
''' mails, shows the dialog for more than one and raises ProgressBar1 before each mail.
''' </summary>
Public Class fProgress
    Inherits Form

    Friend WithEvents ProgressBar1 As New ProgressBar With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "MailConnect"
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(300, 28)
        ShowInTaskbar = False
        Controls.Add(ProgressBar1)
    End Sub
End Class
